using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// A group of tasks and sub-groups. Its dates span its children; moving the group moves the
    /// children. The child list is rebuilt from the children's parent keys after loading.
    /// </summary>
    [Serializable]
    public class GroupItem : GanttItem
    {
        [NonSerialized]
        private List<GanttItem> m_ChildItems = new List<GanttItem>();

        public GroupItem()
            : base()
        {
            m_StartDate = DateTime.MaxValue;
            m_EndDate = DateTime.MinValue;
        }

        public GroupItem(Granularities granularity)
            : base(granularity)
        {
            m_StartDate = DateTime.MaxValue;
            m_EndDate = DateTime.MinValue;
        }

        public GroupItem(string text)
            : this()
        {
            Text = text;
        }

        public override GanttItemType ItemType
        {
            get { return GanttItemType.GroupItem; }
        }

        private List<GanttItem> Children
        {
            get
            {
                if (m_ChildItems == null) m_ChildItems = new List<GanttItem>();
                return m_ChildItems;
            }
        }

        /// <summary>
        /// The direct children (a copy of the list).
        /// </summary>
        [Browsable(false)]
        public List<GanttItem> ChildItems
        {
            get { return new List<GanttItem>(Children); }
        }

        [Browsable(false)]
        public int ChildCount
        {
            get { return Children.Count; }
        }

        /// <summary>
        /// The direct children sorted with comparer (item order when comparer is null).
        /// </summary>
        public List<GanttItem> ChildItemsSortedEx(IComparer<GanttItem> comparer)
        {
            List<GanttItem> list = new List<GanttItem>(Children);
            if (comparer != null) list.Sort(comparer);
            else list.Sort();
            return list;
        }

        public bool ContainsChild(GanttItem item)
        {
            return item != null && Children.Contains(item);
        }

        /// <summary>
        /// Puts an item into this group (out of its former group). A group cannot become a child
        /// of itself or of one of its own children.
        /// </summary>
        public void AddChild(GanttItem item)
        {
            if (item == null) throw new ArgumentNullException("item");
            if (ReferenceEquals(item, this)) throw new InvalidOperationException("A group cannot contain itself.");
            GroupItem group = item as GroupItem;
            if (group != null && (ReferenceEquals(group, this) || ContainsParentDeep(group)))
            {
                throw new InvalidOperationException("A group cannot contain one of its parent groups.");
            }
            GroupItem oldParent = item.ParentItem;
            if (oldParent != null && !ReferenceEquals(oldParent, this))
            {
                oldParent.RemoveChildInternal(item);
                oldParent.RecalculateDates();
            }
            if (!Children.Contains(item)) Children.Add(item);
            item.SetParentItem(this, true);
            RecalculateDatesUpwards();
        }

        public void AddChild(TaskItem item)
        {
            AddChild((GanttItem)item);
        }

        public void AddChild(GroupItem item)
        {
            AddChild((GanttItem)item);
        }

        /// <summary>
        /// Takes the child with the given key out of the group; it moves to the top level.
        /// </summary>
        public bool RemoveChild(string key)
        {
            foreach (GanttItem child in Children)
            {
                if (child.Key == key)
                {
                    return RemoveChild(child);
                }
            }
            return false;
        }

        public bool RemoveChild(GanttItem item)
        {
            if (item == null || !Children.Remove(item)) return false;
            if (ReferenceEquals(item.ParentItem, this)) item.SetParentItem(null, true);
            RecalculateDatesUpwards();
            return true;
        }

        /// <summary>
        /// Links a child without checks and without marking it modified (used while loading).
        /// </summary>
        internal void AddChildInternal(GanttItem item)
        {
            if (item == null || ReferenceEquals(item, this)) return;
            if (!Children.Contains(item)) Children.Add(item);
            item.SetParentItemWithoutModifiedFlag(this);
        }

        internal void RemoveChildInternal(GanttItem item)
        {
            Children.Remove(item);
        }

        /// <summary>
        /// Empties the child list; children still pointing to this group lose their parent.
        /// </summary>
        public void ClearChildItems()
        {
            foreach (GanttItem child in Children)
            {
                if (ReferenceEquals(child.ParentItem, this)) child.SetParentItemWithoutModifiedFlag(null);
            }
            Children.Clear();
        }

        /// <summary>
        /// Sets the group's dates to the span of its children (sub-groups first). A group without
        /// dated children has no dates (start MaxValue, end MinValue). This is not a data change.
        /// </summary>
        public virtual void RecalculateDates()
        {
            RecalculateDates(0);
        }

        private void RecalculateDates(int depth)
        {
            DateTime start = DateTime.MaxValue;
            DateTime end = DateTime.MinValue;
            foreach (GanttItem child in Children)
            {
                GroupItem g = child as GroupItem;
                if (g != null && depth < 1000) g.RecalculateDates(depth + 1);
                if (child.StartDate != DateTime.MaxValue && child.StartDate < start) start = child.StartDate;
                if (child.EndDate != DateTime.MinValue && child.EndDate > end) end = child.EndDate;
            }
            m_StartDate = start;
            m_EndDate = end;
        }

        private void RecalculateDatesUpwards()
        {
            GroupItem g = this;
            int depth = 0;
            while (g != null && depth++ < 1000)
            {
                g.RecalculateDates();
                g = g.ParentItem;
            }
        }

        public override TimeSpan Duration
        {
            get
            {
                if (m_StartDate == DateTime.MaxValue || m_EndDate == DateTime.MinValue || m_EndDate < m_StartDate) return TimeSpan.Zero;
                return m_EndDate - m_StartDate;
            }
            set
            {
            }
        }

        /// <summary>
        /// A move of the group (KeepDuration) moves its children by the same time; children that
        /// are themselves selected are moved by the chart and left alone here.
        /// </summary>
        protected override void ApplyEdit(bool KeepDuration, TaskShiftModes ShiftMode)
        {
            if (KeepDuration && m_EditOriginalStart != DateTime.MaxValue && m_StartDate != DateTime.MaxValue)
            {
                TimeSpan delta = ShiftMode == TaskShiftModes.fromLeft ? m_StartDate - m_EditOriginalStart : m_EndDate - m_EditOriginalEnd;
                if (delta != TimeSpan.Zero)
                {
                    ShiftChildren(delta, 0);
                }
                RecalculateDates();
                OnChanged();
                return;
            }
            base.ApplyEdit(KeepDuration, ShiftMode);
        }

        private void ShiftChildren(TimeSpan delta, int depth)
        {
            foreach (GanttItem child in Children)
            {
                if (child.Selected) continue;
                TaskItem task = child as TaskItem;
                if (task != null)
                {
                    if (task.StartDate != DateTime.MaxValue) task.SetStartDateKeepDuration(task.StartDate.Add(delta));
                }
                else
                {
                    GroupItem g = child as GroupItem;
                    if (g != null && depth < 1000) g.ShiftChildren(delta, depth + 1);
                }
            }
        }

        protected override BarFormatStyle CreateDefaultFormatStyle()
        {
            Gantt gantt = GanttControl;
            if (gantt != null && gantt.DefaultGroupLineStyle != null)
            {
                return (BarFormatStyle)gantt.DefaultGroupLineStyle.Clone();
            }
            return base.CreateDefaultFormatStyle();
        }

        /// <summary>
        /// Finds the group or resource with the given key in the chart.
        /// </summary>
        internal static GroupItem FindGroupOrResource(Gantt gantt, string key)
        {
            if (gantt == null || key == null) return null;
            GroupItem g = gantt.Groups == null ? null : gantt.Groups.FindItemByKey(key);
            if (g != null) return g;
            return gantt.Resources == null ? null : gantt.Resources.FindItemByKey(key);
        }

        internal override void FinalizeDeSerialization(Gantt ganttControl)
        {
            base.FinalizeDeSerialization(ganttControl);
            if (ganttControl == null) return;
            // Children are found by their parent keys in the chart's collections, so the order in
            // which the collections are finalized does not matter.
            CollectChildren(ganttControl.Tasks);
            CollectChildren(ganttControl.Groups);
            CollectChildren(ganttControl.Resources);
        }

        private void CollectChildren(System.Collections.IEnumerable items)
        {
            if (items == null) return;
            foreach (object o in items)
            {
                GanttItem item = o as GanttItem;
                if (item != null && !ReferenceEquals(item, this) && item.ParentKey == Key)
                {
                    AddChildInternal(item);
                }
            }
        }

        [OnDeserialized]
        private void OnGroupDeserialized(StreamingContext context)
        {
            m_ChildItems = new List<GanttItem>();
        }

        protected override void AfterClone(BaseItem source)
        {
            base.AfterClone(source);
            m_ChildItems = new List<GanttItem>();
        }
    }
}
