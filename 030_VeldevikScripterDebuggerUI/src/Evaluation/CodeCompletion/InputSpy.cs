/*
 * Gives popups the application's keyboard and mouse input before any control sees it.
 * RegisterListener keeps a list of listeners and installs one message filter when the first
 * listener arrives. UnregisterListener takes the filter off again when the last listener leaves.
 * For each message, the filter calls Dispatch, which copies the list, turns key, button, move and
 * wheel messages into event args, and calls every listener of the matching interface. The message
 * is swallowed when any listener returns true.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Veldevik.Scripter.Debugger.UI.Evaluation.CodeCompletion
{
    /// <summary>
    /// Lets popups see the mouse and keyboard input of the whole application before the controls
    /// get it, through a message filter that is in place while anyone listens.
    /// </summary>
    public static class InputSpy
    {
        /// <summary>
        /// Win32 message ids. The WM_NC ones come from the non-client area, such as the title bar
        /// and borders.
        /// </summary>
        private const int WM_KEYDOWN = 0x0100;
        private const int WM_KEYUP = 0x0101;
        private const int WM_SYSKEYDOWN = 0x0104;
        private const int WM_SYSKEYUP = 0x0105;
        private const int WM_MOUSEMOVE = 0x0200;
        private const int WM_LBUTTONDOWN = 0x0201;
        private const int WM_LBUTTONUP = 0x0202;
        private const int WM_RBUTTONDOWN = 0x0204;
        private const int WM_RBUTTONUP = 0x0205;
        private const int WM_MBUTTONDOWN = 0x0207;
        private const int WM_MBUTTONUP = 0x0208;
        private const int WM_MOUSEWHEEL = 0x020A;
        private const int WM_NCMOUSEMOVE = 0x00A0;
        private const int WM_NCLBUTTONDOWN = 0x00A1;
        private const int WM_NCLBUTTONUP = 0x00A2;
        private const int WM_NCRBUTTONDOWN = 0x00A4;
        private const int WM_NCRBUTTONUP = 0x00A5;

        /// <summary>
        /// Holds each registered listener once and doubles as the lock object. The filter is
        /// installed exactly while this list is not empty.
        /// </summary>
        private static readonly List<object> listeners = new List<object>();
        private static MessageFilter filter;

        public interface IInputSpyMouseListener
        {
            /// <returns>True when the message is handled and must not reach its control.</returns>
            bool OnInputSpyMouseDown(InputSpyMouseEventArgs e);

            bool OnInputSpyMouseMove(InputSpyMouseEventArgs e);

            bool OnInputSpyMouseUp(InputSpyMouseEventArgs e);

            bool OnInputSpyMouseWheel(InputSpyMouseEventArgs e);
        }

        public interface IInputSpyKeyboardListener
        {
            /// <returns>True when the message is handled and must not reach its control.</returns>
            bool OnInputSpyKeyDown(InputSpyKeyEventArgs e);

            bool OnInputSpyKeyUp(InputSpyKeyEventArgs e);
        }

        public class InputSpyMouseEventArgs : EventArgs
        {
            public InputSpyMouseEventArgs(Point location, MouseButtons button, int delta)
            {
                Location = location;
                Button = button;
                Delta = delta;
            }

            /// <summary>
            /// The pointer's position on the screen.
            /// </summary>
            public Point Location { get; private set; }

            public MouseButtons Button { get; private set; }

            /// <summary>
            /// Wheel movement; positive away from the user.
            /// </summary>
            public int Delta { get; private set; }
        }

        public class InputSpyKeyEventArgs : EventArgs
        {
            public InputSpyKeyEventArgs(Keys keyData)
            {
                KeyData = keyData;
            }

            /// <summary>
            /// The key with the modifiers held.
            /// </summary>
            public Keys KeyData { get; private set; }

            /// <summary>
            /// Strips the modifier bits, so Ctrl+Space gives just Space.
            /// </summary>
            public Keys KeyCode => KeyData & Keys.KeyCode;
        }

        /// <summary>
        /// Adds a listener: an <see cref="IInputSpyMouseListener"/>, an
        /// <see cref="IInputSpyKeyboardListener"/>, or both.
        /// </summary>
        public static void RegisterListener(object listener)
        {
            if (listener == null)
                return;
            lock (listeners)
            {
                if (!listeners.Contains(listener))
                    listeners.Add(listener);
                // The first registration installs the filter. Application.AddMessageFilter
                // attaches it to the message loop of the calling thread.
                if (filter == null)
                {
                    filter = new MessageFilter();
                    Application.AddMessageFilter(filter);
                }
            }
        }

        public static void UnregisterListener(object listener)
        {
            if (listener == null)
                return;
            lock (listeners)
            {
                listeners.Remove(listener);
                // Removing the last listener removes the filter, so no message is inspected while
                // nobody listens. A later registration creates a new filter.
                if (listeners.Count == 0 && filter != null)
                {
                    Application.RemoveMessageFilter(filter);
                    filter = null;
                }
            }
        }

        private static bool Dispatch(ref Message m)
        {
            // Listeners are copied under the lock and called outside it. A callback may therefore
            // register or unregister listeners without changing the loop it runs in.
            object[] current;
            lock (listeners)
                current = listeners.ToArray();
            if (current.Length == 0)
                return false;

            var handled = false;
            switch (m.Msg)
            {
                case WM_KEYDOWN:
                case WM_SYSKEYDOWN:
                case WM_KEYUP:
                case WM_SYSKEYUP:
                    // WParam holds the virtual key code, and the modifiers come from the current
                    // keyboard state. For example, pressing C with Ctrl held gives Keys.C |
                    // Keys.Control.
                    var keyArgs = new InputSpyKeyEventArgs((Keys)(int)(long)m.WParam | Control.ModifierKeys);
                    var down = m.Msg == WM_KEYDOWN || m.Msg == WM_SYSKEYDOWN;
                    // The compound |= still calls each listener after one has returned true. Every
                    // listener sees the message, and one true is enough to swallow it.
                    foreach (var listener in current.OfType<IInputSpyKeyboardListener>())
                        handled |= down ? listener.OnInputSpyKeyDown(keyArgs) : listener.OnInputSpyKeyUp(keyArgs);
                    break;

                case WM_MOUSEMOVE:
                case WM_NCMOUSEMOVE:
                    // The location is not read from the message but from Control.MousePosition,
                    // the cursor's screen position at dispatch time. Each listener gets its own
                    // args object.
                    foreach (var listener in current.OfType<IInputSpyMouseListener>())
                        handled |= listener.OnInputSpyMouseMove(MouseArgs(MouseButtons.None, 0));
                    break;

                case WM_LBUTTONDOWN:
                case WM_RBUTTONDOWN:
                case WM_MBUTTONDOWN:
                case WM_NCLBUTTONDOWN:
                case WM_NCRBUTTONDOWN:
                    foreach (var listener in current.OfType<IInputSpyMouseListener>())
                        handled |= listener.OnInputSpyMouseDown(MouseArgs(ButtonOf(m.Msg), 0));
                    break;

                case WM_LBUTTONUP:
                case WM_RBUTTONUP:
                case WM_MBUTTONUP:
                case WM_NCLBUTTONUP:
                case WM_NCRBUTTONUP:
                    foreach (var listener in current.OfType<IInputSpyMouseListener>())
                        handled |= listener.OnInputSpyMouseUp(MouseArgs(ButtonOf(m.Msg), 0));
                    break;

                case WM_MOUSEWHEEL:
                    // The wheel delta is the signed high word of WParam. For example, 0x00780000
                    // gives 120, one notch away from the user, and 0xFF880000 gives -120.
                    var delta = (short)((long)m.WParam >> 16);
                    foreach (var listener in current.OfType<IInputSpyMouseListener>())
                        handled |= listener.OnInputSpyMouseWheel(MouseArgs(MouseButtons.None, delta));
                    break;
            }
            // False lets the message go on to its control. This also holds for every message the
            // switch does not list.
            return handled;
        }

        private static InputSpyMouseEventArgs MouseArgs(MouseButtons button, int delta)
        {
            return new InputSpyMouseEventArgs(Control.MousePosition, button, delta);
        }

        /// <summary>
        /// Maps a button message to its button. Every message not listed, which covers the
        /// left-button ones, gives Left.
        /// </summary>
        private static MouseButtons ButtonOf(int message)
        {
            switch (message)
            {
                case WM_RBUTTONDOWN:
                case WM_RBUTTONUP:
                case WM_NCRBUTTONDOWN:
                case WM_NCRBUTTONUP:
                    return MouseButtons.Right;
                case WM_MBUTTONDOWN:
                case WM_MBUTTONUP:
                    return MouseButtons.Middle;
                default:
                    return MouseButtons.Left;
            }
        }

        private sealed class MessageFilter : IMessageFilter
        {
            /// <summary>
            /// Returning true from PreFilterMessage makes WinForms drop the message before it
            /// reaches its window.
            /// </summary>
            public bool PreFilterMessage(ref Message m)
            {
                return Dispatch(ref m);
            }
        }
    }
}
