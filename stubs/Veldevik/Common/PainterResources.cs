// Stand-in for Veldevik.Common.PainterResources of the Veldevik library: a painter's brushes, pens,
// images and text styles, created on first use from descriptions the derived painter gives.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

namespace Veldevik.Common
{
    public class BrushDescription
    {
        public BrushDescription(Color color)
        {
            Color = color;
        }

        public Color Color { get; private set; }
    }

    public class PenDescription
    {
        public PenDescription(Color color, float width)
        {
            Color = color;
            Width = width;
        }

        public Color Color { get; private set; }

        public float Width { get; private set; }
    }

    public class ImageDescription
    {
        public ImageDescription(Assembly assembly, string resourceName)
        {
            Assembly = assembly;
            ResourceName = resourceName;
        }

        public Assembly Assembly { get; private set; }

        public string ResourceName { get; private set; }
    }

    public class ImageListDescription
    {
        public ImageListDescription(Size imageSize, params ImageDescription[] images)
        {
            ImageSize = imageSize;
            Images = images;
        }

        public Size ImageSize { get; private set; }

        public ImageDescription[] Images { get; private set; }
    }

    public class TextStyleDescription
    {
        public TextStyleDescription(Font font, Color foreColor)
        {
            Font = font;
            ForeColor = foreColor;
        }

        public Font Font { get; private set; }

        public Color ForeColor { get; private set; }
    }

    /// <summary>A text style in use: its font and colour.</summary>
    public class TextStyle
    {
        public TextStyle(Font font, Color foreColor)
        {
            Font = font;
            ForeColor = foreColor;
        }

        public Font Font { get; private set; }

        public Color ForeColor { get; private set; }
    }

    public abstract class PainterResources<TBrush, TPen, TImage, TImageList, TTextStyle> : IDisposable
    {
        private readonly Dictionary<TBrush, Brush> brushes = new Dictionary<TBrush, Brush>();
        private readonly Dictionary<TPen, Pen> pens = new Dictionary<TPen, Pen>();
        private readonly Dictionary<TImage, Image> images = new Dictionary<TImage, Image>();
        private readonly Dictionary<TImageList, ImageList> imageLists = new Dictionary<TImageList, ImageList>();
        private readonly Dictionary<TTextStyle, TextStyle> textStyles = new Dictionary<TTextStyle, TextStyle>();

        public Brush GetBrush(TBrush type)
        {
            Brush brush;
            if (!brushes.TryGetValue(type, out brush))
            {
                brush = new SolidBrush(GetBrushDescription(type).Color);
                brushes.Add(type, brush);
            }
            return brush;
        }

        public Pen GetPen(TPen type)
        {
            Pen pen;
            if (!pens.TryGetValue(type, out pen))
            {
                var description = GetPenDescription(type);
                pen = new Pen(description.Color, AutoScale(description.Width));
                pens.Add(type, pen);
            }
            return pen;
        }

        public Image GetImage(TImage type)
        {
            Image image;
            if (!images.TryGetValue(type, out image))
            {
                image = LoadImage(GetImageDescription(type));
                images.Add(type, image);
            }
            return image;
        }

        public ImageList GetImageList(TImageList type)
        {
            ImageList imageList;
            if (!imageLists.TryGetValue(type, out imageList))
            {
                var description = GetImageListDescription(type);
                imageList = new ImageList { ImageSize = description.ImageSize, ColorDepth = ColorDepth.Depth32Bit };
                foreach (var imageDescription in description.Images)
                    imageList.Images.Add(LoadImage(imageDescription));
                imageLists.Add(type, imageList);
            }
            return imageList;
        }

        public TextStyle GetTextStyle(TTextStyle type)
        {
            TextStyle style;
            if (!textStyles.TryGetValue(type, out style))
            {
                var description = GetTextStyleDescription(type);
                style = new TextStyle(description.Font, description.ForeColor);
                textStyles.Add(type, style);
            }
            return style;
        }

        public int AutoScale(int value)
        {
            return DisplayScaling.AutoScale(value);
        }

        public float AutoScale(float value)
        {
            return value <= 1f ? value : value * DisplayScaling.ScaleFactor;
        }

        public Padding AutoScale(Padding value)
        {
            return DisplayScaling.AutoScale(value);
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (!disposing)
                return;
            foreach (var brush in brushes.Values) brush.Dispose();
            foreach (var pen in pens.Values) pen.Dispose();
            foreach (var image in images.Values) image.Dispose();
            foreach (var imageList in imageLists.Values) imageList.Dispose();
            brushes.Clear();
            pens.Clear();
            images.Clear();
            imageLists.Clear();
            textStyles.Clear();
        }

        protected abstract BrushDescription GetBrushDescription(TBrush type);

        protected abstract PenDescription GetPenDescription(TPen type);

        protected abstract ImageDescription GetImageDescription(TImage type);

        protected abstract ImageListDescription GetImageListDescription(TImageList type);

        protected abstract TextStyleDescription GetTextStyleDescription(TTextStyle type);

        protected static BrushDescription MakeSolidBrush(int rgb)
        {
            return new BrushDescription(FromRgb(rgb));
        }

        protected static PenDescription MakeSolidPen(int rgb, float width)
        {
            return new PenDescription(FromRgb(rgb), width);
        }

        protected static TextStyleDescription MakeTextStyle(Font font, int rgb)
        {
            return new TextStyleDescription(font, FromRgb(rgb));
        }

        private static Color FromRgb(int rgb)
        {
            return Color.FromArgb(255, (rgb >> 16) & 0xFF, (rgb >> 8) & 0xFF, rgb & 0xFF);
        }

        /// <summary>Reads a manifest resource (with or without a picture extension); a missing one
        /// gives a blank 16x16 image.</summary>
        private static Image LoadImage(ImageDescription description)
        {
            foreach (var suffix in new[] { "", ".png", ".bmp", ".ico" })
            {
                var stream = description.Assembly.GetManifestResourceStream(description.ResourceName + suffix);
                if (stream != null)
                {
                    using (stream)
                    using (var image = Image.FromStream(stream))
                        return new Bitmap(image);
                }
            }
            return new Bitmap(16, 16);
        }
    }
}
