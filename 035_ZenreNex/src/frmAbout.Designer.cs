namespace ZenreNex
{
    partial class frmAbout
    {
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.dg = new System.Windows.Forms.DataGridView();
            this.TYPE = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.LEVEL = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ITEM = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.EXPLAIN = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.label1 = new System.Windows.Forms.Label();
            this.btnLOGS = new System.Windows.Forms.Button();
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tabPage1 = new System.Windows.Forms.TabPage();
            this.tabPage2 = new System.Windows.Forms.TabPage();
            this.dgLOGS = new System.Windows.Forms.DataGridView();
            this.A_TYPE = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.B_LEVEL = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.C_ITEM = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.D_EXPLAIN = new System.Windows.Forms.DataGridViewTextBoxColumn();
            ((System.ComponentModel.ISupportInitialize)(this.dg)).BeginInit();
            this.tabControl1.SuspendLayout();
            this.tabPage1.SuspendLayout();
            this.tabPage2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgLOGS)).BeginInit();
            this.SuspendLayout();
            // 
            // dg
            // 
            this.dg.AllowUserToAddRows = false;
            this.dg.AllowUserToDeleteRows = false;
            this.dg.AllowUserToResizeColumns = false;
            this.dg.AllowUserToResizeRows = false;
            this.dg.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dg.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells;
            this.dg.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None;
            this.dg.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dg.ColumnHeadersVisible = false;
            this.dg.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.TYPE,
            this.LEVEL,
            this.ITEM,
            this.EXPLAIN});
            this.dg.Location = new System.Drawing.Point(6, 6);
            this.dg.Name = "dg";
            this.dg.ReadOnly = true;
            this.dg.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single;
            this.dg.RowHeadersVisible = false;
            this.dg.RowHeadersWidth = 72;
            this.dg.RowTemplate.Height = 31;
            this.dg.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.dg.Size = new System.Drawing.Size(1273, 471);
            this.dg.TabIndex = 0;
            this.dg.RowPrePaint += new System.Windows.Forms.DataGridViewRowPrePaintEventHandler(this.dg_RowPrePaint);
            // 
            // TYPE
            // 
            this.TYPE.DataPropertyName = "TYPE";
            this.TYPE.HeaderText = "Type";
            this.TYPE.MinimumWidth = 9;
            this.TYPE.Name = "TYPE";
            this.TYPE.ReadOnly = true;
            this.TYPE.Visible = false;
            this.TYPE.Width = 9;
            // 
            // LEVEL
            // 
            this.LEVEL.DataPropertyName = "LEVEL";
            this.LEVEL.HeaderText = "Level";
            this.LEVEL.MinimumWidth = 9;
            this.LEVEL.Name = "LEVEL";
            this.LEVEL.ReadOnly = true;
            this.LEVEL.Visible = false;
            this.LEVEL.Width = 9;
            // 
            // ITEM
            // 
            this.ITEM.DataPropertyName = "ITEM";
            this.ITEM.HeaderText = "Item";
            this.ITEM.MinimumWidth = 9;
            this.ITEM.Name = "ITEM";
            this.ITEM.ReadOnly = true;
            this.ITEM.Width = 9;
            // 
            // EXPLAIN
            // 
            this.EXPLAIN.DataPropertyName = "EXPLAIN";
            this.EXPLAIN.HeaderText = "Explain";
            this.EXPLAIN.MinimumWidth = 9;
            this.EXPLAIN.Name = "EXPLAIN";
            this.EXPLAIN.ReadOnly = true;
            this.EXPLAIN.Width = 9;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 20F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(12, 23);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(481, 54);
            this.label1.TabIndex = 1;
            this.label1.Text = "QDV Tools For Excel";
            // 
            // btnLOGS
            // 
            this.btnLOGS.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnLOGS.Location = new System.Drawing.Point(1224, 37);
            this.btnLOGS.Name = "btnLOGS";
            this.btnLOGS.Size = new System.Drawing.Size(83, 40);
            this.btnLOGS.TabIndex = 2;
            this.btnLOGS.Text = "logs";
            this.btnLOGS.UseVisualStyleBackColor = true;
            this.btnLOGS.Visible = false;
            this.btnLOGS.Click += new System.EventHandler(this.btnLOGS_Click);
            // 
            // tabControl1
            // 
            this.tabControl1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tabControl1.Controls.Add(this.tabPage1);
            this.tabControl1.Controls.Add(this.tabPage2);
            this.tabControl1.Location = new System.Drawing.Point(12, 80);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(1296, 529);
            this.tabControl1.TabIndex = 3;
            this.tabControl1.SelectedIndexChanged += new System.EventHandler(this.tabControl1_SelectedIndexChanged);
            // 
            // tabPage1
            // 
            this.tabPage1.Controls.Add(this.dg);
            this.tabPage1.Location = new System.Drawing.Point(4, 33);
            this.tabPage1.Name = "tabPage1";
            this.tabPage1.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage1.Size = new System.Drawing.Size(1288, 492);
            this.tabPage1.TabIndex = 0;
            this.tabPage1.Text = "Infos";
            this.tabPage1.UseVisualStyleBackColor = true;
            // 
            // tabPage2
            // 
            this.tabPage2.Controls.Add(this.dgLOGS);
            this.tabPage2.Location = new System.Drawing.Point(4, 33);
            this.tabPage2.Name = "tabPage2";
            this.tabPage2.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage2.Size = new System.Drawing.Size(1288, 492);
            this.tabPage2.TabIndex = 1;
            this.tabPage2.Text = "Logs";
            this.tabPage2.UseVisualStyleBackColor = true;
            // 
            // dgLOGS
            // 
            this.dgLOGS.AllowUserToAddRows = false;
            this.dgLOGS.AllowUserToDeleteRows = false;
            this.dgLOGS.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgLOGS.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.A_TYPE,
            this.B_LEVEL,
            this.C_ITEM,
            this.D_EXPLAIN});
            this.dgLOGS.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgLOGS.Location = new System.Drawing.Point(3, 3);
            this.dgLOGS.Name = "dgLOGS";
            this.dgLOGS.ReadOnly = true;
            this.dgLOGS.RowHeadersVisible = false;
            this.dgLOGS.RowHeadersWidth = 72;
            this.dgLOGS.RowTemplate.Height = 31;
            this.dgLOGS.Size = new System.Drawing.Size(1282, 486);
            this.dgLOGS.TabIndex = 0;
            this.dgLOGS.CellMouseDoubleClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dgLOGS_CellMouseDoubleClick);
            this.dgLOGS.RowPrePaint += new System.Windows.Forms.DataGridViewRowPrePaintEventHandler(this.dgLOGS_RowPrePaint);
            // 
            // A_TYPE
            // 
            this.A_TYPE.DataPropertyName = "TYPE";
            this.A_TYPE.HeaderText = "Type";
            this.A_TYPE.MinimumWidth = 9;
            this.A_TYPE.Name = "A_TYPE";
            this.A_TYPE.ReadOnly = true;
            this.A_TYPE.Width = 175;
            // 
            // B_LEVEL
            // 
            this.B_LEVEL.DataPropertyName = "LEVEL";
            this.B_LEVEL.HeaderText = "Level";
            this.B_LEVEL.MinimumWidth = 9;
            this.B_LEVEL.Name = "B_LEVEL";
            this.B_LEVEL.ReadOnly = true;
            this.B_LEVEL.Width = 175;
            // 
            // C_ITEM
            // 
            this.C_ITEM.DataPropertyName = "ITEM";
            this.C_ITEM.HeaderText = "Item";
            this.C_ITEM.MinimumWidth = 9;
            this.C_ITEM.Name = "C_ITEM";
            this.C_ITEM.ReadOnly = true;
            this.C_ITEM.Width = 175;
            // 
            // D_EXPLAIN
            // 
            this.D_EXPLAIN.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.D_EXPLAIN.DataPropertyName = "EXPLAIN";
            this.D_EXPLAIN.HeaderText = "Explain";
            this.D_EXPLAIN.MinimumWidth = 9;
            this.D_EXPLAIN.Name = "D_EXPLAIN";
            this.D_EXPLAIN.ReadOnly = true;
            // 
            // frmAbout
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(11F, 24F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1320, 621);
            this.Controls.Add(this.tabControl1);
            this.Controls.Add(this.btnLOGS);
            this.Controls.Add(this.label1);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmAbout";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "About...";
            ((System.ComponentModel.ISupportInitialize)(this.dg)).EndInit();
            this.tabControl1.ResumeLayout(false);
            this.tabPage1.ResumeLayout(false);
            this.tabPage2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgLOGS)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.DataGridView dg;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Button btnLOGS;
        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.TabPage tabPage1;
        private System.Windows.Forms.TabPage tabPage2;
        private System.Windows.Forms.DataGridView dgLOGS;
        private System.Windows.Forms.DataGridViewTextBoxColumn A_TYPE;
        private System.Windows.Forms.DataGridViewTextBoxColumn B_LEVEL;
        private System.Windows.Forms.DataGridViewTextBoxColumn C_ITEM;
        private System.Windows.Forms.DataGridViewTextBoxColumn D_EXPLAIN;
        private System.Windows.Forms.DataGridViewTextBoxColumn TYPE;
        private System.Windows.Forms.DataGridViewTextBoxColumn LEVEL;
        private System.Windows.Forms.DataGridViewTextBoxColumn ITEM;
        private System.Windows.Forms.DataGridViewTextBoxColumn EXPLAIN;
    }
}
