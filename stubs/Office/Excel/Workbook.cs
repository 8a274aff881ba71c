// Stand-in for Microsoft.Office.Interop.Excel (the Excel host program, which is not here):
// a workbook whose sheets, cells and file are handed to NPOI.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using NPOI.SS.UserModel;
using NPOI.XSSF.UserModel;
using NPOI.HSSF.UserModel;

namespace Microsoft.Office.Interop.Excel
{
    /// <summary>A workbook: an NPOI workbook, its file name and its sheets.</summary>
    public partial class Workbook
    {
        internal IWorkbook Book;
        private readonly Application _app;
        private string _fullName;
        internal Worksheet ActiveSheetInternal;

        private Workbook(Application app, IWorkbook book, string fullName)
        {
            _app = app;
            Book = book;
            _fullName = fullName;
            Worksheets = new Sheets(this);
            Names = new Names(this);
            Styles = new Styles();
            if (book.NumberOfSheets == 0) book.CreateSheet("Sheet1");
            ActiveSheetInternal = Worksheets.GetItem(Math.Max(book.ActiveSheetIndex, 0) + 1);
        }

        internal static Workbook Load(Application app, string fileName, bool asTemplate = false)
        {
            if (!File.Exists(fileName)) throw new COMException("'" + fileName + "' could not be found.");
            IWorkbook book;
            using (var fs = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                book = WorkbookFactory.Create(fs);
            return new Workbook(app, book, asTemplate ? System.IO.Path.GetFileNameWithoutExtension(fileName) + "1" : System.IO.Path.GetFullPath(fileName));
        }

        internal static Workbook CreateNew(Application app, int number)
        {
            var book = new XSSFWorkbook();
            book.CreateSheet("Sheet1");
            return new Workbook(app, book, "Book" + number);
        }

        public Application Application => _app;
        public Application Parent => _app;
        public string FullName => _fullName;
        public string Name => System.IO.Path.GetFileName(_fullName);
        public string Path => System.IO.Path.GetDirectoryName(_fullName) ?? "";
        public bool Saved { get; set; } = true;
        /// <summary>
        /// Always false, unlike Excel, where ReadOnly is true when the file was opened read-only.
        /// </summary>
        public bool ReadOnly => false;
        public Sheets Worksheets { get; }
        public Sheets Sheets => Worksheets;
        public Names Names { get; }
        public Styles Styles { get; }
        public dynamic ActiveSheet => ActiveSheetInternal;
        internal Window Window => _window ?? (_window = new Window(this));
        private Window _window;
        public Windows Windows => _app.Windows;
        /// <summary>
        /// Only these two formats are reported, so a macro-enabled or template file also reads as
        /// xlOpenXMLWorkbook, unlike Excel.
        /// </summary>
        public XlFileFormat FileFormat => Book is HSSFWorkbook ? XlFileFormat.xlExcel8 : XlFileFormat.xlOpenXMLWorkbook;

        public void Activate() { if (_app.Workbooks.Active == this) return; _app.Workbooks.Active = this; _app.OnWorkbookActivate(this); }

        /// <summary>Recomputes every formula through NPOI's evaluator.</summary>
        public void Calculate()
        {
            try { Book.GetCreationHelper().CreateFormulaEvaluator().EvaluateAll(); } catch (Exception) { }
        }

        /// <summary>The workbooks this one links to (an array, or Nothing when there is none): the stand-in reads external references of the formulas.</summary>
        public dynamic LinkSources(object Type = null)
        {
            // Type is ignored, and the text inside square brackets is returned rather than the
            // full path Excel gives for each linked workbook.
            var found = new List<string>();
            for (int s = 0; s < Book.NumberOfSheets; s++)
                foreach (IRow row in Book.GetSheetAt(s))
                    foreach (var cell in row)
                        if (cell.CellType == CellType.Formula)
                            foreach (System.Text.RegularExpressions.Match m in System.Text.RegularExpressions.Regex.Matches(cell.CellFormula ?? "", @"\[([^\]]+)\]"))
                                if (!found.Contains(m.Groups[1].Value)) found.Add(m.Groups[1].Value);
            if (found.Count == 0) return null;
            var result = Array.CreateInstance(typeof(object), new[] { found.Count }, new[] { 1 });
            for (int i = 0; i < found.Count; i++) result.SetValue(found[i], i + 1);
            return result;
        }

        /// <summary>Replaces the formulas that refer to the linked workbook by their values.</summary>
        public void BreakLink(string Name, XlLinkType Type)
        {
            string key = "[" + System.IO.Path.GetFileName(Name) + "]";
            for (int s = 0; s < Book.NumberOfSheets; s++)
                foreach (IRow row in Book.GetSheetAt(s))
                    foreach (var cell in row)
                        if (cell.CellType == CellType.Formula && (cell.CellFormula ?? "").Contains(key))
                        {
                            // Cached results that are not numeric, including booleans and errors,
                            // become their text, whereas breaking a link in Excel keeps each
                            // value's type.
                            var cached = cell.CachedFormulaResultType;
                            if (cached == CellType.Numeric) { var v = cell.NumericCellValue; cell.SetCellType(CellType.Numeric); cell.SetCellValue(v); }
                            else { var t = cell.ToString(); cell.SetCellType(CellType.String); cell.SetCellValue(t); }
                        }
        }

        /// <summary>Refreshes the workbook's data: the stand-in has no external connections, so it recomputes the formulas.</summary>
        public void RefreshAll() => Calculate();

        public void Save()
        {
            if (!System.IO.Path.IsPathRooted(_fullName)) throw new COMException("The workbook has never been saved: use SaveAs.");
            SaveAs(_fullName);
        }

        /// <summary>Writes the workbook to a file; .xls files are written in the binary format, others as xlsx.</summary>
        public void SaveAs(object Filename = null, object FileFormat = null, object Password = null, object WriteResPassword = null,
            object ReadOnlyRecommended = null, object CreateBackup = null, XlSaveAsAccessMode AccessMode = XlSaveAsAccessMode.xlNoChange,
            object ConflictResolution = null, object AddToMru = null, object TextCodepage = null, object TextVisualLayout = null, object Local = null)
        {
            string fileName = System.Convert.ToString(Filename);
            bool binary = fileName.EndsWith(".xls", StringComparison.OrdinalIgnoreCase)
                          || (FileFormat != null && System.Convert.ToInt32(FileFormat) == (int)XlFileFormat.xlExcel8);
            // Only cell values and formulas survive a change of format here, while Excel keeps
            // formatting and names; Password and the other options are ignored.
            if (binary != (Book is HSSFWorkbook)) Book = ConvertFormat(Book, binary);
            using (var fs = new FileStream(fileName, FileMode.Create, FileAccess.Write))
                Book.Write(fs, true);
            _fullName = System.IO.Path.GetFullPath(fileName);
            Saved = true;
        }

        public void SaveCopyAs(object Filename)
        {
            using (var fs = new FileStream(System.Convert.ToString(Filename), FileMode.Create, FileAccess.Write))
                Book.Write(fs, true);
        }

        public void Close(object SaveChanges = null, object Filename = null, object RouteWorkbook = null)
        {
            // An omitted or false SaveChanges discards changes without asking, whereas Excel
            // prompts the user when it is omitted and the workbook has changes.
            if (SaveChanges is bool save && save)
            {
                if (Filename != null) SaveAs(Filename); else Save();
            }
            _app.Workbooks.Remove(this);
        }

        /// <summary>A range from a reference such as "Sheet1!$A$1:$B$4" or "'My sheet'!A1".</summary>
        internal Range RangeFromReference(string reference)
        {
            reference = (reference ?? "").TrimStart('=');
            int bang = reference.LastIndexOf('!');
            var sheet = bang < 0 ? ActiveSheetInternal : Worksheets.GetItem(reference.Substring(0, bang).Trim('\''));
            return sheet.Cells.Parse(bang < 0 ? reference : reference.Substring(bang + 1));
        }

        /// <summary>
        /// The password is ignored and only the flag changes; Excel refuses to unprotect with a
        /// wrong password.
        /// </summary>
        public void Unprotect(object Password = null) { ProtectStructure = false; }
        public void Protect(object Password = null, object Structure = null, object Windows = null) { ProtectStructure = true; }
        public bool ProtectStructure { get; private set; }

        /// <summary>Copies every cell value and formula into a workbook of the other format.</summary>
        private static IWorkbook ConvertFormat(IWorkbook source, bool toBinary)
        {
            IWorkbook target = toBinary ? (IWorkbook)new HSSFWorkbook() : new XSSFWorkbook();
            for (int s = 0; s < source.NumberOfSheets; s++)
            {
                var from = source.GetSheetAt(s);
                var to = target.CreateSheet(from.SheetName);
                foreach (IRow row in from)
                {
                    var newRow = to.CreateRow(row.RowNum);
                    foreach (var cell in row)
                    {
                        var c = newRow.CreateCell(cell.ColumnIndex);
                        switch (cell.CellType)
                        {
                            case CellType.Numeric: c.SetCellValue(cell.NumericCellValue); break;
                            case CellType.Boolean: c.SetCellValue(cell.BooleanCellValue); break;
                            case CellType.Formula: try { c.SetCellFormula(cell.CellFormula); } catch (Exception) { } break;
                            case CellType.String: c.SetCellValue(cell.StringCellValue); break;
                        }
                    }
                }
            }
            return target;
        }

    }

