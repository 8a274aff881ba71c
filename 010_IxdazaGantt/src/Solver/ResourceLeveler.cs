/*
 * Moves scheduled tasks later so that no resource's booked units exceed its MaxUnits. Solve counts
 * each task's predecessors and feeds the tasks whose predecessors are all placed into a queue
 * ordered by CompareCandidates. Each popped task, if CanMove allows, gets the later of its current
 * start and its hard-dependency bound, and FirstFreeStart then pushes it past bookings that would
 * overload a resource. Each placed task except milestones is then booked as slots per resource.
 * FirstFreeStart and PeakLoad read these slots for every later task, so placement order decides
 * which task yields. Tasks are changed in place, and only the count of moved tasks is returned.
 */
using System;
using System.Collections.Generic;
using Ixdaza.Gantt.LayoutLogic;

namespace Ixdaza.Gantt.Solver
{
    /// <summary>
    /// Resource leveling: places the tasks one after another (predecessors first, earliest and
    /// most important first) at the first date where their dependencies hold and none of their
    /// resources would carry more than its capacity. Tasks are only moved later, never earlier.
    /// </summary>
    public class ResourceLeveler
    {
        private readonly Gantt m_GanttControl;
        private readonly SolverOptions m_Options;

        /// <summary>
        /// One booking of a resource: a placed task's dates and the units it takes of that
        /// resource.
        /// </summary>
        private class Slot
        {
            public DateTime Start;
            public DateTime End;
            public double Unit;
        }

        /// <summary>
        /// Queue entry; Earliest is the task's start when it became ready and is the first sort
        /// key.
        /// </summary>
        private class Candidate
        {
            public TaskItem Task;
            public DateTime Earliest;
        }

        public ResourceLeveler(Gantt ganttControl, SolverOptions options)
        {
            m_GanttControl = ganttControl;
            // A null options object is replaced by a new one, whose LevelResources starts true.
            m_Options = options ?? new SolverOptions();
        }

        /// <summary>
        /// Levels the chart's tasks; returns the number of tasks moved.
        /// </summary>
        public int Solve()
        {
            if (!m_Options.LevelResources) return 0;
            List<TaskItem> tasks = new List<TaskItem>();
            foreach (TaskItem t in m_GanttControl.Tasks)
            {
                // Tasks with a start of DateTime.MaxValue or an end of DateTime.MinValue are left
                // out entirely: they are neither moved nor booked.
                if (t.StartDate != DateTime.MaxValue && t.EndDate != DateTime.MinValue) tasks.Add(t);
            }
            Dictionary<string, TaskItem> byKey = new Dictionary<string, TaskItem>();
            foreach (TaskItem t in tasks)
            {
                // On duplicate keys the first task is the one looked up as predecessor; since
                // pending and placed are also keyed by Key, at most one task per key gets placed.
                if (!byKey.ContainsKey(t.Key)) byKey.Add(t.Key, t);
            }

            // open predecessors per task
            Dictionary<string, int> pending = new Dictionary<string, int>();
            Dictionary<string, List<TaskItem>> successors = new Dictionary<string, List<TaskItem>>();
            foreach (TaskItem t in tasks)
            {
                int n = 0;
                foreach (TaskRelation rel in t.Dependencies)
                {
                    // Relations with no key, to the task itself or to a task outside the list
                    // never hold the task back. Two relations to the same predecessor count twice
                    // and are also released twice.
                    if (rel.TaskKey == null || rel.TaskKey == t.Key || !byKey.ContainsKey(rel.TaskKey)) continue;
                    n++;
                    List<TaskItem> list;
                    if (!successors.TryGetValue(rel.TaskKey, out list))
                    {
                        list = new List<TaskItem>();
                        successors.Add(rel.TaskKey, list);
                    }
                    list.Add(t);
                }
                pending[t.Key] = n;
            }

            PriorityQueue<Candidate> ready = new PriorityQueue<Candidate>(CompareCandidates);
            foreach (TaskItem t in tasks)
            {
                // Tasks without counted predecessors seed the queue.
                if (pending[t.Key] == 0) ready.Push(new Candidate { Task = t, Earliest = t.StartDate });
            }

            Dictionary<string, List<Slot>> load = new Dictionary<string, List<Slot>>();
            HashSet<string> placed = new HashSet<string>();
            int moved = 0;
            while (ready.Count > 0)
            {
                Candidate c = ready.Pop();
                TaskItem t = c.Task;
                // The same key can be pushed more than once, and only its first pop is processed.
                if (!placed.Add(t.Key)) continue;
                if (CanMove(t))
                {
                    DateTime start = EarliestByDependencies(t, byKey);
                    // Tasks never move earlier: with no hard relation the bound is
                    // DateTime.MinValue and the current start wins.
                    if (start < t.StartDate) start = t.StartDate;
                    start = FirstFreeStart(t, start, load);
                    if (start != t.StartDate)
                    {
                        // The dates booked below are the ones left after both this step and the
                        // forward shift by the task's own rules.
                        t.SetStartDateKeepDuration(start);
                        t.ShiftTaskWithRules(ShiftDirections.Forward);
                        moved++;
                    }
                }
                // Booked whether moved or not, so fixed, started or unselected tasks still take
                // capacity from every task placed after them.
                Book(t, load);
                List<TaskItem> succ;
                if (successors.TryGetValue(t.Key, out succ))
                {
                    foreach (TaskItem s in succ)
                    {
                        // A successor is queued once its last counted predecessor is placed, so
                        // its dependency bound is computed only after all predecessors have their
                        // final dates.
                        pending[s.Key]--;
                        if (pending[s.Key] == 0) ready.Push(new Candidate { Task = s, Earliest = s.StartDate });
                    }
                }
            }
            // Tasks inside dependency cycles never become ready; they are booked as they are.
            return moved;
        }

