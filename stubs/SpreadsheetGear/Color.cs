// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// Colors of cells and fonts (ARGB), named colors, and the 56-entry indexed palette of spreadsheet files.
using System;

namespace SpreadsheetGear
{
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

        public int ToArgb() => argb;

        internal int? ToNullable() => set && A != 0 ? argb : (int?)null;
        internal static Color FromNullable(int? argb, Color automatic) => argb.HasValue ? new Color(argb.Value) : automatic;

        public bool Equals(Color other) => other.set == set && other.argb == argb;
        public override bool Equals(object obj) => obj is Color c && Equals(c);
        public override int GetHashCode() => argb;
        public static bool operator ==(Color a, Color b) => a.Equals(b);
        public static bool operator !=(Color a, Color b) => !a.Equals(b);
        public override string ToString() => set ? "Color [A=" + A + ", R=" + R + ", G=" + G + ", B=" + B + "]" : "Color [Empty]";
    }

    public static class Colors
    {
        static Color C(uint argb) => Color.FromArgb(unchecked((int)argb));
        public static Color Transparent => C(0x00FFFFFF);
        public static Color AliceBlue => C(0xFFF0F8FF);
        public static Color Black => C(0xFF000000);
        public static Color Blue => C(0xFF0000FF);
        public static Color DarkBlue => C(0xFF00008B);
        public static Color DarkGreen => C(0xFF006400);
        public static Color DarkRed => C(0xFF8B0000);
        public static Color Gray => C(0xFF808080);
        public static Color GreenYellow => C(0xFFADFF2F);
        public static Color LightBlue => C(0xFFADD8E6);
        public static Color LightGoldenrodYellow => C(0xFFFAFAD2);
        public static Color LightGray => C(0xFFD3D3D3);
        public static Color LightGreen => C(0xFF90EE90);
        public static Color LightSteelBlue => C(0xFFB0C4DE);
        public static Color LightYellow => C(0xFFFFFFE0);
        public static Color Orange => C(0xFFFFA500);
        public static Color OrangeRed => C(0xFFFF4500);
        public static Color Pink => C(0xFFFFC0CB);
        public static Color Red => C(0xFFFF0000);
        public static Color Salmon => C(0xFFFA8072);
        public static Color White => C(0xFFFFFFFF);
        public static Color Yellow => C(0xFFFFFF00);
    }

    /// <summary>The default 56 indexed colors (index 1..56).</summary>
    internal static class Palette
    {
        static readonly int[] Rgb =
        {
            0x000000, 0xFFFFFF, 0xFF0000, 0x00FF00, 0x0000FF, 0xFFFF00, 0xFF00FF, 0x00FFFF, 0x800000, 0x008000, 0x000080, 0x808000, 0x800080, 0x008080,
            0xC0C0C0, 0x808080, 0x9999FF, 0x993366, 0xFFFFCC, 0xCCFFFF, 0x660066, 0xFF8080, 0x0066CC, 0xCCCCFF, 0x000080, 0xFF00FF, 0xFFFF00, 0x00FFFF,
            0x800080, 0x800000, 0x008080, 0x0000FF, 0x00CCFF, 0xCCFFFF, 0xCCFFCC, 0xFFFF99, 0x99CCFF, 0xFF99CC, 0xCC99FF, 0xFFCC99, 0x3366FF, 0x33CCCC,
            0x99CC00, 0xFFCC00, 0xFF9900, 0xFF6600, 0x666699, 0x969696, 0x003366, 0x339966, 0x003300, 0x333300, 0x993300, 0x993366, 0x333399, 0x333333
        };

        public static Color ColorAt(int index) => index >= 1 && index <= Rgb.Length ? Color.FromArgb(unchecked((int)0xFF000000) | Rgb[index - 1]) : Color.Empty;

        public static int IndexOf(Color color)
        {
            if (color.IsEmpty) return (int)XlColorIndex.xlColorIndexAutomatic;
            int best = 1; long bestDistance = long.MaxValue;
            for (int i = 0; i < Rgb.Length; i++)
            {
                long dr = color.R - (Rgb[i] >> 16 & 255), dg = color.G - (Rgb[i] >> 8 & 255), db = color.B - (Rgb[i] & 255);
                long d = dr * dr + dg * dg + db * db;
                if (d < bestDistance) { bestDistance = d; best = i + 1; }
            }
            return best;
        }
    }
}
