// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// Sort keys, data-table flags and the in-process copy/cut clipboard of ranges.
using System;
using System.Linq;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear
{
    public struct SortKey
    {
        public SortKey(int key, SortOrder order, SortDataOption dataOption) { Key = key; Order = order; DataOption = dataOption; }
        public int Key { get; }
        public SortOrder Order { get; }
        public SortDataOption DataOption { get; }
    }
}

namespace SpreadsheetGear.Data
{
    [Flags]
    public enum SetDataFlags { None = 0, NoColumnHeaders = 1, NoDataConversions = 2, AllText = 4, InsertCells = 8 }

    [Flags]
    public enum GetDataFlags { None = 0, NoColumnHeaders = 1, FormattedText = 2, NoColumnTypes = 4 }
}

namespace SpreadsheetGear.Internal
{
    /// <summary>The range last copied or cut; the system clipboard also gets its text (tab separated).</summary>
    internal static class Clipboard
    {
        internal static Range Source;
        internal static bool IsCut;
        static string lastText;

        static string TextOf(Range range)
        {
            var sb = new System.Text.StringBuilder();
            var a = range.A;
            int lastRow = Math.Min(a.Row2, Math.Max(a.Row1, range.Ws.Sheet.LastRowNum)), lastCol = Math.Min(a.Col2, Math.Max(a.Col1, range.Ws.LastUsedColumn()));
            for (int r = a.Row1; r <= lastRow; r++)
            {
                for (int c = a.Col1; c <= lastCol; c++)
                {
                    if (c > a.Col1) sb.Append('\t');
                    sb.Append(CellAccess.GetText(range.Ws, r, c));
                }
                sb.Append("\r\n");
            }
            return sb.ToString();
        }

        public static void Set(Range range, bool cut = false)
        {
            Source = range;
            IsCut = cut;
            lastText = TextOf(range);
            try { System.Windows.Forms.Clipboard.SetText(lastText.Length == 0 ? " " : lastText); } catch (Exception) { }
        }

        static string SystemText()
        {
            try { return System.Windows.Forms.Clipboard.ContainsText() ? System.Windows.Forms.Clipboard.GetText() : null; }
            catch (Exception) { return null; }
        }

        /// <summary>True when the system clipboard still holds what this library put there (or cannot be read).</summary>
        static bool OwnCopyIsCurrent()
        {
            if (Source == null) return false;
            string text = SystemText();
            return text == null || text == lastText || (lastText.Length == 0 && text == " ");
        }

        static System.Collections.Generic.List<string[]> TextRows(string text)
        {
            var rows = new System.Collections.Generic.List<string[]>();
            if (string.IsNullOrEmpty(text)) return rows;
            var lines = text.Replace("\r\n", "\n").Split('\n');
            int n = lines.Length;
            if (n > 0 && lines[n - 1].Length == 0) n--;
            for (int i = 0; i < n; i++) rows.Add(lines[i].Split('\t'));
            return rows;
        }

        /// <summary>The cells a paste at the range would write.</summary>
        public static IRange TargetOf(Range dest, bool transpose)
        {
            int rows, cols;
            if (OwnCopyIsCurrent()) { rows = Source.RowCount; cols = Source.ColumnCount; }
            else
            {
                var t = TextRows(SystemText());
                rows = Math.Max(1, t.Count); cols = Math.Max(1, t.Count == 0 ? 1 : t.Max(r => r.Length));
            }
            if (transpose) { int x = rows; rows = cols; cols = x; }
            rows = Math.Max(rows, dest.RowCount); cols = Math.Max(cols, dest.ColumnCount);
            return new Range(dest.Ws, new Area(dest.Row, dest.Column, Math.Min(Ref.MaxRow, dest.Row + rows - 1), Math.Min(Ref.MaxColumn, dest.Column + cols - 1)));
        }

        public static bool PasteInto(Range dest, PasteType type, PasteOperation operation, bool skipBlanks, bool transpose)
        {
            if (OwnCopyIsCurrent())
            {
                var target = dest.RowCount == 1 && dest.ColumnCount == 1 ? dest.Ws.Cells[dest.Row, dest.Column] : dest;
                Source.Copy(target, type, operation, skipBlanks, transpose);
                if (IsCut && (type == PasteType.All))
                {
                    var left = Source.Ws == dest.Ws ? Source.Subtract(dest.Ws.Cells[dest.Row, dest.Column, dest.Row + Source.RowCount - 1, dest.Column + Source.ColumnCount - 1]) as Range : Source;
                    left?.Clear();
                    Source = null; IsCut = false;
                }
                return true;
            }
            var rows = TextRows(SystemText());
            if (rows.Count == 0) return false;
            for (int r = 0; r < rows.Count; r++)
                for (int c = 0; c < rows[r].Length; c++)
                {
                    int tr = transpose ? dest.Row + c : dest.Row + r, tc = transpose ? dest.Column + r : dest.Column + c;
                    if (skipBlanks && rows[r][c].Length == 0) continue;
                    if (tr > Ref.MaxRow || tc > Ref.MaxColumn) continue;
                    CellAccess.SetEntry(dest.Ws, tr, tc, rows[r][c], dest.Book.Set.Culture);
                }
            return true;
        }
    }
}
