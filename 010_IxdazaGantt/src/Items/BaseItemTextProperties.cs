using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// An item with a text and a set of named user properties (searchable, exported, kept with
    /// the item on save and undo). Property values should be serializable.
    /// </summary>
    [Serializable]
    public abstract class BaseItemTextProperties : BaseItemText
    {
        private Dictionary<string, object> m_Properties = new Dictionary<string, object>();

        protected BaseItemTextProperties()
        {
        }

        protected BaseItemTextProperties(string text)
            : base(text)
        {
        }

        /// <summary>
        /// The named user properties of the item.
        /// </summary>
        [Browsable(false)]
        public Dictionary<string, object> Properties
        {
            get
            {
                if (m_Properties == null) m_Properties = new Dictionary<string, object>();
                return m_Properties;
            }
        }

        /// <summary>
        /// Value of a user property, or null when the item does not have it.
        /// </summary>
        public object GetProperty(string key)
        {
            object value;
            if (key != null && Properties.TryGetValue(key, out value)) return value;
            return null;
        }

        /// <summary>
        /// Sets or adds a user property.
        /// </summary>
        public void SetProperty(string key, object value)
        {
            if (key == null) throw new ArgumentNullException("key");
            object old;
            if (Properties.TryGetValue(key, out old) && Equals(old, value)) return;
            Properties[key] = value;
            OnChanged();
        }

        public bool HasProperty(string key)
        {
            return key != null && Properties.ContainsKey(key);
        }

        public void RemoveProperty(string key)
        {
            if (key != null && Properties.Remove(key)) OnChanged();
        }
    }
}
