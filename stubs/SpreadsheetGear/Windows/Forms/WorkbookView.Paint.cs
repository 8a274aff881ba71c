// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// The WorkbookView control: painting of headers, cells, selection, shapes and sheet tabs.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear.Windows.Forms
{
    public partial class WorkbookView
    {
        readonly List<(Rectangle Bounds, ISheet Sheet)> tabs = new List<(Rectangle, ISheet)>();

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var g = e.Graphics;
            var ws = ActiveWorksheet as Internal.Worksheet;
            if (ws == null) { g.Clear(BackColor); return; }
            var grid = GridBounds;
            var rows = VisibleRows();
            var cols = VisibleColumns();
            g.Clear(ExtraColor);
            if (rows.Count > 0 && cols.Count > 0)
                g.FillRectangle(Brushes.White, RectangleF.FromLTRB(grid.Left, grid.Top, Math.Min(grid.Right, cols[cols.Count - 1].End), Math.Min(grid.Bottom, rows[rows.Count - 1].End)));
            var state = g.Save();
            g.SetClip(grid);
            // Another thread may be changing cells under the workbook set's lock: wait a little for it.
            bool locked = ws.Owner.Set.TryLock(100);
            try { GridPainter.DrawCells(g, ws, rows, cols, Scale, ActiveWorksheetWindowInfo.DisplayGridlines); }
            catch (Exception) { shownVersion = -1; }
            finally { if (locked) ws.Owner.Set.ReleaseLock(); }
            GridPainter.DrawShapes(g, ws, PointsToPixels, Scale);
            DrawSelection(g, rows, cols);
            g.Restore(state);
            if (HeaderWidth > 0 || HeaderHeight > 0) DrawHeaders(g, rows, cols, grid);
            DrawFrozenLines(g, rows, cols, grid);
            if (ShowTabs) DrawTabs(g);
        }

        void DrawSelection(Graphics g, List<Line> rows, List<Line> cols)
        {
            var sel = RangeSelection as Internal.Range;
            if (sel == null || rows.Count == 0 || cols.Count == 0) return;
            using (var shade = new SolidBrush(System.Drawing.Color.FromArgb(40, SystemColors.Highlight)))
            using (var border = new Pen(System.Drawing.Color.FromArgb(33, 115, 70), 2))
            {
                foreach (var a in sel.AreaList)
                {
                    var rect = Bounds(a, rows, cols);
                    if (rect.IsEmpty) continue;
                    if (!HollowSelection) g.FillRectangle(shade, rect);
                    g.DrawRectangle(border, rect.X, rect.Y, rect.Width - 1, rect.Height - 1);
                }
                var cell = ActiveCell as Internal.Range;
                if (cell != null)
                {
                    var m = cell.MergeArea as Internal.Range;
                    var rect = Bounds(m.A, rows, cols);
                    if (!rect.IsEmpty) { g.FillRectangle(Brushes.Transparent, rect); g.DrawRectangle(border, rect.X, rect.Y, rect.Width - 1, rect.Height - 1); }
                }
            }
            if (shapeSelection != null)
                foreach (Shapes.IShape s in shapeSelection)
                {
                    var a = PointsToPixels(s.Left, s.Top); var b = PointsToPixels(s.Left + s.Width, s.Top + s.Height);
                    using (var pen = new Pen(SystemColors.Highlight) { DashStyle = System.Drawing.Drawing2D.DashStyle.Dash })
                        g.DrawRectangle(pen, a.X - 2, a.Y - 2, b.X - a.X + 4, b.Y - a.Y + 4);
                }
        }

        static RectangleF Bounds(Area a, List<Line> rows, List<Line> cols)
        {
            float x1 = float.MaxValue, y1 = float.MaxValue, x2 = float.MinValue, y2 = float.MinValue;
            foreach (var c in cols) if (c.Index >= a.Col1 && c.Index <= a.Col2) { x1 = Math.Min(x1, c.Pos); x2 = Math.Max(x2, c.End); }
            foreach (var r in rows) if (r.Index >= a.Row1 && r.Index <= a.Row2) { y1 = Math.Min(y1, r.Pos); y2 = Math.Max(y2, r.End); }
            return x1 > x2 || y1 > y2 ? RectangleF.Empty : RectangleF.FromLTRB(x1, y1, x2, y2);
        }

        void DrawHeaders(Graphics g, List<Line> rows, List<Line> cols, Rectangle grid)
        {
            var sel = RangeSelection as Internal.Range;
            var font = SystemFonts.DefaultFont;
            var center = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center };
            using (var back = new SolidBrush(SystemColors.Control))
            using (var hot = new SolidBrush(System.Drawing.Color.FromArgb(210, 210, 210)))
            {
                if (HeaderHeight > 0)
                {
                    g.FillRectangle(back, 0, 0, grid.Right, grid.Top);
                    foreach (var c in cols)
                    {
                        var rect = new RectangleF(c.Pos, 0, c.Size, grid.Top);
                        if (sel != null && sel.AreaList.Any(a => c.Index >= a.Col1 && c.Index <= a.Col2)) g.FillRectangle(hot, rect);
                        g.DrawRectangle(SystemPens.ControlDark, rect.X, rect.Y, rect.Width, rect.Height - 1);
                        g.DrawString(Ref.ColumnLetters(c.Index), font, SystemBrushes.ControlText, rect, center);
                    }
                }
                if (HeaderWidth > 0)
                {
                    g.FillRectangle(back, 0, 0, grid.Left, grid.Bottom);
                    foreach (var r in rows)
                    {
                        var rect = new RectangleF(0, r.Pos, grid.Left, r.Size);
                        if (sel != null && sel.AreaList.Any(a => r.Index >= a.Row1 && r.Index <= a.Row2)) g.FillRectangle(hot, rect);
                        g.DrawRectangle(SystemPens.ControlDark, rect.X, rect.Y, rect.Width - 1, rect.Height);
                        g.DrawString((r.Index + 1).ToString(), font, SystemBrushes.ControlText, rect, center);
                    }
                }
                g.FillRectangle(back, 0, 0, grid.Left, grid.Top);
            }
        }

        void DrawFrozenLines(Graphics g, List<Line> rows, List<Line> cols, Rectangle grid)
        {
            if (FrozenRows > 0)
            {
                var last = rows.LastOrDefault(r => r.Index == FrozenRows - 1);
                if (last.Size > 0) g.DrawLine(Pens.Black, grid.Left, last.End, grid.Right, last.End);
            }
            if (FrozenColumns > 0)
            {
                var last = cols.LastOrDefault(c => c.Index == FrozenColumns - 1);
                if (last.Size > 0) g.DrawLine(Pens.Black, last.End, grid.Top, last.End, grid.Bottom);
            }
        }

        void DrawTabs(Graphics g)
        {
            tabs.Clear();
            int top = ClientSize.Height - TabHeight, x = 2, limit = hScroll.Visible ? hScroll.Left : ClientSize.Width;
            g.FillRectangle(SystemBrushes.Control, 0, top, limit, TabHeight);
            var font = SystemFonts.DefaultFont;
            foreach (ISheet sheet in ActiveWorkbook.Sheets)
            {
                if (sheet.Visible != SheetVisibility.Visible) continue;
                int width = (int)g.MeasureString(sheet.Name, font).Width + 12;
                if (x >= limit) break;
                var rect = new Rectangle(x, top, width, TabHeight - 1);
                bool active = sheet == ActiveSheet;
                g.FillRectangle(active ? Brushes.White : SystemBrushes.Control, rect);
                g.DrawRectangle(SystemPens.ControlDark, rect);
                g.DrawString(sheet.Name, active ? new System.Drawing.Font(font, FontStyle.Bold) : font, SystemBrushes.ControlText, rect.X + 5, rect.Y + 3);
                tabs.Add((rect, sheet));
                x += width + 1;
            }
        }

        ISheet TabAt(Point p)
        {
            foreach (var t in tabs) if (t.Bounds.Contains(p)) return t.Sheet;
            return null;
        }
    }
}
