/*
 * Publishes the appearance and behaviour settings of the Gantt control as designer-visible
 * properties. Most setters first compare the new value with the stored one, so assigning the
 * current value does nothing. After a real change, a setter takes some mix of these steps: store,
 * set bModified, repaint through Invalidate or Refresh, rebuild resource bars, or raise a change
 * event. Which steps run differs from property to property. When a line, background or header
 * style object is assigned and is not null, FormatStyle_PropertyChanged is subscribed to it, so
 * later edits inside that style also mark the control modified and repaint it. The ShouldSerialize
 * methods let the Windows Forms designer skip styles that are null or still at their defaults. The
 * year-to-minute header styles are reached through m_HeaderManager, which must be set before those
 * properties are used.
 */
namespace Ixdaza.Gantt
{
	#region Using-Directives

	using System;
	using System.ComponentModel;
	using System.Drawing;
	using System.Drawing.Design;
	using System.Drawing.Drawing2D;
	using System.IO;
	using System.Runtime.InteropServices;
	using System.Text.RegularExpressions;
	using System.Windows.Forms;
	using System.Windows.Forms.ComponentModel;
	using System.Windows.Forms.Design;

	using Ixdaza.Gantt.Calendars;
	using Ixdaza.Gantt.Headers;
	using Ixdaza.Gantt.LayoutLogic;
	#endregion // Using-Directives


    public sealed partial class Gantt : System.Windows.Forms.Control, System.ComponentModel.ISupportInitialize, ITaskItemCollectionOwner, IGroupItemCollectionOwner, IResourceItemCollectionOwner, ISkillItemCollectionOwner, ICalendarItemCollectionOwner, IGanttHistoryProxyOwner
	{
		#region Public Properties
		#region Format/styles

