// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// Colors of cells and fonts (ARGB), named colors, and the 56-entry indexed palette of spreadsheet files.
using System;
using System.Drawing;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear
{
    /// <summary>An ARGB color; converts to and from System.Drawing.Color.</summary>
    public struct Color : IEquatable<Color>
    {
        readonly int argb;
        readonly bool set;

        Color(int argb) { this.argb = argb; set = true; }

        public static readonly Color Empty = default(Color);
        public bool IsEmpty => !set;
        public byte A => (byte)(argb >> 24);
        public byte R => (byte)(argb >> 16);
        public byte G => (byte)(argb >> 8);
        public byte B => (byte)argb;

        public static Color FromArgb(int argb) => new Color(argb);
        public static Color FromArgb(int red, int green, int blue) => FromArgb(255, red, green, blue);
        public static Color FromArgb(int alpha, int red, int green, int blue) =>
            new Color(unchecked((alpha & 255) << 24 | (red & 255) << 16 | (green & 255) << 8 | (blue & 255)));
        public static Color FromArgb(int alpha, Color baseColor) => FromArgb(alpha, baseColor.R, baseColor.G, baseColor.B);
        public static Color FromName(string name) => System.Drawing.Color.FromName(name);

        public int ToArgb() => argb;

        internal int? ToNullable() => set && A != 0 ? argb : (int?)null;
        internal static Color FromNullable(int? argb, Color automatic) => argb.HasValue ? new Color(argb.Value) : automatic;
        internal static Color Known(KnownColor known) => FromArgb(System.Drawing.Color.FromKnownColor(known).ToArgb());

        public static implicit operator System.Drawing.Color(Color color) => color.set ? System.Drawing.Color.FromArgb(color.argb) : System.Drawing.Color.Empty;
        public static implicit operator Color(System.Drawing.Color color) => color.IsEmpty ? Empty : FromArgb(color.ToArgb());

        public bool Equals(Color other) => other.set == set && other.argb == argb;
        public override bool Equals(object obj) => obj is Color c && Equals(c);
        public override int GetHashCode() => argb;
        public static bool operator ==(Color a, Color b) => a.Equals(b);
        public static bool operator !=(Color a, Color b) => !a.Equals(b);
        // A color compared with a System.Drawing.Color (either side) compares as this kind of color.
        public static bool operator ==(Color a, System.Drawing.Color b) => a.Equals((Color)b);
        public static bool operator !=(Color a, System.Drawing.Color b) => !a.Equals((Color)b);
        public static bool operator ==(System.Drawing.Color a, Color b) => b.Equals((Color)a);
        public static bool operator !=(System.Drawing.Color a, Color b) => !b.Equals((Color)a);
        public override string ToString() => set ? "Color [A=" + A + ", R=" + R + ", G=" + G + ", B=" + B + "]" : "Color [Empty]";

        public static Color AliceBlue => Known(KnownColor.AliceBlue);
        public static Color Aqua => Known(KnownColor.Aqua);
        public static Color Beige => Known(KnownColor.Beige);
        public static Color Black => Known(KnownColor.Black);
        public static Color Blue => Known(KnownColor.Blue);
        public static Color Brown => Known(KnownColor.Brown);
        public static Color CadetBlue => Known(KnownColor.CadetBlue);
        public static Color CornflowerBlue => Known(KnownColor.CornflowerBlue);
        public static Color Crimson => Known(KnownColor.Crimson);
        public static Color DarkBlue => Known(KnownColor.DarkBlue);
        public static Color DarkCyan => Known(KnownColor.DarkCyan);
        public static Color DarkGray => Known(KnownColor.DarkGray);
        public static Color DarkGreen => Known(KnownColor.DarkGreen);
        public static Color DarkOrange => Known(KnownColor.DarkOrange);
        public static Color DarkRed => Known(KnownColor.DarkRed);
        public static Color DarkSlateBlue => Known(KnownColor.DarkSlateBlue);
        public static Color DodgerBlue => Known(KnownColor.DodgerBlue);
        public static Color Firebrick => Known(KnownColor.Firebrick);
        public static Color Gold => Known(KnownColor.Gold);
        public static Color Goldenrod => Known(KnownColor.Goldenrod);
        public static Color Gray => Known(KnownColor.Gray);
        public static Color Green => Known(KnownColor.Green);
        public static Color GreenYellow => Known(KnownColor.GreenYellow);
        public static Color IndianRed => Known(KnownColor.IndianRed);
        public static Color Khaki => Known(KnownColor.Khaki);
        public static Color LemonChiffon => Known(KnownColor.LemonChiffon);
        public static Color LightBlue => Known(KnownColor.LightBlue);
        public static Color LightCoral => Known(KnownColor.LightCoral);
        public static Color LightCyan => Known(KnownColor.LightCyan);
        public static Color LightGoldenrodYellow => Known(KnownColor.LightGoldenrodYellow);
        public static Color LightGray => Known(KnownColor.LightGray);
        public static Color LightGreen => Known(KnownColor.LightGreen);
        public static Color LightPink => Known(KnownColor.LightPink);
        public static Color LightSeaGreen => Known(KnownColor.LightSeaGreen);
        public static Color LightSkyBlue => Known(KnownColor.LightSkyBlue);
        public static Color LightSlateGray => Known(KnownColor.LightSlateGray);
        public static Color LightSteelBlue => Known(KnownColor.LightSteelBlue);
        public static Color LightYellow => Known(KnownColor.LightYellow);
        public static Color LimeGreen => Known(KnownColor.LimeGreen);
        public static Color MediumOrchid => Known(KnownColor.MediumOrchid);
        public static Color MediumSeaGreen => Known(KnownColor.MediumSeaGreen);
        public static Color Moccasin => Known(KnownColor.Moccasin);
        public static Color OliveDrab => Known(KnownColor.OliveDrab);
        public static Color Orange => Known(KnownColor.Orange);
        public static Color OrangeRed => Known(KnownColor.OrangeRed);
        public static Color PaleGreen => Known(KnownColor.PaleGreen);
        public static Color PaleTurquoise => Known(KnownColor.PaleTurquoise);
        public static Color Pink => Known(KnownColor.Pink);
        public static Color PowderBlue => Known(KnownColor.PowderBlue);
        public static Color Red => Known(KnownColor.Red);
        public static Color RoyalBlue => Known(KnownColor.RoyalBlue);
        public static Color Salmon => Known(KnownColor.Salmon);
        public static Color SeaGreen => Known(KnownColor.SeaGreen);
        public static Color SlateBlue => Known(KnownColor.SlateBlue);
        public static Color SteelBlue => Known(KnownColor.SteelBlue);
        public static Color Teal => Known(KnownColor.Teal);
        public static Color Transparent => Known(KnownColor.Transparent);
        public static Color White => Known(KnownColor.White);
        public static Color Yellow => Known(KnownColor.Yellow);
    }

    /// <summary>
    /// This stub has only a subset of the named colors, while the library's Colors class also gives
    /// other standard names, such as AntiqueWhite and Aquamarine.
    /// </summary>
    public static class Colors
    {
        static Color Known(KnownColor known) => Color.Known(known);
        public static Color AliceBlue => Known(KnownColor.AliceBlue);
        public static Color Aqua => Known(KnownColor.Aqua);
        public static Color Beige => Known(KnownColor.Beige);
        public static Color Black => Known(KnownColor.Black);
        public static Color Blue => Known(KnownColor.Blue);
        public static Color Brown => Known(KnownColor.Brown);
        public static Color CadetBlue => Known(KnownColor.CadetBlue);
        public static Color CornflowerBlue => Known(KnownColor.CornflowerBlue);
        public static Color Crimson => Known(KnownColor.Crimson);
        public static Color DarkBlue => Known(KnownColor.DarkBlue);
        public static Color DarkCyan => Known(KnownColor.DarkCyan);
        public static Color DarkGray => Known(KnownColor.DarkGray);
        public static Color DarkGreen => Known(KnownColor.DarkGreen);
        public static Color DarkOrange => Known(KnownColor.DarkOrange);
        public static Color DarkRed => Known(KnownColor.DarkRed);
        public static Color DarkSlateBlue => Known(KnownColor.DarkSlateBlue);
        public static Color DodgerBlue => Known(KnownColor.DodgerBlue);
        public static Color Firebrick => Known(KnownColor.Firebrick);
        public static Color Gold => Known(KnownColor.Gold);
        public static Color Goldenrod => Known(KnownColor.Goldenrod);
        public static Color Gray => Known(KnownColor.Gray);
        public static Color Green => Known(KnownColor.Green);
        public static Color GreenYellow => Known(KnownColor.GreenYellow);
        public static Color IndianRed => Known(KnownColor.IndianRed);
        public static Color Khaki => Known(KnownColor.Khaki);
        public static Color LemonChiffon => Known(KnownColor.LemonChiffon);
        public static Color LightBlue => Known(KnownColor.LightBlue);
        public static Color LightCoral => Known(KnownColor.LightCoral);
        public static Color LightCyan => Known(KnownColor.LightCyan);
        public static Color LightGoldenrodYellow => Known(KnownColor.LightGoldenrodYellow);
        public static Color LightGray => Known(KnownColor.LightGray);
        public static Color LightGreen => Known(KnownColor.LightGreen);
        public static Color LightPink => Known(KnownColor.LightPink);
        public static Color LightSeaGreen => Known(KnownColor.LightSeaGreen);
        public static Color LightSkyBlue => Known(KnownColor.LightSkyBlue);
        public static Color LightSlateGray => Known(KnownColor.LightSlateGray);
        public static Color LightSteelBlue => Known(KnownColor.LightSteelBlue);
        public static Color LightYellow => Known(KnownColor.LightYellow);
        public static Color LimeGreen => Known(KnownColor.LimeGreen);
        public static Color MediumOrchid => Known(KnownColor.MediumOrchid);
        public static Color MediumSeaGreen => Known(KnownColor.MediumSeaGreen);
        public static Color Moccasin => Known(KnownColor.Moccasin);
        public static Color OliveDrab => Known(KnownColor.OliveDrab);
        public static Color Orange => Known(KnownColor.Orange);
        public static Color OrangeRed => Known(KnownColor.OrangeRed);
        public static Color PaleGreen => Known(KnownColor.PaleGreen);
        public static Color PaleTurquoise => Known(KnownColor.PaleTurquoise);
        public static Color Pink => Known(KnownColor.Pink);
        public static Color PowderBlue => Known(KnownColor.PowderBlue);
        public static Color Red => Known(KnownColor.Red);
        public static Color RoyalBlue => Known(KnownColor.RoyalBlue);
        public static Color Salmon => Known(KnownColor.Salmon);
        public static Color SeaGreen => Known(KnownColor.SeaGreen);
        public static Color SlateBlue => Known(KnownColor.SlateBlue);
        public static Color SteelBlue => Known(KnownColor.SteelBlue);
        public static Color Teal => Known(KnownColor.Teal);
        public static Color Transparent => Known(KnownColor.Transparent);
        public static Color White => Known(KnownColor.White);
        public static Color Yellow => Known(KnownColor.Yellow);
    }
}

