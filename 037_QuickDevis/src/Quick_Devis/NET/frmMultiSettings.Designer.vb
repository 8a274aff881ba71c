Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMultiSettings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMultiSettings))
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.btnRemove = New System.Windows.Forms.Button()
        Me.btnUp = New System.Windows.Forms.Button()
        Me.btnDown = New System.Windows.Forms.Button()
        Me.btnLoadStandard = New System.Windows.Forms.Button()
        Me.btnLoadDefault = New System.Windows.Forms.Button()
        Me.btnLoadRecent = New System.Windows.Forms.Button()
        Me.btnLoadBrowse = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.chkLanguage = New System.Windows.Forms.CheckBox()
        Me.chkBlackWhite = New System.Windows.Forms.CheckBox()
        Me.chkCentering = New System.Windows.Forms.CheckBox()
        Me.chkMargins = New System.Windows.Forms.CheckBox()
        Me.chkHeaders = New System.Windows.Forms.CheckBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.chkOrientation = New System.Windows.Forms.CheckBox()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.GroupBox1.SuspendLayout
        Me.GroupBox2.SuspendLayout
        Me.GroupBox3.SuspendLayout
        Me.GroupBox4.SuspendLayout
        Me.GroupBox5.SuspendLayout
        Me.SuspendLayout
        '
        'ListView1
        '
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        resources.ApplyResources(Me.ListView1, "ListView1")
        Me.ListView1.Name = "ListView1"
        Me.ListView1.UseCompatibleStateImageBehavior = false
        '
        'btnAdd
        '
        resources.ApplyResources(Me.btnAdd, "btnAdd")
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.UseVisualStyleBackColor = true
        '
        'btnRemove
        '
        resources.ApplyResources(Me.btnRemove, "btnRemove")
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.UseVisualStyleBackColor = true
        '
        'btnUp
        '
        resources.ApplyResources(Me.btnUp, "btnUp")
        Me.btnUp.Name = "btnUp"
        Me.btnUp.UseVisualStyleBackColor = true
        '
        'btnDown
        '
        resources.ApplyResources(Me.btnDown, "btnDown")
        Me.btnDown.Name = "btnDown"
        Me.btnDown.UseVisualStyleBackColor = true
        '
        'btnLoadStandard
        '
        resources.ApplyResources(Me.btnLoadStandard, "btnLoadStandard")
        Me.btnLoadStandard.Name = "btnLoadStandard"
        Me.btnLoadStandard.UseVisualStyleBackColor = true
        '
        'btnLoadDefault
        '
        resources.ApplyResources(Me.btnLoadDefault, "btnLoadDefault")
        Me.btnLoadDefault.Name = "btnLoadDefault"
        Me.btnLoadDefault.UseVisualStyleBackColor = true
        '
        'btnLoadRecent
        '
        resources.ApplyResources(Me.btnLoadRecent, "btnLoadRecent")
        Me.btnLoadRecent.Name = "btnLoadRecent"
        Me.btnLoadRecent.UseVisualStyleBackColor = true
        '
        'btnLoadBrowse
        '
        resources.ApplyResources(Me.btnLoadBrowse, "btnLoadBrowse")
        Me.btnLoadBrowse.Name = "btnLoadBrowse"
        Me.btnLoadBrowse.UseVisualStyleBackColor = true
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnLoadStandard)
        Me.GroupBox1.Controls.Add(Me.btnLoadBrowse)
        Me.GroupBox1.Controls.Add(Me.btnLoadDefault)
        Me.GroupBox1.Controls.Add(Me.btnLoadRecent)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = false
        '
        'btnSave
        '
        resources.ApplyResources(Me.btnSave, "btnSave")
        Me.btnSave.Name = "btnSave"
        Me.btnSave.UseVisualStyleBackColor = true
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnSave)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = false
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.ListView1)
        Me.GroupBox3.Controls.Add(Me.btnAdd)
        Me.GroupBox3.Controls.Add(Me.btnRemove)
        Me.GroupBox3.Controls.Add(Me.btnDown)
        Me.GroupBox3.Controls.Add(Me.btnUp)
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = false
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.chkLanguage)
        Me.GroupBox4.Controls.Add(Me.chkBlackWhite)
        Me.GroupBox4.Controls.Add(Me.chkCentering)
        Me.GroupBox4.Controls.Add(Me.chkMargins)
        Me.GroupBox4.Controls.Add(Me.chkHeaders)
        Me.GroupBox4.Controls.Add(Me.CheckBox1)
        Me.GroupBox4.Controls.Add(Me.chkOrientation)
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = false
        '
        'chkLanguage
        '
        resources.ApplyResources(Me.chkLanguage, "chkLanguage")
        Me.chkLanguage.Checked = true
        Me.chkLanguage.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkLanguage.Name = "chkLanguage"
        Me.chkLanguage.UseVisualStyleBackColor = true
        '
        'chkBlackWhite
        '
        resources.ApplyResources(Me.chkBlackWhite, "chkBlackWhite")
        Me.chkBlackWhite.Checked = true
        Me.chkBlackWhite.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkBlackWhite.Name = "chkBlackWhite"
        Me.chkBlackWhite.UseVisualStyleBackColor = true
        '
        'chkCentering
        '
        resources.ApplyResources(Me.chkCentering, "chkCentering")
        Me.chkCentering.Checked = true
        Me.chkCentering.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCentering.Name = "chkCentering"
        Me.chkCentering.UseVisualStyleBackColor = true
        '
        'chkMargins
        '
        resources.ApplyResources(Me.chkMargins, "chkMargins")
        Me.chkMargins.Checked = true
        Me.chkMargins.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkMargins.Name = "chkMargins"
        Me.chkMargins.UseVisualStyleBackColor = true
        '
        'chkHeaders
        '
        resources.ApplyResources(Me.chkHeaders, "chkHeaders")
        Me.chkHeaders.Checked = true
        Me.chkHeaders.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkHeaders.Name = "chkHeaders"
        Me.chkHeaders.UseVisualStyleBackColor = true
        '
        'CheckBox1
        '
        resources.ApplyResources(Me.CheckBox1, "CheckBox1")
        Me.CheckBox1.Checked = true
        Me.CheckBox1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.UseVisualStyleBackColor = true
        '
        'chkOrientation
        '
        resources.ApplyResources(Me.chkOrientation, "chkOrientation")
        Me.chkOrientation.Checked = true
        Me.chkOrientation.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkOrientation.Name = "chkOrientation"
        Me.chkOrientation.UseVisualStyleBackColor = true
        '
        'btnClose
        '
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.Name = "btnClose"
        Me.btnClose.UseVisualStyleBackColor = true
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.TextBox1)
        resources.ApplyResources(Me.GroupBox5, "GroupBox5")
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.TabStop = false
        '
        'TextBox1
        '
        Me.TextBox1.AcceptsReturn = true
        resources.ApplyResources(Me.TextBox1, "TextBox1")
        Me.TextBox1.Name = "TextBox1"
        '
        'frmMultiSettings
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "frmMultiSettings"
        Me.GroupBox1.ResumeLayout(false)
        Me.GroupBox2.ResumeLayout(false)
        Me.GroupBox3.ResumeLayout(false)
        Me.GroupBox4.ResumeLayout(false)
        Me.GroupBox4.PerformLayout
        Me.GroupBox5.ResumeLayout(false)
        Me.GroupBox5.PerformLayout
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents btnUp As System.Windows.Forms.Button
    Friend WithEvents btnDown As System.Windows.Forms.Button
    Friend WithEvents btnLoadStandard As System.Windows.Forms.Button
    Friend WithEvents btnLoadDefault As System.Windows.Forms.Button
    Friend WithEvents btnLoadRecent As System.Windows.Forms.Button
    Friend WithEvents btnLoadBrowse As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents chkOrientation As System.Windows.Forms.CheckBox
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chkBlackWhite As System.Windows.Forms.CheckBox
    Friend WithEvents chkCentering As System.Windows.Forms.CheckBox
    Friend WithEvents chkMargins As System.Windows.Forms.CheckBox
    Friend WithEvents chkHeaders As System.Windows.Forms.CheckBox
    Friend WithEvents chkLanguage As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
End Class
End Namespace
