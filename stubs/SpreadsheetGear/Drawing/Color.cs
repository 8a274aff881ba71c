// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// A System.Drawing color as the spreadsheet API passes it around, with conversions to and from spreadsheet colors.
namespace SpreadsheetGear.Drawing
{
    public struct Color : System.IEquatable<Color>
    {
        readonly System.Drawing.Color value;
        Color(System.Drawing.Color value) { this.value = value; }

        public static SpreadsheetGear.Color GetSpreadsheetGearColor(System.Drawing.Color color) => color;
        public static System.Drawing.Color GetDrawingColor(SpreadsheetGear.Color color) => color;

        public static Color FromArgb(int argb) => new Color(System.Drawing.Color.FromArgb(argb));
        public static Color FromArgb(int red, int green, int blue) => new Color(System.Drawing.Color.FromArgb(red, green, blue));
        public static Color FromArgb(int alpha, int red, int green, int blue) => new Color(System.Drawing.Color.FromArgb(alpha, red, green, blue));
        public static readonly Color Empty = default(Color);

        public int ToArgb() => value.ToArgb();
        public bool IsEmpty => value.IsEmpty;
        public byte A => value.A;
        public byte R => value.R;
        public byte G => value.G;
        public byte B => value.B;
        public string Name => value.Name;

        public static implicit operator System.Drawing.Color(Color color) => color.value;
        public static implicit operator Color(System.Drawing.Color color) => new Color(color);
        public static implicit operator SpreadsheetGear.Color(Color color) => color.value;
        public static implicit operator Color(SpreadsheetGear.Color color) => new Color(color);

        public bool Equals(Color other) => value == other.value;
        public override bool Equals(object obj) => obj is Color c && Equals(c);
        public override int GetHashCode() => value.GetHashCode();
        public static bool operator ==(Color a, Color b) => a.Equals(b);
        public static bool operator !=(Color a, Color b) => !a.Equals(b);
        public override string ToString() => value.ToString();

        public static Color AliceBlue => new Color(System.Drawing.Color.AliceBlue);
        public static Color Aqua => new Color(System.Drawing.Color.Aqua);
        public static Color Beige => new Color(System.Drawing.Color.Beige);
        public static Color Black => new Color(System.Drawing.Color.Black);
        public static Color Blue => new Color(System.Drawing.Color.Blue);
        public static Color Brown => new Color(System.Drawing.Color.Brown);
        public static Color CadetBlue => new Color(System.Drawing.Color.CadetBlue);
        public static Color CornflowerBlue => new Color(System.Drawing.Color.CornflowerBlue);
        public static Color Crimson => new Color(System.Drawing.Color.Crimson);
        public static Color DarkBlue => new Color(System.Drawing.Color.DarkBlue);
        public static Color DarkCyan => new Color(System.Drawing.Color.DarkCyan);
        public static Color DarkGray => new Color(System.Drawing.Color.DarkGray);
        public static Color DarkGreen => new Color(System.Drawing.Color.DarkGreen);
        public static Color DarkOrange => new Color(System.Drawing.Color.DarkOrange);
        public static Color DarkRed => new Color(System.Drawing.Color.DarkRed);
        public static Color DarkSlateBlue => new Color(System.Drawing.Color.DarkSlateBlue);
        public static Color DodgerBlue => new Color(System.Drawing.Color.DodgerBlue);
        public static Color Firebrick => new Color(System.Drawing.Color.Firebrick);
        public static Color Gold => new Color(System.Drawing.Color.Gold);
        public static Color Goldenrod => new Color(System.Drawing.Color.Goldenrod);
        public static Color Gray => new Color(System.Drawing.Color.Gray);
        public static Color Green => new Color(System.Drawing.Color.Green);
        public static Color GreenYellow => new Color(System.Drawing.Color.GreenYellow);
        public static Color IndianRed => new Color(System.Drawing.Color.IndianRed);
        public static Color Khaki => new Color(System.Drawing.Color.Khaki);
        public static Color LemonChiffon => new Color(System.Drawing.Color.LemonChiffon);
        public static Color LightBlue => new Color(System.Drawing.Color.LightBlue);
        public static Color LightCoral => new Color(System.Drawing.Color.LightCoral);
        public static Color LightCyan => new Color(System.Drawing.Color.LightCyan);
        public static Color LightGoldenrodYellow => new Color(System.Drawing.Color.LightGoldenrodYellow);
        public static Color LightGray => new Color(System.Drawing.Color.LightGray);
        public static Color LightGreen => new Color(System.Drawing.Color.LightGreen);
        public static Color LightPink => new Color(System.Drawing.Color.LightPink);
        public static Color LightSeaGreen => new Color(System.Drawing.Color.LightSeaGreen);
        public static Color LightSkyBlue => new Color(System.Drawing.Color.LightSkyBlue);
        public static Color LightSlateGray => new Color(System.Drawing.Color.LightSlateGray);
        public static Color LightSteelBlue => new Color(System.Drawing.Color.LightSteelBlue);
        public static Color LightYellow => new Color(System.Drawing.Color.LightYellow);
        public static Color LimeGreen => new Color(System.Drawing.Color.LimeGreen);
        public static Color MediumOrchid => new Color(System.Drawing.Color.MediumOrchid);
        public static Color MediumSeaGreen => new Color(System.Drawing.Color.MediumSeaGreen);
        public static Color Moccasin => new Color(System.Drawing.Color.Moccasin);
        public static Color OliveDrab => new Color(System.Drawing.Color.OliveDrab);
        public static Color Orange => new Color(System.Drawing.Color.Orange);
        public static Color OrangeRed => new Color(System.Drawing.Color.OrangeRed);
        public static Color PaleGreen => new Color(System.Drawing.Color.PaleGreen);
        public static Color PaleTurquoise => new Color(System.Drawing.Color.PaleTurquoise);
        public static Color Pink => new Color(System.Drawing.Color.Pink);
        public static Color PowderBlue => new Color(System.Drawing.Color.PowderBlue);
        public static Color Red => new Color(System.Drawing.Color.Red);
        public static Color RoyalBlue => new Color(System.Drawing.Color.RoyalBlue);
        public static Color Salmon => new Color(System.Drawing.Color.Salmon);
        public static Color SeaGreen => new Color(System.Drawing.Color.SeaGreen);
        public static Color SlateBlue => new Color(System.Drawing.Color.SlateBlue);
        public static Color SteelBlue => new Color(System.Drawing.Color.SteelBlue);
        public static Color Teal => new Color(System.Drawing.Color.Teal);
        public static Color Transparent => new Color(System.Drawing.Color.Transparent);
        public static Color White => new Color(System.Drawing.Color.White);
        public static Color Yellow => new Color(System.Drawing.Color.Yellow);
    }
}
