// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// Range addressing: indexers, rows/columns, areas, offsets, unions and selection.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear.Internal
{
    internal enum RangeKind { Cells, Rows, Columns }

    internal sealed partial class Range : IRange
    {
        internal readonly Worksheet Ws;
        internal readonly Area[] AreaList;
        internal readonly RangeKind Kind;

        internal Range(Worksheet ws, Area area, RangeKind kind = RangeKind.Cells) : this(ws, new[] { area }, kind) { }

        internal Range(Worksheet ws, Area[] areas, RangeKind kind = RangeKind.Cells)
        {
            Ws = ws; AreaList = areas; Kind = kind;
        }

        internal Area A => AreaList[0];
        internal Workbook Book => Ws.Owner;

        static Area Clip(int r1, int c1, int r2, int c2) =>
            new Area(Math.Max(0, Math.Min(r1, Ref.MaxRow)), Math.Max(0, Math.Min(c1, Ref.MaxColumn)),
                     Math.Max(0, Math.Min(r2, Ref.MaxRow)), Math.Max(0, Math.Min(c2, Ref.MaxColumn)));

        Range Cell(int row, int col) => new Range(Ws, Clip(row, col, row, col));

        /// <summary>Every cell position, area by area, row by row.</summary>
        internal IEnumerable<(int Row, int Col)> Positions()
        {
            foreach (var a in AreaList)
                for (int r = a.Row1; r <= a.Row2; r++)
                    for (int c = a.Col1; c <= a.Col2; c++)
                        yield return (r, c);
        }

        public IRange this[int row, int column] => Cell(A.Row1 + row, A.Col1 + column);
        public IRange this[int row1, int column1, int row2, int column2] =>
            new Range(Ws, Clip(A.Row1 + row1, A.Col1 + column1, A.Row1 + row2, A.Col1 + column2));

        public IRange this[string address]
        {
            get
            {
                var r = RangeResolver.Resolve(Book, Ws, address, true) as Range;
                if (r == null) throw new ArgumentException("Invalid range reference: " + address);
                if (r.Ws != Ws || (A.Row1 == 0 && A.Col1 == 0) || RangeResolver.IsName(Book, Ws, address)) return r;
                return new Range(Ws, r.AreaList.Select(x => Clip(x.Row1 + A.Row1, x.Col1 + A.Col1, x.Row2 + A.Row1, x.Col2 + A.Col1)).ToArray());
            }
        }

        public IRange this[int index]
        {
            get
            {
                switch (Kind)
                {
                    case RangeKind.Rows: return new Range(Ws, new Area(A.Row1 + index, A.Col1, A.Row1 + index, A.Col2), RangeKind.Rows);
                    case RangeKind.Columns: return new Range(Ws, new Area(A.Row1, A.Col1 + index, A.Row2, A.Col1 + index), RangeKind.Columns);
                    default:
                        int cols = A.ColumnCount;
                        return Cell(A.Row1 + index / cols, A.Col1 + index % cols);
                }
            }
        }

        public IRange Cells => new Range(Ws, AreaList, RangeKind.Cells);
        IRange IRange.Range => Cells;
        public IRange Rows => new Range(Ws, AreaList, RangeKind.Rows);
        public IRange Columns => new Range(Ws, AreaList, RangeKind.Columns);
        public IRange EntireRow => new Range(Ws, AreaList.Select(a => new Area(a.Row1, 0, a.Row2, Ref.MaxColumn)).ToArray(), RangeKind.Rows);
        public IRange EntireColumn => new Range(Ws, AreaList.Select(a => new Area(0, a.Col1, Ref.MaxRow, a.Col2)).ToArray(), RangeKind.Columns);

        public IAreas Areas => new AreaCollection(this);
        public int Row => A.Row1;
        public int Column => A.Col1;
        public int RowCount => A.RowCount;
        public int ColumnCount => A.ColumnCount;
        public long CellCount => AreaList.Sum(a => (long)a.RowCount * a.ColumnCount);
        public int AreaCount => AreaList.Length;
        public bool IsEntireRows => AreaList.All(a => a.IsEntireRows);
        public bool IsEntireColumns => AreaList.All(a => a.IsEntireColumns);

        public int Count
        {
            get
            {
                switch (Kind)
                {
                    case RangeKind.Rows: return AreaList.Sum(a => a.RowCount);
                    case RangeKind.Columns: return AreaList.Sum(a => a.ColumnCount);
                    default: return (int)Math.Min(int.MaxValue, CellCount);
                }
            }
        }

        public IWorksheet Worksheet => Ws;
        public IWorkbookSet WorkbookSet => Book.Set;

        public string Address => string.Join(",", AreaList.Select(a => Ref.AreaText(a, true, true)));

        public string Name
        {
            get
            {
                foreach (IName n in Book.Names)
                {
                    var target = n.RefersToRange as Range;
                    if (target != null && target.Ws == Ws && target.A.Equals(A)) return n.Name;
                }
                return null;
            }
        }

        public string GetAddress(bool rowAbsolute = true, bool columnAbsolute = true, ReferenceStyle referenceStyle = ReferenceStyle.A1, bool external = false, IRange relativeTo = null)
        {
            string text;
            if (referenceStyle == ReferenceStyle.R1C1)
            {
                var rel = relativeTo as Range;
                text = string.Join(",", AreaList.Select(a =>
                {
                    string one(int r, int c) => R1C1.Part('R', r, rowAbsolute, rel?.A.Row1 ?? 0) + R1C1.Part('C', c, columnAbsolute, rel?.A.Col1 ?? 0);
                    return a.Row1 == a.Row2 && a.Col1 == a.Col2 ? one(a.Row1, a.Col1) : one(a.Row1, a.Col1) + ":" + one(a.Row2, a.Col2);
                }));
            }
            else text = string.Join(",", AreaList.Select(a => Ref.AreaText(a, rowAbsolute, columnAbsolute)));
            return external ? "[" + Book.Name + "]" + Ref.QuoteSheet(Ws.Name) + "!" + text : text;
        }

        public IRange Offset(int rowOffset, int columnOffset) =>
            new Range(Ws, AreaList.Select(a => Clip(a.Row1 + rowOffset, a.Col1 + columnOffset, a.Row2 + rowOffset, a.Col2 + columnOffset)).ToArray(), Kind);

        public IRange Resize(int rowCount, int columnCount) =>
            new Range(Ws, Clip(A.Row1, A.Col1, A.Row1 + rowCount - 1, A.Col1 + columnCount - 1), Kind);

        public IRange Intersect(IRange range)
        {
            var other = range as Range;
            if (other == null || other.Ws != Ws) return null;
            var list = new List<Area>();
            foreach (var a in AreaList)
                foreach (var b in other.AreaList)
                {
                    int r1 = Math.Max(a.Row1, b.Row1), r2 = Math.Min(a.Row2, b.Row2), c1 = Math.Max(a.Col1, b.Col1), c2 = Math.Min(a.Col2, b.Col2);
                    if (r1 <= r2 && c1 <= c2) list.Add(new Area(r1, c1, r2, c2));
                }
            return list.Count == 0 ? null : new Range(Ws, list.ToArray());
        }

        public IRange Union(IRange range)
        {
            var other = range as Range;
            if (other == null) return this;
            if (other.Ws != Ws) throw new ArgumentException("Ranges on different worksheets cannot be joined.");
            // An area already inside the range adds no cells, so it adds no area (a column joined to itself stays one area).
            var added = other.AreaList.Where(b => !AreaList.Any(a => a.Row1 <= b.Row1 && b.Row2 <= a.Row2 && a.Col1 <= b.Col1 && b.Col2 <= a.Col2));
            return new Range(Ws, AreaList.Concat(added).ToArray());
        }

        public IRange Subtract(IRange range)
        {
            var other = range as Range;
            if (other == null || other.Ws != Ws) return this;
            var pieces = AreaList.ToList();
            foreach (var b in other.AreaList)
            {
                var next = new List<Area>();
                foreach (var a in pieces)
                {
                    int r1 = Math.Max(a.Row1, b.Row1), r2 = Math.Min(a.Row2, b.Row2), c1 = Math.Max(a.Col1, b.Col1), c2 = Math.Min(a.Col2, b.Col2);
                    if (r1 > r2 || c1 > c2) { next.Add(a); continue; }
                    if (a.Row1 < r1) next.Add(new Area(a.Row1, a.Col1, r1 - 1, a.Col2));
                    if (a.Row2 > r2) next.Add(new Area(r2 + 1, a.Col1, a.Row2, a.Col2));
                    if (a.Col1 < c1) next.Add(new Area(r1, a.Col1, r2, c1 - 1));
                    if (a.Col2 > c2) next.Add(new Area(r1, c2 + 1, r2, a.Col2));
                }
                pieces = next;
            }
            return pieces.Count == 0 ? null : new Range(Ws, pieces.ToArray());
        }

        public IRange MergeArea
        {
            get
            {
                var m = Ws.MergedAt(A.Row1, A.Col1);
                return m.HasValue ? new Range(Ws, m.Value) : Cell(A.Row1, A.Col1);
            }
        }

        public IRange EntireMergeArea
        {
            get
            {
                var list = AreaList.ToList();
                bool grown = true;
                while (grown)
                {
                    grown = false;
                    foreach (var m in Ws.MergedAreas())
                        for (int i = 0; i < list.Count; i++)
                        {
                            var a = list[i];
                            bool overlaps = m.Row1 <= a.Row2 && m.Row2 >= a.Row1 && m.Col1 <= a.Col2 && m.Col2 >= a.Col1;
                            if (!overlaps) continue;
                            var u = new Area(Math.Min(a.Row1, m.Row1), Math.Min(a.Col1, m.Col1), Math.Max(a.Row2, m.Row2), Math.Max(a.Col2, m.Col2));
                            if (!u.Equals(a)) { list[i] = u; grown = true; }
                        }
                }
                return new Range(Ws, list.ToArray());
            }
        }

        public IRange CurrentRegion
        {
            get
            {
                var a = new Area(A.Row1, A.Col1, A.Row1, A.Col1);
                bool grown = true;
                while (grown)
                {
                    grown = false;
                    if (a.Row1 > 0 && !RowEmpty(a.Row1 - 1, a.Col1 - 1, a.Col2 + 1)) { a.Row1--; grown = true; }
                    if (a.Row2 < Ref.MaxRow && !RowEmpty(a.Row2 + 1, a.Col1 - 1, a.Col2 + 1)) { a.Row2++; grown = true; }
                    if (a.Col1 > 0 && !ColumnEmpty(a.Col1 - 1, a.Row1 - 1, a.Row2 + 1)) { a.Col1--; grown = true; }
                    if (a.Col2 < Ref.MaxColumn && !ColumnEmpty(a.Col2 + 1, a.Row1 - 1, a.Row2 + 1)) { a.Col2++; grown = true; }
                }
                return new Range(Ws, a);
            }
        }

        bool RowEmpty(int row, int c1, int c2)
        {
            for (int c = Math.Max(0, c1); c <= Math.Min(Ref.MaxColumn, c2); c++) if (!CellAccess.IsEmpty(Ws, row, c)) return false;
            return true;
        }

        bool ColumnEmpty(int col, int r1, int r2)
        {
            for (int r = Math.Max(0, r1); r <= Math.Min(Ref.MaxRow, r2); r++) if (!CellAccess.IsEmpty(Ws, r, col)) return false;
            return true;
        }

        public IRange End(Direction direction)
        {
            int r = A.Row1, c = A.Col1, dr = 0, dc = 0;
            switch (direction)
            {
                case Direction.Up: dr = -1; break;
                case Direction.Down: dr = 1; break;
                case Direction.ToLeft: dc = -1; break;
                default: dc = 1; break;
            }
            bool inside(int rr, int cc) => rr >= 0 && rr <= Ref.MaxRow && cc >= 0 && cc <= Ref.MaxColumn;
            bool startFilled = !CellAccess.IsEmpty(Ws, r, c);
            bool nextFilled = inside(r + dr, c + dc) && !CellAccess.IsEmpty(Ws, r + dr, c + dc);
            if (startFilled && nextFilled)
            {
                while (inside(r + dr, c + dc) && !CellAccess.IsEmpty(Ws, r + dr, c + dc)) { r += dr; c += dc; }
            }
            else
            {
                int lastRow = Ws.Sheet.LastRowNum, lastCol = Ws.LastUsedColumn();
                r += dr; c += dc;
                while (inside(r, c) && CellAccess.IsEmpty(Ws, r, c))
                {
                    if ((dr > 0 && r > lastRow) || (dc > 0 && c > lastCol)) { r = dr > 0 ? Ref.MaxRow : r; c = dc > 0 ? Ref.MaxColumn : c; break; }
                    r += dr; c += dc;
                }
                r = Math.Max(0, Math.Min(Ref.MaxRow, r)); c = Math.Max(0, Math.Min(Ref.MaxColumn, c));
            }
            return Cell(r, c);
        }

        public IRange SpecialCells(SpecialCellType type)
        {
            var used = Intersect(Ws.UsedRange) as Range;
            if (used == null) return null;
            var list = new List<Area>();
            foreach (var (r, c) in used.Positions())
            {
                var cell = CellAccess.GetCell(Ws, r, c);
                bool take;
                switch (type)
                {
                    case SpecialCellType.Formulas: take = cell != null && cell.CellType == NPOI.SS.UserModel.CellType.Formula; break;
                    case SpecialCellType.Constants: take = cell != null && cell.CellType != NPOI.SS.UserModel.CellType.Formula && cell.CellType != NPOI.SS.UserModel.CellType.Blank; break;
                    case SpecialCellType.Blanks: take = CellAccess.IsEmpty(Ws, r, c); break;
                    case SpecialCellType.LastCell: take = r == used.A.Row2 && c == used.A.Col2; break;
                    case SpecialCellType.Visible: take = !Ws.RowHidden(r) && !Ws.ColumnHidden(c); break;
                    default: take = cell != null; break;
                }
                if (take) list.Add(new Area(r, c, r, c));
            }
            return list.Count == 0 ? null : new Range(Ws, list.ToArray());
        }

        public void Select()
        {
            Ws.Select();
            ((WorksheetWindowInfo)Ws.WindowInfo).Select(this, A.Row1, A.Col1);
        }

        public void Activate()
        {
            Ws.Select();
            var info = (WorksheetWindowInfo)Ws.WindowInfo;
            var sel = info.RangeSelection as Range;
            if (sel != null && sel.Intersect(Cell(A.Row1, A.Col1)) != null) info.Select(sel, A.Row1, A.Col1);
            else info.Select(Cell(A.Row1, A.Col1), A.Row1, A.Col1);
        }

        public IEnumerator GetEnumerator()
        {
            switch (Kind)
            {
                case RangeKind.Rows:
                    foreach (var a in AreaList) for (int r = a.Row1; r <= a.Row2; r++) yield return new Range(Ws, new Area(r, a.Col1, r, a.Col2), RangeKind.Rows);
                    break;
                case RangeKind.Columns:
                    foreach (var a in AreaList) for (int c = a.Col1; c <= a.Col2; c++) yield return new Range(Ws, new Area(a.Row1, c, a.Row2, c), RangeKind.Columns);
                    break;
                default:
                    foreach (var (r, c) in Positions()) yield return Cell(r, c);
                    break;
            }
        }

        public override string ToString() => Address;
    }

    internal sealed class AreaCollection : IAreas
    {
        readonly Range range;
        public AreaCollection(Range range) { this.range = range; }
        public int Count => range.AreaList.Length;
        public IRange this[int index] => new Range(range.Ws, range.AreaList[index]);
        public IEnumerator GetEnumerator()
        {
            for (int i = 0; i < Count; i++) yield return this[i];
        }
    }

    internal static class R1C1
    {
        public static string Part(char letter, int index, bool absolute, int origin)
        {
            if (absolute) return letter + (index + 1).ToString();
            int d = index - origin;
            return d == 0 ? letter.ToString() : letter + "[" + d + "]";
        }
    }
}
