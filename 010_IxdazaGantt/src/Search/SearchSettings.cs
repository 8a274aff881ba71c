using System;
using System.Collections.Generic;
using System.Globalization;

namespace Ixdaza.Gantt.Search
{
    /// <summary>
    /// What the chart's search looks for and where it continues: the text, the fields searched
    /// (name, description, user properties), case and whole-word matching, and the row of the
    /// last hit.
    /// </summary>
    public class SearchSettings
    {
        private string m_SearchString = "";
        private bool m_SearchInName = true;
        private bool m_SearchInDescription = true;
        private bool m_SearchInProperties = false;
        private bool m_MatchCase = false;
        private bool m_WholeWord = false;
        private List<string> m_SearchInPropertiesFilterKeys = new List<string>();
        private int m_LastRowIndex = -1;

        public string SearchString
        {
            get { return m_SearchString; }
            set { m_SearchString = value ?? ""; }
        }

        public bool SearchInName
        {
            get { return m_SearchInName; }
            set { m_SearchInName = value; }
        }

        public bool SearchInDescription
        {
            get { return m_SearchInDescription; }
            set { m_SearchInDescription = value; }
        }

        public bool SearchInProperties
        {
            get { return m_SearchInProperties; }
            set { m_SearchInProperties = value; }
        }

        /// <summary>
        /// Property keys searched; empty means every property.
        /// </summary>
        public List<string> SearchInPropertiesFilterKeys
        {
            get { return m_SearchInPropertiesFilterKeys; }
        }

        public bool MatchCase
        {
            get { return m_MatchCase; }
            set { m_MatchCase = value; }
        }

        public bool WholeWord
        {
            get { return m_WholeWord; }
            set { m_WholeWord = value; }
        }

        /// <summary>
        /// Row of the last hit; the next search starts after it. -1 starts at the top.
        /// </summary>
        public int LastRowIndex
        {
            get { return m_LastRowIndex; }
            set { m_LastRowIndex = value; }
        }

        public void ResetLastRowIndex()
        {
            m_LastRowIndex = -1;
        }

        /// <summary>
        /// Back to the start: no search text, search from the top, default fields.
        /// </summary>
        public void Reset()
        {
            m_SearchString = "";
            m_LastRowIndex = -1;
            m_SearchInName = true;
            m_SearchInDescription = true;
            m_SearchInProperties = false;
            m_MatchCase = false;
            m_WholeWord = false;
            m_SearchInPropertiesFilterKeys.Clear();
        }

        /// <summary>
        /// True when text contains the search text under the current options.
        /// </summary>
        public bool CheckString(string text)
        {
            if (string.IsNullOrEmpty(text) || string.IsNullOrEmpty(m_SearchString)) return false;
            CompareOptions options = m_MatchCase ? CompareOptions.None : CompareOptions.IgnoreCase;
            CompareInfo ci = CultureInfo.CurrentCulture.CompareInfo;
            int start = 0;
            while (start <= text.Length - m_SearchString.Length)
            {
                int pos = ci.IndexOf(text, m_SearchString, start, options);
                if (pos < 0) return false;
                if (!m_WholeWord) return true;
                int end = pos + m_SearchString.Length;
                bool leftOk = pos == 0 || !char.IsLetterOrDigit(text[pos - 1]);
                bool rightOk = end >= text.Length || !char.IsLetterOrDigit(text[end]);
                if (leftOk && rightOk) return true;
                start = pos + 1;
            }
            return false;
        }
    }
}
