// Stand-in for Microsoft.Office.Interop.Excel (the Excel host program, which is not here):
// a rectangle of cells of a worksheet; values, formulas and formats are read from and
// written to the NPOI sheet.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using NPOI.SS.UserModel;
using NPOI.SS.Util;

namespace Microsoft.Office.Interop.Excel
{
    internal enum RangeKind { Cells, Rows, Columns }

    /// <summary>A rectangle of cells (rows and columns 0-based inside, 1-based outside as in Excel).</summary>
    public class Range : IEnumerable
    {
        internal const int MaxRow = 1048575;
        internal const int MaxColumn = 16383;

        internal readonly Worksheet Sheet;
        internal readonly int R1, C1, R2, C2;
        private readonly RangeKind _kind;

        internal Range(Worksheet sheet, int r1, int c1, int r2, int c2, RangeKind kind = RangeKind.Cells)
        {
            Sheet = sheet;
            R1 = Math.Min(r1, r2); R2 = Math.Max(r1, r2);
            C1 = Math.Min(c1, c2); C2 = Math.Max(c1, c2);
            _kind = kind;
        }

        public Worksheet Worksheet => Sheet;
        public Worksheet Parent => Sheet;
        public Application Application => Sheet.Application;

        /// <summary>1-based first row / column.</summary>
        public int Row => R1 + 1;
        public int Column => C1 + 1;

        public int Count => _kind == RangeKind.Rows ? R2 - R1 + 1 : _kind == RangeKind.Columns ? C2 - C1 + 1 : (R2 - R1 + 1) * (C2 - C1 + 1);
        public Range Cells => new Range(Sheet, R1, C1, R2, C2);
        public Range Rows => new Range(Sheet, R1, C1, R2, C2, RangeKind.Rows);
        public Range Columns => new Range(Sheet, R1, C1, R2, C2, RangeKind.Columns);
        public Range EntireRow => new Range(Sheet, R1, 0, R2, MaxColumn, RangeKind.Rows);
        public Range EntireColumn => new Range(Sheet, 0, C1, MaxRow, C2, RangeKind.Columns);
        /// <summary>
        /// Gives the whole used range of the sheet, not the block of filled cells around this range
        /// as Excel does.
        /// </summary>
        public Range CurrentRegion => Sheet.UsedRange;
        public Range MergeArea
        {
            get
            {
                for (int i = 0; i < Sheet.Sheet.NumMergedRegions; i++)
                {
                    var m = Sheet.Sheet.GetMergedRegion(i);
                    if (m.IsInRange(R1, C1)) return new Range(Sheet, m.FirstRow, m.FirstColumn, m.LastRow, m.LastColumn);
                }
                return new Range(Sheet, R1, C1, R1, C1);
            }
        }

        /// <summary>
        /// Cells(row, column) relative to this range (1-based), Rows(n) / Columns(n) on a row or column
        /// range, or a range by address: ["A1"], ["A1", "B2"], [range1, range2].
        /// </summary>
        public dynamic this[object index1, object index2 = null]
        {
            get => GetItem(index1, index2);
        }

        internal Range GetItem(object index1, object index2)
        {
            {
                if (index1 is Range ra)
                    return index2 is Range rb ? ra.UnionWith(rb) : ra;
                if (index1 is string address)
                {
                    var first = Parse(address);
                    if (index2 == null) return first;
                    var second = index2 is Range r2 ? r2 : Parse(System.Convert.ToString(index2));
                    return first.UnionWith(second);
                }
                int i = System.Convert.ToInt32(index1);
                if (index2 == null || index2 is System.Reflection.Missing)
                {
                    switch (_kind)
                    {
                        case RangeKind.Rows: return new Range(Sheet, R1 + i - 1, C1, R1 + i - 1, C2, RangeKind.Rows);
                        case RangeKind.Columns: return new Range(Sheet, R1, C1 + i - 1, R2, C1 + i - 1, RangeKind.Columns);
                        default:
                            int width = C2 - C1 + 1;
                            return new Range(Sheet, R1 + (i - 1) / width, C1 + (i - 1) % width, R1 + (i - 1) / width, C1 + (i - 1) % width);
                    }
                }
                int c = index2 is string letters ? CellReference.ConvertColStringToIndex(letters) + 1 : System.Convert.ToInt32(index2);
                return new Range(Sheet, R1 + i - 1, C1 + c - 1, R1 + i - 1, C1 + c - 1);
            }
        }
        public Range get_Range(object cell1, object cell2 = null) => GetItem(cell1, cell2);

