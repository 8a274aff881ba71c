// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// A1-style reference text: column letters, parsing "A1", "$A$1:B2", "A:C", "3:5", "'Sheet'!A1", "A1,C3".
using System;
using System.Collections.Generic;
using System.Text;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear.Internal
{
    /// <summary>A rectangle of cells, 0-based rows and columns, both ends included.</summary>
    internal struct Area
    {
        public int Row1, Col1, Row2, Col2;
        public Area(int row1, int col1, int row2, int col2)
        {
            Row1 = Math.Min(row1, row2); Row2 = Math.Max(row1, row2);
            Col1 = Math.Min(col1, col2); Col2 = Math.Max(col1, col2);
        }
        public int RowCount => Row2 - Row1 + 1;
        public int ColumnCount => Col2 - Col1 + 1;
        public bool Contains(int row, int col) => row >= Row1 && row <= Row2 && col >= Col1 && col <= Col2;
        public bool IsEntireRows => Col1 == 0 && Col2 == Ref.MaxColumn;
        public bool IsEntireColumns => Row1 == 0 && Row2 == Ref.MaxRow;
    }

    internal static class Ref
    {
        public const int MaxRow = 1048575;
        public const int MaxColumn = 16383;

        public static string ColumnLetters(int col)
        {
            var sb = new StringBuilder();
            col++;
            while (col > 0) { int m = (col - 1) % 26; sb.Insert(0, (char)('A' + m)); col = (col - 1) / 26; }
            return sb.ToString();
        }

        public static int ColumnIndex(string letters)
        {
            int n = 0;
            foreach (char ch in letters.ToUpperInvariant()) { if (ch < 'A' || ch > 'Z') return -1; n = n * 26 + (ch - 'A' + 1); }
            return n - 1;
        }

        public static string CellText(int row, int col, bool absRow, bool absCol) =>
            (absCol ? "$" : "") + ColumnLetters(col) + (absRow ? "$" : "") + (row + 1);

        public static string AreaText(Area a, bool absRow, bool absCol)
        {
            if (a.IsEntireColumns && !a.IsEntireRows)
                return (absCol ? "$" : "") + ColumnLetters(a.Col1) + ":" + (absCol ? "$" : "") + ColumnLetters(a.Col2);
            if (a.IsEntireRows && !a.IsEntireColumns)
                return (absRow ? "$" : "") + (a.Row1 + 1) + ":" + (absRow ? "$" : "") + (a.Row2 + 1);
            string first = CellText(a.Row1, a.Col1, absRow, absCol);
            if (a.Row1 == a.Row2 && a.Col1 == a.Col2) return first;
            return first + ":" + CellText(a.Row2, a.Col2, absRow, absCol);
        }

        public static string QuoteSheet(string name)
        {
            foreach (char ch in name) if (!char.IsLetterOrDigit(ch) && ch != '_' && ch != '.') return "'" + name.Replace("'", "''") + "'";
            return name;
        }

        /// <summary>Parses one cell reference "A1"/"$A$1" into row and column; false when the text is no cell reference.</summary>
        public static bool TryParseCell(string text, out int row, out int col)
        {
            row = col = -1;
            text = text.Replace("$", "").Trim();
            int i = 0;
            while (i < text.Length && char.IsLetter(text[i])) i++;
            if (i == 0 || i > 3 || i == text.Length) return false;
            col = ColumnIndex(text.Substring(0, i));
            if (!int.TryParse(text.Substring(i), out int r) || r < 1 || r > MaxRow + 1 || col < 0 || col > MaxColumn) return false;
            row = r - 1;
            return true;
        }

        /// <summary>Parses "A1", "A1:B2", "A:C", "3:5" (no sheet part) into an area.</summary>
        public static bool TryParseArea(string text, out Area area)
        {
            area = default(Area);
            text = text.Trim();
            string[] parts = text.Split(':');
            if (parts.Length == 1)
            {
                if (!TryParseCell(parts[0], out int r, out int c)) return false;
                area = new Area(r, c, r, c); return true;
            }
            if (parts.Length != 2) return false;
            string p1 = parts[0].Replace("$", "").Trim(), p2 = parts[1].Replace("$", "").Trim();
            if (TryParseCell(p1, out int r1, out int c1) && TryParseCell(p2, out int r2, out int c2))
            { area = new Area(r1, c1, r2, c2); return true; }
            if (int.TryParse(p1, out int row1) && int.TryParse(p2, out int row2) && row1 > 0 && row2 > 0)
            { area = new Area(row1 - 1, 0, row2 - 1, MaxColumn); return true; }
            int col1 = AllLetters(p1) ? ColumnIndex(p1) : -1, col2 = AllLetters(p2) ? ColumnIndex(p2) : -1;
            if (col1 >= 0 && col2 >= 0 && col1 <= MaxColumn && col2 <= MaxColumn)
            { area = new Area(0, col1, MaxRow, col2); return true; }
            return false;
        }

        static bool AllLetters(string s)
        {
            if (s.Length == 0 || s.Length > 3) return false;
            foreach (char ch in s) if (!char.IsLetter(ch)) return false;
            return true;
        }

        /// <summary>Splits "'Sheet 1'!A1:B2" into sheet name (null when none) and the rest.</summary>
        public static string SplitSheet(string text, out string rest)
        {
            text = text.Trim();
            if (text.StartsWith("=")) text = text.Substring(1).Trim();
            int bang = text.LastIndexOf('!');
            if (bang < 0) { rest = text; return null; }
            string sheet = text.Substring(0, bang).Trim();
            rest = text.Substring(bang + 1);
            if (sheet.StartsWith("'") && sheet.EndsWith("'") && sheet.Length >= 2) sheet = sheet.Substring(1, sheet.Length - 2).Replace("''", "'");
            int bracket = sheet.LastIndexOf(']');
            if (bracket >= 0) sheet = sheet.Substring(bracket + 1);
            return sheet;
        }

        /// <summary>Splits a union "A1:B2,D4" at commas that are outside quotes.</summary>
        public static List<string> SplitUnion(string text)
        {
            var list = new List<string>();
            var sb = new StringBuilder();
            bool quoted = false;
            foreach (char ch in text)
            {
                if (ch == '\'') quoted = !quoted;
                if ((ch == ',' || ch == ';') && !quoted) { list.Add(sb.ToString()); sb.Clear(); }
                else sb.Append(ch);
            }
            list.Add(sb.ToString());
            return list;
        }
    }
}
