namespace ZenreNex
{
    partial class frmAssistToFinalColumn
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

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmAssistToFinalColumn));
            this.dgMODEL = new System.Windows.Forms.DataGridView();
            this.TYPLIGNE = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.DESCRIPTION = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCANCEL = new System.Windows.Forms.Button();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.udNBINTERMEDIATE = new System.Windows.Forms.NumericUpDown();
            this.cbNBINTERMEDIATE = new System.Windows.Forms.CheckBox();
            this.rbEXTRA = new System.Windows.Forms.RadioButton();
            this.cmbAMONG = new System.Windows.Forms.ComboBox();
            this.rbAMONG = new System.Windows.Forms.RadioButton();
            ((System.ComponentModel.ISupportInitialize)(this.dgMODEL)).BeginInit();
            this.groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.udNBINTERMEDIATE)).BeginInit();
            this.SuspendLayout();
            // 
            // dgMODEL
            // 
            resources.ApplyResources(this.dgMODEL, "dgMODEL");
            this.dgMODEL.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgMODEL.ColumnHeadersVisible = false;
            this.dgMODEL.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.TYPLIGNE,
            this.DESCRIPTION});
            this.dgMODEL.MultiSelect = false;
            this.dgMODEL.Name = "dgMODEL";
            this.dgMODEL.RowHeadersVisible = false;
            this.dgMODEL.RowTemplate.Height = 31;
            // 
            // TYPLIGNE
            // 
            resources.ApplyResources(this.TYPLIGNE, "TYPLIGNE");
            this.TYPLIGNE.Name = "TYPLIGNE";
            this.TYPLIGNE.ReadOnly = true;
            this.TYPLIGNE.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // DESCRIPTION
            // 
            resources.ApplyResources(this.DESCRIPTION, "DESCRIPTION");
            this.DESCRIPTION.Name = "DESCRIPTION";
            this.DESCRIPTION.ReadOnly = true;
            this.DESCRIPTION.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            this.dgMODEL.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullColumnSelect;
            // 
            // btnOK
            // 
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.Name = "btnOK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCANCEL
            // 
            resources.ApplyResources(this.btnCANCEL, "btnCANCEL");
            this.btnCANCEL.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCANCEL.Name = "btnCANCEL";
            this.btnCANCEL.UseVisualStyleBackColor = true;
            // 
            // groupBox1
            // 
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Controls.Add(this.udNBINTERMEDIATE);
            this.groupBox1.Controls.Add(this.cbNBINTERMEDIATE);
            this.groupBox1.Controls.Add(this.rbEXTRA);
            this.groupBox1.Controls.Add(this.cmbAMONG);
            this.groupBox1.Controls.Add(this.rbAMONG);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // udNBINTERMEDIATE
            // 
            resources.ApplyResources(this.udNBINTERMEDIATE, "udNBINTERMEDIATE");
            this.udNBINTERMEDIATE.Maximum = new decimal(new int[] {
            5,
            0,
            0,
            0});
            this.udNBINTERMEDIATE.Name = "udNBINTERMEDIATE";
            this.udNBINTERMEDIATE.ValueChanged += new System.EventHandler(this.udNBINTERMEDIATE_ValueChanged);
            // 
            // cbNBINTERMEDIATE
            // 
            resources.ApplyResources(this.cbNBINTERMEDIATE, "cbNBINTERMEDIATE");
            this.cbNBINTERMEDIATE.Name = "cbNBINTERMEDIATE";
            this.cbNBINTERMEDIATE.UseVisualStyleBackColor = true;
            this.cbNBINTERMEDIATE.CheckedChanged += new System.EventHandler(this.cbNBINTERMEDIATE_CheckedChanged);
            // 
            // rbEXTRA
            // 
            resources.ApplyResources(this.rbEXTRA, "rbEXTRA");
            this.rbEXTRA.Name = "rbEXTRA";
            this.rbEXTRA.TabStop = true;
            this.rbEXTRA.UseVisualStyleBackColor = true;
            this.rbEXTRA.CheckedChanged += new System.EventHandler(this.rb_CheckedChanged);
            // 
            // cmbAMONG
            // 
            this.cmbAMONG.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbAMONG.FormattingEnabled = true;
            resources.ApplyResources(this.cmbAMONG, "cmbAMONG");
            this.cmbAMONG.Name = "cmbAMONG";
            this.cmbAMONG.SelectedIndexChanged += new System.EventHandler(this.cmbAMONG_SelectedIndexChanged);
            // 
            // rbAMONG
            // 
            resources.ApplyResources(this.rbAMONG, "rbAMONG");
            this.rbAMONG.Name = "rbAMONG";
            this.rbAMONG.TabStop = true;
            this.rbAMONG.UseVisualStyleBackColor = true;
            this.rbAMONG.CheckedChanged += new System.EventHandler(this.rb_CheckedChanged);
            // 
            // frmAssistToFinalColumn
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.btnCANCEL);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.dgMODEL);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmAssistToFinalColumn";
            this.Load += new System.EventHandler(this.frmAssistToFinalColumn_Load);
            ((System.ComponentModel.ISupportInitialize)(this.dgMODEL)).EndInit();
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.udNBINTERMEDIATE)).EndInit();
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.DataGridView dgMODEL;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCANCEL;
        private System.Windows.Forms.DataGridViewTextBoxColumn TYPLIGNE;
        private System.Windows.Forms.DataGridViewTextBoxColumn DESCRIPTION;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.NumericUpDown udNBINTERMEDIATE;
        private System.Windows.Forms.CheckBox cbNBINTERMEDIATE;
        private System.Windows.Forms.RadioButton rbEXTRA;
        private System.Windows.Forms.ComboBox cmbAMONG;
        private System.Windows.Forms.RadioButton rbAMONG;
    }
}
