// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// Range structure: insert/delete, copy/cut, merge, sort, outline, row heights and column widths.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using NPOI.SS.UserModel;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear.Internal
{
    internal sealed partial class Range
    {
        public void Insert() => Insert(IsEntireColumns && !IsEntireRows ? InsertShiftDirection.Right : InsertShiftDirection.Down);

        public void Insert(InsertShiftDirection shift)
        {
            var a = A;
            if (a.IsEntireRows) Ws.MoveRows(a.Row1, a.RowCount);
            else if (a.IsEntireColumns) Ws.MoveColumns(a.Col1, a.ColumnCount);
            else if (shift == InsertShiftDirection.Right) Ws.MoveBlock(a, false, a.ColumnCount);
            else Ws.MoveBlock(a, true, a.RowCount);
        }

        public void Delete() => Delete(IsEntireColumns && !IsEntireRows ? DeleteShiftDirection.Left : DeleteShiftDirection.Up);

        public void Delete(DeleteShiftDirection shift)
        {
            // Later areas first, so that earlier positions stay valid.
            foreach (var a in AreaList.OrderByDescending(x => shift == DeleteShiftDirection.Left ? x.Col1 : x.Row1))
            {
                if (a.IsEntireRows) Ws.MoveRows(a.Row1, -a.RowCount);
                else if (a.IsEntireColumns) Ws.MoveColumns(a.Col1, -a.ColumnCount);
                else if (shift == DeleteShiftDirection.Left) Ws.MoveBlock(a, false, -a.ColumnCount);
                else Ws.MoveBlock(a, true, -a.RowCount);
            }
        }

        /// <summary>The source area cut down to the part of the sheet that holds anything.</summary>
        Area CopyArea()
        {
            var a = A;
            a.Row2 = Math.Min(a.Row2, Math.Max(a.Row1, Ws.Sheet.LastRowNum));
            a.Col2 = Math.Min(a.Col2, Math.Max(a.Col1, Ws.LastUsedColumn()));
            return a;
        }

        public void Copy(IRange destination) => Copy(destination, PasteType.All);

        public void Copy(IRange destination, PasteType pasteType, PasteOperation pasteOperation = PasteOperation.None, bool skipBlanks = false, bool transpose = false)
        {
            var dest = destination as Range;
            if (dest == null) { Clipboard.Set(this); return; }
            var src = CopyArea();
            var cells = CellCopy.TakeArea(Ws, src);
            int rows = transpose ? A.ColumnCount : A.RowCount, cols = transpose ? A.RowCount : A.ColumnCount;
            var d = dest.A;
            // A larger destination that is a whole multiple of the source is filled by repeating the source.
            int repeatRows = d.RowCount >= rows && d.RowCount % rows == 0 ? d.RowCount / rows : 1;
            int repeatCols = d.ColumnCount >= cols && d.ColumnCount % cols == 0 ? d.ColumnCount / cols : 1;
            if (pasteType == PasteType.ColumnWidths)
            {
                for (int c = 0; c < cols * repeatCols; c++)
                    dest.Ws.Sheet.SetColumnWidth(d.Col1 + c, Ws.Sheet.GetColumnWidth(A.Col1 + c % cols));
                return;
            }
            // The whole destination takes the contents: its cells past the part of the source that holds anything become blank.
            if (!skipBlanks && pasteOperation == PasteOperation.None && CellCopy.Has(pasteType, true, false))
                new Range(dest.Ws, new Area(d.Row1, d.Col1, Math.Min(Ref.MaxRow, d.Row1 + rows * repeatRows - 1), Math.Min(Ref.MaxColumn, d.Col1 + cols * repeatCols - 1))).ClearContents();
            for (int rr = 0; rr < repeatRows; rr++)
                for (int cc = 0; cc < repeatCols; cc++)
                    foreach (var s in cells)
                    {
                        int r = s.Row - A.Row1, c = s.Col - A.Col1;
                        if (transpose) { int t = r; r = c; c = t; }
                        int tr = d.Row1 + rr * rows + r, tc = d.Col1 + cc * cols + c;
                        if (tr > Ref.MaxRow || tc > Ref.MaxColumn) continue;
                        CellCopy.Paste(s, Ws, dest.Ws, tr, tc, pasteType, pasteOperation, skipBlanks);
                    }
            if (pasteType == PasteType.All || pasteType == PasteType.AllUsingSourceTheme || pasteType == PasteType.Formats)
            {
                foreach (var m in Ws.MergedAreas().Where(m => src.Contains(m.Row1, m.Col1)).ToList())
                    for (int rr = 0; rr < repeatRows; rr++)
                        for (int cc = 0; cc < repeatCols; cc++)
                        {
                            int r1 = d.Row1 + rr * rows + (m.Row1 - A.Row1), c1 = d.Col1 + cc * cols + (m.Col1 - A.Col1);
                            new Range(dest.Ws, new Area(r1, c1, r1 + m.RowCount - 1, c1 + m.ColumnCount - 1)).Merge();
                        }
            }
        }

        public void Cut(IRange destination)
        {
            if (destination == null) { Clipboard.Set(this, true); return; }
            Copy(destination, PasteType.All);
            var dest = (Range)destination;
            var moved = new Range(dest.Ws, new Area(dest.Row, dest.Column, dest.Row + RowCount - 1, dest.Column + ColumnCount - 1));
            var left = Subtract(moved) as Range;
            if (dest.Ws != Ws) left = this;
            left?.Clear();
        }

        public bool MergeCells
        {
            get => Ws.MergedAt(A.Row1, A.Col1).HasValue;
            set { if (value) Merge(); else UnMerge(); }
        }

        public void Merge() => Merge(false);

        public void Merge(bool across)
        {
            foreach (var a in AreaList)
            {
                if (across)
                    for (int r = a.Row1; r <= a.Row2; r++) Ws.AddMerged(new Area(r, a.Col1, r, a.Col2));
                else Ws.AddMerged(a);
            }
            Book.Touch();
        }

        public void UnMerge() { Ws.RemoveMergedIn(this); Book.Touch(); }

        public void Sort(SortOrientation orientation, bool matchCase, params SortKey[] keys)
        {
            var a = CopyArea();
            bool byRows = orientation != SortOrientation.Columns;
            int count = byRows ? a.RowCount : a.ColumnCount;
            var lines = new List<List<CellSnapshot>>();
            for (int i = 0; i < count; i++)
                lines.Add(CellCopy.TakeArea(Ws, byRows ? new Area(a.Row1 + i, a.Col1, a.Row1 + i, a.Col2) : new Area(a.Row1, a.Col1 + i, a.Row2, a.Col1 + i)));
            var comparer = new SortComparer(keys ?? new SortKey[0], matchCase, byRows ? a.Col1 - A.Col1 : a.Row1 - A.Row1);
            var order = Enumerable.Range(0, count).ToList();
            // Stable: equal keys keep their order.
            order = order.OrderBy(i => i, Comparer<int>.Create((x, y) => { int r = comparer.Compare(lines[x], lines[y]); return r != 0 ? r : x.CompareTo(y); })).ToList();
            for (int i = 0; i < count; i++)
            {
                var line = lines[order[i]];
                foreach (var s in line)
                {
                    int r = byRows ? a.Row1 + i : s.Row, c = byRows ? s.Col : a.Col1 + i;
                    CellCopy.Paste(s, Ws, Ws, r, c, PasteType.All, PasteOperation.None, false);
                }
            }
        }

        sealed class SortComparer : IComparer<List<CellSnapshot>>
        {
            readonly SortKey[] keys; readonly bool matchCase; readonly int shift;
            public SortComparer(SortKey[] keys, bool matchCase, int shift) { this.keys = keys; this.matchCase = matchCase; this.shift = shift; }

            static int Rank(object v) => v is double ? 0 : v is string ? 1 : v is bool ? 2 : v is ValueError ? 3 : 4;

            public int Compare(List<CellSnapshot> x, List<CellSnapshot> y)
            {
                foreach (var key in keys)
                {
                    int i = key.Key - shift;
                    object vx = i >= 0 && i < x.Count ? Norm(x[i], key.DataOption) : null;
                    object vy = i >= 0 && i < y.Count ? Norm(y[i], key.DataOption) : null;
                    int rx = Rank(vx), ry = Rank(vy);
                    if (rx == 4 || ry == 4) { if (rx != ry) return rx == 4 ? 1 : -1; continue; }   // blanks always last
                    int c = rx != ry ? rx.CompareTo(ry)
                        : vx is double dx ? dx.CompareTo((double)vy)
                        : vx is string sx ? string.Compare(sx, (string)vy, matchCase ? StringComparison.CurrentCulture : StringComparison.CurrentCultureIgnoreCase)
                        : vx is bool bx ? bx.CompareTo((bool)vy) : 0;
                    if (c != 0) return key.Order == SortOrder.Descending ? -c : c;
                }
                return 0;
            }

            static object Norm(CellSnapshot s, SortDataOption option)
            {
                object v = s.Value;
                if (v is string text)
                {
                    if (text.Length == 0) return null;
                    if (option == SortDataOption.TextAsNumbers && double.TryParse(text, NumberStyles.Float, CultureInfo.CurrentCulture, out double n)) return n;
                }
                if (v is byte) return ValueError.Value;
                return v;
            }
        }

        public void Group()
        {
            foreach (var a in AreaList)
            {
                if (a.IsEntireColumns && !a.IsEntireRows) Ws.Sheet.GroupColumn(a.Col1, a.Col2);
                else Ws.Sheet.GroupRow(a.Row1, a.Row2);
            }
        }

        public void Ungroup()
        {
            foreach (var a in AreaList)
            {
                if (a.IsEntireColumns && !a.IsEntireRows) Ws.Sheet.UngroupColumn(a.Col1, a.Col2);
                else Ws.Sheet.UngroupRow(a.Row1, a.Row2);
            }
        }

        public void ClearOutline()
        {
            var a = CopyArea();
            for (int level = 0; level < 8; level++)
            {
                if (IsEntireColumns && !IsEntireRows) Ws.Sheet.UngroupColumn(a.Col1, a.Col2);
                else Ws.Sheet.UngroupRow(a.Row1, a.Row2);
            }
        }

        public int OutlineLevel
        {
            get => IsEntireColumns && !IsEntireRows ? Ws.Sheet.GetColumnOutlineLevel(A.Col1) : (Ws.Sheet.GetRow(A.Row1)?.OutlineLevel ?? 0);
            set
            {
                int current = OutlineLevel;
                for (int i = current; i < value; i++) Group();
                for (int i = value; i < current; i++) Ungroup();
            }
        }

        public bool ShowDetail
        {
            get => !Hidden;
            set
            {
                if (IsEntireColumns && !IsEntireRows) Ws.Sheet.SetColumnGroupCollapsed(A.Col1, !value);
                else Ws.Sheet.SetRowGroupCollapsed(A.Row1, !value);
            }
        }

        public void AutoFilter()
        {
            var a = CopyArea();
            Ws.Sheet.SetAutoFilter(new NPOI.SS.Util.CellRangeAddress(a.Row1, a.Row2, a.Col1, a.Col2));
        }

        public double RowHeight
        {
            get => Ws.RowHeight(A.Row1);
            set
            {
                if (IsEntireColumns) { Ws.Sheet.DefaultRowHeightInPoints = (float)value; foreach (IRow row in Ws.Sheet) row.HeightInPoints = (float)value; return; }
                foreach (var a in AreaList)
                    for (int r = a.Row1; r <= a.Row2; r++) (Ws.Sheet.GetRow(r) ?? Ws.Sheet.CreateRow(r)).HeightInPoints = (float)value;
                Book.Touch();
            }
        }

        public double ColumnWidth
        {
            get => Ws.ColumnWidth(A.Col1);
            set
            {
                // On a range of entire rows, only the sheet's default width is set. Columns that
                // already carry their own width keep it, and Book.Touch is not called, whereas
                // SpreadsheetGear sets the width of every column in the range.
                if (IsEntireRows) { Ws.Sheet.DefaultColumnWidth = value; return; }
                foreach (var a in AreaList)
                    for (int c = a.Col1; c <= a.Col2; c++) Ws.Sheet.SetColumnWidth(c, Math.Max(0, Math.Min(255, value)) * 256);
                Book.Touch();
            }
        }

        /// <summary>
        /// The sum stops after the first row plus 100000, so for a taller range the result is
        /// smaller than the true height that SpreadsheetGear gives. Width, Top and Left have no
        /// such cap.
        /// </summary>
        public double Height { get { double h = 0; for (int r = A.Row1; r <= Math.Min(A.Row2, A.Row1 + 100000); r++) h += Ws.RowHeightShown(r); return h; } }
        public double Width { get { double w = 0; for (int c = A.Col1; c <= A.Col2; c++) w += Ws.ColumnWidthInPoints(c); return w; } }
        public double Top { get { double h = 0; for (int r = 0; r < A.Row1; r++) h += Ws.RowHeightShown(r); return h; } }
        public double Left { get { double w = 0; for (int c = 0; c < A.Col1; c++) w += Ws.ColumnWidthInPoints(c); return w; } }

        public bool Hidden
        {
            get => IsEntireColumns && !IsEntireRows ? Ws.ColumnHidden(A.Col1) : Ws.RowHidden(A.Row1);
            set
            {
                foreach (var a in AreaList)
                {
                    if (a.IsEntireColumns && !a.IsEntireRows)
                        for (int c = a.Col1; c <= a.Col2; c++) Ws.Sheet.SetColumnHidden(c, value);
                    else
                        Ws.SetRowsHidden(a.Row1, a.Row2, value);
                }
                Book.Touch();
            }
        }

        public void AutoFit()
        {
            if (Kind == RangeKind.Columns || (IsEntireColumns && !IsEntireRows))
            {
                foreach (var a in AreaList) for (int c = a.Col1; c <= a.Col2; c++) Ws.AutoFitColumn(c);
            }
            else
            {
                var a = CopyArea();
                for (int r = a.Row1; r <= a.Row2; r++) Ws.AutoFitRow(r);
            }
        }
    }
}