    /// <summary>The worksheets of a workbook (1-based, or by name).</summary>
    public class Sheets : IEnumerable
    {
        private readonly Workbook _wb;
        private readonly Dictionary<ISheet, Worksheet> _wrappers = new Dictionary<ISheet, Worksheet>();

        internal Sheets(Workbook wb) { _wb = wb; }

        public int Count => _wb.Book.NumberOfSheets;
        public Workbook Parent => _wb;

        internal Worksheet Wrap(ISheet sheet)
        {
            if (!_wrappers.TryGetValue(sheet, out var ws)) _wrappers[sheet] = ws = new Worksheet(_wb, sheet);
            return ws;
        }

        public dynamic this[object index] => GetItem(index);

        internal Worksheet GetItem(object index)
        {
            {
                if (index is string name)
                {
                    var sheet = _wb.Book.GetSheet(name);
                    if (sheet == null)
                        for (int i = 0; i < Count; i++)
                            if (string.Equals(_wb.Book.GetSheetName(i), name, StringComparison.OrdinalIgnoreCase)) sheet = _wb.Book.GetSheetAt(i);
                    if (sheet == null) throw new COMException("Subscript out of range");
                    return Wrap(sheet);
                }
                int n = System.Convert.ToInt32(index);
                if (n < 1 || n > Count) throw new COMException("Subscript out of range");
                return Wrap(_wb.Book.GetSheetAt(n - 1));
            }
        }

