// Stand-in for DevExpress.XtraLayout (DevExpress WinForms): a layout control that places its items (a control
// with an optional caption) in rows, items moved beside one another sharing a row; groups nest rows.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraLayout.Utils;

namespace DevExpress.XtraLayout.Utils
{
    public enum InsertType { Top, Bottom, Left, Right }
}

namespace DevExpress.XtraLayout
{
    /// <summary>An item of a layout: its caption and its place in a group.</summary>
    public abstract class BaseLayoutItem
    {
        private int _height = -1;

        public string Name { get; set; } = "";
        public string Text { get; set; } = "";
        public bool TextVisible { get; set; } = true;
        public LayoutControlGroup Parent { get; internal set; }

        /// <summary>The height the item takes: set explicitly, or what its content needs.</summary>
        public int Height
        {
            get { return _height >= 0 ? _height : NaturalSize.Height; }
            set { _height = value; Owner?.PerformItemsLayout(); }
        }

        public int Width { get { return NaturalSize.Width; } }

        public Size Size { get { return new Size(Width, Height); } }

        internal virtual LayoutControl Owner { get { return Parent?.Owner; } }

        internal abstract Size NaturalSize { get; }

        /// <summary>Places the item at (x, y) and returns its size.</summary>
        internal abstract Size Arrange(int x, int y);

        internal abstract void Detach();
    }

    /// <summary>One control with its caption.</summary>
    public class LayoutControlItem : BaseLayoutItem
    {
        private const int Spacing = 4;
        private Control _control;
        private Label _caption;

        public Size MinSize { get; set; } = Size.Empty;

        public Control Control
        {
            get { return _control; }
            set
            {
                if (_control != null && _control.Parent == Owner) Owner.Controls.Remove(_control);
                _control = value;
                Owner?.AttachControls(this);
                Owner?.PerformItemsLayout();
            }
        }

        internal Label CaptionLabel
        {
            get
            {
                if (_caption == null) _caption = new Label { AutoSize = true };
                return _caption;
            }
        }

        private bool ShowsCaption { get { return TextVisible && !string.IsNullOrEmpty(Text); } }

        internal override Size NaturalSize
        {
            get
            {
                var size = ControlSize;
                if (ShowsCaption)
                {
                    CaptionLabel.Text = Text;
                    size.Width += CaptionLabel.PreferredSize.Width + Spacing;
                    size.Height = Math.Max(size.Height, CaptionLabel.PreferredSize.Height);
                }
                // An item always takes its natural size plus padding and is never stretched to the
                // free width, while DevExpress layout items resize their controls to fill the
                // space they are given.
                return new Size(Math.Max(size.Width, MinSize.Width) + 2 * Spacing, Math.Max(size.Height, MinSize.Height) + 2 * Spacing);
            }
        }

        /// <summary>What the control takes: its preferred size when it sizes itself, else the item's minimum size
        /// when one is given, else its own size.</summary>
        private Size ControlSize
        {
            get
            {
                if (_control == null) return Size.Empty;
                if (_control.AutoSize) return _control.PreferredSize;
                if (MinSize.IsEmpty) return _control.Size;
                return new Size(Math.Max(MinSize.Width, _control.MinimumSize.Width), Math.Max(MinSize.Height, _control.MinimumSize.Height));
            }
        }

        /// <summary>Moves this item beside (Left/Right) or above/below (Top/Bottom) another item.</summary>
        public void Move(BaseLayoutItem target, InsertType insertType)
        {
            var group = target.Parent;
            if (group == null) return;
            Parent?.RemoveItem(this, false);
            group.InsertBeside(this, target, insertType);
            Owner?.PerformItemsLayout();
        }

        internal override Size Arrange(int x, int y)
        {
            var owner = Owner;
            int left = x + Spacing;
            if (ShowsCaption && owner != null)
            {
                CaptionLabel.Text = Text;
                if (CaptionLabel.Parent != owner) owner.Controls.Add(CaptionLabel);
                CaptionLabel.Location = new Point(left, y + Spacing);
                CaptionLabel.Visible = true;
                left += CaptionLabel.PreferredSize.Width + Spacing;
            }
            else if (_caption != null) _caption.Visible = false;
            if (_control != null && owner != null)
            {
                if (_control.Parent != owner) owner.Controls.Add(_control);
                _control.Location = new Point(left, y + Spacing);
                if (!_control.AutoSize) _control.Size = ControlSize;
                _control.Visible = true;
            }
            return Size;
        }

        internal override void Detach()
        {
            if (_control != null && _control.Parent != null) _control.Parent.Controls.Remove(_control);
            if (_caption != null && _caption.Parent != null) _caption.Parent.Controls.Remove(_caption);
        }
    }

    /// <summary>A group of items laid out in rows (the items of a row sit side by side).</summary>
    public class LayoutControlGroup : BaseLayoutItem
    {
        private readonly List<List<BaseLayoutItem>> _rows = new List<List<BaseLayoutItem>>();
        private LayoutControl _owner;

