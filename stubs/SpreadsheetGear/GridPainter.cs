// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// Plain drawing of cells (fill, text, borders, gridlines) for the view and for printing.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

namespace SpreadsheetGear.Internal
{
    /// <summary>A row or column on screen: its index, where it starts and how big it is (pixels).</summary>
    internal struct Line
    {
        public int Index; public float Pos, Size;
        public float End => Pos + Size;
    }

    internal static class GridPainter
    {
        static readonly Dictionary<string, System.Drawing.Font> fonts = new Dictionary<string, System.Drawing.Font>();

        /// <summary>The visible lines from first to last (hidden ones skipped), laid out from start.</summary>
        public static List<Line> Lines(int first, int last, Func<int, double> size, float start, float limit = float.MaxValue)
        {
            var list = new List<Line>();
            float pos = start;
            for (int i = first; i <= last && pos < limit; i++)
            {
                float s = (float)size(i);
                if (s <= 0) continue;
                list.Add(new Line { Index = i, Pos = pos, Size = s });
                pos += s;
            }
            return list;
        }

        internal static System.Drawing.Font FontFor(CellFormat f, float scale)
        {
            float size = (float)Math.Max(1, f.FontSize * scale);   // scale: pixels per point
            var style = (f.Bold ? FontStyle.Bold : 0) | (f.Italic ? FontStyle.Italic : 0) | (f.Underline != UnderlineStyle.None ? FontStyle.Underline : 0) | (f.Strikethrough ? FontStyle.Strikeout : 0);
            string key = f.FontName + "|" + size + "|" + style;
            if (!fonts.TryGetValue(key, out var font))
            {
                try { font = new System.Drawing.Font(f.FontName, size, style, GraphicsUnit.Pixel); }
                catch (Exception) { font = new System.Drawing.Font(FontFamily.GenericSansSerif, size, style, GraphicsUnit.Pixel); }
                fonts[key] = font;
            }
            return font;
        }

        static System.Drawing.Color DrawingColor(int? argb, System.Drawing.Color automatic) => argb.HasValue ? System.Drawing.Color.FromArgb(argb.Value) : automatic;

