Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTreeViewReport
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTreeViewReport))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.cmbLevel = New System.Windows.Forms.ComboBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Name = "Panel1"
        '
        'cmbLevel
        '
        resources.ApplyResources(Me.cmbLevel, "cmbLevel")
        Me.cmbLevel.FormattingEnabled = True
        Me.cmbLevel.Name = "cmbLevel"
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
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
        'frmTreeViewReport
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnCancel
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.cmbLevel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.Panel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTreeViewReport"
        Me.ShowInTaskbar = False
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As Panel
    Friend WithEvents cmbLevel As ComboBox
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnOK As Button
    Friend WithEvents Panel2 As Panel
    Friend WithEvents TreeView1 As TreeView
    Friend WithEvents ImageList2 As ImageList
End Class
End Namespace
