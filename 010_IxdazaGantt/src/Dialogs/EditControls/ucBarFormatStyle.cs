/*
 * Edits four colours of a gantt item's bar style on three tab pages: bar fill and border, percent
 * bar, and text. Each colour button keeps the full colour, alpha included, in its Tag and shows an
 * opaque copy as its BackColor. InitData loads the buttons from the item's FormatStyle and clears
 * the modified flag. A button click picks a new colour through a ColorDialog and sets the flag.
 * SaveValues writes the Tag colours into a clone of the style and assigns the clone back. For an
 * item that is not a GanttItem, InitData fills nothing and SaveValues saves nothing.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Ixdaza.Gantt.Interfaces;

namespace Ixdaza.Gantt.Dialogs.EditControls
{
    /// <summary>
    /// Page editing the look of an item's bar: bar fill and border colour, percent bar colour
    /// and text colour. SaveValues gives the item a changed copy of its style.
    /// </summary>
    public class ucBarFormatStyle : UserControl, IItemEditControl
    {
        public TabControl tabStyle;
        public TabPage tabPageBar;
        public TabPage tabPageProgressBar;
        public TabPage tabPageText;
        private readonly Button cmdBarColor = new Button();
        private readonly Button cmdBorderColor = new Button();
        private readonly Button cmdProgressColor = new Button();
        private readonly Button cmdTextColor = new Button();
        private GanttItem m_Item;
        private bool m_Modified;

        public ucBarFormatStyle()
        {
            tabStyle = new TabControl();
            tabStyle.Dock = DockStyle.Fill;
            tabPageBar = new TabPage(Properties.Resources.TabBar);
            tabPageBar.Name = "tabPageBar";
            tabPageProgressBar = new TabPage(Properties.Resources.TabProgressBar);
            tabPageProgressBar.Name = "tabPageProgressBar";
            tabPageText = new TabPage(Properties.Resources.TabText);
            tabPageText.Name = "tabPageText";
            AddColorButton(tabPageBar, cmdBarColor, Properties.Resources.LabelBarColor, 10);
            AddColorButton(tabPageBar, cmdBorderColor, Properties.Resources.LabelBorderColor, 44);
            AddColorButton(tabPageProgressBar, cmdProgressColor, Properties.Resources.LabelProgressColor, 10);
            AddColorButton(tabPageText, cmdTextColor, Properties.Resources.LabelTextColor, 10);
            tabStyle.TabPages.Add(tabPageBar);
            tabStyle.TabPages.Add(tabPageProgressBar);
            tabStyle.TabPages.Add(tabPageText);
            Controls.Add(tabStyle);
        }

        /// <summary>
        /// The label sits 4 pixels below y so its text lines up with the 26-high button; y 10 and
        /// 44 give two rows on the bar page.
        /// </summary>
        private void AddColorButton(TabPage page, Button button, string text, int y)
        {
            Label l = new Label();
            l.Text = text;
            l.SetBounds(10, y + 4, 150, 18);
            button.SetBounds(165, y, 80, 26);
            button.FlatStyle = FlatStyle.Flat;
            button.Click += ColorButton_Click;
            page.Controls.Add(l);
            page.Controls.Add(button);
        }

        private void ColorButton_Click(object sender, EventArgs e)
        {
            Button b = (Button)sender;
            using (ColorDialog dlg = new ColorDialog())
            {
                dlg.Color = Color.FromArgb(255, b.BackColor);
                dlg.FullOpen = true;
                if (dlg.ShowDialog(this) != DialogResult.OK) return;
                // The old colour is read before BackColor changes, so its alpha is kept: for a Tag
                // with alpha 128 and a chosen red, the Tag becomes red at alpha 128 and the button
                // shows opaque red.
                Color old = b.Tag is Color ? (Color)b.Tag : b.BackColor;
                // The transparency the colour had is kept.
                b.BackColor = dlg.Color;
                b.Tag = Color.FromArgb(old.A, dlg.Color);
                m_Modified = true;
            }
        }

        /// <summary>
        /// The opaque copy lets a partly transparent colour still show clearly on the button.
        /// </summary>
        private static void Show(Button b, Color c)
        {
            b.Tag = c;
            b.BackColor = Color.FromArgb(255, c);
        }

        /// <summary>
        /// Falls back to BackColor for a button whose Tag was never set.
        /// </summary>
        private static Color Value(Button b)
        {
            return b.Tag is Color ? (Color)b.Tag : b.BackColor;
        }

        public void InitData(Gantt ganttControl, BaseItemText item)
        {
            m_Item = item as GanttItem;
            if (m_Item != null)
            {
                BarFormatStyle s = m_Item.FormatStyle;
                Show(cmdBarColor, s.BackgroundStyle.Color);
                Show(cmdBorderColor, s.BorderStyle.Color);
                Show(cmdProgressColor, s.PercentBarFillStyle.Color);
                Show(cmdTextColor, s.ForegroundStyle.Color);
            }
            // With no chart the page stays editable; otherwise it follows AllowEdit.
            Enabled = ganttControl == null || ganttControl.AllowEdit;
            // Filling the buttons does not count as a user change.
            m_Modified = false;
        }

        public bool SaveValues(bool FinalSave)
        {
            // Returns true when there is nothing to save, so this page never keeps the dialog
            // open.
            if (m_Item == null || !m_Modified) return true;
            // The colours go into a clone, which is then assigned as a whole through the item's
            // FormatStyle setter.
            BarFormatStyle s = (BarFormatStyle)m_Item.FormatStyle.Clone();
            s.BackgroundStyle.Color = Value(cmdBarColor);
            s.BorderStyle.Color = Value(cmdBorderColor);
            s.PercentBarFillStyle.Color = Value(cmdProgressColor);
            s.ForegroundStyle.Color = Value(cmdTextColor);
            m_Item.FormatStyle = s;
            // Cleared so a second call with no new change returns early.
            m_Modified = false;
            return true;
        }

        public bool Modified
        {
            get { return m_Modified; }
        }

        public void ResetModified()
        {
            m_Modified = false;
        }
    }
}
