namespace ZenreNex
{
    partial class frmPricingConfig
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

        private void InitializeComponent()
        {
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tabGENERAL = new System.Windows.Forms.TabPage();
            this.cbLOADINTERFACEATSTARTUP = new System.Windows.Forms.CheckBox();
            this.cbKEEPPANEWIDTH = new System.Windows.Forms.CheckBox();
            this.tabPRICING = new System.Windows.Forms.TabPage();
            this.cbAUTOZONES = new System.Windows.Forms.CheckBox();
            this.lblVISUALALERT = new System.Windows.Forms.Label();
            this.cmbVISUALALERT = new System.Windows.Forms.ComboBox();
            this.btnALERTFONTCOLOR = new System.Windows.Forms.Button();
            this.btnALERTBACKCOLOR = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCANCEL = new System.Windows.Forms.Button();
            this.tabControl1.SuspendLayout();
            this.tabGENERAL.SuspendLayout();
            this.tabPRICING.SuspendLayout();
            this.SuspendLayout();
            // 
            // tabControl1
            // 
            this.tabControl1.Controls.Add(this.tabGENERAL);
            this.tabControl1.Controls.Add(this.tabPRICING);
            this.tabControl1.Location = new System.Drawing.Point(12, 12);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(400, 180);
            // 
            // tabGENERAL
            // 
            this.tabGENERAL.Controls.Add(this.cbLOADINTERFACEATSTARTUP);
            this.tabGENERAL.Controls.Add(this.cbKEEPPANEWIDTH);
            this.tabGENERAL.Name = "tabGENERAL";
            this.tabGENERAL.Text = "General";
            this.tabGENERAL.UseVisualStyleBackColor = true;
            // 
            // cbLOADINTERFACEATSTARTUP
            // 
            this.cbLOADINTERFACEATSTARTUP.Location = new System.Drawing.Point(12, 16);
            this.cbLOADINTERFACEATSTARTUP.Name = "cbLOADINTERFACEATSTARTUP";
            this.cbLOADINTERFACEATSTARTUP.Size = new System.Drawing.Size(360, 24);
            this.cbLOADINTERFACEATSTARTUP.Text = "Load the estimate interface at startup";
            this.cbLOADINTERFACEATSTARTUP.UseVisualStyleBackColor = true;
            // 
            // cbKEEPPANEWIDTH
            // 
            this.cbKEEPPANEWIDTH.Location = new System.Drawing.Point(12, 46);
            this.cbKEEPPANEWIDTH.Name = "cbKEEPPANEWIDTH";
            this.cbKEEPPANEWIDTH.Size = new System.Drawing.Size(360, 24);
            this.cbKEEPPANEWIDTH.Text = "Keep the width of the pricing tool pane";
            this.cbKEEPPANEWIDTH.UseVisualStyleBackColor = true;
            // 
            // tabPRICING
            // 
            this.tabPRICING.Controls.Add(this.cbAUTOZONES);
            this.tabPRICING.Controls.Add(this.lblVISUALALERT);
            this.tabPRICING.Controls.Add(this.cmbVISUALALERT);
            this.tabPRICING.Controls.Add(this.btnALERTFONTCOLOR);
            this.tabPRICING.Controls.Add(this.btnALERTBACKCOLOR);
            this.tabPRICING.Name = "tabPRICING";
            this.tabPRICING.Text = "Pricing";
            this.tabPRICING.UseVisualStyleBackColor = true;
            // 
            // cbAUTOZONES
            // 
            this.cbAUTOZONES.Location = new System.Drawing.Point(12, 16);
            this.cbAUTOZONES.Name = "cbAUTOZONES";
            this.cbAUTOZONES.Size = new System.Drawing.Size(360, 24);
            this.cbAUTOZONES.Text = "Create the zones after a customer import";
            this.cbAUTOZONES.UseVisualStyleBackColor = true;
            // 
            // lblVISUALALERT
            // 
            this.lblVISUALALERT.Location = new System.Drawing.Point(12, 52);
            this.lblVISUALALERT.Name = "lblVISUALALERT";
            this.lblVISUALALERT.Size = new System.Drawing.Size(150, 20);
            this.lblVISUALALERT.Text = "Alert on controls not OK";
            // 
            // cmbVISUALALERT
            // 
            this.cmbVISUALALERT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbVISUALALERT.Items.AddRange(new object[] { "None", "First line", "Second line" });
            this.cmbVISUALALERT.Location = new System.Drawing.Point(170, 50);
            this.cmbVISUALALERT.Name = "cmbVISUALALERT";
            this.cmbVISUALALERT.Size = new System.Drawing.Size(200, 21);
            // 
            // btnALERTFONTCOLOR
            // 
            this.btnALERTFONTCOLOR.Location = new System.Drawing.Point(12, 86);
            this.btnALERTFONTCOLOR.Name = "btnALERTFONTCOLOR";
            this.btnALERTFONTCOLOR.Size = new System.Drawing.Size(170, 26);
            this.btnALERTFONTCOLOR.Text = "Alert font colour";
            this.btnALERTFONTCOLOR.Click += new System.EventHandler(this.btnCOLOR_Click);
            // 
            // btnALERTBACKCOLOR
            // 
            this.btnALERTBACKCOLOR.Location = new System.Drawing.Point(200, 86);
            this.btnALERTBACKCOLOR.Name = "btnALERTBACKCOLOR";
            this.btnALERTBACKCOLOR.Size = new System.Drawing.Size(170, 26);
            this.btnALERTBACKCOLOR.Text = "Alert background colour";
            this.btnALERTBACKCOLOR.Click += new System.EventHandler(this.btnCOLOR_Click);
            // 
            // btnOK
            // 
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.Location = new System.Drawing.Point(256, 200);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 26);
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCANCEL
            // 
            this.btnCANCEL.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCANCEL.Location = new System.Drawing.Point(337, 200);
            this.btnCANCEL.Name = "btnCANCEL";
            this.btnCANCEL.Size = new System.Drawing.Size(75, 26);
            this.btnCANCEL.Text = "Cancel";
            this.btnCANCEL.UseVisualStyleBackColor = true;
            // 
            // frmPricingConfig
            // 
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCANCEL;
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(424, 238);
            this.Controls.Add(this.btnCANCEL);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.tabControl1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmPricingConfig";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Pricing settings";
            this.Load += new System.EventHandler(this.frmPricingConfig_Load);
            this.tabControl1.ResumeLayout(false);
            this.tabGENERAL.ResumeLayout(false);
            this.tabPRICING.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.TabPage tabGENERAL;
        private System.Windows.Forms.TabPage tabPRICING;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCANCEL;
        private System.Windows.Forms.CheckBox cbKEEPPANEWIDTH;
        private System.Windows.Forms.CheckBox cbLOADINTERFACEATSTARTUP;
        private System.Windows.Forms.CheckBox cbAUTOZONES;
        private System.Windows.Forms.Label lblVISUALALERT;
        private System.Windows.Forms.ComboBox cmbVISUALALERT;
        private System.Windows.Forms.Button btnALERTFONTCOLOR;
        private System.Windows.Forms.Button btnALERTBACKCOLOR;
    }
}
