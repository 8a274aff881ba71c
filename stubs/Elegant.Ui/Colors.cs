// Stand-in for the Elegant.Ui ribbon library: the drop-down colour picker, its colour items and
// categories, the "more colours" button and the colour dialog.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Elegant.Ui
{
    /// <summary>The Data a colour picker gives its command: the chosen colour.</summary>
    public class ColorPickerCommandData
    {
        public ColorPickerCommandData(Color selectedColor)
        {
            SelectedColor = selectedColor;
        }

        public Color SelectedColor { get; private set; }

        public override bool Equals(object obj)
        {
            var other = obj as ColorPickerCommandData;
            return other != null && other.SelectedColor.ToArgb() == SelectedColor.ToArgb() && other.SelectedColor.IsEmpty == SelectedColor.IsEmpty;
        }

        public override int GetHashCode() { return SelectedColor.ToArgb(); }
    }

    public class ColorPropertyChangedEventArgs : EventArgs
    {
        public ColorPropertyChangedEventArgs(Color oldValue, Color newValue)
        {
            OldValue = oldValue;
            NewValue = newValue;
        }

        public Color OldValue { get; private set; }
        public Color NewValue { get; private set; }
    }

    public delegate void ColorPropertyChangedEventHandler(object sender, ColorPropertyChangedEventArgs e);

    /// <summary>A category of gallery items (a titled block of the gallery).</summary>
    public class GalleryItemCategory
    {
        public GalleryItemCategory() { }

        public GalleryItemCategory(string name, string text)
        {
            Name = name;
            Text = text;
        }

        public string Name { get; set; }
        public string Text { get; set; }
        public bool Visible { get; set; } = true;

        /// <summary>The title shown over the category.</summary>
        public string Caption { get { return Text; } set { Text = value; } }
    }

    /// <summary>A category of colours: "StandardColors", "RecentColors"...</summary>
    public class ColorItemCategory : GalleryItemCategory
    {
        public ColorItemCategory() { }

        public ColorItemCategory(string name, string text, bool collapsed, bool visible, object headerImage, object tag) : base(name, text)
        {
            Collapsed = collapsed;
            Visible = visible;
            Tag = tag;
        }

        public bool Collapsed { get; set; }
        public object Tag { get; set; }
    }

    /// <summary>One colour of a colour picker, in a named category.</summary>
    public class ColorItem
    {
        public ColorItem() { }

        public ColorItem(Color color, string text, string categoryName)
        {
            Color = color;
            Text = text;
            CategoryName = categoryName;
        }

        public Color Color { get; set; }
        public string Text { get; set; }
        public string CategoryName { get; set; }

        public override string ToString() { return string.IsNullOrEmpty(Text) ? Color.Name : Text; }
    }

    public enum DropDownControlStyle { Combo, DropDownList, NoBorder }

    /// <summary>The items of a colour picker: colour items, in order.</summary>
    public class ColorItemCollection : NotifyingCollection<object>
    {
        public void AddRange(object[] items)
        {
            foreach (object item in items) Add(item);
        }
    }

    /// <summary>
    /// A colour picker: a button showing the last chosen colour (clicking it applies that colour) and
    /// an arrow opening a grid of colours. Choosing a colour sets the Data of its command.
    /// </summary>
    public class DropDownColorPicker : Control
    {
        private readonly ColorItemCollection _items = new ColorItemCollection();
        private readonly NotifyingCollection<GalleryItemCategory> _itemCategories = new NotifyingCollection<GalleryItemCategory>();
        private readonly PopupMenu _popup = new PopupMenu();
        private readonly DropDown _dropDown = new DropDown { AutoSize = false };
        private readonly Button _button = new Button { AutoSize = false, FlatStyle = FlatStyle.Flat };
        private readonly System.Windows.Forms.Panel _combo = new System.Windows.Forms.Panel();
        private DropDownControlStyle _dropDownStyle = DropDownControlStyle.Combo;
        private Color _selectedColor = Color.Empty;
        private Color _recentColor = Color.Empty;
        private MoreColorsButton _moreColorsButton;
        private ToolStripDropDown _grid;

        public DropDownColorPicker()
        {
            Size = new Size(50, 22);
            _button.Click += (s, e) => OnButtonClick(e);
            _dropDown.Click += (s, e) => ShowColors();
            _button.Dock = DockStyle.Left;
            _button.Width = 26;
            _dropDown.Dock = DockStyle.Fill;
            _combo.Controls.Add(_button);
            _combo.Controls.Add(_dropDown);
            _combo.Dock = DockStyle.Fill;
            base.Controls.Add(_combo);
        }

        public event EventHandler ButtonClick;
        public event ColorPropertyChangedEventHandler SelectedColorChanged;

        public ColorItemCollection Items { get { return _items; } }
        public NotifyingCollection<GalleryItemCategory> ItemCategories { get { return _itemCategories; } }

        /// <summary>Extra items shown under the colours ("More colours...", "Automatic"...).</summary>
        public PopupMenu Popup { get { return _popup; } }

        public int PopupMinimumItemsInRowCount { get; set; } = 10;

        public MoreColorsButton MoreColorsButton
        {
            get { return _moreColorsButton; }
            set
            {
                _moreColorsButton = value;
                if (value != null) value.ColorPicker = this;
            }
        }

        /// <summary>Combo: a button part plus the drop-down (Controls(0).Controls(1)); else the drop-down alone (Controls(0)).</summary>
        public DropDownControlStyle DropDownStyle
        {
            get { return _dropDownStyle; }
            set
            {
                if (_dropDownStyle == value) return;
                _dropDownStyle = value;
                base.Controls.Clear();
                _combo.Controls.Clear();
                if (value == DropDownControlStyle.Combo)
                {
                    _dropDown.Dock = DockStyle.Fill;
                    _combo.Controls.Add(_button);
                    _combo.Controls.Add(_dropDown);
                    base.Controls.Add(_combo);
                }
                else
                {
                    _dropDown.Dock = DockStyle.Fill;
                    base.Controls.Add(_dropDown);
                }
            }
        }

        /// <summary>The colour shown; setting it from code does not change the command's Data.</summary>
        public Color SelectedColor
        {
            get { return _selectedColor; }
            set
            {
                if (_selectedColor == value) return;
                Color old = _selectedColor;
                _selectedColor = value;
                _dropDown.BackColor = value.IsEmpty ? SystemColors.Control : value;
                SelectedColorChanged?.Invoke(this, new ColorPropertyChangedEventArgs(old, value));
            }
        }

        /// <summary>The colour applied by the button part.</summary>
        public Color RecentColor
        {
            get { return _recentColor; }
            set { _recentColor = value; _button.BackColor = value.IsEmpty ? SystemColors.Control : value; }
        }

        public Image DefaultSmallImage { get; set; }
        public Image SmallImageColorMask { get; set; }

        public override string Text
        {
            get { return base.Text; }
            set { base.Text = value; _dropDown.Text = value; }
        }

        protected override void OnEnabledChanged(EventArgs e)
        {
            base.OnEnabledChanged(e);
            _dropDown.Enabled = Enabled;
            _button.Enabled = Enabled;
        }

        internal override void OnCommandDataChanged()
        {
            Command command = BoundCommand;
            if (command != null && command.Data == null) command.InitializeData(new ColorPickerCommandData(_selectedColor));
        }

        protected virtual void OnButtonClick(EventArgs e)
        {
            ButtonClick?.Invoke(this, e);
        }

        /// <summary>The user chose a colour: it becomes the selected and recent colour and the command's Data.</summary>
        public void ChooseColor(Color color)
        {
            CloseColors();
            SelectedColor = color;
            RecentColor = color;
            Command command = BoundCommand;
            if (command != null)
            {
                command.InitializeData(new ColorPickerCommandData(Color.Empty));
                command.SetData(new ColorPickerCommandData(color), this);
            }
        }

        internal void AddRecentColor(Color color)
        {
            foreach (object item in _items)
            {
                var colorItem = item as ColorItem;
                if (colorItem != null && colorItem.CategoryName == "RecentColors" && colorItem.Color.ToArgb() == color.ToArgb()) return;
            }
            _items.Add(new ColorItem(color, "", "RecentColors"));
        }

        private void CloseColors()
        {
            if (_grid == null) return;
            var grid = _grid;
            _grid = null;
            grid.Close();
        }

        /// <summary>Shows the colours as a grid of swatches, with the popup's items under them.</summary>
        public void ShowColors()
        {
            CloseColors();
            const int swatch = 16;
            int perRow = Math.Max(PopupMinimumItemsInRowCount, 8);
            var host = new System.Windows.Forms.Panel { BackColor = SystemColors.Menu };
            int index = 0, y = 4;
            foreach (object item in _items)
            {
                var colorItem = item as ColorItem;
                if (colorItem == null) continue;
                var cell = new System.Windows.Forms.Panel
                {
                    BackColor = colorItem.Color,
                    BorderStyle = BorderStyle.FixedSingle,
                    Bounds = new Rectangle(4 + (index % perRow) * (swatch + 2), y + (index / perRow) * (swatch + 2), swatch, swatch),
                    Tag = colorItem.Color
                };
                cell.Click += (s, e) => ChooseColor((Color)((System.Windows.Forms.Control)s).Tag);
                host.Controls.Add(cell);
                index++;
            }
            y += ((index + perRow - 1) / perRow) * (swatch + 2) + 4;
            int width = 8 + perRow * (swatch + 2);
            var extras = new List<System.Windows.Forms.Control>(_popup.Items);
            foreach (System.Windows.Forms.Control extra in extras)
            {
                extra.Bounds = new Rectangle(4, y, width - 8, 22);
                host.Controls.Add(extra);
                y += 24;
            }
            host.Size = new Size(width, y + 2);
            _grid = new ToolStripDropDown { Padding = Padding.Empty };
            _grid.Items.Add(new ToolStripControlHost(host) { Margin = Padding.Empty, Padding = Padding.Empty, AutoSize = false, Size = host.Size });
            _grid.Closed += (s, e) =>
            {
                foreach (System.Windows.Forms.Control extra in extras) if (extra.Parent == host) host.Controls.Remove(extra);
            };
            _grid.Show(this, new Point(0, Height));
        }
    }

    /// <summary>The "More colours..." button of a colour picker: opens the colour dialog.</summary>
    public class MoreColorsButton : Button
    {
        internal DropDownColorPicker ColorPicker { get; set; }

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            if (ColorPicker == null) return;
            using (var dialog = new ColorDialog())
            {
                if (!ColorPicker.SelectedColor.IsEmpty) dialog.Color = ColorPicker.SelectedColor;
                if (dialog.ShowDialog(FindForm()) != DialogResult.OK) return;
                ColorPicker.AddRecentColor(dialog.Color);
                ColorPicker.ChooseColor(dialog.Color);
            }
        }
    }

    /// <summary>The colour dialog: the WinForms colour dialog.</summary>
    public class ColorDialog : System.Windows.Forms.ColorDialog
    {
        public ColorDialog()
        {
            FullOpen = true;
        }

        /// <summary>The custom colours of the dialog, as colours (the WinForms dialog keeps them as BGR integers).</summary>
        public new System.Drawing.Color[] CustomColors
        {
            get { return System.Linq.Enumerable.ToArray(System.Linq.Enumerable.Select(base.CustomColors, c => System.Drawing.ColorTranslator.FromWin32(c))); }
            set { base.CustomColors = value == null ? null : System.Linq.Enumerable.ToArray(System.Linq.Enumerable.Select(value, c => System.Drawing.ColorTranslator.ToWin32(c))); }
        }
    }
}