        /// <summary>Adds a new worksheet (after the last one when After is given, else before the active one) and activates it.</summary>
        public Worksheet Add(object Before = null, object After = null, object Count = null, object Type = null)
        {
            // Count and Type are ignored, so one worksheet is added, unlike Excel, which adds
            // Count sheets.
            string name;
            int n = this.Count + 1;
            do name = "Sheet" + n++; while (_wb.Book.GetSheet(name) != null);
            var sheet = _wb.Book.CreateSheet(name);
            int pos = After is Worksheet a ? a.Index : Before is Worksheet b ? b.Index - 1 : _wb.ActiveSheetInternal != null ? _wb.ActiveSheetInternal.Index - 1 : this.Count - 1;
            _wb.Book.SetSheetOrder(name, Math.Max(0, Math.Min(pos, this.Count - 1)));
            var ws = Wrap(sheet);
            _wb.ActiveSheetInternal = ws;
            return ws;
        }

        public IEnumerator GetEnumerator()
        {
            for (int i = 0; i < Count; i++) yield return Wrap(_wb.Book.GetSheetAt(i));
        }
    }

    /// <summary>A defined name of a workbook.</summary>
    public interface Name
    {
        string Name { get; }
        string RefersTo { get; set; }
        Range RefersToRange { get; }
        bool Visible { get; set; }
        void Delete();
    }

    internal class NameImpl : Name
    {
        internal readonly IName Inner;
        private readonly Workbook _wb;
        internal NameImpl(Workbook wb, IName inner) { _wb = wb; Inner = inner; }
        public string Name => Inner.NameName;
        public string RefersTo { get => "=" + Inner.RefersToFormula; set => Inner.RefersToFormula = (value ?? "").TrimStart('='); }
        public Range RefersToRange => _wb.RangeFromReference(Inner.RefersToFormula);
        /// <summary>
        /// Kept only on this wrapper, and Item and the enumerator build a new one each time, so it
        /// reads true again and never reaches the file; in Excel it hides the name.
        /// </summary>
        public bool Visible { get; set; } = true;
        public void Delete() => _wb.Book.RemoveName(Inner);
    }

