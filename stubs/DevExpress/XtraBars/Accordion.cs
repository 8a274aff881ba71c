// Stand-in for DevExpress.XtraBars.Navigation (DevExpress WinForms): an accordion, i.e. a column of headers,
// each opening or closing the content container below it.
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;

namespace DevExpress.XtraBars.Navigation
{
    public enum ElementStyle { Group, Item }

    /// <summary>The panel an element opens; Appearance.BackColor is used when its UseBackColor is set.</summary>
    public class AccordionContentContainer : Panel
    {
        public AppearanceObject Appearance { get; } = new AppearanceObject();

        protected override void OnPaintBackground(PaintEventArgs e)
        {
            if (Appearance.Options.UseBackColor && !Appearance.BackColor.IsEmpty && BackColor != Appearance.BackColor)
                BackColor = Appearance.BackColor;
            base.OnPaintBackground(e);
        }
    }

    /// <summary>A header of the accordion; clicking it opens or closes its content container.</summary>
    public class AccordionControlElement
    {
        internal readonly Button Header = new Button { FlatStyle = FlatStyle.Flat, TextAlign = ContentAlignment.MiddleLeft };
        private AccordionContentContainer _contentContainer;

        public AccordionControlElement()
        {
            Header.Click += (s, e) => Expanded = !Expanded;
        }

        public string Text { get { return Header.Text; } set { Header.Text = value; } }
        public ElementStyle Style { get; set; } = ElementStyle.Group;
        /// <summary>
        /// In this stub, setting Expanded from code changes nothing on screen until the elements
        /// are next laid out (an insert, EndUpdate or a header click), unlike DevExpress, where the
        /// element expands or collapses at once.
        /// </summary>
        public bool Expanded { get; set; }

        public AccordionContentContainer ContentContainer
        {
            get { return _contentContainer; }
            set { _contentContainer = value; }
        }

        internal AccordionControl Owner { get; set; }
    }

    public class AccordionControlElementCollection : Collection<AccordionControlElement>
    {
        private readonly AccordionControl _owner;

        internal AccordionControlElementCollection(AccordionControl owner) { _owner = owner; }

        protected override void InsertItem(int index, AccordionControlElement item)
        {
            item.Owner = _owner;
            base.InsertItem(index, item);
            _owner.ArrangeElements();
        }

        protected override void ClearItems()
        {
            foreach (var element in this)
            {
                _owner.Controls.Remove(element.Header);
                if (element.ContentContainer != null) _owner.Controls.Remove(element.ContentContainer);
            }
            base.ClearItems();
            _owner.ArrangeElements();
        }
    }

    /// <summary>Headers stacked top to bottom, each followed by its content while it is open.</summary>
    public class AccordionControl : Panel, ISupportInitialize
    {
        private int _updateCount;

        public AccordionControl()
        {
            AutoScroll = true;
            Elements = new AccordionControlElementCollection(this);
        }

        public AccordionControlElementCollection Elements { get; }
        public int ItemHeight { get; set; } = 24;
        public int GroupHeight { get; set; } = 24;

        public void BeginUpdate() { _updateCount++; }

        public void EndUpdate()
        {
            if (_updateCount > 0) _updateCount--;
            ArrangeElements();
        }

        public void BeginInit() { BeginUpdate(); }
        public void EndInit() { EndUpdate(); }

        internal void ArrangeElements()
        {
            if (_updateCount > 0) return;
            SuspendLayout();
            int top = AutoScrollPosition.Y;
            foreach (var element in Elements)
            {
                var header = element.Header;
                if (header.Parent != this)
                {
                    Controls.Add(header);
                    header.Click += (s, e) => ArrangeElements();
                }
                header.SetBounds(0, top, ClientSize.Width, element.Style == ElementStyle.Item ? ItemHeight : GroupHeight);
                header.Anchor = AnchorStyles.Left | AnchorStyles.Top | AnchorStyles.Right;
                top += header.Height;
                var content = element.ContentContainer;
                if (content == null) continue;
                if (content.Parent != this) Controls.Add(content);
                content.Visible = element.Expanded;
                if (!element.Expanded) continue;
                content.SetBounds(0, top, ClientSize.Width, content.Height);
                content.Anchor = AnchorStyles.Left | AnchorStyles.Top | AnchorStyles.Right;
                top += content.Height;
            }
            ResumeLayout(false);
        }
    }
}
