namespace ZenreNex
{
	partial class frmChooseCustImport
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmChooseCustImport));
			this.tbWORKBOOKNAME = new System.Windows.Forms.TextBox();
			this.btnCHOOSEWORKBOOK = new System.Windows.Forms.Button();
			this.lblWORKBOOKNAME = new System.Windows.Forms.Label();
			this.clbSHEETS = new System.Windows.Forms.CheckedListBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCANCEL = new System.Windows.Forms.Button();
			this.cbAUTOZONES = new System.Windows.Forms.CheckBox();
			this.SuspendLayout();
			// 
			// tbWORKBOOKNAME
			// 
			resources.ApplyResources(this.tbWORKBOOKNAME, "tbWORKBOOKNAME");
			this.tbWORKBOOKNAME.Name = "tbWORKBOOKNAME";
			this.tbWORKBOOKNAME.ReadOnly = true;
			// 
			// btnCHOOSEWORKBOOK
			// 
			resources.ApplyResources(this.btnCHOOSEWORKBOOK, "btnCHOOSEWORKBOOK");
			this.btnCHOOSEWORKBOOK.Name = "btnCHOOSEWORKBOOK";
			this.btnCHOOSEWORKBOOK.UseVisualStyleBackColor = true;
			this.btnCHOOSEWORKBOOK.Click += new System.EventHandler(this.btnCHOOSEWORKBOOK_Click);
			// 
			// lblWORKBOOKNAME
			// 
			resources.ApplyResources(this.lblWORKBOOKNAME, "lblWORKBOOKNAME");
			this.lblWORKBOOKNAME.Name = "lblWORKBOOKNAME";
			// 
			// clbSHEETS
			// 
			this.clbSHEETS.CheckOnClick = true;
			this.clbSHEETS.FormattingEnabled = true;
			resources.ApplyResources(this.clbSHEETS, "clbSHEETS");
			this.clbSHEETS.Name = "clbSHEETS";
			// 
			// btnOK
			// 
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			resources.ApplyResources(this.btnOK, "btnOK");
			this.btnOK.Name = "btnOK";
			this.btnOK.UseVisualStyleBackColor = true;
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCANCEL
			// 
			this.btnCANCEL.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			resources.ApplyResources(this.btnCANCEL, "btnCANCEL");
			this.btnCANCEL.Name = "btnCANCEL";
			this.btnCANCEL.UseVisualStyleBackColor = true;
			this.btnCANCEL.Click += new System.EventHandler(this.btnCANCEL_Click);
			// 
			// cbAUTOZONES
			// 
			resources.ApplyResources(this.cbAUTOZONES, "cbAUTOZONES");
			this.cbAUTOZONES.Checked = true;
			this.cbAUTOZONES.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cbAUTOZONES.Name = "cbAUTOZONES";
			this.cbAUTOZONES.UseVisualStyleBackColor = true;
			// 
			// frmChooseCustImport
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.cbAUTOZONES);
			this.Controls.Add(this.btnCANCEL);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.clbSHEETS);
			this.Controls.Add(this.lblWORKBOOKNAME);
			this.Controls.Add(this.btnCHOOSEWORKBOOK);
			this.Controls.Add(this.tbWORKBOOKNAME);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmChooseCustImport";
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		private System.Windows.Forms.Button btnCHOOSEWORKBOOK;
		private System.Windows.Forms.Label lblWORKBOOKNAME;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCANCEL;
		public System.Windows.Forms.TextBox tbWORKBOOKNAME;
		public System.Windows.Forms.CheckedListBox clbSHEETS;
		public System.Windows.Forms.CheckBox cbAUTOZONES;
	}
}
