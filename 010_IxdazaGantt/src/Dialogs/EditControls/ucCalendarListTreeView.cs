/*
 * Shows calendars as a tree by matching each calendar's InheritedCalendarKey to another calendar's
 * Key, and relays tree selection and double-click as its own events. The calendars come from
 * CalendarList when it is set, otherwise from the chart given to InitData, otherwise from an empty
 * list. Fill rebuilds the whole tree on each call and restores the selection by Key, so a
 * selection survives rebuilds and can name a clone by the original's key. Editing, saving and the
 * modified state are no-ops here, because the control only displays and selects.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Ixdaza.Gantt.Calendars;
using Ixdaza.Gantt.Interfaces;

namespace Ixdaza.Gantt.Dialogs.EditControls
{
    /// <summary>
    /// Shows calendars as a tree: each calendar under the calendar it inherits from.
    /// </summary>
    public class ucCalendarListTreeView : UserControl, IItemEditControl
    {
        private readonly TreeView m_Tree = new TreeView();
        private Gantt m_GanttControl;
        private IList<Calendar> m_CalendarList;

        public event EventHandler SelectedCalendarChanged;
        public event EventHandler CalendarDoubleClick;

        public ucCalendarListTreeView()
        {
            m_Tree.Dock = DockStyle.Fill;
            // Keeps the selected node highlighted while focus is on another control.
            m_Tree.HideSelection = false;
            // AfterSelect also fires when Fill sets SelectedNode, so listeners update after every
            // rebuild.
            m_Tree.AfterSelect += (s, e) => { if (SelectedCalendarChanged != null) SelectedCalendarChanged(this, EventArgs.Empty); };
            m_Tree.NodeMouseDoubleClick += (s, e) => { if (CalendarDoubleClick != null) CalendarDoubleClick(this, EventArgs.Empty); };
            Controls.Add(m_Tree);
        }

        /// <summary>
        /// The calendars shown; when null the chart's calendar list is shown.
        /// </summary>
        public IList<Calendar> CalendarList
        {
            get { return m_CalendarList; }
            set
            {
                m_CalendarList = value;
                // The old selection is carried into the new list by key.
                Fill(SelectedCalendar);
            }
        }

        public Calendar SelectedCalendar
        {
            get { return m_Tree.SelectedNode == null ? null : m_Tree.SelectedNode.Tag as Calendar; }
            set
            {
                // An unknown or null calendar leaves the current selection unchanged.
                TreeNode node = value == null ? null : FindNode(m_Tree.Nodes, value.Key);
                if (node != null) m_Tree.SelectedNode = node;
            }
        }

        private IList<Calendar> Shown
        {
            get
            {
                if (m_CalendarList != null) return m_CalendarList;
                if (m_GanttControl != null && m_GanttControl.CalendarList != null) return m_GanttControl.CalendarList;
                // An empty list makes Fill show an empty tree.
                return new List<Calendar>();
            }
        }

        public void InitData(Gantt ganttControl, BaseItemText item)
        {
            m_GanttControl = ganttControl;
            Fill(item as Calendar);
        }

        /// <summary>
        /// Fills the tree again, keeping or setting the selection.
        /// </summary>
        public void Fill(Calendar select)
        {
            string selectKey = select == null ? null : select.Key;
            // Suspends redrawing while the nodes are rebuilt.
            m_Tree.BeginUpdate();
            m_Tree.Nodes.Clear();
            IList<Calendar> list = Shown;
            HashSet<string> keys = new HashSet<string>();
            foreach (Calendar c in list) keys.Add(c.Key);
            HashSet<string> added = new HashSet<string>();
            // roots: calendars inheriting from nothing (or from a calendar not in the list)
            foreach (Calendar c in list)
            {
                // Example: a calendar whose parent key is null, not in the list, or its own key
                // becomes a root.
                if (c.InheritedCalendarKey == null || !keys.Contains(c.InheritedCalendarKey) || c.InheritedCalendarKey == c.Key)
                {
                    AddNode(m_Tree.Nodes, c, list, added);
                }
            }
            // calendars left over sit in an inheritance cycle; they are shown at the top level
            foreach (Calendar c in list)
            {
                // Example: if A inherits from B and B from A, neither is a root; A is added here
                // with B below it, and B is then skipped as already added.
                if (!added.Contains(c.Key)) AddNode(m_Tree.Nodes, c, list, added);
            }
            m_Tree.ExpandAll();
            m_Tree.EndUpdate();
            TreeNode node = selectKey == null ? null : FindNode(m_Tree.Nodes, selectKey);
            // Falls back to the first root when there is no key or the key is no longer shown.
            if (node == null && m_Tree.Nodes.Count > 0) node = m_Tree.Nodes[0];
            m_Tree.SelectedNode = node;
        }

        private static void AddNode(TreeNodeCollection nodes, Calendar c, IList<Calendar> list, HashSet<string> added)
        {
            // Each key is shown only once, which stops cycles and also hides later calendars that
            // share a key.
            if (!added.Add(c.Key)) return;
            TreeNode node = new TreeNode(c.Text + (c.IsResourceCalendar ? " (R)" : ""));
            node.Tag = c;
            nodes.Add(node);
            foreach (Calendar child in list)
            {
                // A calendar that inherits from itself is already a root and is not nested under
                // itself.
                if (child.InheritedCalendarKey == c.Key && child.Key != c.Key) AddNode(node.Nodes, child, list, added);
            }
        }

        private static TreeNode FindNode(TreeNodeCollection nodes, string key)
        {
            foreach (TreeNode n in nodes)
            {
                Calendar c = n.Tag as Calendar;
                // Depth-first search; the first node with the key wins.
                if (c != null && c.Key == key) return n;
                TreeNode found = FindNode(n.Nodes, key);
                if (found != null) return found;
            }
            return null;
        }

        /// <summary>
        /// Nothing is edited here, so saving always succeeds.
        /// </summary>
        public bool SaveValues(bool FinalSave)
        {
            return true;
        }

        public bool Modified
        {
            get { return false; }
        }

        public void ResetModified()
        {
        }
    }
}
