using System;
namespace ZenreNex
{
    partial class frmRepartConfig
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmRepartConfig));
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tabGENERAL = new System.Windows.Forms.TabPage();
            this.cbLOADINTERFACEATSTARTUP = new System.Windows.Forms.CheckBox();
            this.cbKEEPPANEWIDTH = new System.Windows.Forms.CheckBox();
            this.tabREPART1 = new System.Windows.Forms.TabPage();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCANCEL = new System.Windows.Forms.Button();
            this.tabControl1.SuspendLayout();
            this.tabGENERAL.SuspendLayout();
            this.SuspendLayout();
            // 
            // tabControl1
            // 
            resources.ApplyResources(this.tabControl1, "tabControl1");
            this.tabControl1.Controls.Add(this.tabGENERAL);
            this.tabControl1.Controls.Add(this.tabREPART1);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            // 
            // tabGENERAL
            // 
            this.tabGENERAL.Controls.Add(this.cbLOADINTERFACEATSTARTUP);
            this.tabGENERAL.Controls.Add(this.cbKEEPPANEWIDTH);
            resources.ApplyResources(this.tabGENERAL, "tabGENERAL");
            this.tabGENERAL.Name = "tabGENERAL";
            this.tabGENERAL.UseVisualStyleBackColor = true;
            // 
            // cbLOADINTERFACEATSTARTUP
            // 
            resources.ApplyResources(this.cbLOADINTERFACEATSTARTUP, "cbLOADINTERFACEATSTARTUP");
            this.cbLOADINTERFACEATSTARTUP.Name = "cbLOADINTERFACEATSTARTUP";
            this.cbLOADINTERFACEATSTARTUP.UseVisualStyleBackColor = true;
            // 
            // cbKEEPPANEWIDTH
            // 
            resources.ApplyResources(this.cbKEEPPANEWIDTH, "cbKEEPPANEWIDTH");
            this.cbKEEPPANEWIDTH.Name = "cbKEEPPANEWIDTH";
            this.cbKEEPPANEWIDTH.UseVisualStyleBackColor = true;
            // 
            // tabREPART1
            // 
            resources.ApplyResources(this.tabREPART1, "tabREPART1");
            this.tabREPART1.Name = "tabREPART1";
            this.tabREPART1.UseVisualStyleBackColor = true;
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
            // 
            // frmRepartConfig
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.btnCANCEL);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.tabControl1);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmRepartConfig";
            this.Load += new System.EventHandler(this.frmPricingConfig_Load);
            this.tabControl1.ResumeLayout(false);
            this.tabGENERAL.ResumeLayout(false);
            this.tabGENERAL.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.TabPage tabGENERAL;
        private System.Windows.Forms.TabPage tabREPART1;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCANCEL;
        private System.Windows.Forms.CheckBox cbKEEPPANEWIDTH;
        private System.Windows.Forms.CheckBox cbLOADINTERFACEATSTARTUP;
    }
}
