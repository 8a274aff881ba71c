// Stand-in for DevExpress.XtraTreeList.TreeList (DevExpress WinForms): the drawn part of the tree list. It lists
// the shown nodes (open branches, or the matches of the find box), draws a header and one row per node, and
// turns clicks and keys into focus, open/close and check box toggles.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraTreeList.Columns;
using DevExpress.XtraTreeList.Nodes;

namespace DevExpress.XtraTreeList
{
    /// <summary>
    /// Draws the shown nodes as rows under a column header with classic Windows check boxes,
    /// borders and +/- boxes from ControlPaint. Scrolling goes through ScrollableControl's
    /// AutoScroll. The DevExpress TreeList instead paints its cells, check boxes and headers
    /// through its own skinned painters.
    /// </summary>
    internal sealed class TreeListView : ScrollableControl
    {
        private const int Indent = 18;
        private const int GlyphSize = 9;
        private const int CheckSize = 13;
        private const int ImageSize = 16;
        private const int MaxAutoWidth = 500;

        private readonly TreeList _owner;
        private readonly List<TreeListNode> _rows = new List<TreeListNode>();
        private readonly List<KeyValuePair<TreeListColumn, int>> _columns = new List<KeyValuePair<TreeListColumn, int>>();
        private bool _dirty = true;

        public TreeListView(TreeList owner)
        {
            _owner = owner;
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint
                     | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
            AutoScroll = true;
            TabStop = true;
            BackColor = SystemColors.Window;
        }

        private int RowHeight { get { return Math.Max(ImageSize + 2, Font.Height + 4); } }
        private int HeaderHeight { get { return Font.Height + 8; } }

        public void ContentChanged()
        {
            _dirty = true;
            Invalidate();
        }

        // ---- shown rows and column widths ---------------------------------------------------------------------

        private void UpdateRows()
        {
            if (!_dirty) return;
            _dirty = false;
            _rows.Clear();
            string find = _owner.FindText;
            AddRows(_owner.Nodes, find);
            _columns.Clear();
            var shown = _owner.Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex).ToList();
            for (int i = 0; i < shown.Count; i++) _columns.Add(new KeyValuePair<TreeListColumn, int>(shown[i], ColumnWidth(shown[i], i == 0)));
            int width = _columns.Sum(c => c.Value);
            AutoScrollMinSize = new Size(width, HeaderHeight + _rows.Count * RowHeight);
        }

        private void AddRows(TreeListNodes nodes, string find)
        {
            foreach (TreeListNode node in nodes)
            {
                if (find.Length > 0)
                {
                    if (!MatchesOrHoldsMatch(node, find)) continue;
                    _rows.Add(node);
                    if (node.Expanded || _owner.OptionsFilter.ExpandNodesOnFiltering) AddRows(node.Nodes, find);
                }
                else
                {
                    _rows.Add(node);
                    if (node.Expanded) AddRows(node.Nodes, find);
                }
            }
        }

        private bool MatchesOrHoldsMatch(TreeListNode node, string find)
        {
            foreach (var column in _owner.Columns)
            {
                if (column.ColumnEdit is RepositoryItemCheckEdit) continue;
                var text = Convert.ToString(node.GetValue(column.AbsoluteIndex));
                if (text != null && text.IndexOf(find, StringComparison.CurrentCultureIgnoreCase) >= 0) return true;
            }
            return node.Nodes.Any(child => MatchesOrHoldsMatch(child, find));
        }

        private int LeadWidth(TreeListNode node)
        {
            int width = node.Level * Indent + Indent;
            if (_owner.SelectImageList != null) width += ImageSize + 2;
            return width;
        }

        private int ColumnWidth(TreeListColumn column, bool holdsTree)
        {
            if (column.Width > 0) return column.Width;
            var headerFont = column.AppearanceHeader.HasFont ? column.AppearanceHeader.Font : Font;
            int width = TextRenderer.MeasureText(column.Caption ?? "", headerFont).Width + 12;
            bool checks = column.ColumnEdit is RepositoryItemCheckEdit;
            foreach (var node in AllNodes(_owner.Nodes))
            {
                int cell = checks ? CheckSize + 8
                    : Math.Min(MaxAutoWidth, TextRenderer.MeasureText(Convert.ToString(node.GetValue(column.AbsoluteIndex)) ?? "", _owner.GetCellStyle(node, column).Font).Width + 10);
                if (holdsTree) cell += LeadWidth(node);
                width = Math.Max(width, cell);
            }
            return width;
        }

        private static IEnumerable<TreeListNode> AllNodes(TreeListNodes nodes)
        {
            foreach (TreeListNode node in nodes)
            {
                yield return node;
                foreach (var child in AllNodes(node.Nodes)) yield return child;
            }
        }

        public void EnsureVisible(TreeListNode node)
        {
            if (node == null) return;
            for (var parent = node.ParentNode; parent != null; parent = parent.ParentNode)
                if (!parent.Expanded) { parent.Expanded = true; }
            UpdateRows();
            int index = _rows.IndexOf(node);
            if (index < 0) return;
            int top = index * RowHeight, visible = ClientSize.Height - HeaderHeight;
            int scroll = -AutoScrollPosition.Y;
            if (top < scroll) AutoScrollPosition = new Point(-AutoScrollPosition.X, top);
            else if (top + RowHeight > scroll + visible) AutoScrollPosition = new Point(-AutoScrollPosition.X, top + RowHeight - visible);
        }

