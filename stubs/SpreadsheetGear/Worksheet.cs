// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
using System;
using NPOI.SS.UserModel;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear
{
    public interface ISheet : IPrintable
    {
        string Name { get; set; }
        int Index { get; }
        SheetVisibility Visible { get; set; }
        IWorkbook Workbook { get; }
        IPageSetup PageSetup { get; }
        bool ProtectContents { get; set; }
        SheetType Type { get; }
        void Select();
        void Select(bool replace);
        void Delete();
        ISheet CopyAfter(ISheet sheet);
        ISheet CopyBefore(ISheet sheet);
        void MoveAfter(ISheet sheet);
        void MoveBefore(ISheet sheet);
        void Protect(string password = null);
        /// <summary>Protects the sheet: what is protected (drawing objects, contents, scenarios) is kept; the
        /// user-interface-only flag and the "allow" flags (formatting, inserting, deleting, sorting...) are stored.</summary>
        void Protect(string password, bool drawingObjects, bool contents, bool scenarios, bool userInterfaceOnly,
            bool allowFormattingCells, bool allowFormattingColumns, bool allowFormattingRows, bool allowInsertingColumns,
            bool allowInsertingRows, bool allowInsertingHyperlinks, bool allowDeletingColumns, bool allowDeletingRows,
            bool allowSorting, bool allowFiltering, bool allowUsingPivotTables);
        void Unprotect(string password = null);
    }

    /// <summary>The manual page breaks between rows.</summary>
    public interface IHPageBreaks
    {
        int Count { get; }
        void Add(IRange before);
    }

    public interface IWorksheet : ISheet
    {
        IRange Cells { get; }
        IRange Range { get; }
        IRange UsedRange { get; }
        INames Names { get; }
        IWorksheetWindowInfo WindowInfo { get; }
        Shapes.IShapes Shapes { get; }
        double StandardWidth { get; set; }
        double StandardHeight { get; set; }
        Color Tab { get; set; }
        bool ProtectDrawingObjects { get; }
        bool ProtectScenarios { get; }
        IOutline Outline { get; }
        IHyperlinks Hyperlinks { get; }
        IHPageBreaks HPageBreaks { get; }
        bool DisplayPageBreaks { get; set; }
        ISheet Copy();
        IWorkbookSet WorkbookSet { get; }
        void SaveAs(string fileName, FileFormat fileFormat);
        object EvaluateValue(string formula);
    }
}

namespace SpreadsheetGear.Internal
{
    /// <summary>A worksheet over one NPOI sheet.</summary>
    internal sealed partial class Worksheet : IWorksheet
    {
        internal readonly Workbook Owner;
        internal readonly NPOI.SS.UserModel.ISheet Sheet;
        PageSetup pageSetup;
        WorksheetWindowInfo windowInfo;
        Names names;
        ShapeList shapes;

        internal Worksheet(Workbook owner, NPOI.SS.UserModel.ISheet sheet) { Owner = owner; Sheet = sheet; ProtectContents = sheet.Protect; }

        internal Range Whole => new Range(this, new Area(0, 0, Ref.MaxRow, Ref.MaxColumn));

        public string Name
        {
            get => Sheet.SheetName;
            set { Owner.Book.SetSheetName(Index, value); Owner.Changed(); }
        }

        public int Index => Owner.Book.GetSheetIndex(Sheet);
        public IWorkbook Workbook => Owner;
        public IRange Cells => Whole;
        public IRange Range => Whole;
        public SheetType Type => SheetType.Worksheet;

        public IRange UsedRange
        {
            get
            {
                int r1 = int.MaxValue, c1 = int.MaxValue, r2 = -1, c2 = -1;
                foreach (IRow row in Sheet)
                {
                    if (row.FirstCellNum < 0 || row.LastCellNum <= 0) continue;
                    r1 = Math.Min(r1, row.RowNum); r2 = Math.Max(r2, row.RowNum);
                    c1 = Math.Min(c1, row.FirstCellNum); c2 = Math.Max(c2, row.LastCellNum - 1);
                }
                if (r2 < 0) return new Range(this, new Area(0, 0, 0, 0));
                return new Range(this, new Area(r1, c1, r2, c2));
            }
        }

