// Stand-in for the drawing helpers of Veldevik.Common (Veldevik library): rectangle arithmetic with
// paddings, aligned rectangles, and scaling to the screen's DPI.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Veldevik.Common
{
    public static class RectangleExtensions
    {
        public static Rectangle InflatedWithPadding(this Rectangle rectangle, Padding padding)
        {
            return Rectangle.FromLTRB(rectangle.Left - padding.Left, rectangle.Top - padding.Top,
                rectangle.Right + padding.Right, rectangle.Bottom + padding.Bottom);
        }

        public static Rectangle DeflatedWithPadding(this Rectangle rectangle, Padding padding)
        {
            return Rectangle.FromLTRB(rectangle.Left + padding.Left, rectangle.Top + padding.Top,
                rectangle.Right - padding.Right, rectangle.Bottom - padding.Bottom);
        }

        public static Rectangle WithOffset(this Rectangle rectangle, int x, int y)
        {
            rectangle.Offset(x, y);
            return rectangle;
        }

        public static Rectangle WithX(this Rectangle rectangle, int x)
        {
            return new Rectangle(x, rectangle.Y, rectangle.Width, rectangle.Height);
        }

        public static Rectangle WithY(this Rectangle rectangle, int y)
        {
            return new Rectangle(rectangle.X, y, rectangle.Width, rectangle.Height);
        }
    }

    public static class GraphicsExtensions
    {
        /// <summary>Draws the outline so that the pen's whole width lies inside the rectangle.</summary>
        public static void DrawRectangleAlignedInside(this Graphics graphics, Pen pen, Rectangle bounds)
        {
            var width = Math.Max(1, (int)pen.Width);
            var half = width / 2;
            graphics.DrawRectangle(pen, bounds.Left + half, bounds.Top + half,
                bounds.Width - width, bounds.Height - width);
        }
    }

    public static class DisplayScaling
    {
        private static float? scaleFactor;

        /// <summary>The screen's DPI divided by 96.</summary>
        public static float ScaleFactor
        {
            get
            {
                if (scaleFactor == null)
                {
                    try
                    {
                        using (var g = Graphics.FromHwnd(IntPtr.Zero))
                            scaleFactor = g.DpiX / 96f;
                    }
                    catch (Exception)
                    {
                        scaleFactor = 1f;
                    }
                }
                return scaleFactor.Value;
            }
        }

        public static int AutoScale(int value)
        {
            return (int)Math.Round(value * ScaleFactor);
        }

        public static Padding AutoScale(Padding value)
        {
            return new Padding(AutoScale(value.Left), AutoScale(value.Top), AutoScale(value.Right), AutoScale(value.Bottom));
        }

        public static Size AutoScale(Size value)
        {
            return new Size(AutoScale(value.Width), AutoScale(value.Height));
        }
    }

    public static class DisplayScalingHelper
    {
        /// <summary>Gives the control and its children the font, keeping each child's style.</summary>
        public static void SetFont(this Control control, Font font)
        {
            control.Font = font;
            foreach (Control child in control.Controls)
            {
                if (child.Font.Style != font.Style)
                    child.Font = new Font(font, child.Font.Style);
            }
        }
    }
}