        public Range Offset(object RowOffset = null, object ColumnOffset = null)
        {
            int dr = RowOffset == null ? 0 : System.Convert.ToInt32(RowOffset), dc = ColumnOffset == null ? 0 : System.Convert.ToInt32(ColumnOffset);
            return new Range(Sheet, R1 + dr, C1 + dc, R2 + dr, C2 + dc, _kind);
        }
        public Range get_Offset(object RowOffset = null, object ColumnOffset = null) => Offset(RowOffset, ColumnOffset);

        public Range Resize(object RowSize = null, object ColumnSize = null)
        {
            int rows = RowSize == null ? R2 - R1 + 1 : System.Convert.ToInt32(RowSize), cols = ColumnSize == null ? C2 - C1 + 1 : System.Convert.ToInt32(ColumnSize);
            return new Range(Sheet, R1, C1, R1 + rows - 1, C1 + cols - 1);
        }
        public Range get_Resize(object RowSize = null, object ColumnSize = null) => Resize(RowSize, ColumnSize);

        internal Range UnionWith(Range other) =>
            new Range(Sheet, Math.Min(R1, other.R1), Math.Min(C1, other.C1), Math.Max(R2, other.R2), Math.Max(C2, other.C2));

        internal Range IntersectWith(Range other)
        {
            int r1 = Math.Max(R1, other.R1), c1 = Math.Max(C1, other.C1), r2 = Math.Min(R2, other.R2), c2 = Math.Min(C2, other.C2);
            return r1 > r2 || c1 > c2 ? null : new Range(Sheet, r1, c1, r2, c2);
        }

        /// <summary>A range of this range's sheet by A1 address ("B3", "A1:C4", "A:A", "3:5", "Sheet!A1", or a defined name).</summary>
        internal Range Parse(string address)
        {
            address = (address ?? "").Trim().TrimStart('=');
            int bang = address.LastIndexOf('!');
            if (bang >= 0) return Sheet.Workbook.RangeFromReference(address);
            var name = Sheet.Workbook.Book.GetName(address);
            if (name != null) return Sheet.Workbook.RangeFromReference(name.RefersToFormula);
            var parts = address.Replace("$", "").Split(':');
            if (parts.Length == 2 && IsAllLetters(parts[0]) && IsAllLetters(parts[1]))
                return new Range(Sheet, 0, CellReference.ConvertColStringToIndex(parts[0]), MaxRow, CellReference.ConvertColStringToIndex(parts[1]), RangeKind.Columns);
            if (parts.Length == 2 && IsAllDigits(parts[0]) && IsAllDigits(parts[1]))
                return new Range(Sheet, int.Parse(parts[0]) - 1, 0, int.Parse(parts[1]) - 1, MaxColumn, RangeKind.Rows);
            var a = new CellReference(parts[0]);
            var b = parts.Length > 1 ? new CellReference(parts[1]) : a;
            return new Range(Sheet, a.Row, a.Col, b.Row, b.Col);
        }

        private static bool IsAllLetters(string s) { if (s.Length == 0) return false; foreach (var ch in s) if (!char.IsLetter(ch)) return false; return true; }
        private static bool IsAllDigits(string s) { if (s.Length == 0) return false; foreach (var ch in s) if (!char.IsDigit(ch)) return false; return true; }

        // ---- addresses ----

        /// <summary>The A1 address ($A$1:$B$2); index it for the other forms: Address(False, False) / Address[rowAbs, colAbs, style].</summary>
        public RangeAddress Address => new RangeAddress(this);
        public string get_Address(object RowAbsolute = null, object ColumnAbsolute = null, XlReferenceStyle ReferenceStyle = XlReferenceStyle.xlA1, object External = null, object RelativeTo = null)
        {
            if (RowAbsolute is System.Reflection.Missing) RowAbsolute = null;
            if (ColumnAbsolute is System.Reflection.Missing) ColumnAbsolute = null;
            if (External is System.Reflection.Missing) External = null;
            bool rowAbs = RowAbsolute == null || System.Convert.ToBoolean(RowAbsolute), colAbs = ColumnAbsolute == null || System.Convert.ToBoolean(ColumnAbsolute);
            // The R1C1 form is always absolute (R2C3): RowAbsolute, ColumnAbsolute and RelativeTo
            // give no R[n]C[m] form here as they do in Excel.
            if (ReferenceStyle == XlReferenceStyle.xlR1C1)
                return "R" + (R1 + 1) + "C" + (C1 + 1) + (R1 == R2 && C1 == C2 ? "" : ":R" + (R2 + 1) + "C" + (C2 + 1));
            string text = Cell(R1, C1, rowAbs, colAbs) + (R1 == R2 && C1 == C2 ? "" : ":" + Cell(R2, C2, rowAbs, colAbs));
            if (External != null && System.Convert.ToBoolean(External)) text = "[" + Sheet.Workbook.Name + "]" + Sheet.Name + "!" + text;
            return text;
        }
        internal string ExternalAddress => "'" + Sheet.Name + "'!" + get_Address(null, null);
        private static string Cell(int r, int c, bool rowAbs, bool colAbs) =>
            (colAbs ? "$" : "") + CellReference.ConvertNumToColString(c) + (rowAbs ? "$" : "") + (r + 1);

