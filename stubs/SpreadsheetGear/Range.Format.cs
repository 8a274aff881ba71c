// Stand-in for the SpreadsheetGear library (outside code not served on NuGet), handing cells/formulas/files to NPOI.
// Range formatting: each setter changes the NPOI style of every cell (or of whole rows/columns) in the range.
using System;
using System.Collections.Generic;
using System.Linq;
using NPOI.SS.UserModel;
using SpreadsheetGear.Internal;

namespace SpreadsheetGear
{
    public interface IFont
    {
        string Name { get; set; }
        double Size { get; set; }
        bool Bold { get; set; }
        bool Italic { get; set; }
        bool Strikethrough { get; set; }
        bool Superscript { get; set; }
        bool Subscript { get; set; }
        UnderlineStyle Underline { get; set; }
        Color Color { get; set; }
        int ColorIndex { get; set; }
        bool OutlineFont { get; set; }
        bool Shadow { get; set; }
        int ThemeColor { get; set; }
        bool NameDefined { get; }
        bool SizeDefined { get; }
        bool BoldDefined { get; }
        bool ItalicDefined { get; }
        bool StrikethroughDefined { get; }
        bool UnderlineDefined { get; }
        bool ColorDefined { get; }
        bool SuperscriptDefined { get; }
        bool SubscriptDefined { get; }
    }

    public interface IInterior
    {
        Color Color { get; set; }
        int ColorIndex { get; set; }
        Pattern Pattern { get; set; }
        Color PatternColor { get; set; }
        int PatternColorIndex { get; set; }
        bool ColorDefined { get; }
        bool PatternDefined { get; }
        bool PatternColorDefined { get; }
    }

    public interface IBorder
    {
        LineStyle LineStyle { get; set; }
        BorderWeight Weight { get; set; }
        Color Color { get; set; }
        int ColorIndex { get; set; }
        bool LineStyleDefined { get; }
        bool WeightDefined { get; }
        bool ColorDefined { get; }
    }

    public interface IBorders : IBorder
    {
        IBorder this[BordersIndex index] { get; }
    }
}

namespace SpreadsheetGear.Internal
{
    internal sealed partial class Range
    {
        /// <summary>The format of the top-left cell.</summary>
        internal CellFormat FirstFormat => FormatAt(A.Row1, A.Col1);

        internal CellFormat FormatAt(int row, int col) => FormatModel.Read(Book, CellAccess.GetCell(Ws, row, col), Ws, row, col);

        /// <summary>Changes the format of every cell in the range; whole rows and columns also keep it for later cells.</summary>
        internal void ApplyFormat(Action<CellFormat> change) => ApplyFormat((f, r, c) => change(f));

        internal void ApplyFormat(Action<CellFormat, int, int> change)
        {
            foreach (var a in AreaList)
            {
                if (a.IsEntireRows && a.IsEntireColumns)
                {
                    foreach (var cell in new Range(Ws, a).ExistingCells()) FormatModel.Apply(Book, cell, f => change(f, cell.RowIndex, cell.ColumnIndex));
                    foreach (IRow row in Ws.Sheet) if (row.RowStyle != null) row.RowStyle = FormatModel.Changed(Book, row.RowStyle, f => change(f, row.RowNum, 0));
                    Ws.DefaultStyle = FormatModel.Changed(Book, Ws.DefaultStyle, f => change(f, 0, 0));
                }
                else if (a.IsEntireRows)
                {
                    for (int r = a.Row1; r <= a.Row2; r++)
                    {
                        var row = Ws.Sheet.GetRow(r) ?? Ws.Sheet.CreateRow(r);
                        foreach (var cell in row.Cells.ToArray()) FormatModel.Apply(Book, cell, f => change(f, cell.RowIndex, cell.ColumnIndex));
                        int rr = r;
                        row.RowStyle = FormatModel.Changed(Book, row.RowStyle ?? Ws.DefaultStyle, f => change(f, rr, 0));
                    }
                }
                else if (a.IsEntireColumns)
                {
                    foreach (var cell in new Range(Ws, a).ExistingCells()) FormatModel.Apply(Book, cell, f => change(f, cell.RowIndex, cell.ColumnIndex));
                    for (int c = a.Col1; c <= a.Col2; c++)
                    {
                        int cc = c;
                        Ws.Sheet.SetDefaultColumnStyle(c, FormatModel.Changed(Book, Ws.Sheet.GetColumnStyle(c) ?? Ws.DefaultStyle, f => change(f, 0, cc)));
                    }
                }
                else if ((long)a.RowCount * a.ColumnCount > 2000000)
                {
                    foreach (var cell in new Range(Ws, a).ExistingCells()) FormatModel.Apply(Book, cell, f => change(f, cell.RowIndex, cell.ColumnIndex));
                }
                else
                {
                    for (int r = a.Row1; r <= a.Row2; r++)
                        for (int c = a.Col1; c <= a.Col2; c++)
                        {
                            int rr = r, cc = c;
                            FormatModel.Apply(Book, CellAccess.GetOrCreate(Ws, r, c), f => change(f, rr, cc));
                        }
                }
            }
            Book.Touch();
        }

