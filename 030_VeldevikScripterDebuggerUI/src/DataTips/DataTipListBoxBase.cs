/*
 * A minimal list control built on ScrollableControl that stores items in an observable collection
 * and paints them as rows of fixed ItemHeight. A collection change resets the vertical scroll
 * range to item count times ItemHeight and repaints. While a BeginUpdate/EndUpdate pair is open
 * this is deferred, and EndUpdate does it once. TopIndex, row rectangles and hit testing are
 * derived from ItemHeight and the scroll position. Subclasses change the look through OnDrawItem
 * and OnPaintBackgroundRegion.
 */
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Veldevik.Scripter.Debugger.UI.DataTips
{
    using System;

    [ToolboxItem(false), DesignerCategory("Code")]
    internal class DataTipListBoxBase : ScrollableControl
    {
        /// <summary>
        /// First visible row; the TopIndex setter keeps VerticalScroll.Value in step with it.
        /// </summary>
        int topIndex;
        /// <summary>
        /// True between BeginUpdate and EndUpdate, and suppresses the work in OnItemsChanged.
        /// </summary>
        bool updating;

        readonly ObservableCollection<object> items = new ObservableCollection<object>();

        public DataTipListBoxBase()
        {
            // Each add, remove or clear raises CollectionChanged, so N adds outside an update
            // batch cause N refreshes.
            this.items.CollectionChanged += (o, e) => this.OnItemsChanged();

            this.SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            this.SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
        }

        public System.Collections.Generic.IList<object> Items => this.items;

        public int TopIndex
        {
            get => this.topIndex;
            set
            {
                var itemsInScrollPage = this.ItemsInScrollPage;
                // Limits the top index to at least 0 and at most the last full page. For example,
                // 10 items with a height holding 4 rows give at most 10 - 4 = 6.
                var actualValue = Math.Max(0, Math.Min(value, this.items.Count - itemsInScrollPage));

                this.topIndex = actualValue;
                // The scroll position is in pixels. For example, TopIndex 6 with rows 20 high sets
                // 120.
                this.VerticalScroll.Value = actualValue * this.ItemHeight;
                this.Refresh();
                this.OnTopIndexChanged();
            }
        }

        public int ItemHeight { get; set; }

        /// <summary>
        /// Counts only whole rows that fit in the current height, not a partly visible bottom row.
        /// ItemHeight must be non-zero before this is read.
        /// </summary>
        protected int ItemsInScrollPage => this.Height / this.ItemHeight;

        /// <summary>
        /// Batches do not nest. A second BeginUpdate throws, and so does EndUpdate without a
        /// matching BeginUpdate.
        /// </summary>
        public void BeginUpdate()
        {
            if (this.updating)
                throw new Exception();

            this.updating = true;
        }

        public void EndUpdate()
        {
            if (!this.updating)
                throw new Exception();

            this.updating = false;
            // Applies the deferred scroll range and refresh once for every change made during the
            // batch.
            this.OnItemsChanged();
        }

        protected virtual void OnTopIndexChanged()
        {
        }

        /// <summary>
        /// Default rendering draws the item's ToString text at the top-left corner of its row.
        /// </summary>
        protected virtual void OnDrawItem(DrawItemEventArgs e)
        {
            if (this.Items.Count > 0)
            {
                e.DrawBackground();
                e.Graphics.DrawString(
                    this.Items[e.Index].ToString(), e.Font, new SolidBrush(this.ForeColor), new PointF(e.Bounds.X, e.Bounds.Y));
            }
        }

        protected virtual void OnPaintBackgroundRegion(Graphics g, Region region)
        {
            g.FillRegion(new SolidBrush(this.BackColor), region);
        }

        /// <summary>
        /// Rows are in client coordinates shifted up by the scroll offset, so rows above the view
        /// get a negative Y.
        /// </summary>
        protected Rectangle GetItemRectangle(int index)
        {
            return new Rectangle(
                this.ClientRectangle.Left,
                this.ClientRectangle.Top + this.ItemHeight * index - this.VerticalScroll.Value,
                this.ClientRectangle.Width,
                this.ItemHeight);
        }

        /// <summary>
        /// Adds the row offset within the view to TopIndex, and returns -1 for points outside the
        /// client area. For example, TopIndex 3, ItemHeight 20 and Y 45 give 3 + 2 = 5.
        /// </summary>
        protected int IndexFromPoint(Point point)
        {
            if (!this.ClientRectangle.Contains(point))
                return -1;

            return this.TopIndex + point.Y / this.ItemHeight;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            // The whole clip area is filled as background first; rows are painted over it
            // afterwards.
            var region = new Region(e.ClipRectangle);
            this.OnPaintBackgroundRegion(e.Graphics, region);

            if (this.Items.Count > 0)
            {
                for (var i = 0; i < this.Items.Count; i++)
                {
                    var itemRect = this.GetItemRectangle(i);
                    // Every index is checked, but only rows touching the clip rectangle are drawn.
                    if (e.ClipRectangle.IntersectsWith(itemRect))
                    {
                        this.OnDrawItem(new DrawItemEventArgs(
                            e.Graphics, this.Font, itemRect, i, DrawItemState.Default, this.ForeColor, this.BackColor));
                        region.Complement(itemRect);
                    }
                }
            }

            base.OnPaint(e);
        }

        private void OnItemsChanged()
        {
            if (!this.updating)
            {
                this.VerticalScroll.Maximum = this.items.Count * this.ItemHeight;
                this.Refresh();
            }
        }
    }
}
