/*
 * Shows the attached debugger's breakpoints in a checked list view, sorted by file path and then
 * by line number. User actions become calls on the debugger or events. Each list item carries its
 * Breakpoint in Tag, and every handler reads it back from there. Setting Debugger rebuilds the
 * list. A deletion goes through the debugger's breakpoint collection, rebuilds the list and then
 * raises BreakpointDeleted. The updating flag stops check changes made while the list is rebuilt
 * from being taken as user toggles.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace Veldevik.Scripter.Debugger.UI
{
    /// <summary>
    /// A control listing the debugger's breakpoints: a tick switches one on or off, a double click
    /// asks to show it, Delete removes it.
    /// </summary>
    [ToolboxItem(true)]
    public class Breakpoints : UserControl
    {
        private readonly ListView breakpointsListView;
        private readonly ContextMenuStrip breakpointsContextMenu;
        private readonly ToolStripMenuItem cmiDelete;
        private readonly ToolStripMenuItem cmiDeleteAll;
        private IScriptDebuggerBase debugger;
        /// <summary>
        /// True only inside UpdateList; while it is set, the ItemChecked handler ignores check
        /// changes, so building items with Checked set never writes back to a breakpoint or raises
        /// BreakpointStateChanged.
        /// </summary>
        private bool updating;

        public Breakpoints()
        {
            breakpointsListView = new ListView
            {
                Dock = DockStyle.Fill,
                View = View.Details,
                CheckBoxes = true,
                FullRowSelect = true,
                HideSelection = false,
                MultiSelect = false,
            };
            breakpointsListView.Columns.Add("File", 300);
            breakpointsListView.Columns.Add("Line", 60);
            breakpointsListView.ItemChecked += BreakpointsListView_ItemChecked;
            // Double click and Return both go through OnBreakpointClick, which does nothing when
            // no row is selected.
            breakpointsListView.DoubleClick += (o, e) => OnBreakpointClick(SelectedBreakpoint);
            breakpointsListView.KeyDown += BreakpointsListView_KeyDown;

            cmiDelete = new ToolStripMenuItem("Delete", null, (o, e) => DeleteBreakpoint(SelectedBreakpoint));
            cmiDeleteAll = new ToolStripMenuItem("Delete All", null, (o, e) => DeleteAllBreakpoints());
            breakpointsContextMenu = new ContextMenuStrip();
            breakpointsContextMenu.Items.AddRange(new ToolStripItem[] { cmiDelete, cmiDeleteAll });
            // Menu items are re-enabled each time the menu opens: Delete needs a selected row, and
            // Delete All needs at least one row.
            breakpointsContextMenu.Opening += (o, e) =>
            {
                cmiDelete.Enabled = SelectedBreakpoint != null;
                cmiDeleteAll.Enabled = breakpointsListView.Items.Count > 0;
            };
            breakpointsListView.ContextMenuStrip = breakpointsContextMenu;
            Controls.Add(breakpointsListView);
        }

        /// <summary>
        /// Occurs when a breakpoint is double-clicked.
        /// </summary>
        public event EventHandler<BreakpointClickEventArgs> BreakpointClick;

        /// <summary>
        /// Occurs when a breakpoint was removed here.
        /// </summary>
        public event EventHandler<BreakpointChangedEventArgs> BreakpointDeleted;

        /// <summary>
        /// Occurs when a breakpoint was switched on or off here.
        /// </summary>
        public event EventHandler<BreakpointChangedEventArgs> BreakpointStateChanged;

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public IScriptDebuggerBase Debugger
        {
            get { return debugger; }
            // Every assignment rebuilds the list, even of the same debugger or null; this control
            // subscribes to nothing on the debugger, so its list changes only through UpdateList.
            set
            {
                debugger = value;
                UpdateList();
            }
        }

        /// <summary>
        /// Gets the selected breakpoint, or null.
        /// </summary>
        public Breakpoint SelectedBreakpoint =>
            breakpointsListView.SelectedItems.Count == 0 ? null : breakpointsListView.SelectedItems[0].Tag as Breakpoint;

        /// <summary>
        /// Lists the debugger's breakpoints anew.
        /// </summary>
        public void UpdateList()
        {
            updating = true;
            breakpointsListView.BeginUpdate();
            try
            {
                // The list is cleared before the null check, so a null debugger leaves it empty;
                // the finally block still ends the update and clears the flag on that early
                // return.
                breakpointsListView.Items.Clear();
                if (debugger == null)
                    return;
                // Rows follow full path order, but the first column shows only the file name and
                // the tooltip shows the full path, so two files of the same name in different
                // folders are told apart by the tooltip.
                foreach (var breakpoint in debugger.Breakpoints.Breakpoints.OrderBy(b => b.FilePath).ThenBy(b => b.LineNumber))
                {
                    var item = new ListViewItem(Path.GetFileName(breakpoint.FilePath))
                    {
                        Tag = breakpoint,
                        Checked = breakpoint.Enabled,
                        ToolTipText = breakpoint.FilePath,
                    };
                    item.SubItems.Add(breakpoint.LineNumber.ToString());
                    breakpointsListView.Items.Add(item);
                }
            }
            finally
            {
                breakpointsListView.EndUpdate();
                updating = false;
            }
        }

        private void BreakpointsListView_ItemChecked(object sender, ItemCheckedEventArgs e)
        {
            var breakpoint = e.Item.Tag as Breakpoint;
            // Skips changes made during a rebuild, rows without a breakpoint, and checks that
            // already match the breakpoint's state, so the event is raised only for a real change
            // by the user.
            if (updating || breakpoint == null || breakpoint.Enabled == e.Item.Checked)
                return;
            breakpoint.Enabled = e.Item.Checked;
            BreakpointStateChanged?.Invoke(this, new BreakpointChangedEventArgs { Breakpoint = breakpoint });
        }

        private void BreakpointsListView_KeyDown(object sender, KeyEventArgs e)
        {
            // Delete removes the selected breakpoint and Return acts like a double click; other
            // keys are left to the list view.
            if (e.KeyCode == Keys.Delete)
                DeleteBreakpoint(SelectedBreakpoint);
            else if (e.KeyCode == Keys.Return)
                OnBreakpointClick(SelectedBreakpoint);
        }

        private void OnBreakpointClick(Breakpoint breakpoint)
        {
            if (breakpoint != null)
                BreakpointClick?.Invoke(this, new BreakpointClickEventArgs { Breakpoint = breakpoint });
        }

        private void DeleteBreakpoint(Breakpoint breakpoint)
        {
            // With no selection or no debugger there is nothing to remove and no event.
            if (breakpoint == null || debugger == null)
                return;
            debugger.Breakpoints.RemoveBreakpoint(breakpoint);
            // The list is rebuilt before BreakpointDeleted is raised, so handlers already see it
            // without the removed row.
            UpdateList();
            BreakpointDeleted?.Invoke(this, new BreakpointChangedEventArgs { Breakpoint = breakpoint });
        }

        private void DeleteAllBreakpoints()
        {
            if (debugger == null)
                return;
            // Each removal goes through DeleteBreakpoint, so the list is rebuilt and
            // BreakpointDeleted is raised once for each breakpoint.
            foreach (var breakpoint in debugger.Breakpoints.Breakpoints)
                DeleteBreakpoint(breakpoint);
        }
    }
}