        /// <summary>
        /// The flag is only stored: this stub draws no border and no caption for any group, while a
        /// DevExpress group shows a captioned frame when its borders are visible.
        /// </summary>
        public bool GroupBordersVisible { get; set; } = true;

        internal override LayoutControl Owner { get { return _owner ?? base.Owner; } }

        internal void SetOwner(LayoutControl owner) { _owner = owner; }

        public LayoutControlItem AddItem()
        {
            var item = new LayoutControlItem();
            AddItem(item);
            return item;
        }

        public BaseLayoutItem AddItem(BaseLayoutItem item)
        {
            item.Parent?.RemoveItem(item, false);
            item.Parent = this;
            _rows.Add(new List<BaseLayoutItem> { item });
            Owner?.AttachControls(item);
            Owner?.PerformItemsLayout();
            return item;
        }

        public LayoutControlGroup AddGroup()
        {
            var group = new LayoutControlGroup();
            AddItem(group);
            return group;
        }

        /// <summary>Takes the item out of the group and its controls off the layout control.</summary>
        public bool Remove(BaseLayoutItem item)
        {
            bool removed = RemoveItem(item, true);
            Owner?.PerformItemsLayout();
            return removed;
        }

        internal bool RemoveItem(BaseLayoutItem item, bool detach)
        {
            foreach (var row in _rows)
            {
                if (!row.Remove(item)) continue;
                if (row.Count == 0) _rows.Remove(row);
                if (detach) item.Detach();
                item.Parent = null;
                return true;
            }
            foreach (var group in AllItems.OfType<LayoutControlGroup>())
                if (group.RemoveItem(item, detach)) return true;
            return false;
        }

        internal void InsertBeside(BaseLayoutItem item, BaseLayoutItem target, InsertType insertType)
        {
            int rowIndex = _rows.FindIndex(r => r.Contains(target));
            item.Parent = this;
            if (rowIndex < 0) { _rows.Add(new List<BaseLayoutItem> { item }); return; }
            var row = _rows[rowIndex];
            int column = row.IndexOf(target);
            switch (insertType)
            {
                case InsertType.Left: row.Insert(column, item); break;
                case InsertType.Right: row.Insert(column + 1, item); break;
                // Top and Bottom insert a new row above or below the target's whole row, so items
                // beside the target are not kept beside the moved item; DevExpress places the item
                // above or below the target alone.
                case InsertType.Top: _rows.Insert(rowIndex, new List<BaseLayoutItem> { item }); break;
                default: _rows.Insert(rowIndex + 1, new List<BaseLayoutItem> { item }); break;
            }
        }

        internal IEnumerable<BaseLayoutItem> AllItems { get { return _rows.SelectMany(r => r); } }

        internal override Size NaturalSize
        {
            get
            {
                int width = 0, height = 0;
                foreach (var row in _rows)
                {
                    width = Math.Max(width, row.Sum(i => i.Width));
                    height += row.Max(i => i.Height);
                }
                return new Size(width, height);
            }
        }

        internal override Size Arrange(int x, int y)
        {
            int top = y;
            foreach (var row in _rows)
            {
                int left = x;
                foreach (var item in row)
                {
                    item.Arrange(left, top);
                    left += item.Width;
                }
                top += row.Max(i => i.Height);
            }
            return NaturalSize;
        }

        internal override void Detach()
        {
            foreach (var item in AllItems) item.Detach();
        }
    }

    /// <summary>The control holding the layout; its root group takes the items added to it.</summary>
    public class LayoutControl : Panel
    {
        private readonly LayoutControlGroup _root = new LayoutControlGroup { GroupBordersVisible = false };

        public LayoutControl()
        {
            _root.SetOwner(this);
        }

        public LayoutControlGroup Root { get { return _root; } }

        public LayoutControlItem AddItem() { return _root.AddItem(); }

        public BaseLayoutItem AddItem(BaseLayoutItem item) { return _root.AddItem(item); }

        public LayoutControlGroup AddGroup() { return _root.AddGroup(); }

        public bool Remove(BaseLayoutItem item) { return _root.Remove(item); }

        internal void AttachControls(BaseLayoutItem item)
        {
            var single = item as LayoutControlItem;
            if (single?.Control != null && single.Control.Parent != this) Controls.Add(single.Control);
            var group = item as LayoutControlGroup;
            if (group != null) foreach (var child in group.AllItems) AttachControls(child);
        }

        internal void PerformItemsLayout()
        {
            SuspendLayout();
            _root.Arrange(0, 0);
            ResumeLayout(false);
        }

        /// <summary>
        /// The proposed size is ignored here, and the size returned is the root group's natural
        /// size.
        /// </summary>
        public override Size GetPreferredSize(Size proposedSize)
        {
            return _root.NaturalSize;
        }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            base.OnLayout(levent);
            PerformItemsLayout();
        }
    }
}
