Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUpdateRows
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUpdateRows))
        Me.lstUpdate = New System.Windows.Forms.CheckedListBox()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SelectAllToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectNoneToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.chkUUserField = New System.Windows.Forms.CheckBox()
        Me.chkUManufacturer = New System.Windows.Forms.CheckBox()
        Me.chkUFamily = New System.Windows.Forms.CheckBox()
        Me.chkUReference = New System.Windows.Forms.CheckBox()
        Me.chkUDescription = New System.Windows.Forms.CheckBox()
        Me.lstDatabase = New System.Windows.Forms.CheckedListBox()
        Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SelectAllToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectNoneToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnUpdate = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.chkSets = New System.Windows.Forms.CheckBox()
        Me.chkArticles = New System.Windows.Forms.CheckBox()
        Me.btnWholeEstimate = New Elegant.Ui.CheckBox()
        Me.lblScope = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.chkMDescription = New System.Windows.Forms.CheckBox()
        Me.chkMUserField = New System.Windows.Forms.CheckBox()
        Me.chkMFamily = New System.Windows.Forms.CheckBox()
        Me.chkMReference = New System.Windows.Forms.CheckBox()
        Me.chkMManufacturer = New System.Windows.Forms.CheckBox()
        Me.ChkAllCriteriaSame = New Elegant.Ui.CheckBox()
        Me.btnInfo = New Elegant.Ui.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblUpdatealso = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LblUpdate = New System.Windows.Forms.Label()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape4 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.ContextMenuStrip2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'lstUpdate
        '
        Me.lstUpdate.CheckOnClick = True
        Me.lstUpdate.ContextMenuStrip = Me.ContextMenuStrip1
        Me.lstUpdate.FormattingEnabled = True
        resources.ApplyResources(Me.lstUpdate, "lstUpdate")
        Me.lstUpdate.Name = "lstUpdate"
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SelectAllToolStripMenuItem1, Me.SelectNoneToolStripMenuItem1})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'SelectAllToolStripMenuItem1
        '
        resources.ApplyResources(Me.SelectAllToolStripMenuItem1, "SelectAllToolStripMenuItem1")
        Me.SelectAllToolStripMenuItem1.Name = "SelectAllToolStripMenuItem1"
        '
        'SelectNoneToolStripMenuItem1
        '
        resources.ApplyResources(Me.SelectNoneToolStripMenuItem1, "SelectNoneToolStripMenuItem1")
        Me.SelectNoneToolStripMenuItem1.Name = "SelectNoneToolStripMenuItem1"
        '
        'chkUUserField
        '
        resources.ApplyResources(Me.chkUUserField, "chkUUserField")
        Me.chkUUserField.Name = "chkUUserField"
        Me.chkUUserField.UseVisualStyleBackColor = True
        '
        'chkUManufacturer
        '
        resources.ApplyResources(Me.chkUManufacturer, "chkUManufacturer")
        Me.chkUManufacturer.Name = "chkUManufacturer"
        Me.chkUManufacturer.UseVisualStyleBackColor = True
        '
        'chkUFamily
        '
        resources.ApplyResources(Me.chkUFamily, "chkUFamily")
        Me.chkUFamily.Name = "chkUFamily"
        Me.chkUFamily.UseVisualStyleBackColor = True
        '
        'chkUReference
        '
        resources.ApplyResources(Me.chkUReference, "chkUReference")
        Me.chkUReference.Name = "chkUReference"
        Me.chkUReference.UseVisualStyleBackColor = True
        '
        'chkUDescription
        '
        resources.ApplyResources(Me.chkUDescription, "chkUDescription")
        Me.chkUDescription.Name = "chkUDescription"
        Me.chkUDescription.UseVisualStyleBackColor = True
        '
        'lstDatabase
        '
        Me.lstDatabase.CheckOnClick = True
        Me.lstDatabase.ContextMenuStrip = Me.ContextMenuStrip2
        Me.lstDatabase.FormattingEnabled = True
        resources.ApplyResources(Me.lstDatabase, "lstDatabase")
        Me.lstDatabase.Name = "lstDatabase"
        '
        'ContextMenuStrip2
        '
        Me.ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SelectAllToolStripMenuItem2, Me.SelectNoneToolStripMenuItem2})
        Me.ContextMenuStrip2.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip2, "ContextMenuStrip2")
        '
        'SelectAllToolStripMenuItem2
        '
        resources.ApplyResources(Me.SelectAllToolStripMenuItem2, "SelectAllToolStripMenuItem2")
        Me.SelectAllToolStripMenuItem2.Name = "SelectAllToolStripMenuItem2"
        '
        'SelectNoneToolStripMenuItem2
        '
        resources.ApplyResources(Me.SelectNoneToolStripMenuItem2, "SelectNoneToolStripMenuItem2")
        Me.SelectNoneToolStripMenuItem2.Name = "SelectNoneToolStripMenuItem2"
        '
        'btnUpdate
        '
        resources.ApplyResources(Me.btnUpdate, "btnUpdate")
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.chkSets)
        Me.Panel1.Controls.Add(Me.chkArticles)
        Me.Panel1.Controls.Add(Me.btnWholeEstimate)
        Me.Panel1.Controls.Add(Me.lblScope)
        Me.Panel1.Controls.Add(Me.Panel3)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.ChkAllCriteriaSame)
        Me.Panel1.Controls.Add(Me.btnInfo)
        Me.Panel1.Controls.Add(Me.lstDatabase)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.lblUpdatealso)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.LblUpdate)
        Me.Panel1.Controls.Add(Me.lstUpdate)
        Me.Panel1.Controls.Add(Me.ShapeContainer1)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'chkSets
        '
        resources.ApplyResources(Me.chkSets, "chkSets")
        Me.chkSets.Name = "chkSets"
        Me.chkSets.UseVisualStyleBackColor = True
        '
        'chkArticles
        '
        resources.ApplyResources(Me.chkArticles, "chkArticles")
        Me.chkArticles.Name = "chkArticles"
        Me.chkArticles.UseVisualStyleBackColor = True
        '
        'btnWholeEstimate
        '
        Me.btnWholeEstimate.Id = "b88a6b3a-6e94-4766-a112-309b238bdccf"
        resources.ApplyResources(Me.btnWholeEstimate, "btnWholeEstimate")
        Me.btnWholeEstimate.Name = "btnWholeEstimate"
        Me.btnWholeEstimate.ScreenTip.Caption = resources.GetString("btnWholeEstimate.ScreenTip.Caption")
        Me.btnWholeEstimate.ScreenTip.Image = My.Resources.Resources.info
        Me.btnWholeEstimate.ScreenTip.Text = resources.GetString("btnWholeEstimate.ScreenTip.Text")
        Me.btnWholeEstimate.UseVisualThemeForForeground = False
        '
        'lblScope
        '
        Me.lblScope.ForeColor = System.Drawing.Color.SteelBlue
        resources.ApplyResources(Me.lblScope, "lblScope")
        Me.lblScope.Name = "lblScope"
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.SystemColors.Window
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.chkUDescription)
        Me.Panel3.Controls.Add(Me.chkUManufacturer)
        Me.Panel3.Controls.Add(Me.chkUReference)
        Me.Panel3.Controls.Add(Me.chkUFamily)
        Me.Panel3.Controls.Add(Me.chkUUserField)
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.Name = "Panel3"
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.SystemColors.Window
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.chkMDescription)
        Me.Panel2.Controls.Add(Me.chkMUserField)
        Me.Panel2.Controls.Add(Me.chkMFamily)
        Me.Panel2.Controls.Add(Me.chkMReference)
        Me.Panel2.Controls.Add(Me.chkMManufacturer)
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'chkMDescription
        '
        resources.ApplyResources(Me.chkMDescription, "chkMDescription")
        Me.chkMDescription.Name = "chkMDescription"
        Me.chkMDescription.UseVisualStyleBackColor = True
        '
        'chkMUserField
        '
        resources.ApplyResources(Me.chkMUserField, "chkMUserField")
        Me.chkMUserField.Name = "chkMUserField"
        Me.chkMUserField.UseVisualStyleBackColor = True
        '
        'chkMFamily
        '
        resources.ApplyResources(Me.chkMFamily, "chkMFamily")
        Me.chkMFamily.Name = "chkMFamily"
        Me.chkMFamily.UseVisualStyleBackColor = True
        '
        'chkMReference
        '
        resources.ApplyResources(Me.chkMReference, "chkMReference")
        Me.chkMReference.Name = "chkMReference"
        Me.chkMReference.UseVisualStyleBackColor = True
        '
        'chkMManufacturer
        '
        resources.ApplyResources(Me.chkMManufacturer, "chkMManufacturer")
        Me.chkMManufacturer.Name = "chkMManufacturer"
        Me.chkMManufacturer.UseVisualStyleBackColor = True
        '
        'ChkAllCriteriaSame
        '
        Me.ChkAllCriteriaSame.Id = "70a4d7ab-1ce4-4ae8-9ed6-0527ca84e509"
        resources.ApplyResources(Me.ChkAllCriteriaSame, "ChkAllCriteriaSame")
        Me.ChkAllCriteriaSame.Name = "ChkAllCriteriaSame"
        Me.ChkAllCriteriaSame.ScreenTip.Caption = resources.GetString("ChkAllCriteriaSame.ScreenTip.Caption")
        Me.ChkAllCriteriaSame.ScreenTip.Image = My.Resources.Resources.info
        Me.ChkAllCriteriaSame.ScreenTip.Text = resources.GetString("ChkAllCriteriaSame.ScreenTip.Text")
        Me.ChkAllCriteriaSame.UseVisualThemeForForeground = False
        '
        'btnInfo
        '
        Me.btnInfo.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfo.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.btnInfo.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo.Id = "9349a289-30ef-4da9-919f-0f2fe9245ff7"
        resources.ApplyResources(Me.btnInfo, "btnInfo")
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.ScreenTip.Caption = resources.GetString("btnInfo.ScreenTip.Caption")
        Me.btnInfo.ScreenTip.Text = resources.GetString("btnInfo.ScreenTip.Text")
        Me.btnInfo.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo.UseVisualThemeForForeground = False
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label3.Name = "Label3"
        '
        'lblUpdatealso
        '
        resources.ApplyResources(Me.lblUpdatealso, "lblUpdatealso")
        Me.lblUpdatealso.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblUpdatealso.Name = "lblUpdatealso"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label1.Name = "Label1"
        '
        'LblUpdate
        '
        resources.ApplyResources(Me.LblUpdate, "LblUpdate")
        Me.LblUpdate.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblUpdate.Name = "LblUpdate"
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape4, Me.LineShape3, Me.LineShape2, Me.LineShape1})
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape4
        '
        resources.ApplyResources(Me.LineShape4, "LineShape4")
        Me.LineShape4.Name = "LineShape4"
        '
        'LineShape3
        '
        resources.ApplyResources(Me.LineShape3, "LineShape3")
        Me.LineShape3.Name = "LineShape3"
        '
        'LineShape2
        '
        resources.ApplyResources(Me.LineShape2, "LineShape2")
        Me.LineShape2.Name = "LineShape2"
        '
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Name = "LineShape1"
        '
        'frmUpdateRows
        '
        Me.AcceptButton = Me.btnUpdate
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnCancel
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnUpdate)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUpdateRows"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ContextMenuStrip2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents chkUUserField As CheckBox
    Friend WithEvents chkUManufacturer As CheckBox
    Friend WithEvents chkUFamily As CheckBox
    Friend WithEvents chkUReference As CheckBox
    Friend WithEvents chkUDescription As CheckBox
    Friend WithEvents btnUpdate As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents lstDatabase As CheckedListBox
    Friend WithEvents lstUpdate As CheckedListBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents LblUpdate As Label
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents lblUpdatealso As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents LineShape3 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineShape4 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents Panel3 As Panel
    Friend WithEvents btnInfo As Elegant.Ui.Button
    Friend WithEvents Panel2 As Panel
    Friend WithEvents chkMDescription As CheckBox
    Friend WithEvents chkMUserField As CheckBox
    Friend WithEvents chkMFamily As CheckBox
    Friend WithEvents chkMReference As CheckBox
    Friend WithEvents chkMManufacturer As CheckBox
    Friend WithEvents ChkAllCriteriaSame As Elegant.Ui.CheckBox
    Friend WithEvents lblScope As Label
    Public WithEvents btnWholeEstimate As Elegant.Ui.CheckBox
    Friend WithEvents chkSets As CheckBox
    Friend WithEvents chkArticles As CheckBox
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents SelectAllToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents SelectNoneToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents ContextMenuStrip2 As ContextMenuStrip
    Friend WithEvents SelectAllToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents SelectNoneToolStripMenuItem2 As ToolStripMenuItem
End Class
End Namespace
