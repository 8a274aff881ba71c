using System;
using System.Collections.Generic;
using System.Drawing;
using Ixdaza.Gantt.Calendars;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// A plain list of gantt items of any kind (the selection, temporary lists). It does not
    /// take the items over: they stay in their own collections.
    /// </summary>
    [Serializable]
    public class GanttItemCollection : BaseItemCollection<GanttItem>
    {
        public GanttItemCollection()
        {
        }

        public GanttItemCollection(Gantt ganttControl)
            : base(ganttControl)
        {
        }

        protected override bool OwnsItems
        {
            get { return false; }
        }
    }

    /// <summary>
    /// The tasks of a chart (also used for the resource bars of the resource view).
    /// </summary>
    [Serializable]
    public class TaskItemCollection : BaseItemCollection<TaskItem>
    {
        private bool m_AssignDefaultFormatStyleOnAdd = true;

        [NonSerialized]
        private DateTime m_MinDate = DateTime.MaxValue;

        [NonSerialized]
        private DateTime m_MaxDate = DateTime.MinValue;

        public TaskItemCollection()
        {
        }

        public TaskItemCollection(Gantt ganttControl)
            : base(ganttControl)
        {
        }

        /// <summary>
        /// When set, a task added without an own style gets a copy of the chart's default bar
        /// style (with the next random colour if the chart uses random bar colours).
        /// </summary>
        public bool AssignDefaultFormatStyleOnAdd
        {
            get { return m_AssignDefaultFormatStyleOnAdd; }
            set { m_AssignDefaultFormatStyleOnAdd = value; }
        }

        /// <summary>Earliest start found by the last CalcMinMaxDate (MaxValue when none).</summary>
        public DateTime MinDate
        {
            get { return m_MinDate; }
        }

        /// <summary>Latest end found by the last CalcMinMaxDate (MinValue when none).</summary>
        public DateTime MaxDate
        {
            get { return m_MaxDate; }
        }

        /// <summary>
        /// Finds the earliest start and the latest end of the visible tasks.
        /// </summary>
        public void CalcMinMaxDate()
        {
            m_MinDate = DateTime.MaxValue;
            m_MaxDate = DateTime.MinValue;
            foreach (TaskItem t in this)
            {
                if (!t.Visible) continue;
                if (t.StartDate != DateTime.MaxValue && t.StartDate != DateTime.MinValue && t.StartDate < m_MinDate) m_MinDate = t.StartDate;
                if (t.EndDate != DateTime.MinValue && t.EndDate != DateTime.MaxValue && t.EndDate > m_MaxDate) m_MaxDate = t.EndDate;
            }
        }

        protected override void OnItemAdded(TaskItem item)
        {
            Gantt gantt = GanttControl;
            if (gantt == null) return;
            if (m_AssignDefaultFormatStyleOnAdd && !item.HasOwnFormatStyle && gantt.DefaultBarFormatStyle != null)
            {
                BarFormatStyle style = (BarFormatStyle)gantt.DefaultBarFormatStyle.Clone();
                if (gantt.RandomBarColors && gantt.ColorCycler != null)
                {
                    Color c = gantt.ColorCycler.NextColor();
                    style.BackgroundStyle.Color = Color.FromArgb(160, c);
                    style.BorderStyle.Color = c;
                    style.PercentBarFillStyle.ColorEffect = c;
                }
                item.SuspendEvents();
                item.FormatStyle = style;
                item.ResumeEvents();
            }
            // Tasks re-added (paste, undo of a delete) link to their group again.
            if (ReferenceEquals(this, gantt.Tasks) && item.ParentItem == null && item.ParentKey != null)
            {
                GroupItem parent = GroupItem.FindGroupOrResource(gantt, item.ParentKey);
                if (parent != null) parent.AddChildInternal(item);
            }
        }

        protected override void OnItemRemoved(TaskItem item)
        {
            Gantt gantt = GanttControl;
            if (gantt != null && ReferenceEquals(this, gantt.Tasks))
            {
                if (item.Selected && gantt.SelectedItems != null) gantt.SelectedItems.Remove(item);
                GroupItem parent = item.ParentItem;
                if (parent != null)
                {
                    parent.RemoveChildInternal(item);
                    parent.RecalculateDates();
                }
            }
        }

        public void SetGranularity(Granularities granularity)
        {
            foreach (TaskItem t in this) t.Granularity = granularity;
        }

        /// <summary>
        /// Rounds the dates of every task to its granularity.
        /// </summary>
        public void SetTaskDatesToGranularity()
        {
            foreach (TaskItem t in this) t.SetDatesToGranularity();
        }

        public void Recalculate(bool KeepDuration)
        {
            foreach (TaskItem t in this) t.Recalculate(KeepDuration);
        }

        public void ResetSelected()
        {
            foreach (TaskItem t in new List<TaskItem>(this)) t.Selected = false;
        }

        /// <summary>
        /// Drops dependencies on missing tasks, assignments of missing resources, links to
        /// missing groups and keys of missing calendars.
        /// </summary>
        public void FixConsistency(TaskItemCollection collection)
        {
            base.FixConsistency(collection);
            Gantt gantt = GanttControl;
            foreach (TaskItem t in collection)
            {
                foreach (TaskRelation rel in new List<TaskRelation>(t.Dependencies))
                {
                    if (rel.TaskKey == null || rel.TaskKey == t.Key || collection.FindItemByKey(rel.TaskKey) == null)
                    {
                        t.Dependencies.Remove(rel);
                    }
                }
                if (gantt == null) continue;
                foreach (ResourceRelation rel in new List<ResourceRelation>(t.Resources))
                {
                    if (rel.ResourceKey == null || gantt.Resources.FindItemByKey(rel.ResourceKey) == null)
                    {
                        t.Resources.Remove(rel);
                    }
                }
                if (t.ParentKey != null && GroupItem.FindGroupOrResource(gantt, t.ParentKey) == null)
                {
                    t.DropParentKey();
                }
                if (t.CalendarKey != null && gantt.CalendarList.FindItemByKey(t.CalendarKey) == null)
                {
                    t.CalendarKey = null;
                }
            }
        }
    }

    /// <summary>
    /// The groups of a chart.
    /// </summary>
    [Serializable]
    public class GroupItemCollection : BaseItemCollection<GroupItem>
    {
        public GroupItemCollection()
        {
        }

        public GroupItemCollection(Gantt ganttControl)
            : base(ganttControl)
        {
        }

        /// <summary>
        /// Sets every group's dates to the span of its children.
        /// </summary>
        public void RecalculateDates()
        {
            foreach (GroupItem g in this)
            {
                if (g.ParentItem == null) g.RecalculateDates();
            }
            foreach (GroupItem g in this)
            {
                if (g.ParentItem != null && g.ParentItem.ItemType == GanttItemType.ResourceItem) g.RecalculateDates();
            }
        }

        public void SetGranularity(Granularities granularity)
        {
            foreach (GroupItem g in this) g.Granularity = granularity;
        }

        public void ResetSelected()
        {
            foreach (GroupItem g in new List<GroupItem>(this)) g.Selected = false;
        }

        protected override void OnItemAdded(GroupItem item)
        {
            Gantt gantt = GanttControl;
            if (gantt == null || !ReferenceEquals(this, gantt.Groups)) return;
            if (item.ParentItem == null && item.ParentKey != null)
            {
                GroupItem parent = GroupItem.FindGroupOrResource(gantt, item.ParentKey);
                if (parent != null && !ReferenceEquals(parent, item)) parent.AddChildInternal(item);
            }
        }

        /// <summary>
        /// The children of a removed group move up to the group's own parent.
        /// </summary>
        protected override void OnItemRemoved(GroupItem item)
        {
            Gantt gantt = GanttControl;
            if (gantt == null || !ReferenceEquals(this, gantt.Groups)) return;
            if (item.Selected && gantt.SelectedItems != null) gantt.SelectedItems.Remove(item);
            GroupItem parent = item.ParentItem;
            foreach (GanttItem child in item.ChildItems)
            {
                if (parent != null && !ReferenceEquals(parent, child)) parent.AddChild(child);
                else item.RemoveChild(child);
            }
            item.ClearChildItems();
            if (parent != null)
            {
                parent.RemoveChildInternal(item);
                parent.RecalculateDates();
            }
        }

        public void FixConsistency(GroupItemCollection collection)
        {
            base.FixConsistency(collection);
            Gantt gantt = GanttControl;
            if (gantt == null) return;
            foreach (GroupItem g in collection)
            {
                if (g.ParentKey != null)
                {
                    GroupItem parent = GroupItem.FindGroupOrResource(gantt, g.ParentKey);
                    if (parent == null || ReferenceEquals(parent, g) || parent.ContainsParentDeep(g))
                    {
                        if (parent != null) parent.RemoveChildInternal(g);
                        g.DropParentKey();
                    }
                }
            }
        }
    }

    /// <summary>
    /// The resources of a chart.
    /// </summary>
    [Serializable]
    public class ResourceItemCollection : BaseItemCollection<ResourceItem>
    {
        public ResourceItemCollection()
        {
        }

        public ResourceItemCollection(Gantt ganttControl)
            : base(ganttControl)
        {
        }

        /// <summary>
        /// Adds copies (with the same keys) of the resources of another list; resources whose key is
        /// already present are left out.
        /// </summary>
        public void AddRangeCloned(ResourceItemCollection resources)
        {
            if (resources == null) return;
            foreach (ResourceItem r in new List<ResourceItem>(resources))
            {
                if (ContainsKey(r.Key)) continue;
                Add((ResourceItem)r.Clone());
            }
        }

        public void ResetSelected()
        {
            foreach (ResourceItem r in new List<ResourceItem>(this)) r.Selected = false;
        }

        protected override void OnItemAdded(ResourceItem item)
        {
            Gantt gantt = GanttControl;
            if (gantt == null || !ReferenceEquals(this, gantt.Resources)) return;
            if (item.ParentItem == null && item.ParentKey != null)
            {
                GroupItem parent = GroupItem.FindGroupOrResource(gantt, item.ParentKey);
                if (parent != null && !ReferenceEquals(parent, item)) parent.AddChildInternal(item);
            }
        }

        /// <summary>
        /// A removed resource is taken off every task it was assigned to.
        /// </summary>
        protected override void OnItemRemoved(ResourceItem item)
        {
            Gantt gantt = GanttControl;
            if (gantt == null || !ReferenceEquals(this, gantt.Resources)) return;
            if (item.Selected && gantt.SelectedItems != null) gantt.SelectedItems.Remove(item);
            if (gantt.Tasks != null)
            {
                foreach (TaskItem t in gantt.Tasks)
                {
                    t.Resources.RemoveResource(item);
                }
            }
            GroupItem parent = item.ParentItem;
            if (parent != null)
            {
                parent.RemoveChildInternal(item);
                parent.RecalculateDates();
            }
        }

        public void FixConsistency(ResourceItemCollection collection)
        {
            base.FixConsistency(collection);
            Gantt gantt = GanttControl;
            if (gantt == null) return;
            foreach (ResourceItem r in collection)
            {
                if (r.CalendarKey != null && gantt.CalendarList.FindItemByKey(r.CalendarKey) == null) r.CalendarKey = null;
                if (r.ParentKey != null && gantt.Groups.FindItemByKey(r.ParentKey) == null) r.DropParentKey();
                r.Skills.FixConsistency(gantt.Skills);
            }
        }
    }

    /// <summary>
    /// The skills of a chart.
    /// </summary>
    [Serializable]
    public class SkillItemCollection : BaseItemCollection<SkillItem>
    {
        public SkillItemCollection()
        {
        }

        public SkillItemCollection(Gantt ganttControl)
            : base(ganttControl)
        {
        }

        /// <summary>
        /// The skill with the given text (case-insensitive), or null.
        /// </summary>
        public SkillItem FindItemByText(string text)
        {
            if (text == null) return null;
            foreach (SkillItem s in this)
            {
                if (string.Equals(s.Text, text, StringComparison.CurrentCultureIgnoreCase)) return s;
            }
            return null;
        }

        /// <summary>
        /// Adds copies (with the same keys) of the skills of another list; skills whose key is
        /// already present are left out.
        /// </summary>
        public void AddRangeCloned(SkillItemCollection skills)
        {
            if (skills == null) return;
            foreach (SkillItem s in new List<SkillItem>(skills))
            {
                if (ContainsKey(s.Key)) continue;
                Add((SkillItem)s.Clone());
            }
        }

        public void FixConsistency(SkillItemCollection collection)
        {
            base.FixConsistency(collection);
        }
    }
}
