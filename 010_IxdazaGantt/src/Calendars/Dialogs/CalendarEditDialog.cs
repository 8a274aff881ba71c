/*
 * Builds the whole form in code, placing controls top to bottom with a running y coordinate, and
 * loads the given calendar into them. Exceptions are edited on a list of clones, so Add and Remove
 * touch only that list until OK. The OK handler checks the name and every checked day's spans
 * before writing anything. It then sets text, kind, inheritance, a newly built working week and,
 * when needed, a new exception collection on the calendar. Cancel writes nothing back.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace Ixdaza.Gantt.Calendars.Dialogs
{
    /// <summary>
    /// Edits one calendar: name, kind, the calendar it inherits from, the working week (per day:
    /// working or not, and its working spans such as "08:00-12:00, 13:00-17:00"; empty spans
    /// take the inherited ones) and the exceptions (holidays and special days).
    /// </summary>
    public class CalendarEditDialog : Form
    {
        private readonly Calendar m_Calendar;
        private readonly IList<Calendar> m_Calendars;
        private readonly TextBox txtName = new TextBox();
        private readonly CheckBox chkResourceCalendar = new CheckBox();
        private readonly ComboBox cboInherited = new ComboBox();
        /// <summary>
        /// Entry i of chkDays and of txtHours belongs to the day WeekOrder[i].
        /// </summary>
        private readonly CheckBox[] chkDays = new CheckBox[7];
        private readonly TextBox[] txtHours = new TextBox[7];
        private readonly ListView lvExceptions = new ListView();
        private readonly DateTimePicker dtpExFrom = new DateTimePicker();
        private readonly DateTimePicker dtpExTo = new DateTimePicker();
        private readonly CheckBox chkExWorking = new CheckBox();
        private readonly TextBox txtExHours = new TextBox();
        /// <summary>
        /// Working copies of the calendar's exceptions, plus ones added in the dialog; they become
        /// the calendar's list only on OK.
        /// </summary>
        private readonly List<CalendarException> m_Exceptions = new List<CalendarException>();
        /// <summary>
        /// Whether the calendar had its own exception list when opened; OK uses it to keep an own
        /// list even after every exception was removed.
        /// </summary>
        private readonly bool m_OwnExceptions;

        /// <summary>
        /// Entry of the inheritance choice list (null key: no inheritance).
        /// </summary>
        private class CalendarChoice
        {
            public readonly string Key;
            public readonly string Text;

            public CalendarChoice(string key, string text)
            {
                Key = key;
                Text = text;
            }

            public override string ToString()
            {
                return Text;
            }
        }

        /// <summary>
        /// Display order of the week, Monday first, whereas DayOfWeek itself starts at Sunday
        /// (value 0).
        /// </summary>
        private static readonly DayOfWeek[] WeekOrder = new DayOfWeek[]
        {
            DayOfWeek.Monday, DayOfWeek.Tuesday, DayOfWeek.Wednesday, DayOfWeek.Thursday,
            DayOfWeek.Friday, DayOfWeek.Saturday, DayOfWeek.Sunday
        };

        /// <summary>
        /// calendar is edited in place on OK; calendars lists the calendars it may inherit from.
        /// </summary>
        public CalendarEditDialog(Calendar calendar, IList<Calendar> calendars)
        {
            m_Calendar = calendar;
            // A null list is treated as no calendars, which leaves only the no-inheritance choice.
            m_Calendars = calendars ?? new List<Calendar>();
            Text = Properties.Resources.CalendarEditDialogTitle;
            Font = SystemFonts.IconTitleFont;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(520, 520);

            // y is the running top edge; each row adds its height plus a gap, and text boxes sit a
            // few pixels higher to line up with their labels.
            int y = 10;
            AddLabel(Properties.Resources.LabelName, 10, y);
            txtName.SetBounds(150, y - 3, 360, 22);
            y += 28;
            chkResourceCalendar.Text = Properties.Resources.LabelResourceCalendar;
            chkResourceCalendar.SetBounds(150, y, 360, 20);
            y += 26;
            AddLabel(Properties.Resources.LabelInheritedCalendar, 10, y);
            cboInherited.DropDownStyle = ComboBoxStyle.DropDownList;
            cboInherited.SetBounds(150, y - 3, 360, 22);
            y += 32;
            AddLabel(Properties.Resources.LabelWorkingWeek, 10, y);
            y += 20;
            for (int i = 0; i < 7; i++)
            {
                DayOfWeek d = WeekOrder[i];
                chkDays[i] = new CheckBox();
                chkDays[i].Text = CultureInfo.CurrentCulture.DateTimeFormat.GetDayName(d);
                chkDays[i].SetBounds(20, y, 125, 20);
                txtHours[i] = new TextBox();
                txtHours[i].SetBounds(150, y - 1, 360, 22);
                // A per-iteration copy is needed: without it the lambda would capture the shared
                // loop variable i, which is 7 once the loop ends, and would index past the arrays.
                int index = i;
                // Unchecking a day disables its span box; OK then ignores that box's text.
                chkDays[i].CheckedChanged += (s, e) => txtHours[index].Enabled = chkDays[index].Checked;
                Controls.Add(chkDays[i]);
                Controls.Add(txtHours[i]);
                y += 26;
            }
            y += 6;
            AddLabel(Properties.Resources.LabelExceptions, 10, y);
            y += 20;
            lvExceptions.View = View.Details;
            lvExceptions.FullRowSelect = true;
            lvExceptions.HideSelection = false;
            lvExceptions.Columns.Add(Properties.Resources.ColumnFrom, 100);
            lvExceptions.Columns.Add(Properties.Resources.ColumnTo, 100);
            lvExceptions.Columns.Add(Properties.Resources.ColumnWorking, 70);
            lvExceptions.Columns.Add(Properties.Resources.ColumnHours, 160);
            lvExceptions.SetBounds(10, y, 500, 90);
            y += 96;
            dtpExFrom.Format = DateTimePickerFormat.Short;
            dtpExFrom.SetBounds(10, y, 100, 22);
            dtpExTo.Format = DateTimePickerFormat.Short;
            dtpExTo.SetBounds(115, y, 100, 22);
            chkExWorking.Text = Properties.Resources.ColumnWorking;
            chkExWorking.SetBounds(222, y, 80, 20);
            txtExHours.SetBounds(305, y - 1, 205, 22);
            y += 28;
            Button cmdExAdd = new Button();
            cmdExAdd.Text = Properties.Resources.ButtonAdd;
            cmdExAdd.SetBounds(10, y, 90, 24);
            cmdExAdd.Click += cmdExAdd_Click;
            Button cmdExRemove = new Button();
            cmdExRemove.Text = Properties.Resources.ButtonRemove;
            cmdExRemove.SetBounds(105, y, 90, 24);
            cmdExRemove.Click += cmdExRemove_Click;

            Button cmdOK = new Button();
            cmdOK.Text = Properties.Resources.ButtonOK;
            cmdOK.SetBounds(350, ClientSize.Height - 34, 75, 26);
            cmdOK.Click += cmdOK_Click;
            Button cmdCancel = new Button();
            cmdCancel.Text = Properties.Resources.ButtonCancel;
            // Cancel closes the dialog through DialogResult alone; no handler writes to the
            // calendar.
            cmdCancel.DialogResult = DialogResult.Cancel;
            cmdCancel.SetBounds(435, ClientSize.Height - 34, 75, 26);

            Controls.AddRange(new Control[] { txtName, chkResourceCalendar, cboInherited, lvExceptions, dtpExFrom, dtpExTo, chkExWorking, txtExHours, cmdExAdd, cmdExRemove, cmdOK, cmdCancel });
            AcceptButton = cmdOK;
            CancelButton = cmdCancel;

            // fill
            txtName.Text = calendar.Text;
            chkResourceCalendar.Checked = calendar.IsResourceCalendar;
            // Entry 0 is the no-inheritance choice, and it stays selected when the calendar's
            // current parent is not offered.
            cboInherited.Items.Add(new CalendarChoice(null, Properties.Resources.NoInheritance));
            int selected = 0;
            foreach (Calendar c in m_Calendars)
            {
                // The calendar itself and every calendar that inherits from it, directly or
                // further down, are left out, so the choice cannot form a cycle; e.g. if B
                // inherits from A, editing A does not offer B.
                if (c.Key == calendar.Key || InheritsFrom(c, calendar)) continue;
                cboInherited.Items.Add(new CalendarChoice(c.Key, c.Text));
                if (c.Key == calendar.InheritedCalendarKey) selected = cboInherited.Items.Count - 1;
            }
            cboInherited.SelectedIndex = selected;
            for (int i = 0; i < 7; i++)
            {
                DayOfWeek d = WeekOrder[i];
                // The check shows the effective state, own or inherited, while the text shows only
                // the calendar's own spans; an empty box means the day takes its spans by
                // inheritance.
                chkDays[i].Checked = calendar.IsWorkingDay(d);
                WorkingHourCollection own = calendar.WorkingDays == null ? null : calendar.WorkingDays.WorkingHours(d);
                txtHours[i].Text = own == null ? "" : own.ToString();
                txtHours[i].Enabled = chkDays[i].Checked;
            }
            m_OwnExceptions = calendar.Exceptions != null;
            if (calendar.Exceptions != null)
            {
                // Clones keep dialog edits off the calendar's own exception objects until OK.
                foreach (CalendarException ex in calendar.Exceptions) m_Exceptions.Add(ex.Clone());
            }
            RefreshExceptions();
        }

        /// <summary>
        /// Follows InheritedCalendarKey from c through m_Calendars. The walk stops on a null key,
        /// on a key not in the list, or after 64 steps. It returns true only when some key on the
        /// way equals ancestor.Key. Example: C inherits from B and B from A, so InheritsFrom(C, A)
        /// checks B, then A, and returns true.
        /// </summary>
        private bool InheritsFrom(Calendar c, Calendar ancestor)
        {
            int depth = 0;
            string key = c.InheritedCalendarKey;
            while (key != null && depth++ < 64)
            {
                if (key == ancestor.Key) return true;
                Calendar next = null;
                foreach (Calendar x in m_Calendars)
                {
                    if (x.Key == key)
                    {
                        next = x;
                        break;
                    }
                }
                key = next == null ? null : next.InheritedCalendarKey;
            }
            return false;
        }

        private void AddLabel(string text, int x, int y)
        {
            Label l = new Label();
            l.Text = text;
            l.SetBounds(x, y, 135, 18);
            Controls.Add(l);
        }

        private void RefreshExceptions()
        {
            // The list view is rebuilt from m_Exceptions each time; Tag keeps the exception object
            // so removal can find it by reference.
            lvExceptions.Items.Clear();
            foreach (CalendarException ex in m_Exceptions)
            {
                ListViewItem lvi = new ListViewItem(ex.StartDate.ToShortDateString());
                lvi.SubItems.Add(ex.EndDate.ToShortDateString());
                lvi.SubItems.Add(ex.IsWorking ? "x" : "");
                lvi.SubItems.Add(ex.WorkingHours == null ? "" : ex.WorkingHours.ToString());
                lvi.Tag = ex;
                lvExceptions.Items.Add(lvi);
            }
        }

        private void cmdExAdd_Click(object sender, EventArgs e)
        {
            WorkingHourCollection hours = null;
            // Spans are read only for a working exception with text. Otherwise WorkingHours stays
            // null, and for a working exception Calendar.GetWorkingIntervals then uses the
            // weekday's spans.
            if (chkExWorking.Checked && txtExHours.Text.Trim().Length > 0)
            {
                if (!TryParseHours(txtExHours.Text, out hours))
                {
                    Helpers.ErrMsgBox(Properties.Resources.Message_InvalidWorkingHours);
                    return;
                }
            }
            CalendarException ex = new CalendarException(dtpExFrom.Value, dtpExTo.Value, chkExWorking.Checked);
            ex.WorkingHours = hours;
            m_Exceptions.Add(ex);
            RefreshExceptions();
        }

        private void cmdExRemove_Click(object sender, EventArgs e)
        {
            // Only the first selected row is removed, matched by reference through its Tag.
            if (lvExceptions.SelectedItems.Count == 0) return;
            m_Exceptions.Remove((CalendarException)lvExceptions.SelectedItems[0].Tag);
            RefreshExceptions();
        }

        /// <summary>
        /// Reads spans such as "08:00-12:00, 13:00-17:00" or "8-12;13-17".
        /// </summary>
        public static bool TryParseHours(string text, out WorkingHourCollection hours)
        {
            // Commas and semicolons split the text and empty pieces are dropped, so blank or ","
            // input returns true with an empty collection. Each piece needs exactly one '-' and an
            // end after its start: "8-12;13-17" gives 8 to 12 and 13 to 17, while "17-8" or "22-6"
            // fails. On failure hours holds the spans parsed so far.
            hours = new WorkingHourCollection();
            foreach (string part in text.Split(new char[] { ',', ';' }, StringSplitOptions.RemoveEmptyEntries))
            {
                string[] ends = part.Split('-');
                if (ends.Length != 2) return false;
                double from, to;
                if (!TryParseHour(ends[0], out from) || !TryParseHour(ends[1], out to) || to <= from) return false;
                hours.Add(from, to);
            }
            return true;
        }

        private static bool TryParseHour(string text, out double hour)
        {
            // Accepts "H" or "H:MM" in invariant digits: "8:30" gives 8.5 and "24" gives 24, while
            // "24:30", "25" and "8:60" fail. An empty end, as in "8-", fails the integer parse.
            hour = 0;
            text = text.Trim();
            string[] parts = text.Split(':');
            int h, m = 0;
            if (parts.Length < 1 || parts.Length > 2) return false;
            if (!int.TryParse(parts[0], NumberStyles.Integer, CultureInfo.InvariantCulture, out h)) return false;
            if (parts.Length == 2 && !int.TryParse(parts[1], NumberStyles.Integer, CultureInfo.InvariantCulture, out m)) return false;
            if (h < 0 || h > 24 || m < 0 || m > 59 || (h == 24 && m > 0)) return false;
            hour = h + m / 60.0;
            return true;
        }

        private void cmdOK_Click(object sender, EventArgs e)
        {
            // All checks run before the first write, so a rejected name or span leaves the
            // calendar untouched.
            if (txtName.Text.Trim().Length == 0)
            {
                Helpers.ErrMsgBox(Properties.Resources.Message_PleaseEnterName);
                return;
            }
            WorkingHourCollection[] parsed = new WorkingHourCollection[7];
            for (int i = 0; i < 7; i++)
            {
                // Unchecked days and empty boxes are skipped, which leaves parsed[i] null; the
                // first bad box gets focus, and its day's name appears in the message.
                if (!chkDays[i].Checked || txtHours[i].Text.Trim().Length == 0) continue;
                if (!TryParseHours(txtHours[i].Text, out parsed[i]))
                {
                    Helpers.ErrMsgBox(Properties.Resources.Message_InvalidWorkingHours + " (" + chkDays[i].Text + ")");
                    txtHours[i].Focus();
                    return;
                }
            }
            m_Calendar.Text = txtName.Text.Trim();
            m_Calendar.IsResourceCalendar = chkResourceCalendar.Checked;
            CalendarChoice choice = cboInherited.SelectedItem as CalendarChoice;
            // Set before the span fill below, which tests the new inheritance choice.
            m_Calendar.InheritedCalendarKey = choice == null ? null : choice.Key;
            // A new week replaces whatever the calendar had, so after OK the calendar always has
            // its own week, and a day without own spans takes them by inheritance.
            WorkingDays week = new WorkingDays();
            for (int i = 0; i < 7; i++)
            {
                week.SetWorkingDay(WeekOrder[i], chkDays[i].Checked);
                // An empty parsed collection, from input such as ",", counts as no own spans.
                if (parsed[i] != null && parsed[i].Count > 0) week.SetWorkingHours(WeekOrder[i], parsed[i]);
            }
            // A calendar inheriting from nothing needs own spans for its working days.
            if (m_Calendar.InheritedCalendarKey == null)
            {
                for (int i = 0; i < 7; i++)
                {
                    if (chkDays[i].Checked && week.WorkingHours(WeekOrder[i]) == null)
                    {
                        // Each day gets a separate copy of the standard spans, since
                        // Calendar.GetWorkingHours returns a clone on each call.
                        week.SetWorkingHours(WeekOrder[i], Calendar.StandardCalendar.GetWorkingHours(DayOfWeek.Monday));
                    }
                }
            }
            m_Calendar.WorkingDays = week;
            // A new list is written when the calendar had one, when any exception exists, or when
            // there is no parent. A calendar that inherits and had no list keeps Exceptions null
            // and so still uses its parent's exceptions. Example: a calendar opened with two own
            // exceptions, both removed, gets an empty own list on OK.
            if (m_OwnExceptions || m_Exceptions.Count > 0 || m_Calendar.InheritedCalendarKey == null)
            {
                CalendarExceptionCollection exceptions = new CalendarExceptionCollection();
                foreach (CalendarException ex in m_Exceptions) exceptions.Add(ex);
                m_Calendar.Exceptions = exceptions;
            }
            // Setting DialogResult closes the modal dialog with OK once the calendar holds the new
            // values.
            DialogResult = DialogResult.OK;
        }
    }
}
