// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// Printing: what to print, and a PrintDocument that draws the cells of sheets or ranges page by page.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.Linq;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear.Printing
{
    public enum PrintWhat { ActiveArea, ActiveSheet, ActiveSheets, Sheet, Workbook }
}

namespace SpreadsheetGear.Drawing.Printing
{
    using SpreadsheetGear.Printing;

    /// <summary>
    /// Prints ranges (one page each) or sheets (their print area or used range, cut into pages); the active area is the print
    /// area the sheet has when the document is made (its caller sets it for the document alone), cut into pages.
    /// </summary>
    public class WorkbookPrintDocument : PrintDocument
    {
        readonly ISheet sheet;
        readonly PrintWhat printWhat;
        readonly IList<IPrintable> printables;
        readonly Internal.Range activeArea;
        List<(Internal.Worksheet Sheet, Area Area)> pages;
        int page;

        public WorkbookPrintDocument(ISheet sheet, PrintWhat printWhat)
        {
            this.sheet = sheet; this.printWhat = printWhat;
            if (printWhat == PrintWhat.ActiveArea && sheet is Internal.Worksheet ws && ws.PageSetup.PrintArea.Length > 0)
                activeArea = ws.Range[ws.PageSetup.PrintArea] as Internal.Range;
        }
        public WorkbookPrintDocument(IList<IPrintable> printables) { this.printables = printables; }

        protected override void OnBeginPrint(PrintEventArgs e)
        {
            base.OnBeginPrint(e);
            page = 0;
            pages = new List<(Internal.Worksheet, Area)>();
            if (printables != null)
            {
                foreach (var p in printables)
                {
                    if (p is Internal.Range r) pages.Add((r.Ws, r.A));
                    else if (p is Internal.Worksheet ws) pages.AddRange(SheetPages(ws));
                }
                return;
            }
            var book = sheet?.Workbook as Internal.Workbook;
            if (book == null) return;
            IEnumerable<Internal.Worksheet> sheets;
            switch (printWhat)
            {
                case PrintWhat.Workbook: case PrintWhat.ActiveSheets:
                    sheets = book.SheetList.Where(s => s.Visible == SheetVisibility.Visible); break;
                default: sheets = new[] { (Internal.Worksheet)sheet }; break;
            }
            if (activeArea != null) pages.AddRange(SheetPages(activeArea.Ws, activeArea));
            else foreach (var s in sheets) pages.AddRange(SheetPages(s));
        }

        /// <summary>The given area, else the print area (or used range) of a sheet, cut into pages at manual row breaks and by page height.</summary>
        static IEnumerable<(Internal.Worksheet, Area)> SheetPages(Internal.Worksheet ws, Internal.Range area = null)
        {
            area = area ?? (ws.PageSetup.PrintArea.Length > 0 ? ws.Range[ws.PageSetup.PrintArea] : ws.UsedRange) as Internal.Range;
            if (area == null) yield break;
            var a = area.A;
            // Pages are cut only by rows: at each manual row break, and whenever the shown row
            // heights pass a fixed 720 points. The paper size, orientation, margins, zoom and
            // fit-to-pages settings play no part. Columns are never split onto further pages;
            // OnPrintPage shrinks each page to fit the margin bounds instead. SpreadsheetGear lays
            // pages out from the worksheet's page setup.
            double pageHeight = 720;
            int start = a.Row1; double height = 0;
            for (int r = a.Row1; r <= a.Row2; r++)
            {
                double h = ws.RowHeightShown(r);
                bool brk = r > start && (ws.Sheet.IsRowBroken(r - 1) || height + h > pageHeight);
                if (brk) { yield return (ws, new Area(start, a.Col1, r - 1, a.Col2)); start = r; height = 0; }
                height += h;
            }
            yield return (ws, new Area(start, a.Col1, a.Row2, a.Col2));
        }

        protected override void OnPrintPage(PrintPageEventArgs e)
        {
            base.OnPrintPage(e);
            if (pages == null || page >= pages.Count) { e.HasMorePages = false; return; }
            var (ws, area) = pages[page];
            var bounds = e.MarginBounds;
            using (var font = new System.Drawing.Font("Arial", 8))
            {
                var setup = ws.PageSetup;
                var fmt = new StringFormat { Alignment = StringAlignment.Center };
                e.Graphics.DrawString(setup.CenterHeader ?? "", font, Brushes.Black, new RectangleF(bounds.Left, bounds.Top - 30, bounds.Width, 20), fmt);
                e.Graphics.DrawString(setup.CenterFooter ?? "", font, Brushes.Black, new RectangleF(bounds.Left, bounds.Bottom + 10, bounds.Width, 20), fmt);
                e.Graphics.DrawString(setup.LeftHeader ?? "", font, Brushes.Black, bounds.Left, bounds.Top - 30);
                e.Graphics.DrawString(setup.LeftFooter ?? "", font, Brushes.Black, bounds.Left, bounds.Bottom + 10);
                var right = new StringFormat { Alignment = StringAlignment.Far };
                e.Graphics.DrawString(setup.RightHeader ?? "", font, Brushes.Black, new RectangleF(bounds.Left, bounds.Top - 30, bounds.Width, 20), right);
                e.Graphics.DrawString(setup.RightFooter ?? "", font, Brushes.Black, new RectangleF(bounds.Left, bounds.Bottom + 10, bounds.Width, 20), right);
            }
            // Points to hundredths of an inch, shrunk to fit the page width.
            double widthPoints = 0, heightPoints = 0;
            for (int c = area.Col1; c <= area.Col2; c++) widthPoints += ws.ColumnWidthInPoints(c);
            for (int r = area.Row1; r <= area.Row2; r++) heightPoints += ws.RowHeightShown(r);
            float scale = (float)Math.Min(100.0 / 72.0, Math.Min(bounds.Width / Math.Max(1, widthPoints), bounds.Height / Math.Max(1, heightPoints)));
            var rows = GridPainter.Lines(area.Row1, area.Row2, r => ws.RowHeightShown(r) * scale, bounds.Top);
            var cols = GridPainter.Lines(area.Col1, area.Col2, c => ws.ColumnWidthInPoints(c) * scale, bounds.Left);
            GridPainter.DrawCells(e.Graphics, ws, rows, cols, scale, ws.PageSetup.PrintGridlines);
            page++;
            e.HasMorePages = page < pages.Count;
        }
    }
}

namespace SpreadsheetGear.Drawing
{
    /// <summary>Images of picture shapes.</summary>
    public static class Image
    {
        public static System.Drawing.Image GetImage(Shapes.IPictureFormat pictureFormat)
        {
            var bytes = (pictureFormat as Internal.PictureFormat)?.Image;
            if (bytes == null || bytes.Length == 0) return null;
            try { return System.Drawing.Image.FromStream(new System.IO.MemoryStream(bytes)); }
            catch (Exception) { return null; }
        }
    }
}
