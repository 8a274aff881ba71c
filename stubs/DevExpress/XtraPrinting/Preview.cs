// Stand-in for the DevExpress print preview (DevExpress WinForms): a plain preview window of a grid's table,
// printed page by page with WinForms printing (header rows repeated on each page).
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Linq;
using System.Windows.Forms;

namespace DevExpress.XtraPrinting
{
    internal sealed class TablePrintDocument : PrintDocument
    {
        private readonly TableData _table;
        private readonly Font _font = new Font(FontFamily.GenericSansSerif, 8f);
        private readonly Font _bold = new Font(FontFamily.GenericSansSerif, 8f, FontStyle.Bold);
        private int _nextRow;
        private float[] _widths;

        public TablePrintDocument(TableData table)
        {
            _table = table;
            DefaultPageSettings.Landscape = true;
        }

        protected override void OnBeginPrint(PrintEventArgs e)
        {
            base.OnBeginPrint(e);
            _nextRow = _table.FrozenRows;
            _widths = null;
        }

        protected override void OnPrintPage(PrintPageEventArgs e)
        {
            base.OnPrintPage(e);
            var g = e.Graphics;
            var area = e.MarginBounds;
            if (_widths == null) _widths = MeasureColumns(g, area.Width);
            float y = area.Top, rowHeight = _font.GetHeight(g) + 4;
            for (int r = 0; r < _table.FrozenRows && r < _table.Rows.Count; r++) { DrawRow(g, _table.Rows[r], area.Left, y, rowHeight); y += rowHeight; }
            while (_nextRow < _table.Rows.Count && y + rowHeight <= area.Bottom)
            {
                DrawRow(g, _table.Rows[_nextRow], area.Left, y, rowHeight);
                y += rowHeight;
                _nextRow++;
            }
            e.HasMorePages = _nextRow < _table.Rows.Count;
        }

        private float[] MeasureColumns(Graphics g, float available)
        {
            var widths = new float[Math.Max(1, _table.ColumnCount)];
            foreach (var row in _table.Rows)
            {
                int c = 0;
                foreach (var cell in row)
                {
                    if (cell.ColumnSpan == 1) widths[c] = Math.Max(widths[c], g.MeasureString(cell.Text ?? "", cell.Header ? _bold : _font).Width + 6);
                    c += cell.ColumnSpan;
                }
            }
            float total = widths.Sum();
            if (total > available && total > 0) for (int i = 0; i < widths.Length; i++) widths[i] *= available / total;
            return widths;
        }

        private void DrawRow(Graphics g, System.Collections.Generic.List<TableCell> row, float x, float y, float height)
        {
            int c = 0;
            foreach (var cell in row)
            {
                float width = 0;
                for (int k = 0; k < cell.ColumnSpan && c + k < _widths.Length; k++) width += _widths[c + k];
                var bounds = new RectangleF(x, y, width, height);
                if (!cell.BackColor.IsEmpty) using (var brush = new SolidBrush(cell.BackColor)) g.FillRectangle(brush, bounds);
                else if (cell.Header) g.FillRectangle(Brushes.Gainsboro, bounds);
                g.DrawRectangle(Pens.Silver, bounds.X, bounds.Y, bounds.Width, bounds.Height);
                var format = new StringFormat(StringFormatFlags.NoWrap) { LineAlignment = StringAlignment.Center, Trimming = StringTrimming.EllipsisCharacter };
                format.Alignment = cell.Alignment == Utils.HorzAlignment.Far ? StringAlignment.Far
                    : cell.Alignment == Utils.HorzAlignment.Center ? StringAlignment.Center : StringAlignment.Near;
                g.DrawString(cell.Text ?? "", cell.Header || cell.Bold ? _bold : _font, Brushes.Black, RectangleF.Inflate(bounds, -2, 0), format);
                x += width;
                c += cell.ColumnSpan;
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) { _font.Dispose(); _bold.Dispose(); }
            base.Dispose(disposing);
        }
    }

    internal static class TablePreview
    {
        /// <summary>Shows the table in a print preview window (modal), from which it can be printed.</summary>
        public static void Show(TableData table, IWin32Window owner)
        {
            // Unlike the DevExpress preview, which has its own toolbar with page setup and export
            // to other file formats, this stub shows the standard WinForms PrintPreviewDialog,
            // whose toolbar offers only printing, zoom, multi-page layouts and page navigation.
            using (var document = new TablePrintDocument(table))
            using (var dialog = new PrintPreviewDialog { Document = document, Width = 900, Height = 700 })
            {
                dialog.ShowDialog(owner);
            }
        }
    }
}