        public IFont Font => new RangeFont(this);
        public IInterior Interior => new RangeInterior(this);
        public IBorders Borders => new RangeBorders(this);

        public HAlign HorizontalAlignment { get => FirstFormat.HAlign; set => ApplyFormat(f => f.HAlign = value); }
        public VAlign VerticalAlignment { get => FirstFormat.VAlign; set => ApplyFormat(f => f.VAlign = value); }
        public bool WrapText { get => FirstFormat.WrapText; set => ApplyFormat(f => f.WrapText = value); }
        public bool ShrinkToFit { get => FirstFormat.ShrinkToFit; set => ApplyFormat(f => f.ShrinkToFit = value); }
        public int Orientation { get => FirstFormat.Orientation; set => ApplyFormat(f => f.Orientation = value); }
        public int IndentLevel { get => FirstFormat.Indent; set => ApplyFormat(f => f.Indent = value); }
        public bool Locked { get => FirstFormat.Locked; set => ApplyFormat(f => f.Locked = value); }
        public bool AllowEdit => !Ws.ProtectContents || Positions().All(p => !FormatAt(p.Row, p.Col).Locked);
        public bool FormulaHidden { get => FirstFormat.FormulaHidden; set => ApplyFormat(f => f.FormulaHidden = value); }
        /// <summary>
        /// ReadingOrder and AddIndent are kept only on this Range object and never reach the cells'
        /// styles. Each new Range over the same cells starts again from Context and false.
        /// SpreadsheetGear stores both in the cell format.
        /// </summary>
        public ReadingOrder ReadingOrder { get; set; } = ReadingOrder.Context;
        public bool AddIndent { get; set; }

        /// <summary>True when every cell of the range has the same value of a format property.</summary>
        internal bool Uniform(Func<CellFormat, object> part)
        {
            object first = part(FirstFormat);
            // For a range of more than 100000 cells, only cells that exist in the NPOI sheet are
            // compared. A cell never created is skipped even when its style differs from the first
            // cell's, so this can answer true where SpreadsheetGear, which considers every cell,
            // answers false.
            IEnumerable<(int, int)> cells = CellCount <= 100000 ? Positions() : ExistingCells().Select(c => (c.RowIndex, c.ColumnIndex));
            foreach (var (r, c) in cells) if (!Equals(part(FormatAt(r, c)), first)) return false;
            return true;
        }

        public bool NumberFormatDefined => Uniform(f => f.NumberFormat);
        public bool HorizontalAlignmentDefined => Uniform(f => f.HAlign);
        public bool VerticalAlignmentDefined => Uniform(f => f.VAlign);
        public bool WrapTextDefined => Uniform(f => f.WrapText);
        public bool ShrinkToFitDefined => Uniform(f => f.ShrinkToFit);
        public bool OrientationDefined => Uniform(f => f.Orientation);
        public bool LockedDefined => Uniform(f => f.Locked);
        public bool FormulaHiddenDefined => Uniform(f => f.FormulaHidden);

        public bool MergeCellsDefined
        {
            get
            {
                bool first = MergeCells;
                // Only the first 100000 positions are compared, so a difference past them is not
                // seen, unlike SpreadsheetGear, which checks the whole range.
                foreach (var (r, c) in Positions().Take(100000)) if (Ws.MergedAt(r, c).HasValue != first) return false;
                return true;
            }
        }

        public bool RowHeightDefined
        {
            get
            {
                double first = RowHeight;
                // Only the first area's rows up to the first row plus 10000 are compared, so a
                // different height further down still gives true here. SpreadsheetGear looks at
                // every row of the range.
                for (int r = A.Row1; r <= Math.Min(A.Row2, A.Row1 + 10000); r++) if (Ws.RowHeight(r) != first) return false;
                return true;
            }
        }

        public bool ColumnWidthDefined
        {
            get
            {
                double first = ColumnWidth;
                // Only the first area's columns up to the first column plus 1000 are compared. A
                // different width past that still gives true.
                for (int c = A.Col1; c <= Math.Min(A.Col2, A.Col1 + 1000); c++) if (Ws.ColumnWidth(c) != first) return false;
                return true;
            }
        }
    }

