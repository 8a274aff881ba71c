/*
 * Lays out a Gantt chart in two jobs: assigning display rows to groups and tasks, and rescheduling
 * tasks so their dependencies hold. AutoArrangeRows numbers visible items depth-first through
 * AutoArrangeRecursiveItem, sharing one row counter. AutoMoveItems applies each task's own rules
 * and orders the tasks with TopoSort. It then pushes successors later in a forward pass and pulls
 * predecessors earlier in a backward pass. Finally it flags hard relations that are still broken
 * and computes the critical path when there is no cycle. With m_CalcCPMParams set, the passes also
 * record each task's latest end and earliest start.
 */
using System;

namespace Ixdaza.Gantt.LayoutLogic
{
    /// <summary>
    /// Groups and tasks each take one row, nested under their parent groups in the order set by
    /// m_ItemComparer.
    /// </summary>
    public class LayoutLogicStandard : LayoutLogicBase
    {
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="ganttControl"></param>
        public LayoutLogicStandard(Gantt ganttControl)
            : base(ganttControl)
        {
        }

        /// <summary>
        /// Assigns rows depth-first; i is the last row used and is shared by reference across the
        /// recursion. Example: a visible group G holding tasks A and B, followed by top-level task
        /// C, with i starting at -1, gives G row 0, A row 1, B row 2 and C row 3.
        /// </summary>
        private void AutoArrangeRecursiveItem(GanttItem itm, ref int i)
        {
            // A hidden item, or one already marked -1, takes no row. Its children are set to -1,
            // and child groups are recursed into so the whole subtree is marked.
            if (!itm.IsVisibleExpanded || itm.RowIndex < 0)
            {
                if (itm.ItemType == GanttItemType.GroupItem)
                {
                    foreach (GanttItem child in ((GroupItem)itm).ChildItemsSortedEx(this.m_ItemComparer))
                    {
                        child.RowIndex = -1;
                        if (child.ItemType == GanttItemType.GroupItem)
                        {
                            this.AutoArrangeRecursiveItem(child, ref i);
                        }
                    }
                }

                return;
            }
            i++;

            if (itm.ItemType == GanttItemType.GroupItem)
            {
                itm.RowIndex = i;
                foreach (GanttItem child in ((GroupItem)itm).ChildItemsSortedEx(this.m_ItemComparer))
                {
                    // Only visible children are recursed into here, so they take the rows right
                    // after their parent, in comparer order.
                    if (child.IsVisibleExpanded)
                    {
                        this.AutoArrangeRecursiveItem(child, ref i);
                    }
                }
            }
            else itm.RowIndex = i;
        }

        /// <summary>
        /// Rebuilds every row index from scratch on each call.
        /// </summary>
        public override void AutoArrangeRows()
        {
            GanttItemCollection itms = new GanttItemCollection();

            foreach (GroupItem grp in m_GanttControl.Groups)
            {
                // Every group and task is first reset to 0, which clears -1 marks from an earlier
                // pass; AutoArrangeRecursiveItem would otherwise treat those items as hidden.
                grp.RowIndex = 0;
                if (grp.IsVisibleExpanded) if (grp.ParentItem == null) itms.Add(grp);
            }

            foreach (TaskItem tsk in m_GanttControl.Tasks)
            {
                tsk.RowIndex = 0;
                // Only visible top-level items start the recursion; children are reached through
                // their groups.
                if (tsk.IsVisibleExpanded) if (tsk.ParentItem == null) itms.Add(tsk);
            }

            itms.Sort(m_ItemComparer);

            // Starting at -1 makes the first visible item row 0.
            int i = -1;
            foreach (GanttItem itm in itms)
            {
                this.AutoArrangeRecursiveItem(itm, ref i);
            }

            itms.Clear();
        }

