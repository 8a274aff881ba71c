namespace Veldevik.Scripter.Debugger.UI
{
    public partial class Watches
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.ContextMenuStrip watchesContextMenu;
        private System.Windows.Forms.ToolStripMenuItem cmiCopy;
        private System.Windows.Forms.ToolStripMenuItem cmiCopyValue;
        private System.Windows.Forms.ToolStripMenuItem cmiClearAll;
        private System.Windows.Forms.ToolStripSeparator toolStripMenuItem1;
        private System.Windows.Forms.ToolStripMenuItem addWatchMenuItem;
        private System.Windows.Forms.ToolStripMenuItem editWatchMenuItem;
        private System.Windows.Forms.ToolStripMenuItem deleteWatchMenuItem;
        public System.Windows.Forms.TreeView watchesTreeView;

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

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Watches));
            this.watchesTreeView = new System.Windows.Forms.TreeView();
            this.watchesContextMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.cmiCopy = new System.Windows.Forms.ToolStripMenuItem();
            this.cmiCopyValue = new System.Windows.Forms.ToolStripMenuItem();
            this.cmiClearAll = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItem1 = new System.Windows.Forms.ToolStripSeparator();
            this.addWatchMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.editWatchMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.deleteWatchMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.watchesContextMenu.SuspendLayout();
            this.SuspendLayout();
            // 
            // watchesTreeView
            // 
            this.watchesTreeView.ContextMenuStrip = this.watchesContextMenu;
            this.watchesTreeView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.watchesTreeView.ImageIndex = 0;
            this.watchesTreeView.Location = new System.Drawing.Point(0, 0);
            this.watchesTreeView.Name = "watchesTreeView";
            this.watchesTreeView.SelectedImageIndex = 0;
            this.watchesTreeView.Size = new System.Drawing.Size(426, 248);
            this.watchesTreeView.TabIndex = 7;
            // 
            // watchesContextMenu
            // 
            this.watchesContextMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.cmiCopy,
            this.cmiCopyValue,
            this.cmiClearAll,
            this.toolStripMenuItem1,
            this.addWatchMenuItem,
            this.editWatchMenuItem,
            this.deleteWatchMenuItem});
            this.watchesContextMenu.Name = "cmWatches";
            this.watchesContextMenu.Size = new System.Drawing.Size(153, 92);
            this.watchesContextMenu.Opening += new System.ComponentModel.CancelEventHandler(this.WatchesContentMenu_Opening);
            // 
            // cmiCopy
            // 
            this.cmiCopy.Name = "cmiCopy";
            this.cmiCopy.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.C)));
            this.cmiCopy.Size = new System.Drawing.Size(152, 22);
            this.cmiCopy.Text = "Copy";
            this.cmiCopy.Click += new System.EventHandler(this.cmiCopy_Click);
            // 
            // cmiCopyValue
            // 
            this.cmiCopyValue.Name = "cmiCopyValue";
            this.cmiCopyValue.Size = new System.Drawing.Size(152, 22);
            this.cmiCopyValue.Text = "Copy Value";
            this.cmiCopyValue.Click += new System.EventHandler(this.cmiCopyValue_Click);
            // 
            // cmiClearAll
            // 
            this.cmiClearAll.Name = "cmiClearAll";
            this.cmiClearAll.Size = new System.Drawing.Size(152, 22);
            this.cmiClearAll.Text = "Clear All";
            this.cmiClearAll.Click += new System.EventHandler(this.cmiClearAll_Click);
            // 
            // toolStripMenuItem1
            // 
            this.toolStripMenuItem1.Name = "toolStripMenuItem1";
            this.toolStripMenuItem1.Size = new System.Drawing.Size(149, 6);
            // 
            // addWatchMenuItem
            // 
            this.addWatchMenuItem.Name = "addWatchMenuItem";
            this.addWatchMenuItem.Size = new System.Drawing.Size(152, 22);
            this.addWatchMenuItem.Text = "Add Watch...";
            this.addWatchMenuItem.Click += new System.EventHandler(this.AddWatchMenuItem_Click);
            // 
            // editWatchMenuItem
            // 
            this.editWatchMenuItem.Enabled = false;
            this.editWatchMenuItem.Name = "editWatchMenuItem";
            this.editWatchMenuItem.Size = new System.Drawing.Size(152, 22);
            this.editWatchMenuItem.Text = "Edit Watch...";
            this.editWatchMenuItem.Click += new System.EventHandler(this.EditWatchMenuItem_Click);
            // 
            // deleteWatchMenuItem
            // 
            this.deleteWatchMenuItem.Enabled = false;
            this.deleteWatchMenuItem.Name = "deleteWatchMenuItem";
            this.deleteWatchMenuItem.Size = new System.Drawing.Size(152, 22);
            this.deleteWatchMenuItem.Text = "Delete Watch";
            this.deleteWatchMenuItem.Click += new System.EventHandler(this.DeleteWatchMenuItem_Click);
            // 
            // Watches
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.watchesTreeView);
            this.Name = "Watches";
            this.Size = new System.Drawing.Size(426, 248);
            this.Load += new System.EventHandler(this.Watches_Load);
            this.watchesContextMenu.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
