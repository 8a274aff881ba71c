// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// The format of a cell as plain values, read from and written to NPOI cell styles (styles are shared through a cache).
using System;
using System.Collections.Generic;
using System.Text;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using NPOI.XSSF.UserModel;
using NPOI.XSSF.UserModel.Extensions;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear.Internal
{
    internal sealed class BorderFormat
    {
        public LineStyle LineStyle = LineStyle.None;
        public BorderWeight Weight = BorderWeight.Thin;
        public int? Color;
        public BorderFormat Clone() => (BorderFormat)MemberwiseClone();
        public string Key => (int)LineStyle + "." + (int)Weight + "." + Color;
    }

    internal sealed class CellFormat
    {
        public string NumberFormat = "General";
        public string FontName = "Calibri";
        public double FontSize = 11;
        public bool Bold, Italic, Strikethrough;
        public UnderlineStyle Underline = UnderlineStyle.None;
        public int? FontColor;
        public int? InteriorColor;
        public Pattern Pattern = Pattern.None;
        public HAlign HAlign = HAlign.General;
        public VAlign VAlign = VAlign.Bottom;
        public bool WrapText, ShrinkToFit, Locked = true, FormulaHidden;
        public int Orientation, Indent;
        public BorderFormat Left = new BorderFormat(), Top = new BorderFormat(), Right = new BorderFormat(), Bottom = new BorderFormat(), Diagonal = new BorderFormat();
        public bool DiagonalUp, DiagonalDown;

        public CellFormat Clone()
        {
            var f = (CellFormat)MemberwiseClone();
            f.Left = Left.Clone(); f.Top = Top.Clone(); f.Right = Right.Clone(); f.Bottom = Bottom.Clone(); f.Diagonal = Diagonal.Clone();
            return f;
        }

        public string FontKey => FontName + "|" + FontSize + "|" + Bold + Italic + Strikethrough + "|" + (int)Underline + "|" + FontColor;

        public string Key
        {
            get
            {
                var sb = new StringBuilder();
                sb.Append(NumberFormat).Append('|').Append(FontKey).Append('|').Append(InteriorColor).Append('|').Append((int)Pattern)
                  .Append('|').Append((int)HAlign).Append((int)VAlign).Append(WrapText).Append(ShrinkToFit).Append(Locked).Append(FormulaHidden)
                  .Append('|').Append(Orientation).Append('|').Append(Indent)
                  .Append('|').Append(Left.Key).Append('|').Append(Top.Key).Append('|').Append(Right.Key).Append('|').Append(Bottom.Key)
                  .Append('|').Append(Diagonal.Key).Append(DiagonalUp).Append(DiagonalDown);
                return sb.ToString();
            }
        }
    }

    internal static class FormatModel
    {
        /// <summary>Per workbook: formats read from style indexes, and styles made for format keys.</summary>
        internal sealed class Cache
        {
            public readonly Dictionary<short, CellFormat> Formats = new Dictionary<short, CellFormat>();
            public readonly Dictionary<string, ICellStyle> Styles = new Dictionary<string, ICellStyle>();
            public readonly Dictionary<string, NPOI.SS.UserModel.IFont> Fonts = new Dictionary<string, NPOI.SS.UserModel.IFont>();
        }

        /// <summary>The format of a cell, or of the row/column/sheet style a new cell there would get.</summary>
        public static CellFormat Read(Workbook wb, ICell cell, Worksheet ws = null, int row = -1, int col = -1)
        {
            ICellStyle style = cell?.CellStyle;
            if (cell == null && ws != null)
                style = ws.Sheet.GetRow(row)?.RowStyle ?? ws.Sheet.GetColumnStyle(col) ?? ws.DefaultStyle;
            return Read(wb, style ?? wb.Book.GetCellStyleAt(0));
        }

        public static CellFormat Read(Workbook wb, ICellStyle style)
        {
            if (wb.FormatCache.Formats.TryGetValue(style.Index, out var known)) return known;
            var f = new CellFormat();
            var book = wb.Book;
            f.NumberFormat = style.GetDataFormatString() ?? "General";
            var font = style.GetFont(book);
            f.FontName = font.FontName;
            f.FontSize = font.FontHeightInPoints;
            f.Bold = font.IsBold;
            f.Italic = font.IsItalic;
            f.Strikethrough = font.IsStrikeout;
            // Every underline other than none or double, accounting underlines included, is read
            // back as Single in this stub, unlike SpreadsheetGear, which reports SingleAccounting
            // and DoubleAccounting as such.
            f.Underline = font.Underline == FontUnderlineType.Double ? UnderlineStyle.Double : font.Underline == FontUnderlineType.None ? UnderlineStyle.None : UnderlineStyle.Single;
            f.FontColor = font is XSSFFont xf ? Argb(xf.GetXSSFColor()) : PaletteArgb(book, font.Color, true);
            if (style.FillPattern != FillPattern.NoFill)
            {
                f.Pattern = PatternOf(style.FillPattern);
                f.InteriorColor = style is XSSFCellStyle xs ? Argb(xs.FillForegroundXSSFColor) : PaletteArgb(book, style.FillForegroundColor, false);
            }
            f.HAlign = HAlignOf(style.Alignment);
            f.VAlign = VAlignOf(style.VerticalAlignment);
            f.WrapText = style.WrapText;
            f.ShrinkToFit = style.ShrinkToFit;
            f.Locked = style.IsLocked;
            f.FormulaHidden = style.IsHidden;
            f.Orientation = style.Rotation;
            f.Indent = style.Indention;
            ReadBorder(book, style, f.Left, style.BorderLeft, style.LeftBorderColor, BorderSide.LEFT);
            ReadBorder(book, style, f.Top, style.BorderTop, style.TopBorderColor, BorderSide.TOP);
            ReadBorder(book, style, f.Right, style.BorderRight, style.RightBorderColor, BorderSide.RIGHT);
            ReadBorder(book, style, f.Bottom, style.BorderBottom, style.BottomBorderColor, BorderSide.BOTTOM);
            ReadBorder(book, style, f.Diagonal, style.BorderDiagonalLineStyle, style.BorderDiagonalColor, BorderSide.DIAGONAL);
            f.DiagonalUp = style.BorderDiagonal == BorderDiagonal.Forward || style.BorderDiagonal == BorderDiagonal.Both;
            f.DiagonalDown = style.BorderDiagonal == BorderDiagonal.Backward || style.BorderDiagonal == BorderDiagonal.Both;
            wb.FormatCache.Formats[style.Index] = f;
            return f;
        }

        static void ReadBorder(NPOI.SS.UserModel.IWorkbook book, ICellStyle style, BorderFormat b, BorderStyle line, short colorIndex, BorderSide side)
        {
            switch (line)
            {
                case BorderStyle.None: b.LineStyle = LineStyle.None; break;
                case BorderStyle.Dashed: case BorderStyle.MediumDashed: b.LineStyle = LineStyle.Dash; break;
                case BorderStyle.Dotted: case BorderStyle.Hair: b.LineStyle = LineStyle.Dot; break;
                case BorderStyle.DashDot: case BorderStyle.MediumDashDot: b.LineStyle = LineStyle.DashDot; break;
                case BorderStyle.DashDotDot: case BorderStyle.MediumDashDotDot: b.LineStyle = LineStyle.DashDotDot; break;
                case BorderStyle.SlantedDashDot: b.LineStyle = LineStyle.SlantDashDot; break;
                case BorderStyle.Double: b.LineStyle = LineStyle.Double; break;
                default: b.LineStyle = LineStyle.Continuous; break;
            }
            switch (line)
            {
                case BorderStyle.Hair: b.Weight = BorderWeight.Hairline; break;
                case BorderStyle.Medium: case BorderStyle.MediumDashed: case BorderStyle.MediumDashDot: case BorderStyle.MediumDashDotDot: b.Weight = BorderWeight.Medium; break;
                case BorderStyle.Thick: case BorderStyle.Double: b.Weight = BorderWeight.Thick; break;
                default: b.Weight = BorderWeight.Thin; break;
            }
            if (line != BorderStyle.None)
                b.Color = style is XSSFCellStyle xs ? Argb(xs.GetBorderColor(side)) : PaletteArgb(book, colorIndex, true);
        }

        static int? Argb(XSSFColor c)
        {
            if (c == null) return null;
            byte[] rgb = null;
            try { rgb = c.RGB; } catch (Exception) { }
            if (rgb == null || rgb.Length < 3) return null;
            return unchecked((int)0xFF000000) | rgb[0] << 16 | rgb[1] << 8 | rgb[2];
        }

        static int? PaletteArgb(NPOI.SS.UserModel.IWorkbook book, short index, bool automaticIsNull)
        {
            if (index == NPOI.HSSF.Util.HSSFColor.Automatic.Index || index == 0x7FFF) return null;
            var hb = book as HSSFWorkbook;
            var c = hb?.GetCustomPalette().GetColor(index);
            if (c == null) return null;
            var rgb = c.RGB;
            return unchecked((int)0xFF000000) | rgb[0] << 16 | rgb[1] << 8 | rgb[2];
        }

        /// <summary>The NPOI style for a format, made once per workbook and format.</summary>
        public static ICellStyle StyleFor(Workbook wb, CellFormat f)
        {
            string key = f.Key;
            if (wb.FormatCache.Styles.TryGetValue(key, out var existing)) return existing;
            var book = wb.Book;
            var style = book.CreateCellStyle();
            style.DataFormat = book.CreateDataFormat().GetFormat(f.NumberFormat);
            style.SetFont(FontFor(wb, f));
            if (f.Pattern != Pattern.None && f.InteriorColor.HasValue)
            {
                style.FillPattern = FillOf(f.Pattern);
                if (style is XSSFCellStyle xs) xs.SetFillForegroundColor(XColor(f.InteriorColor.Value));
                else style.FillForegroundColor = PaletteIndex(book, f.InteriorColor.Value);
            }
            style.Alignment = AlignmentOf(f.HAlign);
            style.VerticalAlignment = VerticalOf(f.VAlign);
            style.WrapText = f.WrapText;
            style.ShrinkToFit = f.ShrinkToFit;
            style.IsLocked = f.Locked;
            style.IsHidden = f.FormulaHidden;
            style.Rotation = (short)Math.Max(-90, Math.Min(90, f.Orientation));
            style.Indention = (short)f.Indent;
            style.BorderLeft = BorderOf(f.Left); style.BorderTop = BorderOf(f.Top); style.BorderRight = BorderOf(f.Right); style.BorderBottom = BorderOf(f.Bottom);
            SetBorderColor(book, style, f.Left, BorderSide.LEFT, i => style.LeftBorderColor = i);
            SetBorderColor(book, style, f.Top, BorderSide.TOP, i => style.TopBorderColor = i);
            SetBorderColor(book, style, f.Right, BorderSide.RIGHT, i => style.RightBorderColor = i);
            SetBorderColor(book, style, f.Bottom, BorderSide.BOTTOM, i => style.BottomBorderColor = i);
            // Only the diagonal's line style and direction are written here. The color kept in
            // f.Diagonal is not passed to the style in this stub, so a diagonal border loses its
            // color, unlike SpreadsheetGear, which keeps a color set on a diagonal border.
            if ((f.DiagonalUp || f.DiagonalDown) && f.Diagonal.LineStyle != LineStyle.None)
            {
                style.BorderDiagonalLineStyle = BorderOf(f.Diagonal);
                style.BorderDiagonal = f.DiagonalUp && f.DiagonalDown ? BorderDiagonal.Both : f.DiagonalUp ? BorderDiagonal.Forward : BorderDiagonal.Backward;
            }
            wb.FormatCache.Styles[key] = style;
            wb.FormatCache.Formats[style.Index] = f.Clone();
            return style;
        }

        static void SetBorderColor(NPOI.SS.UserModel.IWorkbook book, ICellStyle style, BorderFormat b, BorderSide side, Action<short> setIndex)
        {
            if (b.LineStyle == LineStyle.None || !b.Color.HasValue) return;
            if (style is XSSFCellStyle xs) xs.SetBorderColor(side, XColor(b.Color.Value));
            else setIndex(PaletteIndex(book, b.Color.Value));
        }

        static NPOI.SS.UserModel.IFont FontFor(Workbook wb, CellFormat f)
        {
            string key = f.FontKey;
            if (wb.FormatCache.Fonts.TryGetValue(key, out var font)) return font;
            var book = wb.Book;
            font = book.CreateFont();
            font.FontName = f.FontName;
            font.FontHeightInPoints = Math.Max(1, f.FontSize);
            font.IsBold = f.Bold;
            font.IsItalic = f.Italic;
            font.IsStrikeout = f.Strikethrough;
            // SingleAccounting is saved as a plain single underline and DoubleAccounting as a
            // plain double one in this stub, so the accounting look is lost, unlike
            // SpreadsheetGear, which keeps both accounting styles.
            font.Underline = f.Underline == UnderlineStyle.None ? FontUnderlineType.None : f.Underline == UnderlineStyle.Double || f.Underline == UnderlineStyle.DoubleAccounting ? FontUnderlineType.Double : FontUnderlineType.Single;
            if (f.FontColor.HasValue)
            {
                if (font is XSSFFont xf) xf.SetColor(XColor(f.FontColor.Value));
                else font.Color = PaletteIndex(book, f.FontColor.Value);
            }
            wb.FormatCache.Fonts[key] = font;
            return font;
        }

        static XSSFColor XColor(int argb) => new XSSFColor(new[] { (byte)(argb >> 16), (byte)(argb >> 8), (byte)argb });

        static short PaletteIndex(NPOI.SS.UserModel.IWorkbook book, int argb)
        {
            var palette = ((HSSFWorkbook)book).GetCustomPalette();
            var c = palette.FindSimilarColor((byte)(argb >> 16), (byte)(argb >> 8), (byte)argb);
            return c?.Indexed ?? NPOI.HSSF.Util.HSSFColor.Automatic.Index;
        }

        /// <summary>Changes the format of one cell.</summary>
        public static void Apply(Workbook wb, ICell cell, Action<CellFormat> change)
        {
            var f = Read(wb, cell.CellStyle ?? wb.Book.GetCellStyleAt(0)).Clone();
            change(f);
            cell.CellStyle = StyleFor(wb, f);
        }

        public static ICellStyle Changed(Workbook wb, ICellStyle style, Action<CellFormat> change)
        {
            var f = Read(wb, style ?? wb.Book.GetCellStyleAt(0)).Clone();
            change(f);
            return StyleFor(wb, f);
        }

        static BorderStyle BorderOf(BorderFormat b)
        {
            bool medium = b.Weight == BorderWeight.Medium, thick = b.Weight == BorderWeight.Thick;
            switch (b.LineStyle)
            {
                case LineStyle.None: return BorderStyle.None;
                case LineStyle.Dash: return medium || thick ? BorderStyle.MediumDashed : BorderStyle.Dashed;
                case LineStyle.Dot: return b.Weight == BorderWeight.Hairline ? BorderStyle.Hair : BorderStyle.Dotted;
                case LineStyle.DashDot: return medium || thick ? BorderStyle.MediumDashDot : BorderStyle.DashDot;
                case LineStyle.DashDotDot: return medium || thick ? BorderStyle.MediumDashDotDot : BorderStyle.DashDotDot;
                case LineStyle.SlantDashDot: return BorderStyle.SlantedDashDot;
                case LineStyle.Double: return BorderStyle.Double;
                default: return thick ? BorderStyle.Thick : medium ? BorderStyle.Medium : b.Weight == BorderWeight.Hairline ? BorderStyle.Hair : BorderStyle.Thin;
            }
        }

        static Pattern PatternOf(FillPattern p)
        {
            switch (p)
            {
                case FillPattern.SolidForeground: return Pattern.Solid;
                case FillPattern.FineDots: return Pattern.Gray16;
                case FillPattern.SparseDots: return Pattern.Gray8;
                case FillPattern.ThinHorizontalBands: return Pattern.LightHorizontal;
                case FillPattern.ThinVerticalBands: return Pattern.LightVertical;
                case FillPattern.ThickHorizontalBands: return Pattern.Horizontal;
                case FillPattern.ThickVerticalBands: return Pattern.Vertical;
                case FillPattern.ThinBackwardDiagonals: return Pattern.LightDown;
                case FillPattern.ThinForwardDiagonals: return Pattern.LightUp;
                case FillPattern.ThickBackwardDiagonals: return Pattern.Down;
                case FillPattern.ThickForwardDiagonals: return Pattern.Up;
                case FillPattern.Squares: return Pattern.Grid;
                case FillPattern.Diamonds: return Pattern.CrissCross;
                case FillPattern.LessDots: return Pattern.Gray25;
                case FillPattern.LeastDots: return Pattern.Gray50;
                case FillPattern.AltBars: return Pattern.Gray75;
                default: return Pattern.Solid;
            }
        }

        /// <summary>
        /// Checker and SemiGray75 have no case and fall through to the default, so this stub saves
        /// them as a solid fill, unlike SpreadsheetGear, which keeps them as patterns.
        /// </summary>
        static FillPattern FillOf(Pattern p)
        {
            switch (p)
            {
                case Pattern.Gray16: return FillPattern.FineDots;
                case Pattern.Gray8: return FillPattern.SparseDots;
                case Pattern.LightHorizontal: return FillPattern.ThinHorizontalBands;
                case Pattern.LightVertical: return FillPattern.ThinVerticalBands;
                case Pattern.Horizontal: return FillPattern.ThickHorizontalBands;
                case Pattern.Vertical: return FillPattern.ThickVerticalBands;
                case Pattern.LightDown: return FillPattern.ThinBackwardDiagonals;
                case Pattern.LightUp: return FillPattern.ThinForwardDiagonals;
                case Pattern.Down: return FillPattern.ThickBackwardDiagonals;
                case Pattern.Up: return FillPattern.ThickForwardDiagonals;
                case Pattern.Grid: return FillPattern.Squares;
                case Pattern.CrissCross: return FillPattern.Diamonds;
                case Pattern.Gray25: return FillPattern.LessDots;
                case Pattern.Gray50: return FillPattern.LeastDots;
                case Pattern.Gray75: return FillPattern.AltBars;
                default: return FillPattern.SolidForeground;
            }
        }

        static HAlign HAlignOf(HorizontalAlignment a)
        {
            switch (a)
            {
                case HorizontalAlignment.Left: return HAlign.Left;
                case HorizontalAlignment.Center: return HAlign.Center;
                case HorizontalAlignment.Right: return HAlign.Right;
                case HorizontalAlignment.Fill: return HAlign.Fill;
                case HorizontalAlignment.Justify: return HAlign.Justify;
                case HorizontalAlignment.CenterSelection: return HAlign.CenterAcrossSelection;
                case HorizontalAlignment.Distributed: return HAlign.Distributed;
                default: return HAlign.General;
            }
        }

        static HorizontalAlignment AlignmentOf(HAlign a)
        {
            switch (a)
            {
                case HAlign.Left: return HorizontalAlignment.Left;
                case HAlign.Center: return HorizontalAlignment.Center;
                case HAlign.Right: return HorizontalAlignment.Right;
                case HAlign.Fill: return HorizontalAlignment.Fill;
                case HAlign.Justify: return HorizontalAlignment.Justify;
                case HAlign.CenterAcrossSelection: return HorizontalAlignment.CenterSelection;
                case HAlign.Distributed: return HorizontalAlignment.Distributed;
                default: return HorizontalAlignment.General;
            }
        }

        static VAlign VAlignOf(VerticalAlignment a)
        {
            switch (a)
            {
                case VerticalAlignment.Top: return VAlign.Top;
                case VerticalAlignment.Center: return VAlign.Center;
                case VerticalAlignment.Justify: return VAlign.Justify;
                case VerticalAlignment.Distributed: return VAlign.Distributed;
                default: return VAlign.Bottom;
            }
        }

        static VerticalAlignment VerticalOf(VAlign a)
        {
            switch (a)
            {
                case VAlign.Top: return VerticalAlignment.Top;
                case VAlign.Center: return VerticalAlignment.Center;
                case VAlign.Justify: return VerticalAlignment.Justify;
                case VAlign.Distributed: return VerticalAlignment.Distributed;
                default: return VerticalAlignment.Bottom;
            }
        }
    }
}
