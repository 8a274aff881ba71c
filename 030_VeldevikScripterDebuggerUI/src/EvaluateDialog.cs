/*
 * Evaluates an expression typed into a text box against a debugger and shows the results as a
 * tree. Assigning Debugger builds an EvaluationResultsTreeController over resultsTreeView, with
 * UpdateControlsState as its callback. When completion is enabled, it also builds a code
 * completion controller over the text box. Each evaluation passes the text box contents as a
 * single expression to that tree controller. Focus and selection requests are held in
 * expressionBoxState from the start of an evaluation until the callback reports that it has
 * finished. Debugger must be set before anything is evaluated, because the evaluation path uses
 * treeController without a null check.
 */
using System;
using System.Threading.Tasks;
using System.Windows.Forms;

using Veldevik.Common;
using Veldevik.Scripter.Debugger.ExpressionEvaluation;
using Veldevik.Scripter.Debugger.UI.Evaluation.CodeCompletion;

namespace Veldevik.Scripter.Debugger.UI
{
    /// <summary>
    /// A dialog that allows evaluating expressions.
    /// </summary>
    public class EvaluateDialog : Form, EvaluationCodeCompletionControllerBase.ISite
    {
        /// <summary>
        /// Indicates if specific code completion features are enabled.
        /// </summary>
        public class CodeCompletionOptions
        {
            /// <summary>
            /// Decides whether the Debugger setter creates a completion controller at all; when
            /// false, any existing one is released instead.
            /// </summary>
            public bool CodeCompletionEnabled { get; private set; }

            /// <summary>
            /// Optional factory; when null, the Debugger setter falls back to
            /// CreateDefaultCodeCompletionController.
            /// </summary>
            public CreateCodeCompletionControllerDelegate CreateCustomControllerFunc { get; private set; }

            /// Creates object with specified custom function
            public static CodeCompletionOptions Custom(CreateCodeCompletionControllerDelegate createCustomControllerFunc) =>
                new CodeCompletionOptions(true, createCustomControllerFunc);

            /// Predefined state for disabled CodeCompletion
            public static readonly CodeCompletionOptions Disabled = new CodeCompletionOptions(false, null);

            /// Predefined state for enabled CodeCompletion with default implementation.
            public static readonly CodeCompletionOptions Enabled = new CodeCompletionOptions(true, null);

            /// <summary>
            /// Private, so callers pick one of Disabled, Enabled or Custom rather than building
            /// arbitrary combinations.
            /// </summary>
            private CodeCompletionOptions(bool codeCompletionEnabled, CreateCodeCompletionControllerDelegate createCustomControllerFunc)
            {
                this.CodeCompletionEnabled = codeCompletionEnabled;
                this.CreateCustomControllerFunc = createCustomControllerFunc;
            }
        }

        /// <summary>
        /// Delegate using to create CodeCompletion controller.
        /// </summary>
        public delegate EvaluationCodeCompletionController CreateCodeCompletionControllerDelegate(EvaluationCodeCompletionControllerBase.ISite site, IScriptDebuggerBase debugger, TextBox expressionTextBox);

        private IScriptDebuggerBase debugger;
        /// <summary>
        /// Pending focus/select request for the text box, set when an evaluation starts and applied
        /// and reset to None by UpdateControlsState once no evaluation is running.
        /// </summary>
        private ExpressionBoxState expressionBoxState = ExpressionBoxState.None;
        private EvaluationResultsTreeController treeController;
        /// <summary>
        /// Backing field for Expression; typing in the text box does not update it, and evaluation
        /// always reads the text box rather than this field.
        /// </summary>
        private string expression = string.Empty;
        /// <summary>
        /// Created when a debugger is assigned with completion enabled; while it exists,
        /// expressionTextBox_KeyDown leaves the Return key to it, and Escape does not close the
        /// dialog while it reports IsActive.
        /// </summary>
        private EvaluationCodeCompletionController codeCompletionController;
        private CodeCompletionOptions codeCompletionOptions;

        private System.ComponentModel.IContainer components;
        private Button evaluateButton;
        private TextBox expressionTextBox;
        private TreeView resultsTreeView;
        private Button closeButton;
        private Button addWatchButton;
        private Button cancelEvaluationButton;

        /// <summary>
        /// Indicates requirements to focus or select the contents of the expression box.
        /// </summary>
        [Flags]
        public enum ExpressionBoxState
        {
            None = 0,
            Focused = 1 << 0,
            Selected = 1 << 1
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="EvaluateDialog"/> class.
        /// </summary>
        public EvaluateDialog(CodeCompletionOptions codeCompletionOptions = null)
        {
            this.InitializeComponent();

            this.SetFont(new System.Drawing.Font("Segoe UI", 9f));

            // A null argument falls back to Enabled, so a plain construction gets the default
            // completion controller once a debugger is assigned.
            this.codeCompletionOptions = codeCompletionOptions ?? CodeCompletionOptions.Enabled;
        }

