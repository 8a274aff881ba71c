/*
 * Holds the fixed inputs for one data tip. These are the control whose client coordinates place
 * the popup, the debugger whose expression evaluator computes results, the expression itself and
 * the evaluation mode, which defaults to Value. They also include the owning tip, null for a root
 * tip and the parent for nested ones, and an optional painter used instead of
 * DataTip.DefaultPainter.
 */
using Veldevik.Scripter.Debugger.UI.DataTips.Painting;
using System.Drawing;
using System.Windows.Forms;

namespace Veldevik.Scripter.Debugger.UI.DataTips
{
    public class DataTipShowParameters
    {
        public DataTipShowParameters(Control ownerEditControl, IScriptDebuggerBase debugger,
            string expression, Point popupClientPosition, DataTipEvaluationMode evaluationMode = DataTipEvaluationMode.Value,
            IDataTip ownerDataTip = null, DataTipPainter customPainter = null)
        {
            OwnerEditControl = ownerEditControl;
            Debugger = debugger;
            Expression = expression;
            PopupClientPosition = popupClientPosition;
            EvaluationMode = evaluationMode;
            OwnerDataTip = ownerDataTip;
            CustomPainter = customPainter;
        }

        public Control OwnerEditControl { get; private set; }
        public IScriptDebuggerBase Debugger { get; private set; }
        public string Expression { get; private set; }
        /// <summary>
        /// Given in client coordinates of OwnerEditControl.
        /// </summary>
        public Point PopupClientPosition { get; private set; }
        public DataTipEvaluationMode EvaluationMode { get; private set; }
        /// <summary>
        /// The popup casts this to DataTipPopup, so it must be null or a tip returned by
        /// DataTip.Show.
        /// </summary>
        public IDataTip OwnerDataTip { get; private set; }
        public DataTipPainter CustomPainter { get; private set; }
    }
}
