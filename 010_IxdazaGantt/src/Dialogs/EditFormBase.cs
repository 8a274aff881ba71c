using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Ixdaza.Gantt.Interfaces;
using Ixdaza.Gantt.Dialogs.Controls;

namespace Ixdaza.Gantt.Dialogs
{
    /// <summary>
    /// Base of the edit dialogs: a title line (the item's text), a tab control for the pages,
    /// and OK/Cancel. OK writes the values back as one undo step and lets the chart schedule
    /// and redraw; Cancel changes nothing.
    /// </summary>
    public class EditFormBase : Form
    {
        private static readonly Dictionary<string, Size> s_DialogSizes = new Dictionary<string, Size>();

        protected Gantt m_GanttControl;
        protected BaseItemText m_Item;
        protected bool m_CalendarChanged;
        private bool m_Modified;
        private bool m_Hooked;

        /// <summary>Set when the dialog was closed with OK and the values were saved.</summary>
        public bool OkPressed;

        /// <summary>Name under which the dialog's size is remembered.</summary>
        protected string DialogKey = "";

        public TabControl tabMain;
        public Label lblTitle;
        public TextBox txtTitle;
        protected Panel panelTitle;
        protected Panel panelButtons;
        public Button cmdOK;
        public Button cmdCancel;
        public Button cmdApplyChanges;

        public EditFormBase()
        {
            SuspendLayout();
            Font = SystemFonts.IconTitleFont;
            FormBorderStyle = FormBorderStyle.Sizable;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(460, 400);
            MinimumSize = new Size(360, 300);

            panelTitle = new Panel();
            panelTitle.Dock = DockStyle.Top;
            panelTitle.Height = 36;
            lblTitle = new Label();
            lblTitle.Text = Properties.Resources.LabelName;
            lblTitle.SetBounds(8, 10, 80, 18);
            txtTitle = new TextBox();
            txtTitle.SetBounds(92, 7, 356, 22);
            txtTitle.Anchor = AnchorStyles.Left | AnchorStyles.Top | AnchorStyles.Right;
            panelTitle.Controls.Add(lblTitle);
            panelTitle.Controls.Add(txtTitle);

            panelButtons = new Panel();
            panelButtons.Dock = DockStyle.Bottom;
            panelButtons.Height = 40;
            cmdOK = new Button();
            cmdOK.Text = Properties.Resources.ButtonOK;
            cmdOK.SetBounds(292, 7, 75, 26);
            cmdOK.Anchor = AnchorStyles.Right | AnchorStyles.Bottom;
            cmdOK.Click += cmdOK_Click;
            cmdCancel = new Button();
            cmdCancel.Text = Properties.Resources.ButtonCancel;
            cmdCancel.SetBounds(375, 7, 75, 26);
            cmdCancel.Anchor = AnchorStyles.Right | AnchorStyles.Bottom;
            cmdCancel.DialogResult = DialogResult.Cancel;
            cmdApplyChanges = new Button();
            cmdApplyChanges.Text = Properties.Resources.ButtonApply;
            cmdApplyChanges.SetBounds(209, 7, 75, 26);
            cmdApplyChanges.Anchor = AnchorStyles.Right | AnchorStyles.Bottom;
            cmdApplyChanges.Click += cmdApplyChanges_Click;
            panelButtons.Controls.Add(cmdApplyChanges);
            panelButtons.Controls.Add(cmdOK);
            panelButtons.Controls.Add(cmdCancel);

            tabMain = new TabControl();
            tabMain.Name = "tabMain";
            tabMain.Dock = DockStyle.Fill;

            Controls.Add(panelTitle);
            Controls.Add(panelButtons);
            Controls.Add(tabMain);
            tabMain.BringToFront();
            AcceptButton = cmdOK;
            CancelButton = cmdCancel;
            ResumeLayout(false);
        }

        [System.ComponentModel.Browsable(false)]
        public Gantt GanttControl
        {
            get { return m_GanttControl; }
        }

        [System.ComponentModel.Browsable(false)]
        public BaseItemText Item
        {
            get { return m_Item; }
        }

