// Stand-in for Veldevik.Common.Popup of the Veldevik library: a drop-down window that hosts one
// control, shown next to an owner control.
using System.Drawing;
using System.Windows.Forms;

namespace Veldevik.Common
{
    public enum PopupAnimations
    {
        None,
        Slide,
        Blend,
    }

    [System.ComponentModel.DesignerCategory("Code")]
    public class Popup : ToolStripDropDown
    {
        private readonly ToolStripControlHost host;

        public Popup(Control content)
        {
            Content = content;
            AutoSize = false;
            DoubleBuffered = true;
            Padding = Padding.Empty;
            Margin = Padding.Empty;
            DropShadowEnabled = false;
            host = new ToolStripControlHost(content)
            {
                AutoSize = false,
                Padding = Padding.Empty,
                Margin = Padding.Empty,
            };
            Items.Add(host);
        }

        public Control Content { get; private set; }

        /// <summary>Kept for callers; the stand-in shows and hides without animation.</summary>
        public PopupAnimations ShowingAnimation { get; set; }

        public PopupAnimations HidingAnimation { get; set; }

        public bool FocusOnOpen { get; set; } = true;

        /// <summary>Shows the popup below the given area of the owner's client coordinates.</summary>
        public void Show(Control control, Rectangle area)
        {
            var screen = control.RectangleToScreen(area);
            Show(new Point(screen.Left, screen.Bottom));
            if (FocusOnOpen)
                Content.Focus();
        }

        protected override void OnSizeChanged(System.EventArgs e)
        {
            base.OnSizeChanged(e);
            if (host != null)
            {
                host.Size = Size;
                Content.Size = Size;
            }
        }

        /// <summary>The content fills the popup, without the drop-down's own margins.</summary>
        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            if (host != null)
            {
                host.Size = Size;
                SetItemLocation(host, Point.Empty);
            }
        }
    }
}
