namespace LorsaTro.Ui
{
    partial class frmMergeEstimate
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmMergeEstimate));
            this.twSource = new System.Windows.Forms.TreeView();
            this.twDest = new System.Windows.Forms.TreeView();
            this.lblSource = new System.Windows.Forms.Label();
            this.lblDest = new System.Windows.Forms.Label();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.rbWbsItemAndDesc = new System.Windows.Forms.RadioButton();
            this.rbWbsDesc = new System.Windows.Forms.RadioButton();
            this.rbWbsItem = new System.Windows.Forms.RadioButton();
            this.label1 = new System.Windows.Forms.Label();
            this.btnSelectEstimates = new System.Windows.Forms.Button();
            this.tableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
            this.btnCopyMatchingTasks = new System.Windows.Forms.Button();
            this.btnCopyMinutes = new System.Windows.Forms.Button();
            this.btnCopyOverheadMinute = new System.Windows.Forms.Button();
            this.tableLayoutPanel1.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.tableLayoutPanel2.SuspendLayout();
            this.SuspendLayout();
            // 
            // twSource
            // 
            resources.ApplyResources(this.twSource, "twSource");
            this.twSource.Name = "twSource";
            this.twSource.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.twSourceOrDest_AfterSelect);
            // 
            // twDest
            // 
            resources.ApplyResources(this.twDest, "twDest");
            this.twDest.Name = "twDest";
            this.twDest.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.twSourceOrDest_AfterSelect);
            // 
            // lblSource
            // 
            resources.ApplyResources(this.lblSource, "lblSource");
            this.lblSource.Name = "lblSource";
            // 
            // lblDest
            // 
            resources.ApplyResources(this.lblDest, "lblDest");
            this.lblDest.Name = "lblDest";
            // 
            // tableLayoutPanel1
            // 
            resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
            this.tableLayoutPanel1.Controls.Add(this.twSource, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.lblDest, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.twDest, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.lblSource, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.groupBox1, 1, 4);
            this.tableLayoutPanel1.Controls.Add(this.label1, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.btnSelectEstimates, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.tableLayoutPanel2, 1, 5);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            // 
            // groupBox1
            // 
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Controls.Add(this.rbWbsItemAndDesc);
            this.groupBox1.Controls.Add(this.rbWbsDesc);
            this.groupBox1.Controls.Add(this.rbWbsItem);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // rbWbsItemAndDesc
            // 
            resources.ApplyResources(this.rbWbsItemAndDesc, "rbWbsItemAndDesc");
            this.rbWbsItemAndDesc.Name = "rbWbsItemAndDesc";
            this.rbWbsItemAndDesc.TabStop = true;
            this.rbWbsItemAndDesc.UseVisualStyleBackColor = true;
            // 
            // rbWbsDesc
            // 
            resources.ApplyResources(this.rbWbsDesc, "rbWbsDesc");
            this.rbWbsDesc.Name = "rbWbsDesc";
            this.rbWbsDesc.TabStop = true;
            this.rbWbsDesc.UseVisualStyleBackColor = true;
            // 
            // rbWbsItem
            // 
            resources.ApplyResources(this.rbWbsItem, "rbWbsItem");
            this.rbWbsItem.Name = "rbWbsItem";
            this.rbWbsItem.TabStop = true;
            this.rbWbsItem.UseVisualStyleBackColor = true;
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // btnSelectEstimates
            // 
            resources.ApplyResources(this.btnSelectEstimates, "btnSelectEstimates");
            this.btnSelectEstimates.Name = "btnSelectEstimates";
            this.btnSelectEstimates.UseVisualStyleBackColor = true;
            this.btnSelectEstimates.Click += new System.EventHandler(this.btnSelectEstimates_Click);
            // 
            // tableLayoutPanel2
            // 
            resources.ApplyResources(this.tableLayoutPanel2, "tableLayoutPanel2");
            this.tableLayoutPanel2.Controls.Add(this.btnCopyOverheadMinute, 0, 0);
            this.tableLayoutPanel2.Controls.Add(this.btnCopyMatchingTasks, 2, 0);
            this.tableLayoutPanel2.Controls.Add(this.btnCopyMinutes, 1, 0);
            this.tableLayoutPanel2.Name = "tableLayoutPanel2";
            // 
            // btnCopyMatchingTasks
            // 
            resources.ApplyResources(this.btnCopyMatchingTasks, "btnCopyMatchingTasks");
            this.btnCopyMatchingTasks.Name = "btnCopyMatchingTasks";
            this.btnCopyMatchingTasks.UseVisualStyleBackColor = true;
            this.btnCopyMatchingTasks.Click += new System.EventHandler(this.btnCopyMatchingTasks_Click);
            // 
            // btnCopyMinutes
            // 
            resources.ApplyResources(this.btnCopyMinutes, "btnCopyMinutes");
            this.btnCopyMinutes.Name = "btnCopyMinutes";
            this.btnCopyMinutes.UseVisualStyleBackColor = true;
            this.btnCopyMinutes.Click += new System.EventHandler(this.btnCopyMinutes_Click);
            // 
            // btnCopyOverheadMinute
            // 
            resources.ApplyResources(this.btnCopyOverheadMinute, "btnCopyOverheadMinute");
            this.btnCopyOverheadMinute.Name = "btnCopyOverheadMinute";
            this.btnCopyOverheadMinute.UseVisualStyleBackColor = true;
            this.btnCopyOverheadMinute.Click += new System.EventHandler(this.btnCopyOverheadMinute_Click);
            // 
            // frmMergeEstimate
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "frmMergeEstimate";
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.frmMergeEstimate_FormClosed);
            this.Load += new System.EventHandler(this.frmMergeEstimate_Load);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.tableLayoutPanel2.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TreeView twSource;
        private System.Windows.Forms.TreeView twDest;
        private System.Windows.Forms.Label lblSource;
        private System.Windows.Forms.Label lblDest;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Button btnSelectEstimates;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel2;
        private System.Windows.Forms.Button btnCopyMatchingTasks;
        private System.Windows.Forms.Button btnCopyMinutes;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.RadioButton rbWbsItemAndDesc;
        private System.Windows.Forms.RadioButton rbWbsDesc;
        private System.Windows.Forms.RadioButton rbWbsItem;
        private System.Windows.Forms.Button btnCopyOverheadMinute;
    }
}
