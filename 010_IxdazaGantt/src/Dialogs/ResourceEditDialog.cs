/*
 * Provides three edit dialogs built on EditFormBase: one for a resource, one for a group and one
 * for the project data. Each one builds its tab pages and rows in its constructor. GetValues casts
 * m_Item to the dialog's own item type and copies its fields into the controls, and SaveValues
 * copies the controls back; both return early when the cast gives null. The resource dialog also
 * lists the chart's calendars and skills from m_GanttControl, and it can add a skill through a
 * nested AddSkillDialog whose table it lays out itself. The group dialog creates a group when none
 * was given and adds it to the chart when the values are saved.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Ixdaza.Gantt.Calendars;
using Ixdaza.Gantt.Dialogs.Controls;

namespace Ixdaza.Gantt.Dialogs
{
    /// <summary>
    /// Edits a resource: role, hourly cost, capacity, calendar and how it combines with task
    /// calendars, skills and description.
    /// </summary>
    public class ResourceEditDialog : EditFormBase
    {
        private readonly TextBox txtRole = new TextBox();
        private readonly NumericUpDown numCost = new NumericUpDown();
        private readonly NumericUpDown numMaxUnits = new NumericUpDown();
        private readonly ComboBox cboCalendar = new ComboBox();
        private readonly ComboBox cboCombination = new ComboBox();
        private readonly CheckedListBox lstSkills = new CheckedListBox();
        private readonly Button cmdAddSkill = new Button();
        private readonly TextBox txtDescription = new TextBox();

        public TabPage tabPageGeneral;
        public TabPage tpSkills;
        public TabPage tabPageProperties;
        public EditControls.ucProperties ucProperties1 = new EditControls.ucProperties();

        public ResourceEditDialog()
        {
            DialogKey = "ResourceEditDialog";
            Text = Properties.Resources.ResourceEditDialogTitle;
            ClientSize = new Size(460, 420);
            // The table returned by AddPage is expected to sit on the new page, so its Parent is
            // cast to keep that TabPage in the public field. The cast throws if the parent is any
            // other kind of control.
            TableLayoutPanel general = AddPage("tabPageGeneral", Properties.Resources.TabGeneral);
            tabPageGeneral = (TabPage)general.Parent;
            AddRow(general, Properties.Resources.LabelRole, txtRole);
            // Cost keeps two decimals and can be at most 100,000,000. No Minimum is set, so it
            // stays at the NumericUpDown default of 0. GetValues clamps the stored value into this
            // range.
            numCost.DecimalPlaces = 2;
            numCost.Maximum = 100000000;
            AddRow(general, Properties.Resources.LabelCostPerHour, numCost);
            // Max units is shown as a percentage from 1 to 100000, and 100 stands for one full
            // unit. GetValues multiplies by 100 and SaveValues divides by 100, so a stored 1.5
            // shows as 150.
            numMaxUnits.Minimum = 1;
            numMaxUnits.Maximum = 100000;
            numMaxUnits.Value = 100;
            AddRow(general, Properties.Resources.LabelMaxUnits, numMaxUnits);
            cboCalendar.DropDownStyle = ComboBoxStyle.DropDownList;
            AddRow(general, Properties.Resources.LabelCalendar, cboCalendar);
            cboCombination.DropDownStyle = ComboBoxStyle.DropDownList;
            AddRow(general, Properties.Resources.LabelCalendarCombination, cboCombination);
            // The combination list is filled from the enum type, so its SelectedValue is set from
            // the resource and read back as TaskCalendarCombinationModes in GetValues and
            // SaveValues.
            ComboBoxHelpers.FillComboEx(cboCombination, typeof(TaskCalendarCombinationModes));
            txtDescription.Multiline = true;
            txtDescription.Height = 60;
            txtDescription.ScrollBars = ScrollBars.Vertical;
            AddRow(general, Properties.Resources.LabelDescription, txtDescription);

            TableLayoutPanel skills = AddPage("tpSkills", Properties.Resources.TabSkills);
            tpSkills = (TabPage)skills.Parent;
            lstSkills.Dock = DockStyle.Fill;
            lstSkills.CheckOnClick = true;
            // The skill list takes cell 0,0 across both columns, and its 100 percent row gives it
            // the free height. The Add button row is added after it.
            skills.Controls.Add(lstSkills, 0, 0);
            skills.SetColumnSpan(lstSkills, 2);
            skills.RowStyles.Add(new RowStyle(SizeType.Percent, 100));
            skills.RowCount = 1;
            cmdAddSkill.Text = Properties.Resources.ButtonAddSkill;
            cmdAddSkill.AutoSize = true;
            cmdAddSkill.Click += cmdAddSkill_Click;
            AddRow(skills, "", cmdAddSkill);

            // The properties page is added straight to tabMain rather than through AddPage,
            // because it holds the docked ucProperties1 control instead of a label/value table.
            tabPageProperties = new TabPage(Properties.Resources.TabProperties);
            tabPageProperties.Name = "tabPageProperties";
            ucProperties1.Dock = DockStyle.Fill;
            tabPageProperties.Controls.Add(ucProperties1);
            tabMain.TabPages.Add(tabPageProperties);
        }

        /// <summary>
        /// This is null when m_Item is not a ResourceItem. GetValues, FillSkills and SaveValues
        /// then return early without touching any controls or data.
        /// </summary>
        private ResourceItem Resource
        {
            get { return m_Item as ResourceItem; }
        }

        protected override void GetValues()
        {
            base.GetValues();
            ResourceItem r = Resource;
            if (r == null) return;
            txtRole.Text = r.Role;
            // Setting NumericUpDown.Value outside Minimum..Maximum throws, so the stored cost is
            // clamped first. A negative cost shows as 0.
            numCost.Value = (decimal)Math.Max(0, Math.Min((double)numCost.Maximum, r.CostPerHour));
            // The fraction is scaled to a percentage and clamped to 1..100000. For example, 0.5
            // shows as 50, and a stored 0 shows as 1, which SaveValues would write back as 0.01.
            numMaxUnits.Value = (decimal)Math.Max(1, Math.Min((double)numMaxUnits.Maximum, r.MaxUnits * 100));
            txtDescription.Text = r.Description;
            // The calendar list is rebuilt on each fill. The first entry carries a null value for
            // the default calendar, and SaveValues turns it into a null CalendarKey through the
            // as-string cast.
            cboCalendar.Items.Clear();
            cboCalendar.Items.Add(new ComboPair(Properties.Resources.DefaultCalendarEntry, null));
            if (m_GanttControl != null)
            {
                foreach (Calendar c in m_GanttControl.CalendarList)
                {
                    // Default calendars are left out because the null first entry already stands
                    // for them. Every other calendar in the chart is offered, listed by its Key.
                    if (!c.IsDefaultCalendar) cboCalendar.Items.Add(new ComboPair(c.Text, c.Key));
                }
            }
            SelectComboValue(cboCalendar, r.CalendarKey);
            // This works only because FillComboEx filled the list from the same enum.
            cboCombination.SelectedValue = r.TaskCalendarCombinationMode;
            FillSkills();
        }

        /// <summary>
        /// Lists every skill in the chart once and checks the ones the resource already holds. Each
        /// entry carries its SkillItem so that SaveValues can rebuild r.Skills from the checked
        /// entries. The list is left empty when there is no chart or no resource.
        /// </summary>
        private void FillSkills()
        {
            ResourceItem r = Resource;
            lstSkills.Items.Clear();
            if (m_GanttControl == null || r == null) return;
            foreach (SkillItem s in m_GanttControl.Skills)
            {
                lstSkills.Items.Add(new ComboPair(s.Text, s), r.Skills.Contains(s));
            }
        }

        private void cmdAddSkill_Click(object sender, EventArgs e)
        {
            // Without a chart there is nowhere to look the new skill up, so the button does
            // nothing.
            if (m_GanttControl == null) return;
            using (AddSkillDialog dlg = new AddSkillDialog())
            {
                dlg.GanttControl = m_GanttControl;
                LayoutAddSkillDialog(dlg);
                // Both the dialog result and the dialog's own OKPressed flag must confirm before
                // anything is added.
                if (dlg.ShowDialog(this) == DialogResult.OK && dlg.OKPressed)
                {
                    // The typed text is looked up in the chart's skills. A match is listed with
                    // the chart's text and object; otherwise the entry carries a null object and
                    // is shown checked, but SaveValues skips it.
                    SkillItem added = m_GanttControl.Skills.FindItemByText(dlg.SkillText);
                    lstSkills.Items.Add(new ComboPair(added == null ? dlg.SkillText : added.Text, added), true);
                    SetModified();
                }
            }
        }

        /// <summary>
        /// The skill dialog's resources hold only its texts, so its table gets its columns, rows
        /// and size here.
        /// </summary>
        private static void LayoutAddSkillDialog(AddSkillDialog dlg)
        {
            foreach (Control c in dlg.Controls)
            {
                TableLayoutPanel table = c as TableLayoutPanel;
                // Only direct child tables that have no columns yet are laid out, so a table that
                // already has columns is left as it is.
                if (table == null || table.ColumnCount > 0) continue;
                // The first column stretches to the full width, and the next two size to their
                // content. Five rows are added, each sized to its content.
                table.ColumnCount = 3;
                table.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
                table.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
                table.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
                table.RowCount = 5;
                for (int i = 0; i < 5; i++) table.RowStyles.Add(new RowStyle(SizeType.AutoSize));
                table.Dock = DockStyle.Fill;
                table.Padding = new Padding(8);
            }
            dlg.lblSkill.AutoSize = true;
            dlg.txtSkill.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            dlg.StartPosition = FormStartPosition.CenterParent;
            dlg.ClientSize = new Size(320, 120);
        }

        protected override bool SaveValues(bool FinalSave)
        {
            // This override returns true whatever the base call returns, and the resource is left
            // unchanged when m_Item is not a ResourceItem.
            base.SaveValues(FinalSave);
            ResourceItem r = Resource;
            if (r == null) return true;
            r.Role = txtRole.Text;
            r.CostPerHour = (double)numCost.Value;
            // The percentage is turned back into a fraction, so 150 is saved as 1.5.
            r.MaxUnits = (double)numMaxUnits.Value / 100.0;
            r.Description = txtDescription.Text;
            // The old key is kept so that m_CalendarChanged is raised only when the key really
            // differs. String != compares text, and a change between null and a key also counts.
            string oldCalendar = r.CalendarKey;
            r.CalendarKey = ComboValue(cboCalendar) as string;
            // The mode is written only when the selection holds an enum value; otherwise the
            // resource keeps its old mode.
            if (cboCombination.SelectedValue is TaskCalendarCombinationModes) r.TaskCalendarCombinationMode = (TaskCalendarCombinationModes)cboCombination.SelectedValue;
            if (oldCalendar != r.CalendarKey) m_CalendarChanged = true;
            // Skills are rebuilt in list order from the checked entries that carry a SkillItem.
            // Unchecked entries, and typed skills the chart did not know, are dropped.
            r.Skills.Clear();
            for (int i = 0; i < lstSkills.Items.Count; i++)
            {
                ComboPair p = (ComboPair)lstSkills.Items[i];
                SkillItem s = p.Object as SkillItem;
                if (lstSkills.GetItemChecked(i) && s != null) r.Skills.Add(s);
            }
            return true;
        }
    }

    /// <summary>
    /// Edits a group (given none, makes a new one): its name and description; shows its span and number of children.
    /// </summary>
    public class GroupEditDialog : EditFormBase
    {
        private readonly TextBox txtDescription = new TextBox();
        private readonly Label lblSpan = new Label();
        private readonly Label lblChildren = new Label();

        public TabPage tabPageGeneral;
        public TabPage tabPageChildItems;
        public TabPage tabPageProperties;
        public EditControls.ucGroupChilds ucGroupChilds1 = new EditControls.ucGroupChilds();
        public EditControls.ucProperties ucProperties1 = new EditControls.ucProperties();

        /// <summary>
        /// Besides the general page built through AddPage, this dialog adds the child-items and
        /// properties pages directly with their docked user controls.
        /// </summary>
        public GroupEditDialog()
        {
            DialogKey = "GroupEditDialog";
            Text = Properties.Resources.GroupEditDialogTitle;
            ClientSize = new Size(420, 300);
            TableLayoutPanel general = AddPage("tabPageGeneral", Properties.Resources.TabGeneral);
            tabPageGeneral = (TabPage)general.Parent;
            lblSpan.AutoSize = true;
            lblChildren.AutoSize = true;
            AddRow(general, Properties.Resources.LabelDates, lblSpan);
            AddRow(general, Properties.Resources.LabelChildren, lblChildren);
            txtDescription.Multiline = true;
            txtDescription.Height = 90;
            txtDescription.ScrollBars = ScrollBars.Vertical;
            AddRow(general, Properties.Resources.LabelDescription, txtDescription);

            tabPageChildItems = new TabPage(Properties.Resources.TabChildItems);
            tabPageChildItems.Name = "tabPageChildItems";
            ucGroupChilds1.Dock = DockStyle.Fill;
            tabPageChildItems.Controls.Add(ucGroupChilds1);
            tabMain.TabPages.Add(tabPageChildItems);
            tabPageProperties = new TabPage(Properties.Resources.TabProperties);
            tabPageProperties.Name = "tabPageProperties";
            ucProperties1.Dock = DockStyle.Fill;
            tabPageProperties.Controls.Add(ucProperties1);
            tabMain.TabPages.Add(tabPageProperties);
        }

        protected override void GetValues()
        {
            // A new group joins the chart when the values are saved.
            if (m_Item == null && m_GanttControl != null) m_Item = new GroupItem(m_GanttControl.Granularity);
            // m_Item is set before base.GetValues runs, so the base call sees the new group too.
            base.GetValues();
            GroupItem g = m_Item as GroupItem;
            if (g == null) return;
            txtDescription.Text = g.Description;
            // The date span and child count are shown as read-only labels and are never saved
            // back.
            lblSpan.Text = g.DateRangeForDisplay;
            lblChildren.Text = g.ChildCount.ToString();
        }

        protected override bool SaveValues(bool FinalSave)
        {
            GroupItem g = m_Item as GroupItem;
            // The group is added to the chart only if Groups does not already contain it, so a new
            // group joins once even if it is saved more than once. This happens before
            // base.SaveValues.
            if (g != null && m_GanttControl != null && !m_GanttControl.Groups.Contains(g)) m_GanttControl.AddGroup(g);
            base.SaveValues(FinalSave);
            // The description is written through m_Item, so it is saved whenever any item is set,
            // not only a GroupItem.
            if (m_Item != null) m_Item.Description = txtDescription.Text;
            return true;
        }
    }

    /// <summary>
    /// Edits the project data: name, manager, company and description.
    /// </summary>
    public class ProjectSettingsDialog : EditFormBase
    {
        private readonly TextBox txtManager = new TextBox();
        private readonly TextBox txtCompany = new TextBox();
        private readonly TextBox txtDescription = new TextBox();

        public ProjectSettingsDialog()
        {
            DialogKey = "ProjectSettingsDialog";
            Text = Properties.Resources.ProjectSettingsDialogTitle;
            ClientSize = new Size(420, 300);
            TableLayoutPanel general = AddPage("tabPageGeneral", Properties.Resources.TabGeneral);
            AddRow(general, Properties.Resources.LabelManager, txtManager);
            AddRow(general, Properties.Resources.LabelCompany, txtCompany);
            txtDescription.Multiline = true;
            txtDescription.Height = 90;
            txtDescription.ScrollBars = ScrollBars.Vertical;
            AddRow(general, Properties.Resources.LabelDescription, txtDescription);
        }

        protected override void GetValues()
        {
            base.GetValues();
            // Only a clsProject item is read; any other m_Item leaves the three boxes as they are.
            clsProject p = m_Item as clsProject;
            if (p == null) return;
            txtManager.Text = p.Manager;
            txtCompany.Text = p.Company;
            txtDescription.Text = p.Description;
        }

        protected override bool SaveValues(bool FinalSave)
        {
            base.SaveValues(FinalSave);
            clsProject p = m_Item as clsProject;
            // Only a clsProject item is written, and the method reports success either way.
            if (p == null) return true;
            p.Manager = txtManager.Text;
            p.Company = txtCompany.Text;
            p.Description = txtDescription.Text;
            return true;
        }
    }
}
