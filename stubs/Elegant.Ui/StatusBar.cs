// Stand-in for the Elegant.Ui ribbon library: the status bar with its areas and panes, the slider
// and the progress bar. Plain WinForms layout: children side by side.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Elegant.Ui
{
    /// <summary>Lays its visible children side by side, from the left.</summary>
    public class StatusBarRow : Control
    {
        public StatusBarRow()
        {
            AutoSize = true;
        }

        public override Size GetPreferredSize(Size proposedSize)
        {
            int width = 0, height = 22;
            foreach (System.Windows.Forms.Control child in Controls)
            {
                if (!child.Visible && IsHandleCreated) continue;
                Size size = child.AutoSize ? child.GetPreferredSize(Size.Empty) : child.Size;
                width += size.Width + 2;
                height = Math.Max(height, size.Height);
            }
            return new Size(Math.Max(width, 4), height);
        }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            int x = 0;
            foreach (System.Windows.Forms.Control child in Controls)
            {
                if (!child.Visible) continue;
                Size size = child.AutoSize ? child.GetPreferredSize(Size.Empty) : child.Size;
                child.Bounds = new Rectangle(x, Math.Max(0, (Height - size.Height) / 2), size.Width, Math.Min(size.Height, Height));
                x += size.Width + 2;
            }
        }

        protected override void OnControlAdded(ControlEventArgs e) { base.OnControlAdded(e); AdjustSize(); }
        protected override void OnControlRemoved(ControlEventArgs e) { base.OnControlRemoved(e); AdjustSize(); }

        protected override void OnPaint(PaintEventArgs e) { }
    }

    /// <summary>The status bar at the bottom of the window: a controls area on the left, a notifications area on the right.</summary>
    public class StatusBar : Control
    {
        public StatusBar()
        {
            Dock = DockStyle.Bottom;
            Height = 24;
        }

        /// <summary>Whether the bar is drawn as part of the form's frame (here it is always a plain docked control).</summary>
        public bool IntegrateWithForm { get; set; } = true;

        public StatusBarControlsArea ControlsArea { get; set; }
        public StatusBarNotificationsArea NotificationsArea { get; set; }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            int left = 2, right = Width - 2;
            foreach (System.Windows.Forms.Control child in Controls)
            {
                if (!child.Visible) continue;
                Size size = child.AutoSize ? child.GetPreferredSize(Size.Empty) : child.Size;
                if (child is StatusBarNotificationsArea)
                {
                    right -= size.Width;
                    child.Bounds = new Rectangle(right, 1, size.Width, Height - 2);
                }
                else
                {
                    child.Bounds = new Rectangle(left, 1, size.Width, Height - 2);
                    left += size.Width + 2;
                }
            }
        }

        protected override void OnControlAdded(ControlEventArgs e) { base.OnControlAdded(e); PerformLayout(); }

        protected override void OnPaint(PaintEventArgs e)
        {
            e.Graphics.DrawLine(SystemPens.ControlDark, 0, 0, Width, 0);
        }
    }

    /// <summary>Base of the two areas of a status bar.</summary>
    public class StatusBarAreaBase : StatusBarRow
    {
    }

    public class StatusBarControlsArea : StatusBarAreaBase
    {
    }

    public class StatusBarNotificationsArea : StatusBarAreaBase
    {
    }

    /// <summary>One pane of a status bar area, holding a few controls.</summary>
    public class StatusBarPane : StatusBarRow
    {
    }

    public class SliderValueChangedEventArgs : EventArgs
    {
        public SliderValueChangedEventArgs(int oldValue, int newValue)
        {
            OldValue = oldValue;
            NewValue = newValue;
        }

        public int OldValue { get; private set; }
        public int NewValue { get; private set; }
    }

    public delegate void SliderValueChangedEventHandler(object sender, SliderValueChangedEventArgs e);

    /// <summary>A horizontal slider (the zoom slider of the status bar).</summary>
    public class Slider : Control
    {
        private int _minimum;
        private int _maximum = 100;
        private int _value;
        private bool _dragging;

        public Slider()
        {
            Size = new Size(120, 20);
        }

        public event SliderValueChangedEventHandler ValueChanged;

        public int Minimum
        {
            get { return _minimum; }
            set { _minimum = value; if (_maximum < value) _maximum = value; Value = _value; Invalidate(); }
        }

        public int Maximum
        {
            get { return _maximum; }
            set { _maximum = value; if (_minimum > value) _minimum = value; Value = _value; Invalidate(); }
        }

        public int Value
        {
            get { return _value; }
            set
            {
                int clamped = Math.Max(_minimum, Math.Min(_maximum, value));
                if (clamped == _value) return;
                int old = _value;
                _value = clamped;
                Invalidate();
                ValueChanged?.Invoke(this, new SliderValueChangedEventArgs(old, clamped));
                Command command = BoundCommand;
                if (command != null) command.SetData(clamped, this);
            }
        }

        public int TickFrequency { get; set; } = 10;
        public bool ShowMinMaxTicks { get; set; } = true;
        public bool IsSnapToTickEnabled { get; set; }
        public bool IsMoveToPointEnabled { get; set; }

        internal override void OnCommandDataChanged()
        {
            Command command = BoundCommand;
            if (command != null && command.Data is int) Value = (int)command.Data;
        }

        private int ValueAt(int x)
        {
            int span = Math.Max(1, Width - 12);
            double fraction = Math.Max(0, Math.Min(1, (x - 6) / (double)span));
            int value = _minimum + (int)Math.Round(fraction * (_maximum - _minimum));
            if (IsSnapToTickEnabled && TickFrequency > 0)
            {
                int snapped = _minimum + (int)Math.Round((value - _minimum) / (double)TickFrequency) * TickFrequency;
                if (Math.Abs(snapped - value) <= TickFrequency / 10) value = snapped;
            }
            return value;
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (e.Button != MouseButtons.Left) return;
            _dragging = true;
            Value = ValueAt(e.X);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (_dragging) Value = ValueAt(e.X);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            _dragging = false;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            int y = Height / 2;
            e.Graphics.DrawLine(SystemPens.ControlDark, 6, y, Width - 6, y);
            int span = Math.Max(1, Width - 12);
            int x = 6 + (int)((_value - _minimum) / (double)Math.Max(1, _maximum - _minimum) * span);
            e.Graphics.FillRectangle(Enabled ? SystemBrushes.ControlDarkDark : SystemBrushes.ControlDark, x - 3, y - 6, 6, 12);
        }
    }

    /// <summary>A progress bar drawn as a filled bar.</summary>
    public class ProgressBar : Control
    {
        private int _minimum;
        private int _maximum = 100;
        private int _value;

        public ProgressBar()
        {
            Size = new Size(100, 16);
        }

        public int Minimum { get { return _minimum; } set { _minimum = value; Invalidate(); } }
        public int Maximum { get { return _maximum; } set { _maximum = value; Invalidate(); } }

        /// <summary>The width the bar asks for in a status bar.</summary>
        public int DesiredWidth
        {
            get { return Width; }
            set { Width = value; }
        }

        public int Value
        {
            get { return _value; }
            set
            {
                _value = Math.Max(_minimum, Math.Min(_maximum, value));
                Invalidate();
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            var bounds = new Rectangle(0, 0, Width - 1, Height - 1);
            int filled = (int)(bounds.Width * (_value - _minimum) / (double)Math.Max(1, _maximum - _minimum));
            e.Graphics.FillRectangle(SystemBrushes.Highlight, 1, 1, Math.Max(0, filled - 1), Math.Max(0, bounds.Height - 1));
            e.Graphics.DrawRectangle(SystemPens.ControlDark, bounds);
        }
    }
}
