/*
 * Supplies the metrics, brushes, pens, images and text styles that the data tip controls draw
 * with. Each enum key is mapped to a description that the PainterResources base turns into a
 * drawing object. Sizes and paddings pass through AutoScale, so they follow display scaling. The
 * paint methods switch to overlapped brushes, text styles and normal scroll images when the tip
 * has an expanded child, so the parent looks set back behind the child popup. Most members are
 * virtual, so a subclass can change single pieces.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Veldevik.Common;
using Veldevik.Scripter.Debugger.ExpressionEvaluation;

namespace Veldevik.Scripter.Debugger.UI.DataTips.Painting
{
	/// <summary>
	/// Represents a painter class for drawing DataTip control. Use <c>DataTip.DefaultPainter</c> to 
	/// tweak the default appearance, or create a new DataTipPainter instance and provide it in 
	/// DataTipShowParameters.
	/// </summary>
	public class DataTipPainter : PainterResources<DataTipPainterBrush, DataTipPainterPen, DataTipPainterImage, 
        DataTipPainterImageList, DataTipPainterTextStyle>
	{
        /// <summary>
        /// The border pen's width, truncated to an int. It is 1 with the pen defined below. The
        /// content control insets the list and buttons by this amount.
        /// </summary>
        public int PopupBorderThickness
        {
            get
            {
                return (int)GetPen(DataTipPainterPen.PopupBorder).Width;
            }
        }

        /// <summary>
        /// Both scroll buttons have this height, and it counts twice in the content control's
        /// capped height.
        /// </summary>
        public virtual int ScrollButtonHeight
        {
            get
            {
                return AutoScale(10);
            }
        }

        public virtual Padding ItemNameTextPadding
        {
            get
            {
                return AutoScale(new Padding(0, 1, 1, 1));
            }
        }

        public virtual Padding ItemValueTextPadding
        {
            get
            {
                return AutoScale(new Padding(1, 1, 4, 1));
            }
        }

        public virtual Padding ItemImagePadding
        {
            get
            {
                return AutoScale(new Padding(1, 0, 0, 0));
            }
        }

        public virtual Padding ExpandArrowPadding
        {
            get
            {
                return AutoScale(new Padding(2, 1, 1, 1));
            }
        }

        /// <summary>
        /// Used in the preferred size, in the capped height and in the content layout, so changing
        /// it moves all three together.
        /// </summary>
        public virtual Padding PopupPadding
        {
            get
            {
                return AutoScale(new Padding(2,2,2,2));
            }
        }

        public virtual void PaintItemBackground(Graphics g, Rectangle bounds, IDataTip dataTip, bool isHovered)
        {
            DataTipPainterBrush type;
            // An expanded child outranks hovering, so items don't highlight while a child popup is
            // shown.
            if(dataTip.HasExpandedItem)
            {
                type = DataTipPainterBrush.PopupBackgroundOverlapped;
            }
            else if(isHovered)
            {
                type = DataTipPainterBrush.ItemBackgroundHovered;
            }
            else
            {
                type = DataTipPainterBrush.PopupBackgroundNormal;
            }

            g.FillRectangle(GetBrush(type), bounds);
        }

        public virtual void PaintScrollButton(Graphics g, Rectangle bounds, IDataTip dataTip, bool up, bool highlighted)
        {
            PaintItemBackground(g, bounds, dataTip, isHovered: false);

            // The separator line is drawn inside the button: along its bottom edge for the up
            // button and along its top edge for the down button.
            var borderPadding = PopupBorderThickness;

            // Paint border
            var y = up ? (bounds.Bottom - borderPadding) : bounds.Top;
            g.DrawLine(GetPen(DataTipPainterPen.PopupBorder), new Point(bounds.Left, y), new Point(bounds.Right, y));

            // Paint icon
            var image = GetImage(highlighted && !dataTip.HasExpandedItem
                    ? (up ? DataTipPainterImage.ScrollUp : DataTipPainterImage.ScrollDown)
                    : (up ? DataTipPainterImage.ScrollUpNormal : DataTipPainterImage.ScrollDownNormal));
            // Centred image. Example: with a 10 px button and a 6 px image the image sits 2 px
            // down, and 1 px further for the down button to clear its separator.
            g.DrawImageUnscaled(image, bounds.Left + (bounds.Width - image.Width) / 2,
                                       bounds.Top + ((bounds.Height - image.Height) / 2) +
                                       (up ? 0 : borderPadding));
        }

        public virtual void PaintItemNameText(Graphics g, Rectangle bounds, IDataTip dataTip,
                                              EvaluationResult itemData, string name)
        {
            var style = GetTextStyle(dataTip.HasExpandedItem ?
                DataTipPainterTextStyle.ItemTextOverlapped :
                DataTipPainterTextStyle.ItemTextNormal);
            // SingleLine keeps long names to one line within bounds.
            TextRenderer.DrawText(g, name, style.Font, bounds, style.ForeColor, TextFormatFlags.SingleLine);
        }

        public void PaintPopupBackground(Graphics g, Region region, IDataTip dataTip)
        {
            // draw background so region behind popup will not be visible
            PaintItemBackground(g, Rectangle.Ceiling(region.GetBounds(g)), dataTip, isHovered: false);
        }

        public virtual Size MeasureItemNameText(EvaluationResult itemData, string name)
        {
            // The normal style is enough for measuring because both text styles use the same font.
            var style = GetTextStyle(DataTipPainterTextStyle.ItemTextNormal);
            // An empty proposed size leaves the single-line text width unconstrained.
            return TextRenderer.MeasureText(name, style.Font, new Size(), TextFormatFlags.SingleLine);
        }

        public virtual Size MeasureItemValueText(EvaluationResult itemData, string value)
        {
            var style = GetTextStyle(DataTipPainterTextStyle.ItemTextNormal);
            return TextRenderer.MeasureText(value, style.Font, new Size(), TextFormatFlags.SingleLine);
        }

        public virtual int GetItemTextHeight()
        {
            var style = GetTextStyle(DataTipPainterTextStyle.ItemTextNormal);
            return style.Font.Height;
        }

        public virtual Size GetItemImageSize()
        {
            // The public field image is taken as the size for every item image.
            return GetImage(DataTipPainterImage.FieldPublic).Size;
        }

        public virtual Size GetExpandArrowSize()
        {
            // The expanded arrow stands in for both arrow states.
            return GetImage(DataTipPainterImage.ExpandArrowExpanded).Size;
        }

        public virtual int GetColumnSeparatorWidth()
        {
            // Truncated to an int like PopupBorderThickness.
            return (int)GetPen(DataTipPainterPen.ColumnSeparator).Width;
        }

        public virtual void PaintColumnSeparator(Graphics g, Point top, Point bottom, IDataTip dataTip)
        {
            g.DrawLine(GetPen(DataTipPainterPen.ColumnSeparator), top, bottom);
        }

        public virtual void PaintItemValueText(Graphics g, Rectangle bounds, IDataTip dataTip,
                                               EvaluationResult itemData, string value)
        {
            var style = GetTextStyle(dataTip.HasExpandedItem ?
                DataTipPainterTextStyle.ItemTextOverlapped :
                DataTipPainterTextStyle.ItemTextNormal);
            TextRenderer.DrawText(g, value, style.Font, bounds, style.ForeColor, TextFormatFlags.SingleLine);
        }

        public virtual void PaintItemImage(Graphics g, Rectangle bounds, IDataTip dataTip,
                                           EvaluationResult itemData)
        {
            var image = GetImage(GetItemImage(itemData));
            g.DrawImage(image, bounds.Location);
        }

        public virtual void PaintItemExpandArrow(Graphics g, Rectangle bounds, IDataTip dataTip,
                                                 EvaluationResult itemData, bool expanded)
        {
            var image = GetImage(expanded ? DataTipPainterImage.ExpandArrowExpanded :
                                            DataTipPainterImage.ExpandArrowCollapsed);
            g.DrawImageUnscaled(image, bounds.Location);
        }

        public virtual void PaintPopupBorder(Graphics g, Rectangle bounds, IDataTip dataTip)
        {
            var pen = GetPen(DataTipPainterPen.PopupBorder);
            g.DrawRectangleAlignedInside(pen, bounds);
        }

        protected DataTipPainterImage GetItemImage(EvaluationResult itemData)
        {
            // Enum.Parse is case-sensitive here and throws if the helper returns a name that is
            // not a DataTipPainterImage member.
            return (DataTipPainterImage)Enum.Parse(typeof(DataTipPainterImage),
                                                   EvaluationResultsTreeHelper.GetImageName(itemData));
        }

        protected override BrushDescription GetBrushDescription(DataTipPainterBrush type)
        {
            // A brush type without a case here throws, so a new DataTipPainterBrush member needs
            // its own case.
            switch (type)
			{
            case DataTipPainterBrush.PopupBackgroundNormal:
                return MakeSolidBrush(0xE7E8EC);
            case DataTipPainterBrush.PopupBackgroundOverlapped:
                return MakeSolidBrush(0xD6D8DC);
            case DataTipPainterBrush.ItemBackgroundHovered:
                return MakeSolidBrush(0xEDEEF0);
            default:
				throw Check.GetEnumValueNotSupportedException(type);
			}
        }

        protected override ImageDescription GetImageDescription(DataTipPainterImage type)
        {
            switch (type)
            {
            case DataTipPainterImage.ScrollUp:
            case DataTipPainterImage.ScrollDown:
            case DataTipPainterImage.ScrollUpNormal:
            case DataTipPainterImage.ScrollDownNormal:
            case DataTipPainterImage.ExpandArrowCollapsed:
            case DataTipPainterImage.ExpandArrowExpanded:
                // The resource name is a fixed prefix plus the enum member name. Scroll and arrow
                // images come from the DataTips folder, symbol images from the Evaluation folder.
                return new ImageDescription(typeof(DataTipPainter).Assembly,
                    "Veldevik.Scripter.Debugger.UI.Resources.DataTips." + type);
            case DataTipPainterImage.FieldPrivate:
            case DataTipPainterImage.FieldProtected:
            case DataTipPainterImage.FieldPublic:
            case DataTipPainterImage.Icon:
            case DataTipPainterImage.Namespace:
            case DataTipPainterImage.PropertyPrivate:
            case DataTipPainterImage.PropertyProtected:
            case DataTipPainterImage.PropertyPublic:
                return new ImageDescription(typeof(DataTipPainter).Assembly,
                    "Veldevik.Scripter.Debugger.UI.Resources.Evaluation." + type);
            default:
                throw Check.GetEnumValueNotSupportedException(type);
            }
        }

        protected override ImageListDescription GetImageListDescription(DataTipPainterImageList type)
        {
            // No image lists are defined, so any request throws.
            throw Check.GetEnumValueNotSupportedException(type);
        }

        protected override PenDescription GetPenDescription(DataTipPainterPen type)
        {
            switch (type)
            {
            case DataTipPainterPen.PopupBorder:
            case DataTipPainterPen.ColumnSeparator:
                // Both pens share one description with width 1. PopupBorderThickness and
                // GetColumnSeparatorWidth read that width back.
                return MakeSolidPen(0xCCCEDB, 1);
            default:
                throw Check.GetEnumValueNotSupportedException(type);
            }
        }

        protected override TextStyleDescription GetTextStyleDescription(DataTipPainterTextStyle type)
        {
            switch (type)
			{
			case DataTipPainterTextStyle.ItemTextNormal:
				// Both styles use the menu font and differ only in colour, so sizes measured with
				// the normal style also fit overlapped text.
				return MakeTextStyle(SystemFonts.MenuFont, 0x1E1E1E);
            case DataTipPainterTextStyle.ItemTextOverlapped:
                return MakeTextStyle(SystemFonts.MenuFont, 0xA2A4A5);
            default:
				throw Check.GetEnumValueNotSupportedException(type);
			}
        }
    }
}