        /// <summary>
        /// Sorts by Earliest ascending, then, with UsePriorities, by Priority as an int descending,
        /// then by Key ordinally. Example: same Earliest, priorities 3 and 1: the negated CompareTo
        /// gives -1, so the priority-3 task sorts first.
        /// </summary>
        private int CompareCandidates(Candidate a, Candidate b)
        {
            int c = a.Earliest.CompareTo(b.Earliest);
            if (c != 0) return c;
            if (m_Options.UsePriorities)
            {
                c = -((int)a.Task.Priority).CompareTo((int)b.Task.Priority);
                if (c != 0) return c;
            }
            return string.CompareOrdinal(a.Task.Key, b.Task.Key);
        }

        private bool CanMove(TaskItem t)
        {
            // Tasks refused here keep their dates but are still booked by Solve.
            if (t.IsMilestone || t.Resources.Count == 0) return false;
            if (m_Options.KeepStartedTasks && (t.PercentDone > 0 || t.Status == TaskItem.TaskStates.Done)) return false;
            if (m_Options.OnlySelectedTasks && !t.Selected) return false;
            return true;
        }

        /// <summary>
        /// Earliest start the hard dependencies of the task allow.
        /// </summary>
        private static DateTime EarliestByDependencies(TaskItem t, Dictionary<string, TaskItem> byKey)
        {
            // A task without usable hard relations gets DateTime.MinValue, which means no bound.
            DateTime earliest = DateTime.MinValue;
            foreach (TaskRelation rel in t.Dependencies)
            {
                TaskItem p;
                if (rel.TaskRelationMode != TaskRelationModes.Hard || rel.TaskKey == null || !byKey.TryGetValue(rel.TaskKey, out p)) continue;
                DateTime bound;
                switch (rel.TaskRelationType)
                {
                    case TaskRelationTypes.StartStart:
                        bound = t.ShiftDate(p.StartDate, rel.DelayDays, rel.DelayDurationType, ShiftDirections.Forward);
                        break;
                    case TaskRelationTypes.EndEnd:
                        // The delayed predecessor end is the earliest allowed end; ComputeStart
                        // turns that end and the task's duration into a start.
                        bound = t.ComputeStart(t.ShiftDate(p.EndDate, rel.DelayDays, rel.DelayDurationType, ShiftDirections.Forward), t.Duration);
                        break;
                    case TaskRelationTypes.StartEnd:
                        bound = t.ComputeStart(t.ShiftDate(p.StartDate, rel.DelayDays, rel.DelayDurationType, ShiftDirections.Forward), t.Duration);
                        break;
                    default:
                        // Any other relation type bounds the start by the predecessor's end plus
                        // the delay; across relations the latest bound wins.
                        bound = t.ShiftDate(p.EndDate, rel.DelayDays, rel.DelayDurationType, ShiftDirections.Forward);
                        break;
                }
                if (bound > earliest) earliest = bound;
            }
            return earliest;
        }

