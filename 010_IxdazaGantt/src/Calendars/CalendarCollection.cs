/*
 * Holds a chart's calendars and keeps the references between them coherent. AddDefaultCalendar
 * makes sure the Guid.Empty calendar exists. OnItemRemoved points calendars, tasks and resources
 * away from a removed calendar, and FixConsistency repairs inheritance keys that name missing
 * calendars or form cycles. CombinedCalendar answers working-time questions for a resource on a
 * task by merging the two calendars' daily intervals according to its mode.
 */
using System;
using System.Collections.Generic;

namespace Ixdaza.Gantt.Calendars
{
    /// <summary>
    /// The calendars of a chart; it always holds the default calendar (key Guid.Empty) once
    /// AddDefaultCalendar has run.
    /// </summary>
    [Serializable]
    public class CalendarCollection : BaseItemCollection<Calendar>
    {
        public CalendarCollection()
        {
        }

        public CalendarCollection(Gantt ganttControl)
            : base(ganttControl)
        {
        }

        /// <summary>
        /// Adds the default calendar at the top when the list has none.
        /// </summary>
        public void AddDefaultCalendar()
        {
            // Checking by key first makes the call repeatable; the new default calendar goes to
            // index 0 so it is listed first.
            if (FindItemByKey(Guid.Empty.ToString()) != null) return;
            Insert(0, Calendar.CreateDefaultCalendar());
        }

        /// <summary>
        /// The default calendar, or null.
        /// </summary>
        public Calendar DefaultCalendar
        {
            // Looked up by key on each read, so it reflects removals and reinsertions.
            get { return FindItemByKey(Guid.Empty.ToString()); }
        }

        /// <summary>
        /// The calendars tasks can use (not resource calendars).
        /// </summary>
        public List<Calendar> TaskCalendars
        {
            get
            {
                // A fresh list is built on each read; adding to it or removing from it does not
                // change the collection.
                List<Calendar> list = new List<Calendar>();
                foreach (Calendar c in this)
                {
                    if (!c.IsResourceCalendar) list.Add(c);
                }
                return list;
            }
        }

        /// <summary>
        /// Tasks and resources using a removed calendar fall back to the default calendar, and
        /// calendars inheriting from it inherit from the default calendar.
        /// </summary>
        protected override void OnItemRemoved(Calendar item)
        {
            Gantt gantt = GanttControl;
            // Only the chart's own calendar list updates the chart; a collection that is not
            // gantt.CalendarList changes nothing outside itself.
            if (gantt == null || !ReferenceEquals(this, gantt.CalendarList)) return;
            foreach (Calendar c in this)
            {
                // Dependants of the removed calendar are moved to the default key; the default
                // calendar itself gets null so it never inherits from itself.
                if (c.InheritedCalendarKey == item.Key) c.InheritedCalendarKey = c.IsDefaultCalendar ? null : Guid.Empty.ToString();
            }
            if (gantt.Tasks != null)
            {
                foreach (TaskItem t in gantt.Tasks)
                {
                    // Setting the key to null detaches each task and resource from the removed
                    // calendar.
                    if (t.CalendarKey == item.Key) t.CalendarKey = null;
                }
            }
            if (gantt.Resources != null)
            {
                foreach (ResourceItem r in gantt.Resources)
                {
                    if (r.CalendarKey == item.Key) r.CalendarKey = null;
                }
            }
        }

        /// <summary>
        /// Drops inheritance from missing calendars and breaks inheritance cycles.
        /// </summary>
        public void FixConsistency(CalendarCollection collection)
        {
            // Base checks run first; then each calendar's inheritance key is checked against the
            // same collection passed in.
            base.FixConsistency(collection);
            foreach (Calendar c in collection)
            {
                if (c.InheritedCalendarKey == null) continue;
                if (collection.FindItemByKey(c.InheritedCalendarKey) == null)
                {
                    // A dangling key is cleared and the cycle walk is skipped for this calendar.
                    c.InheritedCalendarKey = null;
                    continue;
                }
                // Walks up the chain from c, recording keys; reaching a key already recorded means
                // a cycle. Example: A inherits from B and B from A. For A the walk records A, then
                // B, then meets A again and clears A's key. B's walk then ends at A, which now has
                // no parent, so B keeps inheriting from A.
                HashSet<string> seen = new HashSet<string>();
                seen.Add(c.Key);
                Calendar p = collection.FindItemByKey(c.InheritedCalendarKey);
                while (p != null)
                {
                    if (!seen.Add(p.Key))
                    {
                        c.InheritedCalendarKey = null;
                        break;
                    }
                    // The walk also ends when a parent has no key or its key finds no calendar.
                    p = p.InheritedCalendarKey == null ? null : collection.FindItemByKey(p.InheritedCalendarKey);
                }
            }
        }
    }

    /// <summary>
    /// Working time of a resource on a task: its calendar and the task's calendar combined by
    /// a TaskCalendarCombinationModes.
    /// </summary>
    public class CombinedCalendar : IWorkingTimeSource
    {
        private readonly Calendar m_ResourceCalendar;
        private readonly Calendar m_TaskCalendar;
        private readonly TaskCalendarCombinationModes m_Mode;

        /// <summary>
        /// Null calendars are replaced by Calendar.StandardCalendar, so every mode has two
        /// calendars to work from.
        /// </summary>
        public CombinedCalendar(Calendar resourceCalendar, Calendar taskCalendar, TaskCalendarCombinationModes mode)
        {
            m_ResourceCalendar = resourceCalendar ?? Calendar.StandardCalendar;
            m_TaskCalendar = taskCalendar ?? Calendar.StandardCalendar;
            m_Mode = mode;
        }

        public Calendar ResourceCalendar
        {
            get { return m_ResourceCalendar; }
        }

        public Calendar TaskCalendar
        {
            get { return m_TaskCalendar; }
        }

        public TaskCalendarCombinationModes Mode
        {
            get { return m_Mode; }
        }

        public double[] GetWorkingIntervals(DateTime day)
        {
            // Each call asks the calendars for that day's intervals afresh. Any value not matched
            // by the first three cases, Intersection included, falls to the default branch and
            // intersects the two calendars' intervals.
            switch (m_Mode)
            {
                case TaskCalendarCombinationModes.UseResourceCalendar:
                    return m_ResourceCalendar.GetWorkingIntervals(day);
                case TaskCalendarCombinationModes.UseTaskCalendar:
                    return m_TaskCalendar.GetWorkingIntervals(day);
                case TaskCalendarCombinationModes.Union:
                    return WorkingTimeCalculator.Union(m_ResourceCalendar.GetWorkingIntervals(day), m_TaskCalendar.GetWorkingIntervals(day));
                default:
                    return WorkingTimeCalculator.Intersect(m_ResourceCalendar.GetWorkingIntervals(day), m_TaskCalendar.GetWorkingIntervals(day));
            }
        }

        /// <summary>
        /// The range and day queries hand this combined source, not either underlying calendar, to
        /// WorkingTimeCalculator.
        /// </summary>
        public TimeSpan WorkingHoursInRange(DateTime start, DateTime end)
        {
            return WorkingTimeCalculator.WorkingHoursInRange(this, start, end);
        }

        public double WorkingDaysInRange(DateTime start, DateTime end)
        {
            return WorkingTimeCalculator.WorkingDaysInRange(this, start, end);
        }

        public bool IsWorkingDay(DateTime day)
        {
            return WorkingTimeCalculator.IsWorkingDay(this, day);
        }

        public bool IsWorkingTime(DateTime date)
        {
            return WorkingTimeCalculator.IsWorkingTime(this, date);
        }
    }
}