        public override void AutoMoveItems(TaskItemCollection Tasks)
        {
            // MinDate is computed before any task moves, so every ASAP task aligns to the same
            // starting point.
            Tasks.CalcMinMaxDate();

            // verzoegerung der startdates aufgrund der regeln und nebenbedingungen
            foreach (TaskItem t in Tasks)
            {
                t.HasRuleErrors = false;
                // ASAP alignment is skipped when the collection holds a single task.
                if (t.ASAP && Tasks.Count > 1)
                {
                    AlignTaskASAP(t, Tasks.MinDate);
                }
                // Each task first obeys its own rules, before any dependency is considered.
                t.ShiftTaskWithRules(ShiftDirections.Forward);

                if (m_CalcCPMParams) t.ResetCPMParams();
            }

            // topologisch sortieren
            bool has_cycle = false;
            {
                // TopoSort gives each task a topo_index. On a cycle it returns false and sets the
                // tasks it could not order to -1.
                TopoSort TS = new TopoSort();
                has_cycle = !TS.Sort(Tasks);
            }
            // The forward pass searches only later positions for dependents of t1, so it relies on
            // this order putting predecessors before their successors.
            Tasks.Sort(new TaskItemComparerByTopoIndex());

            // Verplanung in Vorwaertsrichtung
            bool dep_correct_date = false;
            System.DateTime shifted_date = System.DateTime.MinValue;
            for (int i = 0; i < Tasks.Count; i++)
            {
                TaskItem t1 = Tasks[i];
                // A task left at -1 by a cycle is not used as a predecessor in this pass.
                if (t1.topo_index >= 0)
                {
                    for (int j = i + 1; j < Tasks.Count; j++)
                    {
                        TaskRelation dep = Tasks[j].Dependencies.FindTask(t1);
                        // A null dep means Tasks[j] has no relation to t1, and that pair is
                        // skipped.
                        if (dep != null)
                        {
                            TaskItem t2 = Tasks[j];
                            dep_correct_date = false;
                            // Only hard relations move tasks; soft ones still feed the CPM dates
                            // below.
                            if (dep.TaskRelationMode == TaskRelationModes.Hard)
                            {
                                switch (dep.TaskRelationType)
                                {
                                    case TaskRelationTypes.EndStart:
                                        // Manually move task
                                        shifted_date = t2.ShiftDate(t1.EndDate, dep.DelayDays, dep.DelayDurationType, ShiftDirections.Forward);
                                        // The required date is rounded up to t2's granularity, and
                                        // t2 only ever moves later, keeping its duration. Example:
                                        // if the rounded date is day 7 and t2 starts on day 6, t2
                                        // moves to start on day 7; if t2 starts on day 8, it
                                        // stays.
                                        shifted_date = GranularityHelpers.CeilDate(shifted_date, t2.Granularity);
                                        if (t2.StartDate < shifted_date)
                                        {
                                            t2.SetStartDateKeepDuration(shifted_date);
                                            dep_correct_date = true;
                                        }
                                        break;
                                    // EndEnd and StartEnd constrain t2's end instead of its start;
                                    // EndEnd measures from t1's end, StartEnd from t1's start.
                                    case TaskRelationTypes.EndEnd:
                                        shifted_date = t2.ShiftDate(t1.EndDate, dep.DelayDays, dep.DelayDurationType, ShiftDirections.Forward);
                                        shifted_date = GranularityHelpers.CeilDate(shifted_date, t2.Granularity);
                                        if (t2.EndDate < shifted_date)
                                        {
                                            t2.SetEndDateKeepDuration(shifted_date);
                                            dep_correct_date = true;
                                        }
                                        break;
                                    case TaskRelationTypes.StartStart:
                                        shifted_date = t2.ShiftDate(t1.StartDate, dep.DelayDays, dep.DelayDurationType, ShiftDirections.Forward);
                                        shifted_date = GranularityHelpers.CeilDate(shifted_date, t2.Granularity);
                                        if (t2.StartDate < shifted_date)
                                        {
                                            t2.SetStartDateKeepDuration(shifted_date);
                                            dep_correct_date = true;
                                        }
                                        break;
                                    case TaskRelationTypes.StartEnd:
                                        shifted_date = t2.ShiftDate(t1.StartDate, dep.DelayDays, dep.DelayDurationType, ShiftDirections.Forward);
                                        shifted_date = GranularityHelpers.CeilDate(shifted_date, t2.Granularity);
                                        if (t2.EndDate < shifted_date)
                                        {
                                            t2.SetEndDateKeepDuration(shifted_date);
                                            dep_correct_date = true;
                                        }
                                        break;
                                }
                            }

                            // shift task and check business rules
                            if (dep_correct_date)
                            {
                                // A moved task has its own rules applied again, which can push it
                                // further forward.
                                t2.ShiftTaskWithRules(ShiftDirections.Forward);
                            }

                            // calculate the latest date of the tasks
                            if (m_CalcCPMParams)
                            {
                                // calculate latest end (before successor task). the aim of this calculation is to find the latest end of all sucessor tasks
                                // t2.StartDate can't be used because this could be a business rule violation and then the date could be shifted
                                System.DateTime dtle_succ = System.DateTime.MaxValue; ;

                                // dtle_succ is the latest end t1 can have before this successor:
                                // the successor's date shifted back by the delay. When the
                                // relation starts from t1's start, t1's BaseDuration is added.
                                switch (dep.TaskRelationType)
                                {
                                    case TaskRelationTypes.EndStart:
                                        dtle_succ = t1.ShiftDate(t2.StartDate, dep.DelayDays, dep.DelayDurationType, ShiftDirections.Backward);
                                        break;
                                    case TaskRelationTypes.StartStart:
                                        dtle_succ = t1.ShiftDate(t2.StartDate, dep.DelayDays, dep.DelayDurationType, ShiftDirections.Backward).Add(t1.BaseDuration);
                                        break;
                                    case TaskRelationTypes.EndEnd:
                                        dtle_succ = t1.ShiftDate(t2.EndDate, dep.DelayDays, dep.DelayDurationType, ShiftDirections.Backward);
                                        break;
                                    case TaskRelationTypes.StartEnd:
                                        dtle_succ = t1.ShiftDate(t2.EndDate, dep.DelayDays, dep.DelayDurationType, ShiftDirections.Backward).Add(t1.BaseDuration);
                                        break;
                                }

                                // cpm_LE keeps the earliest of these bounds over all successors.
                                if (t1.cpm_LE > dtle_succ)
                                {
                                    t1.cpm_LE = dtle_succ;
                                }
                            }
                        }
                    }
                }
            }


            // Verplanung in Rueckwaertsrichtung
            bool dep_incorrect_date = false;
            // In the backward pass, each hard relation still broken is resolved by moving the
            // predecessor earlier, leaving the successor in place.
            for (int i = Tasks.Count - 1; i >= 0; i--)
            {
                TaskItem t_succ = Tasks[i];
                if (t_succ.topo_index >= 0)
                {
                    // Only earlier positions are searched for predecessors, matching the order
                    // used in the forward pass.
                    for (int j = i - 1; j >= 0; j--)
                    {
                        TaskRelation dep = t_succ.Dependencies.FindTask(Tasks[j]);
                        if (dep != null)
                        {
                            TaskItem t_pred = Tasks[j];
                            dep_incorrect_date = false;
                            if (dep.TaskRelationMode == TaskRelationModes.Hard)
                            {
                                switch (dep.TaskRelationType)
                                {
                                    case TaskRelationTypes.EndStart:
                                        shifted_date = t_succ.ShiftDate(t_pred.EndDate, dep.DelayDays, dep.DelayDurationType, ShiftDirections.Forward);
                                        shifted_date = GranularityHelpers.CeilDate(shifted_date, t_pred.Granularity);
                                        // When t_succ starts before t_pred's end plus the delay,
                                        // t_pred's end is set to t_succ's start shifted back by
                                        // the delay. That date is rounded down to t_succ's
                                        // granularity, and t_pred keeps its duration.
                                        if (t_succ.StartDate < shifted_date) // Task1->Task2
                                        {
                                            shifted_date = t_succ.ShiftDate(t_succ.StartDate, dep.DelayDays, dep.DelayDurationType, ShiftDirections.Backward);
                                            shifted_date = GranularityHelpers.FloorDate(shifted_date, t_succ.Granularity);
                                            t_pred.SetEndDateKeepDuration(shifted_date);
                                            dep_incorrect_date = true;
                                        }
                                        break;
                                    case TaskRelationTypes.EndEnd:
                                        shifted_date = t_succ.ShiftDate(t_pred.EndDate, dep.DelayDays, dep.DelayDurationType, ShiftDirections.Forward);
                                        // The end-based cases pass the required date through
                                        // ShiftEndDate before comparing it with t_succ's end.
                                        shifted_date = t_succ.ShiftEndDate(shifted_date); // also consider daily excep. 
                                        if (t_succ.EndDate < shifted_date)
                                        {
                                            shifted_date = t_succ.ShiftDate(t_succ.EndDate, dep.DelayDays, dep.DelayDurationType, ShiftDirections.Backward);
                                            shifted_date = GranularityHelpers.FloorDate(shifted_date, t_succ.Granularity);
                                            t_pred.SetEndDateKeepDuration(shifted_date);
                                            dep_incorrect_date = true;
                                        }
                                        break;
                                    case TaskRelationTypes.StartStart:
                                        shifted_date = t_succ.ShiftDate(t_pred.StartDate, dep.DelayDays, dep.DelayDurationType, ShiftDirections.Forward);
                                        shifted_date = GranularityHelpers.CeilDate(shifted_date, t_pred.Granularity);
                                        if (t_succ.StartDate < shifted_date)
                                        {
                                            shifted_date = t_succ.ShiftDate(t_succ.StartDate, dep.DelayDays, dep.DelayDurationType, ShiftDirections.Backward);
                                            shifted_date = GranularityHelpers.FloorDate(shifted_date, t_succ.Granularity);
                                            t_pred.SetStartDateKeepDuration(shifted_date);
                                            dep_incorrect_date = true;
                                        }
                                        break;
                                    case TaskRelationTypes.StartEnd:
                                        shifted_date = t_succ.ShiftDate(t_pred.StartDate, dep.DelayDays, dep.DelayDurationType, ShiftDirections.Forward);
                                        shifted_date = t_succ.ShiftEndDate(shifted_date);// also consider daily excep. 
                                        if (t_succ.EndDate < shifted_date)
                                        {
                                            shifted_date = t_succ.ShiftDate(t_succ.EndDate, dep.DelayDays, dep.DelayDurationType, ShiftDirections.Backward);
                                            shifted_date = GranularityHelpers.FloorDate(shifted_date, t_succ.Granularity);
                                            // StartEnd resets the predecessor's start from the
                                            // successor's end.
                                            t_pred.SetStartDateKeepDuration(shifted_date);
                                            dep_incorrect_date = true;
                                        }
                                        break;
                                }
                            }

                            // Leave boundaries
                            if (dep_incorrect_date)
                            {
                                // A predecessor moved earlier has its rules applied in the
                                // backward direction.
                                t_pred.ShiftTaskWithRules(ShiftDirections.Backward);
                            }

                            // calculate the earliest date of the tasks
                            if (m_CalcCPMParams)
                            {
                                // calculate earliest start (after pred. task)
                                System.DateTime dtes_pred = System.DateTime.MinValue;

                                // dtes_pred is the earliest start t_succ can have after this
                                // predecessor. For relations that end at the successor's end,
                                // t_succ's BaseDuration is subtracted to turn an earliest end into
                                // an earliest start.
                                switch (dep.TaskRelationType)
                                {
                                    case TaskRelationTypes.EndStart:
                                        dtes_pred = t_succ.ShiftDate(t_pred.EndDate, dep.DelayDays, dep.DelayDurationType, ShiftDirections.Forward);
                                        break;
                                    case TaskRelationTypes.StartStart:
                                        dtes_pred = t_succ.ShiftDate(t_pred.StartDate, dep.DelayDays, dep.DelayDurationType, ShiftDirections.Forward);
                                        break;
                                    case TaskRelationTypes.EndEnd:
                                        dtes_pred = t_succ.ShiftDate(t_pred.EndDate, dep.DelayDays, dep.DelayDurationType, ShiftDirections.Forward).Subtract(t_succ.BaseDuration);
                                        break;
                                    case TaskRelationTypes.StartEnd:
                                        dtes_pred = t_succ.ShiftDate(t_pred.StartDate, dep.DelayDays, dep.DelayDurationType, ShiftDirections.Forward).Subtract(t_succ.BaseDuration);
                                        break;
                                }

                                // cpm_ES keeps the latest of these bounds over all predecessors.
                                if (t_succ.cpm_ES < dtes_pred)
                                {
                                    t_succ.cpm_ES = dtes_pred;
                                }
                            }
                        }
                    }
                }
            }

            // Ueberpruefung ob harte Abhaengigkeiten zwischen den Tasks nun nicht mehr eingehalten werden
            foreach (TaskItem t1 in Tasks)
            {
                // Check rules
                t1.SetStartRuleErrors();
                t1.SetEndRuleErrors();

                // The final check covers every task, including any left unordered by a cycle. Each
                // hard relation is recomputed from the predecessor's current dates, and a task
                // that still violates it is only flagged through HasRuleErrors, not moved.
                foreach (TaskRelation dep in t1.Dependencies)
                {
                    TaskItem t2 = dep.Task;
                    if (dep.TaskRelationMode == TaskRelationModes.Hard)
                    {
                        switch (dep.TaskRelationType)
                        {
                            case TaskRelationTypes.EndStart:
                                // Manually shift
                                shifted_date = t1.ShiftDate(t2.ShiftEndDate(t2.EndDate), dep.DelayDays, dep.DelayDurationType, ShiftDirections.Forward);
                                // The required date is built from the predecessor's date through
                                // ShiftEndDate, the delay and FloorDate. It is then compared with
                                // t1's own date passed through ShiftStartDate.
                                shifted_date = t1.ShiftEndDate(shifted_date);
                                shifted_date = GranularityHelpers.FloorDate(shifted_date, t1.Granularity);
                                if (t1.ShiftStartDate(t1.StartDate) < shifted_date)
                                {
                                    t1.HasRuleErrors = true;
                                }
                                break;
                            case TaskRelationTypes.EndEnd:
                                shifted_date = t1.ShiftDate(t2.ShiftEndDate(t2.EndDate), dep.DelayDays, dep.DelayDurationType, ShiftDirections.Forward);
                                shifted_date = t1.ShiftEndDate(shifted_date);
                                shifted_date = GranularityHelpers.FloorDate(shifted_date, t1.Granularity);
                                if (t1.ShiftStartDate(t1.EndDate) < shifted_date)
                                {
                                    t1.HasRuleErrors = true;
                                }
                                break;
                            case TaskRelationTypes.StartStart:
                                shifted_date = t1.ShiftDate(t2.ShiftEndDate(t2.StartDate), dep.DelayDays, dep.DelayDurationType, ShiftDirections.Forward);
                                shifted_date = t1.ShiftEndDate(shifted_date);
                                shifted_date = GranularityHelpers.FloorDate(shifted_date, t1.Granularity);
                                if (t1.ShiftStartDate(t1.StartDate) < shifted_date)
                                {
                                    t1.HasRuleErrors = true;
                                }
                                break;
                            case TaskRelationTypes.StartEnd:
                                shifted_date = t1.ShiftDate(t2.ShiftEndDate(t2.StartDate), dep.DelayDays, dep.DelayDurationType, ShiftDirections.Forward);
                                shifted_date = t1.ShiftEndDate(shifted_date);
                                shifted_date = GranularityHelpers.FloorDate(shifted_date, t1.Granularity);
                                if (t1.ShiftStartDate(t1.EndDate) < shifted_date)
                                {
                                    t1.HasRuleErrors = true;
                                }
                                break;
                        }
                    }
                }
            }

            // The critical path is computed only when TopoSort found no cycle.
            if (!has_cycle)
            {
                CalcCriticalPath(Tasks);
            }
        }
    }
}