        /// <summary>
        /// First start at or after start where every resource of the task has room for it.
        /// Candidate starts are start itself and the ends of the bookings in the way.
        /// </summary>
        private DateTime FirstFreeStart(TaskItem t, DateTime start, Dictionary<string, List<Slot>> load)
        {
            // At most 10000 attempts; after that the last candidate start is returned unchecked.
            for (int guard = 0; guard < 10000; guard++)
            {
                // Each candidate goes through ShiftStartDate before the end is computed, so the
                // fit test uses the dates the task would get.
                start = t.ShiftStartDate(start);
                DateTime end = t.ComputeEnd(start, t.Duration);
                DateTime next = DateTime.MaxValue;
                bool fits = true;
                foreach (ResourceRelation rel in t.Resources)
                {
                    ResourceItem r = rel.Resource;
                    List<Slot> slots;
                    if (r == null || !load.TryGetValue(r.Key, out slots)) continue;
                    // The 1e-9 tolerance keeps sums such as 0.7 + 0.3 from failing a limit of 1
                    // through rounding.
                    if (PeakLoad(slots, start, end) + rel.Unit > r.MaxUnits + 1e-9)
                    {
                        fits = false;
                        foreach (Slot s in slots)
                        {
                            // The next candidate is the earliest end among the overlapping
                            // bookings of any overloaded resource. Example: limit 1, booking 1.0
                            // Monday to Wednesday, a task of 0.5 tried on Tuesday: 1.5 > 1, so
                            // next is Wednesday, where that booking no longer overlaps.
                            if (s.End > start && s.Start < end && s.End < next) next = s.End;
                        }
                    }
                }
                // It also stops when no blocking booking ends inside the range, or when next would
                // not advance, so the loop never retries the same start.
                if (fits || next == DateTime.MaxValue || next <= start) return start;
                start = next;
            }
            return start;
        }

        /// <summary>
        /// Highest sum of units booked at the same time within the range.
        /// </summary>
        private static double PeakLoad(List<Slot> slots, DateTime start, DateTime end)
        {
            List<KeyValuePair<DateTime, double>> events = new List<KeyValuePair<DateTime, double>>();
            foreach (Slot s in slots)
            {
                if (s.End <= start || s.Start >= end) continue;
                events.Add(new KeyValuePair<DateTime, double>(s.Start < start ? start : s.Start, s.Unit));
                events.Add(new KeyValuePair<DateTime, double>(s.End > end ? end : s.End, -s.Unit));
            }
            // At equal times the ends come first, so touching bookings do not add up.
            events.Sort((a, b) =>
            {
                int c = a.Key.CompareTo(b.Key);
                // Example: 0.6 ending at 10:00 and 0.6 starting at 10:00 sort as -0.6 then +0.6,
                // so the peak is 0.6 rather than 1.2.
                return c != 0 ? c : a.Value.CompareTo(b.Value);
            });
            // Starting at zero means an empty or non-overlapping list reports no load.
            double current = 0, peak = 0;
            foreach (KeyValuePair<DateTime, double> e in events)
            {
                current += e.Value;
                if (current > peak) peak = current;
            }
            return peak;
        }

        private static void Book(TaskItem t, Dictionary<string, List<Slot>> load)
        {
            if (t.IsMilestone) return;
            foreach (ResourceRelation rel in t.Resources)
            {
                ResourceItem r = rel.Resource;
                if (r == null) continue;
                List<Slot> slots;
                if (!load.TryGetValue(r.Key, out slots))
                {
                    slots = new List<Slot>();
                    load.Add(r.Key, slots);
                }
                slots.Add(new Slot { Start = t.StartDate, End = t.EndDate, Unit = rel.Unit });
            }
        }
    }
}