    internal sealed class RangeFont : IFont
    {
        readonly Range range;
        public RangeFont(Range range) { this.range = range; }
        CellFormat F => range.FirstFormat;
        public string Name { get => F.FontName; set => range.ApplyFormat(f => f.FontName = value); }
        public double Size { get => F.FontSize; set => range.ApplyFormat(f => f.FontSize = value); }
        public bool Bold { get => F.Bold; set => range.ApplyFormat(f => f.Bold = value); }
        public bool Italic { get => F.Italic; set => range.ApplyFormat(f => f.Italic = value); }
        public bool Strikethrough { get => F.Strikethrough; set => range.ApplyFormat(f => f.Strikethrough = value); }
        /// <summary>
        /// Superscript and Subscript are plain fields of this RangeFont, and Range.Font builds a
        /// new RangeFont on every read. A set value is therefore lost and never changes any cell,
        /// whereas in SpreadsheetGear these properties change the font of the cells.
        /// </summary>
        public bool Superscript { get; set; }
        public bool Subscript { get; set; }
        public UnderlineStyle Underline { get => F.Underline; set => range.ApplyFormat(f => f.Underline = value); }
        public Color Color { get => Color.FromNullable(F.FontColor, Colors.Black); set => range.ApplyFormat(f => f.FontColor = value.ToNullable()); }
        public int ColorIndex { get => Palette.IndexOf(Color); set => Color = Palette.ColorAt(value); }
        public bool OutlineFont { get; set; }
        public bool Shadow { get; set; }
        public int ThemeColor { get; set; }
        public bool NameDefined => range.Uniform(f => f.FontName);
        public bool SizeDefined => range.Uniform(f => f.FontSize);
        public bool BoldDefined => range.Uniform(f => f.Bold);
        public bool ItalicDefined => range.Uniform(f => f.Italic);
        public bool StrikethroughDefined => range.Uniform(f => f.Strikethrough);
        public bool UnderlineDefined => range.Uniform(f => f.Underline);
        public bool ColorDefined => range.Uniform(f => f.FontColor);
        /// <summary>
        /// Both are fixed at true without reading any cell, since superscript and subscript are not
        /// kept in the cell format in this stub.
        /// </summary>
        public bool SuperscriptDefined => true;
        public bool SubscriptDefined => true;
    }

    internal sealed class RangeInterior : IInterior
    {
        readonly Range range;
        public RangeInterior(Range range) { this.range = range; }
        CellFormat F => range.FirstFormat;
        public Color Color
        {
            get => F.Pattern == Pattern.None ? Colors.White : Color.FromNullable(F.InteriorColor, Colors.White);
            set => range.ApplyFormat(f =>
            {
                f.InteriorColor = value.ToNullable();
                if (!f.InteriorColor.HasValue) f.Pattern = Pattern.None;
                else if (f.Pattern == Pattern.None) f.Pattern = Pattern.Solid;
            });
        }
        public int ColorIndex
        {
            get => F.Pattern == Pattern.None ? (int)XlColorIndex.xlColorIndexNone : Palette.IndexOf(Color);
            set { if (value < 0) range.ApplyFormat(f => { f.Pattern = Pattern.None; f.InteriorColor = null; }); else Color = Palette.ColorAt(value); }
        }
        public Pattern Pattern
        {
            get => F.Pattern;
            set => range.ApplyFormat(f => { f.Pattern = value; if (value != Pattern.None && !f.InteriorColor.HasValue) f.InteriorColor = Colors.White.ToArgb(); });
        }
        /// <summary>
        /// PatternColor lives only on this RangeInterior, and Range.Interior gives a new one on
        /// every read. A value set here is lost and the cells keep their pattern color, unlike
        /// SpreadsheetGear, which writes it to the cells' format.
        /// </summary>
        public Color PatternColor { get; set; } = Colors.Black;
        public int PatternColorIndex { get => Palette.IndexOf(PatternColor); set => PatternColor = Palette.ColorAt(value); }
        public bool ColorDefined => range.Uniform(f => f.InteriorColor);
        public bool PatternDefined => range.Uniform(f => f.Pattern);
        /// <summary>
        /// Fixed at true, with no cell compared.
        /// </summary>
        public bool PatternColorDefined => true;
    }

    /// <summary>The borders of a range: edges, inside lines and diagonals.</summary>
    internal sealed class RangeBorders : IBorders
    {
        readonly Range range;
        public RangeBorders(Range range) { this.range = range; }

        public IBorder this[BordersIndex index] => new RangeBorder(range, index);

        static readonly BordersIndex[] All = { BordersIndex.EdgeLeft, BordersIndex.EdgeTop, BordersIndex.EdgeRight, BordersIndex.EdgeBottom, BordersIndex.InsideHorizontal, BordersIndex.InsideVertical };

