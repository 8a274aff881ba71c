/*
 * Paints chosen items of a checked list with their own background colors, looked up by item index
 * in a dictionary set through ApplyItemsBackColor.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;

namespace LorsaTro.Ui
{
    public class CheckedListBoxColorable : CheckedListBox
    {
        private Dictionary<int, Color> _itemsBackColor;
        public CheckedListBoxColorable()
        {
            this.DoubleBuffered = true;
        }

        public Dictionary<int, Color> ColorItems
        {
            get
            {
                return _itemsBackColor;
            }
        }

        public void ApplyItemsBackColor(Dictionary<int, Color> itemsBackColor)
        {
            // The caller's dictionary is kept by reference, so later edits to it appear only after
            // the next repaint.
            _itemsBackColor = itemsBackColor;
            // Forces a repaint so the new colors appear at once.
            this.Invalidate();
        }

        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            // Stays on default drawing until a dictionary is applied, and for any index without an
            // entry.
            if (ColorItems != null && ColorItems.TryGetValue(e.Index, out Color backColor))
            {
                DrawItemEventArgs eColored = new DrawItemEventArgs(
                    e.Graphics, e.Font, e.Bounds, e.Index, e.State, e.ForeColor, backColor);

                base.OnDrawItem(eColored);
            }
            else
            {
                base.OnDrawItem(e);
            }
        }
    }
}
