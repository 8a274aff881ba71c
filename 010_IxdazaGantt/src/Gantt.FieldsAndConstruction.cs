using Ixdaza.Gantt.Calendars;
using Ixdaza.Gantt.Headers;
using Ixdaza.Gantt.LayoutLogic;
using Ixdaza.Gantt.Search;
using Ixdaza.Gantt.Solver;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;
using GenericUndoRedo;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// Gantt/Resource assignment diagram </summary>
    public sealed partial class Gantt : Control, System.ComponentModel.ISupportInitialize, ITaskItemCollectionOwner, IGroupItemCollectionOwner, IResourceItemCollectionOwner, ISkillItemCollectionOwner, ICalendarItemCollectionOwner, IGanttHistoryProxyOwner
    {
        private DateTime m_StartDate = DateTime.MinValue;
        private DateTime m_EndDate = DateTime.MinValue;
        internal ScrollBar vScrollBar = new VScrollBar();
        private int m_BarHeight = 14;
        private int m_RowHeight = 24;
        /// <summary>
        /// -1 means no rows; the row count is always m_MaxRowIndex + 1.
        /// </summary>
        private int m_MaxRowIndex = -1;
        /// <summary>
        /// Min starts at the largest and max at the smallest date, so any real date compares below
        /// the minimum and above the maximum.
        /// </summary>
        private DateTime m_MinDate = DateTime.MaxValue;
        private DateTime m_MaxDate = DateTime.MinValue;
        private ToolTip tooltip = new ToolTip();
        private Timer tmrToolTip = new Timer();
        private string TooltipText = "";
        private TimeSpan BarMovingDeltaLeft = TimeSpan.Zero;
        private TimeSpan BarMovingDeltaRight = TimeSpan.Zero;
        private Point RectangleSelectionP1 = Point.Empty;
        private Point RectangleSelectionP2 = Point.Empty;

        private GanttHistoryProxy m_GanttHistory = new GanttHistoryProxy();

        private SolverOptions m_SolverOptions = new SolverOptions();

        private SelectionModes m_SelectionMode = SelectionModes.MultipleSelection;
        private bool m_ShowPriorityIcons = true;
        private bool m_ShowStatusIcons = true;
        private bool m_ShowOverDueIcon = true;
        private bool m_ShowAlignmentIcon = true;
        private bool m_ShowCustomIcons = true;

        private bool m_AllowEdit = true;
        private bool m_AllowItemMove = true;
        private bool m_AllowItemResize = true;
        private bool m_AllowItemDelete = true;
        private bool m_AllowItemAddNew = true;
        private bool m_AllowDependencies = true;
        private bool m_AllowChangeViewMode = true;

        private bool m_AutoArrangeRowsOnUpdate = true;
        private bool m_AutoMoveItemsOnUpdate = true;

        private int m_MaxUndoLevels = 100;

        private Granularities m_Granularity = Granularities.Day;
        private double m_MinPixelsPerDay = 0.5;

        private bool m_AllowZoom = true;

        private bool m_TodayLineVisible = true;
        private bool m_MinMaxLinesVisible = true;

        private bool m_ShowWeekends = true;
        private bool m_ShowWorkingHours = true;
        private bool m_ShowWeeks = true;

        private string m_WeekPrefix = "WN ";
        private string m_DurationSuffix = " days";

        private string m_NewTaskName = "New Task";

        private ColorCycler m_ColorCycler = new ColorCycler();
        private bool m_RandomBarColors = true;
        private ResourceBarDrawModes m_ResourceBarDrawMode = ResourceBarDrawModes.Auto;
        private Color m_ResourceStandardColor = Color.Blue;
        private Color m_ResourceOverloadColor = Color.Red;
        private Color m_ResourceUnderloadColor = Color.Green;
        private double m_ResourceBarColorTolerance = 0.1;
        private int m_RelationLineArrowWidth = 8;
        private bool m_ShowCriticalPath = true;

        private Size m_PercentBarDeflate = new Size(0, 0);

        private TooltipDisplayOptions m_BarTooltips = TooltipDisplayOptions.TextAndDateAndDescription;
        private ItemTextDisplayModes m_ItemTextDisplay = ItemTextDisplayModes.TextAndResources;
        private bool m_GridLines = true;

        [Category("Grid Lines"), Description("Grid lines style")]
        public LineStyle GridLineStyle
        {
            get
            {
                return m_GridLineStyle;
            }
            set
            {
                if ((m_GridLineStyle != (value)))
                {
                    m_GridLineStyle = value;
                    if (m_GridLineStyle != null)
                    {
                        m_GridLineStyle.PropertyChanged += FormatStyle_PropertyChanged;
                    }

                    Invalidate();
                }
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool ShouldSerializeGridLineStyle()
        {
            // The designer writes this style only when one is present and it differs from its
            // default.
            return (m_GridLineStyle != null) && !m_GridLineStyle.IsDefault();
        }

        [Browsable(false)]
        public CalendarCollection CalendarList
        {
            get
            {
                return m_CalendarList;
            }
            set
            {
                if ((m_CalendarList != (value)))
                {
                    m_CalendarList = value;
                    if (m_CalendarList != null)
                    {
                        m_CalendarList.ListChanged += BaseItemCollection_ListChanged;
                    }
                    Invalidate();
                }
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool ShouldSerializeCalendarList()
        {
            // The designer never writes the calendar list into form code.
            return false;
        }

        [Browsable(false)]
        public Calendar DefaultCalendar
        {
            get
            {
                return m_CalendarList.FindItemByKey(Guid.Empty.ToString());
            }
        }

        [Browsable(false)]
        public Calendar ActiveTaskCalendar
        {
            get
            {
                // Only the Gantt view of a Gantt diagram uses the selected task's calendar; every
                // other view or diagram type takes the else branch. With no usable selection, both
                // branches fall back to the same lookup DefaultCalendar uses.
                if ((m_ViewMode == ViewModes.GanttView && m_DiagramType == DiagramTypes.Gantt))
                {
                    // in start/end view mode we want to show the global calendar
                    if (m_LastSelectedItem != null && (m_LastSelectedItem as TaskItem) != null)
                    {
                        return ((TaskItem)m_LastSelectedItem).CombinedCalendar;
                    }
                    else
                    {
                        return m_CalendarList.FindItemByKey(Guid.Empty.ToString());
                    }
                }
                else
                {
                    // in assignment view mode we want to show the selected assignment's calendar
                    // in resource/resource view mode we want to show the standard calendar
                    if (m_LastSelectedItem != null)
                    {
                        if ((m_LastSelectedItem as TaskItem) != null)
                        {
                            // A resource header item is a TaskItem whose parent is a ResourceItem.
                            // Its resource's combined calendar is returned instead of the item's
                            // own.
                            if (((TaskItem)m_LastSelectedItem).IsResourceHeaderItem && m_LastSelectedItem.ParentItem != null && (m_LastSelectedItem.ParentItem as ResourceItem) != null)
                            {
                                // In case someone selected a resource header item
                                var resource = m_LastSelectedItem.ParentItem as ResourceItem;
                                if (resource != null)
                                {
                                    return resource.CombinedCalendar;
                                }
                                else
                                {
                                    return m_CalendarList.FindItemByKey(Guid.Empty.ToString());
                                }
                            }
                            // In case someone selected a task its combined calendar will be returned
                            return ((TaskItem)m_LastSelectedItem).CombinedCalendar;
                        }
                        else if ((m_LastSelectedItem as ResourceItem) != null)
                        {
                            // In case someone selected a resource its combined calendar will be returned
                            return ((ResourceItem)m_LastSelectedItem).CombinedCalendar;
                        }
                        else
                        {
                            return m_CalendarList.FindItemByKey(Guid.Empty.ToString());
                        }
                    }
                    else
                    {
                        return m_CalendarList.FindItemByKey(Guid.Empty.ToString());
                    }
                }
            }
        }

        /// <summary>
        /// Gets/Sets the the border style of the control.
        /// </summary>

        [Category("Appearance"), Description("The border style"), DefaultValue(BorderStyle.Fixed3D)]
        public BorderStyle BorderStyle
        {
            get
            {
                return this._borderStyle;
            }
            set
            {
                if (_borderStyle != value)
                {
                    this._borderStyle = value;
                    // CreateParams is read only when the native window is created, so the handle
                    // must be recreated before a new border style appears.
                    this.RecreateHandle();
                    Invalidate();
                }
            }
        }

        protected override CreateParams CreateParams
        {
            //Defines our control is possible to have that borderstyle
            get
            {
                CreateParams cp = base.CreateParams;
                // FixedSingle adds a window style bit and Fixed3D an extended style bit;
                // BorderStyle.None adds nothing.
                switch (_borderStyle)
                {
                    case BorderStyle.FixedSingle:
                        cp.Style |= 0x800000;
                        break;
                    case BorderStyle.Fixed3D:
                        cp.ExStyle |= 0x00020000;
                        break;
                }
                return cp;
            }
        }
        private BorderStyle _borderStyle = BorderStyle.Fixed3D;

        protected override void OnFontChanged(EventArgs e)
        {
            base.OnFontChanged(e);
            SetBaseFont(this.Font);
        }

        [Browsable(false), EditorBrowsable(EditorBrowsableState.Always)]
        public clsProject Project
        {
            get
            {
                return m_Project;
            }
            set
            {
                if ((m_Project != (value)))
                {
                    // value must not be null, because the back-reference is set on it straight
                    // away.
                    m_Project = value;
                    m_Project.GanttControl = this;
                }
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool ShouldSerializeProject()
        {
            // The designer never writes the project into form code.
            return false;
        }

        private int OldVscrollbarValue = -1;
        private Dictionary<int, GanttItem> RowIndexCache = new Dictionary<int, GanttItem>();

        private List<GanttItem> ResourceItems = new List<GanttItem>();
        private Object LockMomentum = new Object();
        private SearchSettings m_SearchSettings = new SearchSettings();

        /// <summary>
        /// Everything below runs inside one SuspendItemLayout/ResumeItemLayout pair. The setters'
        /// Invalidate calls and any recalculation requests are therefore held until the last line.
        /// </summary>
        public Gantt()
        {
            // ONE-TIME CONTROL INIT
            SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.DoubleBuffer, true);
            SetStyle(ControlStyles.SupportsTransparentBackColor, true);
            m_Printing = new PrintHelper(this);

            // CREATE OBJECTS BUT DONT INITIALIZE UNTIL CONTROLS HAVE BEEN INITIALIZED ON FORM
            SuspendItemLayout();
            m_Project = new clsProject();
            m_Project.GanttControl = this;
            this.LayoutLogic = new LayoutLogicStandard(this);
            this.LayoutLogic.CalcCPMParams = false;
            m_HeaderManager = new HeaderManager(this);
            this.m_ResourceViewItemComparer = new ResourceItemComparerByName();
            m_CalendarList = new CalendarCollection(this);
            m_CalendarList.AddDefaultCalendar();

            tooltip.AutoPopDelay = 15000;
            tooltip.InitialDelay = 20000;

            // Hover delay, in milliseconds, before tmrToolTip_Tick shows the tooltip.
            tmrToolTip.Interval = 500;
            tmrToolTip.Tick += tmrToolTip_Tick;

            // TEMPORARY DATES
            m_StartDate = DateTime.Now.AddMonths(-1);
            m_EndDate = DateTime.Now.AddMonths(1);

            // INITIALIZE DEFAULT OBJECTS IN PROPERTIES (THEY CANNOT BE NULL)
            this.HeaderBackgroundStyle = new BackgroundStyle();
            this.BarAreaFormatStyle = new BackgroundStyle();
            this.HeaderBottomLine = new LineStyle();

            this.DefaultBarFormatStyle = new BarFormatStyle();
            this.DefaultGroupLineStyle = new BarFormatStyle();
            this.TodayLineStyle = new LineStyle();
            this.RelationLineStyle = new LineStyle();
            this.CriticalPathLineStyle = new LineStyle();
            this.MinMaxLineStyle = new LineStyle();
            // Assigning through the property also subscribes FormatStyle_PropertyChanged to the
            // new style.
            this.GridLineStyle = new LineStyle();
            this.ResourceBarStyle = new BarFormatStyle();

            m_Tasks = new TaskItemCollection(this);
            m_Groups = new GroupItemCollection(this);
            m_Resources = new ResourceItemCollection(this);
            m_Skills = new SkillItemCollection(this);
            SetupCollectionEvents();
            m_SelectedItems = new GanttItemCollection();
            m_SelectedItems.ListChanged += new ListChangedEventHandler(m_SelectedItems_ListChanged);
            m_ResourceBars = new TaskItemCollection(this);
            m_ResourceBars.AssignDefaultFormatStyleOnAdd = false;

            // create the vertical scrollbar
            // IT NEEDS TO BE (RE)CREATED AT RunTime (see below)
            SetupVScrollBar(true);

            // Must run after the style objects above are assigned, because it writes into their
            // backing fields and clones m_DefaultBarFormatStyle.
            SetDefaultStyles();

            this.tmrMove = new Timer();
            this.tmrMove.Enabled = false;
            // tmrMove starts disabled; while enabled it ticks every 50 ms.
            this.tmrMove.Interval = 50;
            this.tmrMove.Tick += new EventHandler(tmrMove_Tick);
            this.historyTasks = new UndoRedoHistory<ITaskItemCollectionOwner>(this);
            this.historyGroups = new UndoRedoHistory<IGroupItemCollectionOwner>(this);
            this.historyResources = new UndoRedoHistory<IResourceItemCollectionOwner>(this);
            this.historySkills = new UndoRedoHistory<ISkillItemCollectionOwner>(this);
            this.historyCalendars = new UndoRedoHistory<ICalendarItemCollectionOwner>(this);
            this.historyGantt = new UndoRedoHistory<IGanttHistoryProxyOwner>(this);
            this.ResetModified();
            this.ResumeItemLayout();
        }
        /// <summary>Initializes Default Style Objects AFTER Constructor and Setting forecolor and backcolor
        /// Note that I Assign styles rather than setting Individual Style objects because
        /// I am inheriting from base default styles in LayoutLogic object when I intercept events
        /// </summary>
        public void SetDefaultStyles()
        {
            //DEFINE DEFAULT STYLES
            WeekendFormatStyle = new HeaderFormatStyle();
            m_WeekendFormatStyle.BackgroundStyle.Color = Color.FromArgb(80, Color.LightSeaGreen);
            m_WeekendFormatStyle.BackgroundStyle.GlossGradient = false;
            m_WeekendFormatStyle.VerticalLineStyle.Color = Color.LightGray;
            m_WeekendFormatStyle.VerticalLineStyle.DashStyle = DashStyle.Solid;
            m_WeekendFormatStyle.VerticalLineStyle.LineWidth = 1;
            m_WeekendFormatStyle.BackgroundStyle.ColorEffect = SystemColors.Window;
            m_WeekendFormatStyle.BackgroundStyle.Gradient = false;
            m_WeekendFormatStyle.SetDefault();

            //DEFINE DEFAULT STYLES
            m_DefaultBarFormatStyle.ForegroundStyle.Font = new Font(this.Font.FontFamily, this.Font.Size, this.Font.Style);
            m_DefaultBarFormatStyle.ForegroundStyle.Color = this.ForeColor;

            m_DefaultBarFormatStyle.BorderStyle.Color = Color.Blue;

            m_DefaultBarFormatStyle.BackgroundStyle.Color = Color.FromArgb(80, Color.Blue);
            m_DefaultBarFormatStyle.BackgroundStyle.GlossGradient = true;
            m_DefaultBarFormatStyle.BackgroundStyle.GlossBlendStyle = GradientBlendStyle.Blend25;

            m_DefaultBarFormatStyle.PercentBarFillStyle.Color = Color.FromArgb(80, Color.Black);
            m_DefaultBarFormatStyle.PercentBarFillStyle.ColorEffect = Color.Blue;
            m_DefaultBarFormatStyle.PercentBarFillStyle.Hatch = true;
            m_DefaultBarFormatStyle.PercentBarFillStyle.HatchStyle = HatchStyle.DarkVertical;
            m_DefaultBarFormatStyle.SetDefault();
            // Cloned only after the default bar style is complete, so the resource bar style
            // starts from all the values set above.
            this.ResourceBarStyle = (BarFormatStyle)m_DefaultBarFormatStyle.Clone();
            m_ResourceBarStyle.SetDefault();

            m_DefaultGroupLineStyle.BorderStyle.Color = Color.Black;
            m_DefaultGroupLineStyle.BorderStyle.LineWidth = 3;

            m_DefaultGroupLineStyle.SetDefault();

            // The dimmed style starts from the finished default bar style and overrides only
            // colours, so font, gloss and hatch settings match it.
            m_DimmedBarFormatStyle = (BarFormatStyle)m_DefaultBarFormatStyle.Clone();
            m_DimmedBarFormatStyle.BackgroundStyle.Color = Color.FromArgb(60, Color.Black);
            m_DimmedBarFormatStyle.BorderStyle.Color = Color.FromArgb(60, Color.Black);
            m_DimmedBarFormatStyle.PercentBarFillStyle.ColorEffect = Color.FromArgb(60, Color.Black);
            m_DimmedBarFormatStyle.ForegroundStyle.Color = Color.FromArgb(180, Color.Black);
            m_DimmedBarFormatStyle.SetDefault();

            m_TodayLineStyle.Color = Color.FromArgb(128, Color.Red);
            m_TodayLineStyle.DashStyle = DashStyle.Dash;
            m_TodayLineStyle.LineWidth = 2;
            m_TodayLineStyle.SetDefault();

            m_MinMaxLineStyle.Color = Color.FromArgb(128, Color.Blue);
            m_MinMaxLineStyle.DashStyle = DashStyle.Dash;
            m_MinMaxLineStyle.LineWidth = 2;
            m_MinMaxLineStyle.SetDefault();

            m_GridLineStyle.Color = SystemColors.ActiveCaption;
            m_GridLineStyle.DashStyle = DashStyle.Dot;
            m_GridLineStyle.SetDefault();

            m_RelationLineStyle.Color = Color.FromArgb(128, Color.Black);
            m_RelationLineStyle.DashStyle = DashStyle.Solid;
            m_RelationLineStyle.LineWidth = 2;
            m_RelationLineStyle.SetDefault();

            m_CriticalPathLineStyle.Color = Color.FromArgb(128, Color.Blue);
            m_CriticalPathLineStyle.DashStyle = DashStyle.Solid;
            m_CriticalPathLineStyle.LineWidth = 2;
            m_CriticalPathLineStyle.SetDefault();

            m_HeaderBottomLine.Color = Color.Gray;
            m_HeaderBottomLine.SetDefault();

            m_HeaderBackgroundStyle.Color = Color.FromArgb(40, SystemColors.ActiveCaption);
            m_HeaderBackgroundStyle.SetDefault();

            m_PercentBarDeflate.Height = 8;

            // Force Backcolor property to trigger OnBackcolorChanged Sub
            this.BackColor = SystemColors.Window;
        }

        private void RaiseSelectionChanged()
        {
            // While suspended the event is only recorded, and ResumeItemLayout raises it once.
            if ((IsItemLayoutSuspended))
            {
                bItemSelectedEventDuringSuspend = true;
                return;
            }
            if (SelectionChanged != null)
            {
                SelectionChanged(this);
            }
        }

        private void m_SelectedItems_ListChanged(object sender, ListChangedEventArgs e)
        {
            // ItemChanged reports a change inside a selected item, not a change of which items are
            // selected, so it raises nothing.
            if (e.ListChangedType == ListChangedType.ItemChanged)
                return;
            // If no handler is attached at this moment, nothing is recorded either, so a later
            // resume raises nothing for this change.
            if (SelectionChanged != null)
            {
                this.RaiseSelectionChanged();
            }
        }

        /// <summary>
        /// This hides Control.Invalidate rather than overriding it. Only calls made through a Gantt
        /// reference are held back during suspension; a call through a Control reference still
        /// repaints.
        /// </summary>
        public new void Invalidate()
        {
            if (iItemLayoutSuspended > 0)
            {
                return;
            }
            base.Invalidate();
        }

        /// <summary>Clears Tooltip on MouseMove</summary>
        public void HideTooltip()
        {
            if (bTooltipShown)
            {
                tooltip.Hide(this);
                bTooltipShown = false;
            }
        }

        private GanttItemCollection SelectedItemsClone()
        {
            GanttItemCollection ret = new GanttItemCollection(null);
            ret.AddRange(this.SelectedItems);
            return ret;
        }

        /// <summary>This allows fast initialization of control because normally control computes critical path and resource utilizations on every change
        /// Normally you use this when your app loads and you are inserting huge amounts of data
        /// IMPORTANT! Always place this around Try Catch on method where you use as sometimes it fails and control is left in a suspended layout state
        /// </summary>
        /// <remarks>
        /// We advice to call this syb routine in a try-catch routine
        /// </remarks>
        public void SuspendItemLayout()
        {
            SuspendItemLayout(true);
        }

        /// <summary>This allows fast initialization of control because normally control computes critical path and resource utilizations on every change
        /// Normally you use this when your app loads and you are inserting huge amounts of data
        /// IMPORTANT! Always place this around Try Catch on method where you use as sometimes it fails and control is left in a suspended layout state
        /// </summary>
        /// <param name="WaitCursor">Displays Wait Cursor To User while suspended</param>
        /// <remarks>
        /// We advice to call this syb routine in a try-catch routine
        /// </remarks>
        public void SuspendItemLayout(bool WaitCursor)
        {
            // Flags are cleared only on the outermost suspend, so a request recorded at any
            // nesting level survives until the final ResumeItemLayout.
            if (iItemLayoutSuspended == 0)
            {
                bCalcParamsCalledDuringSuspend = false;
                bCreateResourceBarsCalledDuringSuspend = false;
                bRaiseItemsChangedDuringSuspend = false;
                bAutoArrangeRowsCalledDuringSuspend = false;
                bAutoMoveItemsCalledDuringSuspend = false;
                bItemSelectedEventDuringSuspend = false;
            }
            // The wait cursor is set only by the outermost call; ResumeItemLayout puts the default
            // cursor back when the count returns to zero.
            if (WaitCursor & iItemLayoutSuspended == 0)
            {
                Cursor.Current = Cursors.WaitCursor;
            }

            // Nested calls only raise the count. Each one must be paired with ResumeItemLayout, or
            // repainting and the deferred updates stay blocked.
            iItemLayoutSuspended++;
        }

        /// <summary>Show Whether Item Layout Is Suspended</summary>
        [Browsable(false)]
        public bool IsItemLayoutSuspended
        {
            get
            {
                return iItemLayoutSuspended > 0;
            }
        }

        /// <summary>Resumed Item Layout If And Only If Other Layout Suspensions Are Not In Place and call appropriate updating routines</summary>
        public void ResumeItemLayout()
        {
            // Every SuspendItemLayout call needs exactly one matching call here. Only the
            // outermost one, when the count reaches zero, runs the deferred updates and repaints.
            // The count is clamped at zero, so an extra call cannot leave it negative.
            iItemLayoutSuspended -= 1;
            if (iItemLayoutSuspended <= 0)
            {
                iItemLayoutSuspended = 0;

                // Backup Required Updating To Be Raised
                bool tmpbAutoMoveItemsUpdate = bAutoMoveItemsCalledDuringSuspend;
                bool tmpbAutoArrangeRowsCalled = bAutoArrangeRowsCalledDuringSuspend;
                bool tmpbCalcParamsCalled = bCalcParamsCalledDuringSuspend;
                bool tmpbCreateResourceBarsCalled = bCreateResourceBarsCalledDuringSuspend;
                bool tmpbItemSelectedEvent = bItemSelectedEventDuringSuspend;
                bool tmpbRaiseItemsChangedEvent = bRaiseItemsChangedDuringSuspend;

                // MAKE SURE TO ONLY EXECUTE ONE INVALIDATING ROUTINE (THE MOST SEVERE)
                if (tmpbAutoMoveItemsUpdate)
                {
                    tmpbAutoArrangeRowsCalled = false;
                    tmpbCalcParamsCalled = false;
                    AutoMoveItemsUpdate();
                }
                if (tmpbAutoArrangeRowsCalled)
                {
                    tmpbCalcParamsCalled = false;
                    AutoArrangeRowsUpdate();
                }
                if (tmpbCalcParamsCalled)
                {
                    CalcParams();
                }
                // Resource bars are rebuilt after whichever layout routine ran, and the two events
                // are raised after that, so handlers run once the recalculation is done.
                if (tmpbCreateResourceBarsCalled)
                {
                    CreateResourceBars();
                }
                if (tmpbItemSelectedEvent)
                {
                    RaiseSelectionChanged();
                }
                if (tmpbRaiseItemsChangedEvent)
                {
                    RaiseItemsChanged();
                }

                // Turn Cursor Back To Normal
                Cursor.Current = Cursors.Default;
                // The count is zero here, so this reaches base.Invalidate and the whole batch is
                // repainted once.
                Invalidate();
            }
        }

        /// <summary>
        /// Keeps the bar area colour equal to BackColor and re-marks it as default.
        /// m_BarAreaFormatStyle must exist before BackColor first changes; the constructor creates
        /// it before SetDefaultStyles assigns BackColor.
        /// </summary>
        protected override void OnBackColorChanged(System.EventArgs e)
        {
            base.OnBackColorChanged(e);
            m_BarAreaFormatStyle.Color = this.BackColor;
            m_BarAreaFormatStyle.SetDefault();
        }

        /// <summary>
        /// Bar text, group text and headers follow ForeColor, and each style is re-marked as
        /// default after the change.
        /// </summary>
        protected override void OnForeColorChanged(System.EventArgs e)
        {
            base.OnForeColorChanged(e);
            m_DefaultBarFormatStyle.ForegroundStyle.Color = this.ForeColor;
            m_DefaultBarFormatStyle.SetDefault();
            m_DefaultGroupLineStyle.ForegroundStyle.Color = this.ForeColor;
            m_DefaultGroupLineStyle.SetDefault();
            m_HeaderManager.SetForeColor(ForeColor);
            m_HeaderManager.SetDefault();
        }

        /// <summary>Keeps All Header Fonts Related to Base And Sets Title Font Automatically To Bold</summary>
        public void SetBaseFont(Font f)
        {
            // The two style fonts below are new instances built from f.
            this.m_HeaderManager.SetBaseFont(f);
            this.m_HeaderManager.SetDefault();
            m_DefaultBarFormatStyle.ForegroundStyle.Font = new Font(f.FontFamily, f.Size, f.Style);
            m_DefaultBarFormatStyle.SetDefault();
            m_DefaultGroupLineStyle.ForegroundStyle.Font = new Font(f.FontFamily, f.Size, f.Style);
            m_DefaultGroupLineStyle.SetDefault();
        }

        protected override void OnContextMenuStripChanged(System.EventArgs e)
        {
            base.OnContextMenuStripChanged(e);
            if (ContextMenuStrip != null)
            {
                ContextMenuStrip.Opening += ContextMenuStrip_Opening;
                ContextMenuStrip.Opened += ContextMenuStrip_Opened;
            }
        }

        private void ContextMenuStrip_Opening(object sender, System.ComponentModel.CancelEventArgs e)
        {
            //User Changed Opening Part
            if (bMouseMooving)
            {
                // While bMouseMooving is set, the context menu does not open.
                e.Cancel = true;
            }
        }

        /// <summary>
        /// The pending tooltip timer is stopped before hiding, so no tooltip appears on top of the
        /// open menu.
        /// </summary>
        private void ContextMenuStrip_Opened(object sender, System.EventArgs e)
        {
            //User Changed Opened Part
            tmrToolTip.Stop();
            HideTooltip();
        }

        //WE NEED THIS SO THAT TOOLTIP WONT SUDDENLY FLY IN DURING A BAR RESIZE WHICH WOULD CHANGE REAL ESTATE OF WINDOW
        private void tmrToolTip_Tick(object sender, EventArgs e)
        {
            tmrToolTip.Stop();
            // Text-only tooltips are placed one row height plus 8 px above the pointer and all
            // others one row height below it. Both are 6 px to the right.
            if (m_BarTooltips == TooltipDisplayOptions.Text)
            {
                tooltip.Show(TooltipText, this, TooltipX + 6, TooltipY - m_RowHeight - 8);
            }
            else
            {
                tooltip.Show(TooltipText, this, TooltipX + 6, TooltipY + m_RowHeight);
            }
            // HideTooltip relies on this flag and does nothing while it is false.
            bTooltipShown = true;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Detach event handlers and release the resources used by the
                // control and its managed members...
                if (vScrollBar != null)
                {
                    // Handlers are detached before disposing. Each field is then set to null, so a
                    // second Dispose call skips it.
                    vScrollBar.ValueChanged -= vScrollBar_ValueChanged;
                    vScrollBar.MouseEnter -= vScrollBar_MouseEnter;
                    vScrollBar.VisibleChanged -= vScrollBar_VisibleChanged;
                    vScrollBar.Dispose();
                    vScrollBar = null;
                }
                if (tooltip != null)
                {
                    tooltip.Dispose();
                    tooltip = null;
                }
                if (this.tmrToolTip != null)
                {
                    this.tmrToolTip.Dispose();
                    this.tmrToolTip = null;
                }
                if (this.tmrMove != null)
                {
                    this.tmrMove.Dispose();
                    this.tmrMove = null;
                }
                if (m_DefaultBarFormatStyle != null)
                {
                    this.m_DefaultBarFormatStyle.Dispose();
                    this.m_DefaultBarFormatStyle = null;
                }
                if (m_DefaultGroupLineStyle != null)
                {
                    this.m_DefaultGroupLineStyle.Dispose();
                    this.m_DefaultGroupLineStyle = null;
                }
                if (m_DimmedBarFormatStyle != null)
                {
                    this.m_DimmedBarFormatStyle.Dispose();
                    this.m_DimmedBarFormatStyle = null;
                }
                if (m_GanttItemImages != null)
                {
                    this.m_GanttItemImages.Dispose();
                    this.m_GanttItemImages = null;
                }
                if (m_ResourceBarStyle != null)
                {
                    this.m_ResourceBarStyle.Dispose();
                    this.m_ResourceBarStyle = null;
                }
            }
            base.Dispose(disposing);
        }

        private Rectangle DrawArea
        {
            // Y starts at m_BarAreaTop, so the rectangle leaves out everything above it, and the
            // height is the rest of the client area.
            get
            {
                // From  the gantt control's top left corner to the Gantt Control Area including header layers
                return new Rectangle(ClientRectangle.X, m_BarAreaTop, ClientRectangle.Width, ClientRectangle.Height - m_BarAreaTop);
            }
        }

        private bool NeedsVScrollbar
        {
            // Example: 10 rows of 24 px plus a 17 px horizontal bar need 257 px. With a 300 px
            // client and a 50 px header, 250 px remain, so the scrollbar shows. The >= shows it
            // even when the content fits exactly.
            get
            {
                // need a scrollbar only if the lines end behind the bottom border of the control.
                return ((m_MaxRowIndex + 1) * m_RowHeight + m_HScrollBarHeight >= ClientRectangle.Height - this.m_BarAreaTop);
            }
        }

        internal void SetupVScrollBar(bool createNew)
        {
            // resize and place the vertical scroll bar
            // if it should be created new, the minimum is set, but not the maximun. otherwise the value could be changed while the scroll bar is not visible
            int totalHeight = Math.Max(0, ClientRectangle.Height - m_BarAreaTop);
            // The bar spans from the header bottom to the control bottom, and the height is
            // clamped to 0 when the header is taller than the client.
            vScrollBar.SetBounds(ClientRectangle.Width - vScrollBar.Width, ClientRectangle.Top + m_BarAreaTop, vScrollBar.Width, totalHeight);
            vScrollBar.Minimum = 0;
            if (!createNew)
            {
                // only set these properties if the scroll bar shouldn't be created new
                int maxLines = (m_MaxRowIndex + 1) * m_RowHeight;
                int visibleHeight = totalHeight - m_HScrollBarHeight;
                // With no rows or no room the bar is hidden, and its range and value are left as
                // they were.
                if (maxLines <= 0 || visibleHeight <= 0)
                {
                    vScrollBar.Visible = false;
                    return;
                }
                vScrollBar.SmallChange = m_RowHeight;
                vScrollBar.Maximum = maxLines;
                vScrollBar.LargeChange = visibleHeight;
                // check if all entries can be shown
                vScrollBar.Value = Math.Min(vScrollBar.Value, Math.Max(0, vScrollBar.Maximum - vScrollBar.LargeChange + 1));
            }
            if (createNew)
            {
                // create a new vertical scrollbar
                Controls.Add(vScrollBar);
                // These handlers are added on every call with createNew true, so that path must
                // run only once for a given scrollbar, or each event is handled twice.
                vScrollBar.ValueChanged += vScrollBar_ValueChanged;
                vScrollBar.MouseEnter += vScrollBar_MouseEnter;
                vScrollBar.VisibleChanged += vScrollBar_VisibleChanged;
                // the following two statements make sure that the minimum, the maximum and the value will be set correctly.
                vScrollBar.Visible = false;
                try
                {
                    vScrollBar.Value = 0;
                }
                catch
                {
                    // we do not know why an exception sometimes occurred
                }
            }
            else
            {
                // if it shouldn't be created new, the visibility can be detected
                // this will fire the visibilitychanged event handler, which changes layout of the header and the bars
                vScrollBar.Visible = NeedsVScrollbar;
            }
        }

        /// <summary>scrolls to display a specific row</summary>
        public void EnsureRowindexVisible(int rowindex)
        {
            // Does nothing while the scrollbar is hidden.
            if (vScrollBar.Visible)
            {
                // A row below the visible bottom scrolls so its bottom edge meets the bottom, with
                // Value clamped to 0..Maximum - LargeChange. Example: row 15, 24 px rows, 40 px
                // header, 300 px client, no horizontal bar; the row bottom is at 384 and 260 px
                // are visible, so Value becomes 124. A row above the top works out to Value =
                // rowindex * row height when within range, putting it at the top; row 3 gives 72.
                if (rowindex * m_RowHeight + m_RowHeight + m_BarAreaTop + ScrollOffsetY> ClientRectangle.Height - m_HScrollBarHeight)
                {
                    // the newly selected bar is too low
                    vScrollBar.Value = (vScrollBar.Minimum + Math.Max(0, Math.Min(vScrollBar.Maximum - vScrollBar.LargeChange, rowindex * m_RowHeight + m_RowHeight - (ClientRectangle.Height - (m_BarAreaTop + m_HScrollBarHeight)))));
                }
                else if ((rowindex * m_RowHeight + m_BarAreaTop + ScrollOffsetY < m_BarAreaTop))
                {
                    // the newly selected bar is too high
                    vScrollBar.Value = (vScrollBar.Maximum - vScrollBar.LargeChange - Math.Min(vScrollBar.Maximum - vScrollBar.LargeChange, Math.Max(0, ((m_MaxRowIndex + 1 - rowindex) * m_RowHeight + m_BarAreaTop + m_HScrollBarHeight - ClientRectangle.Height))));
                }
            }
        }

        // Ensures that the specified GanttItem is visible on the control, use this instead of scrollIntoView
        public void EnsureItemVisible(GanttItem itm)
        {
            EnsureItemVisible(itm, false);
        }
    }
}
