// Stand-in for VSTO's Microsoft.Office.Tools.Ribbon (the ribbon of an Office add-in, drawn by
// the host program, which is not here): a plain object model of tabs, groups, buttons, menus
// and galleries that keeps its settings; Click is raised by PerformClick.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using Microsoft.Office.Core;

namespace Microsoft.Office.Tools.Ribbon
{
    public delegate void RibbonControlEventHandler(object sender, RibbonControlEventArgs e);
    public delegate void RibbonUIEventHandler(object sender, RibbonUIEventArgs e);

    /// <summary>Arguments of a control's event: the control.</summary>
    public class RibbonControlEventArgs : EventArgs
    {
        public RibbonControlEventArgs(RibbonControl control) { Control = control; }
        public RibbonControl Control { get; }
    }

    /// <summary>Arguments of the ribbon's Load/Close events.</summary>
    public class RibbonUIEventArgs : EventArgs
    {
        public RibbonUIEventArgs(RibbonBase ribbon) { Ribbon = ribbon; }
        public RibbonBase Ribbon { get; }
    }

    /// <summary>Any element of the ribbon.</summary>
    public abstract class RibbonComponent : Component
    {
        public string Name { get; set; } = "";
        public object Tag { get; set; }
        public RibbonBase Ribbon { get; internal set; }
        public RibbonComponent Parent { get; internal set; }
    }

    /// <summary>A control of the ribbon.</summary>
    public abstract class RibbonControl : RibbonComponent
    {
        public string Label { get; set; } = "";
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public string ScreenTip { get; set; } = "";
        public string SuperTip { get; set; } = "";
        public string KeyTip { get; set; } = "";
        public string Id => Name;
        public void SuspendLayout() { }
        public void ResumeLayout(bool performLayout) { }
        public void ResumeLayout() { }
        public void PerformLayout() { }
    }

    /// <summary>A list of ribbon elements that keeps their parent.</summary>
    public class RibbonComponentList<T> : List<T> where T : RibbonComponent
    {
        private readonly RibbonComponent _owner;
        internal RibbonComponentList(RibbonComponent owner) { _owner = owner; }
        public new void Add(T item) { if (item != null) { item.Parent = _owner; item.Ribbon = _owner?.Ribbon; } base.Add(item); }
    }

    /// <summary>A button: Click is raised by PerformClick.</summary>
    public class RibbonButton : RibbonControl
    {
        public bool ShowImage { get; set; }
        public bool ShowLabel { get; set; } = true;
        public RibbonControlSize ControlSize { get; set; } = RibbonControlSize.RibbonControlSizeRegular;
        public Image Image { get; set; }
        public string OfficeImageId { get; set; } = "";
        public string Description { get; set; } = "";
        public event RibbonControlEventHandler Click;
        public void PerformClick() { if (Enabled) Click?.Invoke(this, new RibbonControlEventArgs(this)); }
    }

    /// <summary>A toggle button.</summary>
    public class RibbonToggleButton : RibbonButton
    {
        public bool Checked { get; set; }
    }

    /// <summary>An item of a drop-down or gallery.</summary>
    public class RibbonDropDownItem : RibbonComponent
    {
        public string Label { get; set; } = "";
        public Image Image { get; set; }
        public string OfficeImageId { get; set; } = "";
        public string ScreenTip { get; set; } = "";
        public string SuperTip { get; set; } = "";
    }

    /// <summary>A menu of controls.</summary>
    public class RibbonMenu : RibbonControl
    {
        public RibbonMenu() { Items = new RibbonComponentList<RibbonControl>(this); }
        public RibbonComponentList<RibbonControl> Items { get; }
        public bool Dynamic { get; set; }
        public bool ShowImage { get; set; }
        public bool ShowLabel { get; set; } = true;
        public RibbonControlSize ControlSize { get; set; } = RibbonControlSize.RibbonControlSizeRegular;
        public RibbonControlSize ItemSize { get; set; } = RibbonControlSize.RibbonControlSizeRegular;
        public Image Image { get; set; }
        public string OfficeImageId { get; set; } = "";
        /// <summary>Raised before a dynamic menu opens, so its items can be filled.</summary>
        public event RibbonControlEventHandler ItemsLoading;
        public void PerformItemsLoading() => ItemsLoading?.Invoke(this, new RibbonControlEventArgs(this));
    }