        public LineStyle LineStyle { get => this[BordersIndex.EdgeTop].LineStyle; set { foreach (var i in All) this[i].LineStyle = value; } }
        public BorderWeight Weight { get => this[BordersIndex.EdgeTop].Weight; set { foreach (var i in All) this[i].Weight = value; } }
        public Color Color { get => this[BordersIndex.EdgeTop].Color; set { foreach (var i in All) this[i].Color = value; } }
        public int ColorIndex { get => Palette.IndexOf(Color); set => Color = Palette.ColorAt(value); }
        public bool LineStyleDefined => this[BordersIndex.EdgeTop].LineStyleDefined;
        public bool WeightDefined => this[BordersIndex.EdgeTop].WeightDefined;
        public bool ColorDefined => this[BordersIndex.EdgeTop].ColorDefined;
    }

    internal sealed class RangeBorder : IBorder
    {
        readonly Range range;
        readonly BordersIndex index;
        public RangeBorder(Range range, BordersIndex index) { this.range = range; this.index = index; }

        /// <summary>Changes the sides of the cells that make up this border line.</summary>
        void Change(Action<BorderFormat> change)
        {
            foreach (var a in range.AreaList)
            {
                new Range(range.Ws, a).ApplyFormat((f, r, c) =>
                {
                    switch (index)
                    {
                        case BordersIndex.EdgeLeft: if (c == a.Col1) change(f.Left); break;
                        case BordersIndex.EdgeRight: if (c == a.Col2) change(f.Right); break;
                        case BordersIndex.EdgeTop: if (r == a.Row1) change(f.Top); break;
                        case BordersIndex.EdgeBottom: if (r == a.Row2) change(f.Bottom); break;
                        case BordersIndex.InsideHorizontal: if (r < a.Row2) change(f.Bottom); if (r > a.Row1) change(f.Top); break;
                        case BordersIndex.InsideVertical: if (c < a.Col2) change(f.Right); if (c > a.Col1) change(f.Left); break;
                        case BordersIndex.DiagonalDown: change(f.Diagonal); f.DiagonalDown = true; break;
                        case BordersIndex.DiagonalUp: change(f.Diagonal); f.DiagonalUp = true; break;
                    }
                });
            }
        }

        BorderFormat Current
        {
            get
            {
                var a = range.A;
                switch (index)
                {
                    case BordersIndex.EdgeLeft: return range.FormatAt(a.Row1, a.Col1).Left;
                    case BordersIndex.EdgeRight: return range.FormatAt(a.Row1, a.Col2).Right;
                    case BordersIndex.EdgeTop: return range.FormatAt(a.Row1, a.Col1).Top;
                    case BordersIndex.EdgeBottom: return range.FormatAt(a.Row2, a.Col1).Bottom;
                    case BordersIndex.InsideHorizontal: return range.FormatAt(a.Row1, a.Col1).Bottom;
                    case BordersIndex.InsideVertical: return range.FormatAt(a.Row1, a.Col1).Right;
                    default: return range.FormatAt(a.Row1, a.Col1).Diagonal;
                }
            }
        }

        public LineStyle LineStyle
        {
            get => Current.LineStyle;
            set => Change(b =>
            {
                if (value == LineStyle.Thin || value == LineStyle.Medium) { b.LineStyle = LineStyle.Continuous; b.Weight = value == LineStyle.Medium ? BorderWeight.Medium : BorderWeight.Thin; }
                else b.LineStyle = value;
            });
        }
        public BorderWeight Weight { get => Current.Weight; set => Change(b => { b.Weight = value; if (b.LineStyle == LineStyle.None) b.LineStyle = LineStyle.Continuous; }); }
        public Color Color { get => Color.FromNullable(Current.Color, Colors.Black); set => Change(b => b.Color = value.ToNullable()); }
        public int ColorIndex { get => Palette.IndexOf(Color); set => Color = Palette.ColorAt(value); }

        BorderFormat Side(CellFormat f)
        {
            switch (index)
            {
                case BordersIndex.EdgeLeft: return f.Left;
                case BordersIndex.EdgeRight: case BordersIndex.InsideVertical: return f.Right;
                case BordersIndex.EdgeTop: return f.Top;
                case BordersIndex.EdgeBottom: case BordersIndex.InsideHorizontal: return f.Bottom;
                default: return f.Diagonal;
            }
        }

        public bool LineStyleDefined => range.Uniform(f => Side(f).LineStyle);
        public bool WeightDefined => range.Uniform(f => Side(f).Weight);
        public bool ColorDefined => range.Uniform(f => Side(f).Color);
    }
}