        /// <summary>
        /// Fills the dialog from the item of the chart.
        /// </summary>
        public void Edit(Gantt ganttControl, BaseItemText item)
        {
            m_GanttControl = ganttControl;
            m_Item = item;
            if (!m_Hooked)
            {
                HookModified(this);
                m_Hooked = true;
            }
            GetValues();
            ResetModified();
            bool editable = ganttControl == null || ganttControl.AllowEdit;
            cmdOK.Enabled = editable;
            cmdApplyChanges.Enabled = editable;
        }

        /// <summary>
        /// Fills the dialog from the chart alone (list dialogs).
        /// </summary>
        public void Edit(Gantt ganttControl)
        {
            Edit(ganttControl, null);
        }

        /// <summary>
        /// Fills the controls; the base shows the item's text.
        /// </summary>
        protected virtual void GetValues()
        {
            txtTitle.Text = m_Item == null ? "" : m_Item.Text;
            InitEditControls(this);
        }

        /// <summary>
        /// Fills every edit page (IItemEditControl) of the dialog from the item.
        /// </summary>
        private void InitEditControls(Control root)
        {
            foreach (Control c in root.Controls)
            {
                IItemEditControl ec = c as IItemEditControl;
                if (ec != null) ec.InitData(m_GanttControl, m_Item);
                else InitEditControls(c);
            }
        }

        /// <summary>
        /// Lets every edit page write its values; false when one refuses.
        /// </summary>
        private static bool SaveEditControls(Control root, bool FinalSave)
        {
            foreach (Control c in root.Controls)
            {
                IItemEditControl ec = c as IItemEditControl;
                if (ec != null)
                {
                    if (!ec.SaveValues(FinalSave)) return false;
                }
                else if (!SaveEditControls(c, FinalSave))
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Checks the entries before anything is saved; false keeps the dialog open.
        /// </summary>
        protected virtual bool CheckValues()
        {
            return true;
        }

        /// <summary>
        /// Writes the values back; false keeps the dialog open.
        /// </summary>
        protected virtual bool SaveValues(bool FinalSave)
        {
            if (m_Item != null) m_Item.Text = txtTitle.Text;
            return SaveEditControls(this, FinalSave);
        }

        /// <summary>
        /// Enables or disables controls to match the current entries.
        /// </summary>
        protected virtual void EnableControls()
        {
        }

        /// <summary>
        /// True when the user changed an entry (here or on an edit page).
        /// </summary>
        public virtual bool Modified
        {
            get { return m_Modified || EditControlsModified(this); }
        }

        public void SetModified()
        {
            m_Modified = true;
        }

        public virtual void ResetModified()
        {
            m_Modified = false;
            ResetEditControls(this);
        }

        private static bool EditControlsModified(Control root)
        {
            foreach (Control c in root.Controls)
            {
                IItemEditControl ec = c as IItemEditControl;
                if (ec != null && ec.Modified) return true;
                if (EditControlsModified(c)) return true;
            }
            return false;
        }

        private static void ResetEditControls(Control root)
        {
            foreach (Control c in root.Controls)
            {
                IItemEditControl ec = c as IItemEditControl;
                if (ec != null) ec.ResetModified();
                ResetEditControls(c);
            }
        }

        /// <summary>
        /// Any change of an input control marks the dialog modified and updates the enabled
        /// state of the controls.
        /// </summary>
        private void HookModified(Control root)
        {
            foreach (Control c in root.Controls)
            {
                if (c is IItemEditControl) continue;
                if (c is TextBox) c.TextChanged += Input_Changed;
                else if (c is CheckBox) ((CheckBox)c).CheckedChanged += Input_Changed;
                else if (c is ComboBox) ((ComboBox)c).SelectedIndexChanged += Input_Changed;
                else if (c is NumericUpDown) ((NumericUpDown)c).ValueChanged += Input_Changed;
                else if (c is DateTimePicker) ((DateTimePicker)c).ValueChanged += Input_Changed;
                else if (c is CheckedListBox) ((CheckedListBox)c).ItemCheck += Input_Changed;
                HookModified(c);
            }
        }

        private void Input_Changed(object sender, EventArgs e)
        {
            m_Modified = true;
            EnableControls();
        }

        private void cmdOK_Click(object sender, EventArgs e)
        {
            if (!ApplyChanges(true)) return;
            OkPressed = true;
            DialogResult = DialogResult.OK;
        }

        private void cmdApplyChanges_Click(object sender, EventArgs e)
        {
            if (!ApplyChanges(false)) return;
            // Applied changes count as confirmed even when the dialog is then cancelled.
            OkPressed = true;
            GetValues();
            ResetModified();
        }

        /// <summary>
        /// Checks and writes the values (one undo step), then lets the chart schedule and
        /// redraw. False when a value is refused.
        /// </summary>
        private bool ApplyChanges(bool FinalSave)
        {
            if (m_GanttControl != null && !m_GanttControl.AllowEdit) return false;
            if (!CheckValues()) return false;
            if (!Modified) return true;
            if (m_GanttControl != null) m_GanttControl.HistorySetUndoPoint();
            bool saved;
            if (m_GanttControl != null) m_GanttControl.SuspendItemLayout();
            try
            {
                saved = SaveValues(FinalSave);
                if (saved && m_GanttControl != null)
                {
                    if (m_CalendarChanged) m_GanttControl.RecalculateTasks();
                    m_GanttControl.AutoMoveItemsUpdate();
                    m_GanttControl.CalcParams();
                }
            }
            finally
            {
                if (m_GanttControl != null) m_GanttControl.ResumeItemLayout();
            }
            if (!saved) return false;
            if (m_GanttControl != null)
            {
                if (m_GanttControl.ViewMode == Gantt.ViewModes.Resources) m_GanttControl.CreateResourceBars();
                m_GanttControl.Invalidate();
            }
            return true;
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            Size size;
            if (!string.IsNullOrEmpty(DialogKey) && s_DialogSizes.TryGetValue(DialogKey, out size)) Size = size;
            EnableControls();
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            if (!string.IsNullOrEmpty(DialogKey) && WindowState == FormWindowState.Normal) s_DialogSizes[DialogKey] = Size;
            base.OnFormClosed(e);
        }

        /// <summary>
        /// A new tab page holding a table layout, for building pages in code.
        /// </summary>
        protected TableLayoutPanel AddPage(string name, string text)
        {
            TabPage page = new TabPage(text);
            page.Name = name;
            page.Padding = new Padding(6);
            page.UseVisualStyleBackColor = true;
            TableLayoutPanel table = new TableLayoutPanel();
            table.Dock = DockStyle.Fill;
            table.ColumnCount = 2;
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 140));
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
            table.AutoScroll = true;
            page.Controls.Add(table);
            tabMain.TabPages.Add(page);
            return table;
        }