        // ---- cells ----

        internal ICell GetCell(int r, int c, bool create)
        {
            var row = Sheet.Sheet.GetRow(r) ?? (create ? Sheet.Sheet.CreateRow(r) : null);
            if (row == null) return null;
            return row.GetCell(c) ?? (create ? row.CreateCell(c) : null);
        }

        internal IEnumerable<ICell> ExistingCells()
        {
            int lastRow = Math.Min(R2, Sheet.Sheet.LastRowNum);
            for (int r = R1; r <= lastRow; r++)
            {
                var row = Sheet.Sheet.GetRow(r);
                if (row == null) continue;
                int lastCol = Math.Min(C2, row.LastCellNum - 1);
                for (int c = Math.Max(C1, (int)row.FirstCellNum); c <= lastCol; c++)
                {
                    var cell = row.GetCell(c);
                    if (cell != null) yield return cell;
                }
            }
        }

        private object ReadCell(int r, int c, bool asDate)
        {
            var cell = GetCell(r, c, false);
            if (cell == null) return null;
            var type = cell.CellType == CellType.Formula ? Evaluate(cell) : cell.CellType;
            switch (type)
            {
                case CellType.Numeric:
                    if (asDate && DateUtil.IsCellDateFormatted(cell)) return cell.DateCellValue;
                    return cell.NumericCellValue;
                case CellType.String: return cell.StringCellValue;
                case CellType.Boolean: return cell.BooleanCellValue;
                // Error cells read as NPOI's own error code, not as the error values Excel
                // returns.
                case CellType.Error: return (int)cell.ErrorCellValue;
                default: return null;
            }
        }

        private CellType Evaluate(ICell cell)
        {
            try { return Sheet.Workbook.Book.GetCreationHelper().CreateFormulaEvaluator().EvaluateFormulaCell(cell); }
            catch (Exception) { return cell.CachedFormulaResultType; }
        }

        private void WriteCell(int r, int c, object value)
        {
            if (value == null || value is DBNull)
            {
                var existing = GetCell(r, c, false);
                existing?.SetBlank();
                return;
            }
            var cell = GetCell(r, c, true);
            switch (value)
            {
                case string s when s.StartsWith("=") && s.Length > 1:
                    cell.SetCellFormula(s.Substring(1));
                    break;
                case string s: cell.SetCellValue(s); break;
                case bool b: cell.SetCellValue(b); break;
                // A date is written as its serial number with no date format, so Value reads it
                // back as a Double, whereas Excel also gives the cell a date format.
                case DateTime d: cell.SetCellValue(d.ToOADate()); break;
                case IConvertible conv when value is double || value is float || value is decimal || value is int || value is long || value is short || value is byte || value is uint || value is ulong || value is ushort || value is sbyte:
                    cell.SetCellValue(conv.ToDouble(System.Globalization.CultureInfo.InvariantCulture)); break;
                default: cell.SetCellValue(System.Convert.ToString(value)); break;
            }
        }

        private object ReadAll(bool asDate)
        {
            if (R1 == R2 && C1 == C2) return ReadCell(R1, C1, asDate);
            int rows = R2 - R1 + 1, cols = C2 - C1 + 1;
            var result = (object[,])Array.CreateInstance(typeof(object), new[] { rows, cols }, new[] { 1, 1 });
            for (int r = 0; r < rows; r++)
                for (int c = 0; c < cols; c++)
                    result[r + 1, c + 1] = ReadCell(R1 + r, C1 + c, asDate);
            return result;
        }

        private void WriteAll(object value)
        {
            if (value is Array arr && arr.Rank == 2)
            {
                int lr = arr.GetLowerBound(0), lc = arr.GetLowerBound(1);
                // An array smaller than the range leaves the extra cells unchanged, where Excel
                // fills them with #N/A.
                for (int r = R1; r <= R2 && r - R1 + lr <= arr.GetUpperBound(0); r++)
                    for (int c = C1; c <= C2 && c - C1 + lc <= arr.GetUpperBound(1); c++)
                        WriteCell(r, c, arr.GetValue(r - R1 + lr, c - C1 + lc));
                return;
            }
            if (value is Array one && one.Rank == 1)
            {
                int i = one.GetLowerBound(0);
                // A one-dimensional array fills only the first row here; Excel repeats it down
                // every row of the range.
                for (int c = C1; c <= C2 && i <= one.GetUpperBound(0); c++, i++) WriteCell(R1, c, one.GetValue(i));
                return;
            }
            for (int r = R1; r <= R2; r++)
                for (int c = C1; c <= C2; c++)
                    WriteCell(r, c, value);
        }

