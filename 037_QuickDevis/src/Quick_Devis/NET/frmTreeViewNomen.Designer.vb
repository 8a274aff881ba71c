Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTreeViewNomen
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTreeViewNomen))
		Me.Panel1 = New System.Windows.Forms.Panel()
		Me.btnExpandAll = New System.Windows.Forms.Button()
		Me.Panel2 = New System.Windows.Forms.Panel()
		Me.TreeView1 = New System.Windows.Forms.TreeView()
		Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
		Me.BtnOK = New System.Windows.Forms.Button()
		Me.BtnCancel = New System.Windows.Forms.Button()
		Me.Panel1.SuspendLayout()
		Me.Panel2.SuspendLayout()
		Me.SuspendLayout()
		'
		'Panel1
		'
		resources.ApplyResources(Me.Panel1, "Panel1")
		Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.Panel1.Controls.Add(Me.btnExpandAll)
		Me.Panel1.Name = "Panel1"
		'
		'btnExpandAll
		'
		resources.ApplyResources(Me.btnExpandAll, "btnExpandAll")
		Me.btnExpandAll.CausesValidation = False
		Me.btnExpandAll.Name = "btnExpandAll"
		Me.btnExpandAll.UseVisualStyleBackColor = True
		'
		'Panel2
		'
		resources.ApplyResources(Me.Panel2, "Panel2")
		Me.Panel2.BackColor = System.Drawing.SystemColors.Window
		Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.Panel2.Controls.Add(Me.TreeView1)
		Me.Panel2.Name = "Panel2"
		'
		'TreeView1
		'
		Me.TreeView1.AllowDrop = True
		resources.ApplyResources(Me.TreeView1, "TreeView1")
		Me.TreeView1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.TreeView1.ImageList = Me.ImageList2
		Me.TreeView1.ItemHeight = 17
		Me.TreeView1.Name = "TreeView1"
		Me.TreeView1.ShowNodeToolTips = True
		'
		'ImageList2
		'
		Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
		Me.ImageList2.Images.SetKeyName(0, "Folder.png")
		Me.ImageList2.Images.SetKeyName(1, "SelectedFolder.png")
		Me.ImageList2.Images.SetKeyName(2, "minute.png")
		Me.ImageList2.Images.SetKeyName(3, "selectedminute.png")
		Me.ImageList2.Images.SetKeyName(4, "folderClose1.png")
		Me.ImageList2.Images.SetKeyName(5, "selectedfolderClose.png")
		Me.ImageList2.Images.SetKeyName(6, "FolderOption.png")
		Me.ImageList2.Images.SetKeyName(7, "SelectedFolderOption.png")
		Me.ImageList2.Images.SetKeyName(8, "minuteOption.png")
		Me.ImageList2.Images.SetKeyName(9, "selectedminuteOption.png")
		Me.ImageList2.Images.SetKeyName(10, "folderCloseOption.png")
		Me.ImageList2.Images.SetKeyName(11, "selectedfolderCloseOption.png")
		Me.ImageList2.Images.SetKeyName(12, "minuteTotal.png")
		Me.ImageList2.Images.SetKeyName(13, "selectedminuteTotal.png")
		Me.ImageList2.Images.SetKeyName(14, "minuteforce.png")
		Me.ImageList2.Images.SetKeyName(15, "selectedminuteForce.png")
		Me.ImageList2.Images.SetKeyName(16, "minuteForceTotal.png")
		Me.ImageList2.Images.SetKeyName(17, "selectedminuteTotalForce.png")
		Me.ImageList2.Images.SetKeyName(18, "minuteTotalOption.png")
		Me.ImageList2.Images.SetKeyName(19, "selectedminuteOptionTotal.png")
		Me.ImageList2.Images.SetKeyName(20, "minuteForceOption.png")
		Me.ImageList2.Images.SetKeyName(21, "selectedminuteEorceOption.png")
		Me.ImageList2.Images.SetKeyName(22, "minuteForceOptionTotal.png")
		Me.ImageList2.Images.SetKeyName(23, "selectedminuteforceOptionTotal.png")
		Me.ImageList2.Images.SetKeyName(24, "data_estimate_16.png")
		Me.ImageList2.Images.SetKeyName(25, "chapeau_minute_environnement_16.png")
		'
		'BtnOK
		'
		resources.ApplyResources(Me.BtnOK, "BtnOK")
		Me.BtnOK.BackColor = System.Drawing.SystemColors.Control
		Me.BtnOK.Name = "BtnOK"
		Me.BtnOK.UseVisualStyleBackColor = True
		'
		'BtnCancel
		'
		resources.ApplyResources(Me.BtnCancel, "BtnCancel")
		Me.BtnCancel.BackColor = System.Drawing.SystemColors.Control
		Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.BtnCancel.Name = "BtnCancel"
		Me.BtnCancel.UseVisualStyleBackColor = True
		'
		'frmTreeViewNomen
		'
		Me.AcceptButton = Me.BtnOK
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
		Me.CancelButton = Me.BtnCancel
		resources.ApplyResources(Me, "$this")
		Me.Controls.Add(Me.BtnOK)
		Me.Controls.Add(Me.BtnCancel)
		Me.Controls.Add(Me.Panel2)
		Me.Controls.Add(Me.Panel1)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmTreeViewNomen"
		Me.ShowInTaskbar = False
		Me.Panel1.ResumeLayout(False)
		Me.Panel2.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents Panel1 As System.Windows.Forms.Panel
	Friend WithEvents Panel2 As System.Windows.Forms.Panel
	Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
	Friend WithEvents ImageList2 As System.Windows.Forms.ImageList
    Friend WithEvents btnExpandAll As System.Windows.Forms.Button
	Friend WithEvents BtnOK As System.Windows.Forms.Button
	Friend WithEvents BtnCancel As System.Windows.Forms.Button
End Class
End Namespace
