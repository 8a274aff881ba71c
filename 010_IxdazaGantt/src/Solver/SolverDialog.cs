/*
 * A modal dialog that edits the chart's SolverOptions through four check boxes and runs resource
 * leveling as one undoable change. The constructor lays out the controls and loads the options.
 * The Solve button writes the options back and, if the chart allows edits, levels with the layout
 * suspended. It then refreshes the resource bars, reports how many tasks moved and closes with OK.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Ixdaza.Gantt.Solver
{
    /// <summary>
    /// Lets the user set the solver options and level the resources of the chart (one undo
    /// step).
    /// </summary>
    public class SolverDialog : Form
    {
        private readonly Gantt m_GanttControl;
        private readonly CheckBox chkLevel = new CheckBox();
        private readonly CheckBox chkPriorities = new CheckBox();
        private readonly CheckBox chkKeepStarted = new CheckBox();
        private readonly CheckBox chkSelected = new CheckBox();
        private readonly Button cmdSolve = new Button();
        private readonly Button cmdClose = new Button();

        public SolverDialog(Gantt ganttControl)
        {
            m_GanttControl = ganttControl;
            Text = Properties.Resources.SolverDialogTitle;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(330, 170);
            Font = SystemFonts.IconTitleFont;

            chkLevel.Text = Properties.Resources.SolverLevelResources;
            chkLevel.SetBounds(12, 12, 306, 20);
            chkPriorities.Text = Properties.Resources.SolverUsePriorities;
            chkPriorities.SetBounds(12, 36, 306, 20);
            chkKeepStarted.Text = Properties.Resources.SolverKeepStartedTasks;
            chkKeepStarted.SetBounds(12, 60, 306, 20);
            chkSelected.Text = Properties.Resources.SolverOnlySelectedTasks;
            chkSelected.SetBounds(12, 84, 306, 20);

            cmdSolve.Text = Properties.Resources.SolverSolve;
            cmdSolve.SetBounds(160, 130, 75, 26);
            cmdSolve.Click += cmdSolve_Click;
            cmdClose.Text = Properties.Resources.ButtonClose;
            // Close only cancels; the options are written back only by Solve.
            cmdClose.DialogResult = DialogResult.Cancel;
            cmdClose.SetBounds(243, 130, 75, 26);
            Controls.AddRange(new Control[] { chkLevel, chkPriorities, chkKeepStarted, chkSelected, cmdSolve, cmdClose });
            AcceptButton = cmdSolve;
            CancelButton = cmdClose;

            // The boxes show the options instance the chart holds, which is the same one Solve
            // writes to.
            SolverOptions o = m_GanttControl.SolverOptions;
            chkLevel.Checked = o.LevelResources;
            chkPriorities.Checked = o.UsePriorities;
            chkKeepStarted.Checked = o.KeepStartedTasks;
            chkSelected.Checked = o.OnlySelectedTasks;
        }

        private void cmdSolve_Click(object sender, EventArgs e)
        {
            SolverOptions o = m_GanttControl.SolverOptions;
            o.LevelResources = chkLevel.Checked;
            o.UsePriorities = chkPriorities.Checked;
            o.KeepStartedTasks = chkKeepStarted.Checked;
            o.OnlySelectedTasks = chkSelected.Checked;
            // The options are stored before this check, so the choices stick even when the chart
            // refuses edits and nothing is solved.
            if (!m_GanttControl.AllowEdit) return;

            Helpers.CursorWait();
            int moved;
            // The undo point is set before any task moves, so one undo restores every date the run
            // changes.
            m_GanttControl.HistorySetUndoPoint();
            m_GanttControl.SuspendItemLayout();
            // The finally block resumes layout and resets the cursor even when leveling throws.
            try
            {
                moved = new ResourceLeveler(m_GanttControl, o).Solve();
                m_GanttControl.AutoMoveItems();
            }
            finally
            {
                m_GanttControl.ResumeItemLayout();
                Helpers.CursorDefault();
            }
            // Resource bars are rebuilt only in the resources view, after the layout is resumed.
            if (m_GanttControl.ViewMode == Gantt.ViewModes.Resources) m_GanttControl.CreateResourceBars();
            m_GanttControl.RaiseItemsChanged();
            Helpers.InfoMsgBox(string.Format(Properties.Resources.SolverResult, moved));
            // Setting DialogResult closes the form when it is shown with ShowDialog.
            DialogResult = DialogResult.OK;
        }
    }
}
