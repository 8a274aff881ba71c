using System;

namespace Ixdaza.Gantt.Dialogs.Controls
{
    /// <summary>
    /// Entry of a bound combo box: the shown text (StringValue) and the value behind it
    /// (Object). The property names are the DisplayMember and ValueMember used for binding.
    /// </summary>
    public class ComboPair
    {
        private readonly string m_StringValue;
        private readonly object m_Object;

        public ComboPair(string stringValue, object value)
        {
            m_StringValue = stringValue ?? "";
            m_Object = value;
        }

        public string StringValue
        {
            get { return m_StringValue; }
        }

        public object Object
        {
            get { return m_Object; }
        }

        public override string ToString()
        {
            return m_StringValue;
        }
    }
}
