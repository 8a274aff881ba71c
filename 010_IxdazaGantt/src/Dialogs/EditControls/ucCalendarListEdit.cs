/*
 * Lets the user add, edit and delete calendars on clones of the chart's calendars, so the chart's
 * CalendarList is written only in SaveValues. InitData fills m_Working with clones and hands that
 * same list to the tree view, which shows it and reports selection changes and double-clicks back.
 * New, edit and delete change m_Working in place, set m_Modified, and rebuild the tree with Fill.
 * SaveValues matches the working copies to the chart's calendars by Key. It assigns into calendars
 * the chart already has, adds clones of new ones, and removes chart calendars whose key is gone,
 * except the default calendar.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Ixdaza.Gantt.Calendars;
using Ixdaza.Gantt.Calendars.Dialogs;
using Ixdaza.Gantt.Interfaces;

namespace Ixdaza.Gantt.Dialogs.EditControls
{
    /// <summary>
    /// Page editing the chart's calendar list: add, edit and delete calendars on working copies
    /// that SaveValues writes back to the chart.
    /// </summary>
    public class ucCalendarListEdit : UserControl, IItemEditControl
    {
        public ucCalendarListTreeView ucCalendarListTreeView1;
        private readonly Button cmdNew = new Button();
        private readonly Button cmdEdit = new Button();
        private readonly Button cmdDelete = new Button();
        private Gantt m_GanttControl;
        /// <summary>
        /// The tree view holds a reference to this same list, so adding to or removing from it and
        /// then calling Fill is enough to show the change.
        /// </summary>
        private readonly List<Calendar> m_Working = new List<Calendar>();
        private bool m_Modified;

        public ucCalendarListEdit()
        {
            ucCalendarListTreeView1 = new ucCalendarListTreeView();
            ucCalendarListTreeView1.Dock = DockStyle.Fill;
            ucCalendarListTreeView1.SelectedCalendarChanged += (s, e) => EnableButtons();
            ucCalendarListTreeView1.CalendarDoubleClick += (s, e) => EditSelected();

            FlowLayoutPanel buttons = new FlowLayoutPanel();
            buttons.Dock = DockStyle.Bottom;
            buttons.AutoSize = true;
            cmdNew.Text = Properties.Resources.ButtonNew;
            cmdEdit.Text = Properties.Resources.ButtonEdit;
            cmdDelete.Text = Properties.Resources.ButtonRemove;
            cmdNew.Click += (s, e) => NewCalendar();
            cmdEdit.Click += (s, e) => EditSelected();
            cmdDelete.Click += (s, e) => DeleteSelected();
            buttons.Controls.AddRange(new Control[] { cmdNew, cmdEdit, cmdDelete });

            Controls.Add(ucCalendarListTreeView1);
            Controls.Add(buttons);
            // Docking is laid out from the back of the z-order, so the bottom button panel takes
            // its space first and the Fill-docked tree gets what is left.
            ucCalendarListTreeView1.BringToFront();
        }

        /// <summary>
        /// Takes working copies of the chart's calendars and shows them.
        /// </summary>
        public void InitData(Gantt ganttControl, BaseItemText item)
        {
            m_GanttControl = ganttControl;
            m_Working.Clear();
            if (ganttControl != null)
            {
                foreach (Calendar c in ganttControl.CalendarList)
                {
                    // Clones keep the chart untouched when the dialog is cancelled.
                    m_Working.Add((Calendar)c.Clone());
                }
            }
            ucCalendarListTreeView1.CalendarList = m_Working;
            // The tree finds the node by Key, so the chart's calendar passed in selects its clone.
            if (item is Calendar) ucCalendarListTreeView1.SelectedCalendar = (Calendar)item;
            m_Modified = false;
            EnableButtons();
        }

        private void EnableButtons()
        {
            Calendar c = ucCalendarListTreeView1.SelectedCalendar;
            // Without a chart, editing counts as allowed.
            bool editable = m_GanttControl == null || m_GanttControl.AllowEdit;
            cmdNew.Enabled = editable;
            cmdEdit.Enabled = editable && c != null;
            cmdDelete.Enabled = editable && c != null && !c.IsDefaultCalendar;
        }

        private void NewCalendar()
        {
            Calendar c = new Calendar(Properties.Resources.NewCalendarName);
            c.GanttControl = m_GanttControl;
            Calendar parent = ucCalendarListTreeView1.SelectedCalendar;
            c.InheritedCalendarKey = parent == null ? Guid.Empty.ToString() : parent.Key;
            using (CalendarEditDialog dlg = new CalendarEditDialog(c, m_Working))
            {
                // On cancel the new calendar is dropped and never enters m_Working.
                if (dlg.ShowDialog(this) != DialogResult.OK) return;
            }
            m_Working.Add(c);
            m_Modified = true;
            // Fill(c) rebuilds the tree and selects the new calendar by its key.
            ucCalendarListTreeView1.Fill(c);
        }

        private void EditSelected()
        {
            Calendar c = ucCalendarListTreeView1.SelectedCalendar;
            // Double-click reaches here without the Edit button, so the button's enable rules are
            // checked again.
            if (c == null || (m_GanttControl != null && !m_GanttControl.AllowEdit)) return;
            // The dialog edits the working clone itself, so nothing needs copying back on OK.
            using (CalendarEditDialog dlg = new CalendarEditDialog(c, m_Working))
            {
                if (dlg.ShowDialog(this) != DialogResult.OK) return;
            }
            m_Modified = true;
            ucCalendarListTreeView1.Fill(c);
        }

        private void DeleteSelected()
        {
            Calendar c = ucCalendarListTreeView1.SelectedCalendar;
            // Repeats the Delete button's rule that the default calendar stays.
            if (c == null || c.IsDefaultCalendar) return;
            // Calendars inheriting from the deleted one inherit from its parent instead.
            foreach (Calendar other in m_Working)
            {
                // Example: with A ← B ← C, deleting B leaves C inheriting from A.
                if (other.InheritedCalendarKey == c.Key) other.InheritedCalendarKey = c.InheritedCalendarKey;
            }
            m_Working.Remove(c);
            m_Modified = true;
            // Fill(null) selects the first root node, if there is one.
            ucCalendarListTreeView1.Fill(null);
        }

        /// <summary>
        /// Writes the working copies into the chart's calendar list: changed calendars are
        /// updated, new ones added, deleted ones removed (never the default calendar).
        /// </summary>
        public bool SaveValues(bool FinalSave)
        {
            // Without a chart there is nothing to write to, and the save counts as successful.
            if (m_GanttControl == null) return true;
            CalendarCollection list = m_GanttControl.CalendarList;
            HashSet<string> keep = new HashSet<string>();
            foreach (Calendar c in m_Working)
            {
                keep.Add(c.Key);
                Calendar real = list.FindItemByKey(c.Key);
                if (real == null)
                {
                    // A further clone is added so the chart never shares an object with this
                    // page's working list.
                    Calendar copy = (Calendar)c.Clone();
                    list.Add(copy);
                }
                else
                {
                    // Assign copies the values into the chart's existing instance, so that object
                    // stays in the list.
                    real.Assign(c);
                }
            }
            // The loop enumerates a copy because removing from the list while enumerating it would
            // fail.
            foreach (Calendar real in new List<Calendar>(list))
            {
                if (!keep.Contains(real.Key) && !real.IsDefaultCalendar) list.Remove(real);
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