        /// <summary>Draws the cells at the given rows and columns: fill, gridlines, text, then borders.</summary>
        public static void DrawCells(Graphics g, Worksheet ws, List<Line> rows, List<Line> cols, float scale, bool gridlines)
        {
            if (rows.Count == 0 || cols.Count == 0) return;
            var wb = ws.Owner;
            int r1 = rows[0].Index, r2 = rows[rows.Count - 1].Index, c1 = cols[0].Index, c2 = cols[cols.Count - 1].Index;
            var merged = ws.MergedAreas().Where(m => m.Row1 <= r2 && m.Row2 >= r1 && m.Col1 <= c2 && m.Col2 >= c1).ToList();
            var rowAt = rows.ToDictionary(l => l.Index);
            var colAt = cols.ToDictionary(l => l.Index);

            RectangleF Rect(Area a)
            {
                float x1 = float.MaxValue, y1 = float.MaxValue, x2 = float.MinValue, y2 = float.MinValue;
                foreach (var c in cols) if (c.Index >= a.Col1 && c.Index <= a.Col2) { x1 = Math.Min(x1, c.Pos); x2 = Math.Max(x2, c.End); }
                foreach (var r in rows) if (r.Index >= a.Row1 && r.Index <= a.Row2) { y1 = Math.Min(y1, r.Pos); y2 = Math.Max(y2, r.End); }
                return x1 > x2 ? RectangleF.Empty : new RectangleF(x1, y1, x2 - x1, y2 - y1);
            }

            Area? MergeOf(int r, int c)
            {
                foreach (var m in merged) if (m.Contains(r, c)) return m;
                return null;
            }

            // Fill and gridlines.
            using (var gridPen = new Pen(System.Drawing.Color.FromArgb(218, 220, 221)))
            {
                foreach (var row in rows)
                    foreach (var col in cols)
                    {
                        var m = MergeOf(row.Index, col.Index);
                        var cell = CellAccess.GetCell(ws, row.Index, col.Index);
                        var f = FormatModel.Read(wb, cell, ws, row.Index, col.Index);
                        var rect = new RectangleF(col.Pos, row.Pos, col.Size, row.Size);
                        int? fill = f.Pattern != Pattern.None ? f.InteriorColor : null;
                        var condition = ConditionAt(ws, row.Index, col.Index);
                        if (condition != null && !condition.InteriorFormat.Color.IsEmpty) fill = condition.InteriorFormat.Color.ToArgb();
                        if (fill.HasValue) using (var b = new SolidBrush(System.Drawing.Color.FromArgb(fill.Value))) g.FillRectangle(b, rect);
                        if (gridlines && !fill.HasValue)
                        {
                            if (m == null || col.Index == m.Value.Col2) g.DrawLine(gridPen, rect.Right - 1, rect.Top, rect.Right - 1, rect.Bottom - 1);
                            if (m == null || row.Index == m.Value.Row2) g.DrawLine(gridPen, rect.Left, rect.Bottom - 1, rect.Right - 1, rect.Bottom - 1);
                        }
                    }
            }

            // Text.
            foreach (var row in rows)
            {
                foreach (var col in cols)
                {
                    var m = MergeOf(row.Index, col.Index);
                    int cr = row.Index, cc = col.Index;
                    RectangleF rect;
                    if (m.HasValue)
                    {
                        // The merged area is drawn once, at its first visible cell, with the text of its top-left cell.
                        int firstRow = rows.First(l => l.Index >= m.Value.Row1).Index, firstCol = cols.First(l => l.Index >= m.Value.Col1).Index;
                        if (row.Index != firstRow || col.Index != firstCol) continue;
                        cr = m.Value.Row1; cc = m.Value.Col1;
                        rect = Rect(m.Value);
                    }
                    else rect = new RectangleF(col.Pos, row.Pos, col.Size, row.Size);
                    var cell = CellAccess.GetCell(ws, cr, cc);
                    if (cell == null) continue;
                    var value = CellAccess.GetValue(wb, cell);
                    if (value == null) continue;
                    string text = CellAccess.FormatValue(wb, value, cell.CellStyle);
                    if (value is double d && d == 0 && !ws.Sheet.DisplayZeros) continue;
                    if (text.Length == 0) continue;
                    var f = FormatModel.Read(wb, cell.CellStyle ?? wb.Book.GetCellStyleAt(0));
                    var condition = ConditionAt(ws, cr, cc);
                    var color = DrawingColor(f.FontColor, System.Drawing.Color.Black);
                    if (condition != null && !condition.FontFormat.Color.IsEmpty) color = condition.FontFormat.Color;
                    var font = FontFor(f, scale);
                    var align = f.HAlign;
                    if (align == HAlign.General) align = value is double ? HAlign.Right : value is bool || value is ValueError ? HAlign.Center : HAlign.Left;
                    // Fill, Justify and Distributed reach the last branch and draw as plain
                    // left-aligned text, whereas Excel repeats Fill text across the cell and
                    // spreads justified text; vertical Justify and Distributed likewise draw at
                    // the bottom.
                    var format = new StringFormat
                    {
                        Alignment = align == HAlign.Right ? StringAlignment.Far : align == HAlign.Center || align == HAlign.CenterAcrossSelection ? StringAlignment.Center : StringAlignment.Near,
                        LineAlignment = f.VAlign == VAlign.Top ? StringAlignment.Near : f.VAlign == VAlign.Center ? StringAlignment.Center : StringAlignment.Far,
                        Trimming = StringTrimming.None
                    };
                    if (!f.WrapText) format.FormatFlags |= StringFormatFlags.NoWrap;
                    // Left-aligned text that does not wrap runs on over empty cells to its right.
                    if (!m.HasValue && !f.WrapText && format.Alignment == StringAlignment.Near && !(value is double))
                    {
                        float width = g.MeasureString(text, font).Width;
                        foreach (var next in cols.Where(l => l.Index > cc))
                        {
                            if (rect.Width >= width || !CellAccess.IsEmpty(ws, cr, next.Index) || MergeOf(cr, next.Index).HasValue) break;
                            rect.Width = next.End - rect.Left;
                        }
                    }
                    // Any number wider than its cell becomes a row of # signs, even in General
                    // format, where Excel first shows fewer decimals or scientific notation and
                    // uses # only when even that cannot fit.
                    if (value is double && !f.WrapText && g.MeasureString(text, font).Width > rect.Width + 1) text = new string('#', Math.Max(1, (int)(rect.Width / Math.Max(1, g.MeasureString("#", font).Width))));
                    var inner = new RectangleF(rect.X + 2, rect.Y + 1, Math.Max(0, rect.Width - 4), Math.Max(0, rect.Height - 2));
                    var state = g.Save();
                    g.SetClip(rect);
                    using (var brush = new SolidBrush(color)) g.DrawString(text, font, brush, inner, format);
                    g.Restore(state);
                }
            }

            // Borders.
            foreach (var row in rows)
                foreach (var col in cols)
                {
                    var cell = CellAccess.GetCell(ws, row.Index, col.Index);
                    var f = cell == null ? FormatModel.Read(wb, null, ws, row.Index, col.Index) : FormatModel.Read(wb, cell.CellStyle ?? wb.Book.GetCellStyleAt(0));
                    var rect = new RectangleF(col.Pos, row.Pos, col.Size, row.Size);
                    Edge(g, f.Top, rect.Left, rect.Top, rect.Right, rect.Top);
                    Edge(g, f.Bottom, rect.Left, rect.Bottom - 1, rect.Right, rect.Bottom - 1);
                    Edge(g, f.Left, rect.Left, rect.Top, rect.Left, rect.Bottom);
                    Edge(g, f.Right, rect.Right - 1, rect.Top, rect.Right - 1, rect.Bottom);
                    if (f.DiagonalDown) Edge(g, f.Diagonal, rect.Left, rect.Top, rect.Right, rect.Bottom);
                    if (f.DiagonalUp) Edge(g, f.Diagonal, rect.Left, rect.Bottom, rect.Right, rect.Top);
                }
        }