        /// <summary>The value (dates as DateTime), or an object(,) array for several cells.</summary>
        public dynamic Value { get => ReadAll(true); set => WriteAll(value); }
        public dynamic get_Value(object RangeValueDataType = null) => ReadAll(true);
        public void set_Value(object RangeValueDataType, object value) => WriteAll(value);
        /// <summary>The value (dates as numbers), or an object(,) array for several cells.</summary>
        public dynamic Value2 { get => ReadAll(false); set => WriteAll(value); }

        /// <summary>The formula ("=A1+1") or the constant as text.</summary>
        public dynamic Formula
        {
            get
            {
                var cell = GetCell(R1, C1, false);
                if (cell == null) return "";
                // Only the first cell is read, even for a larger range, where Excel returns an
                // array of formulas.
                if (cell.CellType == CellType.Formula) return "=" + cell.CellFormula;
                return System.Convert.ToString(ReadCell(R1, C1, false), System.Globalization.CultureInfo.InvariantCulture) ?? "";
            }
            set => WriteAll(value);
        }
        public dynamic FormulaLocal { get => Formula; set => Formula = value; }
        public bool HasFormula => GetCell(R1, C1, false)?.CellType == CellType.Formula;

        /// <summary>The text shown in the first cell.</summary>
        public dynamic Text
        {
            get
            {
                var cell = GetCell(R1, C1, false);
                if (cell == null) return "";
                try { return new DataFormatter().FormatCellValue(cell, Sheet.Workbook.Book.GetCreationHelper().CreateFormulaEvaluator()); }
                catch (Exception) { return System.Convert.ToString(ReadCell(R1, C1, false)); }
            }
        }

        // ---- formats ----

        internal void ChangeStyle(Action<ICellStyle> change)
        {
            var book = Sheet.Workbook.Book;
            // Only the first 5001 rows and 501 columns are restyled, so a format set on an entire
            // row or column stops there, unlike Excel.
            int r2 = Math.Min(R2, R1 + 5000), c2 = Math.Min(C2, C1 + 500);
            for (int r = R1; r <= r2; r++)
                for (int c = C1; c <= c2; c++)
                {
                    var cell = GetCell(r, c, true);
                    var style = book.CreateCellStyle();
                    style.CloneStyleFrom(cell.CellStyle);
                    change(style);
                    cell.CellStyle = style;
                }
        }

        internal ICellStyle FirstStyle => GetCell(R1, C1, false)?.CellStyle ?? Sheet.Workbook.Book.GetCellStyleAt(0);

        public dynamic NumberFormat
        {
            get => FirstStyle.GetDataFormatString();
            set { var fmt = Sheet.Workbook.Book.CreateDataFormat().GetFormat(System.Convert.ToString(value)); ChangeStyle(s => s.DataFormat = fmt); }
        }
        public dynamic NumberFormatLocal { get => NumberFormat; set => NumberFormat = value; }

        public dynamic HorizontalAlignment
        {
            get
            {
                switch (FirstStyle.Alignment)
                {
                    case NPOI.SS.UserModel.HorizontalAlignment.Left: return XlHAlign.xlHAlignLeft;
                    case NPOI.SS.UserModel.HorizontalAlignment.Center: return XlHAlign.xlHAlignCenter;
                    case NPOI.SS.UserModel.HorizontalAlignment.Right: return XlHAlign.xlHAlignRight;
                    default: return XlHAlign.xlHAlignGeneral;
                }
            }
            set
            {
                int v = System.Convert.ToInt32(value);
                // Fill and justify are written as general, so they read back as general.
                var a = v == (int)XlHAlign.xlHAlignLeft ? NPOI.SS.UserModel.HorizontalAlignment.Left
                      : v == (int)XlHAlign.xlHAlignCenter ? NPOI.SS.UserModel.HorizontalAlignment.Center
                      : v == (int)XlHAlign.xlHAlignRight ? NPOI.SS.UserModel.HorizontalAlignment.Right
                      : NPOI.SS.UserModel.HorizontalAlignment.General;
                ChangeStyle(s => s.Alignment = a);
            }
        }