        public SheetVisibility Visible
        {
            get
            {
                int i = Index;
                if (Owner.Book.IsSheetVeryHidden(i)) return SheetVisibility.VeryHidden;
                return Owner.Book.IsSheetHidden(i) ? SheetVisibility.Hidden : SheetVisibility.Visible;
            }
            set
            {
                var state = value == SheetVisibility.Visible ? SheetState.Visible : value == SheetVisibility.Hidden ? SheetState.Hidden : SheetState.VeryHidden;
                Owner.Book.SetSheetHidden(Index, state);
            }
        }

        public IPageSetup PageSetup => pageSetup ?? (pageSetup = new PageSetup(this));
        public IWorksheetWindowInfo WindowInfo => windowInfo ?? (windowInfo = new WorksheetWindowInfo(this));
        public INames Names => names ?? (names = new Names(Owner, this));
        public Shapes.IShapes Shapes => shapes ?? (shapes = new ShapeList(this));
        internal ShapeList ShapeItems => shapes;
        IOutline outline;
        public IOutline Outline => outline ?? (outline = new Outline(this));
        internal readonly System.Collections.Generic.List<FormatCondition> Conditions = new System.Collections.Generic.List<FormatCondition>();
        public IHyperlinks Hyperlinks => new Hyperlinks(this);
        public IHPageBreaks HPageBreaks => new HPageBreaks(this);
        public bool DisplayPageBreaks { get; set; }

        public double StandardWidth
        {
            get => Sheet.DefaultColumnWidth;
            set => Sheet.DefaultColumnWidth = value;
        }

        public double StandardHeight
        {
            get => Sheet.DefaultRowHeightInPoints;
            set => Sheet.DefaultRowHeightInPoints = (float)value;
        }

        public Color Tab { get; set; } = Color.Empty;
        public bool ProtectContents { get; set; }
        public IWorkbookSet WorkbookSet => Owner.Set;

        /// <summary>Saves this worksheet alone: a text format writes its cells, a workbook format a workbook holding only it.</summary>
        public void SaveAs(string fileName, FileFormat fileFormat)
        {
            var copy = SpreadsheetGear.Internal.Workbook.Load(Owner.Set, Owner.SaveToMemory(FileFormat.OpenXMLWorkbook), null);
            int keep = Index;
            for (int i = copy.Book.NumberOfSheets - 1; i >= 0; i--) if (i != keep) copy.Book.RemoveSheetAt(i);
            copy.Book.SetActiveSheet(0);
            copy.SaveAs(fileName, fileFormat);
        }
        public bool ProtectDrawingObjects { get; private set; }
        public bool ProtectScenarios { get; private set; }
        /// <summary>The protection's password; null for a sheet that came protected from a file (its hash is checked then).</summary>
        internal string Password;

        /// <summary>Writes the protection into the sheet, so that a saved workbook keeps it.</summary>
        internal void WriteProtection()
        {
            if (ProtectContents) { if (Password != null) Sheet.ProtectSheet(Password); }
            else if (Sheet.Protect) Sheet.ProtectSheet(null);
        }

        public void Protect(string password = null)
        {
            ProtectContents = ProtectDrawingObjects = ProtectScenarios = true;
            Password = password ?? "";
        }

        public void Protect(string password, bool drawingObjects, bool contents, bool scenarios, bool userInterfaceOnly,
            bool allowFormattingCells, bool allowFormattingColumns, bool allowFormattingRows, bool allowInsertingColumns,
            bool allowInsertingRows, bool allowInsertingHyperlinks, bool allowDeletingColumns, bool allowDeletingRows,
            bool allowSorting, bool allowFiltering, bool allowUsingPivotTables)
        {
            ProtectDrawingObjects = drawingObjects;
            ProtectContents = contents;
            ProtectScenarios = scenarios;
            Password = password ?? "";
            ProtectionAllows = new[] { userInterfaceOnly, allowFormattingCells, allowFormattingColumns, allowFormattingRows, allowInsertingColumns,
                allowInsertingRows, allowInsertingHyperlinks, allowDeletingColumns, allowDeletingRows, allowSorting, allowFiltering, allowUsingPivotTables };
        }

        /// <summary>The user-interface-only flag and the "allow" flags of the last protection, in Protect's order.</summary>
        internal bool[] ProtectionAllows = new bool[12];

        public void Unprotect(string password = null)
        {
            // a sheet protected with no password (none kept in the file, or the empty one's hash) unprotects with any
            if (ProtectContents && (Password == null ? Sheet is NPOI.XSSF.UserModel.XSSFSheet x && (x.GetCTWorksheet().sheetProtection?.password ?? x.GetCTWorksheet().sheetProtection?.hashValue) != null
                                                         && !x.ValidateSheetPassword("") && !x.ValidateSheetPassword(password ?? "")
                                                     : Password != "" && Password != (password ?? "")))
                throw new InvalidOperationException("The password is not correct.");
            ProtectContents = ProtectDrawingObjects = ProtectScenarios = false;
        }

