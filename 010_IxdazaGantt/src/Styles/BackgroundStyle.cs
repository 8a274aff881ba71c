/*
 * Describes how an area is filled and turns that into GDI+ brushes. BackgroundStyle keeps a colour
 * pair plus gradient and hatch settings, and its setters raise OnPropertyChanged only when the
 * value changes. GetBrush picks hatch over gradient over solid. The Fill methods skip empty
 * bounds, fill with a brush they dispose, then call the DrawEffect hook with the shape.
 * GlossyBackgroundStyle overrides both: its brush can reshape or replace the gradient's colour
 * spread, and its effect paints a white highlight clipped to the shape. GetSignature flattens the
 * settings into one '|'-separated string.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Text;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// How the highlight of a glossy fill, or the colours of a gradient, are spread.
    /// </summary>
    public enum GradientBlendStyle
    {
        /// <summary>
        /// Gradient: plain two-colour spread; gloss: highlight alpha 96.
        /// </summary>
        Linear,
        /// <summary>
        /// Gradient: blend focus 0.25; gloss: highlight alpha 64.
        /// </summary>
        Blend25,
        /// <summary>
        /// Gradient: focus 0.5; gloss: alpha 128.
        /// </summary>
        Blend50,
        /// <summary>
        /// Gradient: focus 0.75; gloss: alpha 192.
        /// </summary>
        Blend75,
        /// <summary>
        /// Gradient: the stored CustomColorBlend when it is usable; gloss: alpha 128, the same as
        /// Blend50.
        /// </summary>
        CustomColorBlend
    }

    /// <summary>
    /// Fill of an area: plain colour, two-colour gradient (Color to ColorEffect) or hatch.
    /// </summary>
    [Serializable]
    public class BackgroundStyle : StyleBase
    {
        /// <summary>
        /// Solid fill colour, gradient start colour and hatch foreground colour.
        /// </summary>
        private Color m_Color = Color.White;
        private Color m_ColorEffect = Color.White;
        private bool m_Gradient = false;
        private LinearGradientMode m_GradientMode = LinearGradientMode.Vertical;
        private bool m_Hatch = false;
        private HatchStyle m_HatchStyle = HatchStyle.BackwardDiagonal;

        public BackgroundStyle()
        {
            SetDefault();
        }

        public Color Color
        {
            get { return m_Color; }
            set
            {
                // Comparing first means that assigning the current value raises no change
                // notification; the other setters do the same.
                if (m_Color != value)
                {
                    m_Color = value;
                    OnPropertyChanged("Color");
                }
            }
        }

        /// <summary>
        /// Second colour: end colour of a gradient, background colour of a hatch.
        /// </summary>
        public Color ColorEffect
        {
            get { return m_ColorEffect; }
            set
            {
                if (m_ColorEffect != value)
                {
                    m_ColorEffect = value;
                    OnPropertyChanged("ColorEffect");
                }
            }
        }

        public bool Gradient
        {
            get { return m_Gradient; }
            set
            {
                if (m_Gradient != value)
                {
                    m_Gradient = value;
                    OnPropertyChanged("Gradient");
                }
            }
        }

        public LinearGradientMode GradientMode
        {
            get { return m_GradientMode; }
            set
            {
                if (m_GradientMode != value)
                {
                    m_GradientMode = value;
                    OnPropertyChanged("GradientMode");
                }
            }
        }

        public bool Hatch
        {
            get { return m_Hatch; }
            set
            {
                if (m_Hatch != value)
                {
                    m_Hatch = value;
                    OnPropertyChanged("Hatch");
                }
            }
        }

        public HatchStyle HatchStyle
        {
            get { return m_HatchStyle; }
            set
            {
                if (m_HatchStyle != value)
                {
                    m_HatchStyle = value;
                    OnPropertyChanged("HatchStyle");
                }
            }
        }

        /// <summary>
        /// A new brush filling the given bounds; the caller disposes it.
        /// </summary>
        public virtual Brush GetBrush(Rectangle bounds)
        {
            // Hatch takes precedence, so a hatched style ignores Gradient.
            if (m_Hatch)
            {
                return new HatchBrush(m_HatchStyle, m_Color, m_ColorEffect);
            }
            // LinearGradientBrush rejects a rectangle with zero width or height, so a gradient
            // over empty bounds falls back to a solid brush in Color.
            if (m_Gradient && bounds.Width > 0 && bounds.Height > 0)
            {
                return new LinearGradientBrush(bounds, m_Color, m_ColorEffect, m_GradientMode);
            }
            return new SolidBrush(m_Color);
        }

        public void FillRectangle(Graphics gfx, Rectangle rect)
        {
            // Empty rectangles draw nothing, not even the effect.
            if (rect.Width <= 0 || rect.Height <= 0) return;
            using (Brush brush = GetBrush(rect))
            {
                gfx.FillRectangle(brush, rect);
            }
            // The effect is drawn on top of the fill; a null shape means it is not clipped to any
            // outline.
            DrawEffect(gfx, rect, null);
        }

        public void FillPath(Graphics gfx, GraphicsPath path, Rectangle bounds)
        {
            // The brush spans bounds rather than the path's own extent.
            if (path == null || bounds.Width <= 0 || bounds.Height <= 0) return;
            using (Brush brush = GetBrush(bounds))
            {
                gfx.FillPath(brush, path);
            }
            DrawEffect(gfx, bounds, path);
        }

        public void FillPolygon(Graphics gfx, Point[] points, Rectangle bounds)
        {
            // Fewer than three points enclose no area, so nothing is drawn.
            if (points == null || points.Length < 3 || bounds.Width <= 0 || bounds.Height <= 0) return;
            using (Brush brush = GetBrush(bounds))
            {
                gfx.FillPolygon(brush, points);
            }
            using (GraphicsPath path = new GraphicsPath())
            {
                // The polygon is turned into a temporary path so the effect clips to the same
                // outline; the path is disposed after the effect is drawn.
                path.AddPolygon(points);
                DrawEffect(gfx, bounds, path);
            }
        }

        /// <summary>
        /// Paints an effect over the filled shape (none here; see GlossyBackgroundStyle).
        /// </summary>
        protected virtual void DrawEffect(Graphics gfx, Rectangle bounds, GraphicsPath shape)
        {
        }

        /// <summary>
        /// Field values go in a fixed order, separated by '|', so equal settings give equal
        /// strings.
        /// </summary>
        protected internal override string GetSignature()
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(ColorSignature(m_Color)).Append('|').Append(ColorSignature(m_ColorEffect)).Append('|');
            sb.Append(m_Gradient).Append('|').Append(m_GradientMode).Append('|').Append(m_Hatch).Append('|').Append(m_HatchStyle);
            return sb.ToString();
        }
    }

    /// <summary>
    /// Background with an optional glossy highlight over the upper half and an optional custom
    /// colour blend for the gradient (used by the resource load bars).
    /// </summary>
    [Serializable]
    public class GlossyBackgroundStyle : BackgroundStyle
    {
        private bool m_GlossGradient = false;
        private GradientBlendStyle m_GlossBlendStyle = GradientBlendStyle.Blend50;
        /// <summary>
        /// Linear leaves the two-colour gradient unchanged.
        /// </summary>
        private GradientBlendStyle m_GradientBlendStyle = GradientBlendStyle.Linear;
        // ColorBlend is not serializable, so its colours and positions are kept as arrays.
        private int[] m_CustomBlendColors;
        /// <summary>
        /// Colours are held as ARGB integers, with positions at the same indices.
        /// </summary>
        private float[] m_CustomBlendPositions;

        public GlossyBackgroundStyle()
        {
            SetDefault();
        }

        public bool GlossGradient
        {
            get { return m_GlossGradient; }
            set
            {
                if (m_GlossGradient != value)
                {
                    m_GlossGradient = value;
                    OnPropertyChanged("GlossGradient");
                }
            }
        }

        public GradientBlendStyle GlossBlendStyle
        {
            get { return m_GlossBlendStyle; }
            set
            {
                if (m_GlossBlendStyle != value)
                {
                    m_GlossBlendStyle = value;
                    OnPropertyChanged("GlossBlendStyle");
                }
            }
        }

        /// <summary>
        /// Spread of the gradient colours; CustomColorBlend uses CustomColorBlend.
        /// </summary>
        public GradientBlendStyle GradientBlendStyle
        {
            get { return m_GradientBlendStyle; }
            set
            {
                if (m_GradientBlendStyle != value)
                {
                    m_GradientBlendStyle = value;
                    OnPropertyChanged("GradientBlendStyle");
                }
            }
        }

        public ColorBlend CustomColorBlend
        {
            get
            {
                // Both arrays are needed, and a missing one yields null.
                if (m_CustomBlendColors == null || m_CustomBlendPositions == null) return null;
                // Each read builds a new ColorBlend from copied arrays, so changing the returned
                // object does not alter the stored blend.
                ColorBlend cb = new ColorBlend(m_CustomBlendColors.Length);
                Color[] colors = new Color[m_CustomBlendColors.Length];
                for (int i = 0; i < colors.Length; i++) colors[i] = Color.FromArgb(m_CustomBlendColors[i]);
                cb.Colors = colors;
                cb.Positions = (float[])m_CustomBlendPositions.Clone();
                return cb;
            }
            set
            {
                // A null blend, or one without colours or positions, clears both arrays.
                if (value == null || value.Colors == null || value.Positions == null)
                {
                    m_CustomBlendColors = null;
                    m_CustomBlendPositions = null;
                }
                else
                {
                    m_CustomBlendColors = new int[value.Colors.Length];
                    for (int i = 0; i < value.Colors.Length; i++) m_CustomBlendColors[i] = value.Colors[i].ToArgb();
                    m_CustomBlendPositions = (float[])value.Positions.Clone();
                }
                // Raised on every assignment, even one equal to the stored blend.
                OnPropertyChanged("CustomColorBlend");
            }
        }

        public override Brush GetBrush(Rectangle bounds)
        {
            // A hatched style, no gradient or empty bounds falls through to the base class, which
            // picks hatch or solid.
            if (!Hatch && Gradient && bounds.Width > 0 && bounds.Height > 0)
            {
                LinearGradientBrush brush = new LinearGradientBrush(bounds, Color, ColorEffect, GradientMode);
                // Blend25, Blend50 and Blend75 call SetBlendTriangularShape with scale 1, which
                // puts ColorEffect at full strength at the focus and fades back to Color towards
                // both edges.
                if (m_GradientBlendStyle == GradientBlendStyle.CustomColorBlend)
                {
                    ColorBlend cb = CustomColorBlend;
                    // An unusable blend leaves the plain two-colour gradient; InterpolationColors
                    // throws for positions that do not start at 0 and end at 1.
                    if (IsUsableBlend(cb))
                    {
                        brush.InterpolationColors = cb;
                    }
                }
                else if (m_GradientBlendStyle != GradientBlendStyle.Linear)
                {
                    // The blend styles move the middle of the colour change: 25, 50 or 75 %.
                    brush.SetBlendTriangularShape(BlendFocus(m_GradientBlendStyle), 1.0f);
                }
                return brush;
            }
            return base.GetBrush(bounds);
        }

        /// <summary>
        /// A colour blend is usable when it has at least two entries running from 0 to 1 in
        /// ascending order.
        /// </summary>
        private static bool IsUsableBlend(ColorBlend cb)
        {
            // At least two entries are needed, and as many positions as colours.
            if (cb == null || cb.Colors.Length < 2 || cb.Colors.Length != cb.Positions.Length) return false;
            if (cb.Positions[0] != 0f || cb.Positions[cb.Positions.Length - 1] != 1f) return false;
            for (int i = 1; i < cb.Positions.Length; i++)
            {
                // Equal neighbouring positions pass and only a decrease fails. Example: 0, 0.5,
                // 0.5, 1 is usable, but 0, 0.6, 0.4, 1 is not.
                if (cb.Positions[i] < cb.Positions[i - 1]) return false;
            }
            return true;
        }

        private static float BlendFocus(GradientBlendStyle style)
        {
            switch (style)
            {
                case GradientBlendStyle.Blend25: return 0.25f;
                case GradientBlendStyle.Blend75: return 0.75f;
                // Blend50 and any other style give the centre, 0.5.
                default: return 0.5f;
            }
        }

        protected override void DrawEffect(Graphics gfx, Rectangle bounds, GraphicsPath shape)
        {
            // No highlight is drawn when gloss is off, when the width is empty or when the area is
            // under two pixels tall.
            if (!m_GlossGradient || bounds.Width <= 0 || bounds.Height < 2) return;
            // The highlight covers the upper half and fades from white to transparent; its
            // strength follows GlossBlendStyle.
            int alpha;
            switch (m_GlossBlendStyle)
            {
                case GradientBlendStyle.Blend25: alpha = 64; break;
                case GradientBlendStyle.Blend75: alpha = 192; break;
                case GradientBlendStyle.Linear: alpha = 96; break;
                // Blend50 and CustomColorBlend give 128.
                default: alpha = 128; break;
            }
            // The highlight covers the upper half, at least one pixel: a 21-pixel bar gets a
            // 10-pixel highlight from its top edge.
            Rectangle upper = new Rectangle(bounds.X, bounds.Y, bounds.Width, Math.Max(1, bounds.Height / 2));
            // Graphics.Clip returns a copy of the current clip, and the finally block puts it back
            // after the shape has been intersected in.
            Region oldClip = gfx.Clip;
            try
            {
                if (shape != null) gfx.SetClip(shape, CombineMode.Intersect);
                // The brush rectangle reaches one pixel above and one below the filled area, so
                // the tiling brush does not wrap its far colour into the first or last row.
                using (LinearGradientBrush brush = new LinearGradientBrush(new Rectangle(upper.X, upper.Y - 1, upper.Width, upper.Height + 2), Color.FromArgb(alpha, Color.White), Color.FromArgb(0, Color.White), LinearGradientMode.Vertical))
                {
                    gfx.FillRectangle(brush, upper);
                }
            }
            finally
            {
                gfx.Clip = oldClip;
            }
        }

        public override object Clone()
        {
            // The blend arrays are copied, so the copy shares neither array with this instance.
            GlossyBackgroundStyle copy = (GlossyBackgroundStyle)base.Clone();
            if (m_CustomBlendColors != null) copy.m_CustomBlendColors = (int[])m_CustomBlendColors.Clone();
            if (m_CustomBlendPositions != null) copy.m_CustomBlendPositions = (float[])m_CustomBlendPositions.Clone();
            return copy;
        }

        protected internal override string GetSignature()
        {
            StringBuilder sb = new StringBuilder(base.GetSignature());
            // After the base fields come the gloss and blend settings and each custom colour as an
            // ARGB integer.
            sb.Append('|').Append(m_GlossGradient).Append('|').Append(m_GlossBlendStyle).Append('|').Append(m_GradientBlendStyle);
            if (m_CustomBlendColors != null)
            {
                foreach (int c in m_CustomBlendColors) sb.Append('|').Append(c);
            }
            return sb.ToString();
        }
    }
}
