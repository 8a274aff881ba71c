namespace Ixdaza.Gantt.Dialogs
{
    partial class CalendarListDialog
    {
        /// Required designer variable.
        private System.ComponentModel.IContainer components = null;

        public System.Windows.Forms.TabPage tabCalendarListEdit;
        public Ixdaza.Gantt.Dialogs.EditControls.ucCalendarListEdit ucCalendarListEdit1;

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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CalendarListDialog));
            this.tabCalendarListEdit = new System.Windows.Forms.TabPage();
            this.ucCalendarListEdit1 = new Ixdaza.Gantt.Dialogs.EditControls.ucCalendarListEdit();
            this.tabCalendarListEdit.SuspendLayout();
            this.SuspendLayout();
            // 
            // tabMain
            // 
            this.tabMain.AccessibleDescription = null;
            this.tabMain.AccessibleName = null;
            resources.ApplyResources(this.tabMain, "tabMain");
            this.tabMain.BackgroundImage = null;
            this.tabMain.Controls.Add(this.tabCalendarListEdit);
            this.tabMain.Font = null;
            // 
            // tabCalendarListEdit
            // 
            this.tabCalendarListEdit.Controls.Add(this.ucCalendarListEdit1);
            resources.ApplyResources(this.tabCalendarListEdit, "tabCalendarListEdit");
            this.tabCalendarListEdit.Name = "tabCalendarListEdit";
            this.tabCalendarListEdit.UseVisualStyleBackColor = true;
            // 
            // ucCalendarListEdit1
            // 
            this.ucCalendarListEdit1.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.ucCalendarListEdit1, "ucCalendarListEdit1");
            this.ucCalendarListEdit1.Name = "ucCalendarListEdit1";
            // 
            // CalendarListDialog
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Cursor = System.Windows.Forms.Cursors.Default;
            this.Name = "CalendarListDialog";
            this.tabCalendarListEdit.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

    }
}
