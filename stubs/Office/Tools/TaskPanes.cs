// Stand-in for VSTO's custom task panes (Microsoft.Office.Tools.CustomTaskPane: a pane docked in
// the window of the Office host program, which is not here): the pane's control is shown in a
// plain tool window of its own while the pane is visible.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Microsoft.Office.Tools
{
    /// <summary>
    /// Shows each task pane's user control in a floating tool window of its own, created on first
    /// show and hidden rather than closed when the user closes it; DockPosition is kept but never
    /// read, unlike Office, which docks the pane at that edge of its own window.
    /// </summary>
    public enum MsoCTPDockPosition { msoCTPDockPositionLeft = 0, msoCTPDockPositionTop = 1, msoCTPDockPositionRight = 2, msoCTPDockPositionBottom = 3, msoCTPDockPositionFloating = 4 }

    /// <summary>A task pane: a user control with a title, shown or hidden by Visible.</summary>
    public class CustomTaskPane : IDisposable
    {
        private Form _window;
        private int _width;

        internal CustomTaskPane(UserControl control, string title)
        {
            Control = control;
            Title = title;
            _width = control.Width;
        }

        public UserControl Control { get; }
        public string Title { get; }
        public MsoCTPDockPosition DockPosition { get; set; } = MsoCTPDockPosition.msoCTPDockPositionRight;
        public event EventHandler VisibleChanged;

        public int Width
        {
            get => _window != null ? _window.ClientSize.Width : _width;
            set { _width = value; if (_window != null) _window.ClientSize = new System.Drawing.Size(value, _window.ClientSize.Height); }
        }

        public int Height => _window != null ? _window.ClientSize.Height : Control.Height;

        public bool Visible
        {
            get => _window != null && _window.Visible;
            set
            {
                if (value == Visible) return;
                if (value)
                {
                    if (_window == null)
                    {
                        _window = new Form { Text = Title, FormBorderStyle = FormBorderStyle.SizableToolWindow, ShowInTaskbar = false, ClientSize = new System.Drawing.Size(_width, Math.Max(Control.Height, 400)) };
                        Control.Dock = DockStyle.Fill;
                        _window.Controls.Add(Control);
                        _window.FormClosing += (s, e) => { if (e.CloseReason == CloseReason.UserClosing) { e.Cancel = true; Visible = false; } };
                    }
                    _window.Show();
                }
                else
                {
                    _width = _window.ClientSize.Width;
                    _window.Hide();
                }
                VisibleChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public void Dispose()
        {
            if (_window != null) { _window.Controls.Remove(Control); _window.Dispose(); _window = null; }
        }
    }

    /// <summary>The task panes of an add-in.</summary>
    public class CustomTaskPaneCollection : IEnumerable<CustomTaskPane>, IDisposable
    {
        private readonly List<CustomTaskPane> _panes = new List<CustomTaskPane>();
        public int Count => _panes.Count;
        public CustomTaskPane this[int index] => _panes[index];
        public CustomTaskPane Add(UserControl control, string title) { var pane = new CustomTaskPane(control, title); _panes.Add(pane); return pane; }
        public bool Remove(CustomTaskPane pane) { pane.Dispose(); return _panes.Remove(pane); }
        public void Dispose() { foreach (var pane in _panes) pane.Dispose(); _panes.Clear(); }
        public IEnumerator<CustomTaskPane> GetEnumerator() => _panes.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _panes.GetEnumerator();
    }
}
