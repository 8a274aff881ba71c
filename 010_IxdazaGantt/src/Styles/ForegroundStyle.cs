/*
 * Holds the font, colour and alignment used to draw text and raises PropertyChanged through
 * StyleBase only when a value really changes; a font change fires FontChanged first. GetSignature
 * joins the three values so the base class can compare them with the signature captured by
 * SetDefault in the constructor. Clone and Dispose drop FontChanged subscribers, so a copy or a
 * disposed style calls no outside handlers.
 */
using System;
using System.Drawing;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// Font, colour and alignment of a text.
    /// </summary>
    [Serializable]
    public class ForegroundStyle : StyleBase
    {
        private Font m_Font;
        private Color m_Color = Color.Black;
        private ContentAlignment m_FontAlign = ContentAlignment.MiddleLeft;

        /// <summary>
        /// The backing field is kept out of the stream, so after deserialization FontChanged is
        /// null until someone subscribes again.
        /// </summary>
        [field: NonSerialized]
        public event EventHandler FontChanged;

        public ForegroundStyle()
        {
            // The font has to be set before SetDefault, or the default signature would hold an
            // empty font part.
            m_Font = SystemFonts.DefaultFont;
            SetDefault();
        }

        public Font Font
        {
            get { return m_Font; }
            set
            {
                // A null font is ignored, so the getter keeps returning the last font that was
                // set.
                if (value == null) return;
                if (!Equals(m_Font, value))
                {
                    m_Font = value;
                    EventHandler handler = FontChanged;
                    if (handler != null) handler(this, EventArgs.Empty);
                    OnPropertyChanged("Font");
                }
            }
        }

        public Color Color
        {
            get { return m_Color; }
            set
            {
                if (m_Color != value)
                {
                    m_Color = value;
                    OnPropertyChanged("Color");
                }
            }
        }

        public ContentAlignment FontAlign
        {
            get { return m_FontAlign; }
            set
            {
                if (m_FontAlign != value)
                {
                    m_FontAlign = value;
                    OnPropertyChanged("FontAlign");
                }
            }
        }

        public override object Clone()
        {
            ForegroundStyle copy = (ForegroundStyle)base.Clone();
            // MemberwiseClone copies the delegate field, so without this line the copy would call
            // the original's subscribers.
            copy.FontChanged = null;
            return copy;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) FontChanged = null;
            base.Dispose(disposing);
        }

        protected internal override string GetSignature()
        {
            // The colour part is eight hex digits of the ARGB value; opaque black gives
            // "FF000000".
            return (m_Font == null ? "" : m_Font.ToString()) + "|" + ColorSignature(m_Color) + "|" + m_FontAlign;
        }
    }
}
