// Stand-in for DevExpress.Utils (DevExpress WinForms): appearance objects (font, colours, text options),
// display formats and the layout option flag that the program's controls use.
using System;
using System.Drawing;

namespace DevExpress.Utils
{
    public enum HorzAlignment { Default, Near, Center, Far }

    public enum Trimming { Default, None, Character, Word, EllipsisCharacter, EllipsisWord, EllipsisPath }

    public enum FormatType { None, Numeric, DateTime, Custom }

    /// <summary>Which of the appearance's settings are in force.</summary>
    public class AppearanceOptions
    {
        public bool UseFont { get; set; }
        public bool UseBackColor { get; set; }
        public bool UseForeColor { get; set; }
        public bool UseTextOptions { get; set; }
    }

    public class TextOptions
    {
        public HorzAlignment HAlignment { get; set; } = HorzAlignment.Default;
        public Trimming Trimming { get; set; } = Trimming.Default;

        internal StringFormat ToStringFormat(HorzAlignment fallback)
        {
            var format = new StringFormat(StringFormatFlags.NoWrap) { LineAlignment = StringAlignment.Center };
            var alignment = HAlignment == HorzAlignment.Default ? fallback : HAlignment;
            format.Alignment = alignment == HorzAlignment.Far ? StringAlignment.Far
                : alignment == HorzAlignment.Center ? StringAlignment.Center : StringAlignment.Near;
            format.Trimming = Trimming == Trimming.None ? StringTrimming.None : StringTrimming.EllipsisCharacter;
            return format;
        }
    }

    /// <summary>Font, colours and text options of one element of a control (a cell, a header...).</summary>
    public class AppearanceObject
    {
        private Font _font;
        private Color _backColor = Color.Empty;
        private Color _foreColor = Color.Empty;

        public AppearanceOptions Options { get; } = new AppearanceOptions();
        public TextOptions TextOptions { get; } = new TextOptions();

        /// <summary>Setting a font, a colour marks it used, as the designer's Use... flags say.</summary>
        public Font Font
        {
            get { return _font ?? System.Windows.Forms.Control.DefaultFont; }
            set { _font = value; if (value != null) Options.UseFont = true; }
        }

        public Color BackColor
        {
            get { return _backColor; }
            set { _backColor = value; if (!value.IsEmpty) Options.UseBackColor = true; }
        }

        public Color ForeColor
        {
            get { return _foreColor; }
            set { _foreColor = value; if (!value.IsEmpty) Options.UseForeColor = true; }
        }

        /// <summary>The font in force: the one set, else the default font.</summary>
        public Font GetFont() { return Font; }

        internal bool HasFont { get { return _font != null && Options.UseFont; } }

        internal void Assign(AppearanceObject source)
        {
            _font = source._font;
            _backColor = source._backColor;
            _foreColor = source._foreColor;
            Options.UseFont = source.Options.UseFont;
            Options.UseBackColor = source.Options.UseBackColor;
            Options.UseForeColor = source.Options.UseForeColor;
            Options.UseTextOptions = source.Options.UseTextOptions;
            TextOptions.HAlignment = source.TextOptions.HAlignment;
            TextOptions.Trimming = source.TextOptions.Trimming;
        }
    }

    /// <summary>How a value is turned into display text.</summary>
    public class FormatInfo
    {
        public FormatType FormatType { get; set; } = FormatType.None;
        public string FormatString { get; set; } = "";

        /// <summary>Formats a value as FormatType and FormatString say ("{0:N2}" or "N2" alike).</summary>
        public string GetDisplayText(object value)
        {
            if (value == null || value == DBNull.Value) return "";
            if (string.IsNullOrEmpty(FormatString) || FormatType == FormatType.None) return Convert.ToString(value);
            try
            {
                object typed = value;
                if (FormatType == FormatType.Numeric && !(value is IFormattable)) typed = Convert.ToDouble(value);
                if (FormatType == FormatType.DateTime && !(value is DateTime)) typed = Convert.ToDateTime(value);
                return FormatString.Contains("{0") ? string.Format(FormatString, typed) : ((IFormattable)typed).ToString(FormatString, null);
            }
            catch (FormatException) { return Convert.ToString(value); }
            catch (InvalidCastException) { return Convert.ToString(value); }
        }
    }

    /// <summary>What a saved or restored layout holds; FullLayout is every setting.</summary>
    public class OptionsLayoutBase
    {
        private static readonly OptionsLayoutBase _full = new OptionsLayoutBase();
        public static OptionsLayoutBase FullLayout { get { return _full; } }
    }
}