namespace SpreadsheetGear.Internal
{
    /// <summary>The default 56 indexed colors (index 1..56).</summary>
    internal static class Palette
    {
        internal static readonly int[] Rgb =
        {
            0x000000, 0xFFFFFF, 0xFF0000, 0x00FF00, 0x0000FF, 0xFFFF00, 0xFF00FF, 0x00FFFF, 0x800000, 0x008000, 0x000080, 0x808000, 0x800080, 0x008080,
            0xC0C0C0, 0x808080, 0x9999FF, 0x993366, 0xFFFFCC, 0xCCFFFF, 0x660066, 0xFF8080, 0x0066CC, 0xCCCCFF, 0x000080, 0xFF00FF, 0xFFFF00, 0x00FFFF,
            0x800080, 0x800000, 0x008080, 0x0000FF, 0x00CCFF, 0xCCFFFF, 0xCCFFCC, 0xFFFF99, 0x99CCFF, 0xFF99CC, 0xCC99FF, 0xFFCC99, 0x3366FF, 0x33CCCC,
            0x99CC00, 0xFFCC00, 0xFF9900, 0xFF6600, 0x666699, 0x969696, 0x003366, 0x339966, 0x003300, 0x333300, 0x993300, 0x993366, 0x333399, 0x333333
        };

        public static SpreadsheetGear.Color ColorAt(int index) => ColorAt(Rgb, index);

        public static SpreadsheetGear.Color ColorAt(int[] rgb, int index) =>
            index >= 1 && index <= rgb.Length ? SpreadsheetGear.Color.FromArgb(unchecked((int)0xFF000000) | rgb[index - 1]) : SpreadsheetGear.Color.Empty;

        public static int IndexOf(SpreadsheetGear.Color color) => IndexOf(Rgb, color);

        public static int IndexOf(int[] rgb, SpreadsheetGear.Color color)
        {
            if (color.IsEmpty) return (int)XlColorIndex.xlColorIndexAutomatic;
            int best = 1; long bestDistance = long.MaxValue;
            for (int i = 0; i < rgb.Length; i++)
            {
                long dr = color.R - (rgb[i] >> 16 & 255), dg = color.G - (rgb[i] >> 8 & 255), db = color.B - (rgb[i] & 255);
                long d = dr * dr + dg * dg + db * db;
                if (d < bestDistance) { bestDistance = d; best = i + 1; }
            }
            return best;
        }
    }
}