        /// <summary>
        /// Adds a labelled input row to a page table.
        /// </summary>
        protected static T AddRow<T>(TableLayoutPanel table, string label, T control) where T : Control
        {
            int row = table.RowCount;
            table.RowCount = row + 1;
            table.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            Label l = new Label();
            l.Text = label;
            l.AutoSize = true;
            l.Anchor = AnchorStyles.Left;
            l.Margin = new Padding(3, 6, 3, 3);
            control.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            table.Controls.Add(l, 0, row);
            table.Controls.Add(control, 1, row);
            return control;
        }

        /// <summary>
        /// Selects the entry of a combo bound to ComboPair values whose value equals value.
        /// </summary>
        protected static void SelectComboValue(ComboBox combo, object value)
        {
            for (int i = 0; i < combo.Items.Count; i++)
            {
                ComboPair p = combo.Items[i] as ComboPair;
                if (p != null && Equals(p.Object, value))
                {
                    combo.SelectedIndex = i;
                    return;
                }
            }
            if (combo.Items.Count > 0 && combo.SelectedIndex < 0) combo.SelectedIndex = 0;
        }

        /// <summary>
        /// The value behind the selected entry of a ComboPair combo, or null.
        /// </summary>
        protected static object ComboValue(ComboBox combo)
        {
            ComboPair p = combo.SelectedItem as ComboPair;
            return p == null ? null : p.Object;
        }

        protected static void FillCombo(ComboBox combo, params ComboPair[] pairs)
        {
            combo.DropDownStyle = ComboBoxStyle.DropDownList;
            combo.Items.Clear();
            combo.Items.AddRange(pairs);
        }
    }
}
