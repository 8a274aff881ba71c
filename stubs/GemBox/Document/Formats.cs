// Stand-in for GemBox.Document (outside code not served on NuGet): colours, character and
// paragraph formats, borders and styles of the document model.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace GemBox.Document
{
    /// <summary>An RGB colour.</summary>
    public struct Color : IEquatable<Color>
    {
        public Color(byte red, byte green, byte blue) { R = red; G = green; B = blue; IsEmpty = false; }
        public Color(int red, int green, int blue) : this((byte)red, (byte)green, (byte)blue) { }
        public byte R { get; }
        public byte G { get; }
        public byte B { get; }
        public bool IsEmpty { get; private set; }
        public static Color Empty => new Color { IsEmpty = true };
        public static Color Black => new Color(0, 0, 0);
        public static Color White => new Color(255, 255, 255);
        public static Color Red => new Color(255, 0, 0);
        public static Color Blue => new Color(0, 0, 255);
        public static Color Green => new Color(0, 128, 0);
        public static Color Gray => new Color(128, 128, 128);
        public static Color Yellow => new Color(255, 255, 0);
        public static Color LightGray => new Color(211, 211, 211);
        public static Color DarkGray => new Color(169, 169, 169);
        internal string Hex => IsEmpty ? "auto" : R.ToString("X2") + G.ToString("X2") + B.ToString("X2");
        internal static Color FromHex(string hex)
        {
            if (string.IsNullOrEmpty(hex) || hex == "auto" || hex.Length != 6) return Empty;
            return new Color(Convert.ToByte(hex.Substring(0, 2), 16), Convert.ToByte(hex.Substring(2, 2), 16), Convert.ToByte(hex.Substring(4, 2), 16));
        }
        public bool Equals(Color other) => R == other.R && G == other.G && B == other.B && IsEmpty == other.IsEmpty;
        public override bool Equals(object obj) => obj is Color c && Equals(c);
        public override int GetHashCode() => (R << 16) | (G << 8) | B;
        public static bool operator ==(Color a, Color b) => a.Equals(b);
        public static bool operator !=(Color a, Color b) => !a.Equals(b);
    }

    public enum UnderlineType { None, Single, Double, Dotted, Dashed, Wave }
    public enum HorizontalAlignment { Left, Center, Right, Justify, Distributed }
    public enum VerticalAlignment { Top, Center, Bottom }
    public enum BorderStyle { None, Single, Double, Dotted, Dashed, Thick }
    public enum LineSpacingRule { Multiple, AtLeast, Exactly }

    [Flags]
    public enum MultipleBorderTypes
    {
        None = 0, Top = 1, Bottom = 2, Left = 4, Right = 8, InsideHorizontal = 16, InsideVertical = 32,
        Outside = Top | Bottom | Left | Right, Inside = InsideHorizontal | InsideVertical, All = Outside | Inside
    }

    /// <summary>One border line.</summary>
    public class Border
    {
        public BorderStyle Style { get; set; }
        public Color Color { get; set; } = Color.Black;
        public double Width { get; set; } = 0.5;
        internal Border Clone() => new Border { Style = Style, Color = Color, Width = Width };
    }

    /// <summary>The borders of a paragraph, table or cell.</summary>
    public class Borders
    {
        private readonly Dictionary<MultipleBorderTypes, Border> _borders = new Dictionary<MultipleBorderTypes, Border>();
        private static readonly MultipleBorderTypes[] Singles = { MultipleBorderTypes.Top, MultipleBorderTypes.Bottom, MultipleBorderTypes.Left, MultipleBorderTypes.Right, MultipleBorderTypes.InsideHorizontal, MultipleBorderTypes.InsideVertical };

        public Border this[MultipleBorderTypes type]
        {
            get { if (!_borders.TryGetValue(type, out var b)) _borders[type] = b = new Border(); return b; }
        }

        /// <summary>Sets the style, colour and width of every border named.</summary>
        public void SetBorders(MultipleBorderTypes borders, BorderStyle style, Color color, double width)
        {
            foreach (var t in Singles)
                if ((borders & t) == t) { var b = this[t]; b.Style = style; b.Color = color; b.Width = width; }
        }

        public void ClearBorders() => _borders.Clear();
        internal IEnumerable<KeyValuePair<MultipleBorderTypes, Border>> Defined => _borders.Where(kv => kv.Value.Style != BorderStyle.None);
        internal Borders Clone() { var b = new Borders(); foreach (var kv in _borders) b._borders[kv.Key] = kv.Value.Clone(); return b; }
    }

    /// <summary>Shading of a paragraph or cell.</summary>
    public class Shading
    {
        public Color BackgroundColor { get; set; } = Color.Empty;
        internal Shading Clone() => new Shading { BackgroundColor = BackgroundColor };
    }

    /// <summary>Font settings of a run (unset values come from the style).</summary>
    public class CharacterFormat
    {
        public string FontName { get; set; }
        /// <summary>Size in points.</summary>
        public double Size { get; set; }
        public bool Bold { get; set; }
        public bool Italic { get; set; }
        public bool Strikethrough { get; set; }
        public bool Hidden { get; set; }
        public UnderlineType UnderlineStyle { get; set; } = UnderlineType.None;
        public Color FontColor { get; set; } = Color.Empty;
        public Color HighlightColor { get; set; } = Color.Empty;
        public Color BackgroundColor { get; set; } = Color.Empty;
        public CharacterStyle Style { get; set; }
        /// <summary>Language of the text (used for number and date formats of merged values).</summary>
        public System.Globalization.CultureInfo Language { get; set; }
        public CharacterFormat Clone() => (CharacterFormat)MemberwiseClone();
        /// <summary>
        /// This stub's ClearFormatting resets only the listed members and leaves HighlightColor,
        /// BackgroundColor and Language as they were, whereas GemBox.Document's ClearFormatting
        /// removes all direct character formatting.
        /// </summary>
        public void ClearFormatting() { FontName = null; Size = 0; Bold = Italic = Strikethrough = Hidden = false; UnderlineStyle = UnderlineType.None; FontColor = Color.Empty; Style = null; }
    }

    /// <summary>Layout settings of a paragraph (unset values come from the style).</summary>
    public class ParagraphFormat
    {
        public HorizontalAlignment Alignment { get; set; } = HorizontalAlignment.Left;
        public double SpaceBefore { get; set; }
        public double SpaceAfter { get; set; }
        public double LeftIndentation { get; set; }
        public double RightIndentation { get; set; }
        public double SpecialIndentation { get; set; }
        public double LineSpacing { get; set; } = 1;
        public LineSpacingRule LineSpacingRule { get; set; } = LineSpacingRule.Multiple;
        public bool KeepWithNext { get; set; }
        public bool KeepLinesTogether { get; set; }
        public bool PageBreakBefore { get; set; }
        public bool WidowControl { get; set; } = true;
        public int OutlineLevel { get; set; }
        public ParagraphStyle Style { get; set; }
        public Borders Borders { get; private set; } = new Borders();
        public TabStopCollection Tabs { get; private set; } = new TabStopCollection();
        public ParagraphFormat Clone()
        {
            var c = (ParagraphFormat)MemberwiseClone();
            c.Borders = Borders.Clone(); c.Tabs = Tabs.Clone();
            return c;
        }
        /// <summary>
        /// This stub's ClearFormatting leaves LineSpacing, LineSpacingRule, KeepWithNext,
        /// KeepLinesTogether, PageBreakBefore, WidowControl, OutlineLevel and Tabs unchanged,
        /// whereas GemBox.Document's ClearFormatting removes all direct paragraph formatting.
        /// </summary>
        public void ClearFormatting() { var fresh = new ParagraphFormat(); Alignment = fresh.Alignment; SpaceAfter = SpaceBefore = LeftIndentation = RightIndentation = SpecialIndentation = 0; Style = null; Borders = new Borders(); }
    }

    public enum TabStopAlignment { Left, Center, Right, Decimal }
    public enum TabStopLeader { None, Dot, Hyphen, Underscore }

    /// <summary>A tab stop: position in points, alignment and leader.</summary>
    public class TabStop
    {
        public TabStop(double position, TabStopAlignment alignment = TabStopAlignment.Left, TabStopLeader leader = TabStopLeader.None)
        { Position = position; Alignment = alignment; Leader = leader; }
        public double Position { get; }
        public TabStopAlignment Alignment { get; }
        public TabStopLeader Leader { get; }
    }

    /// <summary>The tab stops of a paragraph.</summary>
    public class TabStopCollection : IEnumerable<TabStop>
    {
        private readonly List<TabStop> _items = new List<TabStop>();
        public int Count => _items.Count;
        public TabStop this[int index] => _items[index];
        public void Add(TabStop tab) { _items.Add(tab); _items.Sort((a, b) => a.Position.CompareTo(b.Position)); }
        public void Clear() => _items.Clear();
        internal TabStopCollection Clone() { var c = new TabStopCollection(); c._items.AddRange(_items); return c; }
        public IEnumerator<TabStop> GetEnumerator() => _items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _items.GetEnumerator();
    }

    /// <summary>List numbering of a paragraph.</summary>
    public class ListFormat
    {
        public ListStyle Style { get; set; }
        public int ListLevelNumber { get; set; }
        public bool IsList => Style != null;
        internal ListFormat Clone() => (ListFormat)MemberwiseClone();
    }

    /// <summary>A width and a height in points.</summary>
    public struct Size
    {
        public Size(double width, double height) { Width = width; Height = height; }
        public double Width { get; set; }
        public double Height { get; set; }
    }

    public enum StyleTemplateType
    {
        Normal, Title, Subtitle, Heading1, Heading2, Heading3, Heading4, Heading5, Heading6, Heading7, Heading8, Heading9,
        Hyperlink, ListParagraph, TableGrid, Caption, Quote, Strong, Emphasis
    }

    public enum StyleType { Paragraph, Character, Table, List }

    /// <summary>A named style of the document.</summary>
    public abstract class Style
    {
        protected Style(string name) { Name = name; }
        public string Name { get; set; }
        public abstract StyleType StyleType { get; }
        public Style BaseStyle { get; set; }
        public StyleCollection Styles => Owner?.Styles;
        internal DocumentModel Owner { get; set; }

        /// <summary>A style of a built-in kind, created for the document given.</summary>
        public static Style CreateStyle(StyleTemplateType template, DocumentModel document)
        {
            string name = StyleCollection.TemplateName(template);
            Style st;
            switch (template)
            {
                case StyleTemplateType.Hyperlink: case StyleTemplateType.Strong: case StyleTemplateType.Emphasis:
                    st = new CharacterStyle(name); break;
                default:
                    var ps = new ParagraphStyle(name);
                    if (template >= StyleTemplateType.Heading1 && template <= StyleTemplateType.Heading9)
                    {
                        int level = template - StyleTemplateType.Heading1 + 1;
                        ps.CharacterFormat.Bold = true;
                        ps.CharacterFormat.Size = Math.Max(11, 17 - level);
                        ps.ParagraphFormat.SpaceBefore = 12; ps.ParagraphFormat.SpaceAfter = 3;
                        ps.ParagraphFormat.KeepWithNext = true;
                        ps.ParagraphFormat.OutlineLevel = level;
                    }
                    else if (template == StyleTemplateType.Title) { ps.CharacterFormat.Size = 26; }
                    st = ps; break;
            }
            st.Owner = document;
            return st;
        }

        internal abstract Style CloneStyle();
    }

    /// <summary>A paragraph style: paragraph and character formats.</summary>
    public class ParagraphStyle : Style
    {
        public ParagraphStyle(string name) : base(name) { }
        public override StyleType StyleType => StyleType.Paragraph;
        public ParagraphFormat ParagraphFormat { get; set; } = new ParagraphFormat();
        public CharacterFormat CharacterFormat { get; set; } = new CharacterFormat();
        public new ParagraphStyle BaseStyle { get => (ParagraphStyle)base.BaseStyle; set => base.BaseStyle = value; }
        public ParagraphStyle NextParagraphStyle { get; set; }
        internal override Style CloneStyle() => new ParagraphStyle(Name) { ParagraphFormat = ParagraphFormat.Clone(), CharacterFormat = CharacterFormat.Clone() };
    }

    /// <summary>A character style.</summary>
    public class CharacterStyle : Style
    {
        public CharacterStyle(string name) : base(name) { }
        public override StyleType StyleType => StyleType.Character;
        public CharacterFormat CharacterFormat { get; set; } = new CharacterFormat();
        internal override Style CloneStyle() => new CharacterStyle(Name) { CharacterFormat = CharacterFormat.Clone() };
    }

    public enum NumberStyle { None, Decimal, Bullet, LowerLetter, UpperLetter, LowerRoman, UpperRoman }

    /// <summary>The numbering of one level of a list.</summary>
    public class ListLevelFormat
    {
        public NumberStyle NumberStyle { get; set; } = NumberStyle.Decimal;
        public string NumberFormat { get; set; } = "";
        public int StartAt { get; set; } = 1;
        internal ListLevelFormat Clone() => (ListLevelFormat)MemberwiseClone();
    }

    /// <summary>A list (numbering) style: nine levels.</summary>
    public class ListStyle : Style
    {
        public ListStyle(string name) : base(name)
        {
            for (int i = 0; i < 9; i++) ListLevelFormats.Add(new ListLevelFormat { NumberFormat = "%" + (i + 1) + "." });
        }
        public override StyleType StyleType => StyleType.List;
        public List<ListLevelFormat> ListLevelFormats { get; } = new List<ListLevelFormat>();
        internal override Style CloneStyle()
        {
            var l = new ListStyle(Name);
            for (int i = 0; i < ListLevelFormats.Count && i < l.ListLevelFormats.Count; i++) l.ListLevelFormats[i] = ListLevelFormats[i].Clone();
            return l;
        }
    }

    /// <summary>The styles of a document, by name.</summary>
    public class StyleCollection : IEnumerable<Style>
    {
        private readonly List<Style> _styles = new List<Style>();
        private readonly DocumentModel _doc;
        internal StyleCollection(DocumentModel doc) { _doc = doc; }

        internal static string TemplateName(StyleTemplateType t)
        {
            if (t >= StyleTemplateType.Heading1 && t <= StyleTemplateType.Heading9) return "heading " + (t - StyleTemplateType.Heading1 + 1);
            switch (t)
            {
                case StyleTemplateType.TableGrid: return "Table Grid";
                case StyleTemplateType.ListParagraph: return "List Paragraph";
                default: return t.ToString();
            }
        }

        public int Count => _styles.Count;

        /// <summary>The style of that name (case ignored); a missing name throws, as the callers expect.</summary>
        public Style this[string name]
        {
            get => _styles.FirstOrDefault(s => string.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase))
                   ?? throw new KeyNotFoundException("There is no style named '" + name + "'.");
        }
        public Style this[int index] => _styles[index];

        public bool Contains(string name) => _styles.Any(s => string.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase));

        public void Add(Style style)
        {
            if (style == null) return;
            _styles.RemoveAll(s => string.Equals(s.Name, style.Name, StringComparison.OrdinalIgnoreCase));
            style.Owner = _doc;
            _styles.Add(style);
        }

        public bool Remove(Style style) => _styles.Remove(style);

        /// <summary>The style of that built-in kind, added first when the document lacks it.</summary>
        public Style GetOrAdd(StyleTemplateType template)
        {
            string name = TemplateName(template);
            var found = _styles.FirstOrDefault(s => string.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase));
            if (found != null) return found;
            var st = Style.CreateStyle(template, _doc);
            Add(st);
            return st;
        }

        internal void CopyTo(StyleCollection target)
        {
            foreach (var s in _styles) target.Add(s.CloneStyle());
        }

        public IEnumerator<Style> GetEnumerator() => _styles.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _styles.GetEnumerator();
    }
}
