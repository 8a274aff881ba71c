/*
 * Shows local variables in a tree that fills the control, using the base class's TreeController to
 * fill localsTreeView, which ResultsTreeView returns. EvaluateVariables sends the given names to
 * that controller and keeps expanded nodes expanded between evaluations. When the debugger
 * changes, the DebuggingStopped subscription moves from the old debugger to the new one, and a
 * stop clears the tree. The context menu copies the selected node's text or value string, or
 * raises AddToWatchClick with the selected result's expression.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Windows.Forms;

using Veldevik.Scripter.Debugger.ExpressionEvaluation;
using Veldevik.Common;

namespace Veldevik.Scripter.Debugger.UI
{
    /// <summary>
    /// A control showing the current local variables.
    /// </summary>
    [System.Drawing.ToolboxBitmap(typeof(Locals), "Images.Locals.Icon.bmp")]
    [System.ComponentModel.ToolboxItem(true)]
    public class Locals : VariablesEvaluationControlBase
    {
        private IContainer components;
        private ContextMenuStrip watchesContextMenu;
        private ToolStripMenuItem cmiCopy;
        private ToolStripMenuItem cmiCopyValue;
        private ToolStripMenuItem cmiAddToWatch;

        /// <summary>
        /// Public field holding the tree that the base class's TreeController fills.
        /// </summary>
        public TreeView localsTreeView;

        /// <summary>
        /// Initializes a new instance of the <see cref="Locals"/> class.
        /// </summary>
        public Locals()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Occurs when the add to watch menu item is clicked.
        /// </summary>
        public event EventHandler<AddToWatchClickEventArgs> AddToWatchClick;

        /// <summary>
        /// Gets the full name of the selected variable.
        /// </summary>
        public string SelectedWatch
        {
            get
            {
                // Returns null when nothing is selected or when the selected node has no
                // evaluation result, such as an informational node.
                var selectedNode = this.localsTreeView.SelectedNode;
                if (selectedNode == null)
                {
                    return null;
                }

                var result = this.TreeController.GetResultFromNode(selectedNode);
                if (result == null)
                {
                    return null;
                }

                return result.Expression;
            }
        }

        /// <summary>
        /// Gets the text of the selected item.
        /// </summary>
        public string SelectedText
        {
            get
            {
                // Returns the node's displayed caption, which can differ from the result's
                // expression that SelectedWatch gives.
                var result = this.localsTreeView.SelectedNode;
                if (result == null)
                {
                    return null;
                }

                return result.Text;
            }
        }

        /// <summary>
        /// Gets the result of the selected item.
        /// </summary>
        protected EvaluationResult SelectedResult
        {
            get
            {
                var result = this.localsTreeView.SelectedNode;
                if (result == null)
                {
                    return null;
                }

                // Reads the result through the static helper rather than TreeController, so it
                // needs no controller instance.
                return EvaluationResultsTreeHelper.GetResultFromNode(result);
            }
        }

        /// <inheritdoc/>
        protected override TreeView ResultsTreeView => this.localsTreeView;

        /// <summary>
        /// Evaluates the passed variable names.
        /// </summary>
        /// <param name="variableNames">The variables names.</param>
        public async void EvaluateVariables(IEnumerable<string> variableNames)
        {
            // Drawing stays suspended across the whole awaited evaluation, so the tree repaints
            // once at the end. This is async void, so callers cannot await completion.
            this.SuspendDrawing();

            await this.TreeController.EvaluateExpressionsAsync(variableNames, EvaluationResultsTreeControllerOptions.PreserveExpandedNodes);

            this.ResumeDrawing();
        }

        /// <summary>
        /// Localize this control.
        /// </summary>
        public void Localize() => this.LoadFromResource();

        /// <inheritdoc/>
        protected override void OnDebuggerChanged(IScriptDebuggerBase oldValue, IScriptDebuggerBase newValue)
        {
            base.OnDebuggerChanged(oldValue, newValue);

            // Unsubscribing from the old debugger stops its stop event from clearing a tree that
            // now belongs to the new one.
            if (oldValue != null)
            {
                oldValue.DebuggingStopped -= this.Debugger_DebuggingStopped;
            }

            if (newValue != null)
            {
                newValue.DebuggingStopped += this.Debugger_DebuggingStopped;
            }
        }

        private void Debugger_DebuggingStopped(object sender, DebuggingStoppedEventArgs e)
        {
            // Stale locals from the finished session are cleared.
            this.localsTreeView.Nodes.Clear();
        }

        private void cmiCopy_Click(object sender, EventArgs e)
        {
            var text = this.SelectedText;
            if (!string.IsNullOrEmpty(text))
            {
                Clipboard.SetText(text);
            }
        }

        private void cmiCopyValue_Click(object sender, EventArgs e)
        {
            var result = this.SelectedResult;
            if (result != null)
            {
                // Only value results have a value string; selecting any other kind of result
                // leaves the clipboard unchanged.
                var valueResult = result as ValueEvaluationResult;
                if (valueResult != null)
                {
                    Clipboard.SetText(valueResult.ValueString);
                }
            }
        }

        private void cmiAddToWatch_Click(object sender, EventArgs e)
        {
            var expression = this.SelectedWatch;
            if (!string.IsNullOrEmpty(expression))
            {
                this.AddToWatchClick?.Invoke(this, new AddToWatchClickEventArgs { Expression = expression });
            }
        }

        private void WatchesContentMenu_Opening(object sender, CancelEventArgs e)
        {
            // Copy and Add to Watch are enabled by whether the selection has an expression. Copy
            // Value is not touched here, because its click handler checks the selection itself.
            var hasSelectedWatch = !string.IsNullOrEmpty(this.SelectedWatch);
            this.cmiCopy.Enabled = hasSelectedWatch;
            this.cmiAddToWatch.Enabled = hasSelectedWatch;
        }

        private void Locals_Load(object sender, EventArgs e)
        {
            // NOTE: Done here for better localization support.
            this.LoadFromResource();
        }

        /// <summary>
        /// Reads captions from the string resources.
        /// </summary>
        private void LoadFromResource()
        {
            // Overwrites the designer captions; also reached through Localize, so captions can be
            // refreshed after a language change.
            this.cmiCopy.Text = StringConsts.CopyCaption;
            this.cmiCopyValue.Text = StringConsts.CopyValueCaption;
            this.cmiAddToWatch.Text = StringConsts.AddToWatchCaption;
        }

        /// <inheritdoc/>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new Container();
            this.localsTreeView = new TreeView();
            this.watchesContextMenu = new ContextMenuStrip(this.components);
            this.cmiCopy = new ToolStripMenuItem();
            this.cmiCopyValue = new ToolStripMenuItem();
            this.cmiAddToWatch = new ToolStripMenuItem();
            this.watchesContextMenu.SuspendLayout();
            this.SuspendLayout();

            // localsTreeView
            this.localsTreeView.Dock = DockStyle.Fill;
            this.localsTreeView.ContextMenuStrip = this.watchesContextMenu;
            this.localsTreeView.ImageIndex = 0;
            this.localsTreeView.Location = new System.Drawing.Point(0, 0);
            this.localsTreeView.Name = "localsTreeView";
            this.localsTreeView.SelectedImageIndex = 0;
            this.localsTreeView.Size = new System.Drawing.Size(150, 150);
            this.localsTreeView.TabIndex = 8;

            // watchesContextMenu
            this.watchesContextMenu.Items.AddRange(new ToolStripItem[] { this.cmiCopy, this.cmiCopyValue, this.cmiAddToWatch });
            this.watchesContextMenu.Name = "cmWatches";
            this.watchesContextMenu.Size = new System.Drawing.Size(153, 92);
            this.watchesContextMenu.Opening += new CancelEventHandler(this.WatchesContentMenu_Opening);

            // cmiCopy
            this.cmiCopy.Name = "cmiCopy";
            this.cmiCopy.ShortcutKeys = Keys.C | Keys.Control;
            this.cmiCopy.Size = new System.Drawing.Size(152, 22);
            this.cmiCopy.Text = "Copy";
            this.cmiCopy.Click += new EventHandler(this.cmiCopy_Click);

            // cmiCopyValue
            this.cmiCopyValue.Name = "cmiCopyValue";
            this.cmiCopyValue.Size = new System.Drawing.Size(152, 22);
            this.cmiCopyValue.Text = "Copy Value";
            this.cmiCopyValue.Click += new EventHandler(this.cmiCopyValue_Click);

            // cmiAddToWatch
            this.cmiAddToWatch.Name = "cmiAddToWatch";
            this.cmiAddToWatch.Size = new System.Drawing.Size(152, 22);
            this.cmiAddToWatch.Text = "Add to Watch";
            this.cmiAddToWatch.Click += new EventHandler(this.cmiAddToWatch_Click);

            // Locals
            this.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.localsTreeView);
            this.Name = "Locals";
            this.Load += new EventHandler(this.Locals_Load);
            this.watchesContextMenu.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
