// Stand-in for the Elegant.Ui ribbon library: the base control every ribbon control derives from,
// with its command binding, key tip, screen tip and image sets. Plain WinForms painting.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Elegant.Ui
{
    public enum FlatStyle { Flat, Popup, Standard, System, Office2013 }

    /// <summary>Base of the ribbon controls: a WinForms control bound to a Command by name.</summary>
    public class Control : System.Windows.Forms.ScrollableControl, ISupportInitialize
    {
        private string _commandName = "";
        private Command _command;
        private readonly ScreenTip _screenTip = new ScreenTip();
        private readonly ControlImages _smallImages = new ControlImages();
        private readonly ControlImages _largeImages = new ControlImages();

        public Control()
        {
            SetStyle(ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.SupportsTransparentBackColor, true);
            _smallImages.Changed += (s, e) => ImagesChanged();
            _largeImages.Changed += (s, e) => ImagesChanged();
        }

        /// <summary>Name of the command this control executes; the command is found by name in the CommandManager.</summary>
        [DefaultValue("")]
        public string CommandName
        {
            get { return _command != null ? _command.Name : _commandName; }
            set
            {
                _commandName = value ?? "";
                _command = null;
                AfterBinding();
            }
        }

        /// <summary>The bound command (set directly, or found by CommandName).</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Command Command
        {
            get { return _command ?? CommandManager.GetCommand(_commandName); }
            set
            {
                _command = value;
                _commandName = value != null ? value.Name : "";
                AfterBinding();
            }
        }

        /// <summary>The bound command without creating one for an unknown name.</summary>
        internal Command BoundCommand
        {
            get { return _command ?? CommandManager.FindCommand(_commandName); }
        }

        /// <summary>Registers the control with the CommandManager (also when its command is created later) and shows the command's state.</summary>
        private void AfterBinding()
        {
            if (_command == null && _commandName.Length == 0) return;
            CommandManager.Bind(this);
            Command command = BoundCommand;
            if (command == null) return;
            if (!command.Enabled) Enabled = false;
            OnCommandDataChanged();
        }

        internal virtual void OnCommandEnabledChanged()
        {
            Command command = BoundCommand;
            if (command != null) Enabled = command.Enabled;
        }

        /// <summary>Shows the command's Data (pressed state, value...). Overridden by the controls that show it.</summary>
        internal virtual void OnCommandDataChanged()
        {
        }

        /// <summary>Designer initialization brackets: layout waits for EndInit.</summary>
        public virtual void BeginInit()
        {
            SuspendLayout();
        }

        public virtual void EndInit()
        {
            ResumeLayout(true);
        }

        /// <summary>Executes the bound command on behalf of this control.</summary>
        protected void ExecuteCommand()
        {
            Command command = BoundCommand;
            if (command != null) command.Execute(this);
        }

        public string Id { get; set; }
        public string KeyTip { get; set; }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public ScreenTip ScreenTip { get { return _screenTip; } }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public ControlImages SmallImages { get { return _smallImages; } }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public ControlImages LargeImages { get { return _largeImages; } }

        public bool UseVisualThemeForBackground { get; set; } = true;
        public bool UseVisualThemeForForeground { get; set; } = true;

        /// <summary>The second line of text shown under the caption in menus.</summary>
        public string DescriptionText { get; set; }

        /// <summary>How much of the control is shown (image, text...), as "Type:Level" names; not used for layout here.</summary>
        public string InformativenessMaximumLevel { get; set; }
        public string InformativenessFixedLevel { get; set; }
        public List<string> InformativenessExcludedLevels { get; } = new List<string>();

        /// <summary>The "Normal" small image.</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Image DefaultSmallImage
        {
            get { return _smallImages.GetImage("Normal"); }
            set { _smallImages.SetImage("Normal", value); }
        }

        /// <summary>The "Normal" large image.</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Image DefaultLargeImage
        {
            get { return _largeImages.GetImage("Normal"); }
            set { _largeImages.SetImage("Normal", value); }
        }

        /// <summary>The small image for the control's current state (disabled when it has one), else the normal one.</summary>
        public Image GetSmallImage()
        {
            return (!Enabled ? _smallImages.GetImage("Disabled") : null) ?? _smallImages.GetImage("Normal");
        }

        public Image GetLargeImage()
        {
            return (!Enabled ? _largeImages.GetImage("Disabled") : null) ?? _largeImages.GetImage("Normal");
        }

        /// <summary>The image drawn on the control: the small "Normal" image, else the large one.</summary>
        protected virtual Image DisplayImage
        {
            get { return _smallImages.GetImage("Normal") ?? _largeImages.GetImage("Normal"); }
        }

        protected virtual void ImagesChanged()
        {
            if (AutoSize) AdjustSize();
            Invalidate();
        }

        protected void AdjustSize()
        {
            if (!AutoSize) return;
            Size = GetPreferredSize(Size.Empty);
            if (Parent != null) Parent.PerformLayout();
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            if (AutoSize) AdjustSize();
            Invalidate();
        }

        protected override void OnEnabledChanged(EventArgs e)
        {
            base.OnEnabledChanged(e);
            Invalidate();
        }

        public override Size GetPreferredSize(Size proposedSize)
        {
            Size text = string.IsNullOrEmpty(Text) ? Size.Empty : TextRenderer.MeasureText(Text, Font);
            Image image = DisplayImage;
            int width = text.Width + Padding.Horizontal + 6;
            int height = Math.Max(text.Height, 16) + Padding.Vertical + 6;
            if (image != null)
            {
                width += Math.Min(image.Width, 32) + 3;
                height = Math.Max(height, Math.Min(image.Height, 32) + 6);
            }
            return new Size(width, height);
        }

        /// <summary>Plain painting: the image, then the text.</summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            PaintContent(e.Graphics, ClientRectangle);
        }

        protected void PaintContent(Graphics graphics, Rectangle bounds)
        {
            int x = bounds.Left + 3;
            Image image = DisplayImage;
            if (image != null)
            {
                int w = Math.Min(image.Width, 32), h = Math.Min(image.Height, 32);
                var target = new Rectangle(x, bounds.Top + (bounds.Height - h) / 2, w, h);
                if (Enabled) graphics.DrawImage(image, target);
                else ControlPaint.DrawImageDisabled(graphics, image, target.X, target.Y, BackColor);
                x += w + 3;
            }
            if (!string.IsNullOrEmpty(Text))
            {
                var textBounds = new Rectangle(x, bounds.Top, Math.Max(0, bounds.Right - x - 2), bounds.Height);
                TextRenderer.DrawText(graphics, Text, Font, textBounds, Enabled ? ForeColor : SystemColors.GrayText,
                    TextFormatFlags.Left | TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis | TextFormatFlags.SingleLine);
            }
        }
    }

    /// <summary>The screen tip of one control, to fill from code.</summary>
    public class ScreenTipData
    {
        private readonly ScreenTip _tip;

        public ScreenTipData(Control control)
        {
            _tip = control.ScreenTip;
        }

        public string Caption { get { return _tip.Caption; } set { _tip.Caption = value; } }
        public string Text { get { return _tip.Text; } set { _tip.Text = value; } }
        public Image Image { get { return _tip.Image; } set { _tip.Image = value; } }
    }

    /// <summary>Scales sizes written for 96 dpi to the screen's dpi.</summary>
    public static class ContentScale
    {
        private static float Factor
        {
            get
            {
                using (var bitmap = new Bitmap(1, 1))
                using (Graphics graphics = Graphics.FromImage(bitmap))
                    return graphics.DpiX > 0 ? graphics.DpiX / 96f : 1f;
            }
        }

        public static Size ScaleSize(Size size)
        {
            float factor = Factor;
            return new Size((int)Math.Round(size.Width * factor), (int)Math.Round(size.Height * factor));
        }
    }

    /// <summary>The tip shown when the pointer rests on a control.</summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class ScreenTip
    {
        public string Caption { get; set; }
        public string Text { get; set; }
        public Image Image { get; set; }

        public override string ToString() { return Caption ?? ""; }
    }

    /// <summary>One image of a control for one state ("Normal", "Disabled", ...).</summary>
    public class ControlImage
    {
        public ControlImage() { }

        public ControlImage(string state, Image image)
        {
            State = state;
            Image = image;
        }

        public string State { get; set; }
        public Image Image { get; set; }
    }

    /// <summary>The images of a control, one per state.</summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class ControlImages
    {
        private readonly ControlImageCollection _images;

        public ControlImages()
        {
            _images = new ControlImageCollection(this);
        }

        internal event EventHandler Changed;

        internal void OnChanged() { Changed?.Invoke(this, EventArgs.Empty); }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public ControlImageCollection Images { get { return _images; } }

        private static string StateName(object state)
        {
            return state == null ? "Normal" : state.ToString();
        }

        /// <summary>The image for a state (a name such as "Normal", or an enum value of that name).</summary>
        public Image GetImage(object state)
        {
            string name = StateName(state);
            foreach (ControlImage image in _images)
                if (string.Equals(image.State, name, StringComparison.OrdinalIgnoreCase)) return image.Image;
            return null;
        }

        public void SetImage(object state, Image image)
        {
            string name = StateName(state);
            for (int i = 0; i < _images.Count; i++)
            {
                if (string.Equals(_images[i].State, name, StringComparison.OrdinalIgnoreCase))
                {
                    _images[i] = new ControlImage(name, image);
                    return;
                }
            }
            _images.Add(new ControlImage(name, image));
        }
    }

    public class ControlImageCollection : System.Collections.ObjectModel.Collection<ControlImage>
    {
        private readonly ControlImages _owner;

        internal ControlImageCollection(ControlImages owner) { _owner = owner; }

        public void AddRange(IEnumerable<ControlImage> images)
        {
            foreach (ControlImage image in images) Items.Add(image);
            _owner.OnChanged();
        }

        protected override void InsertItem(int index, ControlImage item) { base.InsertItem(index, item); _owner.OnChanged(); }
        protected override void SetItem(int index, ControlImage item) { base.SetItem(index, item); _owner.OnChanged(); }
        protected override void RemoveItem(int index) { base.RemoveItem(index); _owner.OnChanged(); }
        protected override void ClearItems() { base.ClearItems(); _owner.OnChanged(); }
    }
}