        public void Select() => Owner.SetActive(this);
        /// <summary>
        /// The replace argument is ignored here, so this does the same as Select(); in
        /// SpreadsheetGear, passing false adds the sheet to the selected sheets instead of
        /// replacing them.
        /// </summary>
        public void Select(bool replace) => Owner.SetActive(this);

        public void Delete()
        {
            int i = Index;
            if (i < 0) return;
            Owner.Book.RemoveSheetAt(i);
            if (Owner.Book.NumberOfSheets > 0) Owner.Book.SetActiveSheet(Math.Min(i, Owner.Book.NumberOfSheets - 1));
            Owner.Changed();
        }

        public ISheet Copy() => CopyAt(Owner.Book.NumberOfSheets);
        public ISheet CopyAfter(ISheet sheet) => CopyAt(sheet.Index + 1, sheet);
        public ISheet CopyBefore(ISheet sheet) => CopyAt(sheet.Index, sheet);

        /// <summary>Copies the sheet into the workbook of the given sheet (this one's when none is given), at position.</summary>
        ISheet CopyAt(int position, ISheet at = null)
        {
            var into = (at as Worksheet)?.Owner ?? Owner;
            if (into != Owner) return CopyInto(into, position);
            var clone = Owner.Book.CloneSheet(Index);
            Owner.Book.SetSheetOrder(clone.SheetName, Math.Min(position, Owner.Book.NumberOfSheets - 1));
            Owner.Changed();
            var ws = Owner.Wrap(clone);
            ws.Tab = Tab;
            return ws;
        }

        /// <summary>A copy in another workbook: a new sheet there given this one's name, cells, sizes, hidden rows and columns, visibility.</summary>
        ISheet CopyInto(Workbook into, int position)
        {
            var ws = (Worksheet)((WorksheetList)into.Worksheets).AddAt(position);
            if (into.Book.GetSheet(Name) == null) ws.Name = Name;
            for (int c = 0; c <= LastUsedColumn(); c++)
            {
                ws.Sheet.SetColumnWidth(c, Sheet.GetColumnWidth(c));
                ws.Sheet.SetColumnHidden(c, Sheet.IsColumnHidden(c));
            }
            foreach (IRow row in Sheet)
            {
                var copy = ws.Sheet.GetRow(row.RowNum) ?? ws.Sheet.CreateRow(row.RowNum);
                if (HasOwnHeight(row)) copy.Height = row.Height;
                copy.ZeroHeight = row.ZeroHeight;
            }
            Whole.Copy(ws.Whole, PasteType.All);
            // formulas naming a sheet link back to this workbook: the copy keeps their values
            foreach (IRow row in Sheet)
                foreach (var cell in row.Cells)
                    if (cell.CellType == CellType.Formula && FormulaText.NamesSheet(cell.CellFormula))
                        CellAccess.SetValue(ws, cell.RowIndex, cell.ColumnIndex, CellAccess.GetValue(Owner, cell));
            ws.Tab = Tab;
            // a hidden sheet's copy is hidden as well (its caller shows it when it wants it seen)
            ws.Visible = Visible;
            return ws;
        }

        public void MoveAfter(ISheet sheet) => MoveTo(sheet.Index + (sheet.Index < Index ? 1 : 0));
        public void MoveBefore(ISheet sheet) => MoveTo(sheet.Index - (sheet.Index > Index ? 1 : 0));

        void MoveTo(int position)
        {
            Owner.Book.SetSheetOrder(Name, Math.Max(0, Math.Min(position, Owner.Book.NumberOfSheets - 1)));
            Owner.Changed();
        }

        public object EvaluateValue(string formula) => CellAccess.EvaluateFormulaText(Owner, this, formula);

        public override string ToString() => Name;
    }

    internal sealed class HPageBreaks : IHPageBreaks
    {
        readonly Worksheet ws;
        public HPageBreaks(Worksheet ws) { this.ws = ws; }
        public int Count => ws.Sheet.RowBreaks.Length;
        public void Add(IRange before) { if (before.Row > 0) ws.Sheet.SetRowBreak(before.Row - 1); }
    }
}