    /// <summary>The defined names of a workbook.</summary>
    public class Names : IEnumerable
    {
        private readonly Workbook _wb;
        private readonly Worksheet _sheet;
        internal Names(Workbook wb, Worksheet sheet = null) { _wb = wb; _sheet = sheet; }

        /// <summary>The names of the workbook, or only those of one sheet (scoped to it or referring to it).</summary>
        private List<IName> All
        {
            get
            {
                var list = new List<IName>();
                for (int i = 0; i < _wb.Book.NumberOfNames; i++)
                {
                    var n = _wb.Book.GetNameAt(i);
                    if (_sheet == null || n.SheetIndex == _sheet.Index - 1 || (n.SheetIndex < 0 && n.SheetName == _sheet.Name)) list.Add(n);
                }
                return list;
            }
        }

        public int Count => All.Count;

        [System.Runtime.CompilerServices.IndexerName("_Default")]
        public Name this[object index] => Item(index);

        public Name Item(object Index = null, object IndexLocal = null, object RefersTo = null)
        {
            object index = Index ?? IndexLocal;
            if (index is string name)
            {
                var n = All.Find(x => string.Equals(x.NameName, name, StringComparison.OrdinalIgnoreCase))
                        ?? throw new COMException("The name '" + name + "' does not exist.");
                return new NameImpl(_wb, n);
            }
            return new NameImpl(_wb, All[System.Convert.ToInt32(index) - 1]);
        }

        public Name Add(object Name = null, object RefersTo = null, object Visible = null, object MacroType = null, object ShortcutKey = null,
            object Category = null, object NameLocal = null, object RefersToLocal = null, object CategoryLocal = null, object RefersToR1C1 = null, object RefersToR1C1Local = null)
        {
            var n = _wb.Book.CreateName();
            if (_sheet != null) n.SheetIndex = _sheet.Index - 1;
            n.NameName = System.Convert.ToString(Name);
            // Visible, MacroType and the R1C1 and local forms are ignored, so a name given only by
            // RefersToR1C1 does not get that reference, unlike Excel.
            string refersTo = RefersTo is Range r ? r.ExternalAddress : System.Convert.ToString(RefersTo);
            n.RefersToFormula = refersTo.TrimStart('=');
            return new NameImpl(_wb, n);
        }

        public IEnumerator GetEnumerator()
        {
            foreach (var n in All) yield return new NameImpl(_wb, n);
        }
    }

    /// <summary>A named cell style (kept by name; formats are applied on ranges).</summary>
    public class Style
    {
        internal Style(string name) { Name = name; }
        public string Name { get; }
        public Font Font { get; } = new Font(null);
        public Interior Interior { get; } = new Interior(null);
        public object NumberFormat { get; set; } = "General";
        public object HorizontalAlignment { get; set; } = XlHAlign.xlHAlignGeneral;
        public object VerticalAlignment { get; set; } = XlVAlign.xlVAlignBottom;
        public bool WrapText { get; set; }
        /// <summary>
        /// Does nothing, so the style stays in Styles, whereas Excel deletes it.
        /// </summary>
        public void Delete() { }
    }

    /// <summary>The named styles of a workbook.</summary>
    public class Styles : IEnumerable
    {
        private readonly Dictionary<string, Style> _styles = new Dictionary<string, Style>(StringComparer.OrdinalIgnoreCase) { { "Normal", new Style("Normal") } };
        public int Count => _styles.Count;
        public Style this[object index] => index is string s ? _styles[s] : new List<Style>(_styles.Values)[System.Convert.ToInt32(index) - 1];
        /// <summary>
        /// BasedOn is ignored, so the new style starts from defaults rather than copying the style
        /// Excel would base it on.
        /// </summary>
        public Style Add(string Name, object BasedOn = null) { var st = new Style(Name); _styles[Name] = st; return st; }
        public IEnumerator GetEnumerator() => _styles.Values.GetEnumerator();
    }
}
