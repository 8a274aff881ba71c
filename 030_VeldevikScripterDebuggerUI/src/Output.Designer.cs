using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Veldevik.Scripter.Debugger.UI
{
    public partial class Output
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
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

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.statusStrip1 = new System.Windows.Forms.StatusStrip();
            this.sslDebug = new System.Windows.Forms.ToolStripStatusLabel();
            this.toolStripStatusLabel1 = new System.Windows.Forms.ToolStripStatusLabel();
            this.sslGeneral = new System.Windows.Forms.ToolStripStatusLabel();
            this.lbOutput = new System.Windows.Forms.TextBox();
            this.cmOutput = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.cmiCopy = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItem1 = new System.Windows.Forms.ToolStripSeparator();
            this.cmiClearAll = new System.Windows.Forms.ToolStripMenuItem();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.statusStrip1.SuspendLayout();
            this.cmOutput.SuspendLayout();
            this.SuspendLayout();
            // 
            // statusStrip1
            // 
            this.statusStrip1.Dock = System.Windows.Forms.DockStyle.Top;
            this.statusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.sslDebug,
            this.toolStripStatusLabel1,
            this.sslGeneral});
            this.statusStrip1.Location = new System.Drawing.Point(0, 0);
            this.statusStrip1.Name = "statusStrip1";
            this.statusStrip1.Size = new System.Drawing.Size(150, 24);
            this.statusStrip1.TabIndex = 11;
            this.statusStrip1.Text = "statusStrip1";
            // 
            // sslDebug
            // 
            this.sslDebug.BackColor = System.Drawing.SystemColors.Info;
            this.sslDebug.BorderSides = ((System.Windows.Forms.ToolStripStatusLabelBorderSides)((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left | System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) 
            | System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) 
            | System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom)));
            this.sslDebug.Name = "sslDebug";
            this.sslDebug.Size = new System.Drawing.Size(63, 19);
            this.sslDebug.Text = "Debugger";
            this.sslDebug.Click += new System.EventHandler(this.ssDebug_Click);
            // 
            // toolStripStatusLabel1
            // 
            this.toolStripStatusLabel1.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right;
            this.toolStripStatusLabel1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.toolStripStatusLabel1.ForeColor = System.Drawing.SystemColors.Control;
            this.toolStripStatusLabel1.Name = "toolStripStatusLabel1";
            this.toolStripStatusLabel1.Size = new System.Drawing.Size(4, 19);
            // 
            // sslGeneral
            // 
            this.sslGeneral.BackColor = System.Drawing.SystemColors.Info;
            this.sslGeneral.BorderSides = ((System.Windows.Forms.ToolStripStatusLabelBorderSides)((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left | System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) 
            | System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) 
            | System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom)));
            this.sslGeneral.Name = "sslGeneral";
            this.sslGeneral.Size = new System.Drawing.Size(51, 19);
            this.sslGeneral.Text = "General";
            this.sslGeneral.Click += new System.EventHandler(this.sslGeneral_Click);
            // 
            // lbOutput
            // 
            this.lbOutput.ContextMenuStrip = this.cmOutput;
            this.lbOutput.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lbOutput.Location = new System.Drawing.Point(0, 24);
            this.lbOutput.Multiline = true;
            this.lbOutput.Name = "lbOutput";
            this.lbOutput.ReadOnly = true;
            this.lbOutput.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.lbOutput.Size = new System.Drawing.Size(150, 126);
            this.lbOutput.TabIndex = 12;
            // 
            // cmOutput
            // 
            this.cmOutput.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.cmiCopy,
            this.toolStripMenuItem1,
            this.cmiClearAll});
            this.cmOutput.Name = "cmFindResults";
            this.cmOutput.Size = new System.Drawing.Size(145, 54);
            this.cmOutput.Opening += new System.ComponentModel.CancelEventHandler(this.cmOutput_Opening);
            // 
            // cmiCopy
            // 
            this.cmiCopy.Name = "cmiCopy";
            this.cmiCopy.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.C)));
            this.cmiCopy.Size = new System.Drawing.Size(144, 22);
            this.cmiCopy.Text = "Copy";
            this.cmiCopy.Click += new System.EventHandler(this.cmiCopy_Click);
            // 
            // toolStripMenuItem1
            // 
            this.toolStripMenuItem1.Name = "toolStripMenuItem1";
            this.toolStripMenuItem1.Size = new System.Drawing.Size(141, 6);
            // 
            // cmiClearAll
            // 
            this.cmiClearAll.Name = "cmiClearAll";
            this.cmiClearAll.Size = new System.Drawing.Size(144, 22);
            this.cmiClearAll.Text = "Clear All";
            this.cmiClearAll.Click += new System.EventHandler(this.cmiClearAll_Click);
            // 
            // Output
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lbOutput);
            this.Controls.Add(this.statusStrip1);
            this.Name = "Output";
            this.Load += new System.EventHandler(this.Output_Load);
            this.statusStrip1.ResumeLayout(false);
            this.statusStrip1.PerformLayout();
            this.cmOutput.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
        private ContextMenuStrip cmOutput;
        private ToolStripMenuItem cmiCopy;
        private ToolStripMenuItem cmiClearAll;
        private ToolStripSeparator toolStripMenuItem1;
        private ColumnHeader columnHeader1;
        private bool showGeneral = true, showDebug = true;
        public StatusStrip statusStrip1;
        public ToolStripStatusLabel sslDebug;
        public ToolStripStatusLabel toolStripStatusLabel1;
        public ToolStripStatusLabel sslGeneral;
        public TextBox lbOutput;
        private IList<string> generalMessages = new List<string>();
        private IList<string> debugMessages = new List<string>();
        private object messageListsLock = new object();
    }
}
