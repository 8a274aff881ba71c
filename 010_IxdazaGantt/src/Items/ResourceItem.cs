using System;
using System.ComponentModel;
using Ixdaza.Gantt.Calendars;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// A resource (person, machine...) tasks are assigned to: role, hourly cost, calendar and
    /// skills. In the resource view its row holds the load bar and the bars of its tasks, which
    /// the chart adds as its children.
    /// </summary>
    [Serializable]
    public class ResourceItem : GroupItem
    {
        private string m_Role = "";
        private double m_CostPerHour;
        private string m_CalendarKey;
        private TaskCalendarCombinationModes m_TaskCalendarCombinationMode = TaskCalendarCombinationModes.Intersection;
        private SkillItemList m_Skills = new SkillItemList();
        private double m_MaxUnits = 1.0;

        [NonSerialized]
        private ResourceAllocationCollection m_ResourceAllocations;

        public ResourceItem()
            : base()
        {
            m_Skills.SetOwner(this);
        }

        public ResourceItem(string text)
            : this()
        {
            Text = text;
        }

        public override GanttItemType ItemType
        {
            get { return GanttItemType.ResourceItem; }
        }

        public string Role
        {
            get { return m_Role; }
            set
            {
                if (value == null) value = "";
                if (m_Role != value)
                {
                    m_Role = value;
                    OnChanged();
                }
            }
        }

        public double CostPerHour
        {
            get { return m_CostPerHour; }
            set
            {
                if (m_CostPerHour != value)
                {
                    m_CostPerHour = value;
                    OnChanged();
                }
            }
        }

        /// <summary>
        /// Units the resource can give at the same time (1 = one full-time resource).
        /// </summary>
        public double MaxUnits
        {
            get { return m_MaxUnits; }
            set
            {
                if (value <= 0 || double.IsNaN(value)) value = 1.0;
                if (m_MaxUnits != value)
                {
                    m_MaxUnits = value;
                    OnChanged();
                }
            }
        }

        /// <summary>
        /// Key of the resource's own calendar, or null for the chart's default calendar.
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
        /// The calendar the resource works by: its own, else the chart's default calendar,
        /// else the standard calendar.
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
        /// How the resource's calendar and a task's calendar combine into the working time of
        /// the resource on that task.
        /// </summary>
        public TaskCalendarCombinationModes TaskCalendarCombinationMode
        {
            get { return m_TaskCalendarCombinationMode; }
            set
            {
                if (m_TaskCalendarCombinationMode != value)
                {
                    m_TaskCalendarCombinationMode = value;
                    OnChanged();
                }
            }
        }

        /// <summary>
        /// The skills of the resource (taken from the chart's skill list).
        /// </summary>
        [Browsable(false)]
        public SkillItemList Skills
        {
            get
            {
                if (m_Skills == null) m_Skills = new SkillItemList();
                m_Skills.SetOwner(this);
                return m_Skills;
            }
        }

        /// <summary>
        /// The task allocations of the resource, built by Gantt.UpdateResourceAllocations.
        /// </summary>
        [Browsable(false)]
        public ResourceAllocationCollection ResourceAllocations
        {
            get
            {
                if (m_ResourceAllocations == null) m_ResourceAllocations = new ResourceAllocationCollection(this);
                return m_ResourceAllocations;
            }
        }

        /// <summary>
        /// The tasks of the chart assigned to this resource.
        /// </summary>
        public System.Collections.Generic.List<TaskItem> GetAssignedTasks()
        {
            System.Collections.Generic.List<TaskItem> result = new System.Collections.Generic.List<TaskItem>();
            if (GanttControl == null || GanttControl.Tasks == null) return result;
            foreach (TaskItem t in GanttControl.Tasks)
            {
                if (t.Resources.FindRelation(this) != null) result.Add(t);
            }
            return result;
        }

        /// <summary>
        /// Resource dates are set by the chart from the tasks; a move does not move its bars.
        /// </summary>
        protected override void ApplyEdit(bool KeepDuration, TaskShiftModes ShiftMode)
        {
            OnChanged();
        }

        public override void RecalculateDates()
        {
            // The dates of a resource come from its allocations (Gantt.CreateResourceBars).
        }

        protected override BarFormatStyle CreateDefaultFormatStyle()
        {
            Gantt gantt = GanttControl;
            if (gantt != null && gantt.ResourceBarStyle != null)
            {
                return (BarFormatStyle)gantt.ResourceBarStyle.Clone();
            }
            return new BarFormatStyle();
        }

        internal override void FinalizeDeSerialization(Gantt ganttControl)
        {
            base.FinalizeDeSerialization(ganttControl);
            m_ResourceAllocations = null;
            if (m_Skills == null) m_Skills = new SkillItemList();
            m_Skills.SetOwner(this);
        }

        protected override void AfterClone(BaseItem source)
        {
            base.AfterClone(source);
            m_ResourceAllocations = null;
            if (m_Skills != null) m_Skills.SetOwner(this);
        }
    }
}
