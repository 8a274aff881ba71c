using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace Ixdaza.Gantt.Calendars
{
    /// <summary>
    /// How the calendar of a resource and the calendar of a task combine into the time the
    /// resource works on the task.
    /// </summary>
    public enum TaskCalendarCombinationModes
    {
        UseResourceCalendar,
        UseTaskCalendar,
        Intersection,
        Union
    }

    /// <summary>
    /// A working calendar: working week (days and their working spans) and exceptions
    /// (holidays, special days). What a calendar leaves open (no own week, no own spans for a
    /// day, no own exception list) comes from the calendar it inherits from. The chart's
    /// default calendar has the key Guid.Empty.
    /// </summary>
    [Serializable]
    public class Calendar : BaseItemText, IWorkingTimeSource
    {
        private static readonly Calendar s_StandardCalendar = CreateStandardCalendar();

        private WorkingDays m_WorkingDays;
        private CalendarExceptionCollection m_Exceptions;
        private string m_InheritedCalendarKey;
        private bool m_IsResourceCalendar;

        [NonSerialized]
        private Calendar m_InheritedCalendar;

        public Calendar()
        {
        }

        public Calendar(string text)
            : base(text)
        {
        }

        /// <summary>
        /// Monday to Friday, 08:00-12:00 and 13:00-17:00; used when no calendar applies.
        /// </summary>
        public static Calendar StandardCalendar
        {
            get { return s_StandardCalendar; }
        }

        private static Calendar CreateStandardCalendar()
        {
            Calendar c = new Calendar("Standard");
            c.m_WorkingDays = WorkingDays.CreateStandardWeek();
            c.m_Exceptions = new CalendarExceptionCollection();
            return c;
        }

        /// <summary>
        /// A new default calendar of a chart (key Guid.Empty, standard working week).
        /// </summary>
        public static Calendar CreateDefaultCalendar()
        {
            Calendar c = CreateStandardCalendar();
            c.Key = Guid.Empty.ToString();
            c.Text = Properties.Resources.DefaultCalendarName;
            return c;
        }

        [Browsable(false)]
        public bool IsDefaultCalendar
        {
            get { return Key == Guid.Empty.ToString(); }
        }

        /// <summary>
        /// The calendar is meant for resources (tasks do not pick it).
        /// </summary>
        public bool IsResourceCalendar
        {
            get { return m_IsResourceCalendar; }
            set
            {
                if (m_IsResourceCalendar != value)
                {
                    m_IsResourceCalendar = value;
                    OnChanged();
                }
            }
        }

        /// <summary>
        /// The own working week, or null when the week comes from the inherited calendar.
        /// </summary>
        [Browsable(false)]
        public WorkingDays WorkingDays
        {
            get { return m_WorkingDays; }
            set
            {
                m_WorkingDays = value;
                OnChanged();
            }
        }

        /// <summary>
        /// The own exceptions, or null when they come from the inherited calendar.
        /// </summary>
        [Browsable(false)]
        public CalendarExceptionCollection Exceptions
        {
            get { return m_Exceptions; }
            set
            {
                m_Exceptions = value;
                OnChanged();
            }
        }

        public string InheritedCalendarKey
        {
            get { return m_InheritedCalendarKey; }
            set
            {
                if (value == "") value = null;
                if (m_InheritedCalendarKey != value)
                {
                    m_InheritedCalendarKey = value;
                    m_InheritedCalendar = null;
                    OnChanged();
                }
            }
        }

        /// <summary>
        /// The calendar this one inherits from, or null.
        /// </summary>
        [Browsable(false)]
        public Calendar InheritedCalendar
        {
            get
            {
                if (m_InheritedCalendarKey == null || m_InheritedCalendarKey == Key) return null;
                Gantt gantt = GanttControl;
                if (gantt != null && gantt.CalendarList != null)
                {
                    Calendar c = gantt.CalendarList.FindItemByKey(m_InheritedCalendarKey);
                    if (c != null) m_InheritedCalendar = c;
                    return c;
                }
                return m_InheritedCalendar;
            }
            set
            {
                m_InheritedCalendar = value;
                InheritedCalendarKey = value == null ? null : value.Key;
                m_InheritedCalendar = value;
            }
        }

        #region editing

        /// <summary>
        /// Makes a weekday a working day or a day off. The calendar gets an own week (a copy of
        /// the inherited week) when it had none.
        /// </summary>
        public void SetWorkingDay(DayOfWeek day, bool working)
        {
            EnsureOwnWeek();
            m_WorkingDays.SetWorkingDay(day, working);
            OnChanged();
        }

        /// <summary>
        /// Adds a working span to a weekday (the first span replaces the spans the day took
        /// from the inherited calendar).
        /// </summary>
        public void AddWorkingHour(DayOfWeek day, WorkingHour hour)
        {
            EnsureOwnWeek();
            m_WorkingDays.GetOrCreateWorkingHours(day).Add(hour);
            OnChanged();
        }

        /// <summary>
        /// Removes the own spans of a weekday; it takes the inherited spans again.
        /// </summary>
        public void ClearWorkingHours(DayOfWeek day)
        {
            EnsureOwnWeek();
            m_WorkingDays.SetWorkingHours(day, null);
            OnChanged();
        }

        public void AddException(CalendarException exception)
        {
            if (m_Exceptions == null) m_Exceptions = new CalendarExceptionCollection();
            m_Exceptions.Add(exception);
            OnChanged();
        }

        private void EnsureOwnWeek()
        {
            if (m_WorkingDays != null) return;
            WorkingDays week = new WorkingDays();
            foreach (DayOfWeek d in Enum.GetValues(typeof(DayOfWeek)))
            {
                week.SetWorkingDay(d, IsWeekdayWorking(d, 0));
            }
            m_WorkingDays = week;
        }

        #endregion

        #region effective working time

        private bool IsWeekdayWorking(DayOfWeek day, int depth)
        {
            if (m_WorkingDays != null) return m_WorkingDays.IsWorkingDay(day);
            Calendar inherited = depth < 32 ? InheritedCalendar : null;
            if (inherited != null) return inherited.IsWeekdayWorking(day, depth + 1);
            return ReferenceEquals(this, s_StandardCalendar) ? false : s_StandardCalendar.IsWeekdayWorking(day, depth + 1);
        }

        private WorkingHourCollection WeekdayHours(DayOfWeek day, int depth)
        {
            if (m_WorkingDays != null)
            {
                WorkingHourCollection own = m_WorkingDays.WorkingHours(day);
                if (own != null) return own;
            }
            Calendar inherited = depth < 32 ? InheritedCalendar : null;
            if (inherited != null) return inherited.WeekdayHours(day, depth + 1);
            if (ReferenceEquals(this, s_StandardCalendar)) return null;
            WorkingHourCollection std = s_StandardCalendar.m_WorkingDays.WorkingHours(day);
            return std ?? s_StandardCalendar.m_WorkingDays.WorkingHours(DayOfWeek.Monday);
        }

        private CalendarException FindException(DateTime day, int depth)
        {
            if (m_Exceptions != null) return m_Exceptions.Find(day);
            Calendar inherited = depth < 32 ? InheritedCalendar : null;
            return inherited == null ? null : inherited.FindException(day, depth + 1);
        }

        /// <summary>
        /// The working spans of a day after inheritance and exceptions.
        /// </summary>
        public double[] GetWorkingIntervals(DateTime day)
        {
            CalendarException ex = FindException(day, 0);
            if (ex != null)
            {
                if (!ex.IsWorking) return new double[0];
                if (ex.WorkingHours != null) return WorkingTimeCalculator.Merge(ex.WorkingHours);
                return WorkingTimeCalculator.Merge(WeekdayHours(day.DayOfWeek, 0));
            }
            if (!IsWeekdayWorking(day.DayOfWeek, 0)) return new double[0];
            return WorkingTimeCalculator.Merge(WeekdayHours(day.DayOfWeek, 0));
        }

        /// <summary>
        /// True when the day has working time.
        /// </summary>
        public bool IsWorkingDay(DateTime day)
        {
            return GetWorkingIntervals(day.Date).Length > 0;
        }

        /// <summary>
        /// True when the weekday is a working day of the working week (exceptions aside).
        /// </summary>
        public bool IsWorkingDay(DayOfWeek day)
        {
            return IsWeekdayWorking(day, 0);
        }

        /// <summary>
        /// The effective working spans of a weekday (exceptions aside).
        /// </summary>
        public WorkingHourCollection GetWorkingHours(DayOfWeek day)
        {
            if (!IsWeekdayWorking(day, 0)) return new WorkingHourCollection();
            WorkingHourCollection hours = WeekdayHours(day, 0);
            return hours == null ? new WorkingHourCollection() : hours.Clone();
        }

        public bool IsWorkingTime(DateTime date)
        {
            return WorkingTimeCalculator.IsWorkingTime(this, date);
        }

        public TimeSpan WorkingHoursInRange(DateTime start, DateTime end)
        {
            return WorkingTimeCalculator.WorkingHoursInRange(this, start, end);
        }

        public double WorkingDaysInRange(DateTime start, DateTime end)
        {
            return WorkingTimeCalculator.WorkingDaysInRange(this, start, end);
        }

        public DateTime AddWorkingTime(DateTime start, TimeSpan time)
        {
            return WorkingTimeCalculator.AddWorkingTime(this, start, time);
        }

        public DateTime AddWorkingDays(DateTime start, double days)
        {
            return WorkingTimeCalculator.AddWorkingDays(this, start, days);
        }

        public DateTime NextWorkingDayStart(DateTime date)
        {
            return WorkingTimeCalculator.NextWorkingDayStart(this, date);
        }

        public DateTime PreviousWorkingDayEnd(DateTime date)
        {
            return WorkingTimeCalculator.PreviousWorkingDayEnd(this, date);
        }

        public DateTime NextWorkingTime(DateTime date)
        {
            return WorkingTimeCalculator.NextWorkingTime(this, date);
        }

        public DateTime PreviousWorkingTime(DateTime date)
        {
            return WorkingTimeCalculator.PreviousWorkingTime(this, date);
        }

        /// <summary>
        /// Average working hours of a working day of the week (for converting days to hours).
        /// </summary>
        public double HoursPerWorkingDay
        {
            get
            {
                double total = 0;
                int days = 0;
                foreach (DayOfWeek d in Enum.GetValues(typeof(DayOfWeek)))
                {
                    if (!IsWeekdayWorking(d, 0)) continue;
                    WorkingHourCollection h = WeekdayHours(d, 0);
                    total += h == null ? 0 : h.TotalHours;
                    days++;
                }
                return days == 0 ? 0 : total / days;
            }
        }

        #endregion

        /// <summary>
        /// Takes over text, description, kind, inheritance, working week and exceptions of
        /// another calendar (copies; the key stays).
        /// </summary>
        public void Assign(Calendar source)
        {
            if (source == null || ReferenceEquals(source, this)) return;
            Text = source.Text;
            Description = source.Description;
            m_IsResourceCalendar = source.m_IsResourceCalendar;
            m_InheritedCalendarKey = source.m_InheritedCalendarKey == Key ? null : source.m_InheritedCalendarKey;
            m_InheritedCalendar = null;
            m_WorkingDays = source.m_WorkingDays == null ? null : source.m_WorkingDays.Clone();
            m_Exceptions = source.m_Exceptions == null ? null : source.m_Exceptions.Clone();
            OnChanged();
        }

        /// <summary>
        /// Copy with the same key and own copies of week and exceptions.
        /// </summary>
        public override object Clone()
        {
            Calendar copy = (Calendar)base.Clone();
            copy.m_InheritedCalendar = m_InheritedCalendar;
            return copy;
        }

        internal override void FinalizeDeSerialization(Gantt ganttControl)
        {
            base.FinalizeDeSerialization(ganttControl);
            m_InheritedCalendar = null;
        }
    }
}
