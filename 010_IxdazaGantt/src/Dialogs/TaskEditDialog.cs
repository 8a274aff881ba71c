/*
 * Edits a task through seven tab pages built in code. Page captions come from the dialog's own
 * resources, and the other texts come from Properties.Resources. GetValues copies the task into
 * the controls and into two private working lists of dependency and resource rows, with m_Filling
 * set so that the date handler does not recompute meanwhile. The Add and Remove buttons change
 * only these lists and redraw the list views through RefreshLists. CheckValues validates the typed
 * text, and SaveValues writes the fields, date rules and rebuilt lists back, then sets the dates
 * or duration between BeginEdit and EndEdit.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Ixdaza.Gantt.Calendars;
using Ixdaza.Gantt.Dialogs.Controls;

namespace Ixdaza.Gantt.Dialogs
{
    /// <summary>
    /// Edits a task: dates, duration and type, progress and state, calendar, description,
    /// dependencies, resource assignments and date constraints. Dependencies and assignments
    /// are edited on working lists and written back on OK.
    /// </summary>
    public class TaskEditDialog : EditFormBase
    {
        /// <summary>
        /// Holds one predecessor in the working list. cmdDepAdd updates the row with the same
        /// TaskKey instead of adding a second one. Delay is counted in DelayType units, and new
        /// rows get FullWorkingDays.
        /// </summary>
        private class DependencyRow
        {
            public string TaskKey;
            public string TaskText;
            public TaskRelationTypes Type;
            public TaskRelationModes Mode;
            public double Delay;
            public TaskItem.DurationTypes DelayType;
        }

        /// <summary>
        /// Holds one assigned resource. Unit is a fraction, so 1.0 is shown as 100% and 0.5 as 50%.
        /// </summary>
        private class ResourceRow
        {
            public string ResourceKey;
            public string ResourceText;
            public double Unit;
        }

        public TabPage tabPageTask;
        public TabPage tabPageConstraints;
        public TabPage tabPageResources;
        public TabPage tabPageDependencies;
        public TabPage tabPageWork;
        public TabPage tabPageFormat;
        public TabPage tabPageProperties;

        public Label lblStartDate = new Label();
        public DateTimePicker txtStartDate = new DateTimePicker();
        public Label lblEndDate = new Label();
        public DateTimePicker txtEndDate = new DateTimePicker();
        public Label lblTaskType = new Label();
        public ComboBox cboTaskType = new ComboBox();
        public CheckBox chkIsMileStone = new CheckBox();
        public CheckBox chkASAP = new CheckBox();
        public Label lblDuration = new Label();
        public TextBox txtDuration = new TextBox();
        public Label lblDurationType = new Label();
        public ComboBox cboDurationType = new ComboBox();
        public Label lblPercentDone = new Label();
        public TextBox txtPercentDone = new TextBox();
        public Label lblPercent = new Label();
        public CheckBox chkEstimated = new CheckBox();
        public Label lblStatus = new Label();
        public ComboBox cboStatus = new ComboBox();
        public Label lblPriority = new Label();
        public ComboBox cboPriority = new ComboBox();
        public Label lblCalendar = new Label();
        public ComboBox cboCalendar = new ComboBox();
        public Label lblProjectCalendarCombinationMode = new Label();
        public ComboBox cboProjectCalendarCombinationMode = new ComboBox();
        public Label lblDescription = new Label();
        public TextBox txtDescription = new TextBox();

        public Label lblStartDateRule = new Label();
        public ComboBox cboStartDateRule = new ComboBox();
        public DateTimePicker dtpStartDateRule = new DateTimePicker();
        public Label lblEndDateRule = new Label();
        public ComboBox cboEndDateRule = new ComboBox();
        public DateTimePicker dtpEndDateRule = new DateTimePicker();

        public Label lblWork = new Label();
        public TextBox txtWork = new TextBox();
        public Label lblUnits = new Label();

        public EditControls.ucBarFormatStyle ucBarFormatStyle1 = new EditControls.ucBarFormatStyle();
        public EditControls.ucProperties ucProperties1 = new EditControls.ucProperties();

        private readonly ListView lvDependencies = new ListView();
        private readonly ComboBox cboDepTask = new ComboBox();
        private readonly ComboBox cboDepType = new ComboBox();
        private readonly ComboBox cboDepMode = new ComboBox();
        private readonly TextBox txtDepDelay = new TextBox();
        private readonly Button cmdDepAdd = new Button();
        private readonly Button cmdDepRemove = new Button();

        private readonly ListView lvResources = new ListView();
        private readonly ComboBox cboResource = new ComboBox();
        private readonly NumericUpDown numUnit = new NumericUpDown();
        private readonly Button cmdResAdd = new Button();
        private readonly Button cmdResRemove = new Button();

        private readonly List<DependencyRow> m_Dependencies = new List<DependencyRow>();
        private readonly List<ResourceRow> m_Resources = new List<ResourceRow>();
        /// <summary>
        /// This is true while GetValues or Dates_Changed write into controls. Dates_Changed returns
        /// at once while it is set, so loading the pickers does not overwrite the loaded duration
        /// text.
        /// </summary>
        private bool m_Filling;

        public TaskEditDialog()
        {
            DialogKey = "TaskEditDialog";
            // Page captions and the title come from the resources of the TaskEditDialog type under
            // keys such as "tabPageTask.Text". A missing key gives a null text.
            ComponentResourceManager resources = new ComponentResourceManager(typeof(TaskEditDialog));
            Text = resources.GetString("$this.Text");
            ClientSize = new Size(600, 480);

            // task page: a four-column table (label, value, label, value)
            tabPageTask = NewPage("tabPageTask", resources.GetString("tabPageTask.Text"));
            // The four columns are label, value, label, value, and the two value columns share the
            // free width at 50 percent each.
            TableLayoutPanel task = new TableLayoutPanel();
            task.Dock = DockStyle.Fill;
            task.ColumnCount = 4;
            task.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            task.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50));
            task.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            task.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50));
            task.AutoScroll = true;
            tabPageTask.Controls.Add(task);
            TaskRow(task, 0, lblStartDate, Properties.Resources.LabelStartDate, txtStartDate, lblEndDate, Properties.Resources.LabelEndDate, txtEndDate);
            chkIsMileStone.Text = Properties.Resources.LabelMilestone;
            chkASAP.Text = Properties.Resources.LabelASAP;
            TaskRow(task, 1, lblTaskType, Properties.Resources.LabelTaskType, cboTaskType, null, null, chkIsMileStone);
            // TaskRow placed the milestone box in column 3. It is moved to column 2 so that ASAP
            // can take column 3, which leaves row 1 as label, type list, milestone, ASAP.
            task.Controls.Add(chkASAP, 3, 1);
            task.Controls.Remove(chkIsMileStone);
            task.Controls.Add(chkIsMileStone, 2, 1);
            TaskRow(task, 2, lblDuration, Properties.Resources.LabelDuration, txtDuration, lblDurationType, Properties.Resources.LabelDurationType, cboDurationType);
            lblPercent.Text = "%";
            lblPercent.AutoSize = true;
            chkEstimated.Text = Properties.Resources.LabelEstimated;
            TaskRow(task, 3, lblPercentDone, Properties.Resources.LabelPercentDone, txtPercentDone, null, null, chkEstimated);
            // The Estimated box is moved the same way, so the "%" label sits right after the
            // percent box in column 2 and Estimated stays in column 3.
            task.Controls.Remove(chkEstimated);
            task.Controls.Add(lblPercent, 2, 3);
            task.Controls.Add(chkEstimated, 3, 3);
            TaskRow(task, 4, lblStatus, Properties.Resources.LabelStatus, cboStatus, lblPriority, Properties.Resources.LabelPriority, cboPriority);
            TaskRow(task, 5, lblCalendar, Properties.Resources.LabelCalendar, cboCalendar, lblProjectCalendarCombinationMode, Properties.Resources.LabelProjectCalendarCombination, cboProjectCalendarCombinationMode);
            txtDescription.Multiline = true;
            txtDescription.ScrollBars = ScrollBars.Vertical;
            txtDescription.Height = 70;
            TaskRow(task, 6, lblDescription, Properties.Resources.LabelDescription, txtDescription, null, null, null);
            // The description box spans columns 1 to 3, using the full width to the right of its
            // label.
            task.SetColumnSpan(txtDescription, 3);

            // constraints page
            tabPageConstraints = NewPage("tabPageConstraints", resources.GetString("tabPageConstraints.Text"));
            // Three columns are used: an auto-sized label, then the rule list and its date picker
            // at 50 percent each.
            TableLayoutPanel constraints = PageTable(tabPageConstraints, 3);
            RuleRow(constraints, 0, lblStartDateRule, Properties.Resources.LabelStartDateRule, cboStartDateRule, dtpStartDateRule);
            RuleRow(constraints, 1, lblEndDateRule, Properties.Resources.LabelEndDateRule, cboEndDateRule, dtpEndDateRule);

            // resources page
            tabPageResources = NewPage("tabPageResources", resources.GetString("tabPageResources.Text"));
            TableLayoutPanel res = PageTable(tabPageResources, 2);
            SetupListView(lvResources, Properties.Resources.ColumnResource, Properties.Resources.ColumnUnits);
            // The list view fills cell 0,0 across both columns in a 100 percent row, and the pick
            // rows and buttons are appended below it.
            res.Controls.Add(lvResources, 0, 0);
            res.SetColumnSpan(lvResources, 2);
            res.RowStyles.Add(new RowStyle(SizeType.Percent, 100));
            res.RowCount = 1;
            AddRow(res, Properties.Resources.ColumnResource, cboResource);
            // Units are entered as a percentage from 0 to 10000, and the default of 100 is one
            // full unit. cmdResAdd divides by 100.
            numUnit.Minimum = 0;
            numUnit.Maximum = 10000;
            numUnit.Value = 100;
            AddRow(res, Properties.Resources.ColumnUnits, numUnit);
            AddRow(res, "", ButtonRow(cmdResAdd, cmdResRemove));
            cmdResAdd.Click += cmdResAdd_Click;
            cmdResRemove.Click += cmdResRemove_Click;

            // dependencies page
            tabPageDependencies = NewPage("tabPageDependencies", resources.GetString("tabPageDependencies.Text"));
            TableLayoutPanel deps = PageTable(tabPageDependencies, 2);
            SetupListView(lvDependencies, Properties.Resources.ColumnTask, Properties.Resources.ColumnRelationType, Properties.Resources.ColumnRelationMode, Properties.Resources.ColumnDelay);
            deps.Controls.Add(lvDependencies, 0, 0);
            deps.SetColumnSpan(lvDependencies, 2);
            deps.RowStyles.Add(new RowStyle(SizeType.Percent, 100));
            deps.RowCount = 1;
            AddRow(deps, Properties.Resources.ColumnTask, cboDepTask);
            AddRow(deps, Properties.Resources.ColumnRelationType, cboDepType);
            AddRow(deps, Properties.Resources.ColumnRelationMode, cboDepMode);
            AddRow(deps, Properties.Resources.ColumnDelay, txtDepDelay);
            AddRow(deps, "", ButtonRow(cmdDepAdd, cmdDepRemove));
            cmdDepAdd.Click += cmdDepAdd_Click;
            cmdDepRemove.Click += cmdDepRemove_Click;

            // work page
            tabPageWork = NewPage("tabPageWork", resources.GetString("tabPageWork.Text"));
            TableLayoutPanel work = PageTable(tabPageWork, 2);
            lblWork.Text = Properties.Resources.LabelWork;
            lblWork.AutoSize = true;
            work.Controls.Add(lblWork, 0, 0);
            txtWork.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            work.Controls.Add(txtWork, 1, 0);
            lblUnits.AutoSize = true;
            // The assigned-units text sits under the work box in column 1, with no label of its
            // own.
            work.Controls.Add(lblUnits, 1, 1);

            // format and properties pages
            tabPageFormat = NewPage("tabPageFormat", resources.GetString("tabPageFormat.Text"));
            ucBarFormatStyle1.Dock = DockStyle.Fill;
            tabPageFormat.Controls.Add(ucBarFormatStyle1);
            tabPageProperties = NewPage("tabPageProperties", resources.GetString("tabPageProperties.Text"));
            ucProperties1.Dock = DockStyle.Fill;
            tabPageProperties.Controls.Add(ucProperties1);

            // Every list is made drop-down-only, so a selection can only be one of the listed
            // values.
            foreach (ComboBox c in new ComboBox[] { cboTaskType, cboDurationType, cboStatus, cboPriority, cboCalendar, cboProjectCalendarCombinationMode, cboStartDateRule, cboEndDateRule, cboDepTask, cboDepType, cboDepMode, cboResource })
            {
                c.DropDownStyle = ComboBoxStyle.DropDownList;
            }
            // The type list order is fixed: static, fixed units, fixed work, fixed duration.
            FillCombo(cboTaskType,
                new ComboPair(Properties.Resources.TaskTypeStatic, TaskItem.TaskTypes.StaticTask),
                new ComboPair(Properties.Resources.TaskTypeFixedUnits, TaskItem.TaskTypes.FixedUnits),
                new ComboPair(Properties.Resources.TaskTypeFixedWork, TaskItem.TaskTypes.FixedWork),
                new ComboPair(Properties.Resources.TaskTypeFixedDuration, TaskItem.TaskTypes.FixedDuration));
            FillCombo(cboDurationType,
                new ComboPair(Properties.Resources.DurationTypeWorkingDays, TaskItem.DurationTypes.FullWorkingDays),
                new ComboPair(Properties.Resources.DurationTypeWorkingHours, TaskItem.DurationTypes.TotalWorkingHours),
                new ComboPair(Properties.Resources.DurationTypeElapsed, TaskItem.DurationTypes.ElapsedDays));
            // The captions and enum values are paired here one by one, and the selection is saved
            // as the enum value and not as its caption.
            FillCombo(cboProjectCalendarCombinationMode,
                new ComboPair(Properties.Resources.CombinationTaskCalendar, TaskCalendarCombinationModes.UseTaskCalendar),
                new ComboPair(Properties.Resources.CombinationProjectCalendar, TaskCalendarCombinationModes.UseResourceCalendar),
                new ComboPair(Properties.Resources.CombinationBoth, TaskCalendarCombinationModes.Intersection),
                new ComboPair(Properties.Resources.CombinationEither, TaskCalendarCombinationModes.Union));
            // The same four rule pairs fill both the start and end rule lists.
            ComboPair[] rules = new ComboPair[]
            {
                new ComboPair(Properties.Resources.RuleNone, TaskItem.DateRules.None),
                new ComboPair(Properties.Resources.RuleNotEarlierThan, TaskItem.DateRules.NotEarlierThan),
                new ComboPair(Properties.Resources.RuleNotLaterThan, TaskItem.DateRules.NotLaterThan),
                new ComboPair(Properties.Resources.RuleMustBeOn, TaskItem.DateRules.MustBeOn)
            };
            FillCombo(cboStartDateRule, rules);
            FillCombo(cboEndDateRule, rules);
            // Changing a rule re-runs EnableControls, which enables a rule's date picker only when
            // the rule is not None.
            cboStartDateRule.SelectedIndexChanged += (s, e) => EnableControls();
            cboEndDateRule.SelectedIndexChanged += (s, e) => EnableControls();
            FillCombo(cboDepType,
                new ComboPair(Properties.Resources.RelationEndStart, TaskRelationTypes.EndStart),
                new ComboPair(Properties.Resources.RelationStartStart, TaskRelationTypes.StartStart),
                new ComboPair(Properties.Resources.RelationEndEnd, TaskRelationTypes.EndEnd),
                new ComboPair(Properties.Resources.RelationStartEnd, TaskRelationTypes.StartEnd));
            ComboBoxHelpers.FillComboEx(cboStatus, typeof(TaskItem.TaskStates));
            ComboBoxHelpers.FillComboEx(cboPriority, typeof(TaskItem.TaskPriorities));
            ComboBoxHelpers.FillComboEx(cboDepMode, typeof(TaskRelationModes));
            // New dependencies default to the Hard mode until another mode is chosen.
            cboDepMode.SelectedValue = TaskRelationModes.Hard;

            // Moving either date recomputes the duration text, as long as the dialog is not
            // loading and the task is not a milestone.
            txtStartDate.ValueChanged += Dates_Changed;
            txtEndDate.ValueChanged += Dates_Changed;
            chkIsMileStone.CheckedChanged += (s, e) => EnableControls();
        }

        /// <summary>
        /// Pages join tabMain in call order, so the tab order follows the order of the NewPage
        /// calls in the constructor.
        /// </summary>
        private TabPage NewPage(string name, string text)
        {
            TabPage page = new TabPage(text);
            page.Name = name;
            page.Padding = new Padding(6);
            page.UseVisualStyleBackColor = true;
            tabMain.TabPages.Add(page);
            return page;
        }

        /// <summary>
        /// The first column sizes to its labels, and the remaining columns split 100 percent
        /// evenly: with 2 columns the value column gets 100, and with 3 columns each of the two
        /// gets 50.
        /// </summary>
        private static TableLayoutPanel PageTable(TabPage page, int columns)
        {
            TableLayoutPanel table = new TableLayoutPanel();
            table.Dock = DockStyle.Fill;
            table.ColumnCount = columns;
            table.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            for (int i = 1; i < columns; i++) table.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f / (columns - 1)));
            table.AutoScroll = true;
            page.Controls.Add(table);
            return table;
        }

        /// <summary>
        /// Rows are expected to be added in order 0, 1, 2 and so on, because each call appends one
        /// auto-size row style and RowCount only grows to row + 1. A null second label or control
        /// leaves column 2 or 3 empty.
        /// </summary>
        private static void TaskRow(TableLayoutPanel table, int row, Label label1, string text1, Control control1, Label label2, string text2, Control control2)
        {
            table.RowCount = Math.Max(table.RowCount, row + 1);
            table.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            label1.Text = text1;
            label1.AutoSize = true;
            label1.Anchor = AnchorStyles.Left;
            control1.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            table.Controls.Add(label1, 0, row);
            table.Controls.Add(control1, 1, row);
            if (label2 != null)
            {
                label2.Text = text2;
                label2.AutoSize = true;
                label2.Anchor = AnchorStyles.Left;
                table.Controls.Add(label2, 2, row);
            }
            if (control2 != null)
            {
                control2.Anchor = AnchorStyles.Left | AnchorStyles.Right;
                table.Controls.Add(control2, 3, row);
            }
        }

        /// <summary>
        /// Places the label, rule list and date picker in columns 0, 1 and 2 of the given row, with
        /// the list and picker stretched across their cells.
        /// </summary>
        private static void RuleRow(TableLayoutPanel table, int row, Label label, string text, ComboBox rule, DateTimePicker date)
        {
            table.RowCount = Math.Max(table.RowCount, row + 1);
            table.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            label.Text = text;
            label.AutoSize = true;
            label.Anchor = AnchorStyles.Left;
            rule.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            date.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            table.Controls.Add(label, 0, row);
            table.Controls.Add(rule, 1, row);
            table.Controls.Add(date, 2, row);
        }

        /// <summary>
        /// Uses single selection because the Remove handlers act only on SelectedItems[0]. Each
        /// column starts 110 pixels wide.
        /// </summary>
        private static void SetupListView(ListView lv, params string[] columns)
        {
            lv.View = View.Details;
            lv.FullRowSelect = true;
            lv.HideSelection = false;
            lv.MultiSelect = false;
            lv.Dock = DockStyle.Fill;
            foreach (string c in columns) lv.Columns.Add(c, 110);
        }

        /// <summary>
        /// Sets the Add and Remove captions and returns both buttons in an auto-sized flow panel.
        /// </summary>
        private static FlowLayoutPanel ButtonRow(Button add, Button remove)
        {
            add.Text = Properties.Resources.ButtonAdd;
            remove.Text = Properties.Resources.ButtonRemove;
            FlowLayoutPanel panel = new FlowLayoutPanel();
            panel.AutoSize = true;
            panel.Controls.Add(add);
            panel.Controls.Add(remove);
            return panel;
        }

        /// <summary>
        /// This is null when m_Item is not a TaskItem. GetValues, Dates_Changed and SaveValues then
        /// return early.
        /// </summary>
        private TaskItem Task
        {
            get { return m_Item as TaskItem; }
        }

        /// <summary>
        /// Builds the format from the current culture's short date pattern, and appends the short
        /// time pattern when withTime is true.
        /// </summary>
        private static void SetPickerFormat(DateTimePicker picker, bool withTime)
        {
            System.Globalization.DateTimeFormatInfo dtf = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat;
            picker.Format = DateTimePickerFormat.Custom;
            picker.CustomFormat = withTime ? dtf.ShortDatePattern + " " + dtf.ShortTimePattern : dtf.ShortDatePattern;
        }

        /// <summary>
        /// Setting DateTimePicker.Value outside MinimumDateTime..MaximumDateTime throws. The rule
        /// dates use DateTime.MinValue and DateTime.MaxValue for "no limit", so every value is
        /// clamped before it is shown.
        /// </summary>
        private static DateTime ClampPicker(DateTime d)
        {
            if (d < DateTimePicker.MinimumDateTime) return DateTimePicker.MinimumDateTime;
            if (d > DateTimePicker.MaximumDateTime) return DateTimePicker.MaximumDateTime;
            return d;
        }

        /// <summary>
        /// Only TotalWorkingHours is formatted as hours. Every other type, ElapsedDays included, is
        /// formatted as FullWorkingDays.
        /// </summary>
        private static string DurationText(TimeSpan d, TaskItem.DurationTypes type)
        {
            return Helpers.TimeSpan2String(d, type == TaskItem.DurationTypes.TotalWorkingHours ? TaskItem.DurationTypes.TotalWorkingHours : TaskItem.DurationTypes.FullWorkingDays);
        }

        protected override void GetValues()
        {
            base.GetValues();
            TaskItem t = Task;
            if (t == null) return;
            m_Filling = true;
            // Times are shown in all four pickers unless the task works at day granularity.
            bool withTime = t.Granularity != Granularities.Day;
            foreach (DateTimePicker p in new DateTimePicker[] { txtStartDate, txtEndDate, dtpStartDateRule, dtpEndDateRule })
            {
                SetPickerFormat(p, withTime);
            }
            txtStartDate.Value = ClampPicker(t.StartDate);
            txtEndDate.Value = ClampPicker(t.EndDate);
            txtDuration.Text = DurationText(t.Duration, t.DurationType);
            SelectComboValue(cboDurationType, t.DurationType);
            SelectComboValue(cboTaskType, t.TaskType);
            chkIsMileStone.Checked = t.IsMilestone;
            // PercentDone is a fraction, so 0.456 shows as 46 in the current culture.
            txtPercentDone.Text = Math.Round(t.PercentDone * 100).ToString(System.Globalization.CultureInfo.CurrentCulture);
            cboStatus.SelectedValue = t.Status;
            cboPriority.SelectedValue = t.Priority;
            chkASAP.Checked = t.ASAP;
            chkEstimated.Checked = t.Estimated;
            txtDescription.Text = t.Description;
            SelectComboValue(cboProjectCalendarCombinationMode, t.ProjectCalendarCombinationMode);

            // Only task calendars are offered: resource calendars and default ones are skipped,
            // and the null first entry stands for the default.
            cboCalendar.Items.Clear();
            cboCalendar.Items.Add(new ComboPair(Properties.Resources.DefaultCalendarEntry, null));
            if (m_GanttControl != null)
            {
                foreach (Calendar c in m_GanttControl.CalendarList)
                {
                    if (!c.IsResourceCalendar && !c.IsDefaultCalendar) cboCalendar.Items.Add(new ComboPair(c.Text, c.Key));
                }
            }
            SelectComboValue(cboCalendar, t.CalendarKey);

            SelectComboValue(cboStartDateRule, t.StartDateRule);
            SelectComboValue(cboEndDateRule, t.EndDateRule);
            // The start-rule picker shows the earliest start if one is set, else the latest start,
            // else the task's own start. MinValue and MaxValue mean "not set", as ApplyRule writes
            // them.
            dtpStartDateRule.Value = ClampPicker(t.EarliestStartDate != DateTime.MinValue ? t.EarliestStartDate : (t.LatestStartDate != DateTime.MaxValue ? t.LatestStartDate : t.StartDate));
            // The end-rule picker prefers the latest end, then the earliest end, then the task's
            // end date.
            dtpEndDateRule.Value = ClampPicker(t.LatestEndDate != DateTime.MaxValue ? t.LatestEndDate : (t.EarliestEndDate != DateTime.MinValue ? t.EarliestEndDate : t.EndDate));

            txtWork.Text = Helpers.TimeSpan2String(t.Work, TaskItem.DurationTypes.TotalWorkingHours);
            // TotalUnits is a fraction, so 1.5 is formatted as "150" in the units text.
            lblUnits.Text = string.Format(Properties.Resources.LabelUnitsAssigned, (t.TotalUnits * 100).ToString("0.##"));

            // The working lists are copies, so the task is untouched until SaveValues. The shown
            // text falls back to the key when the related task or resource is null.
            m_Dependencies.Clear();
            foreach (TaskRelation rel in t.Dependencies)
            {
                TaskItem pred = rel.Task;
                m_Dependencies.Add(new DependencyRow { TaskKey = rel.TaskKey, TaskText = pred == null ? rel.TaskKey : pred.Text, Type = rel.TaskRelationType, Mode = rel.TaskRelationMode, Delay = rel.DelayDays, DelayType = rel.DelayDurationType });
            }
            m_Resources.Clear();
            foreach (ResourceRelation rel in t.Resources)
            {
                ResourceItem r = rel.Resource;
                m_Resources.Add(new ResourceRow { ResourceKey = rel.ResourceKey, ResourceText = r == null ? rel.ResourceKey : r.Text, Unit = rel.Unit });
            }
            cboDepTask.Items.Clear();
            cboResource.Items.Clear();
            if (m_GanttControl != null)
            {
                foreach (TaskItem other in m_GanttControl.Tasks)
                {
                    // The task itself is left out of the predecessor list, so it cannot be made to
                    // depend on itself from here.
                    if (other.Key != t.Key) cboDepTask.Items.Add(new ComboPair(other.Text, other.Key));
                }
                foreach (ResourceItem r in m_GanttControl.Resources)
                {
                    cboResource.Items.Add(new ComboPair(r.Text, r.Key));
                }
            }
            // The add fields are reset to the first entries, with a zero delay, each time the
            // dialog loads.
            if (cboDepTask.Items.Count > 0) cboDepTask.SelectedIndex = 0;
            if (cboResource.Items.Count > 0) cboResource.SelectedIndex = 0;
            cboDepType.SelectedIndex = 0;
            txtDepDelay.Text = "0";
            RefreshLists();
            // m_Filling is cleared before EnableControls so that later date edits recompute the
            // duration.
            m_Filling = false;
            EnableControls();
        }

        /// <summary>
        /// Rebuilds both list views from the working lists. Each item's Tag holds its row, so
        /// Remove can drop that exact object.
        /// </summary>
        private void RefreshLists()
        {
            lvDependencies.Items.Clear();
            foreach (DependencyRow d in m_Dependencies)
            {
                ListViewItem lvi = new ListViewItem(d.TaskText);
                lvi.SubItems.Add(RelationTypeText(d.Type));
                lvi.SubItems.Add(d.Mode == TaskRelationModes.Hard ? Properties.Resources.RelationModeHard : Properties.Resources.RelationModeSoft);
                lvi.SubItems.Add(d.Delay.ToString("0.##"));
                lvi.Tag = d;
                lvDependencies.Items.Add(lvi);
            }
            lvResources.Items.Clear();
            foreach (ResourceRow r in m_Resources)
            {
                ListViewItem lvi = new ListViewItem(r.ResourceText);
                // The stored fraction is shown as a percentage, so 0.5 appears as "50%".
                lvi.SubItems.Add((r.Unit * 100).ToString("0.##") + "%");
                lvi.Tag = r;
                lvResources.Items.Add(lvi);
            }
        }

        private static string RelationTypeText(TaskRelationTypes type)
        {
            switch (type)
            {
                case TaskRelationTypes.StartStart: return Properties.Resources.RelationStartStart;
                case TaskRelationTypes.EndEnd: return Properties.Resources.RelationEndEnd;
                case TaskRelationTypes.StartEnd: return Properties.Resources.RelationStartEnd;
                // Any other value, EndStart included, shows as end-start.
                default: return Properties.Resources.RelationEndStart;
            }
        }

        private void Dates_Changed(object sender, EventArgs e)
        {
            if (m_Filling || chkIsMileStone.Checked) return;
            // The duration shown follows the dates, counted in the task's calendar.
            TaskItem t = Task;
            // When the end is before the start, the old duration text is kept; CheckValues reports
            // that case on OK.
            if (t == null || txtEndDate.Value < txtStartDate.Value) return;
            TaskItem.DurationTypes type = (TaskItem.DurationTypes)(ComboValue(cboDurationType) ?? t.DurationType);
            // A throwaway TaskItem with the chart, the chosen calendar and the chosen duration
            // type computes the span, so the edited task stays unchanged until it is saved.
            TaskItem probe = new TaskItem(t.Granularity);
            probe.GanttControl = m_GanttControl;
            probe.CalendarKey = ComboValue(cboCalendar) as string;
            probe.DurationType = type;
            TimeSpan d = probe.ComputeDuration(txtStartDate.Value, txtEndDate.Value);
            m_Filling = true;
            txtDuration.Text = DurationText(d, type);
            m_Filling = false;
        }

        protected override void EnableControls()
        {
            // A milestone has no separate end or length, so the end date and duration are
            // disabled.
            bool milestone = chkIsMileStone.Checked;
            txtEndDate.Enabled = !milestone;
            txtDuration.Enabled = !milestone;
            dtpStartDateRule.Enabled = cboStartDateRule.Enabled && !Equals(ComboValue(cboStartDateRule), TaskItem.DateRules.None);
            dtpEndDateRule.Enabled = cboEndDateRule.Enabled && !Equals(ComboValue(cboEndDateRule), TaskItem.DateRules.None);
            // The Remove buttons depend only on the lists having items; their handlers return when
            // nothing is selected.
            cmdDepRemove.Enabled = lvDependencies.Items.Count > 0;
            cmdResRemove.Enabled = lvResources.Items.Count > 0;
            // The Add buttons are enabled only when there is something to pick.
            cmdDepAdd.Enabled = cboDepTask.Items.Count > 0;
            cmdResAdd.Enabled = cboResource.Items.Count > 0;
        }

        private void cmdDepAdd_Click(object sender, EventArgs e)
        {
            ComboPair p = cboDepTask.SelectedItem as ComboPair;
            if (p == null) return;
            string key = (string)p.Object;
            double delay;
            // An empty delay counts as 0. Text that does not parse in the current culture shows an
            // error and changes nothing.
            if (!double.TryParse(txtDepDelay.Text.Trim().Length == 0 ? "0" : txtDepDelay.Text, out delay))
            {
                Helpers.ErrMsgBox(Properties.Resources.Message_InvalidNumber);
                return;
            }
            // Adding a predecessor that is already listed updates its row in place, so each task
            // key appears at most once.
            DependencyRow row = m_Dependencies.Find(d => d.TaskKey == key);
            if (row == null)
            {
                row = new DependencyRow { TaskKey = key, TaskText = p.StringValue, DelayType = TaskItem.DurationTypes.FullWorkingDays };
                m_Dependencies.Add(row);
            }
            row.Type = (TaskRelationTypes)ComboValue(cboDepType);
            // The mode falls back to Hard when the selection holds no TaskRelationModes value.
            row.Mode = cboDepMode.SelectedValue is TaskRelationModes ? (TaskRelationModes)cboDepMode.SelectedValue : TaskRelationModes.Hard;
            row.Delay = delay;
            SetModified();
            RefreshLists();
            EnableControls();
        }

        private void cmdDepRemove_Click(object sender, EventArgs e)
        {
            if (lvDependencies.SelectedItems.Count == 0) return;
            // The row is removed by reference through the Tag that RefreshLists set.
            m_Dependencies.Remove((DependencyRow)lvDependencies.SelectedItems[0].Tag);
            SetModified();
            RefreshLists();
            EnableControls();
        }

        private void cmdResAdd_Click(object sender, EventArgs e)
        {
            ComboPair p = cboResource.SelectedItem as ComboPair;
            if (p == null) return;
            string key = (string)p.Object;
            // As with dependencies, a resource already listed is updated rather than added twice.
            ResourceRow row = m_Resources.Find(r => r.ResourceKey == key);
            if (row == null)
            {
                row = new ResourceRow { ResourceKey = key, ResourceText = p.StringValue };
                m_Resources.Add(row);
            }
            // The percentage is turned into a fraction, so 150 becomes 1.5 units.
            row.Unit = (double)numUnit.Value / 100.0;
            SetModified();
            RefreshLists();
            EnableControls();
        }

        private void cmdResRemove_Click(object sender, EventArgs e)
        {
            if (lvResources.SelectedItems.Count == 0) return;
            m_Resources.Remove((ResourceRow)lvResources.SelectedItems[0].Tag);
            SetModified();
            RefreshLists();
            EnableControls();
        }

        /// <summary>
        /// The checks run in order, and the first one that fails shows its message and returns
        /// false. Milestones skip the date-order and duration checks, while empty percent and work
        /// boxes pass.
        /// </summary>
        protected override bool CheckValues()
        {
            if (!chkIsMileStone.Checked && txtEndDate.Value < txtStartDate.Value)
            {
                Helpers.ErrMsgBox(Properties.Resources.Message_EndBeforeStart);
                return false;
            }
            TimeSpan d;
            if (!chkIsMileStone.Checked && !Helpers.TryParseDuration(txtDuration.Text, out d))
            {
                Helpers.ErrMsgBox(Properties.Resources.Message_InvalidDuration);
                return false;
            }
            double p;
            // A trailing "%" is allowed, so "45 %" passes as 45.
            if (txtPercentDone.Text.Trim().Length > 0 && !double.TryParse(txtPercentDone.Text.Replace("%", "").Trim(), out p))
            {
                Helpers.ErrMsgBox(Properties.Resources.Message_InvalidNumber);
                return false;
            }
            if (txtWork.Text.Trim().Length > 0 && !Helpers.TryParseDuration(txtWork.Text, out d))
            {
                Helpers.ErrMsgBox(Properties.Resources.Message_InvalidDuration);
                return false;
            }
            return true;
        }

        protected override bool SaveValues(bool FinalSave)
        {
            // A failed base save stops here, before any field of the task is changed.
            if (!base.SaveValues(FinalSave)) return false;
            TaskItem t = Task;
            if (t == null) return true;
            t.Description = txtDescription.Text;
            // When nothing is selected, ComboValue is null and the task keeps its current type;
            // the same fallback guards the combination mode.
            t.TaskType = (TaskItem.TaskTypes)(ComboValue(cboTaskType) ?? t.TaskType);
            t.CalendarKey = ComboValue(cboCalendar) as string;
            t.ProjectCalendarCombinationMode = (TaskCalendarCombinationModes)(ComboValue(cboProjectCalendarCombinationMode) ?? t.ProjectCalendarCombinationMode);
            if (cboStatus.SelectedValue is TaskItem.TaskStates) t.Status = (TaskItem.TaskStates)cboStatus.SelectedValue;
            if (cboPriority.SelectedValue is TaskItem.TaskPriorities) t.Priority = (TaskItem.TaskPriorities)cboPriority.SelectedValue;
            t.ASAP = chkASAP.Checked;
            t.Estimated = chkEstimated.Checked;
            double percent;
            // A percent that is empty or not a number leaves PercentDone as it was; 45 is saved as
            // 0.45.
            if (double.TryParse(txtPercentDone.Text.Replace("%", "").Trim(), out percent)) t.PercentDone = percent / 100.0;

            // Both rules are always written. A None rule resets that side to MinValue and
            // MaxValue.
            ApplyRule((TaskItem.DateRules)(ComboValue(cboStartDateRule) ?? TaskItem.DateRules.None), dtpStartDateRule.Value, true, t);
            ApplyRule((TaskItem.DateRules)(ComboValue(cboEndDateRule) ?? TaskItem.DateRules.None), dtpEndDateRule.Value, false, t);

            // Assignments are rebuilt from the working list, and keys the chart no longer finds
            // are dropped.
            t.Resources.Clear();
            foreach (ResourceRow r in m_Resources)
            {
                ResourceItem res = m_GanttControl == null ? null : m_GanttControl.Resources.FindItemByKey(r.ResourceKey);
                if (res != null) t.Resources.Add(res, r.Unit);
            }
            // Dependencies are rebuilt from the working rows, each as a new TaskRelation.
            t.Dependencies.Clear();
            foreach (DependencyRow d in m_Dependencies)
            {
                TaskRelation rel = new TaskRelation();
                rel.TaskKey = d.TaskKey;
                rel.TaskRelationType = d.Type;
                rel.TaskRelationMode = d.Mode;
                rel.DelayDays = d.Delay;
                rel.DelayDurationType = d.DelayType;
                t.Dependencies.Add(rel);
            }

            TaskItem.DurationTypes durationType = (TaskItem.DurationTypes)(ComboValue(cboDurationType) ?? t.DurationType);
            // The duration type and dates are set between BeginEdit and EndEdit, with the type
            // before the dates.
            t.BeginEdit();
            t.DurationType = durationType;
            t.StartDate = txtStartDate.Value;
            if (chkIsMileStone.Checked)
            {
                t.IsMilestone = true;
                t.EndEdit(true, GanttItem.TaskShiftModes.fromLeft, false);
            }
            else
            {
                t.IsMilestone = false;
                TimeSpan duration;
                TaskItem.DurationTypes parsedType = durationType;
                // When only the dates were changed, the box holds the text Dates_Changed computed
                // from them. A positive typed duration that differs from the dates' span by a
                // minute or more is therefore taken as an edit and wins over the end date.
                bool durationTyped = Helpers.TryParseDuration(txtDuration.Text, out duration, ref parsedType, false);
                TimeSpan fromDates = t.ComputeDuration(txtStartDate.Value, txtEndDate.Value);
                if (durationTyped && duration > TimeSpan.Zero && Math.Abs((duration - fromDates).TotalMinutes) >= 1)
                {
                    // A typed duration wins over the end date.
                    t.Duration = duration;
                    t.EndEdit(true, GanttItem.TaskShiftModes.fromLeft, false);
                }
                else
                {
                    t.EndDate = txtEndDate.Value;
                    t.EndEdit(false, GanttItem.TaskShiftModes.fromLeft, false);
                }
            }
            TimeSpan work;
            // Work is applied only to fixed-work tasks with a positive value. It is parsed again
            // with the hours type passed in, matching how GetValues wrote it, and assigned only
            // when it differs.
            if (t.TaskType == TaskItem.TaskTypes.FixedWork && Helpers.TryParseDuration(txtWork.Text, out work) && work > TimeSpan.Zero)
            {
                TaskItem.DurationTypes hours = TaskItem.DurationTypes.TotalWorkingHours;
                Helpers.TryParseDuration(txtWork.Text, out work, ref hours, false);
                if (work != t.Work) t.Work = work;
            }
            return true;
        }

        /// <summary>
        /// Writes a start or end rule with its date into the earliest/latest dates.
        /// </summary>
        private static void ApplyRule(TaskItem.DateRules rule, DateTime date, bool start, TaskItem t)
        {
            // MinValue and MaxValue mean no limit. For example, NotLaterThan on the end side gives
            // EarliestEndDate MinValue and LatestEndDate equal to the date, while MustBeOn sets
            // both to the date.
            DateTime earliest = DateTime.MinValue, latest = DateTime.MaxValue;
            switch (rule)
            {
                case TaskItem.DateRules.NotEarlierThan: earliest = date; break;
                case TaskItem.DateRules.NotLaterThan: latest = date; break;
                case TaskItem.DateRules.MustBeOn: earliest = date; latest = date; break;
            }
            if (start)
            {
                t.EarliestStartDate = earliest;
                t.LatestStartDate = latest;
            }
            else
            {
                t.EarliestEndDate = earliest;
                t.LatestEndDate = latest;
            }
        }
    }
}
