using System;
using System.Collections.Generic;

namespace Ixdaza.Gantt.LayoutLogic
{
    /// <summary>
    /// Base of the layout logics: row arrangement (AutoArrangeRows) and scheduling of linked
    /// tasks (AutoMoveItems), plus the shared ASAP alignment and critical path calculation.
    /// </summary>
    public abstract class LayoutLogicBase
    {
        /// <summary>Two dates closer than this count as equal for the critical path.</summary>
        protected static readonly TimeSpan CriticalTolerance = TimeSpan.FromMinutes(1);

        protected Gantt m_GanttControl;
        protected IComparer<GanttItem> m_ItemComparer = new GanttItemComparer();
        protected bool m_CalcCPMParams = true;

        protected LayoutLogicBase(Gantt ganttControl)
        {
            m_GanttControl = ganttControl;
        }

        public Gantt GanttControl
        {
            get { return m_GanttControl; }
        }

        /// <summary>
        /// Order of sibling rows.
        /// </summary>
        public IComparer<GanttItem> ItemComparer
        {
            get { return m_ItemComparer; }
            set { m_ItemComparer = value ?? new GanttItemComparer(); }
        }

        /// <summary>
        /// When set, AutoMoveItems also fills the earliest start and latest end of each task
        /// (cpm_ES, cpm_LE).
        /// </summary>
        public bool CalcCPMParams
        {
            get { return m_CalcCPMParams; }
            set { m_CalcCPMParams = value; }
        }

        /// <summary>
        /// Gives every visible item its row.
        /// </summary>
        public abstract void AutoArrangeRows();

        /// <summary>
        /// Moves the tasks so their rules and hard relations hold.
        /// </summary>
        public abstract void AutoMoveItems(TaskItemCollection Tasks);

        /// <summary>
        /// Puts an ASAP task at the earliest date of the project; the scheduling then moves it
        /// to the first date its constraints and relations allow.
        /// </summary>
        protected virtual void AlignTaskASAP(TaskItem task, DateTime minDate)
        {
            if (task == null || minDate == DateTime.MaxValue || minDate == DateTime.MinValue) return;
            task.SetStartDateKeepDuration(minDate);
        }

        /// <summary>
        /// Moves every task as early as its constraints and relations allow, starting from the
        /// earliest start of the project.
        /// </summary>
        public virtual void AlignProjectASAP()
        {
            TaskItemCollection tasks = m_GanttControl.Tasks;
            tasks.CalcMinMaxDate();
            DateTime minDate = tasks.MinDate;
            if (minDate == DateTime.MaxValue) return;
            m_GanttControl.SuspendItemLayout();
            try
            {
                foreach (TaskItem t in tasks)
                {
                    AlignTaskASAP(t, minDate);
                }
                m_GanttControl.AutoMoveItems();
            }
            finally
            {
                m_GanttControl.ResumeItemLayout();
            }
            m_GanttControl.RaiseItemsChanged();
        }

