/*
 * Lays out the inside of a data tip popup: a results list and, when needed, an up and a down
 * scroll button. Each is created on first access and given the owning data tip. The preferred size
 * is the list's preferred size plus the painter's popup padding. When the popup caps its height,
 * OnResize notices that the height differs from the preferred height, places the buttons at the
 * top and bottom inside the border and gives the list the space between. Painting fills the
 * background and draws the border using the data tip's painter.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Veldevik.Common;
using Veldevik.Scripter.Debugger.ExpressionEvaluation;
using Veldevik.Scripter.Debugger.UI.Evaluation.CodeCompletion;

namespace Veldevik.Scripter.Debugger.UI.DataTips
{
    [DesignerCategory("Code")]
    internal class DataTipPopupContentControl : Control
    {
        private DataTipListBox resultsListBox;
        private DataTipScrollButton upScrollButton;
        private DataTipScrollButton downScrollButton;

        public DataTipPopupContentControl()
        {
            // Together these two styles draw every paint through one double buffer, which avoids
            // flicker.
            SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
        }

        /// <summary>
        /// Assigned by the popup constructor before any child control is created. Each lazy child
        /// keeps the value it sees at creation.
        /// </summary>
        public IDataTipInternal DataTip { get; set; }

        public int ItemHeight => ResultsListBox.ItemHeight;

        public int ItemsCount => ResultsListBox.Items.Count;

        public int TopItemIndex
        {
            // The getter and setter use the fields directly. The list exists once results are set,
            // and both buttons exist after the first OnResize, which touches both button
            // properties.
            get => resultsListBox.TopIndex;
            set
            {
                if(resultsListBox.TopIndex == value)
                    return;
                resultsListBox.TopIndex = value;
                // The buttons are repainted so that their look follows the new scroll position.
                upScrollButton.Refresh();
                downScrollButton.Refresh();
            }
        }

        private DataTipListBox ResultsListBox
        {
            get
            {
                if(resultsListBox == null)
                {
                    resultsListBox = new DataTipListBox(DataTip);
                    Controls.Add(resultsListBox);
                }
                return resultsListBox;
            }
        }

        private DataTipScrollButton UpScrollButton
        {
            get
            {
                if(upScrollButton == null)
                {
                    upScrollButton = new DataTipScrollButton(DataTip, true);
                    Controls.Add(upScrollButton);
                }
                return upScrollButton;
            }
        }

        private DataTipScrollButton DownScrollButton
        {
            get
            {
                if(downScrollButton == null)
                {
                    downScrollButton = new DataTipScrollButton(DataTip, false);
                    Controls.Add(downScrollButton);
                }
                return downScrollButton;
            }
        }

        public void SetEvaluationResults(IEnumerable<EvaluationResult> items, DataTipEvaluationMode evaluationMode)
        {
            ResultsListBox.SetItems(items, evaluationMode);
        }

        /// <summary>
        /// proposedSize is ignored. Example: a 200x90 list with 2 px padding on each side gives
        /// 204x94.
        /// </summary>
        public override System.Drawing.Size GetPreferredSize(System.Drawing.Size proposedSize)
        {
            return ResultsListBox.PreferredSize + DataTip.Painter.PopupPadding.Size;
        }

        /// <summary>
        /// Example: if 15 items measure 270 px tall, ScrollButtonHeight is 10 and the padding is 2
        /// top and bottom, the result is 270 + 20 + 4 = 294.
        /// </summary>
        public int GetMaxHeight(int maxVisibleItemsCount)
        {
            var painter = DataTip.Painter;
            return ResultsListBox.CalculateItemsSize(maxVisibleItemsCount).Height +
                painter.ScrollButtonHeight * 2 + painter.PopupPadding.Vertical;
        }

        public bool CanScroll(bool up)
        {
            // Up is possible while the first item is hidden and down while the last item is
            // hidden.
            return !resultsListBox.IsItemVisible(up ? 0 : resultsListBox.Items.Count - 1);
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);

            var painter = DataTip.Painter;

            // deflate bounds by padding
            var rect = ClientRectangle
                .DeflatedWithPadding(new Padding(painter.PopupBorderThickness))
                .DeflatedWithPadding(painter.PopupPadding);

            // Only a height set by the popup that differs from the preferred height shows the
            // buttons, so an uncapped tip never shows them.
            var showScrollButtons = PreferredSize.Height != Height;

            UpScrollButton.Visible = DownScrollButton.Visible = showScrollButtons;
            if(showScrollButtons)
            {
                var height = painter.ScrollButtonHeight;
                var padding = painter.PopupBorderThickness;
                var borderPadding = new Padding(padding, 0, padding, 0);
                // The buttons span the full width minus the border on the left and right. They are
                // pushed inward by the border thickness from the top and bottom edges.
                UpScrollButton.Bounds = new Rectangle(ClientRectangle.Left, ClientRectangle.Top,
                                                      ClientRectangle.Width, height)
                                                      .DeflatedWithPadding(borderPadding)
                                                      .WithOffset(0, padding);
                DownScrollButton.Bounds =
                    new Rectangle(ClientRectangle.Left, ClientRectangle.Bottom - height,
                                  ClientRectangle.Width, height)
                                  .DeflatedWithPadding(borderPadding)
                                  .WithOffset(0, -padding);

                // The list loses one button height at the top and one at the bottom.
                rect = rect.DeflatedWithPadding(new Padding(0, height, 0, height));
            }

            ResultsListBox.Bounds = rect;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            // The background is filled first and the border is drawn over it. Both follow the
            // overlapped look when an item is expanded.
            DataTip.Painter.PaintItemBackground(e.Graphics, ClientRectangle, DataTip, isHovered: false);
            DataTip.Painter.PaintPopupBorder(e.Graphics, ClientRectangle, DataTip);
        }
    }
}
