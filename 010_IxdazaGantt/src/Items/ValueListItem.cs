using System;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// An entry of the value list of a data grid column: the text shown in the drop-down and the
    /// value written to the item.
    /// </summary>
    [Serializable]
    public class ValueListItem
    {
        private string m_Text;
        private object m_Value;

        public ValueListItem(string text)
            : this(text, text)
        {
        }

        public ValueListItem(string text, object value)
        {
            m_Text = text ?? "";
            m_Value = value;
        }

        public string Text
        {
            get { return m_Text; }
            set { m_Text = value ?? ""; }
        }

        public object Value
        {
            get { return m_Value; }
            set { m_Value = value; }
        }

        public override string ToString()
        {
            return m_Text;
        }
    }
}
