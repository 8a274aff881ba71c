using System.Drawing;
using System.Drawing.Drawing2D;
using Ixdaza.Gantt.RenderRelations;

namespace Ixdaza.Gantt.Arrows
{
    /// <summary>
    /// Draws a line with an arrow head at its end.
    /// </summary>
    public class ArrowRenderer
    {
        private readonly float m_Width;
        private readonly float m_LengthRatio;
        private readonly bool m_Fill;
        private readonly float m_SetBack;

        /// <summary>
        /// width: width of the head; lengthRatio: length of the head as a multiple of its width;
        /// fill: solid head (else outline only); setBack: distance kept between the tip and the
        /// end point.
        /// </summary>
        public ArrowRenderer(float width, float lengthRatio, bool fill, float setBack)
        {
            m_Width = width;
            m_LengthRatio = lengthRatio <= 0 ? 1 : lengthRatio;
            m_Fill = fill;
            m_SetBack = setBack;
        }

        public float Width
        {
            get { return m_Width; }
        }

        /// <summary>
        /// Draws the line from start to end with pen and the head at end with brush.
        /// </summary>
        public void DrawArrow(Graphics gfx, Pen pen, Brush brush, PointF start, PointF end)
        {
            float length = m_Width * m_LengthRatio;
            PointF tip = end;
            if (m_SetBack > 0)
            {
                tip = ArrowHead.GetBase(start, end, m_SetBack);
            }
            PointF[] head = ArrowHead.GetPoints(start, tip, m_Width, length);
            if (head == null) return;
            PointF lineEnd = ArrowHead.GetBase(start, tip, length);
            if (lineEnd != start)
            {
                gfx.DrawLine(pen, start, lineEnd);
            }
            SmoothingMode old = gfx.SmoothingMode;
            gfx.SmoothingMode = SmoothingMode.AntiAlias;
            if (m_Fill && brush != null)
            {
                gfx.FillPolygon(brush, head);
            }
            else
            {
                using (Pen outline = new Pen(pen.Color, 1))
                {
                    gfx.DrawPolygon(outline, head);
                }
            }
            gfx.SmoothingMode = old;
        }
    }
}
