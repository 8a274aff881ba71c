/*
 * Holds the data a working calendar is built from: working spans in hours, the spans of one day, a
 * seven-day working week and dated exceptions to it. A WorkingHour is a start/end pair that
 * WorkingHourCollection groups per day; WorkingDays keeps one flag and one optional collection for
 * each DayOfWeek. A CalendarException marks a range of whole days as off or as worked with its own
 * spans, and CalendarExceptionCollection finds the one that applies to a day. Each Clone method
 * copies nested collections too, so a copy can be edited without changing its source.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;

namespace Ixdaza.Gantt.Calendars
{
    /// <summary>
    /// A span of working time within a day, in hours from midnight (8.5 = 08:30). Values beyond
    /// 0..24 are clamped when the calendar works with them.
    /// </summary>
    [Serializable]
    public class WorkingHour
    {
        /// <summary>
        /// Stored exactly as given, with no clamping and no check against the end hour; only Hours
        /// and the calculator clamp it.
        /// </summary>
        private double m_StartHour;
        private double m_EndHour;

        public WorkingHour()
        {
        }

        public WorkingHour(double startHour, double endHour)
        {
            m_StartHour = startHour;
            m_EndHour = endHour;
        }

        public double StartHour
        {
            get { return m_StartHour; }
            set { m_StartHour = value; }
        }

        public double EndHour
        {
            get { return m_EndHour; }
            set { m_EndHour = value; }
        }

        /// <summary>
        /// Length of the span in hours (0 for an empty or reversed span).
        /// </summary>
        public double Hours
        {
            get
            {
                // Clamping keeps out-of-day values from counting: 22..26 gives 22..24, or 2 hours,
                // and a reversed 17..8 gives 0.
                double s = Math.Max(0, Math.Min(24, m_StartHour));
                double e = Math.Max(0, Math.Min(24, m_EndHour));
                return Math.Max(0, e - s);
            }
        }

        public WorkingHour Clone()
        {
            return new WorkingHour(m_StartHour, m_EndHour);
        }

        public override string ToString()
        {
            return FormatHour(m_StartHour) + " - " + FormatHour(m_EndHour);
        }

        internal static string FormatHour(double hour)
        {
            // Rounds to whole minutes before splitting into hours and minutes: 8.5 gives 510
            // minutes and "08:30", and 24 gives "24:00".
            int minutes = (int)Math.Round(hour * 60);
            return (minutes / 60).ToString("00", CultureInfo.InvariantCulture) + ":" + (minutes % 60).ToString("00", CultureInfo.InvariantCulture);
        }
    }

    /// <summary>
    /// The working spans of one day.
    /// </summary>
    [Serializable]
    public class WorkingHourCollection : IEnumerable<WorkingHour>
    {
        /// <summary>
        /// Kept in insertion order; spans may overlap or be unsorted, and readers that need order
        /// merge them first.
        /// </summary>
        private List<WorkingHour> m_List = new List<WorkingHour>();

        public int Count
        {
            get { return m_List.Count; }
        }

        public WorkingHour this[int index]
        {
            get { return m_List[index]; }
        }

        public void Add(WorkingHour hour)
        {
            if (hour == null) throw new ArgumentNullException("hour");
            m_List.Add(hour);
        }

        public void Add(double startHour, double endHour)
        {
            // Does not check the values; an empty or reversed span is kept and later counts as
            // zero hours.
            m_List.Add(new WorkingHour(startHour, endHour));
        }

        public bool Remove(WorkingHour hour)
        {
            // WorkingHour does not override Equals, so this removes only the same instance, not an
            // equal span.
            return m_List.Remove(hour);
        }

        public void RemoveAt(int index)
        {
            m_List.RemoveAt(index);
        }

        public void Clear()
        {
            m_List.Clear();
        }

        /// <summary>
        /// Total working hours of the day (overlapping spans counted once).
        /// </summary>
        public double TotalHours
        {
            get
            {
                double total = 0;
                // Merge clamps, drops empty spans, sorts and joins overlaps into start/end pairs:
                // 8-12 and 11-14 become 8-14, so the total is 6 rather than 7.
                double[] merged = WorkingTimeCalculator.Merge(m_List);
                for (int i = 0; i < merged.Length; i += 2) total += merged[i + 1] - merged[i];
                return total;
            }
        }

        public WorkingHourCollection Clone()
        {
            WorkingHourCollection copy = new WorkingHourCollection();
            // Each span is cloned, so editing the copy's spans leaves this collection unchanged.
            foreach (WorkingHour h in m_List) copy.Add(h.Clone());
            return copy;
        }

        public IEnumerator<WorkingHour> GetEnumerator()
        {
            return m_List.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return m_List.GetEnumerator();
        }

        public override string ToString()
        {
            List<string> parts = new List<string>();
            foreach (WorkingHour h in m_List) parts.Add(h.ToString());
            return string.Join(", ", parts.ToArray());
        }
    }

    /// <summary>
    /// The working week of a calendar: which days are worked and their working spans. A day
    /// without own spans takes the spans of the inherited calendar.
    /// </summary>
    [Serializable]
    public class WorkingDays
    {
        /// <summary>
        /// Indexed by (int)DayOfWeek, Sunday 0 to Saturday 6; a new instance has every day off.
        /// </summary>
        private bool[] m_Working = new bool[7];
        /// <summary>
        /// A null entry means the day has no own spans, which is what WorkingHours reports.
        /// </summary>
        private WorkingHourCollection[] m_Hours = new WorkingHourCollection[7];

        public bool IsWorkingDay(DayOfWeek day)
        {
            return m_Working[(int)day];
        }

        public void SetWorkingDay(DayOfWeek day, bool working)
        {
            // Changes only the flag; any spans stored for the day stay in place.
            m_Working[(int)day] = working;
        }

        /// <summary>
        /// The working spans of the day, or null when the day has none of its own.
        /// </summary>
        public WorkingHourCollection WorkingHours(DayOfWeek day)
        {
            return m_Hours[(int)day];
        }

        public void SetWorkingHours(DayOfWeek day, WorkingHourCollection hours)
        {
            // Stores the given collection itself, not a copy, so later changes to it show here;
            // null clears the day's own spans.
            m_Hours[(int)day] = hours;
        }

        /// <summary>
        /// The day's own spans, created empty when missing.
        /// </summary>
        public WorkingHourCollection GetOrCreateWorkingHours(DayOfWeek day)
        {
            // Creates the collection on first use, so callers can add spans without a null check.
            if (m_Hours[(int)day] == null) m_Hours[(int)day] = new WorkingHourCollection();
            return m_Hours[(int)day];
        }

        public WorkingDays Clone()
        {
            WorkingDays copy = new WorkingDays();
            for (int i = 0; i < 7; i++)
            {
                copy.m_Working[i] = m_Working[i];
                // A day without own spans stays null in the copy rather than getting an empty
                // collection.
                copy.m_Hours[i] = m_Hours[i] == null ? null : m_Hours[i].Clone();
            }
            return copy;
        }

        /// <summary>
        /// Monday to Friday, 08:00-12:00 and 13:00-17:00.
        /// </summary>
        public static WorkingDays CreateStandardWeek()
        {
            WorkingDays wd = new WorkingDays();
            // Enum.GetValues yields each of the seven days once.
            foreach (DayOfWeek d in Enum.GetValues(typeof(DayOfWeek)))
            {
                // Saturday and Sunday get a false flag and no collection, so their spans stay
                // null.
                bool working = d != DayOfWeek.Saturday && d != DayOfWeek.Sunday;
                wd.SetWorkingDay(d, working);
                if (working)
                {
                    WorkingHourCollection hours = wd.GetOrCreateWorkingHours(d);
                    hours.Add(8, 12);
                    hours.Add(13, 17);
                }
            }
            return wd;
        }
    }

    /// <summary>
    /// A period (whole days, both ends included) that differs from the working week: a holiday
    /// (IsWorking false) or special working time.
    /// </summary>
    [Serializable]
    public class CalendarException
    {
        private DateTime m_StartDate;
        private DateTime m_EndDate;
        private bool m_IsWorking;
        private WorkingHourCollection m_WorkingHours;
        private string m_Text = "";

        public CalendarException()
        {
            // Both ends default to today's date with no time, a one-day period.
            m_StartDate = DateTime.Today;
            m_EndDate = DateTime.Today;
        }

        public CalendarException(DateTime startDate, DateTime endDate, bool isWorking)
        {
            m_StartDate = startDate.Date;
            // An end before the start is replaced by the start, so the period is then that single
            // day.
            m_EndDate = endDate.Date < startDate.Date ? startDate.Date : endDate.Date;
            m_IsWorking = isWorking;
        }

        public DateTime StartDate
        {
            get { return m_StartDate; }
            // The setters only drop the time of day; unlike the constructor they do not keep the
            // end from falling before the start, in which case Covers is false for every day.
            set { m_StartDate = value.Date; }
        }

        public DateTime EndDate
        {
            get { return m_EndDate; }
            set { m_EndDate = value.Date; }
        }

        public bool IsWorking
        {
            get { return m_IsWorking; }
            set { m_IsWorking = value; }
        }

        /// <summary>
        /// Working spans of a working exception; null means the normal spans of the weekday.
        /// </summary>
        public WorkingHourCollection WorkingHours
        {
            get { return m_WorkingHours; }
            set { m_WorkingHours = value; }
        }

        public string Text
        {
            get { return m_Text; }
            // Null is stored as an empty string, so readers never see null.
            set { m_Text = value ?? ""; }
        }

        public bool Covers(DateTime day)
        {
            DateTime d = day.Date;
            // Both bounds are midnights and the compared value is a date too, so any time on the
            // last day still counts as covered.
            return d >= m_StartDate && d <= m_EndDate;
        }

        public CalendarException Clone()
        {
            // MemberwiseClone copies the dates, flag and text; the span collection is then
            // replaced by its own clone so the two do not share it.
            CalendarException copy = (CalendarException)MemberwiseClone();
            copy.m_WorkingHours = m_WorkingHours == null ? null : m_WorkingHours.Clone();
            return copy;
        }

        public override string ToString()
        {
            // Uses the current culture's short date format.
            string range = m_StartDate == m_EndDate ? m_StartDate.ToShortDateString() : m_StartDate.ToShortDateString() + " - " + m_EndDate.ToShortDateString();
            return string.IsNullOrEmpty(m_Text) ? range : range + " " + m_Text;
        }
    }

    [Serializable]
    public class CalendarExceptionCollection : IEnumerable<CalendarException>
    {
        private List<CalendarException> m_List = new List<CalendarException>();

        public int Count
        {
            get { return m_List.Count; }
        }

        public CalendarException this[int index]
        {
            get { return m_List[index]; }
        }

        public void Add(CalendarException exception)
        {
            if (exception == null) throw new ArgumentNullException("exception");
            // There is no duplicate check; the same instance can be added more than once.
            m_List.Add(exception);
        }

        public bool Remove(CalendarException exception)
        {
            return m_List.Remove(exception);
        }

        public void RemoveAt(int index)
        {
            m_List.RemoveAt(index);
        }

        public void Clear()
        {
            m_List.Clear();
        }

        /// <summary>
        /// The last exception covering the day (later entries win), or null.
        /// </summary>
        public CalendarException Find(DateTime day)
        {
            // Scanning from the end means an exception added later overrides an earlier one
            // covering the same day.
            for (int i = m_List.Count - 1; i >= 0; i--)
            {
                if (m_List[i].Covers(day)) return m_List[i];
            }
            return null;
        }

        public CalendarExceptionCollection Clone()
        {
            CalendarExceptionCollection copy = new CalendarExceptionCollection();
            // Each exception is cloned, so the copy's entries and their spans are independent.
            foreach (CalendarException e in m_List) copy.Add(e.Clone());
            return copy;
        }

        public IEnumerator<CalendarException> GetEnumerator()
        {
            return m_List.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return m_List.GetEnumerator();
        }
    }
}
