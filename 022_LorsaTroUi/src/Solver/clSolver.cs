/*
 * Works out which of the editable and adjustable fields of one estimate row have a column in the
 * current layout, loads that row's local info for the adjustable ones, then shows a
 * quantity-solver dialog beside the active cell and packs its outcome into a ReturnFromSolver. The
 * constructor must run before DisplaySolver, since it builds the two layout dictionaries the
 * dialog receives. The public cancelled flag can be set by the constructor and by either
 * cancellation check in DisplaySolver.
 */
using System.Collections.Generic;
using System.Windows.Forms;


using QDAPI;
using QdvCommonApi = Ixdaza.CommonApi;
using LorsaTro.Ui.WorkbookView;

namespace LorsaTro.Ui.Solver
{
    public class clSolver
    {
        /// <summary>
        /// A field counts as present in the layout only when it is a key of this dictionary.
        /// </summary>
        Dictionary<string, QDAPI.ColumnDefiner> _ColsMinutes;
        List<string> _FieldsEditable;
        List<string> _FieldsAdjustable;
        QDAPI.Estimate _Estimate;
        /// <summary>
        /// Only the keys carry meaning when these are built; every value starts as null.
        /// </summary>
        Dictionary<string, object> _FieldsEditableExisingInLayout;
        Dictionary<string, object> _FieldsAdjustableExisingInLayout;

        /// <summary>
        /// Set when no editable or no adjustable field is in the layout, or when the dialog reports
        /// cancellation.
        /// </summary>
        public bool cancelled = false;

        string _TaskIndex;
        int _LineNumber;
        double _QEval = 1; ///< evaluated quantity of currently selected row
        double _QEvalWBS = 1; ///< evaluated quantity of wbs in which the selected row is
        double _QWBS = 1; ///< quantity of wbs in which the selected row is
        bool _RowBelongsToASet = false;
        bool _RowComesFromBase = false;
        double _QuantityOfParent = 1;
        public clSolver(Dictionary<string, QDAPI.ColumnDefiner> ColsMinutes, List<string> FieldsEditable, List<string> FieldsAdjustable, QDAPI.Estimate Estimate,
                                string taskIndex, int LineNumber, double qEval, double qEvalWBS, double qWBS, double quantityOfParent, bool rowBelongsToASet, bool rowComesFromBase)
        {
            _ColsMinutes = ColsMinutes;
            _FieldsEditable = FieldsEditable;
            _FieldsAdjustable = FieldsAdjustable;
            _Estimate = Estimate;
            _TaskIndex = taskIndex;
            _LineNumber = LineNumber;
            _QEval = qEval;
            _QEvalWBS = qEvalWBS;
            _QWBS = qWBS;
            _QuantityOfParent = quantityOfParent;
            _RowBelongsToASet = rowBelongsToASet;
            _RowComesFromBase = rowComesFromBase;

            _FieldsEditableExisingInLayout = new Dictionary<string, object>();
            foreach (var field in _FieldsEditable)
            {
                // Dictionary.Add throws on a duplicate key, so a name listed twice in
                // FieldsEditable raises an exception here.
                if (_ColsMinutes.ContainsKey(field))
                    _FieldsEditableExisingInLayout.Add(field, null);
            }
            if (_FieldsEditableExisingInLayout.Count == 0)
            {
                // il ne reste pas des champs éditables dans le layout, l'opération n'est pas possible
                cancelled = true; ;
                // Returning here leaves _FieldsAdjustableExisingInLayout null and skips
                // GetRowInfo.
                return;
            }

            _FieldsAdjustableExisingInLayout = new Dictionary<string, object>();
            foreach (var fieldAjustable in _FieldsAdjustable)
            {
                if (_ColsMinutes.ContainsKey(fieldAjustable))
                    _FieldsAdjustableExisingInLayout.Add(fieldAjustable, null);
            }
            if (_FieldsAdjustableExisingInLayout.Count == 0)
            {
                // il ne reste pas des champs ajustables dans le layout, l'opération n'est pas possible
                cancelled = true; ;
                return;
            }

            // Reached only when both dictionaries hold at least one field; the adjustable one is
            // passed with OnlyLocal mode for the given task index and line.
            _Estimate.GetRowInfo(_TaskIndex, _LineNumber, QDAPI.Estimate.GetRowInfoMode.OnlyLocal, _FieldsAdjustableExisingInLayout,
                        false, 0, true, true, 0, true);
        }

        public ReturnFromSolver DisplaySolver(string currentColumnID,string fieldToAdjust, LorsaTro.Ui.WorkbookView.QdvWorkbookView workbookView, 
                                            int X, int Y, int left, int right, int top, int bottom)
        {
            ReturnFromSolver retFromSolver = new ReturnFromSolver();
            using (var frmSolverForQuantities = new frmSolverForQuantities(_ColsMinutes, _FieldsEditableExisingInLayout, _FieldsAdjustableExisingInLayout,
                                currentColumnID,fieldToAdjust, _QEval, _QEvalWBS, _QWBS, _QuantityOfParent, _RowBelongsToASet, _RowComesFromBase))
            {
                // The dialog can flag itself cancelled while being constructed, before it is ever
                // shown.
                if (frmSolverForQuantities.cancelled)
                {
                    cancelled = true;
                    retFromSolver.Cancelled = true;
                    return retFromSolver;
                }
                frmSolverForQuantities.WindowState = FormWindowState.Normal;
                frmSolverForQuantities.StartPosition = FormStartPosition.Manual;
                // The terms reduce to X + right - Width + 2, so the dialog's right edge sits 2
                // pixels past the cell's right edge; with X=500, left=50, right=150, Width=300 the
                // left edge is 352 and the right edge 652.
                frmSolverForQuantities.Left = X + left - frmSolverForQuantities.Width + (right - left) + 2;
                // Moves the dialog up by its own topOfActiveCell offset from the cell's top.
                frmSolverForQuantities.Top = Y + top - frmSolverForQuantities.topOfActiveCell;

                frmSolverForQuantities.ShowDialog(workbookView);
                // Set before the second cancellation check, so a caller can tell a dialog shown
                // then cancelled from one never shown.
                retFromSolver.SolverForQuantitiesDisplayed = true;
                if (frmSolverForQuantities.cancelled)
                {
                    cancelled = true;
                    retFromSolver.Cancelled = true;
                    return retFromSolver;
                }

                // These are read only on a confirmed dialog; on cancellation FieldsToAdapt stays
                // null.
                retFromSolver.FieldsToAdapt = frmSolverForQuantities.returnedFields;
                retFromSolver.FieldSelectedForCompensation = frmSolverForQuantities.theFieldSelectedForCompensation;
            }

            return retFromSolver;
        }

        public class ReturnFromSolver
        {
            public Dictionary<string, double> FieldsToAdapt;
            public string FieldSelectedForCompensation;
            public bool Cancelled;
            public bool SolverForQuantitiesDisplayed = false;
        }
    }
}
