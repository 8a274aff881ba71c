using System;
using System.Collections.Generic;

namespace Ixdaza.Gantt.LayoutLogic
{
    /// <summary>
    /// Class for managing resource table related calculation of Gantt control.
    /// </summary>
    public class LayoutLogicResourceTable : LayoutLogicStandard
    {
        private bool m_OverlappingCheckEnabled = true;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="ganttControl"></param>
        public LayoutLogicResourceTable(Gantt ganttControl)
            : base(ganttControl)
        {
            // Both the root items and every group's children are ordered with this comparer, so it
            // decides the row order of the resource table.
            m_ItemComparer = new ResourcePlanItemComparer();
        }

        /// <summary>
        /// Gets or sets a flag if overlapping check is enabled.
        /// </summary>
        public bool OverlappingCheckEnabled
        {
            get { return m_OverlappingCheckEnabled; }
            // Changing the flag does not redo the check; it takes effect on the next AutoMoveItems
            // call.
            set
            {
                if (m_OverlappingCheckEnabled != value)
                {
                    m_OverlappingCheckEnabled = value;
                }
            }
        }

        /// <summary>
        /// Auto arrange row of a single GanttItem recursively.
        /// </summary>
        /// <param name="itm"></param>
        /// <param name="i"></param>
        private void AutoArrangeRecursiveItem(GanttItem itm, ref int i)
        {
            // A hidden item, or one already marked -1, takes no row. Its group and resource
            // descendants are set to -1 recursively. Its task children are only set to -1 here;
            // tasks get their rows later from their resource.
            if (!itm.IsVisibleExpanded || itm.RowIndex < 0)
            {
                if ((itm.ItemType == GanttItemType.GroupItem) || (itm.ItemType == GanttItemType.ResourceItem))
                {
                    foreach (GanttItem child in ((GroupItem)itm).ChildItemsSortedEx(this.m_ItemComparer))
                    {
                        child.RowIndex = -1;
                        if ((child.ItemType == GanttItemType.GroupItem) || (child.ItemType == GanttItemType.ResourceItem))
                        {
                            this.AutoArrangeRecursiveItem(child, ref i);
                        }
                    }
                }

                return;
            }
            // Rows are numbered depth-first in comparer order. i holds the last row given out.
            i++;

            if ((itm.ItemType == GanttItemType.GroupItem) || (itm.ItemType == GanttItemType.ResourceItem))
            {
                itm.RowIndex = i;
                foreach (GanttItem child in ((GroupItem)itm).ChildItemsSortedEx(this.m_ItemComparer))
                {
                    if (child.IsVisibleExpanded)
                    {
                        this.AutoArrangeRecursiveItem(child, ref i);
                    }
                    else
                    {
                        child.RowIndex = -1;
                        this.AutoArrangeRecursiveItem(child, ref i);
                    }
                }
            }
            else itm.RowIndex = i;
        }

        /// <summary>
        /// Arrange rows of all GanttItems.
        /// </summary>
        public override void AutoArrangeRows()
        {
            GanttItemCollection itms = new GanttItemCollection();
            
            // Group tasks and group items alternate
            foreach (GroupItem grp in m_GanttControl.Groups)
            {
                // Every group and resource is reset to 0 first, so a -1 left from an earlier pass
                // does not make the recursive arranger skip it. Only root items seed the
                // recursion.
                grp.RowIndex = 0;
                if (grp.IsVisibleExpanded) if (grp.ParentItem == null) itms.Add(grp);
            }

            foreach (ResourceItem rsc in m_GanttControl.Resources)
            {
                rsc.RowIndex = 0;
                if (rsc.IsVisibleExpanded) if (rsc.ParentItem == null) itms.Add(rsc);
            }

            itms.Sort(m_ItemComparer);

            // Starts at -1 because AutoArrangeRecursiveItem increments before assigning, so the
            // first visible root gets row 0.
            int i = -1;
            foreach (GanttItem itm in itms)
            {
                this.AutoArrangeRecursiveItem(itm, ref i);
            }

            itms.Clear();

            foreach (TaskItem tsk in m_GanttControl.Tasks)
            {
                if (tsk.IsVisibleExpanded)
                {
                    // if resource item is not assigned to a task, the task is assigned to a resource on the same row as the task
                    // this also works for virtual resource groups
                    if (tsk.Resources.Count == 0)
                    {
                        // Scans rows downward from the task's current row until it meets a
                        // resource row or ItemByRowIndex returns null. The first resource found is
                        // added to the task.
                        int index = tsk.RowIndex;
                        GanttItem item;
                        do 
                        {
                            item = m_GanttControl.ItemByRowIndex(index);
                            index++;
                        } while (item != null && item.ItemType != GanttItemType.ResourceItem);

                        if (item != null && item.ItemType == GanttItemType.ResourceItem)
                        {
                            tsk.SuspendEvents();
                            tsk.AddResource((ResourceItem)item);
                            tsk.ResumeEvents();
                        }
                    }

                    // Only the first resource places the task. The task shares that resource's
                    // row, or gets -1 when the resource is hidden, and takes over the resource's
                    // calendar key.
                    if (tsk.Resources.Count > 0 && tsk.Resources[0].Resource != null)
                    {
                        ResourceItem tskresource = tsk.Resources[0].Resource;

                        tsk.SuspendEvents();
                        if (tskresource.IsVisibleExpanded)
                        {
                            tsk.RowIndex = tskresource.RowIndex;
                        }
                        else
                        {
                            tsk.RowIndex = -1;
                        }

                        if (tskresource.Calendar != null)
                        {
                            // Recalculate runs only when the key actually changes, so tasks whose
                            // calendar is unchanged keep their dates.
                            if (tsk.CalendarKey != tskresource.Calendar.Key)
                            {
                                tsk.CalendarKey = tskresource.Calendar.Key;
                                tsk.Recalculate(true);
                            }
                        }
                        else  if (tsk.CalendarKey != null)
                        {
                            tsk.CalendarKey = null;
                            tsk.Recalculate(true);
                        }

                        tsk.ResumeEvents();
                    }
                    else
                    {
                        tsk.RowIndex = -1;
                    }
                }
                else
                {
                    tsk.RowIndex = -1;
                }
            }
        }

