using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// Common base of the format styles. A style reports every change through PropertyChanged,
    /// remembers its "default" values (SetDefault) so the designer writes only changed styles
    /// (IsDefault), and clones deeply without copying event subscribers.
    /// </summary>
    [Serializable]
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public abstract class StyleBase : ICloneable, IDisposable
    {
        [field: NonSerialized]
        public event PropertyChangedEventHandler PropertyChanged;

        private string m_DefaultSignature;

        /// <summary>
        /// A text made of every value of the style; two styles with equal signatures look the
        /// same.
        /// </summary>
        protected internal abstract string GetSignature();

        protected void OnPropertyChanged(string propertyName)
        {
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Relays the change of a nested style as a change of this style.
        /// </summary>
        protected void NestedStyle_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            OnPropertyChanged(e.PropertyName);
        }

        /// <summary>
        /// Takes the current values as the default values.
        /// </summary>
        public virtual void SetDefault()
        {
            m_DefaultSignature = GetSignature();
        }

        /// <summary>
        /// True when no value differs from the values taken by the last SetDefault.
        /// </summary>
        public virtual bool IsDefault()
        {
            return m_DefaultSignature != null && m_DefaultSignature == GetSignature();
        }

        /// <summary>
        /// Deep copy without event subscribers.
        /// </summary>
        public virtual object Clone()
        {
            StyleBase copy = (StyleBase)MemberwiseClone();
            copy.PropertyChanged = null;
            copy.CloneNestedStyles();
            return copy;
        }

        /// <summary>
        /// Called on a fresh memberwise copy: replaces nested styles by copies and subscribes to
        /// them.
        /// </summary>
        protected virtual void CloneNestedStyles()
        {
        }

        /// <summary>
        /// Subscribes to nested styles again after deserialization.
        /// </summary>
        protected virtual void HookNestedStyles()
        {
        }

        [OnDeserialized]
        private void OnDeserializedStyle(StreamingContext context)
        {
            HookNestedStyles();
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                PropertyChanged = null;
            }
        }

        public override string ToString()
        {
            return GetType().Name;
        }

        internal static string ColorSignature(System.Drawing.Color c)
        {
            return c.ToArgb().ToString("X8");
        }
    }
}
