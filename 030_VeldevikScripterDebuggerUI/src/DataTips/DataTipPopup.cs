/*
 * A popup that asks the debugger's expression evaluator for one value or for the children of an
 * expression, puts the results in its content control, and then sizes and shows itself at a client
 * point of the owner edit control. The constructor starts the evaluation. If Close is called while
 * that is still running, it cancels the evaluation rather than closing, and the popup is never
 * shown. Expanding an item opens a child popup in Children mode with this popup as its owner,
 * which builds a chain. The child tells its parent when it is shown and when it closes so the
 * parent can repaint. While a popup is shown, a global input listener closes it on key presses,
 * outside clicks or when the mouse leaves a padded area.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using Veldevik.Common;
using Veldevik.Scripter.Debugger.ExpressionEvaluation;
using Veldevik.Scripter.Debugger.UI.DataTips.Painting;
using Veldevik.Scripter.Debugger.UI.Evaluation.CodeCompletion;

namespace Veldevik.Scripter.Debugger.UI.DataTips
{
    [DesignerCategory("Code")]
    internal class DataTipPopup : Popup, IDataTipInternal
    {
        /// <summary>
        /// Above this count ShowPopup caps the height. The content control then sees that its
        /// height differs from its preferred height and shows its scroll buttons.
        /// </summary>
        private const int MaxVisibleItemsCount = 15;
        /// <summary>
        /// Unscaled pixels of slack around the popups, scaled with DisplayScaling.AutoScale. The
        /// mouse may move this far outside before the tip closes.
        /// </summary>
        private const int CloseOnMouseLeaveRegionPadding = 30;

        /// <summary>
        /// Cancelled by IDataTip.Close during evaluation. Evaluate checks it after the await to
        /// decide whether to show at all.
        /// </summary>
        private CancellationTokenSource evaluationCancellationTokenSource = new CancellationTokenSource();
        /// <summary>
        /// Set to true when Evaluate ends, whether it finished or was cancelled. State reports
        /// Evaluating until then.
        /// </summary>
        private bool evaluated = false;

        /// <summary>
        /// Created and registered in ShowPopup, unregistered in OnClosed.
        /// </summary>
        private MouseHookListener hookListener;
        /// <summary>
        /// At most one child popup. ExpandItem collapses the existing one before opening another.
        /// </summary>
        private DataTipPopup expandedItemPopup;

        public DataTipPopup(DataTipShowParameters parameters)
            : base(new DataTipPopupContentControl())
        {
            // This must come before anything touches the content's lazy children, because they are
            // built with this reference.
            Content.DataTip = this;
            Parameters = parameters;
            Size = new System.Drawing.Size(100, 100);
            ShowingAnimation = HidingAnimation = PopupAnimations.None;
            FocusOnOpen = false;
            // Closing is driven by MouseHookListener rather than by the base popup.
            AutoClose = false;
            // This runs last, so Parameters is already set when GetEvaluationResultsAsync reads
            // it.
            Evaluate();
        }

        public DataTipShowParameters Parameters { get; private set; }
        /// <summary>
        /// Evaluating takes precedence. Hidden covers both a popup whose evaluation was cancelled
        /// before it was shown and one that has been closed.
        /// </summary>
        public DataTipState State
        {
            get
            {
                if(!evaluated)
                    return DataTipState.Evaluating;
                if(!Visible)
                    return DataTipState.Hidden;
                return DataTipState.Visible;
            }
        }

        /// <summary>
        /// A child that is still evaluating does not count. The painter uses this to switch the
        /// parent to its overlapped brushes and text styles.
        /// </summary>
        public bool HasExpandedItem =>
            expandedItemPopup != null && expandedItemPopup.State == DataTipState.Visible;

        public DataTipPainter Painter =>
            Parameters.CustomPainter ?? DataTip.DefaultPainter;

        public Rectangle ScreenBounds => Bounds;

        private new DataTipPopupContentControl Content =>
            (DataTipPopupContentControl)base.Content;

        void IDataTipInternal.ExpandItem(EvaluationResult item, Rectangle itemScreenBounds)
        {
            if(expandedItemPopup != null)
                ((IDataTipInternal)this).CollapseExpandedItem();

            // The bottom-left of the item, converted to the owner control's client coordinates,
            // places the child just below the item. The child inherits this tip's custom painter.
            expandedItemPopup = (DataTipPopup)DataTip.Show(new DataTipShowParameters(
                Parameters.OwnerEditControl,
                Parameters.Debugger,
                item.Expression,
                Parameters.OwnerEditControl.PointToClient(
                    new Point(itemScreenBounds.Left, itemScreenBounds.Bottom)),
                DataTipEvaluationMode.Children,
                this,
                Parameters.CustomPainter));
        }

        bool IDataTipInternal.IsItemExpanded(EvaluationResult item)
        {
            if(expandedItemPopup == null)
                return false;
            // Items are matched to the child by comparing expression strings.
            return expandedItemPopup.Parameters.Expression == item.Expression &&
                expandedItemPopup.State == DataTipState.Visible;
        }

        bool IDataTipInternal.IsItemExpanding(EvaluationResult item)
        {
            if(expandedItemPopup == null)
                return false;
            return expandedItemPopup.Parameters.Expression == item.Expression &&
                expandedItemPopup.State == DataTipState.Evaluating;
        }

        /// <summary>
        /// Callers check expandedItemPopup for null first. If the child is still evaluating, Close
        /// only cancels it. Otherwise the child's OnClosed also calls back into
        /// OnExpandedItemPopupClosed.
        /// </summary>
        void IDataTipInternal.CollapseExpandedItem()
        {
            ((IDataTip)expandedItemPopup).Close();
            expandedItemPopup = null;
            Refresh();
        }

        void IDataTip.Close()
        {
            // A popup that is still evaluating has not been shown. Cancelling makes Evaluate
            // return before ShowPopup.
            if(State == DataTipState.Evaluating)
            {
                evaluationCancellationTokenSource.Cancel();
            }
            else
            {
                Close();
            }
        }

        public bool CanScroll(bool up)
        {
            return Content.CanScroll(up);
        }

        void IDataTipInternal.Scroll(bool up)
        {
            // Scrolls one item per call. Up stops at index 0 and down stops once the top index
            // reaches the last item.
            if(up)
            {
                if(Content.TopItemIndex > 0)
                    Content.TopItemIndex--;
            }
            else
            {
                if(Content.TopItemIndex < Content.ItemsCount - 1)
                    Content.TopItemIndex++;
            }
        }

        protected override void OnClosed(ToolStripDropDownClosedEventArgs e)
        {
            // Collapsing the child first lets each popup's OnClosed close its own child, so the
            // whole chain below this popup closes.
            if(expandedItemPopup != null)
                ((IDataTipInternal)this).CollapseExpandedItem();

            InputSpy.UnregisterListener(hookListener);

            // OwnerDataTip is null for a root tip. Otherwise it is cast to DataTipPopup, so the
            // parent clears its reference and repaints.
            var parentPopup = (DataTipPopup)Parameters.OwnerDataTip;
            parentPopup?.OnExpandedItemPopupClosed();

            base.OnClosed(e);
        }

        private async void Evaluate()
        {
            evaluated = false;
            try
            {
                // The content control is read before the await and then used after it.
                var contentControl = Content;
                var results = await GetEvaluationResultsAsync();
                contentControl.SetEvaluationResults(results, Parameters.EvaluationMode);
            }
            catch(OperationCanceledException)
            {
                // do nothing
            }
            // Reached after success or cancellation alike. The cancellation flag then decides
            // whether to show.
            evaluated = true;
            if(evaluationCancellationTokenSource.IsCancellationRequested)
                return;
            ShowPopup();

            // The parent repaints now that HasExpandedItem is true, which switches it to the
            // overlapped look.
            var parentPopup = (DataTipPopup)Parameters.OwnerDataTip;
            parentPopup?.OnExpandedItemPopupShown();
        }

        private void OnExpandedItemPopupShown()
        {
            Refresh();
        }

        private void ShowPopup()
        {
            var preferredSize = Content.PreferredSize;
            // Example: with 40 items the height becomes that of 15 items plus both scroll buttons
            // and the vertical padding. The width stays the preferred width.
            if(Content.ItemsCount > MaxVisibleItemsCount)
            {
                preferredSize.Height = Content.GetMaxHeight(MaxVisibleItemsCount);
            }
            Size = preferredSize;

            // Every popup in the chain registers its own listener, so a single key press closes
            // all of them.
            InputSpy.RegisterListener(hookListener = new MouseHookListener(this));

            // The popup is anchored to a 1x1 rectangle at the requested client point of the owner
            // control.
            Show(Parameters.OwnerEditControl, new Rectangle(Parameters.PopupClientPosition,
                                                           new Size(1, 1)));
        }

        private bool IsPointInBounds(Point point, Padding padding)
        {
            // ScreenBounds returns Bounds, so the point is taken as a screen point compared with
            // Bounds grown by the padding.
            return Bounds.InflatedWithPadding(padding).Contains(point);
        }

        private bool IsPointInBoundsOfThisOrAnyChildPopup(Point point, Padding padding)
        {
            if(IsPointInBounds(point, padding))
                return true;

            // Recurses down the chain of expanded children, so a point over any descendant counts
            // as inside.
            return expandedItemPopup != null &&
                expandedItemPopup.IsPointInBoundsOfThisOrAnyChildPopup(point, padding);
        }

        private bool IsPointInBoundsOfThisOrAnyChildPopup(Point point)
        {
            return IsPointInBoundsOfThisOrAnyChildPopup(point,
                new Padding(
                    DisplayScaling.AutoScale(CloseOnMouseLeaveRegionPadding)));
        }

        private void OnExpandedItemPopupClosed()
        {
            expandedItemPopup = null;
            Refresh();
        }

        private async Task<System.Collections.Generic.IEnumerable<EvaluationResult>> GetEvaluationResultsAsync()
        {
            switch(Parameters.EvaluationMode)
            {
            case DataTipEvaluationMode.Value:
                // Value mode wraps the single result in a one-element array, so the content
                // control always gets a sequence.
                var evaluationResult = await Parameters.Debugger.ExpressionEvaluator
                    .EvaluateExpressionAsync(Parameters.Expression,
                                             evaluationCancellationTokenSource.Token);
                return new[] { evaluationResult };
            case DataTipEvaluationMode.Children:
                return await Parameters.Debugger.ExpressionEvaluator
                    .EvaluateChildrenAsync(Parameters.Expression,
                                           evaluationCancellationTokenSource.Token);
            default:
                throw Check.GetEnumValueNotSupportedException(Parameters.EvaluationMode);
            }
        }

        /// <summary>
        /// Every handler returns false, so no input is consumed. The listener only watches input to
        /// close or scroll its popup.
        /// </summary>
        private class MouseHookListener : InputSpy.IInputSpyMouseListener, InputSpy.IInputSpyKeyboardListener
        {
            private readonly DataTipPopup popup;

            public MouseHookListener(DataTipPopup popup)
            {
                this.popup = popup;
            }

            public bool OnInputSpyKeyDown(InputSpy.InputSpyKeyEventArgs e)
            {
                popup.Close();
                return false;
            }

            public bool OnInputSpyKeyUp(InputSpy.InputSpyKeyEventArgs e)
            {
                return false;
            }

            public bool OnInputSpyMouseDown(InputSpy.InputSpyMouseEventArgs e)
            {
                // Uses no padding, unlike mouse moves, so only a click really inside this popup or
                // one of its descendants keeps it open.
                if(!popup.IsPointInBoundsOfThisOrAnyChildPopup(e.Location, new Padding()))
                {
                    popup.Close();
                }

                // A click outside closes the tip. Returning false lets the click through to the
                // tip or the editor.
                return false;
            }

            public bool OnInputSpyMouseMove(InputSpy.InputSpyMouseEventArgs e)
            {
                // A child's listener checks only the child and its descendants. Moving from a
                // child back over its parent, beyond the padding, closes the child while the
                // parent stays open.
                if(!popup.IsPointInBoundsOfThisOrAnyChildPopup(e.Location))
                {
                    popup.Close();
                }
                return false;
            }

            public bool OnInputSpyMouseUp(InputSpy.InputSpyMouseEventArgs e)
            {
                return false;
            }

            public bool OnInputSpyMouseWheel(InputSpy.InputSpyMouseEventArgs e)
            {
                // The wheel scrolls only when the pointer is exactly over this popup and no child
                // is open. A positive Delta scrolls up. Over a child nothing happens here, and
                // outside the whole chain the popup closes.
                if(popup.IsPointInBounds(e.Location, new Padding()))
                {
                    if(!popup.HasExpandedItem)
                        ((IDataTipInternal)popup).Scroll(e.Delta > 0);
                }
                else if(!popup.IsPointInBoundsOfThisOrAnyChildPopup(e.Location, new Padding()))
                {
                    popup.Close();
                }
                return false;
            }
        }
    }
}
