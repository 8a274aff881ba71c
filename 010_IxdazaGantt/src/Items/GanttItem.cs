using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// An item shown on a row of the chart: a task, a group or a resource. It has a date range,
    /// a row, a selection and visibility state, a parent group and its drawing styles.
    /// </summary>
    [Serializable]
    public abstract partial class GanttItem : BaseItemTextProperties, IComparable<GanttItem>, IComparable
    {
        /// <summary>
        /// Which end of an item is kept when a date change is applied: fromLeft keeps the start
        /// (the end follows), fromRight keeps the end (the start follows).
        /// </summary>
        public enum TaskShiftModes
        {
            fromLeft,
            fromRight
        }

        protected DateTime m_StartDate;
        protected DateTime m_EndDate;
        private Granularities m_Granularity = Granularities.Day;

        /// <summary>
        /// Row of the item in the chart; -1 means no row. The chart sets it directly while
        /// dragging.
        /// </summary>
        internal int m_RowIndex = 0;

        private int m_RowPosition;
        private bool m_Selected;
        private bool m_Visible = true;
        private bool m_Expanded = true;
        private bool m_LockToRow;
        private bool m_HasRuleErrors;
        private List<Image> m_Icons = new List<Image>();
        private BarFormatStyle m_FormatStyle;
        private BackgroundStyle m_RowBackgroundStyle;
        private GlossyBackgroundStyle m_DataGridRowBackgroundStyle;

        /// <summary>Key of the parent group; kept for serialization.</summary>
        private string m_ParentKey;

        [NonSerialized]
        private GroupItem m_ParentItem;

        /// <summary>
        /// Area the item occupies on screen, set while drawing.
        /// </summary>
        [NonSerialized]
        public Rectangle Bounds;

        [NonSerialized]
        private int m_EditLevel;

        /// <summary>Dates when the outermost BeginEdit was called.</summary>
        [NonSerialized]
        protected DateTime m_EditOriginalStart;

        [NonSerialized]
        protected DateTime m_EditOriginalEnd;

        protected GanttItem()
        {
            DateTime today = DateTime.Today;
            m_StartDate = today;
            m_EndDate = today.AddDays(1);
        }

        protected GanttItem(Granularities granularity)
            : this()
        {
            m_Granularity = granularity;
        }

        [Browsable(false)]
        public abstract GanttItemType ItemType { get; }

        #region Dates

        /// <summary>
        /// Start of the item; a new start is rounded down to the item's granularity.
        /// </summary>
        public virtual DateTime StartDate
        {
            get { return m_StartDate; }
            set
            {
                value = GranularityHelpers.FloorDate(value, m_Granularity);
                if (m_StartDate != value)
                {
                    m_StartDate = value;
                    OnChanged();
                }
            }
        }

        /// <summary>
        /// End of the item; a new end is rounded up to the item's granularity.
        /// </summary>
        public virtual DateTime EndDate
        {
            get { return m_EndDate; }
            set
            {
                value = GranularityHelpers.CeilDate(value, m_Granularity);
                if (m_EndDate != value)
                {
                    m_EndDate = value;
                    OnChanged();
                }
            }
        }

        /// <summary>
        /// Length of the item; for tasks the working duration in the unit of their duration
        /// type.
        /// </summary>
        public virtual TimeSpan Duration
        {
            get
            {
                if (m_StartDate == DateTime.MaxValue || m_EndDate == DateTime.MinValue || m_EndDate < m_StartDate) return TimeSpan.Zero;
                return m_EndDate - m_StartDate;
            }
            set
            {
                if (m_StartDate == DateTime.MaxValue) return;
                EndDate = m_StartDate.Add(value);
            }
        }

        /// <summary>
        /// Elapsed time from start to end.
        /// </summary>
        [Browsable(false)]
        public TimeSpan BaseDuration
        {
            get
            {
                if (m_StartDate == DateTime.MaxValue || m_EndDate == DateTime.MinValue || m_EndDate < m_StartDate) return TimeSpan.Zero;
                return m_EndDate - m_StartDate;
            }
        }

        [Browsable(false)]
        public Granularities Granularity
        {
            get { return m_Granularity; }
            set { m_Granularity = value; }
        }

        /// <summary>
        /// Start and end as text, with the time of day when the granularity is finer than a
        /// day.
        /// </summary>
        [Browsable(false)]
        public string DateRangeForDisplay
        {
            get
            {
                if (m_StartDate == DateTime.MaxValue || m_EndDate == DateTime.MinValue) return "";
                string format = m_Granularity == Granularities.Day ? "d" : "g";
                if (m_EndDate <= m_StartDate) return m_StartDate.ToString(format);
                DateTime shownEnd = m_EndDate;
                // A whole-day end at midnight is shown as the last day it covers.
                if (m_Granularity == Granularities.Day && shownEnd.TimeOfDay == TimeSpan.Zero) shownEnd = shownEnd.AddDays(-1);
                if (shownEnd < m_StartDate) shownEnd = m_StartDate;
                return m_StartDate.ToString(format) + " - " + shownEnd.ToString(format);
            }
        }

        [Browsable(false)]
        public virtual string DurationForDisplay
        {
            get { return Helpers.TimeSpan2String(Duration); }
        }

        /// <summary>
        /// Starts a batch of date changes; the dates are only worked out by the matching
        /// EndEdit.
        /// </summary>
        public void BeginEdit()
        {
            if (m_EditLevel == 0)
            {
                m_EditOriginalStart = m_StartDate;
                m_EditOriginalEnd = m_EndDate;
            }
            m_EditLevel++;
        }

        [Browsable(false)]
        public bool IsEditing
        {
            get { return m_EditLevel > 0; }
        }

        /// <summary>
        /// Ends a batch of date changes, keeping the start.
        /// </summary>
        public void EndEdit(bool KeepDuration)
        {
            EndEdit(KeepDuration, TaskShiftModes.fromLeft, false);
        }

        /// <summary>
        /// Ends a batch of date changes. KeepDuration keeps the length and moves the other end;
        /// otherwise the length follows the new dates. ShiftMode names the end that was set.
        /// AutoMove lets the chart re-schedule linked items afterwards.
        /// </summary>
        public void EndEdit(bool KeepDuration, TaskShiftModes ShiftMode, bool AutoMove)
        {
            if (m_EditLevel > 0) m_EditLevel--;
            if (m_EditLevel > 0) return;
            ApplyEdit(KeepDuration, ShiftMode);
            if (AutoMove && GanttControl != null)
            {
                GanttControl.AutoMoveItemsUpdate();
            }
        }

        /// <summary>
        /// Works out the dates after an edit.
        /// </summary>
        protected virtual void ApplyEdit(bool KeepDuration, TaskShiftModes ShiftMode)
        {
            if (m_EndDate < m_StartDate && m_StartDate != DateTime.MaxValue)
            {
                if (ShiftMode == TaskShiftModes.fromLeft) m_EndDate = m_StartDate;
                else m_StartDate = m_EndDate;
            }
            OnChanged();
        }

        #endregion

        #region Row, state and hierarchy

        /// <summary>
        /// Row of the item in the chart; -1 means no row.
        /// </summary>
        [Browsable(false)]
        public int RowIndex
        {
            get { return m_RowIndex; }
            set { m_RowIndex = value; }
        }

        /// <summary>
        /// Place of the item in the row order of a resource plan.
        /// </summary>
        [Browsable(false)]
        public int RowPosition
        {
            get { return m_RowPosition; }
            set
            {
                if (m_RowPosition != value)
                {
                    m_RowPosition = value;
                    OnChanged();
                }
            }
        }

        /// <summary>
        /// A locked item keeps its row when it is dragged.
        /// </summary>
        public bool LockToRow
        {
            get { return m_LockToRow; }
            set { m_LockToRow = value; }
        }

        /// <summary>
        /// Selection state. Items of the chart's own collections are kept in the chart's
        /// SelectedItems list; selecting is not a data change.
        /// </summary>
        [Browsable(false)]
        public bool Selected
        {
            get { return m_Selected; }
            set
            {
                if (m_Selected == value) return;
                m_Selected = value;
                Gantt gantt = GanttControl;
                if (gantt != null && m_Container != null && !ReferenceEquals(m_Container, gantt.ResourceBars) && gantt.SelectedItems != null)
                {
                    if (value)
                    {
                        if (!gantt.SelectedItems.Contains(this)) gantt.SelectedItems.Add(this);
                    }
                    else
                    {
                        gantt.SelectedItems.Remove(this);
                    }
                }
            }
        }

        /// <summary>
        /// Sets the flag only, without touching the chart's selection list.
        /// </summary>
        internal void SetSelectedWithoutList(bool value)
        {
            m_Selected = value;
        }

        public bool Visible
        {
            get { return m_Visible; }
            set
            {
                if (m_Visible != value)
                {
                    m_Visible = value;
                    OnChanged();
                    if (GanttControl != null)
                    {
                        GanttControl.AutoArrangeRowsUpdate();
                        GanttControl.Invalidate();
                    }
                }
            }
        }

        [Browsable(false)]
        public bool IsExpanded
        {
            get { return m_Expanded; }
        }

        /// <summary>
        /// True when the item is visible and every group above it is visible and expanded. A
        /// resource header bar only needs its resource to be shown, not expanded.
        /// </summary>
        [Browsable(false)]
        public bool IsVisibleExpanded
        {
            get
            {
                if (!m_Visible) return false;
                GroupItem parent = ParentItem;
                if (parent == null) return true;
                TaskItem task = this as TaskItem;
                if (task != null && task.IsResourceHeaderItem) return parent.IsVisibleExpanded;
                int depth = 0;
                while (parent != null && depth++ < 1000)
                {
                    if (!parent.Visible || !parent.IsExpanded) return false;
                    parent = parent.ParentItem;
                }
                return true;
            }
        }

        public void Expand()
        {
            SetExpanded(true);
        }

        public void Collapse()
        {
            SetExpanded(false);
        }

        /// <summary>
        /// Opens or closes the item; the chart may cancel through BeforeItemCollapseExpand.
        /// Collapsing is not a data change.
        /// </summary>
        private void SetExpanded(bool expanded)
        {
            if (m_Expanded == expanded) return;
            Gantt gantt = GanttControl;
            if (gantt != null && !gantt.RaiseBeforeItemCollapseExpand(this)) return;
            m_Expanded = expanded;
            if (gantt != null)
            {
                gantt.ResetRowIndexCache();
                if (gantt.ViewMode == Gantt.ViewModes.Resources && gantt.DiagramType == Gantt.DiagramTypes.Gantt)
                {
                    gantt.CreateResourceBars();
                }
                else
                {
                    gantt.AutoArrangeRowsUpdate();
                    gantt.CalcParams();
                }
                gantt.Invalidate();
                gantt.RaiseAfterItemCollapseExpand(this);
            }
        }

        /// <summary>
        /// The group this item belongs to, or null.
        /// </summary>
        [Browsable(false)]
        public GroupItem ParentItem
        {
            get { return m_ParentItem; }
        }

        [Browsable(false)]
        public string ParentKey
        {
            get { return m_ParentKey; }
        }

        /// <summary>
        /// The group this item belongs to (same as ParentItem).
        /// </summary>
        [Browsable(false)]
        public GroupItem ParentGroup
        {
            get { return m_ParentItem; }
        }

        /// <summary>
        /// Key of the parent group. Setting it moves the item into the group of the chart with
        /// that key, or to the top level for an empty key.
        /// </summary>
        [Browsable(false)]
        public string ParentItemKey
        {
            get { return m_ParentKey; }
            set
            {
                if (string.IsNullOrEmpty(value)) value = null;
                if (value == m_ParentKey && (value == null || m_ParentItem != null)) return;
                Gantt gantt = GanttControl;
                GroupItem target = value == null ? null : GroupItem.FindGroupOrResource(gantt, value);
                if (target != null)
                {
                    target.AddChild(this);
                }
                else if (value == null && m_ParentItem != null)
                {
                    m_ParentItem.RemoveChild(this);
                }
                else
                {
                    // No such group (yet): the key is kept and linked when the chart finds it.
                    if (m_ParentItem != null) m_ParentItem.RemoveChildInternal(this);
                    m_ParentItem = null;
                    m_ParentKey = value;
                    OnChanged();
                }
            }
        }

        /// <summary>
        /// Length of the item in days (the working days of a task counted in its duration unit;
        /// elapsed days for groups).
        /// </summary>
        [Browsable(false)]
        public double DurationDays
        {
            get { return Duration.TotalDays; }
        }

        /// <summary>
        /// Sets the parent link (used by GroupItem.AddChild / RemoveChild).
        /// </summary>
        internal void SetParentItem(GroupItem parent, bool markModified)
        {
            m_ParentItem = parent;
            string key = parent == null ? null : parent.Key;
            if (m_ParentKey != key)
            {
                m_ParentKey = key;
                if (markModified) OnChanged();
            }
        }

        /// <summary>
        /// Sets the parent without marking the item modified and without touching the
        /// parent's child list.
        /// </summary>
        public void SetParentItemWithoutModifiedFlag(GroupItem parent)
        {
            m_ParentItem = parent;
            m_ParentKey = parent == null ? null : parent.Key;
        }

        /// <summary>
        /// True when group is this item's parent or any group above it.
        /// </summary>
        public bool ContainsParentDeep(GroupItem group)
        {
            if (group == null) return false;
            GroupItem p = ParentItem;
            int depth = 0;
            while (p != null && depth++ < 1000)
            {
                if (ReferenceEquals(p, group)) return true;
                p = p.ParentItem;
            }
            return false;
        }

        /// <summary>
        /// The topmost item of the branch holding this item (the item itself when it has no
        /// parent).
        /// </summary>
        [Browsable(false)]
        public GanttItem DeepItem
        {
            get
            {
                GanttItem item = this;
                int depth = 0;
                while (item.ParentItem != null && depth++ < 1000)
                {
                    item = item.ParentItem;
                }
                return item;
            }
        }

        /// <summary>
        /// Depth of the item below the top level (0 for items without parent).
        /// </summary>
        [Browsable(false)]
        public int Level
        {
            get
            {
                int level = 0;
                GroupItem p = ParentItem;
                while (p != null && level < 1000)
                {
                    level++;
                    p = p.ParentItem;
                }
                return level;
            }
        }

        /// <summary>
        /// Set by the scheduling when a rule (constraint, hard relation, overlap) is broken.
        /// </summary>
        [Browsable(false)]
        public bool HasRuleErrors
        {
            get { return m_HasRuleErrors; }
            set { m_HasRuleErrors = value; }
        }

        #endregion

        #region Appearance

        /// <summary>
        /// Small images drawn in front of the row (custom icons).
        /// </summary>
        [Browsable(false)]
        public List<Image> Icons
        {
            get
            {
                if (m_Icons == null) m_Icons = new List<Image>();
                return m_Icons;
            }
        }

        /// <summary>
        /// Style of the bar. An item without own style gets a copy of the chart's default style
        /// on first use.
        /// </summary>
        public BarFormatStyle FormatStyle
        {
            get
            {
                if (m_FormatStyle == null) m_FormatStyle = CreateDefaultFormatStyle();
                return m_FormatStyle;
            }
            set
            {
                if (!ReferenceEquals(m_FormatStyle, value))
                {
                    m_FormatStyle = value;
                    OnChanged();
                }
            }
        }

        [Browsable(false)]
        internal bool HasOwnFormatStyle
        {
            get { return m_FormatStyle != null; }
        }

        protected virtual BarFormatStyle CreateDefaultFormatStyle()
        {
            Gantt gantt = GanttControl;
            if (gantt != null && gantt.DefaultBarFormatStyle != null)
            {
                return (BarFormatStyle)gantt.DefaultBarFormatStyle.Clone();
            }
            return new BarFormatStyle();
        }

        /// <summary>
        /// Fill of the whole row behind the item, or null.
        /// </summary>
        public BackgroundStyle RowBackgroundStyle
        {
            get { return m_RowBackgroundStyle; }
            set
            {
                if (!ReferenceEquals(m_RowBackgroundStyle, value))
                {
                    m_RowBackgroundStyle = value;
                    OnChanged();
                }
            }
        }

        /// <summary>
        /// Fill of the item's row in the data grid, or null.
        /// </summary>
        public GlossyBackgroundStyle DataGridRowBackgroundStyle
        {
            get { return m_DataGridRowBackgroundStyle; }
            set
            {
                if (!ReferenceEquals(m_DataGridRowBackgroundStyle, value))
                {
                    m_DataGridRowBackgroundStyle = value;
                    OnChanged();
                }
            }
        }

        #endregion

        #region Compare

        /// <summary>
        /// Orders by start, then end, then text, then key.
        /// </summary>
        public virtual int CompareTo(GanttItem other)
        {
            if (other == null) return 1;
            if (ReferenceEquals(this, other)) return 0;
            int c = m_StartDate.CompareTo(other.m_StartDate);
            if (c != 0) return c;
            c = m_EndDate.CompareTo(other.m_EndDate);
            if (c != 0) return c;
            c = string.Compare(Text, other.Text, StringComparison.CurrentCulture);
            if (c != 0) return c;
            return string.CompareOrdinal(Key, other.Key);
        }

        int IComparable.CompareTo(object obj)
        {
            return CompareTo(obj as GanttItem);
        }

        #endregion

        internal override void FinalizeDeSerialization(Gantt ganttControl)
        {
            base.FinalizeDeSerialization(ganttControl);
            m_EditLevel = 0;
            m_ParentItem = null;
            if (ganttControl != null && !string.IsNullOrEmpty(m_ParentKey))
            {
                GroupItem parent = GroupItem.FindGroupOrResource(ganttControl, m_ParentKey);
                if (parent != null && !ReferenceEquals(parent, this))
                {
                    parent.AddChildInternal(this);
                }
            }
        }

        protected override void AfterClone(BaseItem source)
        {
            base.AfterClone(source);
            GanttItem src = (GanttItem)source;
            Bounds = src.Bounds;
            m_ParentItem = src.m_ParentItem;
        }

        /// <summary>
        /// Sets the parent key alone (read from a file); the link to the group is made when the
        /// item joins the chart.
        /// </summary>
        internal void SetParentKeyOnly(string key)
        {
            m_ParentItem = null;
            m_ParentKey = key;
        }

        /// <summary>
        /// Sets the expanded state without events or relayout (read from a file).
        /// </summary>
        internal void SetExpandedDirect(bool expanded)
        {
            m_Expanded = expanded;
        }

        /// <summary>
        /// Clears a parent key that names no existing group.
        /// </summary>
        internal void DropParentKey()
        {
            m_ParentItem = null;
            m_ParentKey = null;
        }
    }
}
