// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// Sort keys, data-table flags and the in-process copy/cut clipboard of ranges.
using System;

namespace SpreadsheetGear
{
    public struct SortKey
    {
        public SortKey(int key, SortOrder order, SortDataOption dataOption) { Key = key; Order = order; DataOption = dataOption; }
        public int Key { get; }
        public SortOrder Order { get; }
        public SortDataOption DataOption { get; }
    }

    /// <summary>The range last copied or cut; the system clipboard also gets its text (tab separated).</summary>
    internal static class Clipboard
    {
        internal static Range Source;
        internal static bool IsCut;

        public static void Set(Range range, bool cut = false)
        {
            Source = range;
            IsCut = cut;
            try
            {
                var sb = new System.Text.StringBuilder();
                var a = range.A;
                for (int r = a.Row1; r <= Math.Min(a.Row2, a.Row1 + 10000); r++)
                {
                    for (int c = a.Col1; c <= Math.Min(a.Col2, a.Col1 + 500); c++)
                    {
                        if (c > a.Col1) sb.Append('\t');
                        sb.Append(CellAccess.GetText(range.Ws, r, c));
                    }
                    sb.Append("\r\n");
                }
                System.Windows.Forms.Clipboard.SetText(sb.ToString());
            }
            catch (Exception) { }
        }
    }
}

namespace SpreadsheetGear.Data
{
    [Flags]
    public enum SetDataFlags { None = 0, NoColumnHeaders = 1, NoDataConversions = 2, AllText = 4, InsertCells = 8 }

    [Flags]
    public enum GetDataFlags { None = 0, NoColumnHeaders = 1, FormattedText = 2, NoColumnTypes = 4 }
}
