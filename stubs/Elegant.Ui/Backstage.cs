// Stand-in for the Elegant.Ui ribbon library: the backstage view (a page covering the window with a
// column of buttons and pages on the left), its pages, buttons, separators, panels and pin lists.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Elegant.Ui
{
    /// <summary>The full-window page opened by the ribbon's application button.</summary>
    public class BackstageView : Control
    {
        private const int ColumnWidth = 150;
        private readonly NotifyingCollection<System.Windows.Forms.Control> _items = new NotifyingCollection<System.Windows.Forms.Control>();
        private readonly System.Windows.Forms.Panel _column = new System.Windows.Forms.Panel();
        private readonly System.Windows.Forms.Panel _content = new System.Windows.Forms.Panel();
        private readonly Button _back = new Button { Text = "<", AutoSize = false };
        private BackstageViewPage _currentPage;

        public BackstageView()
        {
            base.Visible = false;
            Dock = DockStyle.Fill;
            _column.Dock = DockStyle.Left;
            _column.Width = ColumnWidth;
            _column.BackColor = SystemColors.Highlight;
            _content.Dock = DockStyle.Fill;
            _content.BackColor = SystemColors.Window;
            base.Controls.Add(_content);
            base.Controls.Add(_column);
            _back.Click += (s, e) => Visible = false;
            _items.CollectionChanged += (s, e) => ArrangeItems();
        }

        public event EventHandler CurrentPageChanged;

        internal Ribbon Ribbon { get; set; }

        /// <summary>The buttons, pages and separators of the left column, in order.</summary>
        public NotifyingCollection<System.Windows.Forms.Control> Items { get { return _items; } }

        /// <summary>The page whose content fills the right side.</summary>
        public BackstageViewPage CurrentPage
        {
            get { return _currentPage; }
            set
            {
                if (_currentPage == value) return;
                if (_currentPage != null)
                {
                    _currentPage.Selected = false;
                    if (_currentPage.Parent == _content) _content.Controls.Remove(_currentPage);
                }
                _currentPage = value;
                if (value != null)
                {
                    value.Selected = true;
                    value.Dock = DockStyle.Fill;
                    _content.Controls.Add(value);
                    value.ShowContent(true);
                }
                CurrentPageChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        /// <summary>Places the view over the whole window, in front of everything.</summary>
        internal void ShowOver(Form form)
        {
            if (form != null && Parent != form)
            {
                Dock = DockStyle.Fill;
                form.Controls.Add(this);
            }
            Visible = true;
            BringToFront();
            if (_currentPage == null)
                foreach (System.Windows.Forms.Control item in _items)
                    if (item is BackstageViewPage) { CurrentPage = (BackstageViewPage)item; break; }
        }

        private void ArrangeItems()
        {
            _column.Controls.Clear();
            int y = 4;
            _back.Bounds = new Rectangle(4, y, 32, 24);
            _column.Controls.Add(_back);
            y += 30;
            foreach (System.Windows.Forms.Control item in _items)
            {
                var page = item as BackstageViewPage;
                System.Windows.Forms.Control entry = page != null ? (System.Windows.Forms.Control)page.ColumnButton : item;
                int height = item is Separator || item is BackstageViewSeparator ? 8 : 28;
                entry.Bounds = new Rectangle(4, y, ColumnWidth - 8, height);
                _column.Controls.Add(entry);
                y += height + 2;
                if (item is Button) item.Click -= ItemClicked;
                if (item is Button) item.Click += ItemClicked;
            }
        }

        /// <summary>A backstage button closes the view (its command then runs on the window).</summary>
        private void ItemClicked(object sender, EventArgs e)
        {
            if (sender is BackstageViewButton) Visible = false;
        }

        internal void OnPageButtonClicked(BackstageViewPage page)
        {
            CurrentPage = page;
        }
    }

    /// <summary>A page of the backstage view: a caption in the left column and content on the right.</summary>
    public class BackstageViewPage : Control
    {
        private readonly Button _columnButton;

        public BackstageViewPage()
        {
            BackColor = SystemColors.Window;
            _columnButton = new Button { AutoSize = false, FlatStyle = FlatStyle.Flat };
            _columnButton.Click += (s, e) =>
            {
                var view = OwnerView;
                if (view != null) view.OnPageButtonClicked(this);
            };
        }

        internal Button ColumnButton { get { return _columnButton; } }

        private BackstageView OwnerView
        {
            get
            {
                System.Windows.Forms.Control parent = _columnButton.Parent;
                while (parent != null && !(parent is BackstageView)) parent = parent.Parent;
                return parent as BackstageView;
            }
        }

        /// <summary>The control filling the page (set by the designer), else the page's own children.</summary>
        public System.Windows.Forms.Control ContentControl { get; set; }

        internal bool Selected { get; set; }

        internal void ShowContent(bool shown)
        {
            if (shown && ContentControl != null && ContentControl.Parent != this)
            {
                ContentControl.Dock = DockStyle.Fill;
                Controls.Add(ContentControl);
            }
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            _columnButton.Text = Text;
        }

        protected override void ImagesChanged()
        {
            base.ImagesChanged();
            _columnButton.SmallImages.SetImage("Normal", SmallImages.GetImage("Normal"));
        }

        protected override void OnEnabledChanged(EventArgs e)
        {
            base.OnEnabledChanged(e);
            _columnButton.Enabled = Enabled;
        }

        protected override void OnPaint(PaintEventArgs e) { }
    }

    /// <summary>A button of the backstage view's left column.</summary>
    public class BackstageViewButton : Button
    {
        public BackstageViewButton()
        {
            AutoSize = false;
            FlatStyle = FlatStyle.Flat;
        }
    }

    /// <summary>A separator of the backstage view's left column.</summary>
    public class BackstageViewSeparator : Separator
    {
    }

    /// <summary>A content panel of a backstage page.</summary>
    public class BackstageViewPanel : Control
    {
        public BackstageViewPanel()
        {
            BackColor = SystemColors.Window;
        }
    }

    /// <summary>One entry of a pin list: a document or a folder, pinned or not.</summary>
    public class PinItem
    {
        public PinItem() { }

        public PinItem(string text, string description, Image image, bool pinned, string buttonTooltipText)
        {
            Text = text;
            Description = description;
            Image = image;
            Pinned = pinned;
            ButtonTooltipText = buttonTooltipText;
        }

        public string Text { get; set; }
        public string Description { get; set; }
        public Image Image { get; set; }
        public bool Pinned { get; set; }
        public string ButtonTooltipText { get; set; }
        public object Tag { get; set; }
    }

    public class PinItemEventArgs : EventArgs
    {
        public PinItemEventArgs(PinItem pinItem) { PinItem = pinItem; }

        public PinItem PinItem { get; private set; }
    }

    public delegate void PinItemEventHandler(object sender, PinItemEventArgs e);

    /// <summary>A list of recent documents or places; each entry can be pinned to stay on top.</summary>
    public class PinList : Control
    {
        private bool _initializing;

        /// <summary>Stops repainting while the items are refilled.</summary>
        public override void BeginInit() { _initializing = true; }

        public override void EndInit()
        {
            _initializing = false;
            Invalidate();
        }

        private const int ItemHeight = 36;
        private const int PinWidth = 24;
        private readonly NotifyingCollection<PinItem> _items = new NotifyingCollection<PinItem>();

        public PinList()
        {
            BackColor = SystemColors.Window;
            _items.CollectionChanged += (s, e) => { if (!_initializing) Invalidate(); };
        }

        public event PinItemEventHandler ItemClick;
        public event PinItemEventHandler PinChanged;

        public NotifyingCollection<PinItem> Items { get { return _items; } }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            int index = e.Y / ItemHeight;
            if (index < 0 || index >= _items.Count) return;
            PinItem item = _items[index];
            if (e.X >= Width - PinWidth)
            {
                item.Pinned = !item.Pinned;
                Invalidate();
                PinChanged?.Invoke(this, new PinItemEventArgs(item));
            }
            else
            {
                ItemClick?.Invoke(this, new PinItemEventArgs(item));
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            int y = 0;
            foreach (PinItem item in _items)
            {
                int x = 2;
                if (item.Image != null)
                {
                    e.Graphics.DrawImage(item.Image, new Rectangle(x, y + 2, 32, 32));
                    x += 36;
                }
                TextRenderer.DrawText(e.Graphics, item.Text ?? "", Font, new Rectangle(x, y + 2, Width - x - PinWidth, 16), ForeColor,
                    TextFormatFlags.Left | TextFormatFlags.EndEllipsis | TextFormatFlags.SingleLine);
                TextRenderer.DrawText(e.Graphics, item.Description ?? "", Font, new Rectangle(x, y + 18, Width - x - PinWidth, 16), SystemColors.GrayText,
                    TextFormatFlags.Left | TextFormatFlags.PathEllipsis | TextFormatFlags.SingleLine);
                TextRenderer.DrawText(e.Graphics, item.Pinned ? "\u25CF" : "\u25CB", Font, new Rectangle(Width - PinWidth, y, PinWidth, ItemHeight), ForeColor,
                    TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
                y += ItemHeight;
            }
        }
    }
}
