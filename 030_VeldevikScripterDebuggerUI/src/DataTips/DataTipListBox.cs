/*
 * Owner-drawn list for a data tip popup. SetItems turns evaluation results into DataTipListBoxItem
 * rows. Painting lays out each row left to right as expand arrow, image, name, column separator
 * and value, using metrics from the data tip's Painter. Column widths and total size are measured
 * over the items and cached in itemsSize; SetItems clears the cache, and GetItemsSize measures
 * again on demand. Moving the mouse over the arrow column of a row with children asks the data tip
 * to expand it, and the row under the cursor is tracked so its background can be painted as
 * hovered.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Linq;
using System.Windows.Forms;
using Veldevik.Common;

namespace Veldevik.Scripter.Debugger.UI.DataTips
{
    using Debugger.ExpressionEvaluation;
    using Painting;

    [ToolboxItem(false), DesignerCategory("Code")]
    internal class DataTipListBox : DataTipListBoxBase
    {
        /// <summary>
        /// Supplies the Painter for every drawing call and metric, and holds the expanded and
        /// expanding state of items; this control only queries that state and requests expansion.
        /// </summary>
        readonly IDataTipInternal dataTip;
        /// <summary>
        /// Cached layout over all items. Null means stale, and GetItemsSize rebuilds it on the next
        /// read.
        /// </summary>
        ItemsSize itemsSize;
        /// <summary>
        /// Becomes true once any item has a non-blank value. The column separator is drawn only
        /// when it is true.
        /// </summary>
        bool valueColumnNonEmpty;
        /// <summary>
        /// Row under the cursor, or -1 for none. OnDrawItem compares each row index against it to
        /// choose the hover background.
        /// </summary>
        int hoveredItemIndex = -1;

        /// <summary>
        /// Result of one layout measurement. Sizing, arrow hit testing and painting all read it, so
        /// they agree on column positions.
        /// </summary>
        private class ItemsSize
        {
            public ItemsSize(
                        Size totalSize, int expandArrowColumnEndPosition, int imageColumnWidth, int nameColumnWidth)
            {
                this.TotalSize = totalSize;
                this.ExpandArrowColumnEndPosition = expandArrowColumnEndPosition;
                this.ImageColumnWidth = imageColumnWidth;
                this.NameColumnWidth = nameColumnWidth;
            }

            public Size TotalSize { get; private set; }
            /// <summary>
            /// X offset that ends the arrow's hot area: arrow width plus its horizontal padding
            /// plus the image's left padding.
            /// </summary>
            public int ExpandArrowColumnEndPosition { get; private set; }
            public int ImageColumnWidth { get; private set; }
            /// <summary>
            /// Widest name text plus name padding. Painting adds this shared width on every row, so
            /// separators and values line up.
            /// </summary>
            public int NameColumnWidth { get; private set; }
        }

        public DataTipListBox(IDataTipInternal dataTip)
        {
            this.dataTip = dataTip;

            // Row height is fixed here from painter metrics. Painter metrics that change later do
            // not resize rows.
            this.ItemHeight = GetItemHeight(dataTip);
            // Lifts any practical size cap so the full measured content size from GetPreferredSize
            // can be applied.
            this.MaximumSize = new Size(int.MaxValue, int.MaxValue);

            this.Margin = new Padding();
            this.Padding = new Padding();
        }

        protected override CreateParams CreateParams
        {
            get
            {
                var createParams = base.CreateParams;
                // Clearing the WS_VSCROLL window style hides the native vertical scroll bar. The
                // list is moved through TopIndex instead.
                const int WS_VSCROLL = 0x200000;
                createParams.Style &= ~WS_VSCROLL;
                return createParams;
            }
        }

        /// <summary>
        /// Ignores the proposed size and returns the cached size of all items.
        /// </summary>
        public override Size GetPreferredSize(Size proposedSize) => this.GetItemsSize().TotalSize;

        /// <summary>
        /// Rows are replaced inside BeginUpdate/EndUpdate, so the base class skips its per-add
        /// scroll range update and refresh and does them once at EndUpdate.
        /// </summary>
        public void SetItems(IEnumerable<EvaluationResult> results, DataTipEvaluationMode evaluationMode)
        {
            this.BeginUpdate();
            this.Items.Clear();
            this.valueColumnNonEmpty = false;
            foreach (var result in results)
            {
                var item = this.CreateItem(result, evaluationMode);
                // The check stops after the first non-blank value. A list holding only groups,
                // whose value is empty, keeps the flag false and shows no separator.
                if (!this.valueColumnNonEmpty)
                {
                    this.valueColumnNonEmpty = !string.IsNullOrWhiteSpace(item.Value);
                }
                this.Items.Add(item);
            }

            this.EndUpdate();
            // The old measurement belongs to the previous rows, so it is dropped here.
            this.itemsSize = null;
        }

        /// <summary>
        /// Measures only the first maxItemsCount rows and does not touch the cache. With 30 items
        /// and maxItemsCount 10, the height is 10 * ItemHeight and the widths cover only those 10
        /// rows.
        /// </summary>
        public Size CalculateItemsSize(int maxItemsCount) => this.CalculateItemsPreferredSize(maxItemsCount).TotalSize;

        /// <summary>
        /// Compares the index with TopIndex and the number of whole rows that fit in Height. With
        /// TopIndex 5, Height 100 and ItemHeight 20 there are 5 rows per page, so indexes 5 through
        /// 10 return true.
        /// </summary>
        public bool IsItemVisible(int index)
        {
            if (index < this.TopIndex)
                return false;

            var itemsPerPage = this.Height / this.ItemHeight;
            if (index > this.TopIndex + itemsPerPage)
                return false;

            return true;
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            // The hovered row is updated before the arrow check, so the highlight follows the
            // cursor over any column.
            this.UpdateHoveredItem();

            var index = this.IndexFromPoint(e.Location);
            // -1 means the point lies outside the client area.
            if (index == -1)
                return;

            var expandArrowColumnEndPosition = this.GetItemsSize().ExpandArrowColumnEndPosition;
            // Only the arrow column triggers expansion; moving over the name or the value does
            // nothing here.
            if (e.Location.X < expandArrowColumnEndPosition)
            {
                var item = (DataTipListBoxItem)this.Items[index];
                if (item.HasChildren)
                {
                    // Skips rows that are already expanded or still expanding, so repeated moves
                    // over the same arrow start only one expansion.
                    if (!this.dataTip.IsItemExpanded(item.Data) && !this.dataTip.IsItemExpanding(item.Data))
                    {
                        // The anchor is the row rectangle adjusted by WithX at the arrow column
                        // end and then converted to screen coordinates.
                        this.dataTip.ExpandItem(item.Data,
                            this.RectangleToScreen(this.GetItemRectangle(index).WithX(expandArrowColumnEndPosition)));
                    }
                }
            }
        }

        protected override void OnTopIndexChanged()
        {
            base.OnTopIndexChanged();
            // Scrolling moves rows under a still cursor, so the hovered index is recomputed from
            // the cursor position.
            this.UpdateHoveredItem();
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            // Resets hover state without refreshing; the next paint draws no row as hovered.
            this.hoveredItemIndex = -1;
        }

        protected override void OnPaintBackgroundRegion(Graphics g, Region region)
        {
            // Hands background painting to the painter, so the list is filled the same way as the
            // popup.
            this.dataTip.Painter.PaintPopupBackground(g, region, this.dataTip);
        }

        /// <summary>
        /// Builds the row by advancing left past each part's padding and size. Every part is
        /// centred vertically by calcRect, and the value starts after the shared name column width,
        /// so it lines up across rows.
        /// </summary>
        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            var painter = this.dataTip.Painter;
            var g = e.Graphics;
            var bounds = e.Bounds;
            var item = (DataTipListBoxItem)this.Items[e.Index];

            // Centres a part vertically in the row. For a 20-pixel row at Top 40 and a part 16
            // high, the Y given to WithY is 40 + (20 - 16) / 2 = 42.
            Func<int, Size, Rectangle> calcRect = (left, size) =>
                new Rectangle(new Point(left, 0), size).WithY(bounds.Top + (bounds.Height - size.Height) / 2);

            painter.PaintItemBackground(g, bounds, this.dataTip, this.hoveredItemIndex == e.Index);

            int left;

            left = bounds.Left + painter.ExpandArrowPadding.Left;
            var expandArrowSize = painter.GetExpandArrowSize();
            // The arrow is drawn only for rows with children. Its width is still added below, so
            // names on all rows start at the same x.
            if (item.HasChildren)
                painter.PaintItemExpandArrow(
                    g,
                    calcRect(left, expandArrowSize),
                    this.dataTip,
                    item.Data,
                    this.dataTip.IsItemExpanded(item.Data));

            left += painter.ExpandArrowPadding.Right + expandArrowSize.Width + painter.ItemImagePadding.Left;
            var imageSize = painter.GetItemImageSize();
            painter.PaintItemImage(g, calcRect(left, imageSize), this.dataTip, item.Data);

            left += painter.ItemImagePadding.Right + imageSize.Width + painter.ItemNameTextPadding.Left;
            var nameTextSize = painter.MeasureItemNameText(item.Data, item.Name);
            painter.PaintItemNameText(g, calcRect(left, nameTextSize), this.dataTip, item.Data, item.Name);

            var itemsSize = this.GetItemsSize();

            // NameColumnWidth is the same for every row, so the separator lands at one x in every
            // row.
            left += itemsSize.NameColumnWidth;
            if (valueColumnNonEmpty)
            {
                // The separator reaches one pixel past the row on each side.
                painter.PaintColumnSeparator(g, new Point(left, bounds.Top - 1), new Point(left, bounds.Bottom + 1), dataTip);
            }

            left += painter.GetColumnSeparatorWidth() + painter.ItemValueTextPadding.Left;
            var valueTextSize = painter.MeasureItemNameText(item.Data, item.Value);
            painter.PaintItemValueText(g, calcRect(left, valueTextSize), this.dataTip, item.Data, item.Value);
        }

        /// <summary>
        /// Row height is the text height plus the largest vertical padding of the four row parts.
        /// For example, text height 15 with vertical paddings 2, 4, 2 and 2 gives 19.
        /// </summary>
        private static int GetItemHeight(IDataTipInternal dataTip)
        {
            var painter = dataTip.Painter;

            var maxVerticalPadding = new[]
                {
                    painter.ExpandArrowPadding, painter.ItemImagePadding, painter.ItemNameTextPadding, painter.ItemValueTextPadding,
                }.Max(x => x.Vertical);

            return painter.GetItemTextHeight() + maxVerticalPadding;
        }

        private void UpdateHoveredItem()
        {
            // Cursor.Position is in screen coordinates, so it is converted to client coordinates
            // before hit testing.
            var index = this.IndexFromPoint(this.PointToClient(Cursor.Position));
            if (this.hoveredItemIndex != index)
            {
                this.hoveredItemIndex = index;
                // Refreshes only when the row changes, so moving within one row causes no repaint.
                this.Refresh();
            }
        }

        /// <summary>
        /// In ExpandableExpressions mode the name column shows the full expression, otherwise the
        /// result's own name. Errors show their message and never expand, values expand when they
        /// report children, and groups always expand with an empty value. Any other result type
        /// throws.
        /// </summary>
        private DataTipListBoxItem CreateItem(EvaluationResult data, DataTipEvaluationMode evaluationMode)
        {
            var name = evaluationMode == DataTipEvaluationMode.ExpandableExpressions ? data.Expression : data.Name;

            if (data is ErrorEvaluationResult errorResult)
                return new DataTipListBoxItem(data, name, errorResult.ErrorMessage, 0, false);

            if (data is ValueEvaluationResult valueResult)
                return new DataTipListBoxItem(data, name, valueResult.ValueString, 0, valueResult.HasChildren);

            if (data is GroupEvaluationResult)
                return new DataTipListBoxItem(data, name, "", 0, true);

            throw new Exception();
        }

        /// <summary>
        /// Measures every item, using int.MaxValue as the cap, and keeps the result until SetItems
        /// clears it.
        /// </summary>
        private ItemsSize GetItemsSize()
        {
            if (this.itemsSize == null)
                this.itemsSize = this.CalculateItemsPreferredSize(int.MaxValue);

            return this.itemsSize;
        }

        /// <summary>
        /// Takes the widest name and the widest value over the first maxItemsCount items, each with
        /// its padding, then adds the separator, arrow and image column widths. For example, names
        /// 60 wide with padding 4, values 80 wide with padding 4, separator 1, arrow column 12 and
        /// image column 20 give 64 + 1 + 84 + 12 + 20 = 181.
        /// </summary>
        private ItemsSize CalculateItemsPreferredSize(int maxItemsCount)
        {
            var painter = this.dataTip.Painter;

            var nameColWidth = int.MinValue;
            var valueColWidth = int.MinValue;

            var index = 0;
            foreach (DataTipListBoxItem item in this.Items)
            {
                // The pre-increment makes index a 1-based count, so maxItemsCount 3 stops before
                // the fourth item.
                if (++index > maxItemsCount)
                    break;

                var itemWidth = painter.MeasureItemNameText(item.Data, item.Name).Width + painter.ItemNameTextPadding.Horizontal;
                nameColWidth = Math.Max(nameColWidth, itemWidth);

                var valueWidth = painter.MeasureItemValueText(item.Data, item.Value).Width + painter.ItemValueTextPadding.Horizontal;
                valueColWidth = Math.Max(valueColWidth, valueWidth);
            }

            var width = nameColWidth + painter.GetColumnSeparatorWidth() + valueColWidth;
            var expandArrowColWidth = painter.GetExpandArrowSize().Width + painter.ExpandArrowPadding.Horizontal;
            var imageColWidth = painter.GetItemImageSize().Width + painter.ItemImagePadding.Horizontal;

            // The height uses the smaller of the item count and the cap. The arrow end offset is
            // returned alongside for mouse hit testing.
            return new ItemsSize(new Size(
                    width + expandArrowColWidth + imageColWidth, Math.Min(this.Items.Count, maxItemsCount) * this.ItemHeight),
                expandArrowColWidth + painter.ItemImagePadding.Left, imageColWidth, nameColWidth);
        }
    }
}
