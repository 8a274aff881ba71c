// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// Range contents: values, formulas, text, number formats, clearing, find/replace, goal seek, data tables.
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using NPOI.SS.UserModel;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear.Internal
{
    internal sealed partial class Range
    {
        bool IsSingleCell => AreaList.Length == 1 && A.Row1 == A.Row2 && A.Col1 == A.Col2;

        /// <summary>The existing NPOI cells inside the areas (no cell is created).</summary>
        internal IEnumerable<ICell> ExistingCells()
        {
            foreach (var a in AreaList)
            {
                int last = Math.Min(a.Row2, Ws.Sheet.LastRowNum);
                for (int r = a.Row1; r <= last; r++)
                {
                    var row = Ws.Sheet.GetRow(r);
                    if (row == null) continue;
                    foreach (var cell in row.Cells.ToArray())
                        if (cell.ColumnIndex >= a.Col1 && cell.ColumnIndex <= a.Col2) yield return cell;
                }
            }
        }

        /// <summary>The first area cut down to the used part of the sheet when it is very large.</summary>
        Area ValueArea()
        {
            var a = A;
            if ((long)a.RowCount * a.ColumnCount > 1000000)
            {
                a.Row2 = Math.Min(a.Row2, Math.Max(a.Row1, Ws.Sheet.LastRowNum));
                a.Col2 = Math.Min(a.Col2, Math.Max(a.Col1, Ws.LastUsedColumn()));
            }
            return a;
        }

        public object Value
        {
            get
            {
                if (IsSingleCell) return CellAccess.GetValue(Ws, A.Row1, A.Col1);
                var a = ValueArea();
                var values = new object[a.RowCount, a.ColumnCount];
                for (int r = 0; r < a.RowCount; r++)
                    for (int c = 0; c < a.ColumnCount; c++)
                        values[r, c] = CellAccess.GetValue(Ws, a.Row1 + r, a.Col1 + c);
                return values;
            }
            set
            {
                if (value is Array array && !(value is byte[]))
                {
                    if (array.Rank == 2)
                    {
                        int lr = array.GetLowerBound(0), lc = array.GetLowerBound(1);
                        int rows = Math.Min(A.RowCount, array.GetLength(0)), cols = Math.Min(A.ColumnCount, array.GetLength(1));
                        for (int r = 0; r < rows; r++)
                            for (int c = 0; c < cols; c++)
                                CellAccess.SetValue(Ws, A.Row1 + r, A.Col1 + c, array.GetValue(lr + r, lc + c));
                    }
                    else
                    {
                        int l = array.GetLowerBound(0), n = Math.Min(A.ColumnCount, array.Length);
                        for (int c = 0; c < n; c++) CellAccess.SetValue(Ws, A.Row1, A.Col1 + c, array.GetValue(l + c));
                    }
                    return;
                }
                if (value == null || value is DBNull) { ClearContents(); return; }
                // A text is taken as typed: a number, logical or error it reads as becomes one (a leading apostrophe keeps it text).
                foreach (var (r, c) in Positions()) { if (value is string s) CellAccess.SetEntry(Ws, r, c, s, Ws.Owner.Set.Culture); else CellAccess.SetValue(Ws, r, c, value); }
            }
        }

        public object Value2 { get => Value; set => Value = value; }

        public string Formula
        {
            get => CellAccess.GetFormula(CellAccess.GetCell(Ws, A.Row1, A.Col1), Book);
            set
            {
                string text = value ?? "";
                bool isFormula = text.Length > 1 && text[0] == '=';
                foreach (var (r, c) in Positions())
                {
                    string one = isFormula ? "=" + FormulaText.Shift(text.Substring(1), r - A.Row1, c - A.Col1) : text;
                    CellAccess.SetFormulaText(Ws, r, c, one);
                }
            }
        }

        public string FormulaLocal { get => Formula; set => Formula = value; }

        public string FormulaArray
        {
            get => Formula;
            set
            {
                string f = (value ?? "").TrimStart('=');
                Ws.Sheet.SetArrayFormula(f, new NPOI.SS.Util.CellRangeAddress(A.Row1, A.Row2, A.Col1, A.Col2));
                Book.Changed();
            }
        }

        public string FormulaR1C1
        {
            get
            {
                var f = Formula;
                return f.StartsWith("=") ? "=" + FormulaText.ToR1C1(f.Substring(1), A.Row1, A.Col1) : f;
            }
            set
            {
                string text = value ?? "";
                foreach (var (r, c) in Positions())
                    CellAccess.SetFormulaText(Ws, r, c, text.StartsWith("=") && text.Length > 1 ? "=" + FormulaText.FromR1C1(text.Substring(1), r, c) : text);
            }
        }

        public string Text => CellAccess.GetText(Ws, A.Row1, A.Col1);

        public ValueType ValueType
        {
            get
            {
                var v = CellAccess.GetValue(Ws, A.Row1, A.Col1);
                switch (v)
                {
                    case null: return ValueType.Empty;
                    case double _: return ValueType.Number;
                    case string _: return ValueType.Text;
                    case bool _: return ValueType.Logical;
                    default: return ValueType.Error;
                }
            }
        }

        public bool HasFormula
        {
            get
            {
                foreach (var cell in ExistingCells()) if (cell.CellType == CellType.Formula) return true;
                return false;
            }
        }

        /// <summary>True when the cells of the range all have formulas or all have none.</summary>
        public bool HasFormulaDefined
        {
            get
            {
                bool? first = null;
                foreach (var (r, c) in CellCount <= 100000 ? Positions() : ExistingCells().Select(x => (x.RowIndex, x.ColumnIndex)))
                {
                    bool f = CellAccess.GetCell(Ws, r, c)?.CellType == CellType.Formula;
                    if (first == null) first = f; else if (first != f) return false;
                }
                return true;
            }
        }

        public void Clear()
        {
            foreach (var cell in ExistingCells().ToList()) cell.Row.RemoveCell(cell);
            foreach (var a in AreaList) Ws.ClearRowColumnStyles(a);
            Ws.RemoveMergedIn(this);
            Book.Changed();
        }

        public void ClearContents()
        {
            foreach (var cell in ExistingCells())
            {
                if (cell.IsPartOfArrayFormulaGroup) { try { Ws.Sheet.RemoveArrayFormula(cell); } catch (Exception) { } }
                if (cell.CellType != CellType.Blank) cell.SetBlank();
            }
            Book.Changed();
        }

        public void ClearFormats()
        {
            var plain = Book.Book.GetCellStyleAt(0);
            foreach (var cell in ExistingCells()) cell.CellStyle = plain;
            foreach (var a in AreaList) Ws.ClearRowColumnStyles(a);
        }

        public void ClearComments()
        {
            foreach (var cell in ExistingCells()) if (cell.CellComment != null) cell.RemoveCellComment();
        }

        public void Calculate()
        {
            foreach (var cell in ExistingCells()) if (cell.CellType == CellType.Formula) CellAccess.EvaluateInto(Book, cell);
        }

        public bool GoalSeek(double goal, IRange changingCell)
        {
            var changing = (Range)changingCell;
            double f(double x)
            {
                CellAccess.SetValue(changing.Ws, changing.Row, changing.Column, x);
                var v = CellAccess.GetValue(Ws, A.Row1, A.Col1);
                return v is double d ? d - goal : double.NaN;
            }
            double x0 = CellAccess.GetValue(changing.Ws, changing.Row, changing.Column) is double start ? start : 0;
            double x1 = x0 == 0 ? 1 : x0 * 1.01;
            double f0 = f(x0), f1 = f(x1);
            for (int i = 0; i < 100 && !double.IsNaN(f0) && !double.IsNaN(f1); i++)
            {
                if (Math.Abs(f1) < 1e-9) return true;
                if (f1 == f0) break;
                double x2 = x1 - f1 * (x1 - x0) / (f1 - f0);
                x0 = x1; f0 = f1; x1 = x2; f1 = f(x1);
            }
            return !double.IsNaN(f1) && Math.Abs(f1) < 1e-6;
        }

        void FillFrom(int srcRow, int srcCol, int r, int c)
        {
            var src = CellAccess.GetCell(Ws, srcRow, srcCol);
            CellCopy.CopyCell(Ws, srcRow, srcCol, Ws, r, c, PasteType.All);
        }

        public void FillDown()
        {
            foreach (var a in AreaList)
                for (int r = a.Row1 + 1; r <= a.Row2; r++)
                    for (int c = a.Col1; c <= a.Col2; c++) FillFrom(a.Row1, c, r, c);
        }

        public void FillRight()
        {
            foreach (var a in AreaList)
                for (int c = a.Col1 + 1; c <= a.Col2; c++)
                    for (int r = a.Row1; r <= a.Row2; r++) FillFrom(r, a.Col1, r, c);
        }

        public bool Replace(string what, string replacement, LookAt lookAt = LookAt.Part, SearchOrder searchOrder = SearchOrder.ByRows, bool matchCase = false)
        {
            bool any = false;
            var comparison = matchCase ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
            foreach (var cell in ExistingCells().ToList())
            {
                string text = CellAccess.GetFormula(cell, Book);
                if (text.Length == 0) continue;
                string result;
                if (lookAt == LookAt.Whole) result = string.Equals(text, what, comparison) ? replacement : text;
                else result = ReplaceText(text, what, replacement, comparison);
                if (result == text) continue;
                CellAccess.SetFormulaText(Ws, cell.RowIndex, cell.ColumnIndex, result);
                any = true;
            }
            return any;
        }

        static string ReplaceText(string text, string what, string replacement, StringComparison comparison)
        {
            if (string.IsNullOrEmpty(what)) return text;
            var sb = new System.Text.StringBuilder();
            int i = 0;
            while (true)
            {
                int j = text.IndexOf(what, i, comparison);
                if (j < 0) { sb.Append(text, i, text.Length - i); break; }
                sb.Append(text, i, j - i).Append(replacement);
                i = j + what.Length;
            }
            return sb.ToString();
        }

        FindSettings lastFind;

        sealed class FindSettings
        {
            public object What; public FindLookIn LookIn; public LookAt LookAt; public SearchOrder Order; public bool MatchCase;
        }

        public IRange Find(object what, IRange after = null, FindLookIn lookIn = FindLookIn.Formulas, LookAt lookAt = LookAt.Part, SearchOrder searchOrder = SearchOrder.ByRows, SearchDirection searchDirection = SearchDirection.Next, bool matchCase = false)
        {
            lastFind = new FindSettings { What = what, LookIn = lookIn, LookAt = lookAt, Order = searchOrder, MatchCase = matchCase };
            return Search(lastFind, after as Range, searchDirection != SearchDirection.Previous);
        }

        public IRange FindNext(IRange after) => lastFind == null ? null : Search(lastFind, after as Range, true);
        public IRange FindPrevious(IRange after) => lastFind == null ? null : Search(lastFind, after as Range, false);

        IRange Search(FindSettings s, Range after, bool forward)
        {
            string what = Convert.ToString(s.What, CultureInfo.InvariantCulture) ?? "";
            var comparison = s.MatchCase ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
            var hits = new List<(int Row, int Col)>();
            foreach (var cell in ExistingCells())
            {
                string text = s.LookIn == FindLookIn.Formulas ? CellAccess.GetFormula(cell, Book) : CellAccess.GetText(Ws, cell.RowIndex, cell.ColumnIndex);
                bool hit = s.LookAt == LookAt.Whole ? string.Equals(text, what, comparison) : text.IndexOf(what, comparison) >= 0;
                if (hit) hits.Add((cell.RowIndex, cell.ColumnIndex));
            }
            if (hits.Count == 0) return null;
            Comparison<(int Row, int Col)> order = s.Order == SearchOrder.ByColumns
                ? (x, y) => x.Col != y.Col ? x.Col.CompareTo(y.Col) : x.Row.CompareTo(y.Row)
                : (Comparison<(int Row, int Col)>)((x, y) => x.Row != y.Row ? x.Row.CompareTo(y.Row) : x.Col.CompareTo(y.Col));
            hits.Sort(order);
            if (!forward) hits.Reverse();
            var start = after != null ? (after.Row, after.Column) : (forward ? (A.Row2, A.Col2) : (A.Row1, A.Col1));
            foreach (var h in hits)
            {
                int cmp = order(h, start);
                if (forward ? cmp > 0 : cmp < 0) return Cell(h.Row, h.Col);
            }
            return Cell(hits[0].Row, hits[0].Col);
        }

        public string NumberFormat
        {
            get => FormatModel.Read(Book, CellAccess.GetCell(Ws, A.Row1, A.Col1), Ws, A.Row1, A.Col1).NumberFormat;
            set => ApplyFormat(f => f.NumberFormat = string.IsNullOrEmpty(value) ? "General" : value);
        }

        public NumberFormatType NumberFormatType
        {
            get
            {
                string f = NumberFormat;
                if (f == "General") return NumberFormatType.General;
                if (f == "@") return NumberFormatType.Text;
                if (DateUtil.IsADateFormat(0, f))
                {
                    bool time = f.IndexOf('h') >= 0 || f.IndexOf('s') >= 0;
                    bool date = f.IndexOf('d') >= 0 || f.IndexOf('y') >= 0 || f.IndexOf('m') >= 0 && !time;
                    return date && time ? NumberFormatType.DateTime : time ? NumberFormatType.Time : NumberFormatType.Date;
                }
                if (f.Contains("%")) return NumberFormatType.Percent;
                if (f.Contains("E+") || f.Contains("E-")) return NumberFormatType.Scientific;
                if (f.Contains("?/")) return NumberFormatType.Fraction;
                if (f.IndexOfAny(new[] { '$', '€', '£', '¥' }) >= 0) return NumberFormatType.Currency;
                return NumberFormatType.Number;
            }
        }

        public void CopyFromDataTable(DataTable dataTable, Data.SetDataFlags flags)
        {
            int r = A.Row1;
            // The column names take the first row unless NoColumnHeaders; a range sized to the
            // table's rows exactly (021 ArticleWbkView) has no room for them and takes data only.
            bool singleCell = A.Row1 == A.Row2 && A.Col1 == A.Col2;
            bool headers = (flags & Data.SetDataFlags.NoColumnHeaders) == 0
                && (singleCell || A.Row2 - A.Row1 + 1 > dataTable.Rows.Count);
            if (headers)
            {
                for (int c = 0; c < dataTable.Columns.Count; c++) CellAccess.SetValue(Ws, r, A.Col1 + c, dataTable.Columns[c].ColumnName);
                r++;
            }
            bool convert = (flags & Data.SetDataFlags.NoDataConversions) == 0;
            foreach (DataRow row in dataTable.Rows)
            {
                for (int c = 0; c < dataTable.Columns.Count; c++)
                {
                    object v = row[c];
                    if (!convert && v != null && !(v is DBNull) && !(v is string)) v = Convert.ToString(v, CultureInfo.InvariantCulture);
                    if (v is string s && s.Length > 1 && s[0] == '=') { CellAccess.GetOrCreate(Ws, r, A.Col1 + c).SetCellValue(s); Book.Changed(); }
                    else CellAccess.SetValue(Ws, r, A.Col1 + c, v);
                }
                r++;
            }
        }

        public DataTable GetDataTable(Data.GetDataFlags flags)
        {
            var table = new DataTable(Ws.Name);
            var a = ValueArea();
            bool headers = (flags & Data.GetDataFlags.NoColumnHeaders) == 0;
            bool formatted = (flags & Data.GetDataFlags.FormattedText) != 0;
            for (int c = a.Col1; c <= a.Col2; c++)
            {
                string name = headers ? CellAccess.GetText(Ws, a.Row1, c) : "Column" + (c - a.Col1 + 1);
                if (string.IsNullOrEmpty(name)) name = "Column" + (c - a.Col1 + 1);
                string unique = name; int n = 1;
                while (table.Columns.Contains(unique)) unique = name + (++n);
                table.Columns.Add(unique, formatted ? typeof(string) : typeof(object));
            }
            for (int r = headers ? a.Row1 + 1 : a.Row1; r <= a.Row2; r++)
            {
                var row = table.NewRow();
                for (int c = a.Col1; c <= a.Col2; c++)
                {
                    object v = formatted ? CellAccess.GetText(Ws, r, c) : CellAccess.GetValue(Ws, r, c);
                    row[c - a.Col1] = v ?? DBNull.Value;
                }
                table.Rows.Add(row);
            }
            return table;
        }
    }
}