        /// <summary>
        /// Numbers the groups of tasks linked by relations (connectedcomponent_index), works out
        /// how far each task could slip without delaying the project end, and marks the tasks
        /// and relations of the critical path. Expects the tasks in topological order.
        /// </summary>
        protected virtual void CalcCriticalPath(TaskItemCollection Tasks)
        {
            CalcConnectedComponents(Tasks);

            Dictionary<string, TaskItem> byKey = new Dictionary<string, TaskItem>();
            foreach (TaskItem t in Tasks)
            {
                if (t.Key != null && !byKey.ContainsKey(t.Key)) byKey.Add(t.Key, t);
            }
            // successors of each task with the relation to them
            Dictionary<string, List<KeyValuePair<TaskItem, TaskRelation>>> successors = new Dictionary<string, List<KeyValuePair<TaskItem, TaskRelation>>>();
            DateTime projectEnd = DateTime.MinValue;
            foreach (TaskItem t in Tasks)
            {
                if (t.Visible && t.EndDate != DateTime.MinValue && t.EndDate != DateTime.MaxValue && t.EndDate > projectEnd) projectEnd = t.EndDate;
                foreach (TaskRelation rel in t.Dependencies)
                {
                    rel.IsCriticalPath = false;
                    if (rel.TaskKey == null || !byKey.ContainsKey(rel.TaskKey)) continue;
                    List<KeyValuePair<TaskItem, TaskRelation>> list;
                    if (!successors.TryGetValue(rel.TaskKey, out list))
                    {
                        list = new List<KeyValuePair<TaskItem, TaskRelation>>();
                        successors.Add(rel.TaskKey, list);
                    }
                    list.Add(new KeyValuePair<TaskItem, TaskRelation>(t, rel));
                }
            }
            if (projectEnd == DateTime.MinValue) return;

            // Latest finish, walking from the last task of the topological order back.
            Dictionary<string, DateTime> latestFinish = new Dictionary<string, DateTime>();
            for (int i = Tasks.Count - 1; i >= 0; i--)
            {
                TaskItem t = Tasks[i];
                DateTime lf = projectEnd;
                List<KeyValuePair<TaskItem, TaskRelation>> succ;
                if (successors.TryGetValue(t.Key, out succ))
                {
                    foreach (KeyValuePair<TaskItem, TaskRelation> pair in succ)
                    {
                        TaskItem s = pair.Key;
                        TaskRelation rel = pair.Value;
                        DateTime slf;
                        if (!latestFinish.TryGetValue(s.Key, out slf)) slf = projectEnd;
                        DateTime sls = s.IsMilestone ? slf : s.ComputeStart(slf, s.Duration);
                        DateTime bound;
                        switch (rel.TaskRelationType)
                        {
                            case TaskRelationTypes.EndEnd:
                                bound = t.ShiftDate(slf, rel.DelayDays, rel.DelayDurationType, ShiftDirections.Backward);
                                break;
                            case TaskRelationTypes.StartStart:
                                bound = t.ShiftDate(sls, rel.DelayDays, rel.DelayDurationType, ShiftDirections.Backward);
                                bound = t.IsMilestone ? bound : t.ComputeEnd(bound, t.Duration);
                                break;
                            case TaskRelationTypes.StartEnd:
                                bound = t.ShiftDate(slf, rel.DelayDays, rel.DelayDurationType, ShiftDirections.Backward);
                                bound = t.IsMilestone ? bound : t.ComputeEnd(bound, t.Duration);
                                break;
                            default:
                                bound = t.ShiftDate(sls, rel.DelayDays, rel.DelayDurationType, ShiftDirections.Backward);
                                break;
                        }
                        // A bound in non-working time counts from the end of the working time
                        // before it.
                        bound = t.ShiftEndDate(bound);
                        if (bound < lf) lf = bound;
                    }
                }
                if (m_CalcCPMParams && t.cpm_LE != DateTime.MaxValue && t.cpm_LE < lf) lf = t.cpm_LE;
                latestFinish[t.Key] = lf;
                TimeSpan slack = lf - t.EndDate;
                t.Slack = slack < TimeSpan.Zero ? TimeSpan.Zero : slack;
                t.IsCritical = slack <= CriticalTolerance;
            }

            // A relation is critical when it ties two critical tasks and actually drives the
            // successor (the successor sits on the date the relation allows).
            foreach (TaskItem s in Tasks)
            {
                if (!s.IsCritical) continue;
                foreach (TaskRelation rel in s.Dependencies)
                {
                    TaskItem p;
                    if (rel.TaskKey == null || !byKey.TryGetValue(rel.TaskKey, out p) || !p.IsCritical) continue;
                    DateTime bound;
                    DateTime actual;
                    switch (rel.TaskRelationType)
                    {
                        case TaskRelationTypes.EndEnd:
                            bound = s.ShiftDate(p.EndDate, rel.DelayDays, rel.DelayDurationType, ShiftDirections.Forward);
                            actual = s.EndDate;
                            break;
                        case TaskRelationTypes.StartStart:
                            bound = s.ShiftDate(p.StartDate, rel.DelayDays, rel.DelayDurationType, ShiftDirections.Forward);
                            actual = s.StartDate;
                            break;
                        case TaskRelationTypes.StartEnd:
                            bound = s.ShiftDate(p.StartDate, rel.DelayDays, rel.DelayDurationType, ShiftDirections.Forward);
                            actual = s.EndDate;
                            break;
                        default:
                            bound = s.ShiftDate(p.EndDate, rel.DelayDays, rel.DelayDurationType, ShiftDirections.Forward);
                            actual = s.StartDate;
                            break;
                    }
                    // A bound in non-working time is met by the next working time.
                    DateTime shifted = rel.TaskRelationType == TaskRelationTypes.EndStart || rel.TaskRelationType == TaskRelationTypes.StartStart ? s.ShiftStartDate(bound) : bound;
                    rel.IsCriticalPath = actual - shifted <= CriticalTolerance || actual - bound <= CriticalTolerance;
                }
            }
        }

        /// <summary>
        /// Gives tasks linked directly or indirectly by relations the same
        /// connectedcomponent_index (numbered from 1).
        /// </summary>
        protected void CalcConnectedComponents(TaskItemCollection Tasks)
        {
            Dictionary<string, string> parent = new Dictionary<string, string>();
            foreach (TaskItem t in Tasks)
            {
                if (t.Key != null && !parent.ContainsKey(t.Key)) parent.Add(t.Key, t.Key);
            }
            Func<string, string> find = null;
            find = k =>
            {
                string root = k;
                while (parent[root] != root) root = parent[root];
                while (parent[k] != root)
                {
                    string next = parent[k];
                    parent[k] = root;
                    k = next;
                }
                return root;
            };
            foreach (TaskItem t in Tasks)
            {
                if (t.Key == null) continue;
                foreach (TaskRelation rel in t.Dependencies)
                {
                    if (rel.TaskKey == null || !parent.ContainsKey(rel.TaskKey)) continue;
                    string a = find(t.Key);
                    string b = find(rel.TaskKey);
                    if (a != b) parent[a] = b;
                }
            }
            Dictionary<string, int> index = new Dictionary<string, int>();
            foreach (TaskItem t in Tasks)
            {
                if (t.Key == null)
                {
                    t.connectedcomponent_index = 0;
                    continue;
                }
                string root = find(t.Key);
                int n;
                if (!index.TryGetValue(root, out n))
                {
                    n = index.Count + 1;
                    index.Add(root, n);
                }
                t.connectedcomponent_index = n;
            }
        }
    }
}
