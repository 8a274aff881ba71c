using System;
using System.ComponentModel;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// Project data saved with the chart: name, description, manager and company, plus the
    /// chart settings (granularity, shown date range, defaults for new tasks) so a loaded
    /// project looks as it was saved.
    /// </summary>
    [Serializable]
    public class clsProject : BaseItemTextProperties
    {
        private string m_Manager = "";
        private string m_Company = "";
        private DateTime m_CreationDate = DateTime.Now;

        // chart settings, copied by FillMemberVariables and applied by FinalizeDeSerialization
        private Granularities m_Granularity = Granularities.Day;
        private DateTime m_ViewStartDate = DateTime.MinValue;
        private DateTime m_ViewEndDate = DateTime.MinValue;
        private TaskItem.TaskTypes m_DefaultTaskType = TaskItem.TaskTypes.StaticTask;
        private TaskItem.DurationTypes m_DefaultDurationType = TaskItem.DurationTypes.FullWorkingDays;
        private int m_NewTaskCount;
        private bool m_HasChartSettings;

        [NonSerialized]
        private bool m_ProjectModified;

        public clsProject()
        {
        }

        public string Manager
        {
            get { return m_Manager; }
            set
            {
                if (value == null) value = "";
                if (m_Manager != value)
                {
                    m_Manager = value;
                    m_ProjectModified = true;
                }
            }
        }

        public string Company
        {
            get { return m_Company; }
            set
            {
                if (value == null) value = "";
                if (m_Company != value)
                {
                    m_Company = value;
                    m_ProjectModified = true;
                }
            }
        }

        public DateTime CreationDate
        {
            get { return m_CreationDate; }
            set { m_CreationDate = value; }
        }

        public override string Text
        {
            get { return base.Text; }
            set
            {
                if (base.Text != (value ?? ""))
                {
                    base.Text = value;
                    m_ProjectModified = true;
                }
            }
        }

        public override string Description
        {
            get { return base.Description; }
            set
            {
                if (base.Description != (value ?? ""))
                {
                    base.Description = value;
                    m_ProjectModified = true;
                }
            }
        }

        /// <summary>
        /// True when the project data changed since the last save.
        /// </summary>
        [Browsable(false)]
        public new bool Modified
        {
            get { return m_ProjectModified; }
            set { m_ProjectModified = value; }
        }

        /// <summary>
        /// Back to the data of a new, empty project.
        /// </summary>
        public void ResetNew()
        {
            base.Text = "";
            base.Description = "";
            m_Manager = "";
            m_Company = "";
            m_CreationDate = DateTime.Now;
            m_HasChartSettings = false;
            m_ProjectModified = false;
        }

        /// <summary>
        /// Copies the chart settings into the project before it is saved.
        /// </summary>
        public void FillMemberVariables()
        {
            Gantt gantt = GanttControl;
            if (gantt == null) return;
            m_Granularity = gantt.Granularity;
            m_ViewStartDate = gantt.StartDate;
            m_ViewEndDate = gantt.EndDate;
            m_DefaultTaskType = gantt.DefaultTaskType;
            m_DefaultDurationType = gantt.DefaultDurationType;
            m_NewTaskCount = gantt.NewTaskCount;
            m_HasChartSettings = true;
        }

        /// <summary>
        /// Links the loaded project to the chart and gives the chart the saved settings back.
        /// </summary>
        internal override void FinalizeDeSerialization(Gantt ganttControl)
        {
            base.FinalizeDeSerialization(ganttControl);
            if (ganttControl == null || !m_HasChartSettings) return;
            ganttControl.Granularity = m_Granularity;
            ganttControl.DefaultTaskType = m_DefaultTaskType;
            ganttControl.DefaultDurationType = m_DefaultDurationType;
            ganttControl.NewTaskCount = m_NewTaskCount;
            if (m_ViewStartDate != DateTime.MinValue && m_ViewEndDate > m_ViewStartDate)
            {
                ganttControl.SetStartAndEndDate(m_ViewStartDate, m_ViewEndDate);
            }
        }
    }
}