        public dynamic VerticalAlignment
        {
            get
            {
                switch (FirstStyle.VerticalAlignment)
                {
                    case NPOI.SS.UserModel.VerticalAlignment.Top: return XlVAlign.xlVAlignTop;
                    case NPOI.SS.UserModel.VerticalAlignment.Center: return XlVAlign.xlVAlignCenter;
                    default: return XlVAlign.xlVAlignBottom;
                }
            }
            set
            {
                int v = System.Convert.ToInt32(value);
                // Vertical justify is written as bottom.
                var a = v == (int)XlVAlign.xlVAlignTop ? NPOI.SS.UserModel.VerticalAlignment.Top
                      : v == (int)XlVAlign.xlVAlignCenter ? NPOI.SS.UserModel.VerticalAlignment.Center
                      : NPOI.SS.UserModel.VerticalAlignment.Bottom;
                ChangeStyle(s => s.VerticalAlignment = a);
            }
        }

        public dynamic WrapText { get => FirstStyle.WrapText; set { bool w = System.Convert.ToBoolean(value); ChangeStyle(s => s.WrapText = w); } }
        public dynamic Locked { get => FirstStyle.IsLocked; set { bool l = System.Convert.ToBoolean(value); ChangeStyle(s => s.IsLocked = l); } }
        public Font Font => new Font(this);
        /// <summary>The format as shown (the stand-in has no conditional display: the cell's own format).</summary>
        public DisplayFormat DisplayFormat => new DisplayFormat(this);
        /// <summary>
        /// Orientation, AddIndent and ReadingOrder are kept only on this Range object and never
        /// written to the cells; a new Range of the same cells reads the defaults.
        /// </summary>
        public dynamic Orientation { get; set; } = 0;
        public dynamic IndentLevel { get => (int)FirstStyle.Indention; set { short v = System.Convert.ToInt16(value); ChangeStyle(st => st.Indention = v); } }
        public dynamic AddIndent { get; set; } = false;
        public dynamic ShrinkToFit { get => FirstStyle.ShrinkToFit; set { bool v = System.Convert.ToBoolean(value); ChangeStyle(st => st.ShrinkToFit = v); } }
        public dynamic ReadingOrder { get; set; } = (int)Constants.xlContext;

        /// <summary>The defined name that refers to exactly this range; setting it adds such a name.</summary>
        public dynamic Name
        {
            get
            {
                foreach (Name n in Sheet.Workbook.Names)
                {
                    var r = n.RefersToRange;
                    if (r != null && r.Sheet == Sheet && r.R1 == R1 && r.C1 == C1 && r.R2 == R2 && r.C2 == C2) return n;
                }
                return null;
            }
            set { Sheet.Workbook.Names.Add(System.Convert.ToString(value), this); }
        }

        /// <summary>Width of the range in points.</summary>
        public dynamic Width
        {
            get { double w = 0; for (int c = C1; c <= Math.Min(C2, C1 + 500); c++) w += Sheet.Sheet.GetColumnWidthInPixels(c) * 0.75; return w; }
        }

        /// <summary>Height of the range in points.</summary>
        public dynamic Height
        {
            get { double h = 0; for (int r = R1; r <= Math.Min(R2, R1 + 5000); r++) h += Sheet.Sheet.GetRow(r)?.HeightInPoints ?? Sheet.Sheet.DefaultRowHeightInPoints; return h; }
        }

        /// <summary>The formula in R1C1 notation (relative references as R[n]C[m]).</summary>
        public dynamic FormulaR1C1
        {
            get { var f = System.Convert.ToString(Formula); return f.StartsWith("=") ? R1C1.ToR1C1(f, R1, C1) : f; }
            set
            {
                if (value is Array) { Formula = value; return; }
                string text = System.Convert.ToString(value);
                if (!text.StartsWith("=")) { Formula = value; return; }
                for (int r = R1; r <= R2; r++)
                    for (int c = C1; c <= C2; c++)
                        new Range(Sheet, r, c, r, c).Formula = R1C1.ToA1(text, r, c);
            }
        }

        /// <summary>Draws a border around the range.</summary>
        public dynamic BorderAround(object LineStyle = null, XlBorderWeight Weight = XlBorderWeight.xlThin, XlColorIndex ColorIndex = XlColorIndex.xlColorIndexAutomatic, object Color = null)
        {
            // Color and ColorIndex are ignored here.
            object style = LineStyle ?? XlLineStyle.xlContinuous;
            new Range(Sheet, R1, C1, R1, C2).Borders[XlBordersIndex.xlEdgeTop].LineStyle = style;
            new Range(Sheet, R2, C1, R2, C2).Borders[XlBordersIndex.xlEdgeBottom].LineStyle = style;
            new Range(Sheet, R1, C1, R2, C1).Borders[XlBordersIndex.xlEdgeLeft].LineStyle = style;
            new Range(Sheet, R1, C2, R2, C2).Borders[XlBordersIndex.xlEdgeRight].LineStyle = style;
            // The weight step runs over the whole range, so it can add edges to inner cells, where
            // Excel draws only the outline.
            if (System.Convert.ToInt32(style) != (int)XlLineStyle.xlLineStyleNone)
                foreach (var b in new[] { XlBordersIndex.xlEdgeTop, XlBordersIndex.xlEdgeBottom, XlBordersIndex.xlEdgeLeft, XlBordersIndex.xlEdgeRight })
                    Borders[b].Weight = Weight;
            return true;
        }

