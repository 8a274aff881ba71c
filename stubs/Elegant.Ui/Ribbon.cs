// Stand-in for the Elegant.Ui ribbon library: the ribbon (a strip of tab captions over the current
// tab page), its tab pages, groups, contextual tab groups and quick access toolbar.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Elegant.Ui
{
    public enum RibbonApplicationButtonStyle { Default, ApplicationMenu2007, BitmapOrb, BitmapOffice2007Orb, Backstage }

    public enum QuickAccessToolbarPlacementMode { Above, Below }

    /// <summary>The ribbon: an application button, the tab captions, and the current tab page below them.</summary>
    public class Ribbon : Control
    {
        private const int CaptionHeight = 24;
        private const int PageHeight = 100;
        private readonly RibbonTabPageCollection _tabPages;
        private readonly NotifyingCollection<RibbonContextualTabGroup> _contextualTabGroups = new NotifyingCollection<RibbonContextualTabGroup>();
        private readonly NotifyingCollection<System.Windows.Forms.Control> _quickAccessToolbarControls = new NotifyingCollection<System.Windows.Forms.Control>();
        private readonly NotifyingCollection<System.Windows.Forms.Control> _frequentlyAdded = new NotifyingCollection<System.Windows.Forms.Control>();
        private readonly List<KeyValuePair<Rectangle, object>> _captionAreas = new List<KeyValuePair<Rectangle, object>>();
        private RibbonTabPage _currentTabPage;
        private BackstageView _backstageView;
        private bool _minimized;

        public Ribbon()
        {
            _tabPages = new RibbonTabPageCollection(this);
            Dock = DockStyle.Top;
            Height = CaptionHeight + PageHeight;
            ApplicationButtonText = "File";
            _contextualTabGroups.CollectionChanged += (s, e) =>
            {
                var group = e.Element as RibbonContextualTabGroup;
                if (group != null && e.Action == CollectionChangeAction.Add) group.Ribbon = this;
                LayoutCaptions();
            };
        }

        public event EventHandler CurrentTabPageChanged;
        public event EventHandler MinimizedChanged;
        public event EventHandler HelpButtonClick;

        public RibbonTabPageCollection TabPages { get { return _tabPages; } }

        public NotifyingCollection<RibbonContextualTabGroup> ContextualTabGroups { get { return _contextualTabGroups; } }

        /// <summary>
        /// The quick access toolbar controls are only collected in this stub, which never adds them
        /// as children or draws them, whereas Elegant.Ui shows them in a toolbar on the ribbon.
        /// </summary>
        public NotifyingCollection<System.Windows.Forms.Control> QuickAccessToolbarControls { get { return _quickAccessToolbarControls; } }

        public NotifyingCollection<System.Windows.Forms.Control> FrequentlyAddedToQuickAccessToolbarControls { get { return _frequentlyAdded; } }

        /// <summary>
        /// Placement, drop-down visibility and button animation are only stored in this stub and
        /// affect neither layout nor painting, whereas Elegant.Ui applies them to the quick access
        /// toolbar and the application button.
        /// </summary>
        public QuickAccessToolbarPlacementMode QuickAccessToolbarPlacementMode { get; set; }
        public bool QuickAccessToolbarDropDownVisible { get; set; } = true;
        public bool ApplicationButtonAnimationEnabled { get; set; }
        private string _applicationButtonText;

        public string ApplicationButtonText
        {
            get { return _applicationButtonText; }
            set { _applicationButtonText = value; LayoutCaptions(); }
        }
        /// <summary>
        /// The style is ignored here, and OnPaint always draws the application button as a
        /// highlighted text caption, whereas Elegant.Ui draws the button in the look the style
        /// selects.
        /// </summary>
        public RibbonApplicationButtonStyle ApplicationButtonStyle { get; set; }
        public ApplicationMenu ApplicationMenu { get; set; }

        /// <summary>The page opened by the application button.</summary>
        public BackstageView BackstageView
        {
            get { return _backstageView; }
            set
            {
                if (_backstageView == value) return;
                if (_backstageView != null) _backstageView.Ribbon = null;
                _backstageView = value;
                if (_backstageView != null) _backstageView.Ribbon = this;
            }
        }

        public bool BackstageViewVisible
        {
            get { return _backstageView != null && _backstageView.Visible; }
            set
            {
                if (_backstageView == null) return;
                if (value) _backstageView.ShowOver(FindForm());
                else _backstageView.Visible = false;
            }
        }

        /// <summary>A minimized ribbon shows only the tab captions.</summary>
        public bool Minimized
        {
            get { return _minimized; }
            set
            {
                if (_minimized == value) return;
                _minimized = value;
                Height = CaptionHeight + (value ? 0 : PageHeight);
                if (_currentTabPage != null) _currentTabPage.ShowAsCurrent(!value);
                MinimizedChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        /// <summary>The tab page shown below the captions.</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public RibbonTabPage CurrentTabPage
        {
            get { return _currentTabPage; }
            set
            {
                if (_currentTabPage == value) return;
                _currentTabPage = value;
                foreach (RibbonTabPage page in AllTabPages())
                    if (page != value) page.ShowAsCurrent(false);
                if (value != null)
                {
                    if (value.Parent != this) Controls.Add(value);
                    value.Bounds = PageBounds;
                    value.ShowAsCurrent(!_minimized);
                    value.BringToFront();
                }
                Invalidate();
                CurrentTabPageChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        private Rectangle PageBounds
        {
            get { return new Rectangle(0, CaptionHeight, Width, Math.Max(0, Height - CaptionHeight)); }
        }

        /// <summary>The tab pages in caption order: the ribbon's own, then those of the visible contextual groups.</summary>
        internal IEnumerable<RibbonTabPage> AllTabPages()
        {
            foreach (RibbonTabPage page in _tabPages) yield return page;
            foreach (RibbonContextualTabGroup group in _contextualTabGroups)
                foreach (RibbonTabPage page in group.TabPages) yield return page;
        }

        internal void OnTabPageAdded(RibbonTabPage page)
        {
            page.Ribbon = this;
            if (page.Parent != this) Controls.Add(page);
            page.Bounds = PageBounds;
            page.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Bottom;
            page.ShowAsCurrent(false);
            if (_currentTabPage == null && page.Visible && page.ContextualTabGroup == null) CurrentTabPage = page;
            LayoutCaptions();
        }

        /// <summary>A page whose caption is hidden stops being the current page.</summary>
        internal void OnTabVisibleChanged(RibbonTabPage page)
        {
            if (page.Visible && _currentTabPage == null && IsShownCaption(page)) CurrentTabPage = page;
            if (!page.Visible && _currentTabPage == page)
            {
                RibbonTabPage next = null;
                foreach (RibbonTabPage candidate in AllTabPages())
                    if (candidate.Visible && IsShownCaption(candidate)) { next = candidate; break; }
                CurrentTabPage = next;
            }
            LayoutCaptions();
        }

        private static bool IsShownCaption(RibbonTabPage page)
        {
            return page.ContextualTabGroup == null || page.ContextualTabGroup.Visible;
        }

        internal void OnTabPageRemoved(RibbonTabPage page)
        {
            if (page.Parent == this) Controls.Remove(page);
            if (_currentTabPage == page) CurrentTabPage = null;
            LayoutCaptions();
        }

        internal void LayoutCaptions()
        {
            _captionAreas.Clear();
            int x = 2;
            int width = TextRenderer.MeasureText(ApplicationButtonText ?? "", Font).Width + 20;
            _captionAreas.Add(new KeyValuePair<Rectangle, object>(new Rectangle(x, 2, width, CaptionHeight - 3), "ApplicationButton"));
            x += width + 4;
            foreach (RibbonTabPage page in AllTabPages())
            {
                if (!page.Visible || !IsShownCaption(page)) continue;
                width = TextRenderer.MeasureText(page.Text ?? "", Font).Width + 16;
                _captionAreas.Add(new KeyValuePair<Rectangle, object>(new Rectangle(x, 2, width, CaptionHeight - 3), page));
                x += width + 2;
            }
            Invalidate();
        }

        protected override void OnFontChanged(EventArgs e)
        {
            base.OnFontChanged(e);
            LayoutCaptions();
        }

        /// <summary>A tab page added as a child (not through TabPages) joins the tab pages.</summary>
        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            var page = e.Control as RibbonTabPage;
            if (page == null || _tabPages.Contains(page) || page.ContextualTabGroup != null) return;
            _tabPages.Add(page);
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            if (_currentTabPage != null) _currentTabPage.Bounds = PageBounds;
        }

        private Rectangle HelpButtonBounds
        {
            get { return new Rectangle(Width - CaptionHeight, 2, CaptionHeight - 4, CaptionHeight - 4); }
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            if (HelpButtonBounds.Contains(e.Location))
            {
                HelpButtonClick?.Invoke(this, EventArgs.Empty);
                return;
            }
            foreach (var area in _captionAreas)
            {
                if (!area.Key.Contains(e.Location)) continue;
                var page = area.Value as RibbonTabPage;
                if (page != null)
                {
                    if (_minimized) Minimized = false;
                    CurrentTabPage = page;
                }
                else
                {
                    OnApplicationButtonClick();
                }
                return;
            }
        }

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            if (e.Y < CaptionHeight) Minimized = !Minimized;
        }

        /// <summary>The application button opens the backstage view, else the application menu.</summary>
        private void OnApplicationButtonClick()
        {
            if (_backstageView != null) BackstageViewVisible = true;
            else if (ApplicationMenu != null) ApplicationMenu.Show(this, new Point(0, CaptionHeight));
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            e.Graphics.FillRectangle(SystemBrushes.Control, ClientRectangle);
            foreach (var area in _captionAreas)
            {
                var page = area.Value as RibbonTabPage;
                string text = page != null ? page.Text : ApplicationButtonText;
                bool current = page != null && page == _currentTabPage;
                if (page == null) e.Graphics.FillRectangle(SystemBrushes.Highlight, area.Key);
                else if (current) e.Graphics.FillRectangle(SystemBrushes.ControlLightLight, area.Key);
                if (current || page == null) ControlPaint.DrawBorder(e.Graphics, area.Key, SystemColors.ControlDark, ButtonBorderStyle.Solid);
                TextRenderer.DrawText(e.Graphics, text ?? "", Font, area.Key,
                    page == null ? SystemColors.HighlightText : (Enabled ? ForeColor : SystemColors.GrayText),
                    TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.SingleLine);
            }
            TextRenderer.DrawText(e.Graphics, "?", Font, HelpButtonBounds, ForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
            e.Graphics.DrawLine(SystemPens.ControlDark, 0, CaptionHeight - 1, Width, CaptionHeight - 1);
        }
    }

    /// <summary>The tab pages of a ribbon or of a contextual tab group.</summary>
    public class RibbonTabPageCollection : NotifyingCollection<RibbonTabPage>
    {
        private readonly Ribbon _ribbon;
        private readonly RibbonContextualTabGroup _group;

        internal RibbonTabPageCollection(Ribbon ribbon) { _ribbon = ribbon; }

        internal RibbonTabPageCollection(RibbonContextualTabGroup group) { _group = group; }

        public RibbonTabPage this[string name]
        {
            get
            {
                foreach (RibbonTabPage page in this) if (page.Name == name) return page;
                return null;
            }
        }

        protected override void OnCollectionChanged(CollectionChangeAction action, object element)
        {
            var page = element as RibbonTabPage;
            Ribbon ribbon = _ribbon ?? (_group != null ? _group.Ribbon : null);
            if (page != null)
            {
                if (action == CollectionChangeAction.Add)
                {
                    if (_group != null) page.ContextualTabGroup = _group;
                    if (ribbon != null) ribbon.OnTabPageAdded(page);
                }
                else if (action == CollectionChangeAction.Remove)
                {
                    if (_group != null) page.ContextualTabGroup = null;
                    if (ribbon != null) ribbon.OnTabPageRemoved(page);
                }
            }
            base.OnCollectionChanged(action, element);
        }
    }

    /// <summary>One tab page of the ribbon: its groups laid out left to right.</summary>
    public class RibbonTabPage : Control
    {
        private bool _tabVisible = true;

        public RibbonTabPage()
        {
            BackColor = SystemColors.ControlLightLight;
            base.Visible = false;
        }

        internal Ribbon Ribbon { get; set; }

        internal RibbonContextualTabGroup ContextualTabGroup { get; set; }

        /// <summary>Whether the page has a caption on the ribbon. Only the current page is shown on screen.</summary>
        public new bool Visible
        {
            get { return _tabVisible; }
            set
            {
                if (_tabVisible == value) return;
                _tabVisible = value;
                if (Ribbon != null) Ribbon.OnTabVisibleChanged(this);
            }
        }

        internal void ShowAsCurrent(bool shown)
        {
            base.Visible = shown;
        }

        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
            if (base.Visible) PerformLayout();
        }

        /// <summary>Makes this page the ribbon's current page.</summary>
        public new void Select()
        {
            if (Ribbon != null) Ribbon.CurrentTabPage = this;
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            if (Ribbon != null) Ribbon.LayoutCaptions();
        }

        protected override void OnControlAdded(ControlEventArgs e) { base.OnControlAdded(e); PerformLayout(); }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            int x = 2;
            foreach (System.Windows.Forms.Control child in Controls)
            {
                if (!child.Visible) continue;
                Size size = child.GetPreferredSize(new Size(0, Height - 4));
                child.Bounds = new Rectangle(x, 2, size.Width, Math.Max(0, Height - 4));
                x += size.Width + 2;
            }
        }

        /// <summary>
        /// Paints nothing beyond the background colour set in the constructor, whereas Elegant.Ui
        /// draws a themed tab page.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e) { }
    }

    /// <summary>Tab pages shown only in a given context, under a common coloured caption.</summary>
    public class RibbonContextualTabGroup : Control
    {
        private readonly RibbonTabPageCollection _tabPages;
        private Ribbon _ribbon;

        public RibbonContextualTabGroup()
        {
            _tabPages = new RibbonTabPageCollection(this);
            base.Visible = false;
        }

        public RibbonTabPageCollection TabPages { get { return _tabPages; } }

        internal Ribbon Ribbon
        {
            get { return _ribbon; }
            set
            {
                _ribbon = value;
                if (value != null) foreach (RibbonTabPage page in _tabPages) value.OnTabPageAdded(page);
            }
        }

        /// <summary>Whether the group's tab pages show on the ribbon.</summary>
        public new bool Visible
        {
            get { return base.Visible; }
            set
            {
                base.Visible = value;
                if (_ribbon == null) return;
                if (!value && _ribbon.CurrentTabPage != null && _tabPages.Contains(_ribbon.CurrentTabPage))
                    _ribbon.OnTabVisibleChanged(_ribbon.CurrentTabPage);
                _ribbon.LayoutCaptions();
            }
        }
    }

    /// <summary>A group of ribbon controls under a caption, with an optional dialog launcher button.</summary>
    public class RibbonGroup : Control
    {
        private const int CaptionHeight = 16;
        // The dialog launcher is drawn in the caption's corner rather than kept as a child control,
        // so that walks over the group's Controls only meet the controls the program placed there.
        private bool _launcherVisible;
        private bool _launcherEnabled = true;

        public bool DialogLauncherButtonVisible
        {
            get { return _launcherVisible; }
            set { _launcherVisible = value; Invalidate(); }
        }

        public string DialogLauncherButtonCommandName { get; set; }

        public bool DialogLauncherButtonEnabled
        {
            get { return _launcherEnabled; }
            set { _launcherEnabled = value; Invalidate(); }
        }

        private Rectangle LauncherBounds { get { return new Rectangle(Width - 16, Height - 15, 14, 14); } }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            if (!_launcherVisible || !_launcherEnabled || !LauncherBounds.Contains(e.Location)) return;
            Command command = CommandManager.FindCommand(DialogLauncherButtonCommandName);
            if (command != null && command.Enabled) command.Execute(this);
        }

        /// <summary>Lays the children in columns from the top, wrapping when a column is full.</summary>
        private IEnumerable<KeyValuePair<System.Windows.Forms.Control, Rectangle>> Arrange(int height)
        {
            int areaHeight = Math.Max(24, height - CaptionHeight - 2);
            int x = 3, y = 2, columnWidth = 0;
            foreach (System.Windows.Forms.Control child in Controls)
            {
                if (!child.Visible) continue;
                Size size = child.GetPreferredSize(Size.Empty);
                if (size.Height > areaHeight) size.Height = areaHeight;
                if (y > 2 && y + size.Height > areaHeight + 2)
                {
                    x += columnWidth + 3;
                    y = 2;
                    columnWidth = 0;
                }
                yield return new KeyValuePair<System.Windows.Forms.Control, Rectangle>(child, new Rectangle(x, y, size.Width, size.Height));
                y += size.Height + 1;
                columnWidth = Math.Max(columnWidth, size.Width);
            }
        }

        public override Size GetPreferredSize(Size proposedSize)
        {
            int height = proposedSize.Height > 0 ? proposedSize.Height : 96;
            int right = 0;
            foreach (var placed in Arrange(height)) right = Math.Max(right, placed.Value.Right);
            int captionWidth = TextRenderer.MeasureText(Text ?? "", Font).Width + 24;
            return new Size(Math.Max(right + 4, captionWidth), height);
        }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            foreach (var placed in Arrange(Height)) placed.Key.Bounds = placed.Value;
        }

        protected override void OnControlAdded(ControlEventArgs e) { base.OnControlAdded(e); if (Parent != null) Parent.PerformLayout(); }

        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
            if (Visible) PerformLayout();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            var caption = new Rectangle(0, Height - CaptionHeight, Width, CaptionHeight);
            TextRenderer.DrawText(e.Graphics, Text ?? "", Font, caption, Enabled ? SystemColors.GrayText : SystemColors.InactiveCaptionText,
                TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.SingleLine | TextFormatFlags.EndEllipsis);
            e.Graphics.DrawLine(SystemPens.ControlDark, Width - 1, 3, Width - 1, Height - 3);
            if (_launcherVisible)
            {
                Rectangle box = LauncherBounds;
                e.Graphics.DrawRectangle(_launcherEnabled ? SystemPens.ControlDarkDark : SystemPens.ControlDark, box.X, box.Y, box.Width - 1, box.Height - 1);
                e.Graphics.DrawLine(SystemPens.ControlText, box.X + 4, box.Y + 4, box.Right - 4, box.Bottom - 4);
            }
        }
    }

    /// <summary>The menu opened by the application button when no backstage view is set.</summary>
    public class ApplicationMenu : PopupMenu
    {
        public ApplicationMenu() { }

        public ApplicationMenu(IContainer container) : base(container) { }

        public event EventHandler ExitButtonClick;
        public event EventHandler OptionsButtonClick;

        /// <summary>The items, then an "Options" and an "Exit" button at the foot of the menu.</summary>
        protected override System.Windows.Forms.Control CreateContent()
        {
            System.Windows.Forms.Control content = base.CreateContent();
            var options = new System.Windows.Forms.Button { Text = "Options", Size = new Size(80, 24) };
            var exit = new System.Windows.Forms.Button { Text = "Exit", Size = new Size(80, 24) };
            options.Click += (s, e) => { ClosePopup(); OptionsButtonClick?.Invoke(this, EventArgs.Empty); };
            exit.Click += (s, e) => { ClosePopup(); ExitButtonClick?.Invoke(this, EventArgs.Empty); };
            int y = content.Height + 2;
            options.Location = new Point(Math.Max(2, content.Width - 168), y);
            exit.Location = new Point(Math.Max(2, content.Width - 84), y);
            content.Controls.Add(options);
            content.Controls.Add(exit);
            content.Size = new Size(Math.Max(content.Width, 172), y + 28);
            return content;
        }
    }

    /// <summary>The right pane of the application menu: a popup menu shown beside it.</summary>
    public class ApplicationMenuRightPanePopupMenu : PopupMenu
    {
        /// <summary>
        /// Adds nothing to PopupMenu, and no code in this stub places it beside the application
        /// menu, whereas Elegant.Ui shows it as a pane inside that menu.
        /// </summary>
        public ApplicationMenuRightPanePopupMenu() { }

        public ApplicationMenuRightPanePopupMenu(IContainer container) : base(container) { }
    }
}