    /// <summary>A gallery of items (and buttons under them); Click is raised by PerformClick.</summary>
    public class RibbonGallery : RibbonControl
    {
        public RibbonGallery()
        {
            Items = new RibbonComponentList<RibbonDropDownItem>(this);
            Buttons = new RibbonComponentList<RibbonControl>(this);
        }
        public RibbonComponentList<RibbonDropDownItem> Items { get; }
        public RibbonComponentList<RibbonControl> Buttons { get; }
        public RibbonDropDownItem SelectedItem { get; set; }
        public int SelectedItemIndex { get => SelectedItem == null ? -1 : Items.IndexOf(SelectedItem); set => SelectedItem = value >= 0 && value < Items.Count ? Items[value] : null; }
        public int RowCount { get; set; }
        public int ColumnCount { get; set; }
        public Size ItemImageSize { get; set; }
        public bool Dynamic { get; set; }
        public bool ShowImage { get; set; }
        public bool ShowLabel { get; set; } = true;
        public bool ShowItemImage { get; set; } = true;
        public bool ShowItemLabel { get; set; } = true;
        public RibbonControlSize ControlSize { get; set; } = RibbonControlSize.RibbonControlSizeRegular;
        public Image Image { get; set; }
        public string OfficeImageId { get; set; } = "";
        public event RibbonControlEventHandler Click;
        public event RibbonControlEventHandler ButtonClick;
        public event RibbonControlEventHandler ItemsLoading;
        /// <summary>Raises ItemsLoading (the host does it when the gallery opens), then Click for the item chosen.</summary>
        public void PerformClick(int itemIndex)
        {
            ItemsLoading?.Invoke(this, new RibbonControlEventArgs(this));
            SelectedItemIndex = itemIndex;
            if (SelectedItem != null) Click?.Invoke(this, new RibbonControlEventArgs(this));
        }
        public void PerformButtonClick(RibbonControl button) => ButtonClick?.Invoke(button, new RibbonControlEventArgs(button));
    }

    /// <summary>A group of controls in a tab.</summary>
    public class RibbonGroup : RibbonControl
    {
        public RibbonGroup() { Items = new RibbonComponentList<RibbonControl>(this); }
        public RibbonComponentList<RibbonControl> Items { get; }
        public RibbonButton DialogLauncher { get; set; }
    }

    /// <summary>A tab of the ribbon.</summary>
    public class RibbonTab : RibbonControl
    {
        public RibbonTab() { Groups = new RibbonComponentList<RibbonGroup>(this); }
        public RibbonComponentList<RibbonGroup> Groups { get; }
        public string ControlId { get; set; }
        public RibbonControlId ControlIdType { get; set; }
    }

    /// <summary>Identifies a built-in tab.</summary>
    public class RibbonControlId { }

    /// <summary>Creates ribbon elements.</summary>
    public class RibbonFactory
    {
        public RibbonTab CreateRibbonTab() => new RibbonTab();
        public RibbonGroup CreateRibbonGroup() => new RibbonGroup();
        public RibbonButton CreateRibbonButton() => new RibbonButton();
        public RibbonToggleButton CreateRibbonToggleButton() => new RibbonToggleButton();
        public RibbonMenu CreateRibbonMenu() => new RibbonMenu();
        public RibbonGallery CreateRibbonGallery() => new RibbonGallery();
        public RibbonDropDownItem CreateRibbonDropDownItem() => new RibbonDropDownItem();
    }

    /// <summary>The ribbon of an add-in: its tabs and Load/Close events.</summary>
    public class RibbonBase : Component
    {
        public RibbonBase(RibbonFactory factory)
        {
            Factory = factory ?? new RibbonFactory();
            Tabs = new List<RibbonTab>();
        }

        public RibbonFactory Factory { get; }
        public List<RibbonTab> Tabs { get; }
        public string RibbonType { get; set; } = "Microsoft.Excel.Workbook";
        public string Name { get; set; } = "";
        public event RibbonUIEventHandler Load;
        public event RibbonUIEventHandler Close;

        public void SuspendLayout() { }
        public void ResumeLayout(bool performLayout) { }
        public void ResumeLayout() { }
        public void PerformLayout() { }

        /// <summary>Raises Load, as the host does when the ribbon is shown.</summary>
        public void OnLoad()
        {
            foreach (var t in Tabs) SetRibbon(t);
            Load?.Invoke(this, new RibbonUIEventArgs(this));
        }
        public void OnClose() => Close?.Invoke(this, new RibbonUIEventArgs(this));

        private void SetRibbon(RibbonComponent c)
        {
            c.Ribbon = this;
            switch (c)
            {
                case RibbonTab t: foreach (var g in t.Groups) SetRibbon(g); break;
                case RibbonGroup g: foreach (var i in g.Items) SetRibbon(i); break;
                case RibbonMenu m: foreach (var i in m.Items) SetRibbon(i); break;
            }
        }
    }
}