        /// <summary>Groups the rows (or columns) of the range into an outline level.</summary>
        public dynamic Group(object Start = null, object End = null, object By = null, object Periods = null)
        {
            // Start, End, By and Periods are ignored; any range that is not a column range groups
            // its rows.
            if (_kind == RangeKind.Columns) Sheet.Sheet.GroupColumn(C1, C2); else Sheet.Sheet.GroupRow(R1, R2);
            return true;
        }

        /// <summary>Removes the outline grouping of the range's rows and columns.</summary>
        public void ClearOutline()
        {
            for (int i = 0; i < 8; i++)
            {
                try { Sheet.Sheet.UngroupRow(R1, Math.Min(R2, Math.Max(R1, Sheet.Sheet.LastRowNum))); } catch (Exception) { }
                if (_kind == RangeKind.Columns) try { Sheet.Sheet.UngroupColumn(C1, Math.Min(C2, C1 + 500)); } catch (Exception) { }
            }
        }
        public Interior Interior => new Interior(this);
        public Borders Borders => new Borders(this);
        public FormatConditions FormatConditions => new FormatConditions(this);
        /// <summary>
        /// The style name lives only on this Range object and never reaches the cells, so another
        /// Range of the same cells reads Normal.
        /// </summary>
        private string _style = "Normal";
        /// <summary>The range's named style: read as the workbook's Style object, set by a name or a Style.</summary>
        public dynamic Style { get => Sheet.Workbook.Styles[_style]; set => _style = value is Style s ? s.Name : System.Convert.ToString(value); }

        public dynamic ColumnWidth
        {
            get => Sheet.Sheet.GetColumnWidth(C1) / 256.0;
            set { double w = System.Convert.ToDouble(value); for (int c = C1; c <= Math.Min(C2, C1 + 500); c++) Sheet.Sheet.SetColumnWidth(c, (int)Math.Round(w * 256)); }
        }

        public dynamic RowHeight
        {
            get => (double)(Sheet.Sheet.GetRow(R1)?.HeightInPoints ?? Sheet.Sheet.DefaultRowHeightInPoints);
            set { float h = (float)System.Convert.ToDouble(value); for (int r = R1; r <= Math.Min(R2, R1 + 5000); r++) (Sheet.Sheet.GetRow(r) ?? Sheet.Sheet.CreateRow(r)).HeightInPoints = h; }
        }

        public dynamic Hidden
        {
            get => _kind == RangeKind.Columns ? Sheet.Sheet.IsColumnHidden(C1) : (Sheet.Sheet.GetRow(R1)?.ZeroHeight ?? false);
            set
            {
                bool h = System.Convert.ToBoolean(value);
                if (_kind == RangeKind.Columns) for (int c = C1; c <= Math.Min(C2, C1 + 500); c++) Sheet.Sheet.SetColumnHidden(c, h);
                else for (int r = R1; r <= Math.Min(R2, R1 + 5000); r++) (Sheet.Sheet.GetRow(r) ?? Sheet.Sheet.CreateRow(r)).ZeroHeight = h;
            }
        }

        public dynamic MergeCells
        {
            get { for (int i = 0; i < Sheet.Sheet.NumMergedRegions; i++) if (Sheet.Sheet.GetMergedRegion(i).IsInRange(R1, C1)) return true; return false; }
            set { if (System.Convert.ToBoolean(value)) Merge(); else UnMerge(); }
        }

        public void Merge(object Across = null)
        {
            // Across is ignored: the whole rectangle becomes one merged area, where Excel merges
            // each row on its own when Across is true.
            if (R1 != R2 || C1 != C2) Sheet.Sheet.AddMergedRegion(new CellRangeAddress(R1, R2, C1, C2));
        }

        public void UnMerge()
        {
            for (int i = Sheet.Sheet.NumMergedRegions - 1; i >= 0; i--)
            {
                var m = Sheet.Sheet.GetMergedRegion(i);
                if (m.FirstRow <= R2 && m.LastRow >= R1 && m.FirstColumn <= C2 && m.LastColumn >= C1) Sheet.Sheet.RemoveMergedRegion(i);
            }
        }

        // ---- actions ----

