/*
 * Holds two edit pages. Both fill from the item in InitData, set m_Modified only on user changes,
 * and skip SaveValues when nothing changed. ucProperties lists an item's properties as name/value
 * rows sorted by name. On save the grid defines the result: properties missing from it are
 * removed, and new or changed values are set as strings. ucGroupChilds lists the chart's groups
 * and tasks with checks that show membership in the edited group. On save it adds or removes
 * children to match the checks, and reports an AddChild failure by returning false.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Windows.Forms;
using Ixdaza.Gantt.Interfaces;

namespace Ixdaza.Gantt.Dialogs.EditControls
{
    /// <summary>
    /// Page showing the user properties of an item (name and value) for editing; new rows add
    /// properties, emptied names remove them.
    /// </summary>
    public class ucProperties : UserControl, IItemEditControl
    {
        private readonly DataGridView m_Grid = new DataGridView();
        private BaseItemTextProperties m_Item;
        private bool m_Modified;

        public ucProperties()
        {
            m_Grid.Dock = DockStyle.Fill;
            m_Grid.AllowUserToAddRows = true;
            m_Grid.AllowUserToDeleteRows = true;
            m_Grid.RowHeadersVisible = false;
            m_Grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            m_Grid.Columns.Add("Name", Properties.Resources.ColumnPropertyName);
            m_Grid.Columns.Add("Value", Properties.Resources.ColumnPropertyValue);
            // Fires for edits in any cell, including one typed into the new-row line.
            m_Grid.CellValueChanged += (s, e) => m_Modified = true;
            m_Grid.UserDeletedRow += (s, e) => m_Modified = true;
            Controls.Add(m_Grid);
        }

        public void InitData(Gantt ganttControl, BaseItemText item)
        {
            m_Item = item as BaseItemTextProperties;
            m_Grid.Rows.Clear();
            if (m_Item != null)
            {
                List<string> keys = new List<string>(m_Item.Properties.Keys);
                keys.Sort(StringComparer.CurrentCultureIgnoreCase);
                foreach (string key in keys)
                {
                    object v = m_Item.Properties[key];
                    // Null values show as empty text; other values are formatted in the current
                    // culture.
                    m_Grid.Rows.Add(key, v == null ? "" : Convert.ToString(v, CultureInfo.CurrentCulture));
                }
            }
            // The grid is read-only only when a chart exists and forbids editing.
            m_Grid.ReadOnly = ganttControl != null && !ganttControl.AllowEdit;
            m_Modified = false;
        }

        public bool SaveValues(bool FinalSave)
        {
            // Skipping an unchanged grid keeps the properties' original value types, since saving
            // writes strings.
            if (m_Item == null || !m_Modified) return true;
            // Commits the cell still being edited so its value is read below.
            m_Grid.EndEdit();
            Dictionary<string, string> values = new Dictionary<string, string>();
            foreach (DataGridViewRow row in m_Grid.Rows)
            {
                if (row.IsNewRow) continue;
                string name = Convert.ToString(row.Cells[0].Value);
                // A row with an empty name is dropped, which removes that property below.
                if (string.IsNullOrEmpty(name)) continue;
                // With duplicate names, the last row wins.
                values[name] = Convert.ToString(row.Cells[1].Value) ?? "";
            }
            // Keys are copied first because RemoveProperty changes the collection being read.
            foreach (string key in new List<string>(m_Item.Properties.Keys))
            {
                // Renaming a row removes the old key here and adds the new one below.
                if (!values.ContainsKey(key)) m_Item.RemoveProperty(key);
            }
            foreach (KeyValuePair<string, string> p in values)
            {
                object old = m_Item.GetProperty(p.Key);
                string oldText = old == null ? "" : Convert.ToString(old, CultureInfo.CurrentCulture);
                // Example: an int property 5 shown as "5" and left as "5" is not rewritten and
                // stays an int; a null property becomes "" only if its row is kept.
                if (old != null && oldText == p.Value) continue;
                m_Item.SetProperty(p.Key, p.Value);
            }
            m_Modified = false;
            return true;
        }

        public bool Modified
        {
            get { return m_Modified; }
        }

        public void ResetModified()
        {
            m_Modified = false;
        }
    }

    /// <summary>
    /// Page listing the tasks (and groups) of a chart with a check box each: the checked ones
    /// are the children of the group being edited. SaveValues puts the group's children in line
    /// with the checks.
    /// </summary>
    public class ucGroupChilds : UserControl, IItemEditControl
    {
        private readonly CheckedListBox m_List = new CheckedListBox();
        private GroupItem m_Group;
        private bool m_Modified;
        /// <summary>
        /// Set while InitData adds pre-checked entries, so those checks do not count as user
        /// changes.
        /// </summary>
        private bool m_Filling;

        private class Entry
        {
            public GanttItem Item;

            public override string ToString()
            {
                // Groups are shown in brackets to tell them apart from tasks.
                return Item.ItemType == GanttItemType.GroupItem ? "[" + Item.Text + "]" : Item.Text;
            }
        }

        public ucGroupChilds()
        {
            m_List.Dock = DockStyle.Fill;
            m_List.CheckOnClick = true;
            m_List.IntegralHeight = false;
            m_List.ItemCheck += (s, e) => { if (!m_Filling) m_Modified = true; };
            Controls.Add(m_List);
        }

        /// <summary>
        /// Lists the chart's groups and tasks; item is the group whose children are edited.
        /// </summary>
        public void InitData(Gantt ganttControl, BaseItemText item)
        {
            m_Group = item as GroupItem;
            m_Filling = true;
            m_List.Items.Clear();
            if (ganttControl != null && m_Group != null)
            {
                foreach (GroupItem g in ganttControl.Groups)
                {
                    // A group cannot hold itself or one of its parents.
                    if (ReferenceEquals(g, m_Group) || m_Group.ContainsParentDeep(g)) continue;
                    // An entry starts checked when the group already contains that item.
                    m_List.Items.Add(new Entry { Item = g }, m_Group.ContainsChild(g));
                }
                foreach (TaskItem t in ganttControl.Tasks)
                {
                    m_List.Items.Add(new Entry { Item = t }, m_Group.ContainsChild(t));
                }
                m_List.Enabled = ganttControl.AllowEdit;
            }
            m_Filling = false;
            m_Modified = false;
        }

        public bool SaveValues(bool FinalSave)
        {
            // Without a group or a change there is nothing to write, and the save counts as
            // successful.
            if (m_Group == null || !m_Modified) return true;
            for (int i = 0; i < m_List.Items.Count; i++)
            {
                GanttItem child = ((Entry)m_List.Items[i]).Item;
                bool check = m_List.GetItemChecked(i);
                // Only entries whose check differs from current membership are touched.
                if (check && !m_Group.ContainsChild(child))
                {
                    try
                    {
                        m_Group.AddChild(child);
                    }
                    catch (InvalidOperationException ex)
                    {
                        Helpers.ErrMsgBox(ex.Message);
                        // Children changed for earlier entries stay changed, m_Modified stays set,
                        // and false keeps the dialog open.
                        return false;
                    }
                }
                else if (!check && m_Group.ContainsChild(child))
                {
                    m_Group.RemoveChild(child);
                }
            }
            m_Modified = false;
            return true;
        }

        public bool Modified
        {
            get { return m_Modified; }
        }

        public void ResetModified()
        {
            m_Modified = false;
        }
    }
}
