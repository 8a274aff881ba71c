// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// Moves the A1 references of formula text: for copying a formula, for inserted/deleted rows and columns, and R1C1 text.
using System;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear.Internal
{
    internal static class FormulaText
    {
        // An optional sheet part, then a cell/area, a column span or a row span.
        static readonly Regex Reference = new Regex(
            @"(?<![A-Za-z0-9_.\]])(?:(?<sheet>'(?:[^']|'')+'|[A-Za-z_][A-Za-z0-9_.]*)!)?" +
            @"(?:(?<c1>\$?[A-Za-z]{1,3}\$?\d+)(?::(?<c2>\$?[A-Za-z]{1,3}\$?\d+))?|(?<k1>\$?[A-Za-z]{1,3}):(?<k2>\$?[A-Za-z]{1,3})|(?<r1>\$?\d+):(?<r2>\$?\d+))" +
            @"(?![A-Za-z0-9_(.!])",
            RegexOptions.Compiled);

        delegate string PartMap(string part, string sheet, bool isEnd, bool isSingle);

        /// <summary>Applies a mapping to every reference outside string literals.</summary>
        static string Map(string formula, Func<Match, string> map)
        {
            var sb = new StringBuilder();
            int i = 0;
            while (i < formula.Length)
            {
                int quote = formula.IndexOf('"', i);
                string code = quote < 0 ? formula.Substring(i) : formula.Substring(i, quote - i);
                sb.Append(Reference.Replace(code, m => map(m)));
                if (quote < 0) break;
                int end = quote + 1;
                while (end < formula.Length)
                {
                    if (formula[end] == '"') { if (end + 1 < formula.Length && formula[end + 1] == '"') { end += 2; continue; } break; }
                    end++;
                }
                sb.Append(formula, quote, Math.Min(end + 1, formula.Length) - quote);
                i = end + 1;
            }
            return sb.ToString();
        }

        static string SheetOf(Match m)
        {
            var g = m.Groups["sheet"];
            if (!g.Success) return null;
            string s = g.Value;
            if (s.StartsWith("'")) s = s.Substring(1, s.Length - 2).Replace("''", "'");
            return s;
        }

        static string Prefix(Match m) => m.Groups["sheet"].Success ? m.Groups["sheet"].Value + "!" : "";

        static bool ParsePart(string part, out bool absCol, out int col, out bool absRow, out int row)
        {
            absCol = part.StartsWith("$");
            string p = part.TrimStart('$');
            int i = 0;
            while (i < p.Length && char.IsLetter(p[i])) i++;
            col = i > 0 ? Ref.ColumnIndex(p.Substring(0, i)) : -1;
            p = p.Substring(i);
            absRow = p.StartsWith("$");
            p = p.TrimStart('$');
            row = p.Length > 0 ? int.Parse(p, CultureInfo.InvariantCulture) - 1 : -1;
            return true;
        }

        static string CellPart(bool absCol, int col, bool absRow, int row) =>
            (col >= 0 ? (absCol ? "$" : "") + Ref.ColumnLetters(col) : "") + (row >= 0 ? (absRow ? "$" : "") + (row + 1) : "");

        /// <summary>The separators a culture writes formulas with: its list separator (";" when that equals its decimal separator).</summary>
        static (string List, string Decimal) Separators(CultureInfo culture)
        {
            string dec = culture.NumberFormat.NumberDecimalSeparator, list = culture.TextInfo.ListSeparator;
            return (list == dec || string.IsNullOrEmpty(list) ? ";" : list, dec);
        }

        /// <summary>Applies a change to the parts of a formula outside "strings" and 'sheet names'.</summary>
        static string OutsideQuotes(string formula, Func<string, string> change)
        {
            var sb = new StringBuilder();
            var part = new StringBuilder();
            char quote = '\0';
            foreach (char ch in formula)
            {
                if (quote == '\0' && (ch == '"' || ch == '\''))
                {
                    sb.Append(change(part.ToString())); part.Clear();
                    quote = ch; sb.Append(ch); continue;
                }
                if (quote != '\0') { sb.Append(ch); if (ch == quote) quote = '\0'; continue; }
                part.Append(ch);
            }
            sb.Append(quote == '\0' ? change(part.ToString()) : part.ToString());
            return sb.ToString();
        }

        /// <summary>Formula text written with the culture's separators to the comma/point form NPOI reads.</summary>
        public static string FromCulture(string formula, CultureInfo culture)
        {
            var (list, dec) = Separators(culture);
            if (list == "," && dec == ".") return formula;
            return OutsideQuotes(formula, s =>
            {
                if (dec != ".") s = Regex.Replace(s, "(?<=\\d)" + Regex.Escape(dec) + "(?=\\d)", ".");
                if (list != ",") s = s.Replace(list, ",");
                return s;
            });
        }

        /// <summary>Formula text in the comma/point form written with the culture's separators.</summary>
        public static string ToCulture(string formula, CultureInfo culture)
        {
            var (list, dec) = Separators(culture);
            if (list == "," && dec == ".") return formula;
            return OutsideQuotes(formula, s =>
            {
                if (list != ",") s = s.Replace(",", list);
                if (dec != ".") s = Regex.Replace(s, "(?<=\\d)\\.(?=\\d)", dec);
                return s;
            });
        }

        /// <summary>The formula as it reads when copied rowOffset rows down and columnOffset columns right.</summary>
        public static string Shift(string formula, int rowOffset, int columnOffset)
        {
            if (rowOffset == 0 && columnOffset == 0) return formula;
            return Map(formula, m =>
            {
                bool bad = false;
                string one(string part)
                {
                    ParsePart(part, out bool ac, out int c, out bool ar, out int r);
                    if (c >= 0 && !ac) c += columnOffset;
                    if (r >= 0 && !ar) r += rowOffset;
                    if (c > Ref.MaxColumn || r > Ref.MaxRow || (c < 0 && part.Any(char.IsLetter)) || (r < 0 && part.Any(char.IsDigit))) bad = true;
                    return CellPart(ac, c, ar, r);
                }
                string text = Rebuild(m, one);
                return bad ? "#REF!" : Prefix(m) + text;
            });
        }

        static string Rebuild(Match m, Func<string, string> one)
        {
            if (m.Groups["c1"].Success) return one(m.Groups["c1"].Value) + (m.Groups["c2"].Success ? ":" + one(m.Groups["c2"].Value) : "");
            if (m.Groups["k1"].Success) return one(m.Groups["k1"].Value) + ":" + one(m.Groups["k2"].Value);
            return one(m.Groups["r1"].Value) + ":" + one(m.Groups["r2"].Value);
        }

        /// <summary>
        /// Moves references into sheet <paramref name="target"/> after rows (or columns) were inserted (count &gt; 0)
        /// at index <paramref name="at"/> or deleted (count &lt; 0) from it, within the span [spanFrom, spanTo] of the other axis.
        /// </summary>
        public static string AdjustForMove(string formula, string formulaSheet, string target, bool rows, int at, int count, int spanFrom = 0, int spanTo = int.MaxValue)
        {
            return Map(formula, m =>
            {
                string sheet = SheetOf(m) ?? formulaSheet;
                if (!string.Equals(sheet, target, StringComparison.OrdinalIgnoreCase)) return m.Value;
                // Parts: start and end of the referenced area.
                string p1, p2; bool single = false;
                if (m.Groups["c1"].Success) { p1 = m.Groups["c1"].Value; p2 = m.Groups["c2"].Success ? m.Groups["c2"].Value : p1; single = !m.Groups["c2"].Success; }
                else if (m.Groups["k1"].Success) { p1 = m.Groups["k1"].Value; p2 = m.Groups["k2"].Value; }
                else { p1 = m.Groups["r1"].Value; p2 = m.Groups["r2"].Value; }
                ParsePart(p1, out bool ac1, out int c1, out bool ar1, out int r1);
                ParsePart(p2, out bool ac2, out int c2, out bool ar2, out int r2);
                int s1 = rows ? r1 : c1, s2 = rows ? r2 : c2;           // along the moved axis
                int o1 = rows ? c1 : r1, o2 = rows ? c2 : r2;           // along the other axis
                if (s1 < 0) return m.Value;                              // a whole-column ref when rows move
                if (o1 >= 0 && (o2 < spanFrom || o1 > spanTo)) return m.Value;
                if (count > 0)
                {
                    if (s1 >= at) s1 += count;
                    if (s2 >= at) s2 += count;
                }
                else
                {
                    int d1 = at, d2 = at - count - 1;
                    if (s1 >= d1 && s2 <= d2) return Prefix(m) + "#REF!";
                    if (s1 > d2) s1 += count; else if (s1 >= d1) s1 = d1;
                    if (s2 > d2) s2 += count; else if (s2 >= d1) s2 = d1 - 1;
                }
                if (rows) { r1 = s1; r2 = s2; } else { c1 = s1; c2 = s2; }
                string a = CellPart(ac1, c1, ar1, r1), b = CellPart(ac2, c2, ar2, r2);
                return Prefix(m) + (single ? a : a + ":" + b);
            });
        }

        /// <summary>Whether a reference of the formula names its sheet.</summary>
        public static bool NamesSheet(string formula)
        {
            bool named = false;
            Map(formula, m => { named |= m.Groups["sheet"].Success; return m.Value; });
            return named;
        }

        /// <summary>Renames a sheet inside references.</summary>
        public static string RenameSheet(string formula, string oldName, string newName) =>
            Map(formula, m => string.Equals(SheetOf(m), oldName, StringComparison.OrdinalIgnoreCase)
                ? Ref.QuoteSheet(newName) + "!" + m.Value.Substring(m.Groups["sheet"].Length + 1) : m.Value);

        static readonly Regex R1C1Reference = new Regex(
            @"(?<![A-Za-z0-9_.])R(?<r>\[-?\d+\]|\d+)?C(?<c>\[-?\d+\]|\d+)?(?![A-Za-z0-9_(])", RegexOptions.Compiled | RegexOptions.IgnoreCase);

        /// <summary>R1C1 formula text to A1 text for the cell at (row, col).</summary>
        public static string FromR1C1(string formula, int row, int col)
        {
            return R1C1Reference.Replace(formula, m =>
            {
                string part(string g, int origin, out bool abs)
                {
                    abs = false;
                    if (g.Length == 0) return origin.ToString(CultureInfo.InvariantCulture);
                    if (g.StartsWith("[")) return (origin + int.Parse(g.Trim('[', ']'), CultureInfo.InvariantCulture)).ToString(CultureInfo.InvariantCulture);
                    abs = true;
                    return (int.Parse(g, CultureInfo.InvariantCulture) - 1).ToString(CultureInfo.InvariantCulture);
                }
                int r = int.Parse(part(m.Groups["r"].Value, row, out bool ar)), c = int.Parse(part(m.Groups["c"].Value, col, out bool ac));
                return CellPart(ac, c, ar, r);
            });
        }

        /// <summary>A1 formula text to R1C1 text for the cell at (row, col).</summary>
        public static string ToR1C1(string formula, int row, int col)
        {
            return Map(formula, m =>
            {
                string one(string p)
                {
                    ParsePart(p, out bool ac, out int c, out bool ar, out int r);
                    string rs = r < 0 ? "" : ar ? "R" + (r + 1) : (r == row ? "R" : "R[" + (r - row) + "]");
                    string cs = c < 0 ? "" : ac ? "C" + (c + 1) : (c == col ? "C" : "C[" + (c - col) + "]");
                    return rs + cs;
                }
                return Prefix(m) + Rebuild(m, one);
            });
        }
    }

    internal static class StringExtensions
    {
        public static bool Any(this string s, Func<char, bool> test) { foreach (char ch in s) if (test(ch)) return true; return false; }
    }
}
