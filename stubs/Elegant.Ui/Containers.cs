// Stand-in for the Elegant.Ui ribbon library: panels, group boxes, tab controls, split containers
// and galleries: plain WinForms containers with the ribbon control's extra properties.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Elegant.Ui
{
    public enum PanelBorderStyle { None, FixedSingle, DottedLine }

    /// <summary>A ribbon panel: a container control with an optional border.</summary>
    public class Panel : Control
    {
        private PanelBorderStyle _borderStyle;

        public PanelBorderStyle BorderStyle
        {
            get { return _borderStyle; }
            set { _borderStyle = value; Invalidate(); }
        }


        /// <summary>Paints the panel's background; derived panels may paint their own.</summary>
        protected virtual void PaintBackground(PaintEventArgs e)
        {
            using (var brush = new SolidBrush(BackColor)) e.Graphics.FillRectangle(brush, ClientRectangle);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            PaintBackground(e);
            if (_borderStyle == PanelBorderStyle.None) return;
            using (var pen = new Pen(SystemColors.ControlDark))
            {
                if (_borderStyle == PanelBorderStyle.DottedLine) pen.DashStyle = DashStyle.Dot;
                e.Graphics.DrawRectangle(pen, 0, 0, Width - 1, Height - 1);
            }
        }
    }

    [Flags]
    public enum ControlStylesEx { None = 0, VerticalLayout = 1, StretchChildren = 2 }

    /// <summary>A strip laying its children out one after another (a FlowLayoutPanel with the ribbon control's extras).</summary>
    public class ControlStrip : Control
    {
        private FlowDirection _flowDirection = FlowDirection.LeftToRight;
        private ControlStylesEx _stylesEx;

        public FlowDirection FlowDirection
        {
            get { return _flowDirection; }
            set { _flowDirection = value; PerformLayout(); }
        }

        protected void SetStyleEx(ControlStylesEx style, bool value)
        {
            _stylesEx = value ? _stylesEx | style : _stylesEx & ~style;
            PerformLayout();
        }

        protected bool GetStyleEx(ControlStylesEx style) { return (_stylesEx & style) == style; }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            bool vertical = _flowDirection == FlowDirection.TopDown || _flowDirection == FlowDirection.BottomUp;
            int position = 0;
            foreach (System.Windows.Forms.Control child in Controls)
            {
                if (!child.Visible) continue;
                Size size = child.AutoSize ? child.GetPreferredSize(Size.Empty) : child.Size;
                if (vertical)
                {
                    child.Bounds = new Rectangle(0, position, GetStyleEx(ControlStylesEx.StretchChildren) ? Width : size.Width, size.Height);
                    position += size.Height + child.Margin.Vertical;
                }
                else
                {
                    child.Bounds = new Rectangle(position, 0, size.Width, GetStyleEx(ControlStylesEx.VerticalLayout) ? Height : size.Height);
                    position += size.Width + child.Margin.Horizontal;
                }
            }
        }

        protected override void OnControlAdded(ControlEventArgs e) { base.OnControlAdded(e); PerformLayout(); }

        protected override void OnPaint(PaintEventArgs e) { }
    }

    /// <summary>A vertical scroll bar: the WinForms one.</summary>
    public class VerticalScrollBar : VScrollBar
    {
    }

    /// <summary>A group box of the ribbon style.</summary>
    public class GroupBox : System.Windows.Forms.GroupBox
    {
        public string Id { get; set; }
        public bool UseVisualThemeForBackground { get; set; } = true;
        public bool UseVisualThemeForForeground { get; set; } = true;
    }

    /// <summary>A page of the ribbon-style tab control; hiding it removes its tab.</summary>
    public class TabPage : Control
    {
        public TabPage()
        {
            BackColor = SystemColors.Window;
        }

        public System.Windows.Forms.Control ActiveControl { get; set; }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            if (Parent != null) Parent.Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e) { }
    }

    public class TabPageChangingCancelEventArgs : CancelEventArgs
    {
        public TabPageChangingCancelEventArgs(TabPage oldValue, TabPage newValue)
        {
            OldValue = oldValue;
            NewValue = newValue;
        }

        public TabPage OldValue { get; private set; }
        public TabPage NewValue { get; private set; }
    }

    public delegate void TabPageChangingCancelEventHandler(object sender, TabPageChangingCancelEventArgs e);

    /// <summary>The pages of a tab control, in tab order.</summary>
    public class TabPageCollection : NotifyingCollection<TabPage>
    {
        private readonly TabControl _owner;

        internal TabPageCollection(TabControl owner) { _owner = owner; }

        protected override void OnCollectionChanged(CollectionChangeAction action, object element)
        {
            _owner.OnTabPagesChanged(action, element as TabPage);
            base.OnCollectionChanged(action, element);
        }
    }

    /// <summary>A ribbon-style tab control: a row of tabs over the selected page (the page in front).</summary>
    public class TabControl : Control
    {
        private const int HeaderHeight = 24;
        private readonly TabPageCollection _tabPages;
        private readonly List<KeyValuePair<Rectangle, TabPage>> _tabs = new List<KeyValuePair<Rectangle, TabPage>>();
        private TabPage _selectedTabPage;

        public TabControl()
        {
            _tabPages = new TabPageCollection(this);
        }

        public event TabPageChangingCancelEventHandler SelectedTabPageChanging;

        public TabPageCollection TabPages { get { return _tabPages; } }

        /// <summary>The page in front; setting it asks SelectedTabPageChanging first, which may cancel.</summary>
        [Browsable(false)]
        public TabPage SelectedTabPage
        {
            get { return _selectedTabPage; }
            set
            {
                if (_selectedTabPage == value) return;
                var args = new TabPageChangingCancelEventArgs(_selectedTabPage, value);
                SelectedTabPageChanging?.Invoke(this, args);
                if (args.Cancel) return;
                _selectedTabPage = value;
                if (value != null) value.BringToFront();
                Invalidate();
            }
        }

        private Rectangle PageBounds
        {
            get { return new Rectangle(1, HeaderHeight, Math.Max(0, Width - 2), Math.Max(0, Height - HeaderHeight - 1)); }
        }

        internal void OnTabPagesChanged(CollectionChangeAction action, TabPage page)
        {
            if (page == null) return;
            if (action == CollectionChangeAction.Add)
            {
                page.Bounds = PageBounds;
                page.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Bottom;
                page.VisibleChanged += PageVisibleChanged;
                Controls.Add(page);
                if (_selectedTabPage != null) _selectedTabPage.BringToFront();
            }
            else if (action == CollectionChangeAction.Remove)
            {
                page.VisibleChanged -= PageVisibleChanged;
                Controls.Remove(page);
                if (_selectedTabPage == page) _selectedTabPage = null;
            }
            Invalidate();
        }

        private void PageVisibleChanged(object sender, EventArgs e) { Invalidate(); }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            foreach (TabPage page in _tabPages) page.Bounds = PageBounds;
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            foreach (var tab in _tabs)
                if (tab.Key.Contains(e.Location)) { SelectedTabPage = tab.Value; return; }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            _tabs.Clear();
            int x = 2;
            foreach (TabPage page in _tabPages)
            {
                if (!page.Visible && Visible) continue;
                int width = TextRenderer.MeasureText(page.Text ?? "", Font).Width + 16;
                var bounds = new Rectangle(x, 2, width, HeaderHeight - 2);
                _tabs.Add(new KeyValuePair<Rectangle, TabPage>(bounds, page));
                if (page == _selectedTabPage) e.Graphics.FillRectangle(SystemBrushes.Window, bounds);
                e.Graphics.DrawRectangle(SystemPens.ControlDark, bounds);
                TextRenderer.DrawText(e.Graphics, page.Text ?? "", Font, bounds, ForeColor,
                    TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.SingleLine);
                x += width + 1;
            }
            e.Graphics.DrawRectangle(SystemPens.ControlDark, 0, HeaderHeight, Width - 1, Height - HeaderHeight - 1);
        }
    }

    /// <summary>A split container of the ribbon style.</summary>
    public class SplitContainer : System.Windows.Forms.SplitContainer
    {
        public string Id { get; set; }
    }

    /// <summary>A gallery of items (declared by the callers, never filled).</summary>
    public class Gallery : Control
    {
    }
}
