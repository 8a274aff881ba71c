/*
 * Describes combo entries by their text and image index, and draws them in a list-only,
 * owner-drawn combo box with fixed item height. Each entry's image is taken from the control's
 * ImageList and centred vertically, with the text after it. Setting ImageList makes the item
 * height tall enough for the images, then repaints. An entry that is not an ImageComboBoxItem, or
 * whose index does not fit the list, is drawn as its ToString text only.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Ixdaza.Gantt.Dialogs.Controls
{
    /// <summary>
    /// Entry of an ImageComboBox: text and the index of its image in the combo's ImageList.
    /// </summary>
    public class ImageComboBoxItem
    {
        private string m_Text;
        private int m_ImageIndex;
        private object m_Tag;

        public ImageComboBoxItem(string text, int imageIndex)
        {
            m_Text = text ?? "";
            m_ImageIndex = imageIndex;
        }

        public string Text
        {
            get { return m_Text; }
            set { m_Text = value ?? ""; }
        }

        public int ImageIndex
        {
            get { return m_ImageIndex; }
            set { m_ImageIndex = value; }
        }

        public object Tag
        {
            get { return m_Tag; }
            set { m_Tag = value; }
        }

        public override string ToString()
        {
            return m_Text;
        }
    }

    /// <summary>
    /// Drop-down list drawing an image in front of each entry's text.
    /// </summary>
    public class ImageComboBox : ComboBox
    {
        private ImageList m_ImageList;

        public ImageComboBox()
        {
            DrawMode = DrawMode.OwnerDrawFixed;
            DropDownStyle = ComboBoxStyle.DropDownList;
        }

        public ImageList ImageList
        {
            get { return m_ImageList; }
            set
            {
                m_ImageList = value;
                // ItemHeight only grows, to the image height plus 2: with 16-pixel images a
                // smaller height becomes 18, and a larger height stays as it is.
                if (value != null) ItemHeight = Math.Max(ItemHeight, value.ImageSize.Height + 2);
                Invalidate();
            }
        }

        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            e.DrawBackground();
            // Index is -1 when the box draws with nothing selected; then only the background and
            // the focus rectangle are drawn.
            if (e.Index >= 0 && e.Index < Items.Count)
            {
                object item = Items[e.Index];
                ImageComboBoxItem icItem = item as ImageComboBoxItem;
                int x = e.Bounds.Left + 2;
                // An entry with no valid image keeps x at 2 pixels from the left, so its text
                // starts there.
                if (icItem != null && m_ImageList != null && icItem.ImageIndex >= 0 && icItem.ImageIndex < m_ImageList.Images.Count)
                {
                    Image img = m_ImageList.Images[icItem.ImageIndex];
                    e.Graphics.DrawImage(img, x, e.Bounds.Top + (e.Bounds.Height - img.Height) / 2);
                    // With a 16-wide image and Bounds.Left 0, the image is drawn at x 2 and the
                    // text starts at x 22.
                    x += img.Width + 4;
                }
                using (SolidBrush brush = new SolidBrush(e.ForeColor))
                {
                    StringFormat sf = new StringFormat();
                    sf.LineAlignment = StringAlignment.Center;
                    // Falls back to the control's own Font when the event gives none.
                    e.Graphics.DrawString(item.ToString(), e.Font ?? Font, brush, new RectangleF(x, e.Bounds.Top, e.Bounds.Right - x, e.Bounds.Height), sf);
                }
            }
            e.DrawFocusRectangle();
            base.OnDrawItem(e);
        }
    }
}
