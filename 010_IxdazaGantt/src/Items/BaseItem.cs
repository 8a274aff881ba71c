using System;
using System.ComponentModel;
using System.IO;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// Link from an item to the collection holding it, so the collection learns of changes.
    /// </summary>
    internal interface IBaseItemContainer
    {
        void OnItemChanged(BaseItem item);
    }

    /// <summary>
    /// Root of all items: a unique key, a link to the chart, change tracking and deep cloning.
    /// The links to the chart and to the collection are not serialized; collections restore
    /// them in FinalizeDeSerialization.
    /// </summary>
    [Serializable]
    public abstract class BaseItem : ICloneable
    {
        private string m_Key;
        private object m_Tag;
        private bool m_Modified;

        [NonSerialized]
        private Gantt m_GanttControl;

        [NonSerialized]
        internal IBaseItemContainer m_Container;

        [NonSerialized]
        private int m_SuspendEventsCount;

        protected BaseItem()
        {
            m_Key = Guid.NewGuid().ToString();
        }

        /// <summary>
        /// Unique key of the item; new items get a new GUID.
        /// </summary>
        [Browsable(false)]
        public string Key
        {
            get { return m_Key; }
            set
            {
                if (m_Key != value)
                {
                    m_Key = value;
                    OnChanged();
                }
            }
        }

        /// <summary>
        /// Free value for the host program. It is serialized with the item, so it should hold a
        /// serializable value.
        /// </summary>
        [Browsable(false)]
        public object Tag
        {
            get { return m_Tag; }
            set { m_Tag = value; }
        }

        [Browsable(false)]
        public virtual Gantt GanttControl
        {
            get { return m_GanttControl; }
            set { m_GanttControl = value; }
        }

        /// <summary>
        /// True when the item changed since the last ResetModified.
        /// </summary>
        [Browsable(false)]
        public bool Modified
        {
            get { return m_Modified; }
        }

        public void SetModified()
        {
            m_Modified = true;
        }

        public virtual void ResetModified()
        {
            m_Modified = false;
        }

        /// <summary>
        /// While suspended, changes neither mark the item modified nor reach its collection.
        /// Calls nest; each needs a ResumeEvents.
        /// </summary>
        public void SuspendEvents()
        {
            m_SuspendEventsCount++;
        }

        public void ResumeEvents()
        {
            if (m_SuspendEventsCount > 0) m_SuspendEventsCount--;
        }

        [Browsable(false)]
        public bool EventsSuspended
        {
            get { return m_SuspendEventsCount > 0; }
        }

        /// <summary>
        /// Records a change: the item becomes modified and its collection is told.
        /// </summary>
        protected internal void OnChanged()
        {
            if (m_SuspendEventsCount > 0) return;
            m_Modified = true;
            if (m_Container != null) m_Container.OnItemChanged(this);
        }

        /// <summary>
        /// Deep copy with the same key. The copy is linked to the same chart but to no
        /// collection.
        /// </summary>
        public virtual object Clone()
        {
            BaseItem copy;
            using (MemoryStream ms = new MemoryStream())
            {
                BinaryFormatter bf = new BinaryFormatter();
                bf.Serialize(ms, this);
                ms.Position = 0;
                copy = (BaseItem)bf.Deserialize(ms);
            }
            copy.m_GanttControl = m_GanttControl;
            copy.m_Container = null;
            copy.m_SuspendEventsCount = 0;
            copy.AfterClone(this);
            return copy;
        }

        /// <summary>
        /// Lets a derived item copy what serialization leaves out.
        /// </summary>
        protected virtual void AfterClone(BaseItem source)
        {
        }

        /// <summary>
        /// Links the item to the chart again after deserialization. Derived items resolve their
        /// references by key here.
        /// </summary>
        internal virtual void FinalizeDeSerialization(Gantt ganttControl)
        {
            m_GanttControl = ganttControl;
        }
    }

    /// <summary>
    /// An item with a display text and a description.
    /// </summary>
    [Serializable]
    public abstract class BaseItemText : BaseItem
    {
        private string m_Text = "";
        private string m_Description = "";

        protected BaseItemText()
        {
        }

        protected BaseItemText(string text)
        {
            m_Text = text ?? "";
        }

        public virtual string Text
        {
            get { return m_Text; }
            set
            {
                if (value == null) value = "";
                if (m_Text != value)
                {
                    m_Text = value;
                    OnChanged();
                }
            }
        }

        public virtual string Description
        {
            get { return m_Description; }
            set
            {
                if (value == null) value = "";
                if (m_Description != value)
                {
                    m_Description = value;
                    OnChanged();
                }
            }
        }

        public override string ToString()
        {
            return Text;
        }
    }
}
