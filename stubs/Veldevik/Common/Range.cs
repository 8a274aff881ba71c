// Stand-in for Veldevik.Common.Range of the Veldevik library: a text range in (column, line)
// coordinates, both 0-based.
using System.Drawing;

namespace Veldevik.Common
{
    public class Range
    {
        public Range()
        {
        }

        public Range(int startX, int startY, int endX, int endY)
        {
            StartPoint = new Point(startX, startY);
            EndPoint = new Point(endX, endY);
        }

        public Range(Point startPoint, Point endPoint)
        {
            StartPoint = startPoint;
            EndPoint = endPoint;
        }

        public Point StartPoint { get; set; }

        public Point EndPoint { get; set; }

        public bool IsEmpty => StartPoint == EndPoint;

        public override string ToString()
        {
            return string.Format("({0},{1})-({2},{3})", StartPoint.X, StartPoint.Y, EndPoint.X, EndPoint.Y);
        }
    }
}