        public object Select() { Sheet.SelectedRange = this; Sheet.Activate(); return true; }
        public object Activate() => Select();
        /// <summary>
        /// Only column widths are fitted, capped at 201 columns, even on a row range, where Excel
        /// fits row heights.
        /// </summary>
        public void AutoFit() { for (int c = C1; c <= Math.Min(C2, C1 + 200); c++) Sheet.Sheet.AutoSizeColumn(c); }
        public void Calculate() => Sheet.Calculate();

        public object ClearContents() { foreach (var cell in new List<ICell>(ExistingCells())) cell.SetBlank(); return true; }
        public object Clear()
        {
            foreach (var cell in new List<ICell>(ExistingCells())) { cell.SetBlank(); cell.CellStyle = Sheet.Workbook.Book.GetCellStyleAt(0); }
            UnMerge();
            return true;
        }
        public object ClearFormats() { foreach (var cell in ExistingCells()) cell.CellStyle = Sheet.Workbook.Book.GetCellStyleAt(0); return true; }

        /// <summary>Deletes whole rows (or columns of a column range) and moves the next ones up (left).</summary>
        public object Delete(object Shift = null)
        {
            // Shift is ignored: a non-column range always deletes its whole rows and a column
            // range whole columns (or is only cleared when nothing lies to its right), unlike
            // Excel, which can shift just the cells.
            if (_kind == RangeKind.Columns)
            {
                int n = C2 - C1 + 1, last = 0;
                foreach (IRow row in Sheet.Sheet) last = Math.Max(last, row.LastCellNum);
                if (C2 + 1 < last) Sheet.ShiftColumns(C2 + 1, last, -n);
                else ClearContents();
                return true;
            }
            int count = R2 - R1 + 1;
            for (int r = R1; r <= R2; r++) { var row = Sheet.Sheet.GetRow(r); if (row != null) Sheet.Sheet.RemoveRow(row); }
            if (R2 + 1 <= Sheet.Sheet.LastRowNum) Sheet.Sheet.ShiftRows(R2 + 1, Sheet.Sheet.LastRowNum, -count);
            return true;
        }

        /// <summary>Inserts as many blank rows (or columns of a column range) before this range.</summary>
        public object Insert(object Shift = null, object CopyOrigin = null)
        {
            // Shift and CopyOrigin are ignored; whole rows or columns are always inserted.
            if (_kind == RangeKind.Columns)
            {
                int last = 0;
                foreach (IRow row in Sheet.Sheet) last = Math.Max(last, row.LastCellNum);
                if (C1 < last) Sheet.ShiftColumns(C1, last, C2 - C1 + 1);
                return true;
            }
            if (R1 <= Sheet.Sheet.LastRowNum) Sheet.Sheet.ShiftRows(R1, Sheet.Sheet.LastRowNum, R2 - R1 + 1);
            return true;
        }

        /// <summary>Copies values, formulas and styles to the destination range (top-left anchored).</summary>
        public object Copy(object Destination = null)
        {
            if (Destination is Range dest)
            {
                for (int r = R1; r <= R2; r++)
                    for (int c = C1; c <= C2; c++)
                    {
                        var src = GetCell(r, c, false);
                        var target = dest.GetCell(dest.R1 + r - R1, dest.C1 + c - C1, true);
                        if (src == null) { target.SetBlank(); continue; }
                        // Formulas are copied as they stand, without Excel's shift of relative
                        // references, and styles only within the same workbook.
                        CopyCell(src, target, true, true);
                    }
            }
            else Clipboard = this;
            return true;
        }

        /// <summary>
        /// Copy without a destination keeps the range here rather than on the system clipboard, and
        /// only PasteSpecial reads it.
        /// </summary>
        internal static Range Clipboard;

        private static void CopyCell(ICell src, ICell target, bool values, bool formats)
        {
            if (formats && src.Sheet.Workbook == target.Sheet.Workbook) target.CellStyle = src.CellStyle;
            if (!values) return;
            switch (src.CellType)
            {
                case CellType.Numeric: target.SetCellValue(src.NumericCellValue); break;
                case CellType.String: target.SetCellValue(src.StringCellValue); break;
                case CellType.Boolean: target.SetCellValue(src.BooleanCellValue); break;
                case CellType.Formula: target.SetCellFormula(src.CellFormula); break;
                default: target.SetBlank(); break;
            }
        }

