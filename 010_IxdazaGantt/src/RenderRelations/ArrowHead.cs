using System;
using System.Drawing;

namespace Ixdaza.Gantt.RenderRelations
{
    /// <summary>
    /// Geometry of the arrow head at the end of a relation line.
    /// </summary>
    public static class ArrowHead
    {
        /// <summary>
        /// The three corners of an arrow head whose tip lies at tip and which points along the
        /// line coming from from. Returns null when the two points coincide.
        /// </summary>
        public static PointF[] GetPoints(PointF from, PointF tip, float width, float length)
        {
            double dx = tip.X - from.X;
            double dy = tip.Y - from.Y;
            double len = Math.Sqrt(dx * dx + dy * dy);
            if (len < 0.001) return null;
            // unit vector along the line and its normal
            double ux = dx / len, uy = dy / len;
            double nx = -uy, ny = ux;
            double bx = tip.X - ux * length;
            double by = tip.Y - uy * length;
            double half = width / 2.0;
            return new PointF[]
            {
                tip,
                new PointF((float)(bx + nx * half), (float)(by + ny * half)),
                new PointF((float)(bx - nx * half), (float)(by - ny * half))
            };
        }

        /// <summary>
        /// The point where the line meets the base of the head, so the line does not poke
        /// through the tip.
        /// </summary>
        public static PointF GetBase(PointF from, PointF tip, float length)
        {
            double dx = tip.X - from.X;
            double dy = tip.Y - from.Y;
            double len = Math.Sqrt(dx * dx + dy * dy);
            if (len < 0.001) return tip;
            double l = Math.Min(length, len);
            return new PointF((float)(tip.X - dx / len * l), (float)(tip.Y - dy / len * l));
        }
    }
}
