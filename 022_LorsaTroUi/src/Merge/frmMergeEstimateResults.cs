/*
 * Shows a read-only grid of matched task pairs, one full row selected at a time, with a count
 * above it. The grid binds directly to the list, so its column headers come from the display names
 * of MatchedTasksUI. The Close button, Enter and Escape all close the form.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace LorsaTro.Ui
{
    /// <summary>
    /// Lists the pairs of tasks whose minutes the merge of estimates copied (source task, destination task).
    /// </summary>
    public class frmMergeEstimateResults : Form
    {
        private Label labelCount;
        private DataGridView gridMatchedTasks;
        private Button buttonClose;

        public frmMergeEstimateResults(List<MatchedTasksUI> matchedTasks)
        {
            InitializeComponent();
            labelCount.Text = string.Format(Properties.Resources.MergeEstimatesMatchedTasks, matchedTasks.Count, "");
            gridMatchedTasks.DataSource = matchedTasks;
        }

        private void buttonClose_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void InitializeComponent()
        {
            this.labelCount = new Label();
            this.gridMatchedTasks = new DataGridView();
            this.buttonClose = new Button();
            ((System.ComponentModel.ISupportInitialize)this.gridMatchedTasks).BeginInit();
            this.SuspendLayout();

            this.labelCount.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.labelCount.Location = new Point(12, 9);
            this.labelCount.Name = "labelCount";
            this.labelCount.Size = new Size(660, 20);

            this.gridMatchedTasks.AllowUserToAddRows = false;
            this.gridMatchedTasks.AllowUserToDeleteRows = false;
            this.gridMatchedTasks.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.gridMatchedTasks.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            this.gridMatchedTasks.Location = new Point(12, 32);
            this.gridMatchedTasks.Name = "gridMatchedTasks";
            this.gridMatchedTasks.ReadOnly = true;
            this.gridMatchedTasks.RowHeadersVisible = false;
            this.gridMatchedTasks.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            this.gridMatchedTasks.Size = new Size(660, 300);

            this.buttonClose.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.buttonClose.Location = new Point(572, 342);
            this.buttonClose.Name = "buttonClose";
            this.buttonClose.Size = new Size(100, 25);
            this.buttonClose.Text = Properties.Resources.Close;
            this.buttonClose.UseVisualStyleBackColor = true;
            this.buttonClose.Click += new EventHandler(this.buttonClose_Click);

            this.AcceptButton = this.buttonClose;
            this.CancelButton = this.buttonClose;
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(684, 376);
            this.Controls.Add(this.labelCount);
            this.Controls.Add(this.gridMatchedTasks);
            this.Controls.Add(this.buttonClose);
            this.MinimizeBox = false;
            this.Name = "frmMergeEstimateResults";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Merge estimates";
            ((System.ComponentModel.ISupportInitialize)this.gridMatchedTasks).EndInit();
            this.ResumeLayout(false);
        }
    }
}
