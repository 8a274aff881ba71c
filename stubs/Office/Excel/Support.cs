// Stand-in for Microsoft.Office.Interop.Excel (the Excel host program, which is not here):
// range addresses, the displayed format, and R1C1 formula notation.
using System;
using System.Text;
using System.Text.RegularExpressions;
using NPOI.SS.Util;

namespace Microsoft.Office.Interop.Excel
{
    /// <summary>
    /// The address of a range: used as text it is the absolute A1 address; indexed it takes
    /// Excel's arguments (RowAbsolute, ColumnAbsolute, ReferenceStyle, External, RelativeTo).
    /// </summary>
    public class RangeAddress
    {
        private readonly Range _range;
        internal RangeAddress(Range range) { _range = range; }
        public string this[object RowAbsolute, object ColumnAbsolute = null, XlReferenceStyle ReferenceStyle = XlReferenceStyle.xlA1, object External = null, object RelativeTo = null]
            => _range.get_Address(RowAbsolute, ColumnAbsolute, ReferenceStyle, External, RelativeTo);
        public override string ToString() => _range.get_Address(null, null);
        public static implicit operator string(RangeAddress a) => a?.ToString();
    }

    /// <summary>The format of a range as displayed.</summary>
    public class DisplayFormat
    {
        private readonly Range _range;
        internal DisplayFormat(Range range) { _range = range; }
        /// <summary>
        /// Each property returns the range's own format, so conditional formatting is not shown,
        /// unlike Excel's DisplayFormat, which reflects it.
        /// </summary>
        public Font Font => _range.Font;
        public Interior Interior => _range.Interior;
        public Borders Borders => _range.Borders;
        public dynamic NumberFormat => _range.NumberFormat;
        public dynamic HorizontalAlignment => _range.HorizontalAlignment;
        public dynamic VerticalAlignment => _range.VerticalAlignment;
        public dynamic WrapText => _range.WrapText;
        public dynamic IndentLevel => _range.IndentLevel;
        public dynamic Style => _range.Style;
    }

    /// <summary>Converts formulas between A1 and R1C1 notation, relative to a cell (0-based row and column).</summary>
    internal static class R1C1
    {
        private static readonly Regex R1C1Ref = new Regex(@"(?<![A-Za-z0-9_""])R(\[-?\d+\]|\d+)?C(\[-?\d+\]|\d+)?(?![A-Za-z0-9_(])", RegexOptions.IgnoreCase);
        /// <summary>
        /// The lookbehind skips references after '!', so Sheet1!A1 stays in A1 form, whereas Excel
        /// also converts references to other sheets.
        /// </summary>
        private static readonly Regex A1Ref = new Regex(@"(?<![A-Za-z0-9_""!])(\$?)([A-Z]{1,3})(\$?)(\d+)(?![A-Za-z0-9_(])");

        internal static string ToA1(string formula, int row, int col)
        {
            return R1C1Ref.Replace(formula, m =>
            {
                string Part(Group g, int basis, out bool abs)
                {
                    abs = false;
                    if (!g.Success || g.Value.Length == 0) return basis.ToString();
                    if (g.Value.StartsWith("[")) return (basis + int.Parse(g.Value.Trim('[', ']'))).ToString();
                    abs = true;
                    return (int.Parse(g.Value) - 1).ToString();
                }
                int r = int.Parse(Part(m.Groups[1], row, out bool rAbs)), c = int.Parse(Part(m.Groups[2], col, out bool cAbs));
                return (cAbs ? "$" : "") + CellReference.ConvertNumToColString(Math.Max(0, c)) + (rAbs ? "$" : "") + (Math.Max(0, r) + 1);
            });
        }

        internal static string ToR1C1(string formula, int row, int col)
        {
            return A1Ref.Replace(formula, m =>
            {
                int c = CellReference.ConvertColStringToIndex(m.Groups[2].Value), r = int.Parse(m.Groups[4].Value) - 1;
                var sb = new StringBuilder("R");
                if (m.Groups[3].Value == "$") sb.Append(r + 1); else if (r != row) sb.Append('[').Append(r - row).Append(']');
                sb.Append('C');
                if (m.Groups[1].Value == "$") sb.Append(c + 1); else if (c != col) sb.Append('[').Append(c - col).Append(']');
                return sb.ToString();
            });
        }
    }
}
