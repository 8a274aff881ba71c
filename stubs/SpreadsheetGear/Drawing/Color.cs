// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// A System.Drawing color as the spreadsheet API passes it around, with conversions to and from spreadsheet colors.
namespace SpreadsheetGear.Drawing
{
    public struct Color
    {
        readonly System.Drawing.Color value;
        Color(System.Drawing.Color value) { this.value = value; }

        public static SpreadsheetGear.Color GetSpreadsheetGearColor(System.Drawing.Color color) => color;
        public static System.Drawing.Color GetDrawingColor(SpreadsheetGear.Color color) => color;

        public static Color FromArgb(int argb) => new Color(System.Drawing.Color.FromArgb(argb));
        public static Color FromArgb(int red, int green, int blue) => new Color(System.Drawing.Color.FromArgb(red, green, blue));
        public static Color FromArgb(int alpha, int red, int green, int blue) => new Color(System.Drawing.Color.FromArgb(alpha, red, green, blue));

        public int ToArgb() => value.ToArgb();
        public bool IsEmpty => value.IsEmpty;

        public static implicit operator System.Drawing.Color(Color color) => color.value;
        public static implicit operator Color(System.Drawing.Color color) => new Color(color);
        public static implicit operator SpreadsheetGear.Color(Color color) => color.value;
        public static implicit operator Color(SpreadsheetGear.Color color) => new Color(color);

        public override string ToString() => value.ToString();
    }
}
