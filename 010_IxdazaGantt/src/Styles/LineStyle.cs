/*
 * Describes a pen by its colour, dash pattern and width, and draws lines, rectangles, paths,
 * polygons and polylines with it. Each Draw method creates a fresh Pen through GetPen and disposes
 * it when the call ends, so no GDI object outlives a call. Setters raise PropertyChanged only on a
 * real change, and GetSignature feeds the default tracking of StyleBase.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// Colour, width and dash pattern of a line; draws lines, boxes, paths and polygons.
    /// </summary>
    [Serializable]
    public class LineStyle : StyleBase
    {
        private Color m_Color = Color.Black;
        private DashStyle m_DashStyle = DashStyle.Solid;
        private float m_LineWidth = 1;

        public LineStyle()
        {
            // The field initializers have already run, so the captured default is Black, Solid and
            // width 1.
            SetDefault();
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

        public DashStyle DashStyle
        {
            get { return m_DashStyle; }
            set
            {
                // DashStyle.Custom needs a dash pattern the style does not hold.
                if (value == DashStyle.Custom) value = DashStyle.Solid;
                // The comparison uses the mapped value, so setting Custom while the style is Solid
                // raises no event.
                if (m_DashStyle != value)
                {
                    m_DashStyle = value;
                    OnPropertyChanged("DashStyle");
                }
            }
        }

        public float LineWidth
        {
            get { return m_LineWidth; }
            set
            {
                // The float is compared exactly and not range-checked, so zero or negative widths
                // are stored as given.
                if (m_LineWidth != value)
                {
                    m_LineWidth = value;
                    OnPropertyChanged("LineWidth");
                }
            }
        }

        /// <summary>
        /// A new pen of this style; the caller disposes it.
        /// </summary>
        public Pen GetPen()
        {
            // The pen width is clamped to at least 0.1: LineWidth 0 or -2 gives a 0.1 pen, 3 stays
            // 3. The stored LineWidth is not changed.
            Pen pen = new Pen(m_Color, Math.Max(0.1f, m_LineWidth));
            pen.DashStyle = m_DashStyle;
            return pen;
        }

        public void DrawLine(Graphics gfx, int x1, int y1, int x2, int y2)
        {
            using (Pen pen = GetPen())
            {
                gfx.DrawLine(pen, x1, y1, x2, y2);
            }
        }

        public void DrawBox(Graphics gfx, Rectangle rect)
        {
            using (Pen pen = GetPen())
            {
                gfx.DrawRectangle(pen, rect);
            }
        }

        public void DrawPath(Graphics gfx, GraphicsPath path, Rectangle bounds)
        {
            // A null path draws nothing and creates no pen.
            if (path == null) return;
            using (Pen pen = GetPen())
            {
                gfx.DrawPath(pen, path);
            }
        }

        public void DrawPolygon(Graphics gfx, Point[] points)
        {
            // Fewer than two points draw nothing.
            if (points == null || points.Length < 2) return;
            using (Pen pen = GetPen())
            {
                gfx.DrawPolygon(pen, points);
            }
        }

        public void DrawLines(Graphics gfx, Point[] points, Rectangle bounds)
        {
            // Fewer than two points draw nothing.
            if (points == null || points.Length < 2) return;
            using (Pen pen = GetPen())
            {
                gfx.DrawLines(pen, points);
            }
        }

        protected internal override string GetSignature()
        {
            // The invariant culture keeps the signature the same under every locale: width 1.5
            // becomes "1.5", not "1,5", so IsDefault gives the same answer everywhere.
            return ColorSignature(m_Color) + "|" + m_DashStyle + "|" + m_LineWidth.ToString(System.Globalization.CultureInfo.InvariantCulture);
        }
    }
}
