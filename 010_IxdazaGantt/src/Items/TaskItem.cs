using System;
using System.ComponentModel;
using Ixdaza.Gantt.Calendars;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// A task (or milestone) of the chart: dates, working duration worked out through its
    /// calendar, constraints, dependencies on other tasks and resource assignments.
    /// </summary>
    [Serializable]
    public partial class TaskItem : GanttItem
    {
        #region nested types

        /// <summary>
        /// How dates and duration of a task follow each other. StaticTask keeps the dates as set
        /// (the duration follows them); the fixed types keep the duration when the start moves.
        /// EndDate and Milestone keep their dates like StaticTask. Callers use several names for
        /// the same kinds.
        /// </summary>
        public enum TaskTypes
        {
            StaticTask = 0,
            Static = StaticTask,
            Manual = StaticTask,
            Task = StaticTask,
            Unassigned = StaticTask,
            ConstraintBetween2Days = StaticTask,
            SpecificDate = StaticTask,
            FixedDuration = 1,
            Fixed_Duration = FixedDuration,
            WorkFixedDuration = FixedDuration,
            Duration = FixedDuration,
            FixedUnits = 2,
            Fixed_Units = FixedUnits,
            WorkFixedUnits = FixedUnits,
            FixedWork = 3,
            Fixed_Work = FixedWork,
            WorkFixedWork = FixedWork,
            EndDate = 4,
            Milestone = 5
        }

        /// <summary>
        /// Unit of the duration: whole working days of the calendar, working hours of the
        /// calendar, or elapsed time (calendar ignored).
        /// </summary>
        public enum DurationTypes
        {
            FullWorkingDays = 0,
            Days = FullWorkingDays,
            Work = FullWorkingDays,
            TotalWorkingHours = 1,
            Hours = TotalWorkingHours,
            PureHours = TotalWorkingHours,
            ElapsedDays = 2,
            ElapsedDay = ElapsedDays,
            TimeSpan = ElapsedDays
        }

        public enum TaskStates
        {
            Steady,
            Running,
            Paused,
            Waiting,
            Done,
            spacer
        }

        public enum TaskPriorities
        {
            Lower,
            Low,
            Normal,
            High,
            Higher
        }

        public enum TaskHappiness
        {
            neutral,
            happy,
            unhappy
        }

        /// <summary>
        /// Constraint on a start or end date: none, not earlier than, not later than, or fixed on
        /// a date. The rule is kept as the earliest/latest dates of the task.
        /// </summary>
        public enum DateRules
        {
            None = 0,
            NotEarlierThan = 1,
            NotLaterThan = 2,
            MustBeOn = 3
        }

        #endregion

        private TaskTypes m_TaskType = TaskTypes.StaticTask;
        private DurationTypes m_DurationType = DurationTypes.FullWorkingDays;
        private TimeSpan m_Duration = TimeSpan.FromDays(1);
        private TimeSpan m_Work = TimeSpan.Zero;
        private bool m_IsMilestone;
        private double m_PercentDone;
        private TaskStates m_Status = TaskStates.Steady;
        private TaskPriorities m_Priority = TaskPriorities.Normal;
        private TaskHappiness m_Happiness = TaskHappiness.neutral;
        private bool m_Estimated;
        private bool m_ASAP;
        private string m_CalendarKey;
        private DateTime m_EarliestStartDate = DateTime.MinValue;
        private DateTime m_LatestStartDate = DateTime.MaxValue;
        private DateTime m_EarliestEndDate = DateTime.MinValue;
        private DateTime m_LatestEndDate = DateTime.MaxValue;
        private bool m_IsResourceHeaderItem;
        private TaskCalendarCombinationModes m_ProjectCalendarCombinationMode = TaskCalendarCombinationModes.UseTaskCalendar;
        private TaskRelationCollection m_Dependencies;
        private ResourceRelationCollection m_Resources;

        /// <summary>Index of the group of tasks linked by relations (path dimming, SelectPath).</summary>
        [NonSerialized]
        public int connectedcomponent_index;

        /// <summary>Position in the topological order of the last scheduling; -1 in a cycle.</summary>
        [NonSerialized]
        public int topo_index;

        /// <summary>Earliest start found by the critical path calculation.</summary>
        [NonSerialized]
        public DateTime cpm_ES = DateTime.MinValue;

        /// <summary>Latest end found by the critical path calculation.</summary>
        [NonSerialized]
        public DateTime cpm_LE = DateTime.MaxValue;

        [NonSerialized]
        private bool m_IsCritical;

        [NonSerialized]
        private TimeSpan m_Slack;

        public TaskItem()
            : base()
        {
            m_Dependencies = new TaskRelationCollection(this);
            m_Resources = new ResourceRelationCollection(this);
        }

        public TaskItem(Granularities granularity)
            : base(granularity)
        {
            m_Dependencies = new TaskRelationCollection(this);
            m_Resources = new ResourceRelationCollection(this);
        }

        public TaskItem(string text)
            : this()
        {
            Text = text;
        }

        public TaskItem(DateTime startDate, DateTime endDate, string text)
            : this()
        {
            m_StartDate = startDate;
            m_EndDate = endDate < startDate ? startDate : endDate;
            Text = text;
            m_Duration = ComputeDuration(m_StartDate, m_EndDate);
        }

        public override GanttItemType ItemType
        {
            get { return GanttItemType.TaskItem; }
        }

        #region properties

        public TaskTypes TaskType
        {
            get { return m_TaskType; }
            set
            {
                if (m_TaskType != value)
                {
                    m_TaskType = value;
                    if (value == TaskTypes.FixedWork) m_Work = WorkFromDuration(m_Duration);
                    OnChanged();
                }
            }
        }

        public DurationTypes DurationType
        {
            get { return m_DurationType; }
            set
            {
                if (m_DurationType != value)
                {
                    m_DurationType = value;
                    // The dates stay; the duration is counted again in the new unit.
                    if (!m_IsMilestone) m_Duration = ComputeDuration(m_StartDate, m_EndDate);
                    OnChanged();
                }
            }
        }

        /// <summary>
        /// Working duration in the unit of DurationType (days of work, hours of work or elapsed
        /// time). Setting it moves the end date.
        /// </summary>
        public override TimeSpan Duration
        {
            get { return m_IsMilestone ? TimeSpan.Zero : m_Duration; }
            set
            {
                if (value < TimeSpan.Zero) value = TimeSpan.Zero;
                if (m_IsMilestone) return;
                m_Duration = value;
                if (m_TaskType == TaskTypes.FixedWork) m_Work = WorkFromDuration(value);
                if (!IsEditing && m_StartDate != DateTime.MaxValue)
                {
                    m_EndDate = ComputeEnd(m_StartDate, m_Duration);
                }
                OnChanged();
            }
        }

        public override string DurationForDisplay
        {
            get { return Helpers.TimeSpan2String(Duration, m_DurationType == DurationTypes.TotalWorkingHours ? DurationTypes.TotalWorkingHours : DurationTypes.FullWorkingDays); }
        }

        /// <summary>
        /// Amount of work: duration times the summed units of the assigned resources (units
        /// count as 1 when no resource is assigned). Kept fixed for FixedWork tasks, whose
        /// duration then follows the units.
        /// </summary>
        public TimeSpan Work
        {
            get
            {
                if (m_TaskType == TaskTypes.FixedWork && m_Work > TimeSpan.Zero) return m_Work;
                return WorkFromDuration(Duration);
            }
            set
            {
                if (value < TimeSpan.Zero) value = TimeSpan.Zero;
                m_Work = value;
                if (m_TaskType == TaskTypes.FixedWork)
                {
                    Recalculate(false);
                }
                OnChanged();
            }
        }

        public bool IsMilestone
        {
            get { return m_IsMilestone; }
            set
            {
                if (m_IsMilestone != value)
                {
                    m_IsMilestone = value;
                    if (value)
                    {
                        m_EndDate = m_StartDate;
                    }
                    else
                    {
                        if (m_Duration <= TimeSpan.Zero) m_Duration = TimeSpan.FromDays(1);
                        m_EndDate = ComputeEnd(m_StartDate, m_Duration);
                    }
                    OnChanged();
                }
            }
        }

        /// <summary>
        /// Done part of the task, from 0 to 1.
        /// </summary>
        public double PercentDone
        {
            get { return m_PercentDone; }
            set
            {
                if (double.IsNaN(value)) value = 0;
                value = Math.Max(0, Math.Min(1, value));
                if (m_PercentDone != value)
                {
                    m_PercentDone = value;
                    OnChanged();
                }
            }
        }

        public TaskStates Status
        {
            get { return m_Status; }
            set
            {
                if (m_Status != value)
                {
                    m_Status = value;
                    OnChanged();
                }
            }
        }

        public TaskPriorities Priority
        {
            get { return m_Priority; }
            set
            {
                if (m_Priority != value)
                {
                    m_Priority = value;
                    OnChanged();
                }
            }
        }

        public TaskHappiness Happiness
        {
            get { return m_Happiness; }
            set
            {
                if (m_Happiness != value)
                {
                    m_Happiness = value;
                    OnChanged();
                }
            }
        }

        /// <summary>
        /// The dates are estimates only.
        /// </summary>
        public bool Estimated
        {
            get { return m_Estimated; }
            set
            {
                if (m_Estimated != value)
                {
                    m_Estimated = value;
                    OnChanged();
                }
            }
        }

        /// <summary>
        /// "As soon as possible": the scheduling moves the task to the earliest start its
        /// relations and constraints allow.
        /// </summary>
        public bool ASAP
        {
            get { return m_ASAP; }
            set
            {
                if (m_ASAP != value)
                {
                    m_ASAP = value;
                    OnChanged();
                }
            }
        }

        /// <summary>
        /// The task ends in the past and is not done.
        /// </summary>
        [Browsable(false)]
        public bool IsOverDue
        {
            get
            {
                return m_Status != TaskStates.Done && m_PercentDone < 1 && m_EndDate != DateTime.MinValue && m_EndDate < DateTime.Now;
            }
        }

        /// <summary>
        /// Key of the task's own calendar, or null for the chart's default calendar.
        /// </summary>
        public string CalendarKey
        {
            get { return m_CalendarKey; }
            set
            {
                if (value == "") value = null;
                if (m_CalendarKey != value)
                {
                    m_CalendarKey = value;
                    OnChanged();
                }
            }
        }

        /// <summary>
        /// The task's own calendar, or null.
        /// </summary>
        [Browsable(false)]
        public Calendar Calendar
        {
            get
            {
                if (m_CalendarKey == null || GanttControl == null || GanttControl.CalendarList == null) return null;
                return GanttControl.CalendarList.FindItemByKey(m_CalendarKey);
            }
            set
            {
                CalendarKey = value == null ? null : value.Key;
            }
        }

        /// <summary>
        /// The calendar the task's dates are worked out with: its own calendar, else the chart's
        /// default calendar, else the standard calendar.
        /// </summary>
        [Browsable(false)]
        public Calendar CombinedCalendar
        {
            get
            {
                Calendar c = Calendar;
                if (c != null) return c;
                if (GanttControl != null && GanttControl.CalendarList != null)
                {
                    c = GanttControl.DefaultCalendar;
                    if (c != null) return c;
                }
                return Calendar.StandardCalendar;
            }
        }

        /// <summary>
        /// How the task's own calendar combines with the chart's default (project) calendar:
        /// only the task calendar (the default), only the project calendar, both, or either.
        /// </summary>
        public TaskCalendarCombinationModes ProjectCalendarCombinationMode
        {
            get { return m_ProjectCalendarCombinationMode; }
            set
            {
                if (m_ProjectCalendarCombinationMode != value)
                {
                    m_ProjectCalendarCombinationMode = value;
                    OnChanged();
                }
            }
        }

        /// <summary>
        /// The working time the task's dates are worked out in: CombinedCalendar, combined with
        /// the project calendar when ProjectCalendarCombinationMode says so.
        /// </summary>
        [Browsable(false)]
        public IWorkingTimeSource WorkingTime
        {
            get
            {
                Calendar own = CombinedCalendar;
                if (m_ProjectCalendarCombinationMode == TaskCalendarCombinationModes.UseTaskCalendar || Calendar == null) return own;
                Calendar project = GanttControl == null ? null : GanttControl.DefaultCalendar;
                if (project == null || ReferenceEquals(project, own)) return own;
                return new CombinedCalendar(project, own, m_ProjectCalendarCombinationMode);
            }
        }

        /// <summary>
        /// Rule on the start, kept as EarliestStartDate/LatestStartDate. Setting a rule fixes it
        /// at the current start; None removes both limits.
        /// </summary>
        public DateRules StartDateRule
        {
            get { return GetRule(m_EarliestStartDate, m_LatestStartDate); }
            set
            {
                DateTime e = m_EarliestStartDate, l = m_LatestStartDate;
                SetRule(value, m_StartDate, ref e, ref l);
                EarliestStartDate = e;
                LatestStartDate = l;
            }
        }

        /// <summary>
        /// Rule on the end, kept as EarliestEndDate/LatestEndDate.
        /// </summary>
        public DateRules EndDateRule
        {
            get { return GetRule(m_EarliestEndDate, m_LatestEndDate); }
            set
            {
                DateTime e = m_EarliestEndDate, l = m_LatestEndDate;
                SetRule(value, m_EndDate, ref e, ref l);
                EarliestEndDate = e;
                LatestEndDate = l;
            }
        }

        private static DateRules GetRule(DateTime earliest, DateTime latest)
        {
            bool hasEarliest = earliest != DateTime.MinValue;
            bool hasLatest = latest != DateTime.MaxValue;
            if (hasEarliest && hasLatest && earliest == latest) return DateRules.MustBeOn;
            if (hasEarliest) return DateRules.NotEarlierThan;
            if (hasLatest) return DateRules.NotLaterThan;
            return DateRules.None;
        }

        private static void SetRule(DateRules rule, DateTime current, ref DateTime earliest, ref DateTime latest)
        {
            switch (rule)
            {
                case DateRules.NotEarlierThan:
                    if (earliest == DateTime.MinValue) earliest = current;
                    latest = DateTime.MaxValue;
                    break;
                case DateRules.NotLaterThan:
                    if (latest == DateTime.MaxValue) latest = current;
                    earliest = DateTime.MinValue;
                    break;
                case DateRules.MustBeOn:
                    DateTime on = earliest != DateTime.MinValue ? earliest : (latest != DateTime.MaxValue ? latest : current);
                    earliest = on;
                    latest = on;
                    break;
                default:
                    earliest = DateTime.MinValue;
                    latest = DateTime.MaxValue;
                    break;
            }
        }

        public DateTime EarliestStartDate
        {
            get { return m_EarliestStartDate; }
            set
            {
                if (m_EarliestStartDate != value)
                {
                    m_EarliestStartDate = value;
                    OnChanged();
                }
            }
        }

        public DateTime LatestStartDate
        {
            get { return m_LatestStartDate; }
            set
            {
                if (m_LatestStartDate != value)
                {
                    m_LatestStartDate = value;
                    OnChanged();
                }
            }
        }

        public DateTime EarliestEndDate
        {
            get { return m_EarliestEndDate; }
            set
            {
                if (m_EarliestEndDate != value)
                {
                    m_EarliestEndDate = value;
                    OnChanged();
                }
            }
        }

        public DateTime LatestEndDate
        {
            get { return m_LatestEndDate; }
            set
            {
                if (m_LatestEndDate != value)
                {
                    m_LatestEndDate = value;
                    OnChanged();
                }
            }
        }

        /// <summary>
        /// Marks the summary bar of a resource row in the resource view (built by the chart, not
        /// a real task).
        /// </summary>
        [Browsable(false)]
        public bool IsResourceHeaderItem
        {
            get { return m_IsResourceHeaderItem; }
            set { m_IsResourceHeaderItem = value; }
        }

        /// <summary>
        /// The tasks this task depends on (its predecessors).
        /// </summary>
        [Browsable(false)]
        public TaskRelationCollection Dependencies
        {
            get { return m_Dependencies; }
        }

        /// <summary>
        /// The resources assigned to the task, with their units.
        /// </summary>
        [Browsable(false)]
        public ResourceRelationCollection Resources
        {
            get { return m_Resources; }
        }

        /// <summary>
        /// True when the task lies on the critical path of the last scheduling.
        /// </summary>
        [Browsable(false)]
        public bool IsCritical
        {
            get { return m_IsCritical; }
            internal set { m_IsCritical = value; }
        }

        /// <summary>
        /// Time the task can slip without delaying the project end (last scheduling).
        /// </summary>
        [Browsable(false)]
        public TimeSpan Slack
        {
            get { return m_Slack; }
            internal set { m_Slack = value; }
        }

        #endregion

        internal override void FinalizeDeSerialization(Gantt ganttControl)
        {
            base.FinalizeDeSerialization(ganttControl);
            if (m_Dependencies == null) m_Dependencies = new TaskRelationCollection(this);
            if (m_Resources == null) m_Resources = new ResourceRelationCollection(this);
            m_Dependencies.SetOwner(this);
            m_Resources.SetOwner(this);
            m_Dependencies.ResolveTasks();
            m_Resources.ResolveResources();
        }

        protected override void AfterClone(BaseItem source)
        {
            base.AfterClone(source);
            TaskItem src = (TaskItem)source;
            m_Dependencies.SetOwner(this);
            m_Resources.SetOwner(this);
            connectedcomponent_index = src.connectedcomponent_index;
            topo_index = src.topo_index;
            cpm_ES = src.cpm_ES;
            cpm_LE = src.cpm_LE;
            m_IsCritical = src.m_IsCritical;
            m_Slack = src.m_Slack;
        }
    }
}