        // ---- drawing -------------------------------------------------------------------------------------------

        protected override void OnPaint(PaintEventArgs e)
        {
            UpdateRows();
            var g = e.Graphics;
            g.Clear(BackColor);
            int x0 = AutoScrollPosition.X, y0 = AutoScrollPosition.Y + HeaderHeight;
            int first = Math.Max(0, -AutoScrollPosition.Y / RowHeight);
            for (int i = first; i < _rows.Count; i++)
            {
                int top = y0 + i * RowHeight;
                if (top > ClientSize.Height) break;
                DrawRow(g, _rows[i], x0, top);
            }
            DrawHeader(g, x0);
        }

        /// <summary>
        /// Headers are only drawn here, and a click above the first row finds no node, so columns
        /// cannot be sorted, resized or dragged by their headers, unlike in the DevExpress
        /// TreeList.
        /// </summary>
        private void DrawHeader(Graphics g, int x)
        {
            var bounds = new Rectangle(0, 0, ClientSize.Width, HeaderHeight);
            g.FillRectangle(SystemBrushes.Control, bounds);
            foreach (var pair in _columns)
            {
                var cell = new Rectangle(x, 0, pair.Value, HeaderHeight);
                ControlPaint.DrawBorder3D(g, cell, Border3DStyle.RaisedInner);
                var font = pair.Key.AppearanceHeader.HasFont ? pair.Key.AppearanceHeader.Font : Font;
                TextRenderer.DrawText(g, pair.Key.Caption ?? "", font, Rectangle.Inflate(cell, -4, 0), SystemColors.ControlText,
                    TextFormatFlags.VerticalCenter | TextFormatFlags.Left | TextFormatFlags.EndEllipsis | TextFormatFlags.NoPrefix);
                x += pair.Value;
            }
        }

        private void DrawRow(Graphics g, TreeListNode node, int x, int top)
        {
            bool focused = node == _owner.FocusedNode;
            int rowWidth = _columns.Sum(c => c.Value);
            var rowBounds = new Rectangle(x, top, Math.Max(rowWidth, ClientSize.Width), RowHeight);
            if (focused) g.FillRectangle(Focused ? SystemBrushes.Highlight : SystemBrushes.ControlLight, rowBounds);
            for (int c = 0; c < _columns.Count; c++)
            {
                var column = _columns[c].Key;
                var cell = new Rectangle(x, top, _columns[c].Value, RowHeight);
                if (c == 0) cell = DrawLead(g, node, cell, focused);
                DrawCell(g, node, column, cell, focused);
                x += _columns[c].Value;
            }
            using (var pen = new Pen(SystemColors.ControlLight))
                g.DrawLine(pen, rowBounds.Left, rowBounds.Bottom - 1, rowBounds.Right, rowBounds.Bottom - 1);
        }

        /// <summary>Draws the indentation, the +/- box and the node's picture; returns what is left of the cell.</summary>
        private Rectangle DrawLead(Graphics g, TreeListNode node, Rectangle cell, bool focused)
        {
            int x = cell.X + node.Level * Indent;
            if (node.HasChildren && (_owner.FindText.Length == 0 || !_owner.OptionsFilter.ExpandNodesOnFiltering))
            {
                var box = new Rectangle(x + (Indent - GlyphSize) / 2, cell.Y + (cell.Height - GlyphSize) / 2, GlyphSize - 1, GlyphSize - 1);
                g.FillRectangle(SystemBrushes.Window, box);
                g.DrawRectangle(SystemPens.ControlDark, box);
                int midY = box.Y + box.Height / 2, midX = box.X + box.Width / 2;
                g.DrawLine(SystemPens.ControlText, box.X + 2, midY, box.Right - 2, midY);
                if (!node.Expanded) g.DrawLine(SystemPens.ControlText, midX, box.Y + 2, midX, box.Bottom - 2);
            }
            x += Indent;
            var images = _owner.SelectImageList;
            if (images != null)
            {
                if (node.ImageIndex >= 0 && node.ImageIndex < images.Images.Count)
                    g.DrawImage(images.Images[node.ImageIndex], new Rectangle(x, cell.Y + (cell.Height - ImageSize) / 2, ImageSize, ImageSize));
                x += ImageSize + 2;
            }
            return new Rectangle(x, cell.Y, Math.Max(0, cell.Right - x), cell.Height);
        }

