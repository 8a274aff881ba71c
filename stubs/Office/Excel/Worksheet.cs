// Stand-in for Microsoft.Office.Interop.Excel (the Excel host program, which is not here):
// a worksheet handed to an NPOI sheet.
using System;
using System.Runtime.InteropServices;
using NPOI.SS.UserModel;
using NPOI.SS.Util;

namespace Microsoft.Office.Interop.Excel
{
    /// <summary>A worksheet: an NPOI sheet of its workbook.</summary>
    public class Worksheet
    {
        internal readonly ISheet Sheet;
        private readonly Workbook _wb;
        internal Range SelectedRange;

        internal Worksheet(Workbook wb, ISheet sheet)
        {
            _wb = wb;
            Sheet = sheet;
        }

        public Workbook Parent => _wb;
        public Application Application => _wb.Application;
        public Workbook Workbook => _wb;
        /// <summary>The defined names of this sheet.</summary>
        public Names Names => new Names(_wb, this);
        public Shapes Shapes => new Shapes(this);

        public string Name
        {
            get => Sheet.SheetName;
            set => _wb.Book.SetSheetName(Index - 1, value);
        }

        /// <summary>1-based position in the workbook.</summary>
        public int Index => _wb.Book.GetSheetIndex(Sheet) + 1;

        public XlSheetVisibility Visible
        {
            get
            {
                if (_wb.Book.IsSheetVeryHidden(Index - 1)) return XlSheetVisibility.xlSheetVeryHidden;
                return _wb.Book.IsSheetHidden(Index - 1) ? XlSheetVisibility.xlSheetHidden : XlSheetVisibility.xlSheetVisible;
            }
            set => _wb.Book.SetSheetHidden(Index - 1, value == XlSheetVisibility.xlSheetVisible ? SheetState.Visible : value == XlSheetVisibility.xlSheetHidden ? SheetState.Hidden : SheetState.VeryHidden);
        }

        /// <summary>Moves the cells of columns first..last by n columns (left when n is negative), row by row.</summary>
        internal void ShiftColumns(int first, int last, int n)
        {
            foreach (IRow row in Sheet)
            {
                var cells = new System.Collections.Generic.List<ICell>();
                for (int c = first; c <= Math.Min(last, row.LastCellNum - 1); c++) { var cell = row.GetCell(c); if (cell != null) cells.Add(cell); }
                if (n > 0) cells.Reverse();
                foreach (var cell in cells)
                {
                    int target = cell.ColumnIndex + n;
                    var old = row.GetCell(target);
                    if (old != null) row.RemoveCell(old);
                    if (target >= 0) row.CopyCell(cell.ColumnIndex, target);
                    row.RemoveCell(cell);
                }
            }
        }

        public XlEnableSelection EnableSelection { get; set; } = XlEnableSelection.xlNoRestrictions;
        public bool ProtectContents => Sheet.Protect;

        /// <summary>Every cell of the sheet; index it with (row, column).</summary>
        public Range Cells => new Range(this, 0, 0, Range.MaxRow, Range.MaxColumn);
        /// <summary>Every cell of the sheet; index it with addresses: Range("A1") / Range["A1", "B2"].</summary>
        public Range Range => Cells;
        public Range Rows => new Range(this, 0, 0, Range.MaxRow, Range.MaxColumn, RangeKind.Rows);
        public Range Columns => new Range(this, 0, 0, Range.MaxRow, Range.MaxColumn, RangeKind.Columns);

        /// <summary>The rectangle from the first to the last cell that holds something.</summary>
        public Range UsedRange
        {
            get
            {
                int firstRow = Sheet.FirstRowNum, lastRow = Sheet.LastRowNum, firstCol = int.MaxValue, lastCol = 0;
                for (int r = firstRow; r <= lastRow; r++)
                {
                    var row = Sheet.GetRow(r);
                    if (row == null || row.LastCellNum < 0) continue;
                    firstCol = Math.Min(firstCol, row.FirstCellNum);
                    lastCol = Math.Max(lastCol, row.LastCellNum - 1);
                }
                if (firstCol == int.MaxValue) firstCol = 0;
                return new Range(this, firstRow, firstCol, Math.Max(firstRow, lastRow), Math.Max(firstCol, lastCol));
            }
        }

