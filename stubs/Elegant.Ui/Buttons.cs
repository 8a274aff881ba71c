// Stand-in for the Elegant.Ui ribbon library: buttons, toggle buttons, check boxes, drop-downs,
// split buttons, popup menus, separators and labels. Clicking executes the bound Command.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Elegant.Ui
{
    /// <summary>A clickable ribbon button: raises Click, then executes its command.</summary>
    public class Button : Control, IButtonControl
    {
        private bool _hover;

        public Button()
        {
            AutoSize = true;
            SetStyle(ControlStyles.Selectable | ControlStyles.StandardClick, true);
        }

        public FlatStyle FlatStyle { get; set; } = FlatStyle.Standard;
        public DialogResult DialogResult { get; set; }
        public ContentAlignment TextAlign { get; set; } = ContentAlignment.MiddleLeft;
        public TextImageRelation TextImageRelation { get; set; } = TextImageRelation.ImageBeforeText;
        public int ImageToTextSpace { get; set; } = 3;
        public bool UseVisualStyleBackColor { get; set; }

        public void NotifyDefault(bool value) { }

        /// <summary>Clicks the button from code: same as a click by the user.</summary>
        public void PerformClick()
        {
            if (Enabled) OnClick(EventArgs.Empty);
        }

        /// <summary>Raised before a mouse click is handled; setting Handled cancels the click.</summary>
        public event PreviewMouseEventHandler PreviewMouseClick;

        protected override void OnClick(EventArgs e)
        {
            MouseEventArgs mouse = e as MouseEventArgs;
            if (mouse != null && PreviewMouseClick != null)
            {
                var preview = new PreviewMouseEventArgs(mouse);
                PreviewMouseClick(this, preview);
                if (preview.Handled) return;
            }
            if (ClickOpensPopupOnly(e))
            {
                OpenPopup();
                return;
            }
            base.OnClick(e);
            Form form = FindForm();
            if (form != null && DialogResult != DialogResult.None) form.DialogResult = DialogResult;
            ExecuteCommand();
            AfterClick();
        }

        /// <summary>True when the click only opens the popup (the arrow part of a split button).</summary>
        internal virtual bool ClickOpensPopupOnly(EventArgs e) { return false; }

        internal virtual void OpenPopup() { }

        internal virtual void AfterClick() { }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.KeyCode == Keys.Space || e.KeyCode == Keys.Enter) PerformClick();
        }

        protected override void OnMouseEnter(EventArgs e) { base.OnMouseEnter(e); _hover = true; Invalidate(); }
        protected override void OnMouseLeave(EventArgs e) { base.OnMouseLeave(e); _hover = false; Invalidate(); }

        protected virtual bool ShowsPressed { get { return false; } }

        protected override void OnPaint(PaintEventArgs e)
        {
            if (ShowsPressed) e.Graphics.FillRectangle(SystemBrushes.ControlDark, ClientRectangle);
            else if (_hover && Enabled) e.Graphics.FillRectangle(SystemBrushes.ControlLight, ClientRectangle);
            base.OnPaint(e);
            if (_hover || ShowsPressed || FlatStyle == FlatStyle.Standard || FlatStyle == FlatStyle.System)
                ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid);
        }
    }

    public class PreviewMouseEventArgs : MouseEventArgs
    {
        public PreviewMouseEventArgs(MouseEventArgs e) : base(e.Button, e.Clicks, e.X, e.Y, e.Delta) { }

        public bool Handled { get; set; }
    }

    public delegate void PreviewMouseEventHandler(object sender, PreviewMouseEventArgs e);

    /// <summary>A button that stays pressed; its pressed state is the Data of its command.</summary>
    public class ToggleButton : Button
    {
        private bool _pressed;

        public event EventHandler PressedChanged;

        [DefaultValue(false)]
        public bool Pressed
        {
            get { return _pressed; }
            set
            {
                if (_pressed == value) return;
                _pressed = value;
                Invalidate();
                PressedChanged?.Invoke(this, EventArgs.Empty);
                Command command = BoundCommand;
                // the state the handlers of PressedChanged left (a colour picker's "no fill" presses itself again)
                if (command != null && !Equals(command.Data, _pressed)) command.SetData(_pressed, this);
            }
        }

        /// <summary>Toggle buttons of the same group name act as radio buttons.</summary>
        public string RadioGroupName { get; set; }

        protected override bool ShowsPressed { get { return _pressed; } }

        internal override void OnCommandDataChanged()
        {
            Command command = BoundCommand;
            if (command != null && command.Data is bool) Pressed = (bool)command.Data;
        }

        protected override void OnClick(EventArgs e)
        {
            if (!string.IsNullOrEmpty(RadioGroupName))
            {
                if (!_pressed)
                {
                    if (Parent != null)
                        foreach (System.Windows.Forms.Control sibling in Parent.Controls)
                        {
                            var toggle = sibling as ToggleButton;
                            if (toggle != null && toggle != this && toggle.RadioGroupName == RadioGroupName) toggle.Pressed = false;
                        }
                    Pressed = true;
                }
            }
            else
            {
                Pressed = !_pressed;
            }
            base.OnClick(e);
        }
    }

    /// <summary>A ribbon check box; its checked state is the Data of its command.</summary>
    public class CheckBox : Control
    {
        private CheckState _state = CheckState.Unchecked;

        public CheckBox()
        {
            AutoSize = true;
            SetStyle(ControlStyles.Selectable | ControlStyles.StandardClick, true);
        }

        public event EventHandler CheckedChanged;
        public event EventHandler CheckStateChanged;

        public bool AutoCheck { get; set; } = true;
        public bool ThreeState { get; set; }
        public ContentAlignment TextAlign { get; set; } = ContentAlignment.MiddleLeft;
        public TextImageRelation TextImageRelation { get; set; } = TextImageRelation.ImageBeforeText;
        public FlatStyle FlatStyle { get; set; } = FlatStyle.Standard;
        public bool UseVisualStyleBackColor { get; set; }
        public Color DescriptionTextColor { get; set; } = SystemColors.GrayText;

        /// <summary>Check boxes of the same group name act as radio buttons: checking one unchecks the others.</summary>
        public string RadioGroupName { get; set; }

        [DefaultValue(false)]
        public bool Checked
        {
            get { return _state != CheckState.Unchecked; }
            set { CheckState = value ? CheckState.Checked : CheckState.Unchecked; }
        }

        public CheckState CheckState
        {
            get { return _state; }
            set
            {
                if (_state == value) return;
                bool wasChecked = Checked;
                _state = value;
                Invalidate();
                if (wasChecked != Checked) CheckedChanged?.Invoke(this, EventArgs.Empty);
                CheckStateChanged?.Invoke(this, EventArgs.Empty);
                Command command = BoundCommand;
                if (command != null && !Equals(command.Data, Checked)) command.SetData(Checked, this);
            }
        }

        internal override void OnCommandDataChanged()
        {
            Command command = BoundCommand;
            if (command != null && command.Data is bool) Checked = (bool)command.Data;
        }

        public void PerformClick()
        {
            if (Enabled) OnClick(EventArgs.Empty);
        }

        protected override void OnClick(EventArgs e)
        {
            if (AutoCheck)
            {
                if (string.IsNullOrEmpty(RadioGroupName)) Checked = !Checked;
                else if (!Checked)
                {
                    if (Parent != null)
                        foreach (System.Windows.Forms.Control sibling in Parent.Controls)
                        {
                            var other = sibling as CheckBox;
                            if (other != null && other != this && other.RadioGroupName == RadioGroupName) other.Checked = false;
                        }
                    Checked = true;
                }
            }
            base.OnClick(e);
            ExecuteCommand();
        }

        public override Size GetPreferredSize(Size proposedSize)
        {
            Size size = base.GetPreferredSize(proposedSize);
            return new Size(size.Width + 18, size.Height);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            int box = 13;
            var boxBounds = new Rectangle(2, (Height - box) / 2, box, box);
            ControlPaint.DrawCheckBox(e.Graphics, boxBounds,
                (Checked ? ButtonState.Checked : ButtonState.Normal) | (Enabled ? ButtonState.Normal : ButtonState.Inactive));
            PaintContent(e.Graphics, new Rectangle(box + 4, 0, Math.Max(0, Width - box - 4), Height));
        }
    }

    /// <summary>A button that opens its popup menu.</summary>
    public class DropDown : Button
    {
        private Popup _popup;

        /// <summary>The popup (usually a PopupMenu) shown under the button; null when none is given.</summary>
        public Popup Popup
        {
            get { return _popup; }
            set
            {
                if (_popup != null && _popup.Owner == this) _popup.Owner = null;
                _popup = value;
                if (value != null) value.Owner = this;
            }
        }

        public override Size GetPreferredSize(Size proposedSize)
        {
            Size size = base.GetPreferredSize(proposedSize);
            return new Size(size.Width + 10, size.Height);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            int x = Width - 9, y = Height / 2 - 1;
            e.Graphics.FillPolygon(Enabled ? SystemBrushes.ControlText : SystemBrushes.GrayText,
                new[] { new Point(x, y), new Point(x + 6, y), new Point(x + 3, y + 3) });
        }

        /// <summary>After the click (and the drop-down's own command) the popup opens.</summary>
        internal override void AfterClick() { ShowPopup(); }

        internal override void OpenPopup() { ShowPopup(); }

        internal void ShowPopup()
        {
            var menu = _popup as PopupMenu;
            if (menu != null && menu.Items.Count == 0) return;
            if (_popup != null) _popup.Show(this, new Point(0, Height));
        }
    }

    /// <summary>A button with an attached drop-down: clicking runs the button, the arrow opens the popup.</summary>
    public class SplitButton : DropDown
    {
        private const int ArrowWidth = 12;

        internal override bool ClickOpensPopupOnly(EventArgs e)
        {
            MouseEventArgs mouse = e as MouseEventArgs;
            return mouse != null && mouse.X >= Width - ArrowWidth;
        }

        /// <summary>A click on the button part runs the button; only the arrow opens the popup.</summary>
        internal override void AfterClick() { }
    }

    /// <summary>The placement of a popup relative to its owner.</summary>
    public enum PopupPlacementMode { Bottom, BottomOrRight, Right, Left, Top, Absolute, Mouse, BelowLeftTopOffset }

    /// <summary>A popup shown below its owner: the base of popup menus. Its static members serve all popups.</summary>
    [ToolboxItem(false)]
    public class Popup : Control
    {
        private static readonly System.Runtime.CompilerServices.ConditionalWeakTable<System.Windows.Forms.Control, Popup> Parents =
            new System.Runtime.CompilerServices.ConditionalWeakTable<System.Windows.Forms.Control, Popup>();

        private ToolStripDropDown _dropDown;

        public Popup()
        {
            Visible = false;
        }

        public Popup(IContainer container) : this()
        {
            container?.Add(this);
        }

        /// <summary>The reading direction of popups.</summary>
        public static RightToLeft DefaultRightToLeft { get; set; } = RightToLeft.No;

        internal static void SetParentPopup(System.Windows.Forms.Control item, Popup popup)
        {
            if (item == null) return;
            Parents.Remove(item);
            if (popup != null) Parents.Add(item, popup);
        }

        /// <summary>The popup whose items hold the control, or null.</summary>
        public static Popup GetParentPopup(System.Windows.Forms.Control control)
        {
            Popup popup;
            return control != null && Parents.TryGetValue(control, out popup) ? popup : null;
        }

        /// <summary>The control that opens this popup (a drop-down or split button).</summary>
        [Browsable(false)]
        public System.Windows.Forms.Control Owner { get; set; }

        public PopupPlacementMode PlacementMode { get; set; } = PopupPlacementMode.Bottom;
        public bool KeepPopupsWithOffsetPlacementWithinPlacementArea { get; set; }

        internal bool IsOpen { get { return _dropDown != null && _dropDown.Visible; } }

        /// <summary>The control shown in the drop-down: the popup itself; a popup menu builds a list of its items.</summary>
        protected virtual System.Windows.Forms.Control CreateContent()
        {
            Visible = true;
            return this;
        }

        protected virtual void ReleaseContent(System.Windows.Forms.Control content)
        {
        }

        /// <summary>Shows the popup in a drop-down at the location relative to the owner.</summary>
        public void Show(System.Windows.Forms.Control owner, Point location)
        {
            ClosePopup();
            System.Windows.Forms.Control content = CreateContent();
            _dropDown = new ToolStripDropDown { Padding = Padding.Empty, AutoClose = true, RightToLeft = DefaultRightToLeft };
            var controlHost = new ToolStripControlHost(content) { Margin = Padding.Empty, Padding = Padding.Empty, AutoSize = false, Size = content.Size };
            _dropDown.Items.Add(controlHost);
            ToolStripDropDown shown = _dropDown;
            _dropDown.Closed += (s, e) =>
            {
                controlHost.Control.Parent = null;
                ReleaseContent(content);
                if (_dropDown == shown) _dropDown = null;
            };
            _dropDown.Show(owner, location);
        }

        public void Show(System.Windows.Forms.Control owner)
        {
            Show(owner, new Point(0, owner.Height));
        }

        internal void ClosePopup()
        {
            if (_dropDown == null) return;
            var dropDown = _dropDown;
            _dropDown = null;
            dropDown.Close();
            dropDown.Dispose();
        }

        public new void Hide() { ClosePopup(); }
    }

    /// <summary>A menu of ribbon controls shown below a drop-down.</summary>
    [ToolboxItem(false)]
    public class PopupMenu : Popup
    {
        private readonly PopupItemCollection _items;
        private readonly Dictionary<System.Windows.Forms.Control, Keys> _shortcuts = new Dictionary<System.Windows.Forms.Control, Keys>();

        public PopupMenu()
        {
            _items = new PopupItemCollection(this);
        }

        public PopupMenu(IContainer container) : this()
        {
            container?.Add(this);
        }

        public PopupItemCollection Items { get { return _items; } }

        public int PopupMinimumItemsInRowCount { get; set; }

        /// <summary>Keeps the shortcut shown for an item (Keys.None removes it).</summary>
        public void SetShortcutKeys(System.Windows.Forms.Control item, Keys keys)
        {
            if (keys == Keys.None) _shortcuts.Remove(item);
            else _shortcuts[item] = keys;
        }


        /// <summary>The items stacked in a panel; clicking one (other than a drop-down) closes the menu.</summary>
        protected override System.Windows.Forms.Control CreateContent()
        {
            var host = new System.Windows.Forms.Panel { BackColor = SystemColors.Menu };
            int y = 2, width = 120;
            foreach (System.Windows.Forms.Control item in _items)
                width = Math.Max(width, item.GetPreferredSize(Size.Empty).Width + 4);
            foreach (System.Windows.Forms.Control item in _items)
            {
                if (item.IsDisposed) continue;
                Size preferred = item.GetPreferredSize(Size.Empty);
                item.Bounds = new Rectangle(2, y, width - 4, Math.Max(preferred.Height, item is Separator ? 5 : 22));
                host.Controls.Add(item);
                item.Click += ItemClicked;
                y += item.Height;
            }
            host.Size = new Size(width, y + 2);
            return host;
        }

        protected override void ReleaseContent(System.Windows.Forms.Control content)
        {
            foreach (System.Windows.Forms.Control item in _items)
            {
                item.Click -= ItemClicked;
                if (item.Parent == content) content.Controls.Remove(item);
            }
            content.Dispose();
        }

        private void ItemClicked(object sender, EventArgs e)
        {
            if (!(sender is DropDown)) ClosePopup();
        }
    }

    /// <summary>The items of a popup menu, kept in order (the items are not children of the menu).</summary>
    public class PopupItemCollection : System.Collections.ObjectModel.Collection<System.Windows.Forms.Control>
    {
        private readonly PopupMenu _owner;

        internal PopupItemCollection(PopupMenu owner) { _owner = owner; }

        public PopupMenu Owner { get { return _owner; } }

        public void AddRange(IEnumerable<System.Windows.Forms.Control> items)
        {
            foreach (System.Windows.Forms.Control item in items) Add(item);
        }

        public new void Remove(System.Windows.Forms.Control item) { base.Remove(item); }

        protected override void InsertItem(int index, System.Windows.Forms.Control item)
        {
            base.InsertItem(index, item);
            Popup.SetParentPopup(item, _owner);
        }

        protected override void SetItem(int index, System.Windows.Forms.Control item)
        {
            Popup.SetParentPopup(this[index], null);
            base.SetItem(index, item);
            Popup.SetParentPopup(item, _owner);
        }

        protected override void RemoveItem(int index)
        {
            Popup.SetParentPopup(this[index], null);
            base.RemoveItem(index);
        }

        protected override void ClearItems()
        {
            foreach (System.Windows.Forms.Control item in this) Popup.SetParentPopup(item, null);
            base.ClearItems();
        }
    }

    public enum SeparatorOrientation { Horizontal, Vertical }

    /// <summary>A thin line between ribbon or menu items.</summary>
    public class Separator : Control
    {
        public Separator()
        {
            Size = new Size(6, 6);
        }

        public SeparatorOrientation Orientation { get; set; } = SeparatorOrientation.Horizontal;

        public override Size GetPreferredSize(Size proposedSize)
        {
            return Orientation == SeparatorOrientation.Vertical ? new Size(6, 60) : new Size(Math.Max(Width, 6), 6);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            if (Orientation == SeparatorOrientation.Vertical)
                e.Graphics.DrawLine(SystemPens.ControlDark, Width / 2, 2, Width / 2, Height - 3);
            else
                e.Graphics.DrawLine(SystemPens.ControlDark, 2, Height / 2, Width - 3, Height / 2);
        }
    }

    /// <summary>A ribbon label: plain text and an optional image.</summary>
    public class Label : Control
    {
        public Label()
        {
            AutoSize = true;
            SetStyle(ControlStyles.Selectable, false);
        }

        public ContentAlignment TextAlign { get; set; } = ContentAlignment.MiddleLeft;
        public ContentAlignment TextAlignment { get { return TextAlign; } set { TextAlign = value; Invalidate(); } }
        public BorderStyle BorderStyle { get; set; }
        public Image Image { get; set; }

        protected override Image DisplayImage { get { return Image ?? base.DisplayImage; } }
    }

    /// <summary>A row of buttons shown as one block.</summary>
    public class ButtonGroup : Control
    {
        public ButtonGroup()
        {
            AutoSize = true;
        }

        public override Size GetPreferredSize(Size proposedSize)
        {
            int width = 0, height = 0;
            foreach (System.Windows.Forms.Control child in Controls)
            {
                if (!child.Visible) continue;
                Size size = child.GetPreferredSize(Size.Empty);
                width += size.Width;
                height = Math.Max(height, size.Height);
            }
            return new Size(Math.Max(width, 8), Math.Max(height, 8));
        }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            base.OnLayout(levent);
            int x = 0;
            foreach (System.Windows.Forms.Control child in Controls)
            {
                if (!child.Visible) continue;
                Size size = child.GetPreferredSize(Size.Empty);
                child.Bounds = new Rectangle(x, 0, size.Width, Height);
                x += size.Width;
            }
        }

        protected override void OnControlAdded(ControlEventArgs e) { base.OnControlAdded(e); AdjustSize(); }
        protected override void OnControlRemoved(ControlEventArgs e) { base.OnControlRemoved(e); AdjustSize(); }
    }
}