        private void DrawCell(Graphics g, TreeListNode node, TreeListColumn column, Rectangle cell, bool focused)
        {
            var style = _owner.GetCellStyle(node, column);
            if (style.Options.UseBackColor && !style.BackColor.IsEmpty && !focused)
                using (var brush = new SolidBrush(style.BackColor)) g.FillRectangle(brush, cell);
            var value = node.GetValue(column.AbsoluteIndex);
            var check = _owner.GetCellEditor(node, column) as RepositoryItemCheckEdit;
            if (check != null)
            {
                if (!check.ShowsBox) return;
                var box = CheckBounds(cell);
                var state = check.ReadOnly ? ButtonState.Inactive : ButtonState.Normal;
                if (value == null || value == DBNull.Value) ControlPaint.DrawMixedCheckBox(g, box, state | ButtonState.Checked);
                else ControlPaint.DrawCheckBox(g, box, TreeList.IsChecked(value) ? state | ButtonState.Checked : state);
                return;
            }
            var color = focused && Focused ? SystemColors.HighlightText
                : style.Options.UseForeColor && !style.ForeColor.IsEmpty ? style.ForeColor : SystemColors.WindowText;
            TextRenderer.DrawText(g, Convert.ToString(value) ?? "", style.Font, Rectangle.Inflate(cell, -3, 0), color,
                TextFormatFlags.VerticalCenter | TextFormatFlags.Left | TextFormatFlags.EndEllipsis | TextFormatFlags.NoPrefix);
        }

        private static Rectangle CheckBounds(Rectangle cell)
        {
            return new Rectangle(cell.X + Math.Max(2, (cell.Width - CheckSize) / 2), cell.Y + (cell.Height - CheckSize) / 2, CheckSize, CheckSize);
        }

        // ---- mouse and keys ------------------------------------------------------------------------------------

        private TreeListNode RowAt(int y)
        {
            int index = (y - HeaderHeight - AutoScrollPosition.Y) / RowHeight;
            if (y < HeaderHeight || index < 0 || index >= _rows.Count) return null;
            return _rows[index];
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            Focus();
            UpdateRows();
            var node = RowAt(e.Y);
            if (node == null || e.Button != MouseButtons.Left) return;
            int x = AutoScrollPosition.X;
            for (int c = 0; c < _columns.Count; c++)
            {
                var column = _columns[c].Key;
                var cell = new Rectangle(x, 0, _columns[c].Value, 1);
                x += _columns[c].Value;
                if (e.X < cell.Left || e.X >= cell.Right) continue;
                if (c == 0)
                {
                    int glyphLeft = cell.X + node.Level * Indent;
                    if (node.HasChildren && e.X >= glyphLeft && e.X < glyphLeft + Indent) { _owner.FocusedNode = node; node.Expanded = !node.Expanded; return; }
                    cell = new Rectangle(glyphLeft + Indent + (_owner.SelectImageList != null ? ImageSize + 2 : 0), 0, 0, 1);
                    cell.Width = Math.Max(0, x - cell.X);
                }
                var check = _owner.GetCellEditor(node, column) as RepositoryItemCheckEdit;
                if (TreeList.IsToggleable(column, check))
                {
                    var box = CheckBounds(new Rectangle(cell.X, 0, cell.Width, RowHeight));
                    if (e.X >= box.Left - 2 && e.X <= box.Right + 2) { _owner.ToggleCheck(node, column, check); return; }
                }
                break;
            }
            _owner.FocusedNode = node;
        }

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            var node = RowAt(e.Y);
            if (node != null && node.HasChildren) node.Expanded = !node.Expanded;
        }

        protected override bool IsInputKey(Keys keyData)
        {
            switch (keyData & Keys.KeyCode)
            {
                case Keys.Up: case Keys.Down: case Keys.Left: case Keys.Right: case Keys.Space: return true;
            }
            return base.IsInputKey(keyData);
        }

        /// <summary>
        /// Only the arrow keys and Space are handled; the DevExpress TreeList also moves the focus
        /// with Home, End, Page Up and Page Down.
        /// </summary>
        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            UpdateRows();
            var node = _owner.FocusedNode;
            int index = node == null ? -1 : _rows.IndexOf(node);
            switch (e.KeyCode)
            {
                case Keys.Down: if (index + 1 < _rows.Count) _owner.FocusedNode = _rows[index + 1]; break;
                case Keys.Up: if (index > 0) _owner.FocusedNode = _rows[index - 1]; break;
                case Keys.Right: if (node != null && node.HasChildren) node.Expanded = true; break;
                case Keys.Left:
                    if (node == null) break;
                    if (node.Expanded && node.HasChildren) node.Expanded = false;
                    else if (node.ParentNode != null) _owner.FocusedNode = node.ParentNode;
                    break;
                case Keys.Space:
                    if (node == null) break;
                    foreach (var pair in _columns)
                    {
                        var check = _owner.GetCellEditor(node, pair.Key) as RepositoryItemCheckEdit;
                        if (TreeList.IsToggleable(pair.Key, check)) { _owner.ToggleCheck(node, pair.Key, check); break; }
                    }
                    break;
            }
        }

        protected override void OnScroll(ScrollEventArgs se)
        {
            base.OnScroll(se);
            Invalidate();
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            Invalidate();
        }

        protected override void OnGotFocus(EventArgs e) { base.OnGotFocus(e); Invalidate(); }
        protected override void OnLostFocus(EventArgs e) { base.OnLostFocus(e); Invalidate(); }
    }
}
