// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
using System;
using System.Collections.Generic;
using System.IO;
using NPOI.SS.UserModel;
using NPOI.XSSF.UserModel;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear
{
    public interface IWorkbook : IPrintable
    {
        IWorkbookSet WorkbookSet { get; }
        IWorksheets Worksheets { get; }
        ISheets Sheets { get; }
        INames Names { get; }
        string Name { get; }
        string FullName { get; set; }
        FileFormat FileFormat { get; }
        IWorksheet ActiveWorksheet { get; }
        ISheet ActiveSheet { get; }
        bool Saved { get; set; }
        bool ProtectStructure { get; set; }
        bool ProtectWindows { get; set; }
        bool IsModified { get; set; }
        IColors Colors { get; }
        bool Date1904 { get; set; }
        IWorkbookWindowInfo WindowInfo { get; }
        void Activate();
        void Save();
        void SaveAs(string fileName, FileFormat fileFormat);
        void SaveAs(string fileName, FileFormat fileFormat, string password);
        byte[] SaveToMemory(FileFormat fileFormat = FileFormat.OpenXMLWorkbook);
        byte[] SaveToMemory(FileFormat fileFormat, string password);
        void SaveToStream(Stream stream, FileFormat fileFormat);
        void Close();
        void Protect(string password);
        void Unprotect(string password);
        IRange Evaluate(string reference);
        /// <summary>The serial number (days since 1899-12-30, or 1904-01-01) for a date.</summary>
        double DateTimeToNumber(DateTime dateTime);
        object EvaluateFormula(string formula);
    }
}

namespace SpreadsheetGear.Internal
{
    /// <summary>The 56 indexed colors of a workbook (0-based).</summary>
    public interface IColors
    {
        Color this[int index] { get; set; }
        int Count { get; }
    }

    /// <summary>A workbook whose cells live in an NPOI workbook (xlsx model by default).</summary>
    internal sealed partial class Workbook : IWorkbook
    {
        internal NPOI.SS.UserModel.IWorkbook Book;
        internal readonly WorkbookSet Set;
        readonly Dictionary<NPOI.SS.UserModel.ISheet, Worksheet> wrappers = new Dictionary<NPOI.SS.UserModel.ISheet, Worksheet>();
        IFormulaEvaluator evaluator;
        DataFormatter formatter;
        internal readonly FormatModel.Cache FormatCache = new FormatModel.Cache();
        internal DataFormatter Formatter => formatter ?? (formatter = new DataFormatter(Set.Culture));
        internal bool NeedsRecalc = true;
        string fullName, name;
        FileFormat fileFormat = FileFormat.OpenXMLWorkbook;
        WorksheetList worksheets;
        Names names;
        WorkbookWindowInfo windowInfo;

        internal Workbook(WorkbookSet set, NPOI.SS.UserModel.IWorkbook book, string bookName)
        {
            Set = set;
            name = bookName;
            if (book == null)
            {
                book = new XSSFWorkbook();
                book.CreateSheet("Sheet1");
            }
            Book = book;
            worksheets = new WorksheetList(this);
            try { Book.AddToolPack(set.Functions); } catch (Exception) { }
        }

        internal IFormulaEvaluator Evaluator
        {
            get
            {
                // A new evaluator after any change: NPOI's evaluator also keeps sheet and name lookups.
                if (evaluator == null || NeedsRecalc) { evaluator = Book.GetCreationHelper().CreateFormulaEvaluator(); NeedsRecalc = false; }
                return evaluator;
            }
        }

        /// <summary>Called after any cell change: the evaluator forgets its cached results.</summary>
        internal void Changed() { NeedsRecalc = true; Touch(); }

        /// <summary>Counts changes of any kind (views repaint when it moves).</summary>
        internal int Version;
        internal void Touch() { Version++; Saved = false; }

        /// <summary>Raised when a worksheet's selection is set (by code or by a view).</summary>
        internal event EventHandler SelectionChanged;
        internal void RaiseSelectionChanged(Worksheet ws) => SelectionChanged?.Invoke(ws, EventArgs.Empty);

        internal bool AutomaticCalculation => Set.Calculation != Calculation.Manual;

