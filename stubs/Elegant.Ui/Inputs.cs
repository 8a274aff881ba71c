// Stand-in for the Elegant.Ui ribbon library: combo boxes, text boxes, numeric boxes and list boxes,
// each a plain WinForms editor inside a ribbon control.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Elegant.Ui
{
    public enum ComboBoxInformativenessLevel { ComboBox, ComboBoxWithLabel, ComboBoxWithImage, ComboBoxWithImageAndLabel }
    public enum TextBoxInformativenessLevel { TextBox, TextBoxWithLabel, TextBoxWithImage, TextBoxWithImageAndLabel }
    public enum NumericUpDownInformativenessLevel { NumericUpDown, NumericUpDownWithLabel, NumericUpDownWithImage, NumericUpDownWithImageAndLabel }

    /// <summary>A ribbon input: a plain WinForms editor filling the control; Text is the editor's text.</summary>
    public class InputControlWithLabel : Control
    {
        private readonly System.Windows.Forms.Control _editor;
        private int _textEditorWidth = 100;

        protected InputControlWithLabel(System.Windows.Forms.Control editor)
        {
            _editor = editor;
            base.Controls.Add(editor);
            Size = new Size(150, 22);
            editor.GotFocus += (s, e) => OnGotFocus(e);
            editor.LostFocus += (s, e) => OnLostFocus(e);
            editor.KeyDown += (s, e) => OnKeyDown(e);
            editor.KeyPress += (s, e) => OnKeyPress(e);
            editor.KeyUp += (s, e) => OnKeyUp(e);
            editor.Validating += (s, e) => OnValidating(e);
            editor.Validated += (s, e) => OnValidated(e);
            editor.Click += (s, e) => OnClick(e);
            editor.DoubleClick += (s, e) => OnDoubleClick(e);
            editor.MouseDown += (s, e) => OnMouseDown(e);
            editor.MouseUp += (s, e) => OnMouseUp(e);
            editor.Enter += (s, e) => OnEnter(e);
            editor.TextChanged += (s, e) => OnTextChanged(e);
            editor.Leave += (s, e) => OnLeave(e);
        }

        /// <summary>The width the editor asks for.</summary>
        public int TextEditorWidth
        {
            get { return _textEditorWidth; }
            set { _textEditorWidth = value; }
        }

        /// <summary>The editor's text.</summary>
        public override string Text
        {
            get { return _editor.Text; }
            set { _editor.Text = value; }
        }

        /// <summary>
        /// Banner text style is stored but never read in this stub, so an empty box shows no banner
        /// (prompt) text. In Elegant.Ui, an empty input shows its banner text in these colours and
        /// font.
        /// </summary>
        public Color BannerTextColor { get; set; } = SystemColors.GrayText;
        public Font BannerTextFont { get; set; }
        public FontStyle BannerTextStyle { get; set; }

        /// <summary>The WinForms editor inside.</summary>
        protected System.Windows.Forms.Control Editor { get { return _editor; } }

        public override Font Font
        {
            get { return base.Font; }
            set { base.Font = value; _editor.Font = value; }
        }

        public override Color ForeColor
        {
            get { return base.ForeColor; }
            set { base.ForeColor = value; _editor.ForeColor = value; }
        }

        protected override void OnEnabledChanged(EventArgs e)
        {
            base.OnEnabledChanged(e);
            _editor.Enabled = Enabled;
        }

        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
            if (!_editor.Focused) _editor.Focus();
        }

        public override Size GetPreferredSize(Size proposedSize)
        {
            return new Size(_textEditorWidth, Math.Max(_editor.PreferredSize.Height, 20));
        }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            _editor.Bounds = new Rectangle(0, 0, Width, Height);
        }

        /// <summary>
        /// Paints nothing, so this stub shows no label or image beside the editor; the WinForms
        /// editor fills the whole control. In Elegant.Ui, the input's informativeness level decides
        /// whether a label and image are drawn next to the editor.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e) { }
    }

    /// <summary>The item being drawn by an owner-drawn combo box.</summary>
    public class DrawComboBoxItemEventArgs : EventArgs
    {
        private readonly DrawItemEventArgs _inner;

        public DrawComboBoxItemEventArgs(DrawItemEventArgs inner, string text)
        {
            _inner = inner;
            Text = text;
        }

        public Graphics Graphics { get { return _inner.Graphics; } }
        public Rectangle Bounds { get { return _inner.Bounds; } }
        public int ItemIndex { get { return _inner.Index; } }
        public bool IsSelected { get { return (_inner.State & DrawItemState.Selected) != 0; } }
        public Font Font { get { return _inner.Font; } }
        public string Text { get; private set; }

        public void PaintSelectedBackground()
        {
            _inner.Graphics.FillRectangle(SystemBrushes.Highlight, _inner.Bounds);
        }

        public void PaintNormalBackground()
        {
            _inner.Graphics.FillRectangle(SystemBrushes.Window, _inner.Bounds);
        }

        internal void PaintText()
        {
            TextRenderer.DrawText(_inner.Graphics, Text ?? "", _inner.Font ?? SystemFonts.DefaultFont, _inner.Bounds,
                IsSelected ? SystemColors.HighlightText : SystemColors.WindowText, TextFormatFlags.Left | TextFormatFlags.VerticalCenter);
        }
    }

    public delegate void DrawComboBoxItemEventHandler(object sender, DrawComboBoxItemEventArgs e);

    public class PreviewEventArgs : EventArgs
    {
        public bool Handled { get; set; }
    }

    public delegate void PreviewEventHandler(object sender, PreviewEventArgs e);

    /// <summary>A ribbon combo box: a WinForms ComboBox with an optional label. Its text is the Data of its command.</summary>
    public class ComboBox : InputControlWithLabel
    {
        private readonly System.Windows.Forms.ComboBox _combo;
        private bool _editable = true;
        private bool _showingCommandData;

        public ComboBox() : this(new System.Windows.Forms.ComboBox())
        {
        }

        private ComboBox(System.Windows.Forms.ComboBox combo) : base(combo)
        {
            _combo = combo;
            _combo.DropDownStyle = ComboBoxStyle.DropDown;
            _combo.SelectedIndexChanged += (s, e) => OnSelectedIndexChanged(e);
            _combo.SelectedValueChanged += (s, e) => SelectedValueChanged?.Invoke(this, e);
            _combo.DropDownClosed += (s, e) => DropDownClosed?.Invoke(this, e);
            _combo.KeyDown += (s, e) => { if (e.KeyCode == Keys.Enter) CommitEditorText(); };
            _combo.Leave += (s, e) => CommitEditorText();
            _combo.MouseDown += (s, e) =>
            {
                if (PreviewClick == null || e.Button != MouseButtons.Left) return;
                var preview = new PreviewEventArgs();
                PreviewClick(this, preview);
                if (preview.Handled) _combo.DroppedDown = false;
            };
            _combo.DrawItem += (s, e) =>
            {
                if (e.Index < 0) return;
                OnDrawItem(new DrawComboBoxItemEventArgs(e, _combo.GetItemText(_combo.Items[e.Index])));
            };
        }

        public event EventHandler SelectedIndexChanged;
        public event EventHandler SelectedValueChanged;
        public event EventHandler DropDownClosed;
        public event DrawComboBoxItemEventHandler DrawItem;

        /// <summary>Raised when the box is clicked, before it opens; Handled keeps it closed.</summary>
        public event PreviewEventHandler PreviewClick;

        /// <summary>The WinForms combo box inside.</summary>
        protected System.Windows.Forms.ComboBox InnerComboBox { get { return _combo; } }

        public System.Windows.Forms.ComboBox.ObjectCollection Items { get { return _combo.Items; } }

        public int SelectedIndex { get { return _combo.SelectedIndex; } set { _combo.SelectedIndex = value; } }
        public object SelectedItem { get { return _combo.SelectedItem; } set { _combo.SelectedItem = value; } }
        public object SelectedValue { get { return _combo.SelectedValue; } set { _combo.SelectedValue = value; } }

        public object DataSource { get { return _combo.DataSource; } set { _combo.DataSource = value; } }
        public string DisplayMember { get { return _combo.DisplayMember; } set { _combo.DisplayMember = value; } }
        /// <summary>
        /// Stored but never read in this stub, so combo box items show no screen tips. In
        /// Elegant.Ui, this property names the item property whose text becomes the item's screen
        /// tip.
        /// </summary>
        public string ItemScreentipTextPropertyName { get; set; }
        public DrawMode DrawMode { get { return _combo.DrawMode; } set { _combo.DrawMode = value; } }
        public int ItemHeight { get { return _combo.ItemHeight; } set { _combo.ItemHeight = value; } }
        public int DropDownHeight { get { return _combo.DropDownHeight; } set { _combo.DropDownHeight = value; } }
        public int DropDownWidth { get { return _combo.DropDownWidth; } set { _combo.DropDownWidth = value; } }
        public bool FormattingEnabled { get { return _combo.FormattingEnabled; } set { _combo.FormattingEnabled = value; } }
        public bool Sorted { get { return _combo.Sorted; } set { _combo.Sorted = value; } }
        public AutoCompleteMode AutoCompleteMode { get { return _combo.AutoCompleteMode; } set { _combo.AutoCompleteMode = value; } }
        public AutoCompleteSource AutoCompleteSource { get { return _combo.AutoCompleteSource; } set { _combo.AutoCompleteSource = value; } }
        public AutoCompleteStringCollection AutoCompleteCustomSource { get { return _combo.AutoCompleteCustomSource; } set { _combo.AutoCompleteCustomSource = value; } }

        /// <summary>Whether the user may type text (false: pick from the list only).</summary>
        public bool Editable
        {
            get { return _editable; }
            set
            {
                _editable = value;
                _combo.DropDownStyle = value ? ComboBoxStyle.DropDown : ComboBoxStyle.DropDownList;
            }
        }

        public ComboBoxStyle DropDownStyle { get { return _combo.DropDownStyle; } set { _combo.DropDownStyle = value; _editable = value != ComboBoxStyle.DropDownList; } }

        public void BeginUpdate() { _combo.BeginUpdate(); }
        public void EndUpdate() { _combo.EndUpdate(); }
        public int FindStringExact(string text) { return _combo.FindStringExact(text); }
        public void SelectAll() { _combo.SelectAll(); }
        public void Select(int start, int length) { _combo.Select(start, length); }
        public int SelectionStart { get { return _combo.SelectionStart; } set { _combo.SelectionStart = value; } }
        public int SelectionLength { get { return _combo.SelectionLength; } set { _combo.SelectionLength = value; } }

        protected virtual void OnSelectedIndexChanged(EventArgs e)
        {
            SelectedIndexChanged?.Invoke(this, e);
            if (_showingCommandData || _combo.SelectedIndex < 0) return;
            Command command = BoundCommand;
            if (command != null) command.SetData(DataOf(_combo.SelectedItem), this);
        }

        /// <summary>The command's Data for a picked item: the item itself.</summary>
        protected virtual object DataOf(object item) { return item; }

        /// <summary>Typed text becomes the command's Data when the user presses Enter or leaves the box.</summary>
        private void CommitEditorText()
        {
            if (_showingCommandData || _combo.DropDownStyle == ComboBoxStyle.DropDownList) return;
            Command command = BoundCommand;
            if (command == null) return;
            string text = _combo.Text;
            if (command.Data != null && command.Data.ToString() == text) return;
            command.SetData(text, this);
        }

        /// <summary>Draws one item of an owner-drawn list: background and text.</summary>
        protected virtual void OnDrawItem(DrawComboBoxItemEventArgs e)
        {
            if (DrawItem != null)
            {
                DrawItem(this, e);
                return;
            }
            if (e.IsSelected) e.PaintSelectedBackground();
            else e.PaintNormalBackground();
            e.PaintText();
        }

        internal override void OnCommandDataChanged()
        {
            Command command = BoundCommand;
            if (command == null || command.Data == null) return;
            if (Equals(_combo.SelectedItem, command.Data)) return;
            _showingCommandData = true;
            try
            {
                int index = _combo.Items.IndexOf(command.Data);
                if (index < 0) index = _combo.FindStringExact(command.Data.ToString());
                if (index >= 0) _combo.SelectedIndex = index;
                else if (_combo.DropDownStyle != ComboBoxStyle.DropDownList) _combo.Text = command.Data.ToString();
            }
            finally
            {
                _showingCommandData = false;
            }
        }
    }

    /// <summary>A combo box listing the installed font families (FontFamily items shown by name; the command's Data is the name).</summary>
    public class FontComboBox : ComboBox
    {
        public FontComboBox()
        {
            DisplayMember = "Name";
            foreach (FontFamily family in FontFamily.Families) Items.Add(family);
        }

        protected override object DataOf(object item) { return ((FontFamily)item).Name; }
    }

    /// <summary>A ribbon text box: a WinForms TextBox with an optional label.</summary>
    public class TextBox : InputControlWithLabel
    {
        private readonly System.Windows.Forms.TextBox _text;

        public TextBox() : this(new System.Windows.Forms.TextBox())
        {
        }

        private TextBox(System.Windows.Forms.TextBox text) : base(text)
        {
            _text = text;
        }

        public bool ReadOnly { get { return _text.ReadOnly; } set { _text.ReadOnly = value; } }
        public bool Multiline { get { return _text.Multiline; } set { _text.Multiline = value; } }
        public int MaxLength { get { return _text.MaxLength; } set { _text.MaxLength = value; } }
        public HorizontalAlignment TextAlign { get { return _text.TextAlign; } set { _text.TextAlign = value; } }
        public ScrollBars ScrollBars { get { return _text.ScrollBars; } set { _text.ScrollBars = value; } }
        public void SelectAll() { _text.SelectAll(); }
        public void Select(int start, int length) { _text.Select(start, length); }
    }

    /// <summary>A ribbon numeric box: a WinForms NumericUpDown with an optional label.</summary>
    public class NumericUpDown : InputControlWithLabel
    {
        private readonly System.Windows.Forms.NumericUpDown _numeric;

        public NumericUpDown() : this(new System.Windows.Forms.NumericUpDown())
        {
        }

        private NumericUpDown(System.Windows.Forms.NumericUpDown numeric) : base(numeric)
        {
            _numeric = numeric;
            _numeric.ValueChanged += (s, e) => ValueChanged?.Invoke(this, e);
        }

        public event EventHandler ValueChanged;

        public decimal Value { get { return _numeric.Value; } set { _numeric.Value = value; } }
        public decimal Minimum { get { return _numeric.Minimum; } set { _numeric.Minimum = value; } }
        public decimal Maximum { get { return _numeric.Maximum; } set { _numeric.Maximum = value; } }
        public decimal Increment { get { return _numeric.Increment; } set { _numeric.Increment = value; } }
        public bool InterceptArrowKeys { get { return _numeric.InterceptArrowKeys; } set { _numeric.InterceptArrowKeys = value; } }
        public HorizontalAlignment TextAlign { get { return _numeric.TextAlign; } set { _numeric.TextAlign = value; } }
    }

    /// <summary>A list box of the ribbon style: a WinForms ListBox.</summary>
    public class ListBox : System.Windows.Forms.ListBox, ISupportInitialize
    {
        public void BeginInit() { BeginUpdate(); }

        public void EndInit() { EndUpdate(); }

        private int _focusedItemIndex = -1;

        public string Id { get; set; }
        public string CommandName { get; set; }
        public System.Windows.Forms.Padding ItemPadding { get; set; }

        /// <summary>Raised on a double click, before the list handles it.</summary>
        public event EventHandler PreviewMouseDoubleClick;

        /// <summary>The selected item's index (-1: none).</summary>
        public int SelectedItemIndex
        {
            get { return SelectedIndex; }
            set { SelectedIndex = value; }
        }

        /// <summary>The index of the item last clicked or moved to with the keys (-1: none).</summary>
        public int FocusedItemIndex
        {
            get { return _focusedItemIndex >= 0 && _focusedItemIndex < Items.Count ? _focusedItemIndex : SelectedIndex; }
        }

        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            _focusedItemIndex = SelectedIndex;
            base.OnSelectedIndexChanged(e);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            int index = IndexFromPoint(e.Location);
            if (index >= 0) _focusedItemIndex = index;
            base.OnMouseDown(e);
        }

        protected override void OnDoubleClick(EventArgs e)
        {
            PreviewMouseDoubleClick?.Invoke(this, e);
            base.OnDoubleClick(e);
        }
    }
}