        static FormatCondition ConditionAt(Worksheet ws, int row, int col)
        {
            foreach (var c in ws.Conditions)
            {
                if (!c.Range.AreaList.Any(a => a.Contains(row, col))) continue;
                try { if (c.Holds(row, col)) return c; } catch (Exception) { }
            }
            return null;
        }

        static void Edge(Graphics g, BorderFormat b, float x1, float y1, float x2, float y2)
        {
            if (b.LineStyle == LineStyle.None) return;
            float width = b.Weight == BorderWeight.Thick ? 3 : b.Weight == BorderWeight.Medium ? 2 : 1;
            using (var pen = new Pen(DrawingColor(b.Color, System.Drawing.Color.Black), width))
            {
                // Double has no case here, so a double border draws as one solid line, where Excel
                // draws two parallel lines.
                switch (b.LineStyle)
                {
                    case LineStyle.Dash: pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash; break;
                    case LineStyle.Dot: pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot; break;
                    case LineStyle.DashDot: case LineStyle.SlantDashDot: pen.DashStyle = System.Drawing.Drawing2D.DashStyle.DashDot; break;
                    case LineStyle.DashDotDot: pen.DashStyle = System.Drawing.Drawing2D.DashStyle.DashDotDot; break;
                }
                g.DrawLine(pen, x1, y1, x2, y2);
            }
        }