        internal Worksheet Wrap(NPOI.SS.UserModel.ISheet sheet)
        {
            if (sheet == null) return null;
            if (!wrappers.TryGetValue(sheet, out var ws)) { ws = new Worksheet(this, sheet); wrappers[sheet] = ws; }
            return ws;
        }

        internal List<Worksheet> SheetList
        {
            get
            {
                var list = new List<Worksheet>();
                for (int i = 0; i < Book.NumberOfSheets; i++) list.Add(Wrap(Book.GetSheetAt(i)));
                return list;
            }
        }

        internal Worksheet FindSheet(string sheetName)
        {
            if (sheetName == null) return null;
            foreach (var ws in SheetList) if (string.Equals(ws.Name, sheetName, StringComparison.OrdinalIgnoreCase)) return ws;
            return null;
        }

        public IWorkbookSet WorkbookSet => Set;
        public IWorksheets Worksheets => worksheets;
        public ISheets Sheets => worksheets;
        public INames Names => names ?? (names = new Names(this, null));
        public IWorkbookWindowInfo WindowInfo => windowInfo ?? (windowInfo = new WorkbookWindowInfo(this));
        public string Name => fullName != null ? Path.GetFileName(fullName) : name;
        public string FullName { get => fullName ?? name; set => fullName = value; }
        public bool ProtectWindows { get; set; }
        public bool IsModified { get => !Saved; set => Saved = !value; }
        WorkbookColors colors;
        public IColors Colors => colors ?? (colors = new WorkbookColors());
        public FileFormat FileFormat => fileFormat;
        public bool Saved { get; set; } = true;
        public bool ProtectStructure { get; set; }
        public bool Date1904 { get; set; }

        public IWorksheet ActiveWorksheet => Book.NumberOfSheets == 0 ? null : Wrap(Book.GetSheetAt(Math.Min(Book.ActiveSheetIndex, Book.NumberOfSheets - 1)));
        public ISheet ActiveSheet => ActiveWorksheet;

        internal void SetActive(Worksheet ws)
        {
            int index = Book.GetSheetIndex(ws.Sheet);
            if (index < 0) return;
            for (int i = 0; i < Book.NumberOfSheets; i++) Book.GetSheetAt(i).IsSelected = i == index;
            Book.SetActiveSheet(index);
            Set.ActiveChanged(this);
            Version++;
        }

        public void Activate() => Set.ActiveChanged(this);

        /// <summary>
        /// The password is ignored in this stub: Protect only sets ProtectStructure and Unprotect
        /// clears it whatever password is passed. SpreadsheetGear, by contrast, ties structure
        /// protection to the password given, so Unprotect with a wrong password does not lift it
        /// there as it does here.
        /// </summary>
        public void Protect(string password) => ProtectStructure = true;
        public void Unprotect(string password) => ProtectStructure = false;

        public void Close()
        {
            ((Workbooks)Set.Workbooks).List.Remove(this);
            try { Book.Close(); } catch (Exception) { }
        }

        /// <summary>Recalculates every formula cell, storing the results in the cells (used by Calculate()).</summary>
        internal void CalculateAll()
        {
            NeedsRecalc = true;
            var ev = Evaluator;
            foreach (var ws in SheetList)
                foreach (IRow row in ws.Sheet)
                    foreach (ICell cell in row.Cells)
                        if (cell.CellType == CellType.Formula)
                            CellAccess.EvaluateInto(this, cell);
        }

        public double DateTimeToNumber(DateTime dateTime) => Date1904 ? dateTime.ToOADate() - 1462 : dateTime.ToOADate();

        public IRange Evaluate(string reference) => RangeResolver.Resolve(this, ActiveWorksheet as Worksheet, reference, false);

        public object EvaluateFormula(string formula) => CellAccess.EvaluateFormulaText(this, ActiveWorksheet as Worksheet, formula);

        internal void SetFile(string file, FileFormat format) { fullName = file; fileFormat = format; }
    }

    internal sealed class WorkbookColors : IColors
    {
        readonly int[] rgb = (int[])Palette.Rgb.Clone();
        public int Count => rgb.Length;
        public Color this[int index]
        {
            get => Palette.ColorAt(rgb, index + 1);
            set => rgb[index] = value.ToArgb() & 0xFFFFFF;
        }
    }
}
