// Stand-in for GemBox.Spreadsheet (outside code not served on NuGet): a workbook loaded with
// NPOI whose sheets can be removed, given headers/footers and a print area, and saved back as
// xlsx or as a PDF of the print area's cell texts. Only the members the project calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using NPOI.SS.UserModel;
using NPOI.SS.Util;

namespace GemBox.Spreadsheet
{
    /// <summary>Licensing entry point: the stand-in accepts the key given and does nothing else with it.</summary>
    public static class SpreadsheetInfo
    {
        public static void SetLicense(string serialKey) { }
    }

    public enum LoadFormat { Xlsx, Xls }
    public enum SaveFormat { Xlsx, Xls, Pdf }

    /// <summary>How a file is read.</summary>
    public class LoadOptions
    {
        internal LoadOptions(LoadFormat f) { Format = f; }
        internal LoadFormat Format { get; }
        public static LoadOptions XlsxDefault => new LoadOptions(LoadFormat.Xlsx);
        public static LoadOptions XlsDefault => new LoadOptions(LoadFormat.Xls);
    }

    /// <summary>How a file is written.</summary>
    public class SaveOptions
    {
        internal SaveOptions(SaveFormat f) { Format = f; }
        internal SaveFormat Format { get; }
        public static SaveOptions XlsxDefault => new SaveOptions(SaveFormat.Xlsx);
        public static SaveOptions XlsDefault => new SaveOptions(SaveFormat.Xls);
        public static SaveOptions PdfDefault => new SaveOptions(SaveFormat.Pdf);
    }

    /// <summary>A workbook file.</summary>
    public class ExcelFile
    {
        internal IWorkbook Book;
        public ExcelFile() { Book = new NPOI.XSSF.UserModel.XSSFWorkbook(); Worksheets = new ExcelWorksheetCollection(this); }
        private ExcelFile(IWorkbook book) { Book = book; Worksheets = new ExcelWorksheetCollection(this); }

        public ExcelWorksheetCollection Worksheets { get; }

        public static ExcelFile Load(string path) => Load(path, null);
        /// <summary>
        /// The options are ignored and NPOI's WorkbookFactory works out the format from the file's
        /// content. GemBox.Spreadsheet reads the file in the format the options name.
        /// </summary>
        public static ExcelFile Load(string path, LoadOptions options)
        {
            using (var fs = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                return new ExcelFile(WorkbookFactory.Create(fs));
        }

        public void Save(string path) => Save(path, Path.GetExtension(path).ToLowerInvariant() == ".pdf" ? SaveOptions.PdfDefault : SaveOptions.XlsxDefault);

        /// <summary>Saves the workbook, or as PDF the print areas (else used ranges) of the visible sheets.</summary>
        public void Save(string path, SaveOptions options)
        {
            using (var fs = new FileStream(path, FileMode.Create, FileAccess.Write))
            {
                // Any format other than PDF writes the workbook in the format NPOI loaded or
                // created it in, so Xls and Xlsx give the same bytes. GemBox.Spreadsheet converts
                // to the requested format.
                if (options.Format == SaveFormat.Pdf) SheetPdf.Write(this, fs);
                else Book.Write(fs, true);
            }
        }
    }

    /// <summary>The worksheets of a workbook.</summary>
    public class ExcelWorksheetCollection : IEnumerable<ExcelWorksheet>
    {
        private readonly ExcelFile _file;
        private readonly Dictionary<ISheet, ExcelWorksheet> _wrappers = new Dictionary<ISheet, ExcelWorksheet>();
        internal ExcelWorksheetCollection(ExcelFile file) { _file = file; }

        public int Count => _file.Book.NumberOfSheets;
        public ExcelWorksheet this[int index] => Wrap(_file.Book.GetSheetAt(index));
        public ExcelWorksheet this[string name] => _file.Book.GetSheet(name) is ISheet s ? Wrap(s) : null;
        public ExcelWorksheet Add(string name) => Wrap(_file.Book.CreateSheet(name));

        internal ExcelWorksheet Wrap(ISheet sheet)
        {
            if (!_wrappers.TryGetValue(sheet, out var ws)) _wrappers[sheet] = ws = new ExcelWorksheet(_file, sheet);
            return ws;
        }