        /// <summary>Draws the shapes of a sheet; toPixels maps sheet points to the drawing surface.</summary>
        public static void DrawShapes(Graphics g, Worksheet ws, Func<double, double, PointF> toPixels, float scale)
        {
            var list = ws.ShapeItems;
            if (list == null) return;
            foreach (var s in list.Items.ToList())
            {
                if (!s.Visible) continue;
                var p1 = toPixels(s.Left, s.Top);
                var p2 = toPixels(s.Left + s.Width, s.Top + s.Height);
                var rect = RectangleF.FromLTRB(p1.X, p1.Y, p2.X, p2.Y);
                var line = (LineFormat)s.Line;
                var fill = (FillFormat)s.Fill;
                using (var pen = new Pen((System.Drawing.Color)line.ForeColor.RGB, (float)Math.Max(1, line.Weight * scale)))
                {
                    if (s.IsLine)
                    {
                        if (line.Visible) { if (s.FlipVertical) g.DrawLine(pen, rect.Left, rect.Bottom, rect.Right, rect.Top); else g.DrawLine(pen, rect.Left, rect.Top, rect.Right, rect.Bottom); }
                        continue;
                    }
                    switch (s.Type)
                    {
                        case Shapes.ShapeType.Picture:
                            var image = Drawing.Image.GetImage(s.PictureFormat);
                            if (image != null) using (image) g.DrawImage(image, rect);
                            break;
                        case Shapes.ShapeType.FormControl:
                            DrawControl(g, s, rect, scale);
                            break;
                        // Every other shape, ovals and arrows included, is drawn as its bounding
                        // rectangle with a plain solid fill, where Excel draws the shape's own
                        // outline.
                        default:
                            if (fill.Visible && fill.Transparency < 1)
                                using (var b = new SolidBrush(System.Drawing.Color.FromArgb((int)(255 * (1 - fill.Transparency)), (System.Drawing.Color)fill.ForeColor.RGB))) g.FillRectangle(b, rect);
                            if (line.Visible) g.DrawRectangle(pen, rect.X, rect.Y, rect.Width, rect.Height);
                            break;
                    }
                    string text = s.TextFrame.Characters.Text;
                    // Shape text is drawn in the default system font, black and from the top left,
                    // not in the font, colour and alignment that Excel takes from the shape's text
                    // frame.
                    if (!string.IsNullOrEmpty(text) && s.Type != Shapes.ShapeType.FormControl)
                        g.DrawString(text, SystemFonts.DefaultFont, Brushes.Black, rect);
                }
            }
        }

        static void DrawControl(Graphics g, Shape s, RectangleF rect, float scale)
        {
            var cf = (ControlFormat)s.ControlFormat;
            string text = s.TextFrame.Characters.Text;
            var font = SystemFonts.DefaultFont;
            switch (s.FormControlType)
            {
                case Shapes.FormControlType.CheckBox:
                case Shapes.FormControlType.OptionButton:
                    // Option buttons share the check box drawing, a square with a tick when the
                    // value is 1, where Excel draws a round button with a dot.
                    float box = Math.Min(rect.Height, 13);
                    var b = new RectangleF(rect.X + 1, rect.Y + (rect.Height - box) / 2, box, box);
                    g.FillRectangle(Brushes.White, b);
                    g.DrawRectangle(Pens.Black, b.X, b.Y, b.Width, b.Height);
                    if (cf.Value == 1) { g.DrawLine(Pens.Black, b.Left + 2, b.Top + box / 2, b.Left + box / 2, b.Bottom - 2); g.DrawLine(Pens.Black, b.Left + box / 2, b.Bottom - 2, b.Right - 2, b.Top + 2); }
                    if (!string.IsNullOrEmpty(text)) g.DrawString(text, font, Brushes.Black, b.Right + 3, rect.Y + (rect.Height - font.Height) / 2);
                    break;
                case Shapes.FormControlType.DropDown:
                case Shapes.FormControlType.ListBox:
                    g.FillRectangle(Brushes.White, rect);
                    g.DrawRectangle(Pens.Gray, rect.X, rect.Y, rect.Width, rect.Height);
                    var items = cf.Items;
                    int index = cf.Value - 1;
                    if (s.FormControlType == Shapes.FormControlType.DropDown)
                    {
                        if (index >= 0 && index < items.Count) g.DrawString(items[index], font, Brushes.Black, rect.X + 2, rect.Y + 2);
                        g.DrawString("▼", font, Brushes.Black, rect.Right - 14, rect.Y + 2);
                    }
                    else
                        for (int i = 0; i < items.Count && (i + 1) * font.Height < rect.Height; i++)
                        {
                            if (i == index) g.FillRectangle(SystemBrushes.Highlight, rect.X + 1, rect.Y + 1 + i * font.Height, rect.Width - 2, font.Height);
                            g.DrawString(items[i], font, i == index ? SystemBrushes.HighlightText : Brushes.Black, rect.X + 2, rect.Y + 1 + i * font.Height);
                        }
                    break;
                default:
                    g.FillRectangle(SystemBrushes.Control, rect);
                    g.DrawRectangle(Pens.Gray, rect.X, rect.Y, rect.Width, rect.Height);
                    g.DrawString(text ?? "", font, Brushes.Black, rect, new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center });
                    break;
            }
        }
    }
}
