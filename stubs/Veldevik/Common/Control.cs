// Stand-in for Veldevik.Common.IControl (Veldevik library): what callers use of the library's
// controls through an interface - docking, bounds, focus, repaint - as WinForms controls have them.
using System.Drawing;
using System.Windows.Forms;

namespace Veldevik.Common
{
    public interface IControl
    {
        DockStyle Dock { get; set; }

        Rectangle Bounds { get; set; }

        bool Focus();

        void Invalidate();
    }
}
