/*
 * Records which tasks load a resource and turns that record into a load array over time. Each
 * ResourceAllocation copies a task's key, start, end and combined calendar when it is made, with
 * the units assigned, so later edits to the task show only after the allocation is rebuilt.
 * ResourceAllocationCollection holds the allocations of one resource. Callers fill it through
 * AddAllocation and can drop one project's entries with ClearAllocations. DayMatrix reads the load
 * by splitting every allocation over the time steps it overlaps and dividing by the resource's
 * MaxUnits.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Ixdaza.Gantt.Calendars;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// One task's claim on a resource: the task's dates and the units assigned.
    /// </summary>
    public class ResourceAllocation
    {
        private readonly clsProject m_Project;
        private readonly string m_TaskKey;
        private readonly DateTime m_StartDate;
        private readonly DateTime m_EndDate;
        private readonly double m_Unit;
        private readonly Calendar m_TaskCalendar;

        /// <summary>
        /// The task's dates and calendar are read once, here; task must not be null, which
        /// AddAllocation checks before calling this.
        /// </summary>
        public ResourceAllocation(clsProject project, TaskItem task, double unit)
        {
            m_Project = project;
            m_TaskKey = task.Key;
            m_StartDate = task.StartDate;
            m_EndDate = task.EndDate;
            m_Unit = unit;
            m_TaskCalendar = task.CombinedCalendar;
        }

        public clsProject Project
        {
            get { return m_Project; }
        }

        public string TaskKey
        {
            get { return m_TaskKey; }
        }

        public DateTime StartDate
        {
            get { return m_StartDate; }
        }

        public DateTime EndDate
        {
            get { return m_EndDate; }
        }

        public double Unit
        {
            get { return m_Unit; }
        }

        public Calendar TaskCalendar
        {
            get { return m_TaskCalendar; }
        }
    }

    /// <summary>
    /// The allocations of one resource and the load they put on it over time.
    /// </summary>
    public class ResourceAllocationCollection : IEnumerable<ResourceAllocation>
    {
        /// <summary>Largest number of time steps a load matrix is built for.</summary>
        public const int MaxMatrixLength = 4000000;

        private readonly List<ResourceAllocation> m_List = new List<ResourceAllocation>();
        private readonly ResourceItem m_Owner;

        public ResourceAllocationCollection(ResourceItem owner)
        {
            m_Owner = owner;
        }

        public int Count
        {
            get { return m_List.Count; }
        }

        public ResourceAllocation this[int index]
        {
            get { return m_List[index]; }
        }

        /// <summary>
        /// Removes the allocations of the given project (all of them when project is null).
        /// </summary>
        public void ClearAllocations(clsProject project)
        {
            // A null project empties the list; otherwise entries of that project and entries made
            // without a project are both removed.
            if (project == null) m_List.Clear();
            else m_List.RemoveAll(a => ReferenceEquals(a.Project, project) || a.Project == null);
        }

        public ResourceAllocation AddAllocation(clsProject project, TaskItem task, double unit)
        {
            if (task == null) throw new ArgumentNullException("task");
            ResourceAllocation a = new ResourceAllocation(project, task, unit);
            m_List.Add(a);
            return a;
        }

        /// <summary>
        /// Orders the allocations by start, then end.
        /// </summary>
        public void Sort()
        {
            // Allocations with equal starts are ordered by end date; fully equal ones may end up
            // in any order, since List.Sort is not stable.
            m_List.Sort((a, b) =>
            {
                int c = a.StartDate.CompareTo(b.StartDate);
                return c != 0 ? c : a.EndDate.CompareTo(b.EndDate);
            });
        }

        /// <summary>
        /// Load of the resource per time step of the granularity from minDate to maxDate, in
        /// units of the resource's capacity (1 = fully loaded). A step whose load falls on time
        /// the resource does not work (by drawMode: days off, hours off, or never for Full)
        /// holds the load as a negative number.
        /// </summary>
        public float[] DayMatrix(DateTime minDate, DateTime maxDate, ResourceItem resource, Granularities granularity, Gantt.ResourceBarDrawModes drawMode)
        {
            // MaxValue and MinValue are the unset dates groups use, so an unset or empty range
            // gives an empty array instead of a huge one.
            if (maxDate <= minDate || minDate == DateTime.MaxValue || maxDate == DateTime.MinValue) return new float[0];
            double factor = GranularityHelpers.GetDayFactor(granularity);
            // Steps per day times days, rounded up: 3.5 days with a factor of 1 gives 4 steps, the
            // last running past maxDate; the length is then capped at MaxMatrixLength, and load
            // beyond the cap is dropped.
            double steps = Math.Ceiling((maxDate - minDate).TotalDays * factor);
            if (steps <= 0) return new float[0];
            int length = (int)Math.Min(MaxMatrixLength, steps);
            // Step length in ticks: with a factor of 24 each step is 36,000,000,000 ticks, one
            // hour.
            long stepTicks = (long)(TimeSpan.TicksPerDay / factor);

            // Auto follows the header: hour-level checks when working hours are shown, day-level
            // checks otherwise.
            if (drawMode == Gantt.ResourceBarDrawModes.Auto)
            {
                bool hours = resource != null && resource.GanttControl != null && resource.GanttControl.HeaderManager != null && resource.GanttControl.HeaderManager.WorkingHoursVisible;
                drawMode = hours ? Gantt.ResourceBarDrawModes.WorkingHours : Gantt.ResourceBarDrawModes.WorkingDays;
            }
            // A capacity of zero or less falls back to 1 so the division below stays finite.
            double capacity = resource == null ? 1.0 : resource.MaxUnits;
            if (capacity <= 0) capacity = 1.0;

            // Working and off-time load are summed apart so that a step can tell which kind it
            // holds.
            double[] working = new double[length];
            double[] offTime = new double[length];
            Calendar resourceCalendar = resource == null ? Calendar.StandardCalendar : resource.CombinedCalendar;
            TaskCalendarCombinationModes mode = resource == null ? TaskCalendarCombinationModes.Intersection : resource.TaskCalendarCombinationMode;

            foreach (ResourceAllocation a in m_List)
            {
                // Allocations with no length or no units add nothing and are skipped.
                if (a.EndDate <= a.StartDate || a.Unit <= 0) continue;
                CombinedCalendar calendar = new CombinedCalendar(resourceCalendar, a.TaskCalendar, mode);
                long fromTicks = (a.StartDate - minDate).Ticks;
                long toTicks = (a.EndDate - minDate).Ticks;
                // Steps touched by the allocation, clipped to the array; parts before minDate or
                // after the last step are not counted.
                int first = (int)Math.Max(0, Math.Floor((double)fromTicks / stepTicks));
                int last = (int)Math.Min(length, Math.Ceiling((double)toTicks / stepTicks));
                for (int i = first; i < last; i++)
                {
                    long stepStart = i * stepTicks;
                    long stepEnd = stepStart + stepTicks;
                    long overlap = Math.Min(stepEnd, toTicks) - Math.Max(stepStart, fromTicks);
                    if (overlap <= 0) continue;
                    // Load is scaled by the share of the step covered: daily steps, 1 unit from
                    // noon of step 0 to the end of step 1, capacity 2, gives 0.25 in step 0 and
                    // 0.5 in step 1.
                    double load = a.Unit * overlap / stepTicks / capacity;
                    // The middle of the step alone decides whether the whole step counts as
                    // working time.
                    DateTime middle = minDate.AddTicks(stepStart + stepTicks / 2);
                    bool isWorking;
                    switch (drawMode)
                    {
                        case Gantt.ResourceBarDrawModes.WorkingDays:
                            isWorking = calendar.IsWorkingDay(middle.Date);
                            break;
                        case Gantt.ResourceBarDrawModes.WorkingHours:
                            isWorking = calendar.IsWorkingTime(middle);
                            break;
                        default:
                            isWorking = true;
                            break;
                    }
                    if (isWorking) working[i] += load;
                    else offTime[i] += load;
                }
            }

            float[] result = new float[length];
            for (int i = 0; i < length; i++)
            {
                // A step with any working load shows only that load; off-time load is shown,
                // negated, only where no working load fell.
                if (working[i] > 0) result[i] = (float)Math.Round(working[i], 4);
                else if (offTime[i] > 0) result[i] = -(float)Math.Round(offTime[i], 4);
            }
            return result;
        }

        /// <summary>
        /// Enumerates in insertion order, or in start and end order after Sort.
        /// </summary>
        public IEnumerator<ResourceAllocation> GetEnumerator()
        {
            return m_List.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return m_List.GetEnumerator();
        }
    }
}