        public IEnumerator<ExcelWorksheet> GetEnumerator()
        {
            for (int i = 0; i < Count; i++) yield return this[i];
        }
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>A worksheet.</summary>
    public class ExcelWorksheet
    {
        internal readonly ISheet Sheet;
        private readonly ExcelFile _file;
        internal ExcelWorksheet(ExcelFile file, ISheet sheet)
        {
            _file = file; Sheet = sheet;
            Cells = new CellRange(this, 0, 0, 1048575, 16383);
            NamedRanges = new NamedRangeCollection(this);
            HeadersFooters = new SheetHeaderFooter(sheet);
        }

        public string Name { get => Sheet.SheetName; set => _file.Book.SetSheetName(_file.Book.GetSheetIndex(Sheet), value); }
        public CellRange Cells { get; }
        public NamedRangeCollection NamedRanges { get; }
        public SheetHeaderFooter HeadersFooters { get; }
        internal CellRange PrintArea { get; set; }

        public void Delete() => _file.Book.RemoveSheetAt(_file.Book.GetSheetIndex(Sheet));
    }

    /// <summary>A rectangle of cells.</summary>
    public class CellRange
    {
        internal readonly ExcelWorksheet Sheet;
        internal readonly int FirstRow, FirstColumn, LastRow, LastColumn;
        internal CellRange(ExcelWorksheet sheet, int r1, int c1, int r2, int c2) { Sheet = sheet; FirstRow = r1; FirstColumn = c1; LastRow = r2; LastColumn = c2; }

        public int FirstRowIndex => FirstRow;
        public int FirstColumnIndex => FirstColumn;
        public int LastRowIndex => LastRow;
        public int LastColumnIndex => LastColumn;
        public string StartPosition => new CellReference(FirstRow, FirstColumn).FormatAsString();
        public string EndPosition => new CellReference(LastRow, LastColumn).FormatAsString();

        /// <summary>The sub-range between two cell names ("A1", "H40").</summary>
        public CellRange GetSubrange(string startPosition, string endPosition)
        {
            var a = new CellReference(startPosition); var b = new CellReference(endPosition);
            return new CellRange(Sheet, Math.Min(a.Row, b.Row), Math.Min(a.Col, b.Col), Math.Max(a.Row, b.Row), Math.Max(a.Col, b.Col));
        }
    }

    /// <summary>The defined names of a worksheet; here the print area.</summary>
    public class NamedRangeCollection
    {
        private readonly ExcelWorksheet _ws;
        internal NamedRangeCollection(ExcelWorksheet ws) { _ws = ws; }

        /// <summary>Sets (or clears, with Nothing) the sheet's print area.</summary>
        public void SetPrintArea(CellRange range)
        {
            _ws.PrintArea = range;
            var book = _ws.Sheet.Workbook;
            int index = book.GetSheetIndex(_ws.Sheet);
            if (range == null) { try { book.RemovePrintArea(index); } catch (Exception) { } return; }
            book.SetPrintArea(index, range.FirstColumn, range.LastColumn, range.FirstRow, range.LastRow);
        }
    }

    /// <summary>Headers and footers of a worksheet.</summary>
    public class SheetHeaderFooter
    {
        internal SheetHeaderFooter(ISheet sheet) { DefaultPage = new HeaderFooterPage(sheet); }
        public HeaderFooterPage DefaultPage { get; }
    }

    /// <summary>The header and footer of the pages.</summary>
    public class HeaderFooterPage
    {
        internal HeaderFooterPage(ISheet sheet) { Header = new HeaderFooterPageSection(sheet.Header); Footer = new HeaderFooterPageSection(sheet.Footer); }
        public HeaderFooterPageSection Header { get; }
        public HeaderFooterPageSection Footer { get; }
    }

    /// <summary>A header or footer with its left, centre and right parts.</summary>
    public class HeaderFooterPageSection
    {
        internal HeaderFooterPageSection(IHeaderFooter hf)
        {
            LeftSection = new HeaderFooterSection(() => hf.Left, v => hf.Left = v);
            CenterSection = new HeaderFooterSection(() => hf.Center, v => hf.Center = v);
            RightSection = new HeaderFooterSection(() => hf.Right, v => hf.Right = v);
        }
        public HeaderFooterSection LeftSection { get; }
        public HeaderFooterSection CenterSection { get; }
        public HeaderFooterSection RightSection { get; }
    }

    /// <summary>One part of a header or footer: its text with Excel's &amp; codes.</summary>
    public class HeaderFooterSection
    {
        private readonly Func<string> _get; private readonly Action<string> _set;
        internal HeaderFooterSection(Func<string> get, Action<string> set) { _get = get; _set = set; }
        public string Content { get => _get() ?? ""; set => _set(value ?? ""); }
    }