		#region Common
		/// <summary>
		/// MinMax-Line Style.
		/// </summary>
		[Category("MinMax Lines")]
		[Description("MinMax-line format style")]
		[Browsable(true)]
		public LineStyle MinMaxLineStyle
		{
			// Returns the stored style reference itself, so callers that edit its members change
			// the style the control draws with.
			get
			{
				return m_MinMaxLineStyle;
			}
			// A new non-null style gets FormatStyle_PropertyChanged attached, so its later edits
			// set bModified and repaint. A null is stored without a subscription. Swapping the
			// reference only calls Invalidate and does not set bModified.
			set
			{
				if (m_MinMaxLineStyle != value)
				{
					m_MinMaxLineStyle = value;
					if (m_MinMaxLineStyle != null)
						m_MinMaxLineStyle.PropertyChanged += new PropertyChangedEventHandler(FormatStyle_PropertyChanged);
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Shared handler for every style object subscribed in this file: any property change
		/// raised by such a style marks the control modified and schedules a repaint.
		/// </summary>
		void FormatStyle_PropertyChanged(Object sender, PropertyChangedEventArgs e)
		{
			bModified = true;
			Invalidate();
		}

		/// <summary>
		/// The designer calls ShouldSerializeMinMaxLineStyle to decide whether to write the
		/// property into generated code. It returns true only when a style is present and IsDefault
		/// reports false. Null or default styles are skipped.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public	bool ShouldSerializeMinMaxLineStyle()
		{
			return ((m_MinMaxLineStyle != null) && !m_MinMaxLineStyle.IsDefault());
		}

		/// <summary>
		/// Always returns false, so the designer never writes HeaderManager itself. The header
		/// styles it holds are exposed through YearFormatStyle to MinuteFormatStyle, each with its
		/// own ShouldSerialize method.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeHeaderManager()
		{
			return false;
		}

		/// <summary>
		/// HeaderManager.
		/// </summary>
		[Browsable(false)]
		public HeaderManager HeaderManager
		{
			get
			{
				return m_HeaderManager;
			}
			// Plain assignment with no repaint and no subscription. The per-unit header style
			// properties below all dereference m_HeaderManager, so assigning null here makes those
			// properties throw NullReferenceException.
			set
			{
				m_HeaderManager = value;
			}
		}

		/// <summary>
		/// Background-style of the gantt header-area.
		/// </summary>
		[Category("Appearance")]
		[Description("Background-style of the gantt bar-area")]
		public BackgroundStyle HeaderBackgroundStyle
		{
			get
			{
				return m_HeaderBackgroundStyle;
			}
			// Same pattern as MinMaxLineStyle: the new non-null background style is subscribed to
			// FormatStyle_PropertyChanged, then the control is invalidated.
			set
			{
				if (m_HeaderBackgroundStyle != value)
				{
					m_HeaderBackgroundStyle = value;
					if (m_HeaderBackgroundStyle != null)
						m_HeaderBackgroundStyle.PropertyChanged += new PropertyChangedEventHandler(FormatStyle_PropertyChanged);
					Invalidate();
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeHeaderBackgroundStyle()
		{
			// Persist only a present, non-default header background.
			return ((m_HeaderBackgroundStyle != null) && !m_HeaderBackgroundStyle.IsDefault());
		}

		#endregion // Common

		#region Header
		/// <summary>
		/// Year header format-style.
		/// </summary>
		[Category("Gantt Header")]
		[Description("Format-style for the year header")]
		public HeaderFormatStyle YearFormatStyle
		{
			// Not stored on the control: reads the style held by the year header inside
			// m_HeaderManager.
			get
			{
				return m_HeaderManager.YearHeader.FormatStyle;
			}
			// Compares and writes through m_HeaderManager.YearHeader. The subscription re-reads
			// FormatStyle from the header after assignment, so it attaches to whatever object the
			// header now holds.
			set
			{
				if (m_HeaderManager.YearHeader.FormatStyle != value)
				{
					m_HeaderManager.YearHeader.FormatStyle = value;
					if (m_HeaderManager.YearHeader.FormatStyle != null)
						m_HeaderManager.YearHeader.FormatStyle.PropertyChanged += new PropertyChangedEventHandler(FormatStyle_PropertyChanged);
					Invalidate();
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeYearFormatStyle()
		{
			// Also reached through m_HeaderManager, so designer serialization needs a header
			// manager as well.
			return ((m_HeaderManager.YearHeader.FormatStyle != null) && !m_HeaderManager.YearHeader.FormatStyle.IsDefault());
		}

		/// <summary>
		/// Month header format-style.
		/// </summary>
		[Category("Gantt Header")]
		[Description("Format-style for the month header")]
		public HeaderFormatStyle MonthFormatStyle
		{
			get
			{
				return m_HeaderManager.MonthHeader.FormatStyle;
			}
			// Identical flow to YearFormatStyle, routed to the month header.
			set
			{
				if (m_HeaderManager.MonthHeader.FormatStyle != value)
				{
					m_HeaderManager.MonthHeader.FormatStyle = value;
					if (m_HeaderManager.MonthHeader.FormatStyle != null)
						m_HeaderManager.MonthHeader.FormatStyle.PropertyChanged += new PropertyChangedEventHandler(FormatStyle_PropertyChanged);
					Invalidate();
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeMonthFormatStyle()
		{
			return ((m_HeaderManager.MonthHeader.FormatStyle != null) && !m_HeaderManager.MonthHeader.FormatStyle.IsDefault());
		}

		/// <summary>
		/// Week header format-style.
		/// </summary>
		[Category("Gantt Header")]
		[Description("Format-style for the week header")]
		public HeaderFormatStyle WeekFormatStyle
		{
			get
			{
				return m_HeaderManager.WeekHeader.FormatStyle;
			}
			// Identical flow, routed to the week header.
			set
			{
				if (m_HeaderManager.WeekHeader.FormatStyle != value)
				{
					m_HeaderManager.WeekHeader.FormatStyle = value;
					if (m_HeaderManager.WeekHeader.FormatStyle != null)
						m_HeaderManager.WeekHeader.FormatStyle.PropertyChanged += new PropertyChangedEventHandler(FormatStyle_PropertyChanged);
					Invalidate();
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeWeekFormatStyle()
		{
			return ((m_HeaderManager.WeekHeader.FormatStyle != null) && !m_HeaderManager.WeekHeader.FormatStyle.IsDefault());
		}

		/// <summary>
		/// Day header format-style.
		/// </summary>
		[Category("Gantt Header")]
		[Description("Format-style for the day header")]
		public HeaderFormatStyle DayFormatStyle
		{
			get
			{
				return m_HeaderManager.DayHeader.FormatStyle;
			}
			// Identical flow, routed to the day header.
			set
			{
				if (m_HeaderManager.DayHeader.FormatStyle != value)
				{
					m_HeaderManager.DayHeader.FormatStyle = value;
					if (m_HeaderManager.DayHeader.FormatStyle != null)
						m_HeaderManager.DayHeader.FormatStyle.PropertyChanged += new PropertyChangedEventHandler(FormatStyle_PropertyChanged);
					Invalidate();
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeDayFormatStyle()
		{
			return ((m_HeaderManager.DayHeader.FormatStyle != null) && !m_HeaderManager.DayHeader.FormatStyle.IsDefault());
		}

		/// <summary>
		/// Hour header format-style.
		/// </summary>
		[Category("Gantt Header")]
		[Description("Format-style for the hour header")]
		public HeaderFormatStyle HourFormatStyle
		{
			get
			{
				return m_HeaderManager.HourHeader.FormatStyle;
			}
			// Identical flow, routed to the hour header.
			set
			{
				if (m_HeaderManager.HourHeader.FormatStyle != value)
				{
					m_HeaderManager.HourHeader.FormatStyle = value;
					if (m_HeaderManager.HourHeader.FormatStyle != null)
						m_HeaderManager.HourHeader.FormatStyle.PropertyChanged += new PropertyChangedEventHandler(FormatStyle_PropertyChanged);
					Invalidate();
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeHourFormatStyle()
		{
			return ((m_HeaderManager.HourHeader.FormatStyle != null) && !m_HeaderManager.HourHeader.FormatStyle.IsDefault());
		}

		/// <summary>
		/// Minute header format-style.
		/// </summary>
		[Category("Gantt Header")]
		[Description("Format-style for the minute header")]
		public HeaderFormatStyle MinuteFormatStyle
		{
			get
			{
				return m_HeaderManager.MinuteHeader.FormatStyle;
			}
			// Identical flow, routed to the minute header.
			set
			{
				if (m_HeaderManager.MinuteHeader.FormatStyle != value)
				{
					m_HeaderManager.MinuteHeader.FormatStyle = value;
					if (m_HeaderManager.MinuteHeader.FormatStyle != null)
						m_HeaderManager.MinuteHeader.FormatStyle.PropertyChanged += new PropertyChangedEventHandler(FormatStyle_PropertyChanged);
					Invalidate();
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeMinuteFormatStyle()
		{
			return ((m_HeaderManager.MinuteHeader.FormatStyle != null) && !m_HeaderManager.MinuteHeader.FormatStyle.IsDefault());
		}

		/// <summary>
		/// Format-style of the weekend bars visible through the header background.
		/// </summary>
		[Category("Gantt Header")]
		[Description("Format-style of the weekend bars")]
		public HeaderFormatStyle WeekendFormatStyle
		{
			get
			{
				return m_WeekendFormatStyle;
			}
			// Unlike the unit header styles, the weekend style is kept in a field on the control
			// rather than in m_HeaderManager; it is subscribed and repainted in the same way.
			set
			{
				if (m_WeekendFormatStyle != value)
				{
					m_WeekendFormatStyle = value;
					if (m_WeekendFormatStyle != null)
						m_WeekendFormatStyle.PropertyChanged += new PropertyChangedEventHandler(FormatStyle_PropertyChanged);
					Invalidate();
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeWeekendFormatStyle()
		{
			return ((m_WeekendFormatStyle != null) && !m_WeekendFormatStyle.IsDefault());
		}

		/// <summary>
		/// Show or hide weekend bars in the gantt bar-background.
		/// </summary>
		[Category("Gantt Header")]
		[Description("Weekend vertical bars visible")]
		[DefaultValue(true)]
		public bool ShowWeekends
		{
			get
			{
				return m_ShowWeekends;
			}
			// Plain flag setters such as this one set bModified themselves, because no style
			// object exists to raise PropertyChanged.
			set
			{
				if (m_ShowWeekends != value)
				{
					m_ShowWeekends = value;
					bModified = true;
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Show or hide working-hour bars in the gantt bar-background.
		/// </summary>
		[Category("Gantt Header")]
		[Description("Working-Hours vertical bars visible")]
		[DefaultValue(true)]
		public bool ShowWorkingHours
		{
			get
			{
				return m_ShowWorkingHours;
			}
			set
			{
				if (m_ShowWorkingHours != value)
				{
					m_ShowWorkingHours = value;
					bModified = true;
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Show or hide gantt week header.
		/// </summary>
		[Category("Gantt Header")]
		[Description("Week header visible")]
		[DefaultValue(true)]
		public bool ShowWeeks
		{
			get
			{
				return m_ShowWeeks;
			}
			// Toggles only the stored flag and repaints; whatever reads m_ShowWeeks decides how
			// the week header is laid out.
			set
			{
				if (m_ShowWeeks != value)
				{
					m_ShowWeeks = value;
					bModified = true;
					Invalidate();
				}
			}
		}
		#endregion // Header

		#region Localization
		/// <summary>
		/// Week-prefix
		/// </summary>
		[Category("Localizable texts")]
		[Description("Week prefix name")]
		[DefaultValue("WN ")]
		[Localizable(true)]
		public string WeekPrefix
		{
			get
			{
				return m_WeekPrefix;
			}
			// The text is only stored and repainted. bModified is not set, unlike the flag
			// properties above.
			set
			{
				if (m_WeekPrefix != value)
				{
					m_WeekPrefix = value;
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Duration suffix.
		/// </summary>
		[Category("Localizable texts")]
		[Description("Suffix for duration values")]
		[DefaultValue(" days")]
		[Localizable(true)]
		public string DurationSuffix
		{
			get
			{
				return m_DurationSuffix;
			}
			// Same flow as WeekPrefix: store and repaint without setting bModified.
			set
			{
				if (m_DurationSuffix != value)
				{
					m_DurationSuffix = value;
					Invalidate();
				}
			}
		}

		#endregion // Localization

		#region Appearance
		/// <summary>
		/// Name for new tasks.
		/// </summary>
		[Category("Localizable texts")]
		[Description("Week prefix name")]
		[DefaultValue("New Task")]
		[Localizable(true)]
		public	string	NewTaskName
		{
			get
			{
				return m_NewTaskName;
			}
			// Only stores the value. There is no repaint and no bModified.
			set
			{
				if (m_NewTaskName != value)
				{
					m_NewTaskName = value;
				}
			}
		}


		/// <summary>
		/// Gantt Header bottom-line.
		/// </summary>
		[Category("Gantt Header")]
		[Description("Header bottom line")]
		public LineStyle HeaderBottomLine
		{
			get
			{
				return m_HeaderBottomLine;
			}
			set
			{
				if (m_HeaderBottomLine != value)
				{
					m_HeaderBottomLine = value;
					if (m_HeaderBottomLine != null)
						m_HeaderBottomLine.PropertyChanged += new PropertyChangedEventHandler(FormatStyle_PropertyChanged);
					Invalidate();
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeHeaderBottomLine()
		{
			return ((m_HeaderBottomLine != null) && !m_HeaderBottomLine.IsDefault());
		}

		/// <summary>
		/// Optional: Image list for gantt items (bars, milestones, arrows).
		/// </summary>
		[Category("Appearance")]
		[Description("Image list for gantt items")]
		[DefaultValue(null)]
		public ImageList GanttItemImages
		{
			get
			{
				return m_GanttItemImages;
			}
			// The image list is held by reference and the control repaints; it does not subscribe
			// to changes inside the list.
			set
			{
				if (m_GanttItemImages != value)
				{
					m_GanttItemImages = value;
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Background-style of the gantt bar-area.
		/// </summary>
		[Category("Appearance")]
		[Description("Background-style of the gantt bar-area")]
		public BackgroundStyle BarAreaFormatStyle
		{
			get
			{
				return m_BarAreaFormatStyle;
			}
			// The bar-area background style follows the subscribe-and-invalidate pattern, so edits
			// inside it also set bModified.
			set
			{
				if (m_BarAreaFormatStyle != value)
				{
					m_BarAreaFormatStyle = value;
					if (m_BarAreaFormatStyle != null)
						m_BarAreaFormatStyle.PropertyChanged += new PropertyChangedEventHandler(FormatStyle_PropertyChanged);
					Invalidate();
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeBarAreaFormatStyle()
		{
			return ((m_BarAreaFormatStyle != null) && !m_BarAreaFormatStyle.IsDefault());
		}
		#endregion // Appearance
		#endregion // Format/styles

		/// <summary>
		/// Collection with the task-items.
		/// </summary>
		[Category("Gantt Bars")]
		[Description("Task items collection")]
		[Browsable(false)]
		public TaskItemCollection Tasks
		{
			// Read-only: callers add and remove tasks through the returned collection, and the
			// collection instance cannot be replaced through this property.
			get
			{
				return m_Tasks;
			}
		}

		/// <summary>
		/// Group-Items Collection
		/// </summary>
		[Category("Gantt Bars")]
		[Description("Group items collection")]
		[Browsable(false)]
		public GroupItemCollection Groups
		{
			// Read-only access to the group collection owned by the control.
			get
			{
				return m_Groups;
			}
		}

		/// <summary>
		/// Resource-items collection.
		/// </summary>
		[Category("Gantt Bars")]
		[Description("Resource items collection")]
		[Browsable(false)]
		public	ResourceItemCollection Resources
		{
			// Read-only access to the resource collection owned by the control.
			get
			{
				return	m_Resources;
			}
		}

		/// <summary>
		/// Skill-items collections.
		/// </summary>
		[Category("Resource-Planning")]
		[Description("Skill items collections")]
		[Browsable(false)]
		public	SkillItemCollection Skills
		{
			// Read-only access to the skill collection owned by the control.
			get
			{
				return	m_Skills;
			}
		}

		/// <summary>
		/// Default bar-line-style.
		/// </summary>
		[Category("Gantt Bars")]
		[Description("Default format-style for the bars")]
		public BarFormatStyle DefaultBarFormatStyle
		{
			get
			{
				return m_DefaultBarFormatStyle;
			}
			// Stored without subscribing FormatStyle_PropertyChanged and without Invalidate.
			// Neither replacing this style nor editing it sets bModified or repaints through this
			// file.
			set
			{
				if (m_DefaultBarFormatStyle != value)
				{
					m_DefaultBarFormatStyle = value;
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeDefaultBarFormatStyle()
		{
			return ((m_DefaultBarFormatStyle != null) && !m_DefaultBarFormatStyle.IsDefault());
		}

		/// <summary>
		/// Pathdimming state.
		/// </summary>
		[DefaultValue(false)]
		public bool PathDimming
		{
			get
			{
				return m_PathDimming;
			}
			// PathDimmingChanged fires only on a real change and after Invalidate has been queued.
			// The DiagramType setter can also clear m_PathDimming directly, and then this event
			// does not fire.
			set
			{
				if (m_PathDimming != value)
				{
					m_PathDimming = value;
					Invalidate();

					if (PathDimmingChanged != null)
						PathDimmingChanged(this, EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Dimmed bar-line-style.
		/// </summary>
		[Category("Gantt Bars")]
		[Description("Dimmed format-style for the bars")]
		public BarFormatStyle DimmedBarFormatStyle
		{
			get
			{
				return m_DimmedBarFormatStyle;
			}
			// Like DefaultBarFormatStyle, this is stored only: no subscription and no repaint.
			set
			{
				if (m_DimmedBarFormatStyle != value)
				{
					m_DimmedBarFormatStyle = value;
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeDimmedBarFormatStyle()
		{
			return ((m_DimmedBarFormatStyle != null) && !m_DimmedBarFormatStyle.IsDefault());
		}

		/// <summary>
		/// Color-cycler.
		/// </summary>
		[Browsable(false)]
		public ColorCycler ColorCycler
		{
			// Read-only access to the control's ColorCycler instance.
			get
			{
				return m_ColorCycler;
			}
		}

		/// <summary>
		/// Random bar colors for new tasks.
		/// </summary>
		[Category("Gantt Bars")]
		[Description("Random bar colors for new tasks")]
		[DefaultValue(true)]
		public bool RandomBarColors
		{
			get
			{
				return m_RandomBarColors;
			}
			// Marks the control modified but does not repaint.
			set
			{
				if (m_RandomBarColors != value)
				{
					m_RandomBarColors = value;
					bModified = true;
				}
			}
		}
		
		/// <summary>
		/// Default group-line-style.
		/// </summary>
		[Category("Gantt Bars")]
		[Description("Default format-style for the groups")]
		public	BarFormatStyle	DefaultGroupLineStyle
		{
			get
			{
				return m_DefaultGroupLineStyle;
			}
			// Stored only, with no subscription or repaint, matching the other bar format styles.
			set
			{
				if (m_DefaultGroupLineStyle != value)
				{
					m_DefaultGroupLineStyle = value;
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public	bool	ShouldSerializeDefaultGroupLineStyle()
		{
			return ((m_DefaultGroupLineStyle != null) && !m_DefaultGroupLineStyle.IsDefault());
		}

		/// <summary>
		/// Set or get (internally) the diagram type
		/// (Gantt or ResourceTable).
		/// </summary>
		[Category("Common")]
		[Description("Diagram Type (Gantt/ResourceTable)")]
		[DefaultValue(DiagramTypes.Gantt)]
		public DiagramTypes DiagramType
		{
			get
			{
				return m_DiagramType;
			}
			// ResourcePlan swaps in LayoutLogicResourceTable and forces m_PathDimming to false. It
			// writes the field directly, so PathDimmingChanged is not raised. It also downgrades
			// TextAndResources text display to Text. Any other value gets LayoutLogicStandard.
			set
			{
				if (m_DiagramType != value)
				{
					m_DiagramType = value;
					if (m_DiagramType == DiagramTypes.ResourcePlan)
					{
						LayoutLogic = new LayoutLogicResourceTable(this);
						m_PathDimming = false;
						if (m_ItemTextDisplay == ItemTextDisplayModes.TextAndResources)
							m_ItemTextDisplay = ItemTextDisplayModes.Text;
					}
					else
						LayoutLogic = new LayoutLogicStandard(this);
					// The row index cache is reset after the new layout logic is installed. No
					// Invalidate is called in this setter.
					ResetRowIndexCache();
					if (DiagramTypeChanged != null)
						DiagramTypeChanged(this, EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Gets or sets the current view-mode (Tasks or Resources).
		/// </summary>
		[Category("Resources View")]
		[Description("View mode (Tasks/Resources)")]
		[DefaultValue(ViewModes.Tasks)]
		public	ViewModes ViewMode
		{
			get
			{
				return	m_ViewMode;
			}
			// Hover is cleared on every switch, and the selection is parked per view. Example:
			// task A is selected in Tasks view. Switching to Resources stores A in
			// m_LastSelectedTaskViewItem and clears m_LastSelectedItem. Switching back restores A
			// and empties the stash.
			set
			{
				if (m_ViewMode != value)
				{
					m_ViewMode = value;
					m_LastHoverItem = null;
					if (value == ViewModes.Resources)
					{
						m_LastSelectedTaskViewItem = m_LastSelectedItem;
						m_LastSelectedItem = null;
					}
					else
					{
						m_LastSelectedItem = m_LastSelectedTaskViewItem;
						m_LastSelectedTaskViewItem = null;
					}

					// While item layout is suspended, only the selection swap and ViewModeChanged
					// happen. The bars, scrollbar and repaint are left untouched here.
					if (!IsItemLayoutSuspended)
					{
						// Entering Resources view builds the resource bars. Leaving it clears
						// them, resets the row cache and recalculates parameters through
						// CalcParams.
						if (value == ViewModes.Resources)
							CreateResourceBars();
						else
						{
							m_ResourceBars.Clear(false);
							ResetRowIndexCache();
							CalcParams();
						}

						// try to reset the scrollbar...
						try
						{
							// ScrollBar.Value throws ArgumentOutOfRangeException when 0 lies
							// outside Minimum..Maximum. That exception is swallowed, and
							// SetupVScrollBar then recomputes the scrollbar for the new rows.
							vScrollBar.Value = 0;
						}
						catch
						{
						}
						SetupVScrollBar(false);
						Invalidate();
					}
					// Raised after every real change, whether or not layout was suspended.
					if (ViewModeChanged != null)
						ViewModeChanged(this, EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Gets or sets the resource-bar-format-style.
		/// </summary>
		[Category("Resources View")]
		[Description("Resource format-style")]
		public BarFormatStyle	ResourceBarStyle
		{
			get
			{
				return	m_ResourceBarStyle;
			}
			// Resource bars are rebuilt immediately only in Resources view. In Tasks view the new
			// style takes effect the next time CreateResourceBars runs, for example from the
			// ViewMode setter.
			set
			{
				if (m_ResourceBarStyle != value)
				{
					m_ResourceBarStyle = value;
					bModified = true;
					if (ViewMode == ViewModes.Resources)
						CreateResourceBars();
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeResourceBarStyle()
		{
			// Persist only a present, non-default resource bar style.
			return ((m_ResourceBarStyle != null) && !m_ResourceBarStyle.IsDefault());
		}

		/// <summary>
		/// Gets or sets the resource-bar-style-mode.
		/// </summary>
		[Category("Resources View")]
		[Description("Resource bar style mode")]
		[DefaultValue(ResourceBarStyleModes.KeepBarColor)]
		public	ResourceBarStyleModes	ResourceBarStyleMode
		{
			get
			{
				return	m_ResourceBarStyleMode;
			}
			// Same rebuild-if-visible rule as ResourceBarStyle.
			set
			{
				if (m_ResourceBarStyleMode != value)
				{
					m_ResourceBarStyleMode = value;
					bModified = true;
					if (ViewMode == ViewModes.Resources)
						CreateResourceBars();
				}
			}
		}

		/// <summary>
		/// Gets or sets the resource-view-filter.
		/// </summary>
		[Category("Resources View")]
		[Description("Resource view filter")]
		[DefaultValue(ResourceViewFilters.AllResources)]
		public	ResourceViewFilters	ResourceViewFilter
		{
			get
			{
				return	m_ResourceViewFilter;
			}
			// Same rebuild-if-visible rule. The setter itself applies no filtering.
			set
			{
				if (m_ResourceViewFilter != value)
				{
					m_ResourceViewFilter = value;
					bModified = true;
					if (ViewMode == ViewModes.Resources)
						CreateResourceBars();
				}
			}
		}

		/// <summary>
		/// Gets or sets the resource-bar-draw-mode.
		/// </summary>
		[Category("Resources View")]
		[Description("Resource-bar draw mode")]
		[DefaultValue(ResourceBarDrawModes.Auto)]
		public	ResourceBarDrawModes	ResourceBarDrawMode
		{
			get
			{
				return	m_ResourceBarDrawMode;
			}
			// Same rebuild-if-visible rule as the other resource settings.
			set
			{
				if (m_ResourceBarDrawMode != value)
				{
					m_ResourceBarDrawMode = value;
					bModified = true;
					if (ViewMode == ViewModes.Resources)
						CreateResourceBars();
				}
			}
		}
		
		/// <summary>
		/// Gets or sets the resource-bar-normal-color.
		/// </summary>
		[Category("Resources View")]
		[Description("Resource color for standard resource")]
		[DefaultValue(typeof(System.Drawing.Color), "Blue")]
		public System.Drawing.Color ResourceStandardColor
		{
			get
			{
				return	m_ResourceStandardColor;
			}
			// Tests the m_ViewMode field rather than the ViewMode property. It is the same value,
			// so the rebuild condition is the same.
			set
			{
				if (m_ResourceStandardColor != value)
				{
					m_ResourceStandardColor = value;
					bModified = true;
					if (m_ViewMode == ViewModes.Resources)
						CreateResourceBars();
				}
			}
		}

		/// <summary>
		/// Gets or sets the resource-bar-overload-color.
		/// </summary>
		[Category("Resources View")]
		[Description("Resource color for overloaded resource")]
		[DefaultValue(typeof(System.Drawing.Color), "Red")]
		public System.Drawing.Color ResourceOverloadColor
		{
			get
			{
				return	m_ResourceOverloadColor;
			}
			// Same flow as ResourceStandardColor, for the overloaded colour.
			set
			{
				if (m_ResourceOverloadColor != value)
				{
					m_ResourceOverloadColor = value;
					bModified = true;
					if (m_ViewMode == ViewModes.Resources)
						CreateResourceBars();
				}
			}
		}

		/// <summary>
		/// Gets or sets the resource-bar-underload-color.
		/// </summary>
		[Category("Resources View")]
		[Description("Resource color for underloaded resource")]
		[DefaultValue(typeof(System.Drawing.Color), "Green")]
		public System.Drawing.Color ResourceUnderloadColor
		{
			get
			{
				return	m_ResourceUnderloadColor;
			}
			// Same flow as ResourceStandardColor, for the underloaded colour.
			set
			{
				if (m_ResourceUnderloadColor != value)
				{
					m_ResourceUnderloadColor = value;
					bModified = true;
					if (m_ViewMode == ViewModes.Resources)
						CreateResourceBars();
				}
			}
		}

		/// <summary>
		/// Gets or sets the resource-bar-color-tolerance.
		/// </summary>
		[Category("Resources View")]
		[Description("Resource color tolerance")]
		[DefaultValue(0.1)]
		public double ResourceBarColorTolerance
		{
			get
			{
				return	m_ResourceBarColorTolerance;
			}
			// The inequality is tested before clamping, so assigning 1.5 when 1 is stored still
			// passes and triggers a rebuild. The stored value then stays 1.
			set
			{
				if (m_ResourceBarColorTolerance != value)
				{
					// Clamps to 0..1. For example, 1.5 becomes 1, -0.2 becomes 0 and 0.3 is kept.
					m_ResourceBarColorTolerance = Math.Max(0, Math.Min(1, value));
					bModified = true;
					if (m_ViewMode == ViewModes.Resources)
						CreateResourceBars();
				}
			}
		}

		/// <summary>
		/// Gets or sets the bar-height.
		/// </summary>
		[Category("Gantt Bars")]
		[Description("Bar Height")]
		[DefaultValue(14)]
		public int BarHeight
		{
			get
			{
				return	m_BarHeight;
			}
			// The raw value is compared, then clamped. Setting 200 stores 128, and setting 2
			// stores 4.
			set
			{
				if (m_BarHeight != value)
				{
					m_BarHeight = Math.Min(128, Math.Max(4, value));
					bModified = true;
					// Keeps row height at least bar height. With rows at 24, a bar height of 40
					// raises m_RowHeight to 40 directly, so RowHeightChanged and SetupVScrollBar
					// are not run for that change.
					if (m_RowHeight < m_BarHeight)
						m_RowHeight = m_BarHeight;
					// Refresh repaints synchronously, unlike the Invalidate used elsewhere, and is
					// skipped while item layout is suspended. BarHeightChanged is raised
					// regardless.
					if (!IsItemLayoutSuspended)
						Refresh();

					if (BarHeightChanged != null)
						BarHeightChanged(this, EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Gets or sets the bar-style.
		/// </summary>
		[Category("Gantt Bars")]
		[Description("Bar Style")]
		[DefaultValue(BarStyles.Normal)]
		public BarStyles BarStyle
		{
			get
			{
				return m_BarStyle;
			}
			set
			{
				if (m_BarStyle != value)
				{
					m_BarStyle = value;
					bModified = true;
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Gets or sets the relation-line-arrow-width.
		/// </summary>
		[Category("Relation Lines")]
		[Description("Relation line arrow width")]
		[DefaultValue(8)]
		public int	RelationLineArrowWidth
		{
			get
			{
				return	m_RelationLineArrowWidth;
			}
			// Stored without any clamping, so zero or negative widths are accepted as given.
			set
			{
				if (m_RelationLineArrowWidth != value)
				{
					m_RelationLineArrowWidth = value;
					bModified = true;
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Gets or sets the relation-line-style.
		/// </summary>
		[Category("Relation Lines")]
		[Description("Relation line style")]
		public LineStyle RelationLineStyle
		{
			get
			{
				return	m_RelationLineStyle;
			}
			// Relation-line style follows the subscribe-and-invalidate pattern.
			set
			{
				if (m_RelationLineStyle != value)
				{
					m_RelationLineStyle = value;
					if (m_RelationLineStyle != null)
						m_RelationLineStyle.PropertyChanged += new PropertyChangedEventHandler(FormatStyle_PropertyChanged);
					Invalidate();
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeRelationLineStyle()
		{
			return ((m_RelationLineStyle != null) && !m_RelationLineStyle.IsDefault());
		}

		/// <summary>
		/// Gets or sets whether the Critical Path should be drawn.
		/// </summary>
		[Category("Relation Lines")]
		[Description("Show Critical Path")]
		[DefaultValue(true)]
		public bool	ShowCriticalPath
		{
			get
			{
				return	m_ShowCriticalPath;
			}
			// Only toggles drawing and marks modified; this setter runs no path calculation.
			set
			{
				if (m_ShowCriticalPath != value)
				{
					m_ShowCriticalPath = value;
					bModified = true;
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Critical-path line-style.
		/// </summary>
		[Category("Relation Lines")]
		[Description("Critical Path line style")]
		public LineStyle CriticalPathLineStyle
		{
			get
			{
				return m_CriticalPathLineStyle;
			}
			// Critical-path style follows the subscribe-and-invalidate pattern.
			set
			{
				if (m_CriticalPathLineStyle != value)
				{
					m_CriticalPathLineStyle = value;
					if (m_CriticalPathLineStyle != null)
						m_CriticalPathLineStyle.PropertyChanged += new PropertyChangedEventHandler(FormatStyle_PropertyChanged);
					Invalidate();
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool ShouldSerializeCriticalPathLineStyle()
		{
			return ((m_CriticalPathLineStyle != null) && !m_CriticalPathLineStyle.IsDefault());
		}

		/// <summary>
		/// Deflation-size for the inner percent-bar.
		/// </summary>
		[Category("Gantt Bars")]
		[Description("Inner percent-bar border deflation")]
		[DefaultValue(typeof(Size), "0, 0")]
		public Size PercentBarDeflate
		{
			get
			{
				return	m_PercentBarDeflate;
			}
			// Size has value equality, so assigning an equal size, such as 0,0 again, does
			// nothing.
			set
			{
				if (m_PercentBarDeflate != value)
				{
					m_PercentBarDeflate = value;
					bModified = true;
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Sets or returns the row-height.
		/// </summary>
		[Category("Gantt Bars")]
		[Description("Row Height")]
		[DefaultValue(24)]
		public int RowHeight
		{
			get
			{
				return	m_RowHeight;
			}
			// Clamps to 16..128 and then shrinks the bar to fit. For example, 10 becomes 16. A
			// value of 100 leaves a bar of 14 unchanged. A value of 16 with a bar of 20 cuts the
			// bar to 16, without raising BarHeightChanged.
			set
			{
				if (m_RowHeight != value)
				{
					m_RowHeight = Math.Min(128, Math.Max(16, value));
					bModified = true;
					if (m_BarHeight > m_RowHeight)
						m_BarHeight = m_RowHeight;
					// The scrollbar is recomputed before repainting, and also while layout is
					// suspended, because row height changes how much content the rows span.
					SetupVScrollBar(false);
					if (!IsItemLayoutSuspended)
						Refresh();

					if (RowHeightChanged != null)
						RowHeightChanged(this, EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Sets or returns the bar-tooltip's visibility.
		/// </summary>
		[Category("Gantt Bars")]
		[Description("Show bar tooltips options")]
		[DefaultValue(TooltipDisplayOptions.TextAndDateAndDescription)]
		public TooltipDisplayOptions BarTooltips
		{
			get
			{
				return	m_BarTooltips;
			}
			// Marks the control modified but does not repaint.
			set
			{
				if (m_BarTooltips != value)
				{
					m_BarTooltips = value;
					bModified = true;
				}
			}
		}

		/// <summary>
		/// Sets or returns the text-visibility-flag.
		/// </summary>
		[Category("Gantt Bars")]
		[Description("Show text with the item")]
		[DefaultValue(ItemTextDisplayModes.TextAndResources)]
		public ItemTextDisplayModes ItemTextDisplay
		{
			get
			{
				return	m_ItemTextDisplay;
			}
			// Stored and repainted. Switching DiagramType to ResourcePlan can later overwrite a
			// TextAndResources value with Text.
			set
			{
				if (m_ItemTextDisplay != value)
				{
					m_ItemTextDisplay = value;
					bModified = true;
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Indicates whether gridlines are drawn within the control.
		/// </summary>
		[Category("Grid Lines")]
		[Description("Show horizontal lines")]
		[DefaultValue(true)]
		public bool GridLines
		{
			get
			{
				return	m_GridLines;
			}
			// Marks the control modified and repaints whether lines are turned on or off.
			set
			{
				if (m_GridLines != value)
				{
					m_GridLines = value;
					bModified = true;
					Invalidate();
				}
			}
		}
		#endregion // Public Properties
    }
}
