/*
 * Holds the chart control's state, its public events and the properties that configure it. Most
 * setters store the value, set bModified and then repaint or recompute at once. While item layout
 * is suspended, which is tracked by a counter, they put that work off instead; the
 * ISupportInitialize methods wrap designer setup in such a suspension and fix the date span once
 * at the end. Modified combines the control's own flag with the flags of the task, group,
 * resource, skill and calendar collections, the project and the Gantt-level history. StartDate and
 * EndDate are snapped to the current granularity, and DeltaDays and PixelsPerDay derive the
 * horizontal scale from them.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using GenericUndoRedo;
using Ixdaza.Gantt.Calendars;
using Ixdaza.Gantt.Headers;
using Ixdaza.Gantt.LayoutLogic;
using Ixdaza.Gantt.Solver;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// Gantt-Chart for Winforms
    /// </summary>
    [ToolboxBitmap(typeof(Gantt), "KSGantt.png"), Guid("bf4c1365-cf99-4f83-a2af-69805df388be")]
    public sealed partial class Gantt : Control, ISupportInitialize, ITaskItemCollectionOwner, IGroupItemCollectionOwner, IResourceItemCollectionOwner, ISkillItemCollectionOwner, ICalendarItemCollectionOwner, IGanttHistoryProxyOwner
    {
        // members
        private IComparer<ResourceItem> m_ResourceViewItemComparer;
        /// <summary>
        /// Backing value for HScrollBarHeight; changing it through the property makes
        /// SetupVScrollBar(false) run again, so the vertical scroll bar is set up against the new
        /// height.
        /// </summary>
        private int m_HScrollBarHeight;

        /// <summary>
        /// NonSerialized keeps this field out of runtime formatter serialization of the control. It
        /// is a public field, not a property, so callers can swap the layout logic directly.
        /// </summary>
        [NonSerialized]
        public LayoutLogicBase LayoutLogic;

        private int m_BarAreaTop;
        private int m_BarAreaHeight;
        private GanttItem m_LastHoverItem;
        private GanttItem m_LastSelectedTaskViewItem;
        /// <summary>
        /// Internal, so other types in the assembly can assign it directly. The public
        /// LastSelectedItem property reads and writes this same field with no side effects, and
        /// ShouldSerializeLastSelectedItem stops the designer from persisting it.
        /// </summary>
        internal GanttItem m_LastSelectedItem;

        private bool bMouseMooving;
        private int MouseStartX, MouseStartY;
        private DateTime MouseStartDate;

        // collections
        private TaskItemCollection m_Tasks;
        private GroupItemCollection m_Groups;
        private ResourceItemCollection m_Resources;
        private SkillItemCollection m_Skills;
        /// <summary>
        /// Bars built for the resource view. SelectedResources and HasSelectedResources walk this
        /// collection, and the Granularity setter pushes a new granularity into it when it is not
        /// null.
        /// </summary>
        private TaskItemCollection m_ResourceBars;

        // tooltip
        private bool bTooltipShown;
        private int TooltipX, TooltipY;

        // move bar
        private bool bBarMoving;
        private GanttItem BarMovingItem;
        private int BarMovingStartRowIndex, BarMovingMaxRowIndex;
        private List<DateTime> BarMovingStartDates;
        private List<int> BarMovingRowIndices;

        // sizing bar
        private bool bBarSizing;
        private GanttItem BarSizingItem;
        private bool bBarSizingLeft;
        private List<DateTime> BarSizingDates;

        // rectangle selection
        private bool bRectangleSelection;

        // store history on first action
        private bool bSetHistoryOnFirstMoveResizeFlag;

        /// <summary>
        /// A Windows Forms timer, so its Tick handler runs on the UI thread, the same thread as the
        /// mouse and paint handlers that share these interaction fields.
        /// </summary>
        private System.Windows.Forms.Timer tmrMove;
        private int tmrMoveDirection;

        // undo/redo
        private UndoRedoHistory<ITaskItemCollectionOwner> historyTasks;
        private UndoRedoHistory<IGroupItemCollectionOwner> historyGroups;
        private UndoRedoHistory<IResourceItemCollectionOwner> historyResources;
        private UndoRedoHistory<ISkillItemCollectionOwner> historySkills;
        private UndoRedoHistory<ICalendarItemCollectionOwner> historyCalendars;
        /// <summary>
        /// Of the six histories, only this one also feeds the Modified property and is reset by
        /// ResetModified. The MaxUndoLevels setter replaces all six together.
        /// </summary>
        private UndoRedoHistory<IGanttHistoryProxyOwner> historyGantt;
        private bool bModified;

        /// <summary>
        /// Backing store for SelectedItems; the SelectionMode setter empties it with Clear(false)
        /// whenever the mode changes.
        /// </summary>
        private GanttItemCollection m_SelectedItems;

        private bool m_ShowIcons;
        private bool m_ShowHappinessIcon;

        private TaskItem.TaskTypes m_DefaultTaskType;
        private TaskItem.DurationTypes m_DefaultDurationType;

        private Gantt.ZoomLevels m_MaxZoomLevel;

        // Lines
        private LineStyle m_TodayLineStyle;
        private LineStyle m_MinMaxLineStyle;

        // header elements
        private HeaderManager m_HeaderManager;
        private BackgroundStyle m_HeaderBackgroundStyle;
        private HeaderFormatStyle m_WeekendFormatStyle;
        private LineStyle m_HeaderBottomLine;

        // items / styles
        private ImageList m_GanttItemImages;
        private BackgroundStyle m_BarAreaFormatStyle;
        private BarFormatStyle m_DefaultBarFormatStyle;

        /// <summary>
        /// if true, bars are dimmed if another one is clicked. only related bars are kept visible.
        /// </summary>
        private bool m_PathDimming;

        private BarFormatStyle m_DimmedBarFormatStyle;
        private BarFormatStyle m_DefaultGroupLineStyle;

        private Gantt.DiagramTypes m_DiagramType;
        private Gantt.ViewModes m_ViewMode;

        private BarFormatStyle m_ResourceBarStyle;
        private Gantt.ResourceBarStyleModes m_ResourceBarStyleMode;
        private Gantt.ResourceViewFilters m_ResourceViewFilter;
        private Gantt.BarStyles m_BarStyle;

        // Relation and CriticalPath line
        private LineStyle m_RelationLineStyle;

        private LineStyle m_CriticalPathLineStyle;
        private LineStyle m_GridLineStyle;

        private CalendarCollection m_CalendarList;

        /// <summary>
        /// Its Modified flag is one of the inputs to the Modified property, and ResetModified sets
        /// it to false directly.
        /// </summary>
        private clsProject m_Project;

        // disable screen updates (because bulk data changes etc.)
        private int iItemLayoutSuspended;

        /// <summary>
        /// These flags record work that was asked for while iItemLayoutSuspended was above zero, so
        /// it can be made up later. In the code here, RaiseItemsChanged sets
        /// bRaiseItemsChangedDuringSuspend instead of raising ItemsChanged.
        /// </summary>
        private bool
            bCalcParamsCalledDuringSuspend,
            bCreateResourceBarsCalledDuringSuspend,
            bRaiseItemsChangedDuringSuspend,
            bAutoArrangeRowsCalledDuringSuspend,
            bAutoMoveItemsCalledDuringSuspend,
            bItemSelectedEventDuringSuspend;

        // disable sound for unknown mouse button on mouse down and for printing
        private bool bPrintingFlag = false;

        // don't clear Selection in MouseDown and MouseUp if this was not a GanttItem
        private bool LastMouseDownWasItem = false;

        private bool bMouseDownFlag = false;

        private int m_NewTaskCount = 0;

        private bool m_bHeaderWorkingHoursVisible;

        private PrintHelper m_Printing;

        /// <summary>
        /// Name of the custom clipboard format for copied items. Windows matches custom formats by
        /// this string, so the code that writes the data and the code that reads it must use the
        /// identical text.
        /// </summary>
        private const string ItemsClipboardFormat = "Ixdaza.Gantt.Items";

        #region ISupportInitialize Members
        void ISupportInitialize.BeginInit()
        {
            // The designer calls BeginInit before it assigns properties, so setters that check
            // IsItemLayoutSuspended, such as StartDate and EndDate, skip their immediate
            // recalculation during setup.
            SuspendItemLayout();
        }

        void ISupportInitialize.EndInit()
        {
            // The date span is fixed here before layout resumes, which makes up for the
            // FixDateSpan calls that StartDate and EndDate skipped while suspended.
            FixDateSpan();
            ResumeItemLayout();
        }
        #endregion

        // Events
        public event ItemClickEventHandler ItemClick;

        public event ItemDoubleClickEventHandler ItemDoubleClick;
        public event ItemSelectedEventHandler ItemSelected;
        public event ItemHoverEventHandler ItemHover;
        public event SelectionChangedEventHandler SelectionChanged;
        public event ItemTooltipEventHandler ItemTooltip;
        public event ItemTextDisplayEventHandler CustomItemTextDisplay;

        public event BeforeDeleteEventHandler BeforeDelete;
        public event DeletingItemEventHandler DeletingItem;

        public event AfterDeleteEventHandler AfterDelete;
        public event BeforeAddEventHandler BeforeAdd;
        public event AfterAddEventHandler AfterAdd;

        public event BeforeAddItem2GroupEventHandler BeforeAddItem2Group;
        public event AfterAddItem2GroupEventHandler AfterAddItem2Group;

        public event BeforeRemoveItemFromGroupEventHandler BeforeRemoveItemFromGroup;
        public event AfterRemoveItemFromGroupEventHandler AfterRemoveItemFromGroup;

        public event BeforeAddDependencyEventHandler BeforeAddDependency;
        public event AfterAddDependencyEventHandler AfterAddDependency;
        public event BeforeRemoveDependencyEventHandler BeforeRemoveDependency;
        public event AfterRemoveDependencyEventHandler AfterRemoveDependency;

        public event BeforeDrawHeaderEventHandler BeforeDrawHeader;
        public event AfterDrawHeaderEventHandler AfterDrawHeader;

        public event BeforeDrawItemEventHandler BeforeDrawItem;
        public event AfterDrawItemEventHandler AfterDrawItem;

        public event BeforeDrawRelationEventHandler BeforeDrawRelation;
        public event AfterDrawRelationEventHandler AfterDrawRelation;

        public event ShowStatusEventHandler ShowStatus;
        public event BeforeAddHistoryUndoPointEventHandler BeforeAddHistoryUndoPoint;
        public event EventHandler HistoryChanged;

        public event EventHandler UndoRedoCalled;
        public event EventHandler BarAreaTopChanged;
        public event EventHandler ScrollChanged;
        public event EventHandler BarHeightChanged;
        public event EventHandler RowHeightChanged;
        public event EventHandler ViewModeChanged;
        public event EventHandler DiagramTypeChanged;
        public event EventHandler PathDimmingChanged;
        public event EventHandler MaxZoomLevelChanged;
        public event EventHandler GranularityChanged;
        public event EventHandler ItemsChanged;
        public event EventHandler MinMaxDateChanged;
        public event EventHandler MaxRowIndexChanged;
        internal event EventHandler BeforeClearData;
        internal event EventHandler BeforeSerialize;
        internal event EventHandler BeforeDeSerialize;
        public event EventHandler ZoomChanged;

        public event BeforeHorizontalScrollEventHandler BeforeHorizontalScroll;
        public event AfterHorizontalScrollEventHandler AfterHorizontalScroll;

        // sizing / moving / auto-calculating
        public event MovingItemEventHandler MovingItem;
        public event BeforeMovingItemsEventHandler BeforeMovingItems;
        public event EventHandler ItemsMoved;
        public event BeforeResizingItemsEventHandler BeforeResizingItems;
        public event EventHandler ItemsResized;
        public event BeforeAutoMoveItemsEventHandler BeforeAutoMoveItems;
        public event EventHandler AfterAutoMoveItems;
        public event BeforeAutoArrangeRowsEventHandler BeforeAutoArrangeRows;
        public event EventHandler AfterAutoArrangeRows;
        public event EventHandler AfterCreateResourceBars;

        // icons
        public event EventHandler IconSettingsChanged;

        public event BeforeItemCollapseExpandEventHandler BeforeItemCollapseExpand;
        public event AfterItemCollapseExpandEventHandler AfterItemCollapseExpand;
        public event BeforeCollapseAllEventHandler BeforeCollapseAll;
        public event EventHandler AfterCollapseAll;
        public event BeforeExpandAllEventHandler BeforeExpandAll;
        public event EventHandler AfterExpandAll;

        /// <summary>
        /// Returns true, meaning proceed, when no handler is attached. Otherwise every handler
        /// receives one shared GanttItemCancelEventArgs and the result is the inverse of its final
        /// Cancel value, so a later handler can clear a cancel set by an earlier one.
        /// </summary>
        internal bool RaiseBeforeItemCollapseExpand(GanttItem item)
        {
            if (BeforeItemCollapseExpand != null)
            {
                GanttItemCancelEventArgs e = new GanttItemCancelEventArgs(item);
                BeforeItemCollapseExpand(this, e);
                return !e.Cancel;
            }
            else
                return true;
        }

        internal void RaiseAfterItemCollapseExpand(GanttItem item)
        {
            if (AfterItemCollapseExpand != null)
                AfterItemCollapseExpand(this, new GanttItemEventArgs(item));
        }

        /// <summary>
        /// The suspension check sits inside the handler check, so the deferred flag is only
        /// recorded when a listener exists. While layout is suspended the event is held back and
        /// bRaiseItemsChangedDuringSuspend marks that it is still owed.
        /// </summary>
        public void RaiseItemsChanged()
        {
            if (ItemsChanged != null)
            {
                if (iItemLayoutSuspended > 0)
                {
                    bRaiseItemsChangedDuringSuspend = true;
                    return;
                }
                ItemsChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// comparer for sorting resource items for the resource view
        /// </summary>
        [Browsable(false)]
        public IComparer<ResourceItem> ResourceViewItemComparer
        {
            get
            {
                return m_ResourceViewItemComparer;
            }

            set
            {
                // Only the reference is compared. Assigning the same comparer instance again is a
                // no-op, and assigning an equivalent new instance just replaces it, with no
                // repaint or re-sort triggered from here.
                if (!ReferenceEquals(m_ResourceViewItemComparer, value))
                {
                    m_ResourceViewItemComparer = value;
                }
            }
        }

        // format/layout
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public int HScrollBarHeight
        {
            get
            {
                return m_HScrollBarHeight;
            }
            set
            {
                if (m_HScrollBarHeight != value)
                {
                    m_HScrollBarHeight = value;
                    SetupVScrollBar(false);
                }
            }
        }

        // internal properties

        [Browsable(false)]
        public DateTime MinDate
        {
            get
            {
                return m_MinDate;
            }
        }

        [Browsable(false)]
        public DateTime MaxDate
        {
            get
            {
                return m_MaxDate;
            }
        }

        [Browsable(false)]
        public GanttItem LastHoverItem
        {
            get
            {
                return m_LastHoverItem;
            }
        }

        [Browsable(false)]
        public GanttItem LastSelectedItem
        {
            get
            {
                return m_LastSelectedItem;
            }
            set
            {
                m_LastSelectedItem = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool ShouldSerializeLastSelectedItem()
        {
            return false;
        }

        [Browsable(false)]
        public double DeltaDays
        {
            get
            {
                // Uses the absolute value, so the span stays positive even if EndDate lies before
                // StartDate. For example, a start at midnight and an end 14 days and 12 hours
                // later give 14.5.
                return Math.Abs(m_EndDate.Subtract(m_StartDate).TotalDays);
            }
        }

        [Browsable(false)]
        public double PixelsPerDay
        {
            get
            {
                // An int width divided by a double gives floating-point division, so a 700-pixel
                // client area over a 14-day span yields 50 pixels per day. When the span is zero,
                // the result is positive infinity, or NaN if the width is also zero, rather than
                // an exception.
                return ClientRectangle.Width / DeltaDays;
            }
        }

        [Browsable(false)]
        public TaskItemCollection ResourceBars
        {
            get
            {
                return m_ResourceBars;
            }
        }

        [Browsable(false)]
        public bool IsBarMoving
        {
            get
            {
                return bBarMoving;
            }
        }

        [Browsable(false)]
        public bool IsBarSizing
        {
            get
            {
                return bBarSizing;
            }
        }

        [Browsable(false)]
        public bool Modified
        {
            get
            {
                // True as soon as any single source reports a change. The first one that is true
                // decides the result, and the remaining sources are not read.
                return bModified || m_Tasks.Modified || m_Groups.Modified || m_Resources.Modified || m_Skills.Modified || m_CalendarList.Modified || m_Project.Modified || historyGantt.Modified;
            }
        }

        public void SetModified()
        {
            // Only the control's own flag is raised; the collections, the project and the history
            // keep their own flags unchanged.
            bModified = true;
        }

        public void ResetModified()
        {
            // Clears each source that Modified reads. The history is reset through
            // ResetCurrentModified, and the project's flag is set directly.
            bModified = false;
            m_Tasks.ResetModified();
            m_Groups.ResetModified();
            m_Resources.ResetModified();
            m_Skills.ResetModified();
            m_CalendarList.ResetModified();
            m_Project.Modified = false;
            historyGantt.ResetCurrentModified();
        }

        [Browsable(false)]
        public int BarAreaTop
        {
            get { return m_BarAreaTop; }
        }

        [Browsable(false)]
        public int BarAreaHeight
        {
            get { return m_BarAreaHeight; }
        }

        [Browsable(false), DefaultValue(0)]
        public int ScrollOffsetY
        {
            get
            {
                // The offset is the negated scroll-bar position, so a scroll bar moved down to 120
                // gives an offset of -120.
                return -vScrollBar.Value;
            }
            set
            {
                try
                {
                    // Layout parameters and the scroll range are refreshed first, so the clamp
                    // below uses the current Minimum, Maximum and LargeChange. Any exception from
                    // these three steps is swallowed, so this setter never throws, and the new
                    // offset may then be left unapplied.
                    CalcParams(true);
                    SetupVScrollBar(false);
                    // Clamps the position to the range from Minimum to Maximum minus LargeChange.
                    // With Minimum 0, Maximum 1000 and LargeChange 200, assigning -900 asks for
                    // position 900, which is limited to 800. Assigning a positive value such as 50
                    // asks for -50, which is raised to 0.
                    vScrollBar.Value = Math.Max(vScrollBar.Minimum, Math.Min(vScrollBar.Maximum - vScrollBar.LargeChange, -value));
                }
                catch
                {
                    // reentrant call, ignore
                }
            }
        }

        public SolverOptions SolverOptions
        {
            get { return m_SolverOptions; }
        }

        [Browsable(false)]
        public int MaxRowIndex
        {
            get { return m_MaxRowIndex; }
        }

        [Category("Edit Gantt-Bars"), Description("Selection mode"), DefaultValue(SelectionModes.MultipleSelection)]
        public SelectionModes SelectionMode
        {
            get { return m_SelectionMode; }
            set
            {
                // Changing the mode throws away the current selection: the selected-items
                // collection is emptied and the task and group collections reset their selected
                // state. The control is then repainted.
                if (m_SelectionMode != value)
                {
                    m_SelectionMode = value;
                    m_SelectedItems.Clear(false);
                    m_Tasks.ResetSelected();
                    m_Groups.ResetSelected();
                    Invalidate();
                }
            }
        }

        [Category("Edit Gantt-Bars"), Description("Selected items collection"), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public GanttItemCollection SelectedItems
        {
            get { return m_SelectedItems; }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
        public List<GanttItem> SelectedResources
        {
            get
            {
                // Builds a new list on every read, so changes to the returned list do not affect
                // the selection. The result is empty when no resource bars exist yet.
                var list = new List<GanttItem>();
                if (m_ResourceBars == null) return list;
                foreach (TaskItem bar in m_ResourceBars)
                {
                    // Hidden bars are skipped even when they are still flagged as selected.
                    if (!bar.Selected || !bar.Visible) continue;
                    // A resource header bar stands for its parent resource, so the resource is
                    // looked up by the parent's key. The Contains check means a resource is listed
                    // once even if several of its bars are selected.
                    if (bar.IsResourceHeaderItem && bar.ParentItem != null)
                    {
                        ResourceItem resource = m_Resources.FindItemByKey(bar.ParentItem.Key);
                        if (resource != null && !list.Contains(resource)) list.Add(resource);
                    }
                    else
                    {
                        // Every other bar is looked up as a task by its own key. A bar with no
                        // matching task adds nothing, and duplicates are skipped the same way as
                        // for resources.
                        TaskItem task = m_Tasks.FindItemByKey(bar.Key);
                        if (task != null && !list.Contains(task)) list.Add(task);
                    }
                }
                return list;
            }
        }

        private bool HasSelectedResources
        {
            get
            {
                // Stops at the first bar that is both selected and visible, which is the same test
                // SelectedResources uses, but it does not map the bar back to a resource or task.
                foreach (TaskItem bar in m_ResourceBars)
                {
                    if (bar.Selected && bar.Visible) return true;
                }
                return false;
            }
        }

        [Category("Icons"), Description("Show gantt icons"), DefaultValue(false)]
        public bool ShowIcons
        {
            get { return m_ShowIcons; }
            // Unlike the other icon switches, this one repaints even while item layout is
            // suspended, and it never raises IconSettingsChanged.
            set
            {
                if (m_ShowIcons != value)
                {
                    m_ShowIcons = value;
                    bModified = true;
                    Invalidate();
                }
            }
        }

        [Category("Icons"), Description("Show priority icons"), DefaultValue(true)]
        public bool ShowPriorityIcons
        {
            get { return m_ShowPriorityIcons; }
            set
            {
                if (m_ShowPriorityIcons != value)
                {
                    m_ShowPriorityIcons = value;
                    bModified = true;
                    // While layout is suspended, the new value is stored and marked modified, but
                    // neither the event nor the repaint happens here. The icon setters below
                    // follow the same pattern.
                    if (!IsItemLayoutSuspended)
                    {
                        if (IconSettingsChanged != null)
                            IconSettingsChanged(this, EventArgs.Empty);
                        Invalidate();
                    }
                }
            }
        }

        [Category("Icons"), Description("Show status icons"), DefaultValue(true)]
        public bool ShowStatusIcons
        {
            get { return m_ShowStatusIcons; }
            set
            {
                if (m_ShowStatusIcons != value)
                {
                    m_ShowStatusIcons = value;
                    bModified = true;
                    if (!IsItemLayoutSuspended)
                    {
                        if (IconSettingsChanged != null)
                            IconSettingsChanged(this, EventArgs.Empty);
                        Invalidate();
                    }
                }
            }
        }

        [Category("Icons"), Description("Show overdue icons"), DefaultValue(true)]
        public bool ShowOverDueIcon
        {
            get { return m_ShowOverDueIcon; }
            set
            {
                if (m_ShowOverDueIcon != value)
                {
                    m_ShowOverDueIcon = value;
                    bModified = true;
                    if (!IsItemLayoutSuspended)
                    {
                        if (IconSettingsChanged != null)
                            IconSettingsChanged(this, EventArgs.Empty);
                        Invalidate();
                    }
                }
            }
        }

        [Category("Icons"), Description("Show happiness icon"), DefaultValue(false)]
        public bool ShowHappinessIcon
        {
            get { return m_ShowHappinessIcon; }
            set
            {
                if (m_ShowHappinessIcon != value)
                {
                    m_ShowHappinessIcon = value;
                    bModified = true;
                    if (!IsItemLayoutSuspended)
                    {
                        if (IconSettingsChanged != null)
                            IconSettingsChanged(this, EventArgs.Empty);
                        Invalidate();
                    }
                }
            }
        }

        [Category("Icons"), Description("Show alignment icons"), DefaultValue(true)]
        public bool ShowAlignmentIcon
        {
            get { return m_ShowAlignmentIcon; }
            set
            {
                if (m_ShowAlignmentIcon != value)
                {
                    m_ShowAlignmentIcon = value;
                    bModified = true;
                    if (!IsItemLayoutSuspended)
                    {
                        if (IconSettingsChanged != null)
                            IconSettingsChanged(this, EventArgs.Empty);
                        Invalidate();
                    }
                }
            }
        }

        [Category("Icons"), Description("Show custom icons"), DefaultValue(true)]
        public bool ShowCustomIcons
        {
            get { return m_ShowCustomIcons; }
            set
            {
                if (m_ShowCustomIcons != value)
                {
                    m_ShowCustomIcons = value;
                    bModified = true;
                    if (!IsItemLayoutSuspended)
                    {
                        if (IconSettingsChanged != null)
                            IconSettingsChanged(this, EventArgs.Empty);
                        Invalidate();
                    }
                }
            }
        }

        [Category("Edit Gantt-Bars"), Description("Allow editing items (move, resize, add new, delete)"), DefaultValue(true)]
        public bool AllowEdit
        {
            get
            {
                return m_AllowEdit;
            }
            set
            {
                // A plain store, like the other Allow switches. It neither marks the chart
                // modified nor repaints it.
                m_AllowEdit = value;
            }
        }

        [Category("Edit Gantt-Bars"), Description("Allow to move items"), DefaultValue(true)]
        public bool AllowItemMove
        {
            get
            {
                return m_AllowItemMove;
            }
            set
            {
                m_AllowItemMove = value;
            }
        }

        [Category("Edit Gantt-Bars"), Description("Allow to resize items"), DefaultValue(true)]
        public bool AllowItemResize
        {
            get
            {
                return m_AllowItemResize;
            }
            set
            {
                m_AllowItemResize = value;
            }
        }

        [Category("Edit Gantt-Bars"), Description("Allow to delete items"), DefaultValue(true)]
        public bool AllowItemDelete
        {
            get
            {
                return m_AllowItemDelete;
            }
            set
            {
                m_AllowItemDelete = value;
            }
        }

        [Category("Edit Gantt-Bars"), Description("Allow to add new items"), DefaultValue(true)]
        public bool AllowItemAddNew
        {
            get
            {
                return m_AllowItemAddNew;
            }
            set
            {
                m_AllowItemAddNew = value;
            }
        }

        [Category("Edit Gantt-Bars"), Description("Allow to add or remove dependencies"), DefaultValue(true)]
        public bool AllowDependencies
        {
            get
            {
                return m_AllowDependencies;
            }
            set
            {
                m_AllowDependencies = value;
            }
        }

        [Category("Edit Gantt-Bars"), Description("Allow to change of ViewMode by Ctrl-t/r"), DefaultValue(true)]
        public bool AllowChangeViewMode
        {
            get
            {
                return m_AllowChangeViewMode;
            }
            set
            {
                m_AllowChangeViewMode = value;
            }
        }

        /// <summary>
        /// automatically arrange task rows
        /// </summary>
        [Category("Edit Gantt-Bars"), Description("Auto arrange row indices after update"), DefaultValue(true)]
        public bool AutoArrangeRowsOnUpdate
        {
            get
            {
                return m_AutoArrangeRowsOnUpdate;
            }
            set
            {
                if (m_AutoArrangeRowsOnUpdate != value)
                {
                    m_AutoArrangeRowsOnUpdate = value;
                    // Only a switch to true triggers an immediate AutoArrangeRows pass; a switch
                    // to false just stores the value.
                    if (value)
                        AutoArrangeRows();
                }
            }
        }

        /// <summary>
        /// automatically move items
        /// </summary>
        [Category("Edit Gantt-Bars"), Description("Auto move items after update"), DefaultValue(true)]
        public bool AutoMoveItemsOnUpdate
        {
            get
            {
                return m_AutoMoveItemsOnUpdate;
            }
            set
            {
                if (m_AutoMoveItemsOnUpdate != value)
                {
                    m_AutoMoveItemsOnUpdate = value;
                    // As with AutoArrangeRowsOnUpdate, turning the option on runs an AutoMoveItems
                    // pass at once.
                    if (value)
                        AutoMoveItems();
                }
            }
        }

        [Category("Edit Gantt-Bars"), Description("Max undo/redo levels"), DefaultValue(100)]
        public int MaxUndoLevels
        {
            get
            {
                return m_MaxUndoLevels;
            }
            set
            {
                if (m_MaxUndoLevels != value)
                {
                    m_MaxUndoLevels = value;
                    // HistoryClear runs before the six histories are replaced, so every recorded
                    // undo and redo step is lost whenever the level count changes. Each new
                    // history gets this control as its owner and the new capacity.
                    HistoryClear();
                    historyTasks = new UndoRedoHistory<ITaskItemCollectionOwner>(this, m_MaxUndoLevels);
                    historyGroups = new UndoRedoHistory<IGroupItemCollectionOwner>(this, m_MaxUndoLevels);
                    historyResources = new UndoRedoHistory<IResourceItemCollectionOwner>(this, m_MaxUndoLevels);
                    historySkills = new UndoRedoHistory<ISkillItemCollectionOwner>(this, m_MaxUndoLevels);
                    historyCalendars = new UndoRedoHistory<ICalendarItemCollectionOwner>(this, m_MaxUndoLevels);
                    historyGantt = new UndoRedoHistory<IGanttHistoryProxyOwner>(this, m_MaxUndoLevels);
                }
            }
        }

        [Category("Edit Gantt-Bars"), Description("Default task type"), DefaultValue(TaskItem.TaskTypes.StaticTask)]
        public TaskItem.TaskTypes DefaultTaskType
        {
            get
            {
                return m_DefaultTaskType;
            }
            set
            {
                if (m_DefaultTaskType != value)
                {
                    m_DefaultTaskType = value;
                    // Changing a default counts as a change to the chart, so Modified becomes true
                    // even though no item has changed.
                    bModified = true;
                }
            }
        }

        [Category("Edit Gantt-Bars"), Description("Default task type"), DefaultValue(TaskItem.DurationTypes.FullWorkingDays)]
        public TaskItem.DurationTypes DefaultDurationType
        {
            get
            {
                return m_DefaultDurationType;
            }
            set
            {
                if (m_DefaultDurationType != value)
                {
                    m_DefaultDurationType = value;
                    bModified = true;
                }
            }
        }

        [Category("Date Range"), Description("Start Date")]
        public DateTime StartDate
        {
            get
            {
                return m_StartDate;
            }
            set
            {
                // The raw value is compared with the stored value, but the stored value has been
                // through GranularityHelpers.FloorDate. So assigning a value that floors to the
                // current start still passes this check and repeats the floor, the span fix and
                // the repaint.
                if (m_StartDate != value)
                {
                    m_StartDate = GranularityHelpers.FloorDate(value, m_Granularity);
                    // While layout is suspended, the span fix and the repaint are skipped; EndInit
                    // calls FixDateSpan once initialization finishes.
                    if (!IsItemLayoutSuspended)
                    {
                        FixDateSpan();
                        Invalidate();
                    }
                }
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool ShouldSerializeStartDate()
        {
            // Always false, so the designer never writes StartDate into generated code, and the
            // date span is not fixed at design time.
            return false;
        }

        [Category("Date Range"), Description("End Date")]
        public DateTime EndDate
        {
            get
            {
                return m_EndDate;
            }
            set
            {
                if (m_EndDate != value)
                {
                    // Stored in the same snapped form as StartDate, so DeltaDays and PixelsPerDay
                    // are always calculated from snapped dates.
                    m_EndDate = GranularityHelpers.FloorDate(value, m_Granularity);
                    if (!IsItemLayoutSuspended)
                    {
                        FixDateSpan();
                        Invalidate();
                    }
                }
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool ShouldSerializeEndDate()
        {
            return false;
        }

        [Category("Date Range"), Description("Granularity"), DefaultValue(Granularities.Day)]
        public Granularities Granularity
        {
            get
            {
                return m_Granularity;
            }
            set
            {
                if (m_Granularity != value)
                {
                    // The order matters here. First the new granularity is pushed into each
                    // collection that exists, then task dates are snapped to it, and only then is
                    // the date span fixed, so the span is based on the snapped dates.
                    m_Granularity = value;
                    bModified = true;

                    // The null guards allow the property to be set before the collections exist.
                    // In that case only the stored value and the later steps take effect.
                    if (m_Tasks != null)
                        m_Tasks.SetGranularity(value);

                    if (m_Groups != null)
                        m_Groups.SetGranularity(value);

                    if (m_ResourceBars != null)
                        m_ResourceBars.SetGranularity(value);

                    SetTaskDatesToGranularity();

                    FixDateSpan();
                    // Resource bars are rebuilt only in the resource view, because the bars they
                    // hold were built with the old granularity.
                    if (m_ViewMode == ViewModes.Resources)
                        CreateResourceBars();

                    Invalidate();

                    // The event is raised last, so listeners see the snapped dates, the fixed span
                    // and any rebuilt resource bars.
                    if (GranularityChanged != null)
                        GranularityChanged(this, EventArgs.Empty);
                }
            }
        }

        [Category("Date Range"), Description("Minimum pixels per day"), DefaultValue(.5)]
        public double MinPixelsPerDay
        {
            get
            {
                return m_MinPixelsPerDay;
            }
            set
            {
                if (m_MinPixelsPerDay != value)
                {
                    // Values below 0.01 are raised to 0.01, so assigning 0 stores 0.01. Because
                    // the check above compares against the stored value, assigning 0 again still
                    // counts as a change and runs FixDateSpan once more.
                    m_MinPixelsPerDay = Math.Max(value, .01);
                    FixDateSpan();
                    Invalidate();
                }
            }
        }

        [Category("Date Range"), Description("Allow zooming"), DefaultValue(true)]
        public bool AllowZoom
        {
            get
            {
                return m_AllowZoom;
            }
            set
            {
                if (m_AllowZoom != value)
                {
                    m_AllowZoom = value;
                }
            }
        }

        [Category("Date Range"), Description("Max Zoom Level"), DefaultValue(Gantt.ZoomLevels.Granularity)]
        public Gantt.ZoomLevels MaxZoomLevel
        {
            get
            {
                return m_MaxZoomLevel;
            }
            set
            {
                if (m_MaxZoomLevel != value)
                {
                    m_MaxZoomLevel = value;
                    // Runs ZoomIn and then ZoomOut only when layout is not suspended. Rebuilding
                    // the resource bars and raising MaxZoomLevelChanged below happen even while
                    // suspended.
                    if (!IsItemLayoutSuspended)
                    {
                        ZoomIn();
                        ZoomOut();
                    }
                    if (m_ViewMode == ViewModes.Resources)
                        CreateResourceBars();
                    if (MaxZoomLevelChanged != null)
                        MaxZoomLevelChanged(this, EventArgs.Empty);
                }
            }
        }

        // Today-Line
        [Category("Today Line"), Description("Today-line visible"), DefaultValue(true)]
        public bool TodayLineVisible
        {
            get
            {
                return m_TodayLineVisible;
            }
            set
            {
                if (m_TodayLineVisible != value)
                {
                    m_TodayLineVisible = value;
                    bModified = true;
                    Invalidate();
                }
            }
        }

        [Category("Today Line"), Description("Today-line format style")]
        public LineStyle TodayLineStyle
        {
            get
            {
                return m_TodayLineStyle;
            }
            set
            {
                // Only a different instance counts as a change. Changing properties on the
                // existing LineStyle object does not trigger a repaint from here, and replacing
                // the style does not mark the chart modified.
                if (!ReferenceEquals(m_TodayLineStyle, value))
                {
                    m_TodayLineStyle = value;
                    Invalidate();
                }
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool ShouldSerializeTodayLineStyle()
        {
            // Written by the designer only when a style exists and differs from its defaults,
            // which keeps generated code free of default line settings.
            return (m_TodayLineStyle != null) && !m_TodayLineStyle.IsDefault();
        }

        // MinMax-Lines
        [Category("MinMax Lines"), Description("MinMax-lines visible"), DefaultValue(true)]
        public bool MinMaxLinesVisible
        {
            get
            {
                return m_MinMaxLinesVisible;
            }
            set
            {
                if (m_MinMaxLinesVisible != value)
                {
                    // The visible switches for the today line and the min/max lines mark the chart
                    // modified, while their style setters above do not.
                    m_MinMaxLinesVisible = value;
                    bModified = true;
                    Invalidate();
                }
            }
        }
    }
}
