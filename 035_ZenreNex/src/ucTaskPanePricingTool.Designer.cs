using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows.Forms;

namespace ZenreNex
{
    partial class ucTaskPanePricingTool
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

        #region Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.backgroundWorker1 = new System.ComponentModel.BackgroundWorker();
            this.backgroundWorker2 = new System.ComponentModel.BackgroundWorker();
            this.tabTARGETORIGIN = new System.Windows.Forms.TabPage();
            this.btnSAVE = new System.Windows.Forms.Button();
            this.btnADD = new System.Windows.Forms.Button();
            this.acTO = new DevExpress.XtraBars.Navigation.AccordionControl();
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tabREPARTPARAM = new System.Windows.Forms.TabPage();
            this.cbREPARTSHOWDESC = new System.Windows.Forms.CheckBox();
            this.panel1 = new System.Windows.Forms.Panel();
            this.cmbMINUTESQUANTITY = new System.Windows.Forms.ComboBox();
            this.tbMINUTESQUANTITY = new System.Windows.Forms.TextBox();
            this.lbMINUTESQUANTITY = new System.Windows.Forms.TextBox();
            this.cmbMINUTESUNIT = new System.Windows.Forms.ComboBox();
            this.tbMINUTESUNIT = new System.Windows.Forms.TextBox();
            this.lbMINUTESUNIT = new System.Windows.Forms.TextBox();
            this.cmbMINUTESDESC = new System.Windows.Forms.ComboBox();
            this.tbMINUTESDESC = new System.Windows.Forms.TextBox();
            this.lbMINUTESDESC = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.tbWBSFIRSTLINETODUPLICATE = new System.Windows.Forms.TextBox();
            this.lbFIRSTLINETODUPLICATE = new System.Windows.Forms.TextBox();
            this.cmbWBSUNITARYSELLINGPRICE = new System.Windows.Forms.ComboBox();
            this.tbWBSUNITARYSELLINGPRICE = new System.Windows.Forms.TextBox();
            this.lbWBSUNITARYSELLINGPRICE = new System.Windows.Forms.TextBox();
            this.cmbWBSEXTRACOL4 = new System.Windows.Forms.ComboBox();
            this.tbWBSEXTRACOL4 = new System.Windows.Forms.TextBox();
            this.lbWBSEXTRACOL4 = new System.Windows.Forms.TextBox();
            this.cmbWBSEXTRACOL3 = new System.Windows.Forms.ComboBox();
            this.tbWBSEXTRACOL3 = new System.Windows.Forms.TextBox();
            this.lbWBSEXTRACOL3 = new System.Windows.Forms.TextBox();
            this.cmbWBSEXTRACOL2 = new System.Windows.Forms.ComboBox();
            this.tbWBSEXTRACOL2 = new System.Windows.Forms.TextBox();
            this.lbWBSEXTRACOL2 = new System.Windows.Forms.TextBox();
            this.cmbWBSEXTRACOL1 = new System.Windows.Forms.ComboBox();
            this.tbWBSEXTRACOL1 = new System.Windows.Forms.TextBox();
            this.lbWBSEXTRACOL1 = new System.Windows.Forms.TextBox();
            this.cmbWBSQTY = new System.Windows.Forms.ComboBox();
            this.tbWBSQTY = new System.Windows.Forms.TextBox();
            this.lbWBSQTY = new System.Windows.Forms.TextBox();
            this.cmbWBSUNIT = new System.Windows.Forms.ComboBox();
            this.tbWBSUNIT = new System.Windows.Forms.TextBox();
            this.lbWBSUNIT = new System.Windows.Forms.TextBox();
            this.cmbWBSDESCRIPTION = new System.Windows.Forms.ComboBox();
            this.tbWBSDESCRIPTION = new System.Windows.Forms.TextBox();
            this.lbWBSDESCRIPTION = new System.Windows.Forms.TextBox();
            this.cmbWBSITEM = new System.Windows.Forms.ComboBox();
            this.tbWBSITEM = new System.Windows.Forms.TextBox();
            this.lbWBSITEM = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.tbCOLUMNTODELETEDURINGCOPY = new System.Windows.Forms.TextBox();
            this.lbCOLUMNTODELETEDURINGCOPY = new System.Windows.Forms.TextBox();
            this.tbSHEETTODUPLICATE = new System.Windows.Forms.TextBox();
            this.lbSHEETTODUPLICATE = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.btnREPARTPARAMSAVE = new System.Windows.Forms.Button();
            this.btnREPARTPARAMEDIT = new System.Windows.Forms.Button();
            this.cmbMINUTESEXTRACOL1 = new System.Windows.Forms.ComboBox();
            this.tbMINUTESEXTRACOL1 = new System.Windows.Forms.TextBox();
            this.lbMINUTESEXTRACOL1 = new System.Windows.Forms.TextBox();
            this.cmbMINUTESEXTRACOL4 = new System.Windows.Forms.ComboBox();
            this.tbMINUTESEXTRACOL4 = new System.Windows.Forms.TextBox();
            this.lbMINUTESEXTRACOL4 = new System.Windows.Forms.TextBox();
            this.cmbMINUTESEXTRACOL3 = new System.Windows.Forms.ComboBox();
            this.tbMINUTESEXTRACOL3 = new System.Windows.Forms.TextBox();
            this.lbMINUTESEXTRACOL3 = new System.Windows.Forms.TextBox();
            this.cmbMINUTESEXTRACOL2 = new System.Windows.Forms.ComboBox();
            this.tbMINUTESEXTRACOL2 = new System.Windows.Forms.TextBox();
            this.lbMINUTESEXTRACOL2 = new System.Windows.Forms.TextBox();
            this.tabTARGETORIGIN.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.acTO)).BeginInit();
            this.tabControl1.SuspendLayout();
            this.tabREPARTPARAM.SuspendLayout();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tabTARGETORIGIN
            // 
            this.tabTARGETORIGIN.Controls.Add(this.btnSAVE);
            this.tabTARGETORIGIN.Controls.Add(this.btnADD);
            this.tabTARGETORIGIN.Controls.Add(this.acTO);
            this.tabTARGETORIGIN.Location = new System.Drawing.Point(4, 33);
            this.tabTARGETORIGIN.Name = "tabTARGETORIGIN";
            this.tabTARGETORIGIN.Padding = new System.Windows.Forms.Padding(3);
            this.tabTARGETORIGIN.Size = new System.Drawing.Size(666, 886);
            this.tabTARGETORIGIN.TabIndex = 1;
            this.tabTARGETORIGIN.Text = "Origins";
            this.tabTARGETORIGIN.UseVisualStyleBackColor = true;
            // 
            // btnSAVE
            // 
            this.btnSAVE.Location = new System.Drawing.Point(120, 6);
            this.btnSAVE.Name = "btnSAVE";
            this.btnSAVE.Size = new System.Drawing.Size(114, 54);
            this.btnSAVE.TabIndex = 3;
            this.btnSAVE.Text = "Save";
            this.btnSAVE.UseVisualStyleBackColor = true;
            this.btnSAVE.Click += new System.EventHandler(this.BtnSAVE_Click);
            // 
            // btnADD
            // 
            this.btnADD.Location = new System.Drawing.Point(6, 6);
            this.btnADD.Name = "btnADD";
            this.btnADD.Size = new System.Drawing.Size(114, 54);
            this.btnADD.TabIndex = 2;
            this.btnADD.Text = "Add";
            this.btnADD.UseVisualStyleBackColor = true;
            this.btnADD.Click += new System.EventHandler(this.BtnADD_Click);
            // 
            // acTO
            // 
            this.acTO.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.acTO.Cursor = System.Windows.Forms.Cursors.Default;
            this.acTO.Location = new System.Drawing.Point(6, 66);
            this.acTO.Name = "acTO";
            this.acTO.Size = new System.Drawing.Size(654, 814);
            this.acTO.TabIndex = 0;
            this.acTO.Text = "accordionControl1";
            // 
            // tabControl1
            // 
            this.tabControl1.Controls.Add(this.tabTARGETORIGIN);
            this.tabControl1.Controls.Add(this.tabREPARTPARAM);
            this.tabControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControl1.Location = new System.Drawing.Point(0, 0);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(674, 923);
            this.tabControl1.TabIndex = 0;
            // 
            // tabREPARTPARAM
            // 
            this.tabREPARTPARAM.AutoScroll = true;
            this.tabREPARTPARAM.Controls.Add(this.cbREPARTSHOWDESC);
            this.tabREPARTPARAM.Controls.Add(this.panel1);
            this.tabREPARTPARAM.Controls.Add(this.btnREPARTPARAMSAVE);
            this.tabREPARTPARAM.Controls.Add(this.btnREPARTPARAMEDIT);
            this.tabREPARTPARAM.Location = new System.Drawing.Point(4, 33);
            this.tabREPARTPARAM.Name = "tabREPARTPARAM";
            this.tabREPARTPARAM.Size = new System.Drawing.Size(666, 886);
            this.tabREPARTPARAM.TabIndex = 2;
            this.tabREPARTPARAM.Text = "Parameters";
            this.tabREPARTPARAM.UseVisualStyleBackColor = true;
            // 
            // cbREPARTSHOWDESC
            // 
            this.cbREPARTSHOWDESC.AutoSize = true;
            this.cbREPARTSHOWDESC.Location = new System.Drawing.Point(263, 16);
            this.cbREPARTSHOWDESC.Name = "cbREPARTSHOWDESC";
            this.cbREPARTSHOWDESC.Size = new System.Drawing.Size(187, 29);
            this.cbREPARTSHOWDESC.TabIndex = 16;
            this.cbREPARTSHOWDESC.Text = "Show description";
            this.cbREPARTSHOWDESC.UseVisualStyleBackColor = true;
            this.cbREPARTSHOWDESC.CheckedChanged += new System.EventHandler(this.cbREPARTSHOWDESC_CheckedChanged);
            // 
            // panel1
            // 
            this.panel1.AutoScroll = true;
            this.panel1.Controls.Add(this.cmbMINUTESEXTRACOL4);
            this.panel1.Controls.Add(this.tbMINUTESEXTRACOL4);
            this.panel1.Controls.Add(this.lbMINUTESEXTRACOL4);
            this.panel1.Controls.Add(this.cmbMINUTESEXTRACOL3);
            this.panel1.Controls.Add(this.tbMINUTESEXTRACOL3);
            this.panel1.Controls.Add(this.lbMINUTESEXTRACOL3);
            this.panel1.Controls.Add(this.cmbMINUTESEXTRACOL2);
            this.panel1.Controls.Add(this.tbMINUTESEXTRACOL2);
            this.panel1.Controls.Add(this.lbMINUTESEXTRACOL2);
            this.panel1.Controls.Add(this.cmbMINUTESEXTRACOL1);
            this.panel1.Controls.Add(this.tbMINUTESEXTRACOL1);
            this.panel1.Controls.Add(this.lbMINUTESEXTRACOL1);
            this.panel1.Controls.Add(this.cmbMINUTESQUANTITY);
            this.panel1.Controls.Add(this.tbMINUTESQUANTITY);
            this.panel1.Controls.Add(this.lbMINUTESQUANTITY);
            this.panel1.Controls.Add(this.cmbMINUTESUNIT);
            this.panel1.Controls.Add(this.tbMINUTESUNIT);
            this.panel1.Controls.Add(this.lbMINUTESUNIT);
            this.panel1.Controls.Add(this.cmbMINUTESDESC);
            this.panel1.Controls.Add(this.tbMINUTESDESC);
            this.panel1.Controls.Add(this.lbMINUTESDESC);
            this.panel1.Controls.Add(this.label3);
            this.panel1.Controls.Add(this.tbWBSFIRSTLINETODUPLICATE);
            this.panel1.Controls.Add(this.lbFIRSTLINETODUPLICATE);
            this.panel1.Controls.Add(this.cmbWBSUNITARYSELLINGPRICE);
            this.panel1.Controls.Add(this.tbWBSUNITARYSELLINGPRICE);
            this.panel1.Controls.Add(this.lbWBSUNITARYSELLINGPRICE);
            this.panel1.Controls.Add(this.cmbWBSEXTRACOL4);
            this.panel1.Controls.Add(this.tbWBSEXTRACOL4);
            this.panel1.Controls.Add(this.lbWBSEXTRACOL4);
            this.panel1.Controls.Add(this.cmbWBSEXTRACOL3);
            this.panel1.Controls.Add(this.tbWBSEXTRACOL3);
            this.panel1.Controls.Add(this.lbWBSEXTRACOL3);
            this.panel1.Controls.Add(this.cmbWBSEXTRACOL2);
            this.panel1.Controls.Add(this.tbWBSEXTRACOL2);
            this.panel1.Controls.Add(this.lbWBSEXTRACOL2);
            this.panel1.Controls.Add(this.cmbWBSEXTRACOL1);
            this.panel1.Controls.Add(this.tbWBSEXTRACOL1);
            this.panel1.Controls.Add(this.lbWBSEXTRACOL1);
            this.panel1.Controls.Add(this.cmbWBSQTY);
            this.panel1.Controls.Add(this.tbWBSQTY);
            this.panel1.Controls.Add(this.lbWBSQTY);
            this.panel1.Controls.Add(this.cmbWBSUNIT);
            this.panel1.Controls.Add(this.tbWBSUNIT);
            this.panel1.Controls.Add(this.lbWBSUNIT);
            this.panel1.Controls.Add(this.cmbWBSDESCRIPTION);
            this.panel1.Controls.Add(this.tbWBSDESCRIPTION);
            this.panel1.Controls.Add(this.lbWBSDESCRIPTION);
            this.panel1.Controls.Add(this.cmbWBSITEM);
            this.panel1.Controls.Add(this.tbWBSITEM);
            this.panel1.Controls.Add(this.lbWBSITEM);
            this.panel1.Controls.Add(this.label2);
            this.panel1.Controls.Add(this.tbCOLUMNTODELETEDURINGCOPY);
            this.panel1.Controls.Add(this.lbCOLUMNTODELETEDURINGCOPY);
            this.panel1.Controls.Add(this.tbSHEETTODUPLICATE);
            this.panel1.Controls.Add(this.lbSHEETTODUPLICATE);
            this.panel1.Controls.Add(this.label1);
            this.panel1.Location = new System.Drawing.Point(3, 71);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(660, 1232);
            this.panel1.TabIndex = 4;
            // 
            // cmbMINUTESQUANTITY
            // 
            this.cmbMINUTESQUANTITY.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbMINUTESQUANTITY.FormattingEnabled = true;
            this.cmbMINUTESQUANTITY.Location = new System.Drawing.Point(478, 614);
            this.cmbMINUTESQUANTITY.Name = "cmbMINUTESQUANTITY";
            this.cmbMINUTESQUANTITY.Size = new System.Drawing.Size(178, 32);
            this.cmbMINUTESQUANTITY.TabIndex = 48;
            this.cmbMINUTESQUANTITY.SelectedIndexChanged += new System.EventHandler(this.RangeObjectCombo_SelectedIndexChanged);
            // 
            // tbMINUTESQUANTITY
            // 
            this.tbMINUTESQUANTITY.Location = new System.Drawing.Point(328, 615);
            this.tbMINUTESQUANTITY.Name = "tbMINUTESQUANTITY";
            this.tbMINUTESQUANTITY.ReadOnly = true;
            this.tbMINUTESQUANTITY.Size = new System.Drawing.Size(144, 29);
            this.tbMINUTESQUANTITY.TabIndex = 47;
            this.tbMINUTESQUANTITY.MouseClick += new System.Windows.Forms.MouseEventHandler(this.RangeTextBox_MouseClick);
            // 
            // lbMINUTESQUANTITY
            // 
            this.lbMINUTESQUANTITY.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.lbMINUTESQUANTITY.Location = new System.Drawing.Point(4, 618);
            this.lbMINUTESQUANTITY.Name = "lbMINUTESQUANTITY";
            this.lbMINUTESQUANTITY.Size = new System.Drawing.Size(320, 22);
            this.lbMINUTESQUANTITY.TabIndex = 46;
            this.lbMINUTESQUANTITY.Text = "Quantity column";
            // 
            // cmbMINUTESUNIT
            // 
            this.cmbMINUTESUNIT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbMINUTESUNIT.FormattingEnabled = true;
            this.cmbMINUTESUNIT.Location = new System.Drawing.Point(478, 579);
            this.cmbMINUTESUNIT.Name = "cmbMINUTESUNIT";
            this.cmbMINUTESUNIT.Size = new System.Drawing.Size(178, 32);
            this.cmbMINUTESUNIT.TabIndex = 45;
            this.cmbMINUTESUNIT.SelectedIndexChanged += new System.EventHandler(this.RangeObjectCombo_SelectedIndexChanged);
            // 
            // tbMINUTESUNIT
            // 
            this.tbMINUTESUNIT.Location = new System.Drawing.Point(328, 580);
            this.tbMINUTESUNIT.Name = "tbMINUTESUNIT";
            this.tbMINUTESUNIT.ReadOnly = true;
            this.tbMINUTESUNIT.Size = new System.Drawing.Size(144, 29);
            this.tbMINUTESUNIT.TabIndex = 44;
            this.tbMINUTESUNIT.MouseClick += new System.Windows.Forms.MouseEventHandler(this.RangeTextBox_MouseClick);
            // 
            // lbMINUTESUNIT
            // 
            this.lbMINUTESUNIT.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.lbMINUTESUNIT.Location = new System.Drawing.Point(4, 583);
            this.lbMINUTESUNIT.Name = "lbMINUTESUNIT";
            this.lbMINUTESUNIT.Size = new System.Drawing.Size(320, 22);
            this.lbMINUTESUNIT.TabIndex = 43;
            this.lbMINUTESUNIT.Text = "Unit column";
            // 
            // cmbMINUTESDESC
            // 
            this.cmbMINUTESDESC.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbMINUTESDESC.FormattingEnabled = true;
            this.cmbMINUTESDESC.Location = new System.Drawing.Point(478, 543);
            this.cmbMINUTESDESC.Name = "cmbMINUTESDESC";
            this.cmbMINUTESDESC.Size = new System.Drawing.Size(178, 32);
            this.cmbMINUTESDESC.TabIndex = 42;
            this.cmbMINUTESDESC.SelectedIndexChanged += new System.EventHandler(this.RangeObjectCombo_SelectedIndexChanged);
            // 
            // tbMINUTESDESC
            // 
            this.tbMINUTESDESC.Location = new System.Drawing.Point(328, 544);
            this.tbMINUTESDESC.Name = "tbMINUTESDESC";
            this.tbMINUTESDESC.ReadOnly = true;
            this.tbMINUTESDESC.Size = new System.Drawing.Size(144, 29);
            this.tbMINUTESDESC.TabIndex = 41;
            this.tbMINUTESDESC.MouseClick += new System.Windows.Forms.MouseEventHandler(this.RangeTextBox_MouseClick);
            // 
            // lbMINUTESDESC
            // 
            this.lbMINUTESDESC.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.lbMINUTESDESC.Location = new System.Drawing.Point(4, 547);
            this.lbMINUTESDESC.Name = "lbMINUTESDESC";
            this.lbMINUTESDESC.Size = new System.Drawing.Size(320, 22);
            this.lbMINUTESDESC.TabIndex = 40;
            this.lbMINUTESDESC.Text = "Description column";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.142858F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label3.ForeColor = System.Drawing.SystemColors.MenuHighlight;
            this.label3.Location = new System.Drawing.Point(3, 519);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(88, 25);
            this.label3.TabIndex = 39;
            this.label3.Text = "Minutes";
            // 
            // tbWBSFIRSTLINETODUPLICATE
            // 
            this.tbWBSFIRSTLINETODUPLICATE.Location = new System.Drawing.Point(329, 442);
            this.tbWBSFIRSTLINETODUPLICATE.Name = "tbWBSFIRSTLINETODUPLICATE";
            this.tbWBSFIRSTLINETODUPLICATE.ReadOnly = true;
            this.tbWBSFIRSTLINETODUPLICATE.Size = new System.Drawing.Size(144, 29);
            this.tbWBSFIRSTLINETODUPLICATE.TabIndex = 38;
            this.tbWBSFIRSTLINETODUPLICATE.MouseClick += new System.Windows.Forms.MouseEventHandler(this.RangeTextBox_MouseClick);
            // 
            // lbFIRSTLINETODUPLICATE
            // 
            this.lbFIRSTLINETODUPLICATE.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.lbFIRSTLINETODUPLICATE.Location = new System.Drawing.Point(5, 445);
            this.lbFIRSTLINETODUPLICATE.Name = "lbFIRSTLINETODUPLICATE";
            this.lbFIRSTLINETODUPLICATE.Size = new System.Drawing.Size(320, 22);
            this.lbFIRSTLINETODUPLICATE.TabIndex = 37;
            this.lbFIRSTLINETODUPLICATE.Text = "First line to duplicate";
            // 
            // cmbWBSUNITARYSELLINGPRICE
            // 
            this.cmbWBSUNITARYSELLINGPRICE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbWBSUNITARYSELLINGPRICE.FormattingEnabled = true;
            this.cmbWBSUNITARYSELLINGPRICE.Location = new System.Drawing.Point(479, 407);
            this.cmbWBSUNITARYSELLINGPRICE.Name = "cmbWBSUNITARYSELLINGPRICE";
            this.cmbWBSUNITARYSELLINGPRICE.Size = new System.Drawing.Size(178, 32);
            this.cmbWBSUNITARYSELLINGPRICE.TabIndex = 36;
            this.cmbWBSUNITARYSELLINGPRICE.SelectedIndexChanged += new System.EventHandler(this.RangeObjectCombo_SelectedIndexChanged);
            // 
            // tbWBSUNITARYSELLINGPRICE
            // 
            this.tbWBSUNITARYSELLINGPRICE.Location = new System.Drawing.Point(329, 408);
            this.tbWBSUNITARYSELLINGPRICE.Name = "tbWBSUNITARYSELLINGPRICE";
            this.tbWBSUNITARYSELLINGPRICE.ReadOnly = true;
            this.tbWBSUNITARYSELLINGPRICE.Size = new System.Drawing.Size(144, 29);
            this.tbWBSUNITARYSELLINGPRICE.TabIndex = 35;
            this.tbWBSUNITARYSELLINGPRICE.MouseClick += new System.Windows.Forms.MouseEventHandler(this.RangeTextBox_MouseClick);
            // 
            // lbWBSUNITARYSELLINGPRICE
            // 
            this.lbWBSUNITARYSELLINGPRICE.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.lbWBSUNITARYSELLINGPRICE.Location = new System.Drawing.Point(5, 411);
            this.lbWBSUNITARYSELLINGPRICE.Name = "lbWBSUNITARYSELLINGPRICE";
            this.lbWBSUNITARYSELLINGPRICE.Size = new System.Drawing.Size(320, 22);
            this.lbWBSUNITARYSELLINGPRICE.TabIndex = 34;
            this.lbWBSUNITARYSELLINGPRICE.Text = "Unitary selling price";
            // 
            // cmbWBSEXTRACOL4
            // 
            this.cmbWBSEXTRACOL4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbWBSEXTRACOL4.FormattingEnabled = true;
            this.cmbWBSEXTRACOL4.Location = new System.Drawing.Point(479, 373);
            this.cmbWBSEXTRACOL4.Name = "cmbWBSEXTRACOL4";
            this.cmbWBSEXTRACOL4.Size = new System.Drawing.Size(178, 32);
            this.cmbWBSEXTRACOL4.TabIndex = 33;
            this.cmbWBSEXTRACOL4.SelectedIndexChanged += new System.EventHandler(this.RangeObjectCombo_SelectedIndexChanged);
            // 
            // tbWBSEXTRACOL4
            // 
            this.tbWBSEXTRACOL4.Location = new System.Drawing.Point(329, 374);
            this.tbWBSEXTRACOL4.Name = "tbWBSEXTRACOL4";
            this.tbWBSEXTRACOL4.ReadOnly = true;
            this.tbWBSEXTRACOL4.Size = new System.Drawing.Size(144, 29);
            this.tbWBSEXTRACOL4.TabIndex = 32;
            this.tbWBSEXTRACOL4.MouseClick += new System.Windows.Forms.MouseEventHandler(this.RangeTextBox_MouseClick);
            // 
            // lbWBSEXTRACOL4
            // 
            this.lbWBSEXTRACOL4.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.lbWBSEXTRACOL4.Location = new System.Drawing.Point(5, 377);
            this.lbWBSEXTRACOL4.Name = "lbWBSEXTRACOL4";
            this.lbWBSEXTRACOL4.Size = new System.Drawing.Size(320, 22);
            this.lbWBSEXTRACOL4.TabIndex = 31;
            this.lbWBSEXTRACOL4.Text = "Forth extra data";
            // 
            // cmbWBSEXTRACOL3
            // 
            this.cmbWBSEXTRACOL3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbWBSEXTRACOL3.FormattingEnabled = true;
            this.cmbWBSEXTRACOL3.Location = new System.Drawing.Point(479, 339);
            this.cmbWBSEXTRACOL3.Name = "cmbWBSEXTRACOL3";
            this.cmbWBSEXTRACOL3.Size = new System.Drawing.Size(178, 32);
            this.cmbWBSEXTRACOL3.TabIndex = 30;
            this.cmbWBSEXTRACOL3.SelectedIndexChanged += new System.EventHandler(this.RangeObjectCombo_SelectedIndexChanged);
            // 
            // tbWBSEXTRACOL3
            // 
            this.tbWBSEXTRACOL3.Location = new System.Drawing.Point(329, 340);
            this.tbWBSEXTRACOL3.Name = "tbWBSEXTRACOL3";
            this.tbWBSEXTRACOL3.ReadOnly = true;
            this.tbWBSEXTRACOL3.Size = new System.Drawing.Size(144, 29);
            this.tbWBSEXTRACOL3.TabIndex = 29;
            this.tbWBSEXTRACOL3.MouseClick += new System.Windows.Forms.MouseEventHandler(this.RangeTextBox_MouseClick);
            // 
            // lbWBSEXTRACOL3
            // 
            this.lbWBSEXTRACOL3.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.lbWBSEXTRACOL3.Location = new System.Drawing.Point(5, 343);
            this.lbWBSEXTRACOL3.Name = "lbWBSEXTRACOL3";
            this.lbWBSEXTRACOL3.Size = new System.Drawing.Size(320, 22);
            this.lbWBSEXTRACOL3.TabIndex = 28;
            this.lbWBSEXTRACOL3.Text = "Third extra data";
            // 
            // cmbWBSEXTRACOL2
            // 
            this.cmbWBSEXTRACOL2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbWBSEXTRACOL2.FormattingEnabled = true;
            this.cmbWBSEXTRACOL2.Location = new System.Drawing.Point(479, 304);
            this.cmbWBSEXTRACOL2.Name = "cmbWBSEXTRACOL2";
            this.cmbWBSEXTRACOL2.Size = new System.Drawing.Size(178, 32);
            this.cmbWBSEXTRACOL2.TabIndex = 27;
            this.cmbWBSEXTRACOL2.SelectedIndexChanged += new System.EventHandler(this.RangeObjectCombo_SelectedIndexChanged);
            // 
            // tbWBSEXTRACOL2
            // 
            this.tbWBSEXTRACOL2.Location = new System.Drawing.Point(329, 305);
            this.tbWBSEXTRACOL2.Name = "tbWBSEXTRACOL2";
            this.tbWBSEXTRACOL2.ReadOnly = true;
            this.tbWBSEXTRACOL2.Size = new System.Drawing.Size(144, 29);
            this.tbWBSEXTRACOL2.TabIndex = 26;
            this.tbWBSEXTRACOL2.MouseClick += new System.Windows.Forms.MouseEventHandler(this.RangeTextBox_MouseClick);
            // 
            // lbWBSEXTRACOL2
            // 
            this.lbWBSEXTRACOL2.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.lbWBSEXTRACOL2.Location = new System.Drawing.Point(5, 308);
            this.lbWBSEXTRACOL2.Name = "lbWBSEXTRACOL2";
            this.lbWBSEXTRACOL2.Size = new System.Drawing.Size(320, 22);
            this.lbWBSEXTRACOL2.TabIndex = 25;
            this.lbWBSEXTRACOL2.Text = "Second extra data";
            // 
            // cmbWBSEXTRACOL1
            // 
            this.cmbWBSEXTRACOL1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbWBSEXTRACOL1.FormattingEnabled = true;
            this.cmbWBSEXTRACOL1.Location = new System.Drawing.Point(479, 268);
            this.cmbWBSEXTRACOL1.Name = "cmbWBSEXTRACOL1";
            this.cmbWBSEXTRACOL1.Size = new System.Drawing.Size(178, 32);
            this.cmbWBSEXTRACOL1.TabIndex = 24;
            this.cmbWBSEXTRACOL1.SelectedIndexChanged += new System.EventHandler(this.RangeObjectCombo_SelectedIndexChanged);
            // 
            // tbWBSEXTRACOL1
            // 
            this.tbWBSEXTRACOL1.Location = new System.Drawing.Point(329, 269);
            this.tbWBSEXTRACOL1.Name = "tbWBSEXTRACOL1";
            this.tbWBSEXTRACOL1.ReadOnly = true;
            this.tbWBSEXTRACOL1.Size = new System.Drawing.Size(144, 29);
            this.tbWBSEXTRACOL1.TabIndex = 23;
            this.tbWBSEXTRACOL1.MouseClick += new System.Windows.Forms.MouseEventHandler(this.RangeTextBox_MouseClick);
            // 
            // lbWBSEXTRACOL1
            // 
            this.lbWBSEXTRACOL1.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.lbWBSEXTRACOL1.Location = new System.Drawing.Point(5, 272);
            this.lbWBSEXTRACOL1.Name = "lbWBSEXTRACOL1";
            this.lbWBSEXTRACOL1.Size = new System.Drawing.Size(320, 22);
            this.lbWBSEXTRACOL1.TabIndex = 22;
            this.lbWBSEXTRACOL1.Text = "First extra data";
            // 
            // cmbWBSQTY
            // 
            this.cmbWBSQTY.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbWBSQTY.FormattingEnabled = true;
            this.cmbWBSQTY.Location = new System.Drawing.Point(479, 233);
            this.cmbWBSQTY.Name = "cmbWBSQTY";
            this.cmbWBSQTY.Size = new System.Drawing.Size(178, 32);
            this.cmbWBSQTY.TabIndex = 21;
            this.cmbWBSQTY.SelectedIndexChanged += new System.EventHandler(this.RangeObjectCombo_SelectedIndexChanged);
            // 
            // tbWBSQTY
            // 
            this.tbWBSQTY.Location = new System.Drawing.Point(329, 234);
            this.tbWBSQTY.Name = "tbWBSQTY";
            this.tbWBSQTY.ReadOnly = true;
            this.tbWBSQTY.Size = new System.Drawing.Size(144, 29);
            this.tbWBSQTY.TabIndex = 20;
            this.tbWBSQTY.MouseClick += new System.Windows.Forms.MouseEventHandler(this.RangeTextBox_MouseClick);
            // 
            // lbWBSQTY
            // 
            this.lbWBSQTY.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.lbWBSQTY.Location = new System.Drawing.Point(5, 237);
            this.lbWBSQTY.Name = "lbWBSQTY";
            this.lbWBSQTY.Size = new System.Drawing.Size(320, 22);
            this.lbWBSQTY.TabIndex = 19;
            this.lbWBSQTY.Text = "Quantity";
            // 
            // cmbWBSUNIT
            // 
            this.cmbWBSUNIT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbWBSUNIT.FormattingEnabled = true;
            this.cmbWBSUNIT.Location = new System.Drawing.Point(479, 199);
            this.cmbWBSUNIT.Name = "cmbWBSUNIT";
            this.cmbWBSUNIT.Size = new System.Drawing.Size(178, 32);
            this.cmbWBSUNIT.TabIndex = 18;
            this.cmbWBSUNIT.SelectedIndexChanged += new System.EventHandler(this.RangeObjectCombo_SelectedIndexChanged);
            // 
            // tbWBSUNIT
            // 
            this.tbWBSUNIT.Location = new System.Drawing.Point(329, 200);
            this.tbWBSUNIT.Name = "tbWBSUNIT";
            this.tbWBSUNIT.ReadOnly = true;
            this.tbWBSUNIT.Size = new System.Drawing.Size(144, 29);
            this.tbWBSUNIT.TabIndex = 17;
            this.tbWBSUNIT.MouseClick += new System.Windows.Forms.MouseEventHandler(this.RangeTextBox_MouseClick);
            // 
            // lbWBSUNIT
            // 
            this.lbWBSUNIT.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.lbWBSUNIT.Location = new System.Drawing.Point(5, 203);
            this.lbWBSUNIT.Name = "lbWBSUNIT";
            this.lbWBSUNIT.Size = new System.Drawing.Size(320, 22);
            this.lbWBSUNIT.TabIndex = 16;
            this.lbWBSUNIT.Text = "Unit";
            // 
            // cmbWBSDESCRIPTION
            // 
            this.cmbWBSDESCRIPTION.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbWBSDESCRIPTION.FormattingEnabled = true;
            this.cmbWBSDESCRIPTION.Location = new System.Drawing.Point(479, 164);
            this.cmbWBSDESCRIPTION.Name = "cmbWBSDESCRIPTION";
            this.cmbWBSDESCRIPTION.Size = new System.Drawing.Size(178, 32);
            this.cmbWBSDESCRIPTION.TabIndex = 15;
            this.cmbWBSDESCRIPTION.SelectedIndexChanged += new System.EventHandler(this.RangeObjectCombo_SelectedIndexChanged);
            // 
            // tbWBSDESCRIPTION
            // 
            this.tbWBSDESCRIPTION.Location = new System.Drawing.Point(329, 165);
            this.tbWBSDESCRIPTION.Name = "tbWBSDESCRIPTION";
            this.tbWBSDESCRIPTION.ReadOnly = true;
            this.tbWBSDESCRIPTION.Size = new System.Drawing.Size(144, 29);
            this.tbWBSDESCRIPTION.TabIndex = 14;
            this.tbWBSDESCRIPTION.MouseClick += new System.Windows.Forms.MouseEventHandler(this.RangeTextBox_MouseClick);
            // 
            // lbWBSDESCRIPTION
            // 
            this.lbWBSDESCRIPTION.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.lbWBSDESCRIPTION.Location = new System.Drawing.Point(5, 168);
            this.lbWBSDESCRIPTION.Name = "lbWBSDESCRIPTION";
            this.lbWBSDESCRIPTION.Size = new System.Drawing.Size(320, 22);
            this.lbWBSDESCRIPTION.TabIndex = 13;
            this.lbWBSDESCRIPTION.Text = "Description";
            // 
            // cmbWBSITEM
            // 
            this.cmbWBSITEM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbWBSITEM.FormattingEnabled = true;
            this.cmbWBSITEM.Location = new System.Drawing.Point(479, 128);
            this.cmbWBSITEM.Name = "cmbWBSITEM";
            this.cmbWBSITEM.Size = new System.Drawing.Size(178, 32);
            this.cmbWBSITEM.TabIndex = 12;
            this.cmbWBSITEM.SelectedIndexChanged += new System.EventHandler(this.RangeObjectCombo_SelectedIndexChanged);
            // 
            // tbWBSITEM
            // 
            this.tbWBSITEM.Location = new System.Drawing.Point(329, 129);
            this.tbWBSITEM.Name = "tbWBSITEM";
            this.tbWBSITEM.ReadOnly = true;
            this.tbWBSITEM.Size = new System.Drawing.Size(144, 29);
            this.tbWBSITEM.TabIndex = 11;
            this.tbWBSITEM.MouseClick += new System.Windows.Forms.MouseEventHandler(this.RangeTextBox_MouseClick);
            // 
            // lbWBSITEM
            // 
            this.lbWBSITEM.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.lbWBSITEM.Location = new System.Drawing.Point(5, 132);
            this.lbWBSITEM.Name = "lbWBSITEM";
            this.lbWBSITEM.Size = new System.Drawing.Size(320, 22);
            this.lbWBSITEM.TabIndex = 10;
            this.lbWBSITEM.Text = "Item";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.142858F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label2.ForeColor = System.Drawing.SystemColors.MenuHighlight;
            this.label2.Location = new System.Drawing.Point(0, 104);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(62, 25);
            this.label2.TabIndex = 9;
            this.label2.Text = "WBS";
            // 
            // tbCOLUMNTODELETEDURINGCOPY
            // 
            this.tbCOLUMNTODELETEDURINGCOPY.Location = new System.Drawing.Point(329, 63);
            this.tbCOLUMNTODELETEDURINGCOPY.Name = "tbCOLUMNTODELETEDURINGCOPY";
            this.tbCOLUMNTODELETEDURINGCOPY.ReadOnly = true;
            this.tbCOLUMNTODELETEDURINGCOPY.Size = new System.Drawing.Size(144, 29);
            this.tbCOLUMNTODELETEDURINGCOPY.TabIndex = 8;
            this.tbCOLUMNTODELETEDURINGCOPY.MouseClick += new System.Windows.Forms.MouseEventHandler(this.RangeTextBox_MouseClick);
            // 
            // lbCOLUMNTODELETEDURINGCOPY
            // 
            this.lbCOLUMNTODELETEDURINGCOPY.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.lbCOLUMNTODELETEDURINGCOPY.Location = new System.Drawing.Point(5, 66);
            this.lbCOLUMNTODELETEDURINGCOPY.Name = "lbCOLUMNTODELETEDURINGCOPY";
            this.lbCOLUMNTODELETEDURINGCOPY.Size = new System.Drawing.Size(320, 22);
            this.lbCOLUMNTODELETEDURINGCOPY.TabIndex = 7;
            this.lbCOLUMNTODELETEDURINGCOPY.Text = "ColumnToDeleteDuringCopy";
            // 
            // tbSHEETTODUPLICATE
            // 
            this.tbSHEETTODUPLICATE.Location = new System.Drawing.Point(329, 28);
            this.tbSHEETTODUPLICATE.Name = "tbSHEETTODUPLICATE";
            this.tbSHEETTODUPLICATE.ReadOnly = true;
            this.tbSHEETTODUPLICATE.Size = new System.Drawing.Size(144, 29);
            this.tbSHEETTODUPLICATE.TabIndex = 6;
            // 
            // lbSHEETTODUPLICATE
            // 
            this.lbSHEETTODUPLICATE.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.lbSHEETTODUPLICATE.Location = new System.Drawing.Point(5, 31);
            this.lbSHEETTODUPLICATE.Name = "lbSHEETTODUPLICATE";
            this.lbSHEETTODUPLICATE.Size = new System.Drawing.Size(320, 22);
            this.lbSHEETTODUPLICATE.TabIndex = 5;
            this.lbSHEETTODUPLICATE.Text = "Sheet to duplicate";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.142858F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.ForeColor = System.Drawing.SystemColors.MenuHighlight;
            this.label1.Location = new System.Drawing.Point(0, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(199, 25);
            this.label1.TabIndex = 4;
            this.label1.Text = "Sheet\'s parameters";
            // 
            // btnREPARTPARAMSAVE
            // 
            this.btnREPARTPARAMSAVE.Location = new System.Drawing.Point(121, 3);
            this.btnREPARTPARAMSAVE.Name = "btnREPARTPARAMSAVE";
            this.btnREPARTPARAMSAVE.Size = new System.Drawing.Size(112, 53);
            this.btnREPARTPARAMSAVE.TabIndex = 3;
            this.btnREPARTPARAMSAVE.Text = "Save";
            this.btnREPARTPARAMSAVE.UseVisualStyleBackColor = true;
            this.btnREPARTPARAMSAVE.Click += new System.EventHandler(this.btnREPARTPARAMSAVE_Click);
            // 
            // btnREPARTPARAMEDIT
            // 
            this.btnREPARTPARAMEDIT.Location = new System.Drawing.Point(3, 3);
            this.btnREPARTPARAMEDIT.Name = "btnREPARTPARAMEDIT";
            this.btnREPARTPARAMEDIT.Size = new System.Drawing.Size(112, 53);
            this.btnREPARTPARAMEDIT.TabIndex = 1;
            this.btnREPARTPARAMEDIT.Text = "Edit";
            this.btnREPARTPARAMEDIT.UseVisualStyleBackColor = true;
            // 
            // cmbMINUTESEXTRACOL1
            // 
            this.cmbMINUTESEXTRACOL1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbMINUTESEXTRACOL1.FormattingEnabled = true;
            this.cmbMINUTESEXTRACOL1.Location = new System.Drawing.Point(478, 649);
            this.cmbMINUTESEXTRACOL1.Name = "cmbMINUTESEXTRACOL1";
            this.cmbMINUTESEXTRACOL1.Size = new System.Drawing.Size(178, 32);
            this.cmbMINUTESEXTRACOL1.TabIndex = 51;
            // 
            // tbMINUTESEXTRACOL1
            // 
            this.tbMINUTESEXTRACOL1.Location = new System.Drawing.Point(328, 650);
            this.tbMINUTESEXTRACOL1.Name = "tbMINUTESEXTRACOL1";
            this.tbMINUTESEXTRACOL1.ReadOnly = true;
            this.tbMINUTESEXTRACOL1.Size = new System.Drawing.Size(144, 29);
            this.tbMINUTESEXTRACOL1.TabIndex = 50;
            // 
            // lbMINUTESEXTRACOL1
            // 
            this.lbMINUTESEXTRACOL1.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.lbMINUTESEXTRACOL1.Location = new System.Drawing.Point(4, 653);
            this.lbMINUTESEXTRACOL1.Name = "lbMINUTESEXTRACOL1";
            this.lbMINUTESEXTRACOL1.Size = new System.Drawing.Size(320, 22);
            this.lbMINUTESEXTRACOL1.TabIndex = 49;
            this.lbMINUTESEXTRACOL1.Text = "First extra column";
            // 
            // cmbMINUTESEXTRACOL4
            // 
            this.cmbMINUTESEXTRACOL4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbMINUTESEXTRACOL4.FormattingEnabled = true;
            this.cmbMINUTESEXTRACOL4.Location = new System.Drawing.Point(478, 755);
            this.cmbMINUTESEXTRACOL4.Name = "cmbMINUTESEXTRACOL4";
            this.cmbMINUTESEXTRACOL4.Size = new System.Drawing.Size(178, 32);
            this.cmbMINUTESEXTRACOL4.TabIndex = 60;
            // 
            // tbMINUTESEXTRACOL4
            // 
            this.tbMINUTESEXTRACOL4.Location = new System.Drawing.Point(328, 756);
            this.tbMINUTESEXTRACOL4.Name = "tbMINUTESEXTRACOL4";
            this.tbMINUTESEXTRACOL4.ReadOnly = true;
            this.tbMINUTESEXTRACOL4.Size = new System.Drawing.Size(144, 29);
            this.tbMINUTESEXTRACOL4.TabIndex = 59;
            // 
            // lbMINUTESEXTRACOL4
            // 
            this.lbMINUTESEXTRACOL4.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.lbMINUTESEXTRACOL4.Location = new System.Drawing.Point(4, 759);
            this.lbMINUTESEXTRACOL4.Name = "lbMINUTESEXTRACOL4";
            this.lbMINUTESEXTRACOL4.Size = new System.Drawing.Size(320, 22);
            this.lbMINUTESEXTRACOL4.TabIndex = 58;
            this.lbMINUTESEXTRACOL4.Text = "Quantity column";
            // 
            // cmbMINUTESEXTRACOL3
            // 
            this.cmbMINUTESEXTRACOL3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbMINUTESEXTRACOL3.FormattingEnabled = true;
            this.cmbMINUTESEXTRACOL3.Location = new System.Drawing.Point(478, 720);
            this.cmbMINUTESEXTRACOL3.Name = "cmbMINUTESEXTRACOL3";
            this.cmbMINUTESEXTRACOL3.Size = new System.Drawing.Size(178, 32);
            this.cmbMINUTESEXTRACOL3.TabIndex = 57;
            // 
            // tbMINUTESEXTRACOL3
            // 
            this.tbMINUTESEXTRACOL3.Location = new System.Drawing.Point(328, 721);
            this.tbMINUTESEXTRACOL3.Name = "tbMINUTESEXTRACOL3";
            this.tbMINUTESEXTRACOL3.ReadOnly = true;
            this.tbMINUTESEXTRACOL3.Size = new System.Drawing.Size(144, 29);
            this.tbMINUTESEXTRACOL3.TabIndex = 56;
            // 
            // lbMINUTESEXTRACOL3
            // 
            this.lbMINUTESEXTRACOL3.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.lbMINUTESEXTRACOL3.Location = new System.Drawing.Point(4, 724);
            this.lbMINUTESEXTRACOL3.Name = "lbMINUTESEXTRACOL3";
            this.lbMINUTESEXTRACOL3.Size = new System.Drawing.Size(320, 22);
            this.lbMINUTESEXTRACOL3.TabIndex = 55;
            this.lbMINUTESEXTRACOL3.Text = "Third extra column";
            // 
            // cmbMINUTESEXTRACOL2
            // 
            this.cmbMINUTESEXTRACOL2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbMINUTESEXTRACOL2.FormattingEnabled = true;
            this.cmbMINUTESEXTRACOL2.Location = new System.Drawing.Point(478, 684);
            this.cmbMINUTESEXTRACOL2.Name = "cmbMINUTESEXTRACOL2";
            this.cmbMINUTESEXTRACOL2.Size = new System.Drawing.Size(178, 32);
            this.cmbMINUTESEXTRACOL2.TabIndex = 54;
            // 
            // tbMINUTESEXTRACOL2
            // 
            this.tbMINUTESEXTRACOL2.Location = new System.Drawing.Point(328, 685);
            this.tbMINUTESEXTRACOL2.Name = "tbMINUTESEXTRACOL2";
            this.tbMINUTESEXTRACOL2.ReadOnly = true;
            this.tbMINUTESEXTRACOL2.Size = new System.Drawing.Size(144, 29);
            this.tbMINUTESEXTRACOL2.TabIndex = 53;
            // 
            // lbMINUTESEXTRACOL2
            // 
            this.lbMINUTESEXTRACOL2.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.lbMINUTESEXTRACOL2.Location = new System.Drawing.Point(4, 688);
            this.lbMINUTESEXTRACOL2.Name = "lbMINUTESEXTRACOL2";
            this.lbMINUTESEXTRACOL2.Size = new System.Drawing.Size(320, 22);
            this.lbMINUTESEXTRACOL2.TabIndex = 52;
            this.lbMINUTESEXTRACOL2.Text = "Second extra column";
            // 
            // ucTaskPanePricingTool
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(11F, 24F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tabControl1);
            this.Name = "ucTaskPanePricingTool";
            this.Size = new System.Drawing.Size(674, 923);
            this.SizeChanged += new System.EventHandler(this.ucTaskPanePricingTool_SizeChanged);
            this.tabTARGETORIGIN.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.acTO)).EndInit();
            this.tabControl1.ResumeLayout(false);
            this.tabREPARTPARAM.ResumeLayout(false);
            this.tabREPARTPARAM.PerformLayout();
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.ComponentModel.BackgroundWorker backgroundWorker1;
        private System.ComponentModel.BackgroundWorker backgroundWorker2;
        private System.Windows.Forms.TabPage tabTARGETORIGIN;
        private System.Windows.Forms.Button btnSAVE;
        private System.Windows.Forms.Button btnADD;
        private DevExpress.XtraBars.Navigation.AccordionControl acTO;
        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.TabPage tabREPARTPARAM;
        private System.Windows.Forms.Button btnREPARTPARAMEDIT;
        private System.Windows.Forms.Button btnREPARTPARAMSAVE;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.TextBox lbSHEETTODUPLICATE;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox tbSHEETTODUPLICATE;
        private System.Windows.Forms.TextBox tbCOLUMNTODELETEDURINGCOPY;
        private System.Windows.Forms.TextBox lbCOLUMNTODELETEDURINGCOPY;
        private System.Windows.Forms.ComboBox cmbWBSITEM;
        private System.Windows.Forms.TextBox tbWBSITEM;
        private System.Windows.Forms.TextBox lbWBSITEM;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.ComboBox cmbWBSDESCRIPTION;
        private System.Windows.Forms.TextBox tbWBSDESCRIPTION;
        private System.Windows.Forms.TextBox lbWBSDESCRIPTION;
        public System.Windows.Forms.CheckBox cbREPARTSHOWDESC;
        private System.Windows.Forms.ComboBox cmbWBSUNIT;
        private System.Windows.Forms.TextBox tbWBSUNIT;
        private System.Windows.Forms.TextBox lbWBSUNIT;
        private System.Windows.Forms.ComboBox cmbWBSQTY;
        private System.Windows.Forms.TextBox tbWBSQTY;
        private System.Windows.Forms.TextBox lbWBSQTY;
        private System.Windows.Forms.ComboBox cmbWBSEXTRACOL4;
        private System.Windows.Forms.TextBox tbWBSEXTRACOL4;
        private System.Windows.Forms.TextBox lbWBSEXTRACOL4;
        private System.Windows.Forms.ComboBox cmbWBSEXTRACOL3;
        private System.Windows.Forms.TextBox tbWBSEXTRACOL3;
        private System.Windows.Forms.TextBox lbWBSEXTRACOL3;
        private System.Windows.Forms.ComboBox cmbWBSEXTRACOL2;
        private System.Windows.Forms.TextBox tbWBSEXTRACOL2;
        private System.Windows.Forms.TextBox lbWBSEXTRACOL2;
        private System.Windows.Forms.ComboBox cmbWBSEXTRACOL1;
        private System.Windows.Forms.TextBox tbWBSEXTRACOL1;
        private System.Windows.Forms.TextBox lbWBSEXTRACOL1;
        private System.Windows.Forms.TextBox tbWBSFIRSTLINETODUPLICATE;
        private System.Windows.Forms.TextBox lbFIRSTLINETODUPLICATE;
        private System.Windows.Forms.ComboBox cmbWBSUNITARYSELLINGPRICE;
        private System.Windows.Forms.TextBox tbWBSUNITARYSELLINGPRICE;
        private System.Windows.Forms.TextBox lbWBSUNITARYSELLINGPRICE;
        private System.Windows.Forms.ComboBox cmbMINUTESDESC;
        private System.Windows.Forms.TextBox tbMINUTESDESC;
        private System.Windows.Forms.TextBox lbMINUTESDESC;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.ComboBox cmbMINUTESQUANTITY;
        private System.Windows.Forms.TextBox tbMINUTESQUANTITY;
        private System.Windows.Forms.TextBox lbMINUTESQUANTITY;
        private System.Windows.Forms.ComboBox cmbMINUTESUNIT;
        private System.Windows.Forms.TextBox tbMINUTESUNIT;
        private System.Windows.Forms.TextBox lbMINUTESUNIT;
        private System.Windows.Forms.ComboBox cmbMINUTESEXTRACOL4;
        private System.Windows.Forms.TextBox tbMINUTESEXTRACOL4;
        private System.Windows.Forms.TextBox lbMINUTESEXTRACOL4;
        private System.Windows.Forms.ComboBox cmbMINUTESEXTRACOL3;
        private System.Windows.Forms.TextBox tbMINUTESEXTRACOL3;
        private System.Windows.Forms.TextBox lbMINUTESEXTRACOL3;
        private System.Windows.Forms.ComboBox cmbMINUTESEXTRACOL2;
        private System.Windows.Forms.TextBox tbMINUTESEXTRACOL2;
        private System.Windows.Forms.TextBox lbMINUTESEXTRACOL2;
        private System.Windows.Forms.ComboBox cmbMINUTESEXTRACOL1;
        private System.Windows.Forms.TextBox tbMINUTESEXTRACOL1;
        private System.Windows.Forms.TextBox lbMINUTESEXTRACOL1;

        private void LoadDictionaryOfColumns()
        {
            wbsColumnsWithoutDescription.Clear();
            wbsColumnsWithDescription.Clear();
            minutesColumnsWithoutDescription.Clear();
            minutesColumnsWithDescription.Clear();


            String json1 = Global.ParameterGetAsString(Global.Repart_WBSMnemonicList);
            String json2 = Global.ParameterGetAsString(Global.Repart_WBSHeaderList);
            if (json1 != "")
            {
                List<String> ll1 = JSONTools.FromJSONString<List<String>>(json1);
                List<String> ll2 = JSONTools.FromJSONString<List<String>>(json2);

                for (Int32 i = 0; i < ll1.Count; i++)
                {
                    wbsColumnsWithoutDescription[ll1[i]] = ll1[i];
                    wbsColumnsWithDescription[ll1[i]] = ll2[i];
                }
            }

            json1 = Global.ParameterGetAsString(Global.Repart_MinutesMnemonicList);
            json2 = Global.ParameterGetAsString(Global.Repart_MinutesHeaderList);
            if (json1 != "")
            {
                List<String> ll1 = JSONTools.FromJSONString<List<String>>(json1);
                List<String> ll2 = JSONTools.FromJSONString<List<String>>(json2);

                for (Int32 i = 0; i < ll1.Count; i++)
                {
                    minutesColumnsWithoutDescription[ll1[i]] = ll1[i];
                    minutesColumnsWithDescription[ll1[i]] = ll2[i];
                }
            }

        }

        private void cbREPARTSHOWDESC_CheckedChanged(object sender, EventArgs e)
        {
            panel1.SuspendLayout();

            if (wbsColumnsWithDescription.Count == 0)
            {
                LoadDictionaryOfColumns();
            }
            if (wbsColumnsWithDescription.Count == 0)
            {
                return;
            }

            Dictionary<String, String> listWbs = null;
            Dictionary<String, String> listMinutes = null;

            if (((CheckBox)sender).Checked)
            {
                Global.ParameterSet(Global.Repart_ShowDescription, 1);
                showDescription = true;
                listWbs = wbsColumnsWithDescription;
                listMinutes = minutesColumnsWithDescription;

            }
            else
            {
                Global.ParameterSet(Global.Repart_ShowDescription, 0);
                showDescription = false;
                listWbs = wbsColumnsWithoutDescription;
                listMinutes = minutesColumnsWithoutDescription;
            }

            AffectDictionaryToCombo(listWbs, cmbWBSITEM, repartParam.WbsItem.ComboChoice);
            AffectDictionaryToCombo(listWbs, cmbWBSDESCRIPTION, repartParam.WbsDescription.ComboChoice);
            AffectDictionaryToCombo(listWbs, cmbWBSUNIT, repartParam.WbsUnit.ComboChoice);
            AffectDictionaryToCombo(listWbs, cmbWBSQTY, repartParam.WbsQuantity.ComboChoice);
            AffectDictionaryToCombo(listWbs, cmbWBSEXTRACOL1, repartParam.WbsExtraCol1.ComboChoice);
            AffectDictionaryToCombo(listWbs, cmbWBSEXTRACOL2, repartParam.WbsExtraCol2.ComboChoice);
            AffectDictionaryToCombo(listWbs, cmbWBSEXTRACOL3, repartParam.WbsExtraCol3.ComboChoice);
            AffectDictionaryToCombo(listWbs, cmbWBSEXTRACOL4, repartParam.WbsExtraCol4.ComboChoice);
            AffectDictionaryToCombo(listWbs, cmbWBSUNITARYSELLINGPRICE, repartParam.WbsUnitarySellingPrice.ComboChoice);
            AffectDictionaryToCombo(listMinutes, cmbMINUTESDESC, repartParam.MinutesColDescription.ComboChoice);
            AffectDictionaryToCombo(listMinutes, cmbMINUTESUNIT, repartParam.MinutesColUnit.ComboChoice);
            AffectDictionaryToCombo(listMinutes, cmbMINUTESQUANTITY, repartParam.MinutesColQuantity.ComboChoice);

            panel1.ResumeLayout();


        }
        private void RangeObjectCombo_SelectedIndexChanged(object sender, EventArgs e)
        {
            Object o = ((ComboBox)sender).Tag;
            if (o != null && o is RangeObjectWithCombo && ((ComboBox)sender).SelectedItem != null)
            {
                KeyValuePair<String, String> s = ((KeyValuePair<String, String>)((ComboBox)sender).SelectedItem);
                ((RangeObjectWithCombo)o).ComboChoice = s.Key?.ToString();
            }
        }
        private void AffectDictionaryToCombo(Dictionary<String, String> dict, ComboBox combo, String selectedValue)
        {
            combo.DataSource = new BindingSource(dict, null);
            combo.DisplayMember = "Value";
            combo.ValueMember = "Key";
            combo.SelectedValue = selectedValue;

        }
        private void btnREPARTPARAMSAVE_Click(object sender, EventArgs e)
        {
            RepartParameterObject repartParameter = new RepartParameterObject();
            LoadRepartParameterFromControl(ref repartParameter);
            string json = JSONTools.ToJSONString(repartParameter);
            Global.ParameterSet(Global.Repart_RepartParameter, json);
            Global.RepartParameter = JSONTools.FromJSONString<RepartParameterObject>(json);

        }
        public void LoadRepartParameterFromControl(ref RepartParameterObject repartParameter)
        {
            repartParameter.SheetToDuplicate = tbSHEETTODUPLICATE.Text;
            repartParameter.ColumnToDeleteDuringCopy.HumanReadableAddress = tbCOLUMNTODELETEDURINGCOPY.Text;
            repartParameter.ColumnToDeleteDuringCopy.Range = GetRange(repartParameter.SheetToDuplicate, repartParameter.ColumnToDeleteDuringCopy.HumanReadableAddress);
            repartParameter.WbsItem.HumanReadableAddress = tbWBSITEM.Text;
            repartParameter.WbsItem.Range = GetRange(repartParameter.SheetToDuplicate, repartParameter.WbsItem.HumanReadableAddress);
            repartParameter.WbsItem.ComboChoice = cmbWBSITEM.SelectedValue?.ToString() ?? "";
            repartParameter.WbsDescription.HumanReadableAddress = tbWBSDESCRIPTION.Text;
            repartParameter.WbsDescription.Range = GetRange(repartParameter.SheetToDuplicate, repartParameter.WbsDescription.HumanReadableAddress);
            repartParameter.WbsDescription.ComboChoice = cmbWBSDESCRIPTION.SelectedValue?.ToString() ?? "";
            repartParameter.WbsUnit.HumanReadableAddress = tbWBSUNIT.Text;
            repartParameter.WbsUnit.Range = GetRange(repartParameter.SheetToDuplicate, repartParameter.WbsUnit.HumanReadableAddress);
            repartParameter.WbsUnit.ComboChoice = cmbWBSUNIT.SelectedValue?.ToString() ?? "";
            repartParameter.WbsQuantity.HumanReadableAddress = tbWBSQTY.Text;
            repartParameter.WbsQuantity.Range = GetRange(repartParameter.SheetToDuplicate, repartParameter.WbsQuantity.HumanReadableAddress);
            repartParameter.WbsQuantity.ComboChoice = cmbWBSQTY.SelectedValue?.ToString() ?? "";
            repartParameter.WbsExtraCol1.HumanReadableAddress = tbWBSEXTRACOL1.Text;
            repartParameter.WbsExtraCol1.Range = GetRange(repartParameter.SheetToDuplicate, repartParameter.WbsExtraCol1.HumanReadableAddress);
            repartParameter.WbsExtraCol1.ComboChoice = cmbWBSEXTRACOL1.SelectedValue?.ToString() ?? "";
            repartParameter.WbsExtraCol2.HumanReadableAddress = tbWBSEXTRACOL2.Text;
            repartParameter.WbsExtraCol2.Range = GetRange(repartParameter.SheetToDuplicate, repartParameter.WbsExtraCol2.HumanReadableAddress);
            repartParameter.WbsExtraCol2.ComboChoice = cmbWBSEXTRACOL2.SelectedValue?.ToString() ?? "";
            repartParameter.WbsExtraCol3.HumanReadableAddress = tbWBSEXTRACOL3.Text;
            repartParameter.WbsExtraCol3.Range = GetRange(repartParameter.SheetToDuplicate, repartParameter.WbsExtraCol3.HumanReadableAddress);
            repartParameter.WbsExtraCol3.ComboChoice = cmbWBSEXTRACOL3.SelectedValue?.ToString() ?? "";
            repartParameter.WbsExtraCol4.HumanReadableAddress = tbWBSEXTRACOL4.Text;
            repartParameter.WbsExtraCol4.Range = GetRange(repartParameter.SheetToDuplicate, repartParameter.WbsExtraCol4.HumanReadableAddress);
            repartParameter.WbsExtraCol4.ComboChoice = cmbWBSEXTRACOL4.SelectedValue?.ToString() ?? "";
            repartParameter.WbsUnitarySellingPrice.HumanReadableAddress = tbWBSUNITARYSELLINGPRICE.Text;
            repartParameter.WbsUnitarySellingPrice.Range = GetRange(repartParameter.SheetToDuplicate, repartParameter.WbsUnitarySellingPrice.HumanReadableAddress);
            repartParameter.WbsUnitarySellingPrice.ComboChoice = cmbWBSUNITARYSELLINGPRICE.SelectedValue?.ToString() ?? "";
            repartParameter.WbsFirstLineToDuplicate.HumanReadableAddress = tbWBSFIRSTLINETODUPLICATE.Text;
            repartParameter.WbsFirstLineToDuplicate.Range = GetRange(repartParameter.SheetToDuplicate, repartParameter.WbsFirstLineToDuplicate.HumanReadableAddress);

            repartParameter.MinutesColDescription.HumanReadableAddress = tbMINUTESDESC.Text;
            repartParameter.MinutesColDescription.Range = GetRange(repartParameter.SheetToDuplicate, repartParameter.MinutesColDescription.HumanReadableAddress);
            repartParameter.MinutesColDescription.ComboChoice = cmbMINUTESDESC.SelectedValue?.ToString() ?? "";
            repartParameter.MinutesColUnit.HumanReadableAddress = tbMINUTESUNIT.Text;
            repartParameter.MinutesColUnit.Range = GetRange(repartParameter.SheetToDuplicate, repartParameter.MinutesColUnit.HumanReadableAddress);
            repartParameter.MinutesColUnit.ComboChoice = cmbMINUTESUNIT.SelectedValue?.ToString() ?? "";
            repartParameter.MinutesColQuantity.HumanReadableAddress = tbMINUTESQUANTITY.Text;
            repartParameter.MinutesColQuantity.Range = GetRange(repartParameter.SheetToDuplicate, repartParameter.MinutesColQuantity.HumanReadableAddress);
            repartParameter.MinutesColQuantity.ComboChoice = cmbMINUTESQUANTITY.SelectedValue?.ToString() ?? "";

        }




        public void LoadRepartParameterInControl(ref RepartParameterObject repartParameter)
        {
            repartParam = repartParameter;

            lbSHEETTODUPLICATE.Text = ZenreNex.Properties.Resources.pgRepartSheetToDuplicate;
            tbSHEETTODUPLICATE.Text = repartParameter.SheetToDuplicate;
            lbCOLUMNTODELETEDURINGCOPY.Text = ZenreNex.Properties.Resources.pgRepartColumnToDeleteDuringCopy;
            tbCOLUMNTODELETEDURINGCOPY.Text = repartParameter.ColumnToDeleteDuringCopy.HumanReadableAddress;

            tbWBSITEM.Text = repartParameter.WbsItem.HumanReadableAddress;
            cmbWBSITEM.SelectedValue = repartParameter.WbsItem.ComboChoice;
            cmbWBSITEM.Tag = repartParameter.WbsItem;
            tbWBSDESCRIPTION.Text = repartParameter.WbsDescription.HumanReadableAddress;
            cmbWBSDESCRIPTION.SelectedValue = repartParameter.WbsDescription.ComboChoice;
            cmbWBSDESCRIPTION.Tag = repartParameter.WbsDescription;
            tbWBSUNIT.Text = repartParameter.WbsUnit.HumanReadableAddress;
            cmbWBSUNIT.SelectedValue = repartParameter.WbsUnit.ComboChoice;
            cmbWBSUNIT.Tag = repartParameter.WbsUnit;
            tbWBSQTY.Text = repartParameter.WbsQuantity.HumanReadableAddress;
            cmbWBSQTY.SelectedValue = repartParameter.WbsQuantity.ComboChoice;
            cmbWBSQTY.Tag = repartParameter.WbsQuantity;
            tbWBSEXTRACOL1.Text = repartParameter.WbsExtraCol1.HumanReadableAddress;
            cmbWBSEXTRACOL1.SelectedValue = repartParameter.WbsExtraCol1.ComboChoice;
            cmbWBSEXTRACOL1.Tag = repartParameter.WbsExtraCol1;
            tbWBSEXTRACOL2.Text = repartParameter.WbsExtraCol2.HumanReadableAddress;
            cmbWBSEXTRACOL2.SelectedValue = repartParameter.WbsExtraCol2.ComboChoice;
            cmbWBSEXTRACOL2.Tag = repartParameter.WbsExtraCol2;
            tbWBSEXTRACOL3.Text = repartParameter.WbsExtraCol3.HumanReadableAddress;
            cmbWBSEXTRACOL3.SelectedValue = repartParameter.WbsExtraCol3.ComboChoice;
            cmbWBSEXTRACOL3.Tag = repartParameter.WbsExtraCol3;
            tbWBSEXTRACOL4.Text = repartParameter.WbsExtraCol4.HumanReadableAddress;
            cmbWBSEXTRACOL4.SelectedValue = repartParameter.WbsExtraCol4.ComboChoice;
            cmbWBSEXTRACOL4.Tag = repartParameter.WbsExtraCol4;
            tbWBSUNITARYSELLINGPRICE.Text = repartParameter.WbsUnitarySellingPrice.HumanReadableAddress;
            cmbWBSUNITARYSELLINGPRICE.SelectedValue = repartParameter.WbsUnitarySellingPrice.ComboChoice;
            cmbWBSUNITARYSELLINGPRICE.Tag = repartParameter.WbsUnitarySellingPrice;
            tbWBSFIRSTLINETODUPLICATE.Text = repartParameter.WbsFirstLineToDuplicate.HumanReadableAddress;

            tbMINUTESDESC.Text = repartParameter.MinutesColDescription.HumanReadableAddress;
            cmbMINUTESDESC.SelectedValue = repartParameter.MinutesColDescription.ComboChoice;
            cmbMINUTESDESC.Tag = repartParameter.MinutesColDescription;
            tbMINUTESUNIT.Text = repartParameter.MinutesColUnit.HumanReadableAddress;
            cmbMINUTESUNIT.SelectedValue = repartParameter.MinutesColUnit.ComboChoice;
            cmbMINUTESUNIT.Tag = repartParameter.MinutesColUnit;
            tbMINUTESQUANTITY.Text = repartParameter.MinutesColQuantity.HumanReadableAddress;
            cmbMINUTESQUANTITY.SelectedValue = repartParameter.MinutesColQuantity.ComboChoice;
            cmbMINUTESQUANTITY.Tag = repartParameter.MinutesColQuantity;
        }
        public void LoadRepartParameterInControl2(ref RepartParameterObject repartParameter)
        {
        }
        public void LoadRepartParameterFromControl1(ref RepartParameterObject repartParameter)
        {
        }
        public void LoadRepartParameterInControl1(ref RepartParameterObject repartParameter)
        {
        }


        public static object GetPropertyAttributes(PropertyInfo prop, string attributeName)
        {
            foreach (var attr in prop.GetCustomAttributesData())
            {
                string name = attr.Constructor.DeclaringType.Name;
                if (attr.ConstructorArguments.Count == 1 && (name == attributeName || name == attributeName + "Attribute"))
                {
                    var typedArg = attr.ConstructorArguments[0];
                    return typedArg.Value;
                }
            }
            return null;
        }


        private void SetObjectProperty(string propertyName, string value, object obj)
        {
            PropertyInfo propertyInfo = obj.GetType().GetProperty(propertyName);
            if (propertyInfo != null)
            {
                propertyInfo.SetValue(obj, value, null);
            }
        }

        public static string GetAddress(Microsoft.Office.Interop.Excel.Range rng)
        {
            try
            {
                return rng.get_Address(Type.Missing, Type.Missing, Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1, Type.Missing, Type.Missing);
            }
            catch
            {
                return String.Empty;
            }
        }
        public static Microsoft.Office.Interop.Excel.Range GetRange(String sheetName, String address)
        {
            if (String.IsNullOrEmpty(address)) return null;

            Microsoft.Office.Interop.Excel.Range uRange = null;
            Microsoft.Office.Interop.Excel.Worksheet sh;
            try
            {
                sh = Globals.ThisAddIn.Application.ActiveWorkbook.Sheets[sheetName];
            }
            catch
            {
                return uRange;
            }


            string[] adds = address.Split(new string[] { "," }, StringSplitOptions.RemoveEmptyEntries);
            if (adds.Length == 1)
            {
                String add = adds[0];
                if (!add.Contains("!")) add = sheetName + "!" + add;
                uRange = sh.Range[add, Type.Missing];
            }
            else
            {
                List<string> additional = new List<String>();
                foreach (var add in adds)
                {
                    String toAdd = add;
                    if (!toAdd.Contains("!")) toAdd = sheetName + "!" + toAdd;
                    additional.Add(toAdd);
                }

                uRange = Globals.ThisAddIn.Application.Range[additional[0], System.Type.Missing];
                additional.RemoveAt(0);
                while (additional.Count > 0)
                {
                    uRange = Globals.ThisAddIn.Application.Union(uRange, sh.Range[additional[0], Type.Missing]);
                    additional.RemoveAt(0);
                }
            }

            return uRange;
        }

        private void dgREPARTPARAM_CellPainting(object sender, DataGridViewCellPaintingEventArgs e)
        {
        }

        private void dgREPARTPARAM_RowPrePaint(object sender, DataGridViewRowPrePaintEventArgs e)
        {
        }

        private void RangeTextBox_MouseClick(object sender, MouseEventArgs e)
        {
            SelectedControl = (Control)sender;

            Microsoft.Office.Interop.Excel.Range r = Globals.ThisAddIn.Application.Selection;
            ((TextBox)sender).Text = GetAddress(r);
        }
    }
}
