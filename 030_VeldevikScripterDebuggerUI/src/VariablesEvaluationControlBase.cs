using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Veldevik.Scripter.Debugger.UI
{
    /// <summary>
    /// The base of the windows that show evaluation results in a tree (Locals, Watches): holds the
    /// debugger and the tree controller that evaluates against it.
    /// </summary>
    public abstract class VariablesEvaluationControlBase : UserControl
    {
        private IScriptDebuggerBase debugger;
        private EvaluationResultsTreeController treeController;

        /// <summary>
        /// Gets or sets the debugger whose expressions are shown.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public IScriptDebuggerBase Debugger
        {
            get { return debugger; }
            set
            {
                if (debugger == value)
                    return;
                var oldValue = debugger;
                debugger = value;
                OnDebuggerChanged(oldValue, value);
            }
        }

        /// <summary>
        /// The tree the results are shown in.
        /// </summary>
        protected abstract TreeView ResultsTreeView { get; }

        /// <summary>
        /// Evaluates into <see cref="ResultsTreeView"/> with the current debugger's evaluator;
        /// made on first use after the debugger changed.
        /// </summary>
        protected EvaluationResultsTreeController TreeController
        {
            get
            {
                if (treeController == null)
                    treeController = new EvaluationResultsTreeController(debugger?.ExpressionEvaluator, ResultsTreeView, OnEvaluationStateChanged);
                return treeController;
            }
        }

        /// <summary>
        /// Called when <see cref="Debugger"/> changes; the tree controller of the old debugger is
        /// dropped.
        /// </summary>
        protected virtual void OnDebuggerChanged(IScriptDebuggerBase oldValue, IScriptDebuggerBase newValue)
        {
            var oldController = treeController;
            treeController = null;
            if (oldController != null)
                oldController.Dispose();
        }

        /// <summary>
        /// Called when an evaluation starts, is cancelled or ends.
        /// </summary>
        protected virtual void OnEvaluationStateChanged()
        {
        }

        /// <summary>
        /// Stops painting the tree until <see cref="ResumeDrawing"/>.
        /// </summary>
        protected void SuspendDrawing()
        {
            ResultsTreeView?.BeginUpdate();
        }

        protected void ResumeDrawing()
        {
            ResultsTreeView?.EndUpdate();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && treeController != null)
            {
                treeController.Dispose();
                treeController = null;
            }
            base.Dispose(disposing);
        }
    }
}
