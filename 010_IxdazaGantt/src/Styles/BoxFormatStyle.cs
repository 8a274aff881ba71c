/*
 * Builds box styles out of nested styles (a glossy background, a border line and a foreground) and
 * relays their PropertyChanged events through NestedStyle_PropertyChanged. Each property setter
 * moves that subscription from the old nested style to the new one. HookNestedStyles subscribes
 * every nested style exactly once, CloneNestedStyles gives a clone its own nested copies, and
 * Dispose unsubscribes. BarFormatStyle and HeaderFormatStyle each add one more nested style and
 * extend SetDefault, cloning, hooking and the '#'-joined signature with it. GetRoundedRect is a
 * standalone helper that builds a rounded outline.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// Style of a box: background fill, border line and text. Changes of the nested styles are
    /// reported as changes of the box style.
    /// </summary>
    [Serializable]
    public class BoxFormatStyle : StyleBase
    {
        private GlossyBackgroundStyle m_BackgroundStyle = new GlossyBackgroundStyle();
        private LineStyle m_BorderStyle = new LineStyle();
        private ForegroundStyle m_ForegroundStyle = new ForegroundStyle();

        public BoxFormatStyle()
        {
            // HookNestedStyles is virtual, so a derived override runs here; C# runs a derived
            // class's field initializers before this constructor, so the derived class's nested
            // style already exists.
            HookNestedStyles();
        }

        public GlossyBackgroundStyle BackgroundStyle
        {
            get { return m_BackgroundStyle; }
            set
            {
                // Null and the current instance are ignored; otherwise the old style is
                // unsubscribed so it no longer reports through this box. The other setters follow
                // the same pattern.
                if (value == null || ReferenceEquals(m_BackgroundStyle, value)) return;
                m_BackgroundStyle.PropertyChanged -= NestedStyle_PropertyChanged;
                m_BackgroundStyle = value;
                m_BackgroundStyle.PropertyChanged += NestedStyle_PropertyChanged;
                OnPropertyChanged("BackgroundStyle");
            }
        }

        public LineStyle BorderStyle
        {
            get { return m_BorderStyle; }
            set
            {
                if (value == null || ReferenceEquals(m_BorderStyle, value)) return;
                m_BorderStyle.PropertyChanged -= NestedStyle_PropertyChanged;
                m_BorderStyle = value;
                m_BorderStyle.PropertyChanged += NestedStyle_PropertyChanged;
                OnPropertyChanged("BorderStyle");
            }
        }

        public ForegroundStyle ForegroundStyle
        {
            get { return m_ForegroundStyle; }
            set
            {
                if (value == null || ReferenceEquals(m_ForegroundStyle, value)) return;
                m_ForegroundStyle.PropertyChanged -= NestedStyle_PropertyChanged;
                m_ForegroundStyle = value;
                m_ForegroundStyle.PropertyChanged += NestedStyle_PropertyChanged;
                OnPropertyChanged("ForegroundStyle");
            }
        }

        /// <summary>
        /// Outline of a rectangle with rounded corners of radii rx and ry (clamped to half the
        /// rectangle). Returns null for an empty rectangle.
        /// </summary>
        public static GraphicsPath GetRoundedRect(Rectangle r, float rx, float ry)
        {
            if (r.Width <= 0 || r.Height <= 0) return null;
            // The radii are clamped to half the sides. Example: 100 by 20 with rx = ry = 15 keeps
            // rx at 15 and cuts ry to 10, so the left and right ends become half-ellipses.
            rx = Math.Min(rx, r.Width / 2f);
            ry = Math.Min(ry, r.Height / 2f);
            // The caller owns the returned path and must dispose it.
            GraphicsPath path = new GraphicsPath();
            // A zero or negative radius gives a plain rectangle path.
            if (rx <= 0 || ry <= 0)
            {
                path.AddRectangle(r);
                return path;
            }
            float dx = rx * 2, dy = ry * 2;
            // The corner arcs run clockwise from the top-left, each in a 2rx by 2ry box;
            // consecutive arcs are joined by straight edges, and CloseFigure adds the last edge.
            path.AddArc(r.X, r.Y, dx, dy, 180, 90);
            path.AddArc(r.Right - dx, r.Y, dx, dy, 270, 90);
            path.AddArc(r.Right - dx, r.Bottom - dy, dx, dy, 0, 90);
            path.AddArc(r.X, r.Bottom - dy, dx, dy, 90, 90);
            path.CloseFigure();
            return path;
        }

        public override void SetDefault()
        {
            // Resets each nested style first, then the box's own settings through the base.
            if (m_BackgroundStyle != null) m_BackgroundStyle.SetDefault();
            if (m_BorderStyle != null) m_BorderStyle.SetDefault();
            if (m_ForegroundStyle != null) m_ForegroundStyle.SetDefault();
            base.SetDefault();
        }

        protected override void CloneNestedStyles()
        {
            // Replaces each nested reference with the result of its Clone and subscribes to the
            // new instances.
            m_BackgroundStyle = (GlossyBackgroundStyle)m_BackgroundStyle.Clone();
            m_BorderStyle = (LineStyle)m_BorderStyle.Clone();
            m_ForegroundStyle = (ForegroundStyle)m_ForegroundStyle.Clone();
            HookNestedStyles();
        }

        protected override void HookNestedStyles()
        {
            // Removing before adding keeps exactly one subscription however often this runs;
            // removing an absent handler does nothing.
            m_BackgroundStyle.PropertyChanged -= NestedStyle_PropertyChanged;
            m_BackgroundStyle.PropertyChanged += NestedStyle_PropertyChanged;
            m_BorderStyle.PropertyChanged -= NestedStyle_PropertyChanged;
            m_BorderStyle.PropertyChanged += NestedStyle_PropertyChanged;
            m_ForegroundStyle.PropertyChanged -= NestedStyle_PropertyChanged;
            m_ForegroundStyle.PropertyChanged += NestedStyle_PropertyChanged;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Unsubscribing means the nested styles no longer hold a reference to this box
                // through their events.
                m_BackgroundStyle.PropertyChanged -= NestedStyle_PropertyChanged;
                m_BorderStyle.PropertyChanged -= NestedStyle_PropertyChanged;
                m_ForegroundStyle.PropertyChanged -= NestedStyle_PropertyChanged;
            }
            base.Dispose(disposing);
        }

        protected internal override string GetSignature()
        {
            // '#' keeps the three nested signatures apart.
            return m_BackgroundStyle.GetSignature() + "#" + m_BorderStyle.GetSignature() + "#" + m_ForegroundStyle.GetSignature();
        }
    }

    /// <summary>
    /// Style of a gantt bar: the box style plus the fill of the percent-done bar.
    /// </summary>
    [Serializable]
    public class BarFormatStyle : BoxFormatStyle
    {
        /// <summary>
        /// Fill of the percent-done bar; its changes are relayed like those of the box's other
        /// nested styles.
        /// </summary>
        private BackgroundStyle m_PercentBarFillStyle = new BackgroundStyle();

        public BarFormatStyle()
        {
            // The base constructor has already subscribed to the nested styles (HookNestedStyles).
            SetDefault();
        }

        public BackgroundStyle PercentBarFillStyle
        {
            get { return m_PercentBarFillStyle; }
            set
            {
                if (value == null || ReferenceEquals(m_PercentBarFillStyle, value)) return;
                m_PercentBarFillStyle.PropertyChanged -= NestedStyle_PropertyChanged;
                m_PercentBarFillStyle = value;
                m_PercentBarFillStyle.PropertyChanged += NestedStyle_PropertyChanged;
                OnPropertyChanged("PercentBarFillStyle");
            }
        }

        public override void SetDefault()
        {
            // Resets the percent bar fill before the box's nested styles and settings.
            if (m_PercentBarFillStyle != null) m_PercentBarFillStyle.SetDefault();
            base.SetDefault();
        }

        protected override void CloneNestedStyles()
        {
            base.CloneNestedStyles();
            // The percent bar fill is copied after the box's nested styles, and the copy is then
            // subscribed to.
            m_PercentBarFillStyle = (BackgroundStyle)m_PercentBarFillStyle.Clone();
            m_PercentBarFillStyle.PropertyChanged += NestedStyle_PropertyChanged;
        }

        protected override void HookNestedStyles()
        {
            base.HookNestedStyles();
            if (m_PercentBarFillStyle != null)
            {
                m_PercentBarFillStyle.PropertyChanged -= NestedStyle_PropertyChanged;
                m_PercentBarFillStyle.PropertyChanged += NestedStyle_PropertyChanged;
            }
        }

        protected internal override string GetSignature()
        {
            return base.GetSignature() + "#" + m_PercentBarFillStyle.GetSignature();
        }
    }

    /// <summary>
    /// Style of a header band: the box style plus the vertical separator lines.
    /// </summary>
    [Serializable]
    public class HeaderFormatStyle : BoxFormatStyle
    {
        private LineStyle m_VerticalLineStyle = new LineStyle();

        public HeaderFormatStyle()
        {
            m_VerticalLineStyle.Color = Color.Gray;
            BorderStyle.Color = Color.Gray;
            SetDefault();
        }

        public LineStyle VerticalLineStyle
        {
            get { return m_VerticalLineStyle; }
            set
            {
                if (value == null || ReferenceEquals(m_VerticalLineStyle, value)) return;
                m_VerticalLineStyle.PropertyChanged -= NestedStyle_PropertyChanged;
                m_VerticalLineStyle = value;
                m_VerticalLineStyle.PropertyChanged += NestedStyle_PropertyChanged;
                OnPropertyChanged("VerticalLineStyle");
            }
        }

        /// <summary>
        /// Draws the line under a header band.
        /// </summary>
        public void DrawHeaderBorders(Graphics gfx, Rectangle rect)
        {
            // A zero or negative height draws nothing.
            if (rect.Height <= 0) return;
            // Rectangle.Bottom lies one pixel below the last row, so Bottom - 1 puts the line on
            // the band's last row inside the rectangle.
            BorderStyle.DrawLine(gfx, rect.Left, rect.Bottom - 1, rect.Right, rect.Bottom - 1);
        }

        public override void SetDefault()
        {
            if (m_VerticalLineStyle != null) m_VerticalLineStyle.SetDefault();
            base.SetDefault();
        }

        protected override void CloneNestedStyles()
        {
            base.CloneNestedStyles();
            m_VerticalLineStyle = (LineStyle)m_VerticalLineStyle.Clone();
            m_VerticalLineStyle.PropertyChanged += NestedStyle_PropertyChanged;
        }

        protected override void HookNestedStyles()
        {
            base.HookNestedStyles();
            if (m_VerticalLineStyle != null)
            {
                m_VerticalLineStyle.PropertyChanged -= NestedStyle_PropertyChanged;
                m_VerticalLineStyle.PropertyChanged += NestedStyle_PropertyChanged;
            }
        }

        protected internal override string GetSignature()
        {
            // The separator line's signature is appended after the box parts.
            return base.GetSignature() + "#" + m_VerticalLineStyle.GetSignature();
        }
    }
}
