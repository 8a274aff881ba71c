/*
 * Holds a serializable snapshot of a Gantt chart's view state: the visible start and end dates,
 * the vertical scroll position, the view mode, the time granularity, the last selected item's key
 * and a modified flag. GetObjectData writes each field under a fixed key, and the serialization
 * constructor reads the same keys back, so the two must stay in step. The memento class copies a
 * proxy by running both in sequence. The property setters only store values and never raise the
 * Modified flag themselves.
 */
using System;

namespace Ixdaza.Gantt
{
    [Serializable]
    class GanttHistoryProxy : System.Runtime.Serialization.ISerializable
    {
        // Fields  ------------------------
        private bool m_Modified = false;
        /// <summary>
        /// Start defaults to the latest possible date and end to the earliest, so a new proxy
        /// describes an empty range whose end lies before its start.
        /// </summary>
        private DateTime m_StartDate = DateTime.MaxValue;
        private DateTime m_EndDate = DateTime.MinValue;
        private String m_LastSelectedItemKey = null;
        private Gantt.ViewModes m_ViewMode;
        private int m_ScrollYValue = 0;
        private Granularities m_Granularity = Granularities.Day;


        public GanttHistoryProxy() { }
        /// <summary>
        /// This is the deserialization constructor, and every key read here must have been written
        /// by GetObjectData, or SerializationInfo throws for the missing name.
        /// </summary>
        public GanttHistoryProxy(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            if (info == null) throw new System.ArgumentNullException("info");

            this.m_StartDate = info.GetDateTime("StartDate");
            this.m_EndDate = info.GetDateTime("EndDate");
            this.m_ScrollYValue = info.GetInt32("ScrollYValue");
            // Enums are read through GetValue with their type and cast back, which matches how
            // GetObjectData adds them.
            this.m_ViewMode = (Gantt.ViewModes)info.GetValue("ViewMode", typeof(Gantt.ViewModes));
            this.m_Granularity = (Granularities)info.GetValue("Granularity", typeof(Granularities));
            this.m_LastSelectedItemKey = info.GetString("LastSelectedItemKey");
            this.m_Modified = info.GetBoolean("Modified");

        }

        /// <summary>
        /// The link demand attribute sits before the region directive but still applies to the next
        /// member, GetObjectData.
        /// </summary>
        [System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.LinkDemand, Flags =System.Security.Permissions.SecurityPermissionFlag.SerializationFormatter)]
        #region ISerializable Members

        public virtual void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            if (info == null) throw new System.ArgumentNullException("info");

            info.AddValue("StartDate", this.m_StartDate);
            info.AddValue("EndDate", this.m_EndDate);
            info.AddValue("ScrollYValue", this.m_ScrollYValue);
            info.AddValue("ViewMode", this.m_ViewMode, typeof(Gantt.ViewModes));
            info.AddValue("Granularity", this.m_Granularity, typeof(Granularities));
            // A null key is stored as null and comes back as null through GetString.
            info.AddValue("LastSelectedItemKey", this.m_LastSelectedItemKey);
            info.AddValue("Modified", this.m_Modified);

        }

        #endregion
        #region Properties -------------------

        /// <summary>
        /// This is a plain flag: it is serialized with the other fields, but nothing in this class
        /// sets it.
        /// </summary>
        public bool Modified
        {
            get { return m_Modified; }
            set { m_Modified = value; }
        }

        public string LastSelectedItemKey
        {
            get { return m_LastSelectedItemKey; }
            set
            {
                if (m_LastSelectedItemKey != value)
                {
                    m_LastSelectedItemKey = value;
                }
            }
        }

        public DateTime StartDate
        {
            get { return m_StartDate; }
            set
            {
                if (m_StartDate != value)
                {
                    m_StartDate = value;
                }
            }
        }

        public DateTime EndDate
        {
            get { return m_EndDate; }
            set
            {
                if (m_EndDate != value)
                {
                    m_EndDate = value;
                }
            }
        }

        public Gantt.ViewModes ViewMode
        {
            get { return m_ViewMode; }
            set
            {
                if (m_ViewMode != value)
                {
                    m_ViewMode = value;
                }
            }
        }

        public int ScrollYValue
        {
            get { return m_ScrollYValue; }
            set
            {
                if (m_ScrollYValue != value)
                {
                    m_ScrollYValue = value;
                }
            }
        }

        public Granularities Granularity
        {
            get { return m_Granularity; }
            set
            {
                if (m_Granularity != value)
                {
                    m_Granularity = value;
                }
            }
        }

        #endregion

    }
}
