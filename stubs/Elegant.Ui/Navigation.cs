// Stand-in for the Elegant.Ui ribbon library: navigation bars (a column of buttons) and grouped
// navigation bars (titled groups that expand to show their content).
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Elegant.Ui
{
    public enum GroupedNavigationBarItemActionMode { SingleClick, DoubleClick }

    /// <summary>A column of navigation buttons, stacked from the top.</summary>
    public class NavigationBar : Control
    {
        /// <summary>
        /// Both flags are only stored in this stub, and nothing reads them, whereas Elegant.Ui uses
        /// them when moving between the bar's items from the keyboard.
        /// </summary>
        public bool WrapNavigation { get; set; }
        public bool UseTabToNavigate { get; set; }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            int y = 0;
            foreach (System.Windows.Forms.Control child in Controls)
            {
                if (!child.Visible) continue;
                int height = child is Separator ? 6 : Math.Max(24, child.GetPreferredSize(Size.Empty).Height);
                child.Bounds = new Rectangle(0, y, Width, height);
                y += height;
            }
        }

        /// <summary>
        /// Paints nothing, so only the child controls show on the control's plain background,
        /// whereas Elegant.Ui draws the bar's themed surface.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e) { }
    }

    /// <summary>An entry of a navigation group.</summary>
    public class NavigationBarItem : Button
    {
        public NavigationBarItem()
        {
            AutoSize = false;
            FlatStyle = FlatStyle.Flat;
        }
    }

    /// <summary>The items of a navigation group, stacked from the top.</summary>
    public class NavigationBarGroupItemsContainer : Control
    {
        public NavigationBarGroupItemsContainer()
        {
            Items.CollectionChanged += (s, e) =>
            {
                var item = e.Element as System.Windows.Forms.Control;
                if (item == null) return;
                if (e.Action == CollectionChangeAction.Add) Controls.Add(item);
                else if (e.Action == CollectionChangeAction.Remove) Controls.Remove(item);
            };
        }

        public NotifyingCollection<NavigationBarItem> Items { get; } = new NotifyingCollection<NavigationBarItem>();



        protected override void OnLayout(LayoutEventArgs levent)
        {
            int y = 0;
            foreach (System.Windows.Forms.Control child in Controls)
            {
                if (!child.Visible) continue;
                child.Bounds = new Rectangle(0, y, Width, 24);
                y += 24;
            }
        }
    }

    /// <summary>A titled group of a grouped navigation bar; its content shows when it is expanded.</summary>
    public class NavigationBarGroup : Control
    {
        private bool _expanded = true;
        private System.Windows.Forms.Control _contentControl;

        public string Title
        {
            get { return Text; }
            set { Text = value; }
        }

        public bool Expanded
        {
            get { return _expanded; }
            set
            {
                if (_expanded == value) return;
                _expanded = value;
                if (_contentControl != null) _contentControl.Visible = value;
                if (Parent != null) Parent.PerformLayout();
            }
        }

        /// <summary>The control shown under the title when the group is expanded.</summary>
        public System.Windows.Forms.Control ContentControl
        {
            get { return _contentControl; }
            set
            {
                if (_contentControl != null && _contentControl.Parent == this) Controls.Remove(_contentControl);
                _contentControl = value;
                if (value != null)
                {
                    Controls.Add(value);
                    value.Visible = _expanded;
                    PerformLayout();
                }
            }
        }

        internal const int TitleHeight = 24;

        internal int DesiredHeight(int available)
        {
            if (!_expanded || _contentControl == null) return TitleHeight;
            return TitleHeight + Math.Max(40, available);
        }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            if (_contentControl != null) _contentControl.Bounds = new Rectangle(0, TitleHeight, Width, Math.Max(0, Height - TitleHeight));
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            if (e.Y < TitleHeight)
            {
                var bar = Parent as GroupedNavigationBar;
                if (bar != null) bar.OnGroupTitleClicked(this);
                else Expanded = !Expanded;
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            var title = new Rectangle(0, 0, Width, TitleHeight);
            e.Graphics.FillRectangle(SystemBrushes.ControlLight, title);
            TextRenderer.DrawText(e.Graphics, (_expanded ? "\u25BE " : "\u25B8 ") + Text, Font, title, ForeColor,
                TextFormatFlags.Left | TextFormatFlags.VerticalCenter | TextFormatFlags.SingleLine | TextFormatFlags.EndEllipsis);
        }
    }

    /// <summary>Navigation groups stacked from the top; expanded groups share the remaining height.</summary>
    public class GroupedNavigationBar : Control
    {
        public GroupedNavigationBar()
        {
            Groups.CollectionChanged += (s, e) =>
            {
                var group = e.Element as NavigationBarGroup;
                if (group == null) return;
                if (e.Action == CollectionChangeAction.Add) Controls.Add(group);
                else if (e.Action == CollectionChangeAction.Remove) Controls.Remove(group);
                PerformLayout();
            };
        }

        public NotifyingCollection<NavigationBarGroup> Groups { get; } = new NotifyingCollection<NavigationBarGroup>();

        /// <summary>
        /// OnGroupTitleClicked reads OnlyOneGroupCanBeExpanded, but the other settings here are
        /// only stored in this stub and change neither layout, painting nor clicks, whereas
        /// Elegant.Ui applies them to the bar's look and item handling.
        /// </summary>
        public Font CaptionFont { get; set; }
        public Font MinimizedTitleFont { get; set; }
        public int VisibleOutlookGroupHeadersCount { get; set; }
        public GroupedNavigationBarItemActionMode ItemActionMode { get; set; }
        public bool OnlyOneGroupCanBeExpanded { get; set; }
        public bool OutlookHeadersSplitterVisible { get; set; }



        internal void OnGroupTitleClicked(NavigationBarGroup group)
        {
            bool expand = !group.Expanded;
            if (expand && OnlyOneGroupCanBeExpanded)
                foreach (NavigationBarGroup other in Groups) if (other != group) other.Expanded = false;
            group.Expanded = expand;
        }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            int expanded = 0, titles = 0;
            foreach (NavigationBarGroup group in Groups)
            {
                if (!group.Visible && IsHandleCreated) continue;
                titles += NavigationBarGroup.TitleHeight;
                if (group.Expanded && group.ContentControl != null) expanded++;
            }
            int share = expanded == 0 ? 0 : Math.Max(40, (Height - titles) / expanded);
            int y = 0;
            foreach (NavigationBarGroup group in Groups)
            {
                if (!group.Visible && IsHandleCreated) continue;
                int height = group.Expanded && group.ContentControl != null ? NavigationBarGroup.TitleHeight + share : NavigationBarGroup.TitleHeight;
                group.Bounds = new Rectangle(0, y, Width, height);
                y += height;
            }
        }

        protected override void OnPaint(PaintEventArgs e) { }
    }
}
