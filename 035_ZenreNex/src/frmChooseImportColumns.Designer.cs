namespace ZenreNex
{
    partial class frmChooseImportColumns
    {
        /// <summary>
        /// Variable nécessaire au concepteur.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Nettoyage des ressources utilisées.
        /// </summary>
        /// <param name="disposing">true si les ressources managées doivent être supprimées ; sinon, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Code généré par le Concepteur Windows Form

        /// <summary>
        /// Méthode requise pour la prise en charge du concepteur - ne modifiez pas
        /// le contenu de cette méthode avec l'éditeur de code.
        /// </summary>
        private void InitializeComponent()
        {
            this.btnCANCEL = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.clbDOMAIN = new System.Windows.Forms.CheckedListBox();
            this.clbITEMS = new System.Windows.Forms.CheckedListBox();
            this.SuspendLayout();
            // 
            // btnCANCEL
            // 
            this.btnCANCEL.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCANCEL.Location = new System.Drawing.Point(712, 382);
            this.btnCANCEL.Name = "btnCANCEL";
            this.btnCANCEL.Size = new System.Drawing.Size(170, 75);
            this.btnCANCEL.TabIndex = 0;
            this.btnCANCEL.Text = "Cancel";
            this.btnCANCEL.UseVisualStyleBackColor = true;
            this.btnCANCEL.Click += new System.EventHandler(this.BtnCANCEL_Click);
            // 
            // btnOK
            // 
            this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOK.Location = new System.Drawing.Point(481, 382);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(170, 75);
            this.btnOK.TabIndex = 1;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.BtnOK_Click);
            // 
            // clbDOMAIN
            // 
            this.clbDOMAIN.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)));
            this.clbDOMAIN.FormattingEnabled = true;
            this.clbDOMAIN.Location = new System.Drawing.Point(3, 12);
            this.clbDOMAIN.Name = "clbDOMAIN";
            this.clbDOMAIN.Size = new System.Drawing.Size(336, 316);
            this.clbDOMAIN.TabIndex = 2;
            // 
            // clbITEMS
            // 
            this.clbITEMS.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.clbITEMS.CheckOnClick = true;
            this.clbITEMS.FormattingEnabled = true;
            this.clbITEMS.Location = new System.Drawing.Point(345, 12);
            this.clbITEMS.Name = "clbITEMS";
            this.clbITEMS.Size = new System.Drawing.Size(536, 316);
            this.clbITEMS.TabIndex = 3;
            // 
            // frmChooseImportColumns
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(11F, 24F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(939, 490);
            this.Controls.Add(this.clbITEMS);
            this.Controls.Add(this.clbDOMAIN);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCANCEL);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmChooseImportColumns";
            this.Text = "Columns to import (link)";
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Button btnCANCEL;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.CheckedListBox clbDOMAIN;
        private System.Windows.Forms.CheckedListBox clbITEMS;
    }
}
