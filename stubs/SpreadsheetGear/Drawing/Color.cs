// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// Conversions between spreadsheet colors and System.Drawing colors.
namespace SpreadsheetGear.Drawing
{
    public static class Color
    {
        public static SpreadsheetGear.Color GetSpreadsheetGearColor(System.Drawing.Color color) =>
            color.IsEmpty ? SpreadsheetGear.Color.Empty : SpreadsheetGear.Color.FromArgb(color.ToArgb());

        public static System.Drawing.Color GetDrawingColor(SpreadsheetGear.Color color) =>
            color.IsEmpty ? System.Drawing.Color.Empty : System.Drawing.Color.FromArgb(color.ToArgb());

        public static System.Drawing.Color FromArgb(int argb) => System.Drawing.Color.FromArgb(argb);
        public static System.Drawing.Color FromArgb(int red, int green, int blue) => System.Drawing.Color.FromArgb(red, green, blue);
        public static System.Drawing.Color FromArgb(int alpha, int red, int green, int blue) => System.Drawing.Color.FromArgb(alpha, red, green, blue);
    }
}
