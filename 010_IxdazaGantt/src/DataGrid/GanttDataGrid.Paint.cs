/*
 * Lays out, paints and drives the grid columns alongside the chart control, whose RowHeight,
 * ScrollOffsetY and BarAreaTop keep the grid rows aligned with the chart rows. Visible columns run
 * left to right in Position order and scroll horizontally through a scroll bar that is resized on
 * every paint. DrawGrid serves both OnPaint and GetBitmap; for bitmaps it uses zero scroll offsets
 * and leaves out selection and focus. A mouse-down commits a running edit, then starts a header
 * resize, toggles a group glyph or selects rows, and the resize continues on move and ends on
 * mouse-up. Keys move the selection, open the Text editor and route clipboard, undo and expand
 * commands.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// Layout, painting, mouse and keyboard of the data grid.
    /// </summary>
    public partial class GanttDataGrid
    {
        /// <summary>
        /// The indent per tree level. It is also the space reserved for the expand glyph before the
        /// text.
        /// </summary>
        private const int IndentWidth = 14;
        private const int GlyphSize = 9;
        /// <summary>
        /// Resize state. It is set by a left-button press on a header edge, applied by OnMouseMove
        /// and cleared by OnMouseUp.
        /// </summary>
        private GanttDataColumn m_ResizingColumn;
        private int m_ResizeStartX;
        private int m_ResizeStartWidth;

        #region layout

        private int HeaderHeight
        {
            get
            {
                // The header matches the top of the chart's bar area, so grid row N lines up with
                // chart row N. Without it, the height follows the font.
                if (m_GanttControl != null && m_GanttControl.BarAreaTop > 0) return m_GanttControl.BarAreaTop;
                return Font.Height + 8;
            }
        }

        private int RowHeight
        {
            // Without a chart control, rows are 24 pixels high and nothing is scrolled.
            get { return m_GanttControl == null ? 24 : m_GanttControl.RowHeight; }
        }

        private int ScrollOffsetY
        {
            get { return m_GanttControl == null ? 0 : m_GanttControl.ScrollOffsetY; }
        }

        private int RowTop(int row)
        {
            // RowIndexFromPoint reverses this. With a header of 30, no offset and rows of 24, row
            // 2 starts at 78.
            return HeaderHeight + ScrollOffsetY + row * RowHeight;
        }

        /// <summary>
        /// Chart row under a y position of the grid, or -1 (header or below the last row).
        /// </summary>
        public int RowIndexFromPoint(int y)
        {
            if (m_GanttControl == null || y < HeaderHeight) return -1;
            // With a header of 30, no offset and rows of 24, y=80 gives (80-30)/24 = 2.
            int row = (y - HeaderHeight - ScrollOffsetY) / RowHeight;
            return row > m_GanttControl.MaxRowIndex ? -1 : row;
        }

        private List<GanttDataColumn> VisibleColumns
        {
            get
            {
                List<GanttDataColumn> list = new List<GanttDataColumn>();
                List<int> order = new List<int>();
                int index = 0;
                foreach (GanttDataColumn c in Columns)
                {
                    if (c.Visible)
                    {
                        list.Add(c);
                        order.Add(index);
                    }
                    index++;
                }
                // Sorted by Position; equal positions keep the list order.
                int[] keys = new int[list.Count];
                GanttDataColumn[] items = list.ToArray();
                for (int i = 0; i < keys.Length; i++) keys[i] = i;
                Array.Sort(keys, (a, b) =>
                {
                    int c = items[a].Position.CompareTo(items[b].Position);
                    return c != 0 ? c : order[a].CompareTo(order[b]);
                });
                List<GanttDataColumn> sorted = new List<GanttDataColumn>();
                foreach (int k in keys) sorted.Add(items[k]);
                return sorted;
            }
        }

        private int TotalColumnWidth
        {
            get
            {
                int w = 0;
                foreach (GanttDataColumn c in VisibleColumns) w += c.Width;
                return w;
            }
        }

        /// <summary>
        /// Screen rectangle of a cell (x shifted by the horizontal scroll).
        /// </summary>
        private Rectangle CellBounds(int row, GanttDataColumn column)
        {
            // Columns scrolled off to the left get negative x. A hidden column gives
            // Rectangle.Empty.
            int x = -m_ScrollX;
            foreach (GanttDataColumn c in VisibleColumns)
            {
                if (ReferenceEquals(c, column)) return new Rectangle(x, RowTop(row), c.Width, RowHeight);
                x += c.Width;
            }
            return Rectangle.Empty;
        }

        private GanttDataColumn ColumnFromX(int x)
        {
            int left = -m_ScrollX;
            foreach (GanttDataColumn c in VisibleColumns)
            {
                // Ranges are half-open, so a point on a boundary belongs to the column on its
                // right.
                if (x >= left && x < left + c.Width) return c;
                left += c.Width;
            }
            return null;
        }

        private GanttDataColumn ColumnEdgeFromX(int x)
        {
            int left = -m_ScrollX;
            foreach (GanttDataColumn c in VisibleColumns)
            {
                left += c.Width;
                // An edge matches within 3 pixels either side of a column's right border. The
                // first match in column order wins.
                if (Math.Abs(x - left) <= 3) return c;
            }
            return null;
        }

        private void UpdateScrollBar()
        {
            int total = TotalColumnWidth;
            // The bar is needed only when the columns are wider than the client area, and never at
            // zero width.
            bool need = total > ClientSize.Width && ClientSize.Width > 0;
            if (m_HScrollBar.Visible != need) m_HScrollBar.Visible = need;
            if (need)
            {
                m_HScrollBar.Minimum = 0;
                // LargeChange equals the client width, so the highest reachable value is total
                // minus width. With 800 wide columns and a width of 500, that is 300, and larger
                // values are clamped after a resize.
                m_HScrollBar.Maximum = total;
                m_HScrollBar.LargeChange = Math.Max(1, ClientSize.Width);
                m_HScrollBar.SmallChange = 20;
                int max = Math.Max(0, total - ClientSize.Width);
                if (m_HScrollBar.Value > max) m_HScrollBar.Value = max;
            }
            else if (m_ScrollX != 0)
            {
                // Once everything fits, the scroll position returns to zero so no columns stay
                // hidden on the left.
                m_ScrollX = 0;
            }
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            UpdateScrollBar();
            Invalidate();
        }

        #endregion

        #region painting

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            UpdateScrollBar();
            // The drawing area stops above the horizontal scroll bar while it is shown.
            int bottom = ClientSize.Height - (m_HScrollBar.Visible ? m_HScrollBar.Height : 0);
            DrawGrid(e.Graphics, new Rectangle(0, 0, ClientSize.Width, bottom), -m_ScrollX, HeaderHeight, ScrollOffsetY, false);
        }

        /// <summary>
        /// Draws the header and the rows into area; x0 is the left of the first column, yOffset
        /// the vertical scroll offset.
        /// </summary>
        private void DrawGrid(Graphics g, Rectangle area, int x0, int headerHeight, int yOffset, bool printing)
        {
            using (SolidBrush back = new SolidBrush(BackColor))
            {
                g.FillRectangle(back, area);
            }
            List<GanttDataColumn> columns = VisibleColumns;
            int rowHeight = RowHeight;
            Region oldClip = g.Clip;
            // Rows are clipped below the header, so rows scrolled upward cannot paint over it. The
            // header is drawn last, after the old clip is restored.
            g.SetClip(new Rectangle(area.X, area.Y + headerHeight, area.Width, Math.Max(0, area.Height - headerHeight)), System.Drawing.Drawing2D.CombineMode.Intersect);
            using (Pen gridPen = new Pen(Color.FromArgb(60, SystemColors.ControlDark)))
            using (SolidBrush textBrush = new SolidBrush(ForeColor))
            using (SolidBrush selBrush = new SolidBrush(Color.FromArgb(printing ? 0 : 90, SystemColors.Highlight)))
            using (Font bold = new Font(Font, FontStyle.Bold))
            {
                if (m_GanttControl != null)
                {
                    // The first drawn row comes from the offset, minus one for a partly visible
                    // row. With yOffset -100 and rows of 24, that is 100/24 - 1 = 3.
                    int first = Math.Max(0, -yOffset / rowHeight - 1);
                    for (int row = first; row <= m_GanttControl.MaxRowIndex; row++)
                    {
                        int top = area.Y + headerHeight + yOffset + row * rowHeight;
                        // Drawing stops at the first row that starts below the area.
                        if (top > area.Bottom) break;
                        GanttItem item = m_GanttControl.ItemByRowIndex(row);
                        Rectangle rowRect = new Rectangle(area.X, top, area.Width, rowHeight);
                        // Rows without an item still get their grid lines.
                        if (item != null && item.DataGridRowBackgroundStyle != null)
                        {
                            item.DataGridRowBackgroundStyle.FillRectangle(g, rowRect);
                        }
                        if (item != null && item.Selected && !printing)
                        {
                            g.FillRectangle(selBrush, rowRect);
                        }
                        if (!printing && row == m_SelectedRowIndex && Focused)
                        {
                            ControlPaint.DrawFocusRectangle(g, new Rectangle(rowRect.X, rowRect.Y, rowRect.Width - 1, rowRect.Height - 1));
                        }
                        int x = area.X + x0;
                        foreach (GanttDataColumn c in columns)
                        {
                            Rectangle cell = new Rectangle(x, top, c.Width, rowHeight);
                            // Cells outside the area horizontally are not drawn, but x still
                            // advances and their border line is still drawn.
                            if (item != null && cell.Right >= area.Left && cell.Left <= area.Right)
                            {
                                DrawCell(g, item, c, cell, textBrush, bold);
                            }
                            g.DrawLine(gridPen, cell.Right - 1, top, cell.Right - 1, top + rowHeight - 1);
                            x += c.Width;
                        }
                        g.DrawLine(gridPen, area.X, top + rowHeight - 1, area.Right, top + rowHeight - 1);
                    }
                }
            }
            g.Clip = oldClip;
            DrawHeader(g, area, x0, headerHeight, columns);
        }

        private void DrawCell(Graphics g, GanttItem item, GanttDataColumn c, Rectangle cell, Brush textBrush, Font bold)
        {
            Rectangle textRect = Rectangle.Inflate(cell, -3, 0);
            // Group rows and resource header bars are drawn in bold.
            bool isGroupRow = item.ItemType != GanttItemType.TaskItem || (item is TaskItem && ((TaskItem)item).IsResourceHeaderItem);
            if (c.Key == "Text")
            {
                // Resource header bars are not indented. Text starts one IndentWidth after the
                // indent, so it aligns whether or not a glyph is drawn.
                int indent = item.Level * IndentWidth;
                TaskItem bar = item as TaskItem;
                if (bar != null && bar.IsResourceHeaderItem) indent = 0;
                GroupItem group = item as GroupItem;
                Rectangle glyph = new Rectangle(textRect.X + indent + 1, cell.Y + (cell.Height - GlyphSize) / 2, GlyphSize, GlyphSize);
                if (group != null && HasChildrenToShow(group))
                {
                    g.FillRectangle(SystemBrushes.Window, glyph);
                    g.DrawRectangle(SystemPens.ControlDark, glyph);
                    // A minus sign is always drawn; a collapsed group adds the vertical stroke to
                    // make a plus.
                    int mid = glyph.Y + GlyphSize / 2;
                    g.DrawLine(SystemPens.ControlText, glyph.X + 2, mid, glyph.Right - 2, mid);
                    if (!group.IsExpanded)
                    {
                        int cx = glyph.X + GlyphSize / 2;
                        g.DrawLine(SystemPens.ControlText, cx, glyph.Y + 2, cx, glyph.Bottom - 2);
                    }
                }
                textRect = new Rectangle(textRect.X + indent + IndentWidth, textRect.Y, Math.Max(0, textRect.Width - indent - IndentWidth), textRect.Height);
            }
            string text = GetDisplayText(item, c);
            if (string.IsNullOrEmpty(text)) return;
            TextFormatFlags flags = TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis | TextFormatFlags.NoPrefix | TextFormatFlags.SingleLine;
            if (c.TextAlignment == StringAlignment.Far) flags |= TextFormatFlags.Right;
            else if (c.TextAlignment == StringAlignment.Center) flags |= TextFormatFlags.HorizontalCenter;
            Color color = ForeColor;
            // Items with rule errors are drawn in red text.
            if (item.HasRuleErrors) color = Color.Firebrick;
            TextRenderer.DrawText(g, text, isGroupRow ? bold : Font, textRect, color, flags);
        }

        private bool HasChildrenToShow(GroupItem group)
        {
            if (group.ItemType == GanttItemType.ResourceItem)
            {
                // Resource groups show an expand glyph only in the Resources view.
                return m_GanttControl != null && m_GanttControl.ViewMode == Gantt.ViewModes.Resources && group.ChildCount > 0;
            }
            return group.ChildCount > 0;
        }

        private void DrawHeader(Graphics g, Rectangle area, int x0, int headerHeight, List<GanttDataColumn> columns)
        {
            Rectangle header = new Rectangle(area.X, area.Y, area.Width, headerHeight);
            using (SolidBrush back = new SolidBrush(SystemColors.Control))
            {
                g.FillRectangle(back, header);
            }
            int x = area.X + x0;
            foreach (GanttDataColumn c in columns)
            {
                Rectangle cell = new Rectangle(x, area.Y, c.Width, headerHeight);
                // Captions sit at the bottom of the header and wrap onto more lines when the
                // header is tall enough.
                TextRenderer.DrawText(g, c.Caption, Font, Rectangle.Inflate(cell, -3, 0), SystemColors.ControlText, TextFormatFlags.Bottom | TextFormatFlags.EndEllipsis | TextFormatFlags.NoPrefix | TextFormatFlags.WordBreak);
                g.DrawLine(SystemPens.ControlDark, cell.Right - 1, cell.Y + 2, cell.Right - 1, cell.Bottom - 2);
                x += c.Width;
            }
            g.DrawLine(SystemPens.ControlDark, area.X, area.Y + headerHeight - 1, area.Right, area.Y + headerHeight - 1);
        }

        #endregion

        #region bitmap

        /// <summary>
        /// Picture of the grid and the chart side by side (for reports and printing).
        /// </summary>
        public Bitmap GetBitmap()
        {
            // The defaults use margins of 40 left and right, 0 top and 16 bottom, include the
            // chart and trim it to the data.
            return GetBitmap(new Margins(40, 40, 0, 16), true, true);
        }

        /// <summary>
        /// Picture of the grid, with the chart to its right when IncludeGantt is set.
        /// TrimToData limits the chart to the span of the tasks.
        /// </summary>
        public Bitmap GetBitmap(Margins margins, bool IncludeGantt, bool TrimToData)
        {
            int gridWidth = TotalColumnWidth;
            if (m_GanttControl == null || !IncludeGantt)
            {
                int rows = m_GanttControl == null ? 0 : m_GanttControl.MaxRowIndex + 1;
                // Grid-only height is the header plus all rows plus the bottom margin, at least 1
                // pixel. Ten rows of 24 with a header of 30 and a margin of 16 give 286.
                Bitmap gridOnly = new Bitmap(Math.Max(1, gridWidth), Math.Max(1, HeaderHeight + rows * RowHeight + (margins == null ? 0 : margins.Bottom)));
                using (Graphics g = Graphics.FromImage(gridOnly))
                {
                    g.Clear(Color.White);
                    DrawGrid(g, new Rectangle(0, 0, gridOnly.Width, gridOnly.Height), 0, HeaderHeight, 0, true);
                }
                return gridOnly;
            }
            // The grid width is passed to the chart bitmap, and the grid is then drawn over its
            // left gridWidth pixels. A null bitmap falls back to the grid alone.
            Bitmap bmp = m_GanttControl.GetBitmap(margins, gridWidth, TrimToData, 0);
            if (bmp == null)
            {
                return GetBitmap(margins, false, TrimToData);
            }
            using (Graphics g = Graphics.FromImage(bmp))
            {
                // Zero offsets draw every row from the top, whatever the current scroll.
                DrawGrid(g, new Rectangle(0, 0, gridWidth, bmp.Height), 0, HeaderHeight, 0, true);
            }
            return bmp;
        }

        #endregion

        #region mouse and keyboard

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            // The grid takes focus so keys reach it, and any running edit is committed before the
            // click is handled.
            if (!Focused && CanFocus) Focus();
            if (m_GanttControl == null) return;
            if (IsEditing) CommitEdit();
            if (e.Y < HeaderHeight)
            {
                // A header click does nothing except start a left-button resize on a column edge.
                GanttDataColumn edge = ColumnEdgeFromX(e.X);
                if (edge != null && e.Button == MouseButtons.Left)
                {
                    m_ResizingColumn = edge;
                    m_ResizeStartX = e.X;
                    m_ResizeStartWidth = edge.Width;
                    Capture = true;
                }
                return;
            }
            int row = RowIndexFromPoint(e.Y);
            GanttItem item = row < 0 ? null : m_GanttControl.ItemByRowIndex(row);
            if (item == null)
            {
                // A left click below the last row or on an empty row clears the selection.
                if (e.Button == MouseButtons.Left) ResetSelection();
                return;
            }
            GanttDataColumn column = ColumnFromX(e.X);
            if (column != null && column.Key == "Text" && item is GroupItem)
            {
                Rectangle cell = CellBounds(row, column);
                // The hit area follows DrawCell: the 3-pixel text inset plus the level indent,
                // with 2 pixels of tolerance beyond the glyph.
                int glyphLeft = cell.X + 3 + item.Level * IndentWidth;
                if (e.X >= glyphLeft && e.X <= glyphLeft + GlyphSize + 2)
                {
                    if (((GroupItem)item).IsExpanded) item.Collapse();
                    else item.Expand();
                    Invalidate();
                    return;
                }
            }
            // A right or middle click on an already selected item leaves the selection unchanged.
            if (e.Button == MouseButtons.Left || !item.Selected)
            {
                bool ctrl = (ModifierKeys & Keys.Control) == Keys.Control;
                // Ctrl-click toggles the item only in multiple selection mode. LastSelectedItem is
                // cleared when the item is toggled off.
                if (ctrl && m_GanttControl.SelectionMode == Gantt.SelectionModes.MultipleSelection)
                {
                    m_GanttControl.SelectGanttItem(item, !item.Selected);
                    m_GanttControl.LastSelectedItem = item.Selected ? item : null;
                    SetSelectedRow(row);
                }
                else
                {
                    SelectItem(item);
                }
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (m_ResizingColumn != null)
            {
                // The width follows the mouse from the press point, with a minimum of 16. A
                // 100-pixel column dragged from x=200 to x=150 becomes 50.
                m_ResizingColumn.Width = Math.Max(16, m_ResizeStartWidth + e.X - m_ResizeStartX);
                return;
            }
            // A split cursor marks header positions where a resize would start.
            Cursor = e.Y < HeaderHeight && ColumnEdgeFromX(e.X) != null ? Cursors.VSplit : Cursors.Default;
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (m_ResizingColumn != null)
            {
                m_ResizingColumn = null;
                Capture = false;
                // Releasing a resize refreshes the scroll range for the new total width.
                UpdateScrollBar();
                Invalidate();
            }
        }

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            // Double-clicking a row edits the clicked cell; BeginEditCell applies every permission
            // check.
            if (m_GanttControl == null || e.Button != MouseButtons.Left || e.Y < HeaderHeight) return;
            int row = RowIndexFromPoint(e.Y);
            GanttDataColumn column = ColumnFromX(e.X);
            if (row >= 0 && column != null) BeginEditCell(row, column);
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            if (m_GanttControl == null) return;
            // Any edit is committed first, because scrolling would move its row away from the
            // editor.
            CommitEdit();
            // One scroll step per 120 units of delta, and at least one. A delta of 240 scrolls up
            // two rows.
            for (int i = 0; i < Math.Max(1, Math.Abs(e.Delta) / 120); i++)
            {
                if (e.Delta > 0) m_GanttControl.ScrollUp();
                else m_GanttControl.ScrollDown();
            }
            Invalidate();
        }

        protected override void OnGotFocus(EventArgs e)
        {
            // Repainting adds or removes the focus rectangle of the selected row.
            base.OnGotFocus(e);
            Invalidate();
        }

        protected override void OnLostFocus(EventArgs e)
        {
            base.OnLostFocus(e);
            Invalidate();
        }

        protected override bool IsInputKey(Keys keyData)
        {
            // Arrow, Home and End keys are claimed as input keys, so they reach OnKeyDown instead
            // of moving focus to another control.
            switch (keyData & Keys.KeyCode)
            {
                case Keys.Up:
                case Keys.Down:
                case Keys.Left:
                case Keys.Right:
                case Keys.Home:
                case Keys.End:
                    return true;
            }
            return base.IsInputKey(keyData);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Handled || m_GanttControl == null) return;
            switch (e.KeyCode)
            {
                case Keys.Up:
                    MoveSelection(-1);
                    e.Handled = true;
                    break;
                case Keys.Down:
                    MoveSelection(1);
                    e.Handled = true;
                    break;
                case Keys.F2:
                case Keys.Enter:
                    // Enter and F2 open the editor on the Text column of the selected row, if that
                    // column exists.
                    if (m_SelectedRowIndex >= 0 && Columns["Text"] != null) BeginEditCell(m_SelectedRowIndex, Columns["Text"]);
                    e.Handled = true;
                    break;
                case Keys.Delete:
                    Delete();
                    e.Handled = true;
                    break;
                case Keys.A:
                    if (e.Control) { SelectAll(); e.Handled = true; }
                    break;
                case Keys.C:
                    if (e.Control) { Copy(); e.Handled = true; }
                    break;
                case Keys.X:
                    if (e.Control) { Cut(); e.Handled = true; }
                    break;
                case Keys.V:
                    if (e.Control) { Paste(); e.Handled = true; }
                    break;
                case Keys.Z:
                    if (e.Control) { Undo(); e.Handled = true; }
                    break;
                case Keys.Y:
                    if (e.Control) { Redo(); e.Handled = true; }
                    break;
                case Keys.Add:
                case Keys.Subtract:
                    // The keypad plus and minus keys expand or collapse a selected group.
                    GroupItem g = SelectedItem as GroupItem;
                    if (g != null)
                    {
                        if (e.KeyCode == Keys.Add) g.Expand();
                        else g.Collapse();
                        e.Handled = true;
                    }
                    break;
            }
        }

        private void MoveSelection(int step)
        {
            int row = m_SelectedRowIndex;
            // Rows without an item are skipped. At either end of the chart the selection stays as
            // it is, and the loop never runs more than the number of rows plus one times.
            for (int i = 0; i <= m_GanttControl.MaxRowIndex + 1; i++)
            {
                row += step;
                if (row < 0 || row > m_GanttControl.MaxRowIndex) return;
                GanttItem item = m_GanttControl.ItemByRowIndex(row);
                if (item != null)
                {
                    SelectItem(item);
                    return;
                }
            }
        }

        #endregion
    }
}
