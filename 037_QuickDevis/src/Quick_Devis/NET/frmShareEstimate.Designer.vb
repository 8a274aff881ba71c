Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmShareEstimate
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmShareEstimate))
        Me.lstUsers = New System.Windows.Forms.CheckedListBox()
        Me.btnCreateFiles = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.chkRemoveRows = New System.Windows.Forms.CheckBox()
        Me.chkAllowQuantity = New System.Windows.Forms.CheckBox()
        Me.chkAllowForced = New System.Windows.Forms.CheckBox()
        Me.rbNo = New System.Windows.Forms.RadioButton()
        Me.rbFull = New System.Windows.Forms.RadioButton()
        Me.chkAllowSubTasks = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtSharingDir = New System.Windows.Forms.TextBox()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ChkChildrenCanEditDb = New System.Windows.Forms.CheckBox()
        Me.ChkBoxExportAllFromDb = New System.Windows.Forms.CheckBox()
        Me.chkAllowAllInParentBranch = New System.Windows.Forms.CheckBox()
        Me.btnEstimatesFolder = New System.Windows.Forms.Button()
        Me.chkSyncWithProMo = New System.Windows.Forms.CheckBox()
        Me.chkExportAllOwners = New System.Windows.Forms.CheckBox()
        Me.PanelGantt = New System.Windows.Forms.Panel()
        Me.chkGanttEditing = New System.Windows.Forms.CheckBox()
        Me.rbGanttComplete = New System.Windows.Forms.RadioButton()
        Me.rbGanttMyAndRelated = New System.Windows.Forms.RadioButton()
        Me.rbGanttOnlyChild = New System.Windows.Forms.RadioButton()
        Me.rbGanttMyAndChild = New System.Windows.Forms.RadioButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.chkShareBranches = New System.Windows.Forms.CheckBox()
        Me.chkAllowWorkbook = New System.Windows.Forms.CheckBox()
        Me.chkAllowDocument = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel1.SuspendLayout()
        Me.PanelGantt.SuspendLayout()
        Me.SuspendLayout()
        '
        'lstUsers
        '
        Me.lstUsers.CheckOnClick = True
        Me.lstUsers.FormattingEnabled = True
        resources.ApplyResources(Me.lstUsers, "lstUsers")
        Me.lstUsers.Name = "lstUsers"
        '
        'btnCreateFiles
        '
        resources.ApplyResources(Me.btnCreateFiles, "btnCreateFiles")
        Me.btnCreateFiles.Name = "btnCreateFiles"
        Me.ToolTip1.SetToolTip(Me.btnCreateFiles, resources.GetString("btnCreateFiles.ToolTip"))
        Me.btnCreateFiles.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'chkRemoveRows
        '
        resources.ApplyResources(Me.chkRemoveRows, "chkRemoveRows")
        Me.chkRemoveRows.Checked = True
        Me.chkRemoveRows.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkRemoveRows.Name = "chkRemoveRows"
        Me.ToolTip1.SetToolTip(Me.chkRemoveRows, resources.GetString("chkRemoveRows.ToolTip"))
        Me.chkRemoveRows.UseVisualStyleBackColor = True
        '
        'chkAllowQuantity
        '
        resources.ApplyResources(Me.chkAllowQuantity, "chkAllowQuantity")
        Me.chkAllowQuantity.Name = "chkAllowQuantity"
        Me.ToolTip1.SetToolTip(Me.chkAllowQuantity, resources.GetString("chkAllowQuantity.ToolTip"))
        Me.chkAllowQuantity.UseVisualStyleBackColor = True
        '
        'chkAllowForced
        '
        resources.ApplyResources(Me.chkAllowForced, "chkAllowForced")
        Me.chkAllowForced.Name = "chkAllowForced"
        Me.ToolTip1.SetToolTip(Me.chkAllowForced, resources.GetString("chkAllowForced.ToolTip"))
        Me.chkAllowForced.UseVisualStyleBackColor = True
        '
        'rbNo
        '
        resources.ApplyResources(Me.rbNo, "rbNo")
        Me.rbNo.Name = "rbNo"
        Me.ToolTip1.SetToolTip(Me.rbNo, resources.GetString("rbNo.ToolTip"))
        Me.rbNo.UseVisualStyleBackColor = True
        '
        'rbFull
        '
        resources.ApplyResources(Me.rbFull, "rbFull")
        Me.rbFull.Checked = True
        Me.rbFull.Name = "rbFull"
        Me.rbFull.TabStop = True
        Me.ToolTip1.SetToolTip(Me.rbFull, resources.GetString("rbFull.ToolTip"))
        Me.rbFull.UseVisualStyleBackColor = True
        '
        'chkAllowSubTasks
        '
        resources.ApplyResources(Me.chkAllowSubTasks, "chkAllowSubTasks")
        Me.chkAllowSubTasks.Name = "chkAllowSubTasks"
        Me.ToolTip1.SetToolTip(Me.chkAllowSubTasks, resources.GetString("chkAllowSubTasks.ToolTip"))
        Me.chkAllowSubTasks.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label1.Name = "Label1"
        '
        'txtSharingDir
        '
        resources.ApplyResources(Me.txtSharingDir, "txtSharingDir")
        Me.txtSharingDir.Name = "txtSharingDir"
        Me.ToolTip1.SetToolTip(Me.txtSharingDir, resources.GetString("txtSharingDir.ToolTip"))
        '
        'btnBrowse
        '
        resources.ApplyResources(Me.btnBrowse, "btnBrowse")
        Me.btnBrowse.Name = "btnBrowse"
        Me.ToolTip1.SetToolTip(Me.btnBrowse, resources.GetString("btnBrowse.ToolTip"))
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.ChkChildrenCanEditDb)
        Me.Panel1.Controls.Add(Me.ChkBoxExportAllFromDb)
        Me.Panel1.Controls.Add(Me.chkAllowAllInParentBranch)
        Me.Panel1.Controls.Add(Me.btnEstimatesFolder)
        Me.Panel1.Controls.Add(Me.chkSyncWithProMo)
        Me.Panel1.Controls.Add(Me.chkExportAllOwners)
        Me.Panel1.Controls.Add(Me.PanelGantt)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.chkShareBranches)
        Me.Panel1.Controls.Add(Me.chkAllowWorkbook)
        Me.Panel1.Controls.Add(Me.chkAllowDocument)
        Me.Panel1.Controls.Add(Me.txtSharingDir)
        Me.Panel1.Controls.Add(Me.btnBrowse)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.chkAllowForced)
        Me.Panel1.Controls.Add(Me.chkAllowQuantity)
        Me.Panel1.Controls.Add(Me.chkAllowSubTasks)
        Me.Panel1.Controls.Add(Me.chkRemoveRows)
        Me.Panel1.Controls.Add(Me.rbNo)
        Me.Panel1.Controls.Add(Me.rbFull)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.lstUsers)
        Me.Panel1.Controls.Add(Me.ShapeContainer1)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'ChkChildrenCanEditDb
        '
        resources.ApplyResources(Me.ChkChildrenCanEditDb, "ChkChildrenCanEditDb")
        Me.ChkChildrenCanEditDb.Name = "ChkChildrenCanEditDb"
        Me.ToolTip1.SetToolTip(Me.ChkChildrenCanEditDb, resources.GetString("ChkChildrenCanEditDb.ToolTip"))
        Me.ChkChildrenCanEditDb.UseVisualStyleBackColor = True
        '
        'ChkBoxExportAllFromDb
        '
        resources.ApplyResources(Me.ChkBoxExportAllFromDb, "ChkBoxExportAllFromDb")
        Me.ChkBoxExportAllFromDb.Name = "ChkBoxExportAllFromDb"
        Me.ToolTip1.SetToolTip(Me.ChkBoxExportAllFromDb, resources.GetString("ChkBoxExportAllFromDb.ToolTip"))
        Me.ChkBoxExportAllFromDb.UseVisualStyleBackColor = True
        '
        'chkAllowAllInParentBranch
        '
        resources.ApplyResources(Me.chkAllowAllInParentBranch, "chkAllowAllInParentBranch")
        Me.chkAllowAllInParentBranch.Name = "chkAllowAllInParentBranch"
        Me.ToolTip1.SetToolTip(Me.chkAllowAllInParentBranch, resources.GetString("chkAllowAllInParentBranch.ToolTip"))
        Me.chkAllowAllInParentBranch.UseVisualStyleBackColor = True
        '
        'btnEstimatesFolder
        '
        resources.ApplyResources(Me.btnEstimatesFolder, "btnEstimatesFolder")
        Me.btnEstimatesFolder.Name = "btnEstimatesFolder"
        Me.ToolTip1.SetToolTip(Me.btnEstimatesFolder, resources.GetString("btnEstimatesFolder.ToolTip"))
        Me.btnEstimatesFolder.UseVisualStyleBackColor = True
        '
        'chkSyncWithProMo
        '
        resources.ApplyResources(Me.chkSyncWithProMo, "chkSyncWithProMo")
        Me.chkSyncWithProMo.Name = "chkSyncWithProMo"
        Me.ToolTip1.SetToolTip(Me.chkSyncWithProMo, resources.GetString("chkSyncWithProMo.ToolTip"))
        Me.chkSyncWithProMo.UseVisualStyleBackColor = True
        '
        'chkExportAllOwners
        '
        resources.ApplyResources(Me.chkExportAllOwners, "chkExportAllOwners")
        Me.chkExportAllOwners.Name = "chkExportAllOwners"
        Me.ToolTip1.SetToolTip(Me.chkExportAllOwners, resources.GetString("chkExportAllOwners.ToolTip"))
        Me.chkExportAllOwners.UseVisualStyleBackColor = True
        '
        'PanelGantt
        '
        Me.PanelGantt.Controls.Add(Me.chkGanttEditing)
        Me.PanelGantt.Controls.Add(Me.rbGanttComplete)
        Me.PanelGantt.Controls.Add(Me.rbGanttMyAndRelated)
        Me.PanelGantt.Controls.Add(Me.rbGanttOnlyChild)
        Me.PanelGantt.Controls.Add(Me.rbGanttMyAndChild)
        resources.ApplyResources(Me.PanelGantt, "PanelGantt")
        Me.PanelGantt.Name = "PanelGantt"
        '
        'chkGanttEditing
        '
        resources.ApplyResources(Me.chkGanttEditing, "chkGanttEditing")
        Me.chkGanttEditing.Checked = True
        Me.chkGanttEditing.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkGanttEditing.Name = "chkGanttEditing"
        Me.ToolTip1.SetToolTip(Me.chkGanttEditing, resources.GetString("chkGanttEditing.ToolTip"))
        Me.chkGanttEditing.UseVisualStyleBackColor = True
        '
        'rbGanttComplete
        '
        resources.ApplyResources(Me.rbGanttComplete, "rbGanttComplete")
        Me.rbGanttComplete.Checked = True
        Me.rbGanttComplete.Name = "rbGanttComplete"
        Me.rbGanttComplete.TabStop = True
        Me.ToolTip1.SetToolTip(Me.rbGanttComplete, resources.GetString("rbGanttComplete.ToolTip"))
        Me.rbGanttComplete.UseVisualStyleBackColor = True
        '
        'rbGanttMyAndRelated
        '
        resources.ApplyResources(Me.rbGanttMyAndRelated, "rbGanttMyAndRelated")
        Me.rbGanttMyAndRelated.Name = "rbGanttMyAndRelated"
        Me.ToolTip1.SetToolTip(Me.rbGanttMyAndRelated, resources.GetString("rbGanttMyAndRelated.ToolTip"))
        Me.rbGanttMyAndRelated.UseVisualStyleBackColor = True
        '
        'rbGanttOnlyChild
        '
        resources.ApplyResources(Me.rbGanttOnlyChild, "rbGanttOnlyChild")
        Me.rbGanttOnlyChild.Name = "rbGanttOnlyChild"
        Me.ToolTip1.SetToolTip(Me.rbGanttOnlyChild, resources.GetString("rbGanttOnlyChild.ToolTip"))
        Me.rbGanttOnlyChild.UseVisualStyleBackColor = True
        '
        'rbGanttMyAndChild
        '
        resources.ApplyResources(Me.rbGanttMyAndChild, "rbGanttMyAndChild")
        Me.rbGanttMyAndChild.Name = "rbGanttMyAndChild"
        Me.ToolTip1.SetToolTip(Me.rbGanttMyAndChild, resources.GetString("rbGanttMyAndChild.ToolTip"))
        Me.rbGanttMyAndChild.UseVisualStyleBackColor = True
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label3.Name = "Label3"
        '
        'chkShareBranches
        '
        resources.ApplyResources(Me.chkShareBranches, "chkShareBranches")
        Me.chkShareBranches.Name = "chkShareBranches"
        Me.ToolTip1.SetToolTip(Me.chkShareBranches, resources.GetString("chkShareBranches.ToolTip"))
        Me.chkShareBranches.UseVisualStyleBackColor = True
        '
        'chkAllowWorkbook
        '
        resources.ApplyResources(Me.chkAllowWorkbook, "chkAllowWorkbook")
        Me.chkAllowWorkbook.Checked = True
        Me.chkAllowWorkbook.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAllowWorkbook.Name = "chkAllowWorkbook"
        Me.ToolTip1.SetToolTip(Me.chkAllowWorkbook, resources.GetString("chkAllowWorkbook.ToolTip"))
        Me.chkAllowWorkbook.UseVisualStyleBackColor = True
        '
        'chkAllowDocument
        '
        resources.ApplyResources(Me.chkAllowDocument, "chkAllowDocument")
        Me.chkAllowDocument.Checked = True
        Me.chkAllowDocument.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAllowDocument.Name = "chkAllowDocument"
        Me.ToolTip1.SetToolTip(Me.chkAllowDocument, resources.GetString("chkAllowDocument.ToolTip"))
        Me.chkAllowDocument.UseVisualStyleBackColor = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label2.Name = "Label2"
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.TabStop = False
        '
        'frmShareEstimate
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnCreateFiles)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmShareEstimate"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.PanelGantt.ResumeLayout(False)
        Me.PanelGantt.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lstUsers As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnCreateFiles As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents chkRemoveRows As System.Windows.Forms.CheckBox
    Friend WithEvents chkAllowQuantity As System.Windows.Forms.CheckBox
    Friend WithEvents chkAllowForced As System.Windows.Forms.CheckBox
    Friend WithEvents rbNo As System.Windows.Forms.RadioButton
    Friend WithEvents rbFull As System.Windows.Forms.RadioButton
    Friend WithEvents chkAllowSubTasks As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtSharingDir As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents chkAllowWorkbook As System.Windows.Forms.CheckBox
    Friend WithEvents chkAllowDocument As System.Windows.Forms.CheckBox
    Friend WithEvents chkShareBranches As System.Windows.Forms.CheckBox
    Friend WithEvents PanelGantt As System.Windows.Forms.Panel
    Friend WithEvents rbGanttComplete As System.Windows.Forms.RadioButton
    Friend WithEvents rbGanttMyAndRelated As System.Windows.Forms.RadioButton
    Friend WithEvents rbGanttOnlyChild As System.Windows.Forms.RadioButton
    Friend WithEvents rbGanttMyAndChild As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chkGanttEditing As System.Windows.Forms.CheckBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents chkExportAllOwners As System.Windows.Forms.CheckBox
    Friend WithEvents chkSyncWithProMo As System.Windows.Forms.CheckBox
    Friend WithEvents btnEstimatesFolder As System.Windows.Forms.Button
    Friend WithEvents chkAllowAllInParentBranch As System.Windows.Forms.CheckBox
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents ChkBoxExportAllFromDb As CheckBox
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents ChkChildrenCanEditDb As CheckBox
End Class
End Namespace
