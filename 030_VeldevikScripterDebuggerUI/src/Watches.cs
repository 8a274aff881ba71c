/*
 * A watch window that keeps a list of expression strings and shows their evaluation in a tree
 * through the base class's TreeController. Adding, editing, deleting or dropping an expression
 * changes the list and then re-evaluates the whole list asynchronously. When the evaluation
 * finishes, any pending expression is selected. Evaluation runs only while the debugger is
 * started. Stopping debugging clears the tree but keeps the expression list. Menu items are
 * enabled from the current selection when the menu opens, and their captions come from
 * StringConsts on Load or when Localize is called.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Veldevik.Common;
using Veldevik.Scripter.Debugger.ExpressionEvaluation;
using System.Collections.Generic;
#nullable disable

namespace Veldevik.Scripter.Debugger.UI
{
    [ToolboxBitmap(typeof(Watches), "Images.Watches.Icon.bmp")]
    [ToolboxItem(true)]
    /// <summary>
    /// Class implements Watches control.
    /// </summary>
    public partial class Watches : VariablesEvaluationControlBase
    {
        /// <summary>
        /// The expression list is the source of truth, and every evaluation rebuilds the tree from
        /// it. Duplicates are allowed unless AddWatch is asked to check for them.
        /// </summary>
        readonly List<string> watches = new List<string>();
        /// <summary>
        /// Expression to select after the next evaluation; empty means none. SelectCurrent uses it
        /// and then clears it.
        /// </summary>
        string currentExpression = string.Empty;

        /// <summary>
        /// Initializes a new instance of the <see cref="Watches"/> class.
        /// </summary>
        public Watches()
        {
            InitializeComponent();
            this.watchesTreeView.NodeMouseDoubleClick += this.WatchesTreeView_NodeMouseDoubleClick;
            this.watchesTreeView.KeyDown += this.WatchesTreeView_KeyDown;
            // Drops are accepted only while the debugger is started. The effect is recomputed on
            // enter and on every drag-over.
            this.watchesTreeView.DragEnter += (o, e) =>
                e.Effect = this.Debugger.IsStarted ? DragDropEffects.Copy : DragDropEffects.None;
            this.watchesTreeView.DragOver += (o, e) =>
                e.Effect = this.Debugger.IsStarted ? DragDropEffects.Copy : DragDropEffects.None;
            this.watchesTreeView.DragDrop += (o, e) =>
            {
                if (this.Debugger.IsStarted)
                {
                    // Only string data is taken; other formats give null and the drop is ignored.
                    var expression = e.Data.GetData(typeof(string)) as string;
                    if (expression != null)
                        this.AddWatch(expression);
                }
            };
            this.watchesTreeView.AllowDrop = true;
        }

        /// <summary>
        /// Gets the selected watch.
        /// </summary>
        /// <value>
        /// Selected watch.
        /// </value>
        public string SelectedWatch
        {
            // Returns the expression of the selected node's result, or null when nothing is
            // selected or the node has no result.
            get
            {
                var node = this.watchesTreeView.SelectedNode;
                if (node == null)
                    return null;

                var treeResult = TreeController.GetResultFromNode(node);
                if (treeResult == null)
                    return null;

                return treeResult.Expression;
            }
        }

        /// <summary>
        /// Gets or sets selected TreeView node evaluation result.
        /// </summary>
        /// <value>
        /// Selected TreeView node evaluation results.
        /// </value>
        protected EvaluationResult SelectedResult
        {
            get
            {
                var node = this.watchesTreeView.SelectedNode;
                if (node == null)
                    return null;

                return EvaluationResultsTreeHelper.GetResultFromNode(node);
            }
        }

        /// <summary>
        /// Gets the results tree view.
        /// </summary>
        /// <value>
        /// The results tree view.
        /// </value>
        protected override TreeView ResultsTreeView => this.watchesTreeView;

        /// <summary>
        /// Added new watch expression.
        /// </summary>
        /// <param name="expression">The expression.</param>
        /// <param name="checkIfExists">Specifies whether check if watch already exists.</param>
        /// <param name="selectAdded">Specifies whether select added watch expression.</param>
        public void AddWatch(string expression, bool checkIfExists, bool selectAdded)
        {
            // With checkIfExists set, an existing expression is not added again and no evaluation
            // starts here.
            if (!checkIfExists || !this.watches.Contains(expression))
            {
                this.watches.Add(expression);
                this.EvaluateWatchExpressions();
            }

            if (selectAdded)
            {
                // SelectCurrent applies this at the end of an evaluation. If no evaluation was
                // started above, the selection waits for the next one.
                this.currentExpression = expression;
            }
        }

        /// <summary>
        /// Adds new watch expression.
        /// </summary>
        /// <param name="expression">The expression.</param>
        public void AddWatch(string expression)
        {
            // Always appends, even when the expression is already watched, and then re-evaluates.
            this.watches.Add(expression);
            this.EvaluateWatchExpressions();
        }

        /// <summary>
        /// Evaluates the watch expressions.
        /// </summary>
        public async void EvaluateWatchExpressions()
        {
            // Without a started debugger nothing is evaluated; the list is kept for a later call.
            if (this.Debugger == null || !this.Debugger.IsStarted)
                return;

            // Because the method is async void, callers do not wait for it. Drawing stays
            // suspended until the results and the selection are in place, so the tree repaints
            // once.
            this.SuspendDrawing();
            // The whole list is evaluated every time, not just the expression that changed.
            await this.TreeController.EvaluateExpressionsAsync(
                this.watches, EvaluationResultsTreeControllerOptions.PreserveExpandedNodes);
            this.SelectCurrent();
            this.ResumeDrawing();
        }

        /// <summary>
        /// Clears this instance.
        /// </summary>
        public void Clear()
        {
            // Empties both the list and the tree directly, without running an evaluation.
            this.watches.Clear();
            this.watchesTreeView.Nodes.Clear();
        }

        /// <summary>
        /// Localizes this instance.
        /// </summary>
        public void Localize()
        {
            this.LoadFromResource();
        }

        /// <summary>
        /// Selects the current.
        /// </summary>
        protected virtual void SelectCurrent()
        {
            // Searches only the top-level nodes. The pending expression is cleared whether or not
            // a match was found, so it applies to a single evaluation.
            if (!string.IsNullOrEmpty(this.currentExpression))
            {
                foreach (TreeNode node in this.watchesTreeView.Nodes)
                {
                    var result = TreeController.GetResultFromNode(node);
                    if (result != null && result.Expression == this.currentExpression)
                    {
                        this.watchesTreeView.SelectedNode = node;
                        break;
                    }
                }
                this.currentExpression = string.Empty;
            }
        }

        /// <summary>
        /// Called when debugger is changed.
        /// </summary>
        /// <param name="oldValue">The old value.</param>
        /// <param name="newValue">The new value.</param>
        protected override void OnDebuggerChanged(IScriptDebuggerBase oldValue, IScriptDebuggerBase newValue)
        {
            base.OnDebuggerChanged(oldValue, newValue);
            // Moves the DebuggingStopped subscription from the old debugger to the new one, so
            // only the current debugger clears this tree.
            if (oldValue != null)
            {
                oldValue.DebuggingStopped -= this.Debugger_DebuggingStopped;
            }

            if (newValue != null)
            {
                newValue.DebuggingStopped += this.Debugger_DebuggingStopped;
            }
        }

        private void AddWatchMenuItem_Click(object sender, EventArgs e) =>
            this.ShowWatchDialog(null, addWatch: true);

        private void ChangeWatch(string oldExpression, string newExpression)
        {
            // Replaces the first occurrence. When the old expression is not in the list, the new one is added.
            var index = this.watches.IndexOf(oldExpression);
            if (index == -1)
            {
                this.watches.Add(newExpression);
                return;
            }

            this.watches[index] = newExpression;
        }

        private void DeleteWatchMenuItem_Click(object sender, EventArgs e) => this.DeleteSelectedWatch();

        private void DeleteSelectedWatch()
        {
            // Deletes by expression text. List.Remove drops only the first equal entry, so other
            // copies of a duplicated watch remain.
            var expression = this.SelectedWatch;
            if (expression == null)
                return;

            this.watches.Remove(expression);
            this.EvaluateWatchExpressions();
        }

        private void EditWatchMenuItem_Click(object sender, EventArgs e) =>
            this.ShowWatchDialog(this.SelectedWatch, addWatch: false);

        private void ShowWatchDialog(string expression, bool addWatch)
        {
            // Editing needs a selected expression; adding starts with an empty text box.
            if (expression == null && (!addWatch))
                return;

            var watchDialog = new WatchDialog();
            watchDialog.expressionTextBox.Text = expression;
            // Cancelling the dialog leaves the list unchanged.
            if (watchDialog.ShowDialog() != DialogResult.OK)
                return;

            var newExpression = watchDialog.expressionTextBox.Text;
            // Adding appends without a duplicate check. Editing replaces the old expression and
            // evaluates explicitly, because ChangeWatch does not evaluate.
            if (addWatch)
                this.AddWatch(newExpression);
            else
            {
                this.ChangeWatch(expression, newExpression);
                this.EvaluateWatchExpressions();
            }
        }

        private void WatchesContentMenu_Opening(object sender, CancelEventArgs e)
        {
            // Edit, Delete and Copy need a selected watch. Copy Value is left as it is, because
            // its handler checks the selection itself.
            this.editWatchMenuItem.Enabled =
                this.deleteWatchMenuItem.Enabled =
                this.cmiCopy.Enabled = !string.IsNullOrEmpty(this.SelectedWatch);

            // Depends on the visible nodes, not on the list. After debugging stops and the tree is
            // cleared, Clear All is disabled even though expressions remain.
            this.cmiClearAll.Enabled = this.watchesTreeView.Nodes.Count > 0;
        }

        private void WatchesTreeView_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Delete)
                this.DeleteSelectedWatch();
        }

        private void WatchesTreeView_NodeMouseDoubleClick(object sender, TreeNodeMouseClickEventArgs e) =>
            this.ShowWatchDialog(this.SelectedWatch, addWatch: false);

        /// <summary>
        /// Clears only the tree; the expression list survives.
        /// </summary>
        private void Debugger_DebuggingStopped(object sender, DebuggingStoppedEventArgs e) =>
            this.watchesTreeView.Nodes.Clear();

        private void cmiCopy_Click(object sender, EventArgs e)
        {
            var watch = this.SelectedWatch;
            // Clipboard.SetText rejects null or empty text, hence this check.
            if (!string.IsNullOrEmpty(watch))
            {
                Clipboard.SetText(watch);
            }
        }

        private void cmiCopyValue_Click(object sender, EventArgs e)
        {
            var result = this.SelectedResult;
            // Only value results carry a value string; for error and group results nothing is
            // copied.
            if (result is ValueEvaluationResult valueResult)
            {
                Clipboard.SetText(valueResult.ValueString);
            }
        }

        private void cmiClearAll_Click(object sender, EventArgs e) => this.Clear();

        private void Watches_Load(object sender, EventArgs e) => LoadFromResource();

        /// <summary>
        /// Replaces the designer captions with StringConsts texts. It runs on Load and whenever
        /// Localize is called.
        /// </summary>
        private void LoadFromResource()
        {
            cmiCopy.Text = StringConsts.CopyCaption;
            cmiCopyValue.Text = StringConsts.CopyValueCaption;
            cmiClearAll.Text = StringConsts.ClearAllCaption;
            addWatchMenuItem.Text = StringConsts.AddWatchCaption;
            editWatchMenuItem.Text = StringConsts.EditWatchCaption;
            deleteWatchMenuItem.Text = StringConsts.DeleteWatchCaption;
        }
    }
}