        /// <summary>
        /// Occurs when a watch is added.
        /// </summary>
        public event EventHandler<WatchAddedEventArgs> WatchAdded;

        /// <summary>
        /// Gets or sets the debugger to use.
        /// </summary>
        public IScriptDebuggerBase Debugger
        {
            get => this.debugger;
            set
            {
                if (this.debugger != value)
                {
                    // The previous tree controller is released before the field is replaced, so
                    // only one controller drives resultsTreeView at a time.
                    Utilities.Dispose(ref this.treeController);

                    this.debugger = value;

                    // When the new value is null, as when Dispose assigns it, no controller is
                    // created. UpdateControlsState then returns early, and evaluation must not be
                    // requested.
                    if (this.debugger != null)
                    {
                        this.treeController = new EvaluationResultsTreeController(
                            this.debugger.ExpressionEvaluator,
                            this.resultsTreeView,
                            this.UpdateControlsState);

                        if (this.codeCompletionOptions.CodeCompletionEnabled)
                        {
                            // The private method converts to the delegate type, so the custom and
                            // default paths share one call with the same arguments.
                            var createController = this.codeCompletionOptions.CreateCustomControllerFunc ?? this.CreateDefaultCodeCompletionController;
                            this.codeCompletionController = createController(this, this.debugger, this.expressionTextBox);
                        }
                        else
                        {
                            Utilities.Dispose(ref this.codeCompletionController);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether to evaluate the current exception expression.
        /// </summary>
        public bool EvaluateCurrentException { get; set; }

        /// <summary>
        /// Gets or sets the expression.
        /// </summary>
        public string Expression
        {
            get => this.expression;
            set
            {
                // The equality check avoids rewriting the text box, and so raising TextChanged,
                // when the value is unchanged.
                if (this.expression != value)
                {
                    this.expression = value;
                    this.expressionTextBox.Text = this.expression;
                }
            }
        }

        /// <summary>
        /// Gets the initial expression.
        /// </summary>
        public string GetInitialExpression(string key) => this.expressionTextBox.Text;

        /// <summary>
        /// Evaluates the current expression or the last one if no new expression is available.
        /// </summary>
        /// <returns>A task stating the tasks progress</returns>
        public Task EvaluateCurrentExpressionAsync()
        {
            // Focus is captured before the evaluation disables the text box, so it can be restored
            // afterwards. Selected is not requested here, so the typed text stays unselected.
            var state = this.expressionTextBox.CanFocus && this.expressionTextBox.Focused ? ExpressionBoxState.Focused : ExpressionBoxState.None;

            return this.EvaluateCurrentExpressionAsync(state);
        }

        /// <summary>
        /// Localize this dialog.
        /// </summary>
        public void Localize() => this.LoadFromResource();

        /// <inheritdoc/>
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            this.LoadFromResource();

            // Prefills "$exception" and starts evaluating at once. The task is not awaited, so
            // loading finishes while the evaluation runs, and the box is focused and selected when
            // it completes.
            if (this.EvaluateCurrentException)
            {
                this.expressionTextBox.Text = "$exception";
                this.EvaluateCurrentExpressionAsync(ExpressionBoxState.Focused | ExpressionBoxState.Selected);
            }
        }

        /// <inheritdoc/>
        protected override bool ProcessDialogKey(Keys keyData)
        {
            // Escape with no modifiers closes the dialog unless a completion list is active; in
            // that case the key goes to the base handling and the dialog stays open.
            if (ModifierKeys == Keys.None && keyData == Keys.Escape)
            {
                if (this.codeCompletionController?.IsActive != true)
                {
                    this.Close();
                    return true;
                }
            }

            return base.ProcessDialogKey(keyData);
        }

        /// <inheritdoc/>
        protected override async void OnClosing(System.ComponentModel.CancelEventArgs e)
        {
            // A close requested mid-evaluation is cancelled and then reissued after cancellation
            // completes. By that time IsEvaluationInProgress is expected to be false, so the
            // second Close reaches base.OnClosing.
            if (this.treeController?.IsEvaluationInProgress == true)
            {
                e.Cancel = true;
                await this.treeController.CancelEvaluationAsync();
                this.Close();
                return;
            }

            base.OnClosing(e);
        }

        /// <summary>
        /// An internal method to evaluate the current expression or the last one if no new expression is available.
        /// </summary>
        /// <param name="state">An expression box state.</param>
        /// <returns>A task stating the tasks progress</returns>
        protected Task EvaluateCurrentExpressionAsync(ExpressionBoxState state)
        {
            // Stored here rather than applied now, because the text box is disabled during
            // evaluation; the tree controller's callback applies it once the evaluation has ended.
            this.expressionBoxState = state;

            // The text box contents are wrapped as a one-element array; an empty box is still sent
            // as one empty expression.
            return this.treeController.EvaluateExpressionsAsync(new string[] { this.expressionTextBox.Text }, EvaluationResultsTreeControllerOptions.None);
        }

        /// <summary>
        /// Creates the default code completion controller.
        /// </summary>
        private EvaluationCodeCompletionController CreateDefaultCodeCompletionController(EvaluationCodeCompletionControllerBase.ISite site, IScriptDebuggerBase debugger, TextBox expressionTextBox)
        {
            return new EvaluationCodeCompletionController(site, debugger, expressionTextBox);
        }

        private void AddWatchButton_Click(object sender, EventArgs e)
        {
            // Uses the current text box contents, not the Expression property.
            this.WatchAdded?.Invoke(this, new WatchAddedEventArgs { Expression = this.expressionTextBox.Text });
        }

        /// <summary>
        /// Parameterless form passed to the tree controller as its callback, applying whatever
        /// request is pending.
        /// </summary>
        private void UpdateControlsState() =>
            this.UpdateControlsState(this.expressionBoxState);

        private void UpdateControlsState(ExpressionBoxState state)
        {
            if (this.treeController == null)
            {
                return;
            }

            var isEvaluating = this.treeController.IsEvaluationInProgress;
            // Evaluate and Add Watch are usable only when idle and the text is not blank. Evaluate
            // is also hidden while evaluating, which uncovers cancelEvaluationButton placed at the
            // same location (339, 11).
            this.addWatchButton.Enabled = this.evaluateButton.Enabled = this.evaluateButton.Visible = !isEvaluating && !string.IsNullOrWhiteSpace(this.expressionTextBox.Text);
            this.expressionTextBox.Enabled = !isEvaluating;
            this.closeButton.Enabled = !isEvaluating;
            // Cancel can be pressed once per evaluation; after a cancellation request it stays
            // disabled until the evaluation ends.
            this.cancelEvaluationButton.Enabled = isEvaluating && !this.treeController.IsCancellationRequested;

            // Focus and selection are applied only once the evaluation has ended. Resetting the
            // state to None keeps later callbacks from refocusing or reselecting the box.
            if (!isEvaluating)
            {
                if ((state & ExpressionBoxState.Selected) != ExpressionBoxState.None)
                {
                    this.expressionTextBox.SelectAll();
                }

                if ((state & ExpressionBoxState.Focused) != ExpressionBoxState.None && this.expressionTextBox.CanFocus)
                {
                    this.expressionTextBox.Focus();
                }

                this.expressionBoxState = ExpressionBoxState.None;
            }
        }

        private async void CancelEvaluationButton_Click(object sender, EventArgs e)
        {
            await this.treeController.CancelEvaluationAsync();
        }

        private void ExpressionTextBox_TextChanged(object sender, EventArgs e)
        {
            // Only refreshes the enabled and visible state. Passing None requests no focus change,
            // and when idle it also clears any pending request.
            this.UpdateControlsState(ExpressionBoxState.None);
        }

        private void EvaluateButton_Click(object sender, EventArgs e)
        {
            this.EvaluateCurrentExpressionAsync(ExpressionBoxState.Focused | ExpressionBoxState.Selected);
        }

        private void ResultsTreeView_BeforeExpand(object sender, TreeViewCancelEventArgs e)
        {
            // Selecting the node being expanded raises AfterSelect, which copies that node's
            // expression into the text box.
            this.resultsTreeView.SelectedNode = e.Node; // Select the node being expanded.
        }

        private void ResultsTreeView_AfterSelect(object sender, TreeViewEventArgs e)
        {
            if (this.resultsTreeView.SelectedNode != null)
            {
                // A node without an associated result leaves the text box unchanged; otherwise the
                // change goes through TextChanged and refreshes the button state.
                var result = this.treeController.GetResultFromNode(this.resultsTreeView.SelectedNode);

                if (result != null)
                {
                    this.expressionTextBox.Text = result.Expression;
                }
            }
        }

        /// <summary>
        /// Return is handled here only when there is no completion controller.
        /// </summary>
        private void expressionTextBox_KeyDown(object sender, KeyEventArgs e)
        {
            // the code completion controller handles the Return key itself,
            // so nothing to do there
            if (this.codeCompletionController != null)
            {
                return;
            }

            if (e.KeyData == Keys.Return)
            {
                // Evaluates with focus restored only if the box had focus when Return was pressed.
                this.EvaluateCurrentExpressionAsync();
            }
        }

        /// <summary>
        /// Reads captions from the string resources.
        /// </summary>
        private void LoadFromResource()
        {
            this.Text = StringConsts.EvaluateDlgCaption;
            this.evaluateButton.Text = StringConsts.EvaluateCaptionEvaluateDlg;
            this.addWatchButton.Text = StringConsts.AddWatchCaptionEvaluateDlg;
            this.closeButton.Text = StringConsts.CloseCaptionEvaluateDlg;
        }

        /// <inheritdoc/>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                this.components?.Dispose();
                // Assigning null goes through the Debugger setter, which releases the tree
                // controller.
                this.Debugger = null;
            }

            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.evaluateButton = new Button();
            this.expressionTextBox = new TextBox();
            this.resultsTreeView = new TreeView();
            this.closeButton = new Button();
            this.addWatchButton = new Button();
            this.cancelEvaluationButton = new Button();
            this.SuspendLayout();

            // evaluateButton
            this.evaluateButton.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.evaluateButton.Enabled = false;
            this.evaluateButton.Location = new System.Drawing.Point(339, 11);
            this.evaluateButton.Name = "evaluateButton";
            this.evaluateButton.Size = new System.Drawing.Size(99, 23);
            this.evaluateButton.TabIndex = 1;
            this.evaluateButton.Text = "&Evaluate";
            this.evaluateButton.UseVisualStyleBackColor = true;
            this.evaluateButton.Click += new EventHandler(this.EvaluateButton_Click);

            // expressionTextBox
            this.expressionTextBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.expressionTextBox.Location = new System.Drawing.Point(13, 13);
            this.expressionTextBox.Name = "expressionTextBox";
            this.expressionTextBox.Size = new System.Drawing.Size(322, 20);
            this.expressionTextBox.TabIndex = 0;
            this.expressionTextBox.TextChanged += new EventHandler(this.ExpressionTextBox_TextChanged);
            this.expressionTextBox.KeyDown += new KeyEventHandler(this.expressionTextBox_KeyDown);

            // resultsTreeView
            this.resultsTreeView.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.resultsTreeView.Location = new System.Drawing.Point(10, 79);
            this.resultsTreeView.Name = "resultsTreeView";
            this.resultsTreeView.Size = new System.Drawing.Size(428, 299);
            this.resultsTreeView.TabIndex = 2;
            this.resultsTreeView.BeforeExpand += new TreeViewCancelEventHandler(this.ResultsTreeView_BeforeExpand);
            this.resultsTreeView.AfterSelect += new TreeViewEventHandler(this.ResultsTreeView_AfterSelect);

            // closeButton
            this.closeButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.closeButton.DialogResult = DialogResult.Cancel;
            this.closeButton.Location = new System.Drawing.Point(339, 384);
            this.closeButton.Name = "closeButton";
            this.closeButton.Size = new System.Drawing.Size(99, 23);
            this.closeButton.TabIndex = 3;
            this.closeButton.Text = "&Close";
            this.closeButton.UseVisualStyleBackColor = true;

            // addWatchButton
            this.addWatchButton.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.addWatchButton.Enabled = false;
            this.addWatchButton.Location = new System.Drawing.Point(339, 40);
            this.addWatchButton.Name = "addWatchButton";
            this.addWatchButton.Size = new System.Drawing.Size(99, 23);
            this.addWatchButton.TabIndex = 4;
            this.addWatchButton.Text = "&Add Watch";
            this.addWatchButton.UseVisualStyleBackColor = true;
            this.addWatchButton.Click += new EventHandler(this.AddWatchButton_Click);

            // cancelEvaluationButton
            this.cancelEvaluationButton.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.cancelEvaluationButton.Location = new System.Drawing.Point(339, 11);
            this.cancelEvaluationButton.Name = "cancelEvaluationButton";
            this.cancelEvaluationButton.Size = new System.Drawing.Size(99, 23);
            this.cancelEvaluationButton.TabIndex = 5;
            this.cancelEvaluationButton.Text = "Cancel";
            this.cancelEvaluationButton.UseVisualStyleBackColor = true;
            this.cancelEvaluationButton.Click += new EventHandler(this.CancelEvaluationButton_Click);

            // EvaluateDialog
            this.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(450, 415);
            this.Controls.Add(this.addWatchButton);
            this.Controls.Add(this.closeButton);
            this.Controls.Add(this.resultsTreeView);
            this.Controls.Add(this.expressionTextBox);
            this.Controls.Add(this.evaluateButton);
            this.Controls.Add(this.cancelEvaluationButton);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "EvaluateDialog";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Evaluate Expression";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