        public Range get_Range(object cell1, object cell2 = null) => Cells[cell1, cell2];

        public void Activate() { _wb.ActiveSheetInternal = this; _wb.Book.SetActiveSheet(Index - 1); }
        public void Select(object Replace = null) => Activate();
        public void Calculate() => _wb.Calculate();

        /// <summary>
        /// Only Password is used in this stub; the Allow options and the other arguments, which
        /// Excel applies to the protection, are ignored.
        /// </summary>
        public void Protect(object Password = null, object DrawingObjects = null, object Contents = null, object Scenarios = null, object UserInterfaceOnly = null,
            object AllowFormattingCells = null, object AllowFormattingColumns = null, object AllowFormattingRows = null, object AllowInsertingColumns = null,
            object AllowInsertingRows = null, object AllowInsertingHyperlinks = null, object AllowDeletingColumns = null, object AllowDeletingRows = null,
            object AllowSorting = null, object AllowFiltering = null, object AllowUsingPivotTables = null)
            => Sheet.ProtectSheet(Password as string ?? "");

        /// <summary>
        /// The password is ignored in this stub and protection is always removed, whereas Excel
        /// raises an error when the password is wrong.
        /// </summary>
        public void Unprotect(object Password = null) => Sheet.ProtectSheet(null);

        public void Delete()
        {
            if (_wb.Worksheets.Count <= 1) throw new COMException("A workbook must contain at least one visible worksheet.");
            bool wasActive = _wb.ActiveSheetInternal == this;
            _wb.Book.RemoveSheetAt(Index - 1);
            if (wasActive) _wb.ActiveSheetInternal = _wb.Worksheets[1];
        }

        /// <summary>Copies the sheet inside its workbook, before or after the sheet named (at the end otherwise).</summary>
        public void Copy(object Before = null, object After = null)
        {
            var copy = _wb.Book.CloneSheet(Index - 1);
            var target = After as Worksheet ?? Before as Worksheet;
            // With neither Before nor After, the copy stays at the end of this workbook in this
            // stub; Excel puts it in a new workbook instead.
            if (target != null)
                _wb.Book.SetSheetOrder(copy.SheetName, Math.Min(target.Index - (After != null ? 0 : 1), _wb.Book.NumberOfSheets - 1));
            _wb.ActiveSheetInternal = _wb.Worksheets.Wrap(copy);
        }

        public void Move(object Before = null, object After = null)
        {
            var target = After as Worksheet ?? Before as Worksheet;
            // With neither argument nothing moves in this stub, while Excel moves the sheet into a
            // new workbook.
            if (target != null)
                _wb.Book.SetSheetOrder(Name, Math.Max(0, Math.Min(target.Index - (After != null ? 0 : 1), _wb.Book.NumberOfSheets - 1)));
        }
    }
}

namespace Microsoft.Office.Interop.Excel
{
    /// <summary>A drawing object of a sheet (the stand-in keeps its settings).</summary>
    public class Shape
    {
        internal Shape(string name) { Name = name; }
        public string Name { get; set; }
        public Microsoft.Office.Core.MsoTriState Visible { get; set; } = Microsoft.Office.Core.MsoTriState.msoTrue;
        public float Left { get; set; }
        public float Top { get; set; }
        public float Width { get; set; }
        public float Height { get; set; }
        /// <summary>
        /// Delete does nothing in this stub; in Excel it removes the shape from the sheet.
        /// </summary>
        public void Delete() { }
    }

    /// <summary>The drawing objects of a sheet: none are read from the files.</summary>
    public class Shapes : System.Collections.IEnumerable
    {
        internal Shapes(Worksheet sheet) { }
        /// <summary>
        /// Count is always 0 and enumeration yields nothing in this stub, unlike Excel, which gives
        /// the shapes on the sheet.
        /// </summary>
        public int Count => 0;
        public System.Collections.IEnumerator GetEnumerator() { yield break; }
    }
}
