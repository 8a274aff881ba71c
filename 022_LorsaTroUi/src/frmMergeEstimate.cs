/*
 * Lets the user pick a source estimate and, unless one was passed to the constructor, a
 * destination estimate, then shows the WBS of each in its own tree and copies data from the
 * selected source rows into the selected destination rows. Each selection change calls SetButtons,
 * which enables a copy action based on the two selected rows: both minutes, both non-minutes, or
 * both at the fixed index with Hat on in both estimates. For two non-minute branches,
 * GetMatchedTasks pairs the minute rows beneath them, and those pairs are both highlighted and
 * copied. Estimates opened here are closed on reload and when the form closes, and a destination
 * that is not fixed is saved after every copy.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using LorsaTro.Common;
using QDAPI;
using QDAPI.EstimateData;

namespace LorsaTro.Ui
{
    public partial class frmMergeEstimate : Form
    {
        /// <summary>
        /// Opens the form with no fixed destination, so the user is asked for both files.
        /// </summary>
        public frmMergeEstimate(QDAPI.Common myApi) : this(myApi, null)
        {
            
        }

        /// <summary>
        /// A non-null destEstimate fixes the destination: its tree is loaded at once, the select
        /// button then asks only for a source file, and this form never closes or saves that
        /// estimate.
        /// </summary>
        public frmMergeEstimate(QDAPI.Common myApi, QDAPI.Estimate destEstimate)
        {
            InitializeComponent();

            _myApi = myApi;

            // All actions start disabled until SetButtons sees two suitable selections.
            btnCopyOverheadMinute.Enabled = false;
            btnCopyMinutes.Enabled = false;
            btnCopyMatchingTasks.Enabled = false;
            groupBox1.Enabled = false;
            rbWbsItemAndDesc.Checked = true;
            // Keeps the selected node visible in each tree while focus is elsewhere, since both
            // selections drive the buttons.
            twSource.HideSelection = false;
            twDest.HideSelection = false;

            _destEstimate = destEstimate;
            _isDestEstimateFixed = _destEstimate != null;
            if (_isDestEstimateFixed)
            {
                InitControls(_destEstimate, twDest, lblDest, _destEstimate.RealName);
            }

        }

        /// <summary>
        /// Shared state: the two open estimates, whether the destination belongs to the caller, a
        /// guard that mutes tree events during a reload, whether any nodes are currently
        /// highlighted, and whether Hat is on in both estimates.
        /// </summary>
        private readonly QDAPI.Common _myApi;
        private Estimate _sourceEstimate;
        private Estimate _destEstimate;
        private bool _isDestEstimateFixed = false;
        /// <summary>
        /// Set while the trees are reloading, so twSourceOrDest_AfterSelect does nothing until the
        /// reload is finished.
        /// </summary>
        private bool _treeViewInProgress;
        /// <summary>
        /// True only while matched nodes are colored, so ClearColors walks the trees only when
        /// there is something to reset.
        /// </summary>
        private bool _aTaskIsMatched = false;
        private bool _isHATActivated = false;

        private static readonly Color SearchCellColor = Color.FromArgb(255, 210, 0);

        /// <summary>
        /// Null when no node is selected or when the node's Tag is not a BoQRow.
        /// </summary>
        private BoQRow SelectedSourceBoqRow => twSource.SelectedNode?.Tag as BoQRow;
        private BoQRow SelectedDestBoqRow => twDest.SelectedNode?.Tag as BoQRow;


        /// <summary>
        /// Compares the child index with the first three characters per level of the parent index.
        /// For example, if GetTaskLevel returns 2, the first 6 characters must match. A row also
        /// counts as its own child.
        /// </summary>
        private bool IsChildOf(string parentTaskIndex, string childTaskIndex)
        {
            int parentDepth = CommonFunctions.GetTaskLevel(parentTaskIndex);
            return childTaskIndex.StartsWith(parentTaskIndex.Substring(0, (parentDepth) * 3));
        }

        /// <summary>
        /// The label shows the given path, which is the file name or, for a fixed destination, the
        /// estimate's RealName.
        /// </summary>
        private void InitControls(Estimate est, TreeView tw, Label label, string fullPath)
        {
            label.Text = fullPath;
            QDAPI.UiServices.MergeEstimate.LoadWbsTreeView(est, tw);
        }

        private enum EMatchBranchesBy
        {
            None,
            WbsItem,
            WbsDescription,
            WbsItemAndWbsDescription
        }

        /// <summary>
        /// Reads the radio buttons in order. If none is checked, the result is None, and
        /// GetMatchedTasks then pairs nothing.
        /// </summary>
        private EMatchBranchesBy GetMatchBranchesBy()
        {
            if (rbWbsItem.Checked)
                return EMatchBranchesBy.WbsItem;
            if (rbWbsDesc.Checked)
                return EMatchBranchesBy.WbsDescription;
            if (rbWbsItemAndDesc.Checked)
                return EMatchBranchesBy.WbsItemAndWbsDescription;
            return EMatchBranchesBy.None;
        }

        /// <summary>
        /// Closes only what this form opened; a fixed destination is left open. Errors are logged
        /// and shown, not thrown, so reloading and form closing still go on.
        /// </summary>
        private void CloseEstimates()
        {
            try
            {
                if (_sourceEstimate != null)
                {
                    _sourceEstimate.CloseEstimate();
                    _sourceEstimate = null;
                }
                if (!_isDestEstimateFixed && _destEstimate != null)
                {
                    _destEstimate.CloseEstimate();
                    _destEstimate = null;
                }
            }
            catch (Exception expt)
            {
                IxdazaLogger.Logger.Error(expt);
                MessageBox.Show(expt.Message);
            }
        }

        private void btnSelectEstimates_Click(object sender, EventArgs e)
        {
            using (var dialog = new OpenFileDialog())
            {
                dialog.Filter = Properties.Resources.FileDialog_SelectEstimate_Filter;
                dialog.RestoreDirectory = true;
                dialog.Title = Properties.Resources.FileDialog_SelectSourceEstimate_Title;
                // Cancelling either file dialog returns before anything is closed, so the
                // estimates already loaded stay in place.
                if (dialog.ShowDialog() != DialogResult.OK)
                    return;
                string sourceFile = dialog.FileName;
                string destFile = null;
                if (!_isDestEstimateFixed)
                {
                    dialog.Title = Properties.Resources.FileDialog_SelectDestEstimate_Title;
                    if (dialog.ShowDialog() != DialogResult.OK)
                        return;
                    destFile = dialog.FileName;
                }

                // Reset first, so a failed load leaves the overhead action disabled.
                _isHATActivated = false;
                _treeViewInProgress = true;
                try
                {
                    // The estimates from the previous selection are closed before the new files
                    // are opened.
                    CloseEstimates();

                    if (!_isDestEstimateFixed)
                    {
                        _destEstimate = _myApi.OpenEstimate(destFile, false, "");
                        InitControls(_destEstimate, twDest, lblDest, destFile);
                    }
                    _sourceEstimate = _myApi.OpenEstimate(sourceFile, true, "");
                    InitControls(_sourceEstimate, twSource, lblSource, sourceFile);

                    // Applies the highlighting for the new trees, because AfterSelect is muted
                    // during the load.
                    ColorMatchedTasks();


                    _isHATActivated = _sourceEstimate.Hat && _destEstimate.Hat;
                }
                catch (Exception expt)
                {
                    lblSource.Text = "";
                    twSource.Nodes.Clear();
                    if (!_isDestEstimateFixed)
                    {
                        lblDest.Text = "";
                        twDest.Nodes.Clear();
                    }

                    QDAPIException qdException = expt as QDAPIException;
                    // Every error is reported except a QDAPIException with ErrorNumber 30111.
                    if (qdException == null || qdException.ErrorNumber != 30111)
                    {
                        QDAPI.Common.ReportError(expt, true);
                    }
                }
                finally
                {
                    // Runs on success and on failure, so tree events resume and the buttons match
                    // what is now loaded.
                    _treeViewInProgress = false;
                    SetButtons();
                }
            }
        }

        private void btnCopyOverheadMinute_Click(object sender, EventArgs e)
        {
            // Repeats the checks from SetButtons, so the handler does nothing if the state changed
            // after the button was enabled.
            if (!_isHATActivated)
                return;

            BoQRow selSourceBoqRow = SelectedSourceBoqRow;
            BoQRow selDestBoqRow = SelectedDestBoqRow;
            if (selSourceBoqRow == null || selDestBoqRow == null ||
                selSourceBoqRow.BOQHexIndex != "001000000000000000000000" ||
                selDestBoqRow.BOQHexIndex != "001000000000000000000000")
                return;

            if (MessageBox.Show(Properties.Resources.MergeEstimateCopyOverheadMinutes, Text, MessageBoxButtons.YesNo) !=
                System.Windows.Forms.DialogResult.Yes)
                return;

            Cursor = Cursors.WaitCursor;
            try
            {
                MergeEstimate mergeEstimate = new MergeEstimate(_sourceEstimate, _destEstimate);
                // The database path is used only when both estimates have it activated.
                bool useDb = _sourceEstimate.IsDbOfEstimateActivated && _destEstimate.IsDbOfEstimateActivated;
                mergeEstimate.MergeOverheadMinute(useDb);
                if (!_isDestEstimateFixed)
                {
                    _destEstimate.SaveEstimate(_destEstimate.FullPathOnDisk, true);
                }

                MessageBox.Show(Properties.Resources.MergeEstimatesCopyOverheadMinutesCompleted, Text, MessageBoxButtons.OK);
            }
            catch (Exception expt)
            {
                QDAPI.Common.ReportError(expt, true);
            }
            finally
            {
                Cursor = Cursors.Default;
            }
        }

        private void btnCopyMinutes_Click(object sender, EventArgs e)
        {
            // Both selections must be minutes. This is the same rule SetButtons uses for this
            // button.
            BoQRow selSourceBoqRow = SelectedSourceBoqRow;
            BoQRow selDestBoqRow = SelectedDestBoqRow;
            if (selSourceBoqRow == null || selDestBoqRow == null ||
                !selSourceBoqRow.BOQIsAMinute || !selDestBoqRow.BOQIsAMinute)
                return;

            if (MessageBox.Show(string.Format(Properties.Resources.MergeEstimateCopyMinutes, GetNodeDesc(selSourceBoqRow), GetNodeDesc(selDestBoqRow)),
                    Text, MessageBoxButtons.YesNo) != System.Windows.Forms.DialogResult.Yes)
                return;

            Cursor = Cursors.WaitCursor;
            try
            {
                // Wraps the single pair so it goes through the same copy path as a branch match;
                // the message then reports a count of 1.
                List<(BoQRow, BoQRow)> matchedTasks =
                     new List<(BoQRow, BoQRow)>() {(selSourceBoqRow, selDestBoqRow)};
                CopyMatchingTasks(matchedTasks);

                string msg = string.Format(Properties.Resources.MergeEstimatesMatchedTasks, 1, selSourceBoqRow.BOQLabel + " " + selSourceBoqRow.BOQDescription);
                MessageBox.Show(msg, Text, MessageBoxButtons.OK);
            }
            catch (Exception expt)
            {
                QDAPI.Common.ReportError(expt, true);
            }
            finally
            {
                Cursor = Cursors.Default;
            }
        }

        private void btnCopyMatchingTasks_Click(object sender, EventArgs e)
        {
            BoQRow selSourceBoqRow = SelectedSourceBoqRow;
            BoQRow selDestBoqRow = SelectedDestBoqRow;
            // Both selections must be branches rather than minutes; the minutes under them are
            // paired by GetMatchedTasks.
            if (selSourceBoqRow == null || selDestBoqRow == null || selSourceBoqRow.BOQIsAMinute || selDestBoqRow.BOQIsAMinute)
                return;

            if (MessageBox.Show(string.Format(Properties.Resources.MergeEstimateCopyMinutes, GetNodeDesc(selSourceBoqRow), GetNodeDesc(selDestBoqRow)),
                    Text, MessageBoxButtons.YesNo) != System.Windows.Forms.DialogResult.Yes)
                return;

            Cursor = Cursors.WaitCursor;
            try
            {
                // Uses the match mode chosen in the radio buttons, so the pairs are the same ones
                // that are highlighted in the trees.
                var matchedTasks = GetMatchedTasks(selSourceBoqRow, selDestBoqRow);
                if (matchedTasks.Count > 0)
                {
                    CopyMatchingTasks(matchedTasks);

                    // Shows each copied pair to the user before the destination tasks are
                    // recomputed.
                    frmMergeEstimateResults frm =
                        new frmMergeEstimateResults(matchedTasks.Select(mt => new MatchedTasksUI(mt)).ToList());
                    frm.ShowDialog();

                    // The destination tasks are recomputed after the results dialog closes. A
                    // destination that is not fixed is then saved again, so the recomputed values
                    // are kept.
                    foreach (var t in matchedTasks)
                        _destEstimate.ComputeTask(t.Item2.BOQHexIndex, false, false);
                    if (!_isDestEstimateFixed)
                    {
                        _destEstimate.SaveEstimate(_destEstimate.FullPathOnDisk, true);
                    }
                }
                else
                {
                    MessageBox.Show(Properties.Resources.MergeEstimateNoMatchedTasks, Text, MessageBoxButtons.OK);
                }

            }
            catch (Exception expt)
            {
                QDAPI.Common.ReportError(expt, true);
            }
            finally
            {
                Cursor = Cursors.Default;
            }
        }

        /// <summary>
        /// Shared by both copy buttons. Evaluated performances are forced only when both estimates
        /// must handle evaluated quantity and the destination's FL_CHARG_DET_QTE_EXEC flag is off.
        /// </summary>
        private void CopyMatchingTasks(List<(BoQRow, BoQRow)> matchedTasks)
        {
            MergeEstimate mergeEstimate = new MergeEstimate(_sourceEstimate, _destEstimate);
            bool forceToEvaluatePerfs = false;
            if (_sourceEstimate.mustHandleEvaluatedQuantity && _destEstimate.mustHandleEvaluatedQuantity && !_destEstimate.CalculationFlags.GetFlag(clCalculationFlags.FL.FL_CHARG_DET_QTE_EXEC))
            {
                forceToEvaluatePerfs = true;
            }
            mergeEstimate.CopyMatchingTasks(matchedTasks, mergeEstimate, _sourceEstimate.IsDbOfEstimateActivated && _destEstimate.IsDbOfEstimateActivated, forceToEvaluatePerfs);

            if (!_isDestEstimateFixed)
            {
                _destEstimate.SaveEstimate(_destEstimate.FullPathOnDisk, true);
            }
        }

        /// <summary>
        /// Pairs minute rows under the selected source branch with minute rows under the selected
        /// destination branch. Each source row takes the first unused destination row that matches,
        /// in destination order. For example, with match by item, source minutes A and B both
        /// labelled "1.1" and one destination minute X labelled "1.1": A gets X, and B stays
        /// unmatched because X is taken.
        /// </summary>
        private List<(BoQRow, BoQRow)> GetMatchedTasks(BoQRow selSourceBoqRow, BoQRow selDestBoqRow)
        {
            EMatchBranchesBy matchBy = GetMatchBranchesBy();
            List<BoQRow> sourceRows = _sourceEstimate.GetBoQRows();
            List<BoQRow> destRows = _destEstimate.GetBoQRows();

            var matchedTasks = new List<(BoQRow, BoQRow)>();
            foreach (BoQRow sourceBoqRow in sourceRows.Where(r => r.BOQIsAMinute && IsChildOf(selSourceBoqRow.BOQHexIndex, r.BOQHexIndex) && !matchedTasks.Any(r2 => r2.Item1 == r)))
            {
                // Because && binds tighter than ||, each mode's comparisons are grouped and only
                // the chosen mode can match. In None mode no row matches.
                BoQRow destBoqRow = destRows.FirstOrDefault(r => r.BOQIsAMinute && IsChildOf(selDestBoqRow.BOQHexIndex, r.BOQHexIndex) && !matchedTasks.Any(r2 => r2.Item2 == r) && (
                                     matchBy == EMatchBranchesBy.WbsItem && r.BOQLabel == sourceBoqRow.BOQLabel ||
                                     (matchBy == EMatchBranchesBy.WbsDescription && r.BOQDescription == sourceBoqRow.BOQDescription) ||
                                     (matchBy == EMatchBranchesBy.WbsItemAndWbsDescription && r.BOQLabel == sourceBoqRow.BOQLabel && r.BOQDescription == sourceBoqRow.BOQDescription)));
                if (destBoqRow != null)
                    matchedTasks.Add((sourceBoqRow, destBoqRow));
            }

            return matchedTasks;
        }

        private static string GetNodeDesc(BoQRow boqRow)
        {
            // A level-1 row is described with the whole-estimate resource text instead of its
            // label and description.
            if (1 == CommonFunctions.GetTaskLevel(boqRow.BOQHexIndex))
                return Properties.Resources.MergeEstimateWholeSourceEstimate;
            return boqRow.BOQLabel + " " + boqRow.BOQDescription;
        }

        /// <summary>
        /// Looks up each row's node by its BOQHexIndex as the node key, searching all levels. Rows
        /// with no such node are skipped. BeginUpdate and EndUpdate, in a finally block, hold back
        /// repainting until every node is colored.
        /// </summary>
        private static void ColorMatchedTasks(TreeView tw, IEnumerable<BoQRow> tasks)
        {
            if (tasks.Count() <= 0)
                return;

            tw.BeginUpdate();
            try
            {
                foreach (var t in tasks)
                {
                    TreeNode node = tw.Nodes.Find(t.BOQHexIndex, true).FirstOrDefault();
                    if (node != null)
                    {
                        node.BackColor = SearchCellColor;
                    }
                }
            }
            finally
            {
                tw.EndUpdate();
            }

        }

        /// <summary>
        /// Fires for both trees. A change in either selection updates both the buttons and the
        /// highlighting.
        /// </summary>
        private void twSourceOrDest_AfterSelect(object sender, TreeViewEventArgs e)
        {
            if (_treeViewInProgress)
                return;

            SetButtons();
            ColorMatchedTasks();
        }

        private void SetButtons()
        {
            BoQRow selSourceBoqRow = twSource.SelectedNode?.Tag as BoQRow;
            BoQRow selDestBoqRow = twDest.SelectedNode?.Tag as BoQRow;

            // The overhead action needs Hat in both estimates and both selected rows at the fixed
            // index string.
            btnCopyOverheadMinute.Enabled =
                _isHATActivated && selSourceBoqRow != null && selDestBoqRow != null &&
                selSourceBoqRow.BOQHexIndex == "001000000000000000000000" &&
                selDestBoqRow.BOQHexIndex == "001000000000000000000000";
            // The minute and branch actions exclude each other, and the match-mode choice is only
            // enabled together with the branch action.
            btnCopyMinutes.Enabled = selSourceBoqRow != null && selDestBoqRow != null && selSourceBoqRow.BOQIsAMinute &&
                                     selDestBoqRow.BOQIsAMinute;
            btnCopyMatchingTasks.Enabled = selSourceBoqRow != null && selDestBoqRow != null && !selSourceBoqRow.BOQIsAMinute &&
                                           !selDestBoqRow.BOQIsAMinute;
            groupBox1.Enabled = btnCopyMatchingTasks.Enabled;
        }

        private void rbMatchTasks_CheckedChanged(object sender, EventArgs e)
        {
            ColorMatchedTasks();
        }

        /// <summary>
        /// Clears the previous highlighting before recomputing it, so a new selection or match mode
        /// never leaves stale colors. Highlighting is shown only when both selections are branches.
        /// </summary>
        private void ColorMatchedTasks()
        {
            if (_aTaskIsMatched)
            {
                ClearColors(twSource);
                ClearColors(twDest);
                _aTaskIsMatched = false;
            }

            BoQRow selSourceBoqRow = twSource.SelectedNode?.Tag as BoQRow;
            BoQRow selDestBoqRow = twDest.SelectedNode?.Tag as BoQRow;
            if (selSourceBoqRow == null || selSourceBoqRow.BOQIsAMinute ||
                selDestBoqRow == null || selDestBoqRow.BOQIsAMinute)
                return;

            var matchedTasks = GetMatchedTasks(selSourceBoqRow, selDestBoqRow);
            _aTaskIsMatched = matchedTasks.Count > 0;
            ColorMatchedTasks(twSource, matchedTasks.Select(t => t.Item1));
            ColorMatchedTasks(twDest, matchedTasks.Select(t => t.Item2));
        }

        /// <summary>
        /// Resets every node at every depth, not only the top-level nodes.
        /// </summary>
        private void ClearColors(TreeView tw)
        {
            tw.BeginUpdate();
            foreach (var node in Enumerate(tw.Nodes))
            {
                node.BackColor = Color.Transparent;
            }
            tw.EndUpdate();
        }

        private void frmMergeEstimate_Load(object sender, EventArgs e)
        {
            // A form shown without being modal is not centered by CenterParent alone, so it is
            // centered here.
            if (!this.Modal && this.StartPosition == FormStartPosition.CenterParent)
                this.CenterToParent();

            // The handlers are attached here, after the constructor has checked the default radio
            // button, so that initial change does not trigger a match pass before any estimate is
            // loaded.
            rbWbsItem.CheckedChanged += new EventHandler(this.rbMatchTasks_CheckedChanged);
            rbWbsDesc.CheckedChanged += new EventHandler(this.rbMatchTasks_CheckedChanged);
            rbWbsItemAndDesc.CheckedChanged += new EventHandler(this.rbMatchTasks_CheckedChanged);
        }

        /// <summary>
        /// Closes what this form opened and drops the reference to the destination, including a
        /// fixed one, which stays open.
        /// </summary>
        private void frmMergeEstimate_FormClosed(object sender, FormClosedEventArgs e)
        {
            CloseEstimates();
            _destEstimate = null;
        }

        /// <summary>
        /// Yields the nodes depth-first, each node before its children, by recursing into each
        /// node's children.
        /// </summary>
        private IEnumerable<TreeNode> Enumerate(TreeNodeCollection nodes)
        {
            foreach (TreeNode node in nodes)
            {
                yield return node;

                foreach (TreeNode subNode in Enumerate(node.Nodes))
                {
                    yield return subNode;
                }
            }
        }
    }
}
