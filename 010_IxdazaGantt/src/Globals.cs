using System.Windows.Forms;

namespace Ixdaza.Gantt
{
    /// <summary>
    /// Messages shown by the dialogs of the control (same boxes and title as Helpers).
    /// </summary>
    public static class Globals
    {
        public static void ErrMsgBox(string message)
        {
            Helpers.ErrMsgBox(message);
        }

        public static void InfoMsgBox(string message)
        {
            Helpers.InfoMsgBox(message);
        }

        public static DialogResult QuestionMsgBox(string message)
        {
            return Helpers.QuestionMsgBox(message);
        }
    }
}