        /// <summary>Pastes the last copied range here: all, values only, formats only or column widths.</summary>
        public object PasteSpecial(XlPasteType Paste = XlPasteType.xlPasteAll, XlPasteSpecialOperation Operation = XlPasteSpecialOperation.xlPasteSpecialOperationNone, object SkipBlanks = null, object Transpose = null)
        {
            var src = Clipboard;
            if (src == null) return false;
            if (Paste == XlPasteType.xlPasteColumnWidths)
            {
                for (int c = src.C1; c <= Math.Min(src.C2, src.C1 + 500); c++) Sheet.Sheet.SetColumnWidth(C1 + c - src.C1, src.Sheet.Sheet.GetColumnWidth(c));
                return true;
            }
            // Operation, SkipBlanks and Transpose are ignored, and a source cell that does not
            // exist leaves its target as it was.
            bool values = Paste != XlPasteType.xlPasteFormats, formats = Paste != XlPasteType.xlPasteValues;
            for (int r = src.R1; r <= src.R2 && r <= src.R1 + 5000; r++)
                for (int c = src.C1; c <= src.C2 && c <= src.C1 + 500; c++)
                {
                    var from = src.GetCell(r, c, false);
                    if (from == null) continue;
                    CopyCell(from, GetCell(R1 + r - src.R1, C1 + c - src.C1, true), values, formats);
                }
            return true;
        }

        /// <summary>First cell whose text (or formula) equals or contains the text searched, after the cell given.</summary>
        public Range Find(object What, object After = null, object LookIn = null, object LookAt = null, object SearchOrder = null,
            XlSearchDirection SearchDirection = XlSearchDirection.xlNext, object MatchCase = null, object MatchByte = null, object SearchFormat = null)
        {
            string what = System.Convert.ToString(What);
            bool whole = LookAt != null && System.Convert.ToInt32(LookAt) == (int)XlLookAt.xlWhole;
            bool matchCase = MatchCase != null && System.Convert.ToBoolean(MatchCase);
            bool formulas = LookIn != null && System.Convert.ToInt32(LookIn) == (int)XlFindLookIn.xlFormulas;
            var start = After as Range;
            Range first = null;
            foreach (var cell in ExistingCells())
            {
                var here = new Range(Sheet, cell.RowIndex, cell.ColumnIndex, cell.RowIndex, cell.ColumnIndex);
                string text = formulas ? System.Convert.ToString(here.Formula) : System.Convert.ToString(here.Text);
                bool hit = whole ? string.Equals(text, what, matchCase ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase)
                                 : text.IndexOf(what, matchCase ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase) >= 0;
                if (!hit) continue;
                if (first == null) first = here;
                // Without After the first match is returned at once, where Excel starts after the
                // top-left cell and searches it last; SearchOrder and SearchDirection are ignored,
                // always going row by row.
                if (start == null || cell.RowIndex > start.R1 || (cell.RowIndex == start.R1 && cell.ColumnIndex > start.C1)) return here;
            }
            return first;
        }
        /// <summary>
        /// _lastWhat starts empty and Find never sets it, so FindNext matches the first existing
        /// cell after After rather than repeating the last search as Excel does.
        /// </summary>
        public Range FindNext(object After = null) => Find(_lastWhat, After);
        private object _lastWhat = "";

        /// <summary>The last used cell (xlCellTypeLastCell) or the block of cells holding formulas / constants.</summary>
        public Range SpecialCells(XlCellType Type, object Value = null)
        {
            if (Type == XlCellType.xlCellTypeLastCell)
            {
                var used = Sheet.UsedRange;
                return new Range(Sheet, used.R2, used.C2, used.R2, used.C2);
            }
            Range found = null;
            foreach (var cell in ExistingCells())
            {
                bool isFormula = cell.CellType == CellType.Formula;
                // Any type other than formulas or constants takes every existing cell.
                bool wanted = Type == XlCellType.xlCellTypeFormulas ? isFormula : Type == XlCellType.xlCellTypeConstants ? !isFormula && cell.CellType != CellType.Blank : true;
                if (!wanted) continue;
                var here = new Range(Sheet, cell.RowIndex, cell.ColumnIndex, cell.RowIndex, cell.ColumnIndex);
                // Matches are joined into their bounding rectangle, so cells between them are
                // included, whereas Excel returns just the matching cells as several areas; Value
                // is ignored.
                found = found == null ? here : found.UnionWith(here);
            }
            if (found == null) throw new COMException("No cells were found.");
            return found;
        }

        public IEnumerator GetEnumerator()
        {
            switch (_kind)
            {
                case RangeKind.Rows: for (int r = R1; r <= R2; r++) yield return new Range(Sheet, r, C1, r, C2, RangeKind.Rows); break;
                case RangeKind.Columns: for (int c = C1; c <= C2; c++) yield return new Range(Sheet, R1, c, R2, c, RangeKind.Columns); break;
                default:
                    for (int r = R1; r <= R2; r++)
                        for (int c = C1; c <= C2; c++)
                            yield return new Range(Sheet, r, c, r, c);
                    break;
            }
        }
    }
}