    /// <summary>Writes the print areas of a workbook's sheets as PDF text pages.</summary>
    internal static class SheetPdf
    {
        /// <summary>
        /// Cells are written as 9-point plain text cut or padded to the column width in characters,
        /// with no fonts, fills or borders, unlike GemBox.Spreadsheet, which renders cell
        /// formatting.
        /// </summary>
        internal static void Write(ExcelFile file, Stream stream)
        {
            var evaluator = file.Book.GetCreationHelper().CreateFormulaEvaluator();
            var formatter = new DataFormatter();
            var pages = new List<(double w, double h, List<GemBox.Document.PdfLine> lines)>();
            foreach (var ws in file.Worksheets)
            {
                if (file.Book.IsSheetHidden(file.Book.GetSheetIndex(ws.Sheet))) continue;
                var sheet = ws.Sheet;
                bool landscape = sheet.PrintSetup.Landscape;
                // The page is always A4 in the sheet's orientation, whatever paper size the sheet
                // sets, unlike GemBox.Spreadsheet, which uses the sheet's paper size.
                double w = landscape ? 841.9 : 595.3, h = landscape ? 595.3 : 841.9;
                int r1, r2, c1, c2;
                // Only a print area set through SetPrintArea on this wrapper counts. A print area
                // stored in a loaded file is not read here, so such a sheet prints its used range,
                // unlike GemBox.Spreadsheet.
                if (ws.PrintArea != null) { r1 = ws.PrintArea.FirstRow; r2 = ws.PrintArea.LastRow; c1 = ws.PrintArea.FirstColumn; c2 = ws.PrintArea.LastColumn; }
                else
                {
                    r1 = sheet.FirstRowNum; r2 = sheet.LastRowNum; c1 = 0; c2 = 0;
                    foreach (IRow row in sheet) c2 = Math.Max(c2, row.LastCellNum - 1);
                }
                var widths = Enumerable.Range(c1, Math.Max(0, c2 - c1 + 1)).Select(c => Math.Max(4, (int)(sheet.GetColumnWidth(c) / 256))).ToList();
                int perPage = (int)((h - 144) / 11);
                var header = HeaderText(sheet.Header);
                var footer = HeaderText(sheet.Footer);
                var lines = new List<GemBox.Document.PdfLine>();
                void Flush()
                {
                    if (lines.Count == 0) return;
                    if (footer != "") { lines.Add(new GemBox.Document.PdfLine { Text = "", Size = 9 }); lines.Add(new GemBox.Document.PdfLine { Text = footer, Size = 9 }); }
                    pages.Add((w, h, lines));
                    lines = new List<GemBox.Document.PdfLine>();
                }
                for (int r = r1; r <= r2; r++)
                {
                    if (lines.Count == 0 && header != "") { lines.Add(new GemBox.Document.PdfLine { Text = header, Size = 9 }); lines.Add(new GemBox.Document.PdfLine { Text = "", Size = 9 }); }
                    var row = sheet.GetRow(r);
                    var sb = new System.Text.StringBuilder();
                    for (int c = c1; c <= c2; c++)
                    {
                        var cell = row?.GetCell(c);
                        string text = "";
                        if (cell != null) { try { text = formatter.FormatCellValue(cell, evaluator); } catch (Exception) { text = cell.ToString(); } }
                        int width = widths[c - c1];
                        sb.Append(text.Length > width ? text.Substring(0, width) : text.PadRight(width)).Append(' ');
                    }
                    lines.Add(new GemBox.Document.PdfLine { Text = sb.ToString().TrimEnd(), Size = 9 });
                    if (lines.Count >= perPage) Flush();
                }
                Flush();
            }
            if (pages.Count == 0) pages.Add((595.3, 841.9, new List<GemBox.Document.PdfLine>()));
            GemBox.Document.PdfWriter.WritePdf(pages, new GemBox.Document.PageMargins(), stream);
        }

        /// <summary>
        /// Excel's &amp; codes are dropped rather than filled in, so page numbers, dates and sheet
        /// names do not appear, unlike GemBox.Spreadsheet.
        /// </summary>
        private static string HeaderText(IHeaderFooter hf)
        {
            string Clean(string s) => System.Text.RegularExpressions.Regex.Replace(s ?? "", "&(\"[^\"]*\"|[0-9]+|[A-Za-z])", "").Trim();
            return string.Join("    ", new[] { Clean(hf.Left), Clean(hf.Center), Clean(hf.Right) }.Where(s => s != ""));
        }
    }
}
