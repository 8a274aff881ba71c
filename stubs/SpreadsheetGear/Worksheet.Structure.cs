// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// Moving cells for inserted/deleted rows, columns and blocks (formulas and names follow), merged areas, sizes.
using System;
using System.Collections.Generic;
using System.Linq;
using NPOI.SS.UserModel;
using NPOI.SS.Util;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear.Internal
{
    internal sealed partial class Worksheet
    {
        /// <summary>Style given to new cells where no row or column style applies (set by whole-sheet formatting).</summary>
        internal ICellStyle DefaultStyle;

        internal int LastUsedColumn()
        {
            int last = 0;
            foreach (IRow row in Sheet) if (row.LastCellNum > 0) last = Math.Max(last, row.LastCellNum - 1);
            return last;
        }

        /// <summary>True when a row has a height of its own (NPOI's xlsx rows do not answer HasCustomHeight).</summary>
        internal static bool HasOwnHeight(IRow row) => row.Height != row.Sheet.DefaultRowHeight;

        /// <summary>Rows from this one down that have no row of their own are hidden (rows hidden down to the last row of the
        /// sheet are kept as this mark, not as a million rows).</summary>
        internal int HiddenRowsFrom = int.MaxValue;

        internal bool RowHidden(int row) { var r = Sheet.GetRow(row); return r != null ? r.ZeroHeight : row >= HiddenRowsFrom; }

        /// <summary>Hides or shows rows; a range reaching the last row of the sheet is kept as a mark past the rows that exist.</summary>
        internal void SetRowsHidden(int row1, int row2, bool value)
        {
            int upTo = row2;
            if (row2 >= Ref.MaxRow)
            {
                upTo = Math.Min(row2, Sheet.LastRowNum);
                if (value) HiddenRowsFrom = Math.Min(HiddenRowsFrom, Math.Max(row1, upTo + 1));
                else if (row1 <= HiddenRowsFrom) HiddenRowsFrom = int.MaxValue;
            }
            else if (!value && row1 <= HiddenRowsFrom && row2 >= HiddenRowsFrom) HiddenRowsFrom = row2 + 1;
            for (int r = row1; r <= upTo; r++)
            {
                var row = Sheet.GetRow(r);
                if (row == null)
                {
                    if (value == (r >= HiddenRowsFrom)) continue;
                    row = Sheet.CreateRow(r);
                }
                row.ZeroHeight = value;
            }
        }
        internal bool ColumnHidden(int col) => Sheet.IsColumnHidden(col);
        internal double RowHeight(int row) => Sheet.GetRow(row)?.HeightInPoints ?? Sheet.DefaultRowHeightInPoints;
        internal double RowHeightShown(int row) => RowHidden(row) ? 0 : RowHeight(row);
        internal double ColumnWidth(int col) => Sheet.GetColumnWidth(col) / 256.0;
        internal double ColumnWidthInPoints(int col) => ColumnHidden(col) ? 0 : (ColumnWidth(col) * 7 + 5) * 0.75;

        internal void ClearRowColumnStyles(Area a)
        {
            if (a.IsEntireRows && a.IsEntireColumns) DefaultStyle = null;
            if (a.IsEntireRows)
                for (int r = a.Row1; r <= Math.Min(a.Row2, Sheet.LastRowNum); r++) { var row = Sheet.GetRow(r); if (row != null && row.RowStyle != null) row.RowStyle = Owner.Book.GetCellStyleAt(0); }
        }

        // ---- merged areas ----

        internal IEnumerable<Area> MergedAreas() => Sheet.MergedRegions.Select(m => new Area(m.FirstRow, m.FirstColumn, m.LastRow, m.LastColumn)).ToList();

        internal Area? MergedAt(int row, int col)
        {
            foreach (var m in Sheet.MergedRegions)
                if (m.IsInRange(row, col)) return new Area(m.FirstRow, m.FirstColumn, m.LastRow, m.LastColumn);
            return null;
        }

        internal void AddMerged(Area a)
        {
            if (a.RowCount == 1 && a.ColumnCount == 1) return;
            RemoveMerged(m => m.Row1 <= a.Row2 && m.Row2 >= a.Row1 && m.Col1 <= a.Col2 && m.Col2 >= a.Col1);
            Sheet.AddMergedRegionUnsafe(new CellRangeAddress(a.Row1, a.Row2, a.Col1, a.Col2));
        }

        internal void RemoveMergedIn(Range range) =>
            RemoveMerged(m => range.AreaList.Any(a => m.Row1 <= a.Row2 && m.Row2 >= a.Row1 && m.Col1 <= a.Col2 && m.Col2 >= a.Col1));

        void RemoveMerged(Func<Area, bool> test)
        {
            var regions = Sheet.MergedRegions;
            var remove = new List<int>();
            for (int i = 0; i < regions.Count; i++)
                if (test(new Area(regions[i].FirstRow, regions[i].FirstColumn, regions[i].LastRow, regions[i].LastColumn))) remove.Add(i);
            if (remove.Count > 0) Sheet.RemoveMergedRegions(remove);
        }

        /// <summary>Replaces every merged area by what the mapping makes of it (null drops it).</summary>
        void MapMerged(Func<Area, Area?> map)
        {
            var all = MergedAreas().ToList();
            if (all.Count == 0) return;
            Sheet.RemoveMergedRegions(Enumerable.Range(0, all.Count).ToList());
            foreach (var m in all)
            {
                var n = map(m);
                if (n.HasValue && (n.Value.RowCount > 1 || n.Value.ColumnCount > 1))
                    Sheet.AddMergedRegionUnsafe(new CellRangeAddress(n.Value.Row1, n.Value.Row2, n.Value.Col1, n.Value.Col2));
            }
        }

        static (int, int)? MoveSpan(int s1, int s2, int at, int count, int max)
        {
            if (count > 0)
            {
                if (s1 >= at) s1 += count;
                if (s2 >= at) s2 += count;
            }
            else
            {
                int d1 = at, d2 = at - count - 1;
                if (s1 >= d1 && s2 <= d2) return null;
                if (s1 > d2) s1 += count; else if (s1 >= d1) s1 = d1;
                if (s2 > d2) s2 += count; else if (s2 >= d1) s2 = d1 - 1;
            }
            if (s1 > max) return null;
            return (s1, Math.Min(s2, max));
        }

        // ---- formulas and names follow moved cells ----

        void AdjustFormulas(bool rows, int at, int count, int spanFrom, int spanTo)
        {
            string target = Name;
            foreach (var ws in Owner.SheetList)
                foreach (IRow row in ws.Sheet)
                    foreach (ICell cell in row.Cells)
                    {
                        if (cell.CellType != CellType.Formula) continue;
                        string f = cell.CellFormula;
                        string n = FormulaText.AdjustForMove(f, ws.Name, target, rows, at, count, spanFrom, spanTo);
                        if (n == f) continue;
                        try { cell.SetCellFormula(n); } catch (Exception) { cell.SetCellErrorValue((byte)ValueError.Ref); }
                    }
            foreach (var name in Owner.Book.GetAllNames().ToList())
            {
                string f = name.RefersToFormula;
                if (string.IsNullOrEmpty(f)) continue;
                string scope = name.SheetIndex >= 0 ? Owner.Book.GetSheetName(name.SheetIndex) : null;
                string n = FormulaText.AdjustForMove(f, scope, target, rows, at, count, spanFrom, spanTo);
                if (n != f) { try { name.RefersToFormula = n; } catch (Exception) { } }
            }
            Owner.Changed();
        }

        static void CopyRaw(ICell src, ICell dst)
        {
            dst.CellStyle = src.CellStyle;
            switch (src.CellType)
            {
                case CellType.Numeric: dst.SetCellValue(src.NumericCellValue); break;
                case CellType.String: dst.SetCellValue(src.StringCellValue); break;
                case CellType.Boolean: dst.SetCellValue(src.BooleanCellValue); break;
                case CellType.Error: dst.SetCellErrorValue(src.ErrorCellValue); break;
                case CellType.Formula:
                    try { dst.SetCellFormula(src.CellFormula); } catch (Exception) { dst.SetCellErrorValue((byte)ValueError.Ref); }
                    break;
                default: dst.SetBlank(); break;
            }
            if (src.CellComment != null)
            {
                string text = src.CellComment.String?.String;
                src.RemoveCellComment();
                if (text != null) Comments.Add(dst.Sheet, dst, text, null);
            }
        }

        void MoveRow(int from, int to)
        {
            var existing = Sheet.GetRow(to);
            if (existing != null) Sheet.RemoveRow(existing);
            var src = Sheet.GetRow(from);
            if (src == null || to > Ref.MaxRow) { if (src != null && to > Ref.MaxRow) Sheet.RemoveRow(src); return; }
            var dst = Sheet.CreateRow(to);
            if (HasOwnHeight(src)) dst.Height = src.Height;
            dst.ZeroHeight = src.ZeroHeight;
            if (src.RowStyle != null) dst.RowStyle = src.RowStyle;
            foreach (var cell in src.Cells.ToArray()) CopyRaw(cell, dst.CreateCell(cell.ColumnIndex));
            Sheet.RemoveRow(src);
        }

        /// <summary>
        /// Removes the rows from..to. NPOI's RemoveRow counts the sheet's rows each time (a block of 65,000 inserted rows took
        /// 40 s), so the rows of an .xlsx sheet that hold no value, formula or comment leave NPOI's row lists in one pass.
        /// </summary>
        void RemoveRows(int from, int to)
        {
            var xs = Sheet as NPOI.XSSF.UserModel.XSSFSheet;
            var plain = new HashSet<int>();
            for (int r = from; r <= to; r++)
            {
                var row = Sheet.GetRow(r);
                if (row == null) continue;
                if (xs != null && row.Cells.All(c => c.CellType == CellType.Blank && c.CellComment == null && c.Hyperlink == null)) plain.Add(r);
                else Sheet.RemoveRow(row);
            }
            if (plain.Count == 0) return;
            var rows = (SortedList<int, NPOI.XSSF.UserModel.XSSFRow>)typeof(NPOI.XSSF.UserModel.XSSFSheet).GetField("_rows", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).GetValue(xs);
            var kept = rows.Where(kv => !plain.Contains(kv.Key)).ToList();
            rows.Clear();
            foreach (var kv in kept) rows.Add(kv.Key, kv.Value);
            xs.GetCTWorksheet().sheetData.row.RemoveAll(ct => plain.Contains((int)ct.r - 1));
        }

        /// <summary>Inserts (count &gt; 0) or deletes (count &lt; 0) whole rows at a row.</summary>
        internal void MoveRows(int at, int count)
        {
            ShapeList.Moving(this, true, at, count);
            AdjustFormulas(true, at, count, 0, int.MaxValue);
            int last = Sheet.LastRowNum;
            if (HiddenRowsFrom != int.MaxValue && at <= HiddenRowsFrom) HiddenRowsFrom = Math.Max(at, HiddenRowsFrom + count);
            if (count > 0)
            {
                for (int r = last; r >= at; r--) MoveRow(r, r + count);
                var above = at > 0 ? Sheet.GetRow(at - 1) : null;
                if (above != null)
                    for (int r = at; r < at + count && r <= Ref.MaxRow; r++)
                    {
                        var row = Sheet.CreateRow(r);
                        if (above.RowStyle != null) row.RowStyle = above.RowStyle;
                        foreach (var cell in above.Cells) if (cell.CellStyle != null && cell.CellStyle.Index != 0) row.CreateCell(cell.ColumnIndex).CellStyle = cell.CellStyle;
                    }
            }
            else
            {
                int end = at - count - 1;
                RemoveRows(at, Math.Min(end, last));
                for (int r = end + 1; r <= last; r++) MoveRow(r, r + count);
            }
            MapMerged(m => { var s = MoveSpan(m.Row1, m.Row2, at, count, Ref.MaxRow); return s.HasValue ? new Area(s.Value.Item1, m.Col1, s.Value.Item2, m.Col2) : (Area?)null; });
        }

        /// <summary>Inserts (count &gt; 0) or deletes (count &lt; 0) whole columns at a column.</summary>
        internal void MoveColumns(int at, int count)
        {
            ShapeList.Moving(this, false, at, count);
            AdjustFormulas(false, at, count, 0, int.MaxValue);
            int lastCol = Math.Min(Ref.MaxColumn, Math.Max(LastUsedColumn(), 255));
            foreach (IRow row in Sheet.Cast<IRow>().ToList()) MoveCellsInRow(row, at, count);
            var widths = new Dictionary<int, (double, bool, ICellStyle)>();
            for (int c = at; c <= lastCol; c++) widths[c] = (Sheet.GetColumnWidth(c), Sheet.IsColumnHidden(c), Sheet.GetColumnStyle(c));
            int del = count < 0 ? -count : 0;
            for (int c = at; c <= lastCol; c++)
            {
                int from = count > 0 ? c - count : c + del;
                if (count > 0 && from < at) continue;
                if (!widths.TryGetValue(from, out var w)) w = (Sheet.DefaultColumnWidth * 256, false, null);
                Sheet.SetColumnWidth(c, w.Item1);
                Sheet.SetColumnHidden(c, w.Item2);
                if (w.Item3 != null) Sheet.SetDefaultColumnStyle(c, w.Item3);
            }
            MapMerged(m => { var s = MoveSpan(m.Col1, m.Col2, at, count, Ref.MaxColumn); return s.HasValue ? new Area(m.Row1, s.Value.Item1, m.Row2, s.Value.Item2) : (Area?)null; });
        }

        void MoveCellsInRow(IRow row, int at, int count, int firstCol = 0, int lastCol = Ref.MaxColumn)
        {
            var cells = row.Cells.Where(c => c.ColumnIndex >= at || (count < 0 && c.ColumnIndex >= at)).ToList();
            if (count > 0)
            {
                foreach (var cell in cells.OrderByDescending(c => c.ColumnIndex))
                {
                    int to = cell.ColumnIndex + count;
                    var old = row.GetCell(to);
                    if (old != null) row.RemoveCell(old);
                    if (to <= Ref.MaxColumn) CopyRaw(cell, row.CreateCell(to));
                    row.RemoveCell(cell);
                }
            }
            else
            {
                int end = at - count - 1;
                foreach (var cell in cells.Where(c => c.ColumnIndex <= end).ToList()) row.RemoveCell(cell);
                foreach (var cell in cells.Where(c => c.ColumnIndex > end).OrderBy(c => c.ColumnIndex))
                {
                    int to = cell.ColumnIndex + count;
                    var old = row.GetCell(to);
                    if (old != null) row.RemoveCell(old);
                    CopyRaw(cell, row.CreateCell(to));
                    row.RemoveCell(cell);
                }
            }
        }

        /// <summary>Inserts or deletes a block of cells, moving the cells below (vertical) or to the right.</summary>
        internal void MoveBlock(Area a, bool vertical, int count)
        {
            if (vertical)
            {
                AdjustFormulas(true, a.Row1, count, a.Col1, a.Col2);
                int last = Sheet.LastRowNum;
                var rows = count > 0 ? Enumerable.Range(a.Row1, Math.Max(0, last - a.Row1 + 1)).Reverse() : Enumerable.Range(a.Row1, Math.Max(0, last - a.Row1 + 1));
                int end = a.Row1 - count - 1;
                if (count < 0)
                    for (int r = a.Row1; r <= Math.Min(end, last); r++)
                        for (int c = a.Col1; c <= a.Col2; c++) { var cell = CellAccess.GetCell(this, r, c); if (cell != null) cell.Row.RemoveCell(cell); }
                foreach (int r in rows)
                {
                    if (count < 0 && r <= end) continue;
                    for (int c = a.Col1; c <= a.Col2; c++) MoveCell(r, c, r + count, c);
                }
            }
            else
            {
                AdjustFormulas(false, a.Col1, count, a.Row1, a.Row2);
                int lastCol = LastUsedColumn();
                int end = a.Col1 - count - 1;
                for (int r = a.Row1; r <= Math.Min(a.Row2, Sheet.LastRowNum); r++)
                {
                    if (count < 0)
                        for (int c = a.Col1; c <= end; c++) { var cell = CellAccess.GetCell(this, r, c); if (cell != null) cell.Row.RemoveCell(cell); }
                    var cols = count > 0 ? Enumerable.Range(a.Col1, Math.Max(0, lastCol - a.Col1 + 1)).Reverse() : Enumerable.Range(end + 1, Math.Max(0, lastCol - end));
                    foreach (int c in cols) MoveCell(r, c, r, c + count);
                }
            }
            MapMerged(m =>
            {
                bool inSpan = vertical ? m.Col1 >= a.Col1 && m.Col2 <= a.Col2 : m.Row1 >= a.Row1 && m.Row2 <= a.Row2;
                if (!inSpan) return m;
                var s = vertical ? MoveSpan(m.Row1, m.Row2, a.Row1, count, Ref.MaxRow) : MoveSpan(m.Col1, m.Col2, a.Col1, count, Ref.MaxColumn);
                if (!s.HasValue) return null;
                return vertical ? new Area(s.Value.Item1, m.Col1, s.Value.Item2, m.Col2) : new Area(m.Row1, s.Value.Item1, m.Row2, s.Value.Item2);
            });
        }

        void MoveCell(int fr, int fc, int tr, int tc)
        {
            var src = CellAccess.GetCell(this, fr, fc);
            var old = CellAccess.GetCell(this, tr, tc);
            if (old != null) old.Row.RemoveCell(old);
            if (src == null) return;
            if (tr >= 0 && tr <= Ref.MaxRow && tc >= 0 && tc <= Ref.MaxColumn)
            {
                var row = Sheet.GetRow(tr) ?? Sheet.CreateRow(tr);
                CopyRaw(src, row.CreateCell(tc));
            }
            src.Row.RemoveCell(src);
        }

        // ---- fitting ----

        internal void AutoFitColumn(int col)
        {
            // Widths are only estimated in this stub, from each line's character count scaled by
            // font size (11 points as the base) and 1.1 for bold. SpreadsheetGear's AutoFit
            // instead measures the displayed text in the cell's font, so fitted widths can differ
            // from the library's.
            double best = 0;
            foreach (IRow row in Sheet)
            {
                var cell = row.GetCell(col);
                if (cell == null || MergedAt(row.RowNum, col).HasValue) continue;
                var f = FormatModel.Read(Owner, cell.CellStyle ?? Owner.Book.GetCellStyleAt(0));
                foreach (var line in CellAccess.GetText(this, row.RowNum, col).Split('\n'))
                    best = Math.Max(best, line.Length * f.FontSize / 11.0 * (f.Bold ? 1.1 : 1.0));
            }
            if (best > 0) Sheet.SetColumnWidth(col, Math.Min(255, best + 1.5) * 256);
        }

        internal void AutoFitRow(int r)
        {
            var row = Sheet.GetRow(r);
            if (row == null) return;
            double best = 0;
            foreach (var cell in row.Cells)
            {
                var f = FormatModel.Read(Owner, cell.CellStyle ?? Owner.Book.GetCellStyleAt(0));
                string text = CellAccess.GetText(this, r, cell.ColumnIndex);
                int lines = text.Split('\n').Sum(line =>
                {
                    if (!f.WrapText) return 1;
                    double width = Math.Max(1, ColumnWidth(cell.ColumnIndex));
                    return Math.Max(1, (int)Math.Ceiling(line.Length * f.FontSize / 11.0 / width));
                });
                if (!f.WrapText) lines = text.Split('\n').Length;
                best = Math.Max(best, lines * f.FontSize * 1.35);
            }
            row.HeightInPoints = (float)Math.Max(Sheet.DefaultRowHeightInPoints, Math.Min(409, best));
        }
    }
}
