/*
 * Shared static helpers for the control: wait and default cursors, message boxes captioned with
 * DialogTitle, opening a link, the overlap of two time intervals, and conversion between durations
 * and text. TimeSpan2String and TryParseDuration both take their unit letters from the same
 * resource string, so changing that resource changes both the output and the accepted input. Apart
 * from the two public static fields, nothing here holds state.
 */
using System;
using System.Windows.Forms;
using System.Reflection;
using System.Diagnostics;
using System.Threading;

using Ixdaza.Gantt;
using Ixdaza.Gantt.Properties;
using Ixdaza.Gantt.Calendars;


namespace Ixdaza.Gantt
{
	public sealed class Helpers
    {
		public static void CursorWait()
		{
            // Sets Cursor.Current; callers switch back with CursorDefault, as GanttPrintDocument
            // does in a finally block.
            Cursor.Current = Cursors.WaitCursor;
		}
		public static void CursorDefault()
		{
            Cursor.Current = Cursors.Default;
		}

		/// <summary>
		/// Caption used by all three message box helpers; because it is a public static field,
		/// changing it affects every box shown afterward.
		/// </summary>
		public static string DialogTitle = "IXDAZA-Gantt";
        public static void ErrMsgBox(string S)
		{

            MessageBox.Show(S, DialogTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
		}
		public static void InfoMsgBox(string S)
		{
            MessageBox.Show(S, DialogTitle, MessageBoxButtons.OK, MessageBoxIcon.Information);
		}

		public static DialogResult QuestionMsgBox(string S)
		{
            // Returns Yes, No or Cancel, as chosen by the user.
            return MessageBox.Show(S, DialogTitle, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
		}

		public static void OpenURL(string strURL)
		{
			// An empty string opens nothing, and a failure to start the process is shown in an
			// error box instead of being thrown.
			if(strURL != "")
			{
				try
				{
					Process.Start(strURL);
				}
				catch(Exception ex)
				{
					ErrMsgBox(ex.Message);
				}
			}
		}

		public static Assembly LicenseResourceAssembly = null;

        /// <summary>
        /// Returns the intersecting duration of an interval in a time span
        /// </summary>
        /// <param name="mainStart">Hard blocking interval start</param>
        /// <param name="mainEnd">Hard blocking interval end</param>
        /// <param name="intervalStart">Interval start</param>
        /// <param name="intervalEnd">Interval end</param>
        /// <returns>TimeSpan</returns>
        public static TimeSpan DateTimeIntersect(DateTime mainStart, DateTime mainEnd, DateTime intervalStart, DateTime intervalEnd)
        {
            // Empty or reversed ranges give zero, as do ranges that only touch or do not meet.
            if (mainStart >= mainEnd || intervalStart >= intervalEnd)
            {
                return new TimeSpan(0);
            }
            if (intervalStart >= mainEnd || intervalEnd <= mainStart)
            {
                return new TimeSpan(0);
            }
            if (intervalStart >= mainStart && intervalEnd <= mainEnd)
            {
                return intervalEnd - intervalStart;
            }
            // Partial overlap clips the interval to the main range. Example: a main range of 08:00
            // to 12:00 and an interval of 10:00 to 14:00 give 10:00 to 12:00, which is two hours.
            DateTime start = intervalStart;
            DateTime end = intervalEnd;

            if (intervalStart < mainStart) start = mainStart;
            if (intervalEnd > mainEnd) end = mainEnd;
            return end - start;
        }

        public static string SlackTimeSpan2String(TimeSpan ts)
        {
            // Exactly zero slack is shown as "Critical"; any other value uses the day, hour and
            // minute format.
            if (ts.TotalDays == 0.0)
            {
                return "Critical";
            }
            else
            {
                return Helpers.TimeSpan2String(ts);
            }
        }

        public static string TimeSpan2String(TimeSpan ts)
        {
            // The default format is full working days.
            return Helpers.TimeSpan2String(ts, TaskItem.DurationTypes.FullWorkingDays);
        }

        public static string TimeSpan2String(TimeSpan ts, TaskItem.DurationTypes DurationType)
        {
            if (ts == TimeSpan.MaxValue)
            {
                return "Infinite";
            }
            else
            {
                // Characters 0, 1 and 2 of this resource serve as the day, hour and minute
                // suffixes.
                string charArray = Resources.DurationDayHourMinuteCharacterArray;
                string durationString = "";
                if (DurationType == TaskItem.DurationTypes.FullWorkingDays)
                {
                    // Each part appears only when above zero, separated by single spaces. Seconds
                    // are dropped, and a zero or negative span gives an empty string.
                    if (ts.Days > 0)
                    {
                        durationString += ts.Days.ToString() + charArray[0].ToString();
                    }
                    if (ts.Hours > 0)
                    {
                        if (durationString != "")
                        {
                            durationString += " ";
                        }
                        durationString += ts.Hours.ToString() + charArray[1].ToString();
                    }
                    if (ts.Minutes > 0)
                    {
                        if (durationString != "")
                        {
                            durationString += " ";
                        }
                        durationString += ts.Minutes.ToString() + charArray[2].ToString();
                    }
                }
                else
                {
                    // Hours mode folds days into the hour count, so 1 day 2 hours becomes 26
                    // hours, followed by any minutes.
                    if ((int)ts.TotalHours > 0)
                    {
                        durationString = ((int)ts.TotalHours).ToString() + charArray[1].ToString();
                    }
                    if (ts.Minutes > 0)
                    {
                        if (durationString.Length > 0)
                        {
                            durationString += " ";
                        }
                        durationString += ts.Minutes.ToString() + charArray[2].ToString();
                    }
                }
                return durationString;
            }
        }

        public static char DecimalSeparator()
        {
            // Uses the first character of the current culture's decimal separator, or the null
            // character when that separator is empty.
            if (Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator.Length > 0)
            {
                return Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator[0];
            }
             else
            {
                return '\0';
            }
        }

        public static bool TryParseDuration(string DurationString, out TimeSpan Duration)
        {
            TaskItem.DurationTypes d = TaskItem.DurationTypes.FullWorkingDays;
            // The type is fixed to full working days and may not change, so plain numbers are read
            // as days.
            return TryParseDuration(DurationString, out Duration, ref d, false);
        }

        public static bool TryParseDuration(string DurationString, out TimeSpan Duration, ref TaskItem.DurationTypes DurationType, bool bAllowChangeDurationType)
        {
            // Zero is the result for an empty string, which counts as success.
            Duration = TimeSpan.Zero;


            // Unify string

            DurationString = DurationString.Trim();
            if (DurationString == "") return true;
            // The input is lowercased and its spaces removed, so a number may sit apart from its
            // unit and input letters are compared in lowercase.
            DurationString = DurationString.ToLowerInvariant();
            DurationString = DurationString.Replace(" ", "");

            // Must be double number, means full working days
            double d;

            // A bare number is parsed with the current culture. If changes are allowed, it means
            // days and the type becomes FullWorkingDays; otherwise it means days or hours
            // according to the caller's current type.
            if (Double.TryParse(DurationString, out d))
            {
                if (bAllowChangeDurationType)
                {
                    DurationType = TaskItem.DurationTypes.FullWorkingDays;
                    Duration = TimeSpan.FromDays(d);
                }
                else
                {
                    if (DurationType == TaskItem.DurationTypes.FullWorkingDays)
                    {
                        Duration = TimeSpan.FromDays(d);
                    }
                    else
                    {
                        Duration = TimeSpan.FromHours(d);
                    }
                }
                return true;
            }

            char decimalSeparator = Helpers.DecimalSeparator();

            // Each '|'-separated entry supplies a day, hour and minute letter at positions 0, 1
            // and 2, so every entry needs at least three characters.
            string[] charArray = Ixdaza.Gantt.Properties.Resources.DurationDayHourMinuteCharacterArray.Split('|');
            double days = 0;
            double hours = 0;
            double mins = 0;
            bool bDays = false;
            bool bHours = false;
            bool bMins = false;

            int start = 0;
            int i = 0;
            bool bUnitFound = false;

            // A unit letter ends the number that began at start, and start then moves past the
            // letter.
            foreach (char c in DurationString)
            {
                bUnitFound = false;

                foreach (string charDef in charArray)
                {
                    if (c == charDef[0])
                    {
                        // Only the first number given for each unit counts; a repeated unit is
                        // skipped, and a number that fails to parse leaves that unit at zero.
                        if (!bDays)
                        {
                            if (double.TryParse(DurationString.Substring(start, i - start), out days))
                            {
                                bDays = true;
                            }
                        }
                        start = i+1;
                        bUnitFound = true;
                        break;
                    }
                    else if (c == charDef[1])
                    {
                        if (!bHours)
                        {
                            if (double.TryParse(DurationString.Substring(start, i - start), out hours))
                            {
                                bHours = true;
                            }
                        }
                        start = i+1;
                        bUnitFound = true;
                        break;
                    }
                    else if (c == charDef[2])
                    {
                        if (!bMins)
                        {
                            if (double.TryParse(DurationString.Substring(start, i - start), out mins))
                            {
                                bMins = true;
                            }
                        }
                        start = i+1;
                        bUnitFound = true;
                        break;
                    }
                }

                // Digits and the decimal separator build up the current number, and any other
                // character fails the whole parse. Digits after the last unit letter are never
                // read.
                if (!bUnitFound)
                {
                    if ((c < '0') || (c > '9'))
                    {
                        if (c != decimalSeparator)
                        {
                            return false;
                        }
                    }
                }

                i++;
            }

            // Days convert as 24-hour days. Example: 2 followed by the day letter, then 4 followed
            // by the hour letter, gives 2 days plus 4 hours.
            Duration = TimeSpan.FromDays(days) + TimeSpan.FromHours(hours) + TimeSpan.FromMinutes(mins);

            // The type follows the units found: any day value makes it FullWorkingDays, otherwise
            // it becomes TotalWorkingHours.
            if (bDays)
            {
                DurationType = TaskItem.DurationTypes.FullWorkingDays;
            }
            else
            {
                DurationType = TaskItem.DurationTypes.TotalWorkingHours;
            }
            return true;
        }
    }
}