        /// <summary>
        /// Method for updating start and enddate of given tasks according dependencies.
        /// </summary>
        /// <param name="Tasks"></param>
        public override void AutoMoveItems(TaskItemCollection Tasks)
        {
            // An empty list returns before the base scheduling and before resource error flags are
            // reset.
            if (Tasks.Count == 0) return;
            // Scheduling must run first. It moves the dates compared below and clears each task's
            // HasRuleErrors, so the overlap flags set here survive.
            base.AutoMoveItems(Tasks);

            // The caller's collection is left in reverse topological order on return, also when
            // the overlap check is off.
            Tasks.Sort(new TaskItemComparerByTopoIndexReverse());

            // overlapping check disabled?
            if (!m_OverlappingCheckEnabled) return;

            // check if tasks of the same resource are overlapping
            // 1. reset errors of resources
            foreach (ResourceItem res in m_GanttControl.Resources)
            {
                // Resource flags are rebuilt from scratch, including for resources that have no
                // task in this list.
                res.HasRuleErrors = false;
            }

            // 2. sorting of task by resource assignment
            List<TaskItem> lt1 = new List<TaskItem>(Tasks);
            List<TaskItem> lt2 = new List<TaskItem>();
            // Sorting by row makes the tasks of one resource row contiguous. A change of RowIndex
            // at the next task closes the current group.
            lt1.Sort(new TaskItemComparerByRowIndex());

            // 3. loop through all tasks
            for (int i = 0; i < lt1.Count; i++)
            {
                TaskItem t = lt1[i];
                if (t.IsVisibleExpanded)
                {
                    // 3A. add them temporary to a task list
                    lt2.Add(t);

                    // 3B. when the next task belongs to a different resource 
                    //     or this was the last task of the loop:
                    //     - sort the list by date
                    if (i >= lt1.Count - 1 || lt1[i + 1].RowIndex != t.RowIndex)
                    {
                        if (lt2.Count > 1)
                        {
                            // Within a row, tasks are ordered by date so each task only needs
                            // comparing with its neighbours.
                            lt2.Sort(new TaskItemComparerByDate());
                            // 4. test if one task is overlapping it's predecessor
                            for (int j = 0; j < lt2.Count; j++)
                            {
                                // Milestones are skipped on both sides. When a task starts before
                                // the previous one ends (e.g. previous ends on the 10th, this one
                                // starts on the 8th), the previous task and its first resource are
                                // flagged.
                                TaskItem t1 = lt2[j];
                                // milestone doesn't overlap a tasks end date - therefore we can skip it
                                if (t1.IsMilestone == false)
                                {
                                    // compare to its previous task
                                    if (j > 0 && lt2[j - 1].EndDate > t1.StartDate && lt2[j - 1].IsMilestone == false)
                                    {
                                        lt2[j - 1].HasRuleErrors = true;
                                        if (lt2[j - 1].Resources.Count > 0 && lt2[j - 1].Resources[0].Resource != null)
                                        {
                                            lt2[j - 1].Resources[0].Resource.HasRuleErrors = true;
                                        }
                                    }
                                    // compare to its next task - this case shouldn't come
                                    else if (j < lt2.Count - 2 && lt2[j + 1].StartDate < t1.EndDate)
                                    {
                                        t1.HasRuleErrors = true;
                                        if (t1.Resources.Count > 0 && t1.Resources[0].Resource != null)
                                        {
                                            t1.Resources[0].Resource.HasRuleErrors = true;                                        
                                        }
                                    }
                                }
                            }
                        }
                        // 5. clear temporary task list
                        lt2.Clear();
                    }
                }
            }
            // clear all
            lt2.Clear();
            lt1.Clear();
        }

    }
}
