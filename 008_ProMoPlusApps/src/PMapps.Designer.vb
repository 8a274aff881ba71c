<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PMapps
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PMapps))
        Me.lstPMapps = New System.Windows.Forms.ListBox()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnEdit = New System.Windows.Forms.Button()
        Me.chkAutoStart = New System.Windows.Forms.CheckBox()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnRename = New System.Windows.Forms.Button()
        Me.btnCreateSQLFile = New System.Windows.Forms.Button()
        Me.btnOpenPMProfile = New System.Windows.Forms.Button()
        Me.btnSelectPMTemplate = New System.Windows.Forms.Button()
        Me.btnValidate = New System.Windows.Forms.Button()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.MNUFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.MNUFileClose = New System.Windows.Forms.ToolStripMenuItem()
        Me.MNUTools = New System.Windows.Forms.ToolStripMenuItem()
        Me.MNURepairTemplate = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.MNUImportUsersFromAD = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.MNUOpenLogFiles = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.MNUUpgradePMDB = New System.Windows.Forms.ToolStripMenuItem()
        Me.MNUGlobalSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.MNUCreateDatFiles = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lstPMapps
        '
        resources.ApplyResources(Me.lstPMapps, "lstPMapps")
        Me.lstPMapps.FormattingEnabled = True
        Me.lstPMapps.Name = "lstPMapps"
        '
        'btnAdd
        '
        resources.ApplyResources(Me.btnAdd, "btnAdd")
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'btnStart
        '
        resources.ApplyResources(Me.btnStart, "btnStart")
        Me.btnStart.Name = "btnStart"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Name = "btnClose"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnEdit
        '
        resources.ApplyResources(Me.btnEdit, "btnEdit")
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.UseVisualStyleBackColor = True
        '
        'chkAutoStart
        '
        resources.ApplyResources(Me.chkAutoStart, "chkAutoStart")
        Me.chkAutoStart.Name = "chkAutoStart"
        Me.chkAutoStart.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        resources.ApplyResources(Me.btnDelete, "btnDelete")
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnRename
        '
        resources.ApplyResources(Me.btnRename, "btnRename")
        Me.btnRename.Name = "btnRename"
        Me.btnRename.UseVisualStyleBackColor = True
        '
        'btnCreateSQLFile
        '
        resources.ApplyResources(Me.btnCreateSQLFile, "btnCreateSQLFile")
        Me.btnCreateSQLFile.Name = "btnCreateSQLFile"
        Me.btnCreateSQLFile.UseVisualStyleBackColor = True
        '
        'btnOpenPMProfile
        '
        resources.ApplyResources(Me.btnOpenPMProfile, "btnOpenPMProfile")
        Me.btnOpenPMProfile.Name = "btnOpenPMProfile"
        Me.btnOpenPMProfile.UseVisualStyleBackColor = True
        '
        'btnSelectPMTemplate
        '
        resources.ApplyResources(Me.btnSelectPMTemplate, "btnSelectPMTemplate")
        Me.btnSelectPMTemplate.Name = "btnSelectPMTemplate"
        Me.btnSelectPMTemplate.UseVisualStyleBackColor = True
        '
        'btnValidate
        '
        resources.ApplyResources(Me.btnValidate, "btnValidate")
        Me.btnValidate.Name = "btnValidate"
        Me.btnValidate.UseVisualStyleBackColor = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MNUFile, Me.MNUTools})
        resources.ApplyResources(Me.MenuStrip1, "MenuStrip1")
        Me.MenuStrip1.Name = "MenuStrip1"
        '
        'MNUFile
        '
        Me.MNUFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MNUFileClose})
        Me.MNUFile.Name = "MNUFile"
        resources.ApplyResources(Me.MNUFile, "MNUFile")
        '
        'MNUFileClose
        '
        Me.MNUFileClose.Name = "MNUFileClose"
        resources.ApplyResources(Me.MNUFileClose, "MNUFileClose")
        '
        'MNUTools
        '
        Me.MNUTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MNURepairTemplate, Me.ToolStripSeparator1, Me.MNUImportUsersFromAD, Me.ToolStripSeparator2, Me.MNUOpenLogFiles, Me.ToolStripSeparator3, Me.MNUUpgradePMDB, Me.MNUGlobalSettings, Me.ToolStripSeparator4, Me.MNUCreateDatFiles})
        Me.MNUTools.Name = "MNUTools"
        resources.ApplyResources(Me.MNUTools, "MNUTools")
        '
        'MNURepairTemplate
        '
        Me.MNURepairTemplate.Name = "MNURepairTemplate"
        resources.ApplyResources(Me.MNURepairTemplate, "MNURepairTemplate")
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'MNUImportUsersFromAD
        '
        Me.MNUImportUsersFromAD.Name = "MNUImportUsersFromAD"
        resources.ApplyResources(Me.MNUImportUsersFromAD, "MNUImportUsersFromAD")
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        '
        'MNUOpenLogFiles
        '
        Me.MNUOpenLogFiles.Name = "MNUOpenLogFiles"
        resources.ApplyResources(Me.MNUOpenLogFiles, "MNUOpenLogFiles")
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        resources.ApplyResources(Me.ToolStripSeparator3, "ToolStripSeparator3")
        '
        'MNUUpgradePMDB
        '
        Me.MNUUpgradePMDB.Name = "MNUUpgradePMDB"
        resources.ApplyResources(Me.MNUUpgradePMDB, "MNUUpgradePMDB")
        '
        'MNUGlobalSettings
        '
        Me.MNUGlobalSettings.Name = "MNUGlobalSettings"
        resources.ApplyResources(Me.MNUGlobalSettings, "MNUGlobalSettings")
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        resources.ApplyResources(Me.ToolStripSeparator4, "ToolStripSeparator4")
        '
        'MNUCreateDatFiles
        '
        Me.MNUCreateDatFiles.Name = "MNUCreateDatFiles"
        resources.ApplyResources(Me.MNUCreateDatFiles, "MNUCreateDatFiles")
        '
        'PMapps
        '
        Me.AcceptButton = Me.btnStart
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnClose
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.btnValidate)
        Me.Controls.Add(Me.btnSelectPMTemplate)
        Me.Controls.Add(Me.btnOpenPMProfile)
        Me.Controls.Add(Me.btnCreateSQLFile)
        Me.Controls.Add(Me.btnRename)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.chkAutoStart)
        Me.Controls.Add(Me.btnEdit)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.lstPMapps)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "PMapps"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lstPMapps As System.Windows.Forms.ListBox
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnEdit As System.Windows.Forms.Button
    Friend WithEvents chkAutoStart As System.Windows.Forms.CheckBox
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnRename As System.Windows.Forms.Button
    Friend WithEvents btnCreateSQLFile As System.Windows.Forms.Button
    Friend WithEvents btnOpenPMProfile As System.Windows.Forms.Button
    Friend WithEvents btnSelectPMTemplate As System.Windows.Forms.Button
    Friend WithEvents btnValidate As System.Windows.Forms.Button
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents MNUFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MNUFileClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MNUTools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MNURepairTemplate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MNUOpenLogFiles As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MNUImportUsersFromAD As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MNUUpgradePMDB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MNUGlobalSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MNUCreateDatFiles As System.Windows.Forms.ToolStripMenuItem
End Class
