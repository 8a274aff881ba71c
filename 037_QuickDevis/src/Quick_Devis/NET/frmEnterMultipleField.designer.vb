Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEnterMultipleField
    Inherits System.Windows.Forms.Form

    'Form surcharge la méthode dispose pour nettoyer la liste des composants.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEnterMultipleField))
        Me.FrameMain = New System.Windows.Forms.Panel()
        Me.chkUseWBSQuantity = New System.Windows.Forms.CheckBox()
        Me.lblAllowEditing = New System.Windows.Forms.Label()
        Me.grpShowEditValues = New System.Windows.Forms.Panel()
        Me.chkMinutes = New System.Windows.Forms.CheckBox()
        Me.chkShared = New System.Windows.Forms.CheckBox()
        Me.chkTotals = New System.Windows.Forms.CheckBox()
        Me.chkBranches = New System.Windows.Forms.CheckBox()
        Me.chkHideInProgress = New System.Windows.Forms.CheckBox()
        Me.chkHideInEstimate = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.chkUnitOrTotal = New System.Windows.Forms.CheckBox()
        Me.lblText = New System.Windows.Forms.Label()
        Me.btnInfo = New Elegant.Ui.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtNumberID = New System.Windows.Forms.TextBox()
        Me.TexMnemonic = New System.Windows.Forms.TextBox()
        Me.lblShownName = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmbField = New Elegant.Ui.ComboBox()
        Me.cmbBreakdownField = New Elegant.Ui.ComboBox()
        Me.txtShownFieldName = New System.Windows.Forms.TextBox()
        Me.lbFieldItems = New System.Windows.Forms.CheckedListBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.rbMultipleColumns = New System.Windows.Forms.RadioButton()
        Me.rbSingleColumn = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShapeAllowEditing = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape6 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape5 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape4 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.chkCumulate = New System.Windows.Forms.CheckBox()
        Me.FrameMain.SuspendLayout()
        Me.grpShowEditValues.SuspendLayout()
        Me.SuspendLayout()
        '
        'FrameMain
        '
        resources.ApplyResources(Me.FrameMain, "FrameMain")
        Me.FrameMain.BackColor = System.Drawing.SystemColors.Window
        Me.FrameMain.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.FrameMain.Controls.Add(Me.chkCumulate)
        Me.FrameMain.Controls.Add(Me.chkUseWBSQuantity)
        Me.FrameMain.Controls.Add(Me.lblAllowEditing)
        Me.FrameMain.Controls.Add(Me.grpShowEditValues)
        Me.FrameMain.Controls.Add(Me.chkHideInProgress)
        Me.FrameMain.Controls.Add(Me.chkHideInEstimate)
        Me.FrameMain.Controls.Add(Me.Label7)
        Me.FrameMain.Controls.Add(Me.chkUnitOrTotal)
        Me.FrameMain.Controls.Add(Me.lblText)
        Me.FrameMain.Controls.Add(Me.btnInfo)
        Me.FrameMain.Controls.Add(Me.Label6)
        Me.FrameMain.Controls.Add(Me.txtNumberID)
        Me.FrameMain.Controls.Add(Me.TexMnemonic)
        Me.FrameMain.Controls.Add(Me.lblShownName)
        Me.FrameMain.Controls.Add(Me.Label5)
        Me.FrameMain.Controls.Add(Me.cmbField)
        Me.FrameMain.Controls.Add(Me.cmbBreakdownField)
        Me.FrameMain.Controls.Add(Me.txtShownFieldName)
        Me.FrameMain.Controls.Add(Me.lbFieldItems)
        Me.FrameMain.Controls.Add(Me.Label3)
        Me.FrameMain.Controls.Add(Me.Label4)
        Me.FrameMain.Controls.Add(Me.rbMultipleColumns)
        Me.FrameMain.Controls.Add(Me.rbSingleColumn)
        Me.FrameMain.Controls.Add(Me.Label2)
        Me.FrameMain.Controls.Add(Me.Label1)
        Me.FrameMain.Controls.Add(Me.ShapeContainer1)
        Me.FrameMain.Name = "FrameMain"
        '
        'chkUseWBSQuantity
        '
        resources.ApplyResources(Me.chkUseWBSQuantity, "chkUseWBSQuantity")
        Me.chkUseWBSQuantity.Name = "chkUseWBSQuantity"
        Me.chkUseWBSQuantity.UseVisualStyleBackColor = True
        '
        'lblAllowEditing
        '
        resources.ApplyResources(Me.lblAllowEditing, "lblAllowEditing")
        Me.lblAllowEditing.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblAllowEditing.Name = "lblAllowEditing"
        '
        'grpShowEditValues
        '
        Me.grpShowEditValues.Controls.Add(Me.chkMinutes)
        Me.grpShowEditValues.Controls.Add(Me.chkShared)
        Me.grpShowEditValues.Controls.Add(Me.chkTotals)
        Me.grpShowEditValues.Controls.Add(Me.chkBranches)
        resources.ApplyResources(Me.grpShowEditValues, "grpShowEditValues")
        Me.grpShowEditValues.Name = "grpShowEditValues"
        '
        'chkMinutes
        '
        resources.ApplyResources(Me.chkMinutes, "chkMinutes")
        Me.chkMinutes.Name = "chkMinutes"
        Me.chkMinutes.UseVisualStyleBackColor = True
        '
        'chkShared
        '
        resources.ApplyResources(Me.chkShared, "chkShared")
        Me.chkShared.Name = "chkShared"
        Me.chkShared.UseVisualStyleBackColor = True
        '
        'chkTotals
        '
        resources.ApplyResources(Me.chkTotals, "chkTotals")
        Me.chkTotals.Name = "chkTotals"
        Me.chkTotals.UseVisualStyleBackColor = True
        '
        'chkBranches
        '
        resources.ApplyResources(Me.chkBranches, "chkBranches")
        Me.chkBranches.Name = "chkBranches"
        Me.chkBranches.UseVisualStyleBackColor = True
        '
        'chkHideInProgress
        '
        resources.ApplyResources(Me.chkHideInProgress, "chkHideInProgress")
        Me.chkHideInProgress.Name = "chkHideInProgress"
        Me.chkHideInProgress.UseVisualStyleBackColor = True
        '
        'chkHideInEstimate
        '
        resources.ApplyResources(Me.chkHideInEstimate, "chkHideInEstimate")
        Me.chkHideInEstimate.Name = "chkHideInEstimate"
        Me.chkHideInEstimate.UseVisualStyleBackColor = True
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label7.Name = "Label7"
        '
        'chkUnitOrTotal
        '
        resources.ApplyResources(Me.chkUnitOrTotal, "chkUnitOrTotal")
        Me.chkUnitOrTotal.Name = "chkUnitOrTotal"
        Me.chkUnitOrTotal.UseVisualStyleBackColor = True
        '
        'lblText
        '
        resources.ApplyResources(Me.lblText, "lblText")
        Me.lblText.BackColor = System.Drawing.SystemColors.Info
        Me.lblText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblText.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.lblText.Name = "lblText"
        '
        'btnInfo
        '
        Me.btnInfo.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfo.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.btnInfo.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo.Id = "7e639983-150c-4ad1-a319-325a5167bba5"
        resources.ApplyResources(Me.btnInfo, "btnInfo")
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.ScreenTip.Caption = resources.GetString("btnInfo.ScreenTip.Caption")
        Me.btnInfo.ScreenTip.Image = My.Resources.Resources.info
        Me.btnInfo.ScreenTip.Text = resources.GetString("btnInfo.ScreenTip.Text")
        Me.btnInfo.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo.UseVisualThemeForForeground = False
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Name = "Label6"
        '
        'txtNumberID
        '
        Me.txtNumberID.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.txtNumberID, "txtNumberID")
        Me.txtNumberID.Name = "txtNumberID"
        Me.txtNumberID.ReadOnly = True
        '
        'TexMnemonic
        '
        Me.TexMnemonic.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.TexMnemonic, "TexMnemonic")
        Me.TexMnemonic.Name = "TexMnemonic"
        Me.TexMnemonic.ReadOnly = True
        '
        'lblShownName
        '
        resources.ApplyResources(Me.lblShownName, "lblShownName")
        Me.lblShownName.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblShownName.Name = "lblShownName"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label5.Name = "Label5"
        '
        'cmbField
        '
        Me.cmbField.Editable = False
        Me.cmbField.FormattingEnabled = False
        Me.cmbField.Id = "6b227d99-8959-407e-8847-c15ea4e64e14"
        resources.ApplyResources(Me.cmbField, "cmbField")
        Me.cmbField.Name = "cmbField"
        Me.cmbField.TextEditorWidth = 356
        Me.cmbField.UseVisualThemeForBackground = False
        Me.cmbField.UseVisualThemeForForeground = False
        '
        'cmbBreakdownField
        '
        Me.cmbBreakdownField.Editable = False
        Me.cmbBreakdownField.FormattingEnabled = False
        Me.cmbBreakdownField.Id = "ccc0ce51-d55c-40c9-9454-48adc6b3d7fe"
        resources.ApplyResources(Me.cmbBreakdownField, "cmbBreakdownField")
        Me.cmbBreakdownField.Name = "cmbBreakdownField"
        Me.cmbBreakdownField.TextEditorWidth = 356
        Me.cmbBreakdownField.UseVisualThemeForBackground = False
        Me.cmbBreakdownField.UseVisualThemeForForeground = False
        '
        'txtShownFieldName
        '
        Me.txtShownFieldName.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.txtShownFieldName, "txtShownFieldName")
        Me.txtShownFieldName.Name = "txtShownFieldName"
        '
        'lbFieldItems
        '
        Me.lbFieldItems.CheckOnClick = True
        Me.lbFieldItems.FormattingEnabled = True
        resources.ApplyResources(Me.lbFieldItems, "lbFieldItems")
        Me.lbFieldItems.Name = "lbFieldItems"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Name = "Label3"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label4.Name = "Label4"
        '
        'rbMultipleColumns
        '
        resources.ApplyResources(Me.rbMultipleColumns, "rbMultipleColumns")
        Me.rbMultipleColumns.Name = "rbMultipleColumns"
        Me.rbMultipleColumns.UseVisualStyleBackColor = True
        '
        'rbSingleColumn
        '
        resources.ApplyResources(Me.rbSingleColumn, "rbSingleColumn")
        Me.rbSingleColumn.Checked = True
        Me.rbSingleColumn.Name = "rbSingleColumn"
        Me.rbSingleColumn.TabStop = True
        Me.rbSingleColumn.UseVisualStyleBackColor = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label2.Name = "Label2"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label1.Name = "Label1"
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShapeAllowEditing, Me.LineShape6, Me.LineShape5, Me.LineShape4, Me.LineShape3, Me.LineShape2, Me.LineShape1})
        Me.ShapeContainer1.TabStop = False
        '
        'LineShapeAllowEditing
        '
        resources.ApplyResources(Me.LineShapeAllowEditing, "LineShapeAllowEditing")
        Me.LineShapeAllowEditing.Cursor = System.Windows.Forms.Cursors.Default
        Me.LineShapeAllowEditing.Name = "LineShapeAllowEditing"
        '
        'LineShape6
        '
        resources.ApplyResources(Me.LineShape6, "LineShape6")
        Me.LineShape6.Cursor = System.Windows.Forms.Cursors.Default
        Me.LineShape6.Name = "LineShape6"
        '
        'LineShape5
        '
        resources.ApplyResources(Me.LineShape5, "LineShape5")
        Me.LineShape5.Name = "LineShape5"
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
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.BackColor = System.Drawing.SystemColors.Control
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'chkCumulate
        '
        resources.ApplyResources(Me.chkCumulate, "chkCumulate")
        Me.chkCumulate.Name = "chkCumulate"
        Me.chkCumulate.UseVisualStyleBackColor = True
        '
        'frmEnterMultipleField
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.FrameMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEnterMultipleField"
        Me.FrameMain.ResumeLayout(False)
        Me.FrameMain.PerformLayout()
        Me.grpShowEditValues.ResumeLayout(False)
        Me.grpShowEditValues.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FrameMain As Panel
    Friend WithEvents Label1 As Label
    Friend WithEvents ShapeContainer1 As PowerPacks.ShapeContainer
    Friend WithEvents LineShape1 As PowerPacks.LineShape
    Friend WithEvents Label2 As Label
    Friend WithEvents rbMultipleColumns As RadioButton
    Friend WithEvents rbSingleColumn As RadioButton
    Friend WithEvents LineShape2 As PowerPacks.LineShape
    Friend WithEvents Label4 As Label
    Friend WithEvents lbFieldItems As CheckedListBox
    Friend WithEvents Label3 As Label
    Friend WithEvents LineShape3 As PowerPacks.LineShape
    Friend WithEvents txtShownFieldName As TextBox
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnOK As Button
    Friend WithEvents cmbBreakdownField As Elegant.Ui.ComboBox
    Friend WithEvents cmbField As Elegant.Ui.ComboBox
    Friend WithEvents TexMnemonic As TextBox
    Friend WithEvents lblShownName As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents LineShape5 As PowerPacks.LineShape
    Friend WithEvents LineShape4 As PowerPacks.LineShape
    Friend WithEvents Label6 As Label
    Friend WithEvents txtNumberID As TextBox
    Friend WithEvents btnInfo As Elegant.Ui.Button
    Friend WithEvents lblText As Label
    Friend WithEvents chkUnitOrTotal As CheckBox
    Friend WithEvents chkHideInProgress As CheckBox
    Friend WithEvents chkHideInEstimate As CheckBox
    Friend WithEvents Label7 As Label
    Friend WithEvents LineShape6 As PowerPacks.LineShape
    Friend WithEvents lblAllowEditing As Label
    Friend WithEvents grpShowEditValues As Panel
    Friend WithEvents chkMinutes As CheckBox
    Friend WithEvents chkShared As CheckBox
    Friend WithEvents chkTotals As CheckBox
    Friend WithEvents chkBranches As CheckBox
    Friend WithEvents LineShapeAllowEditing As PowerPacks.LineShape
    Friend WithEvents chkUseWBSQuantity As CheckBox
    Friend WithEvents chkCumulate As CheckBox
End Class
End Namespace
