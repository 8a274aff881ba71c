Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmBoQUserColumns
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBoQUserColumns))
        Me.chkFormula = New Elegant.Ui.CheckBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblComment = New System.Windows.Forms.Label()
        Me.txtComment = New System.Windows.Forms.TextBox()
        Me.chkCumulate = New Elegant.Ui.CheckBox()
        Me.chkReturnQtyProgress = New Elegant.Ui.CheckBox()
        Me.ChkReturnQtyEstimates = New Elegant.Ui.CheckBox()
        Me.chkHideInProgress = New System.Windows.Forms.CheckBox()
        Me.chkHideInEstimate = New System.Windows.Forms.CheckBox()
        Me.lblText1 = New System.Windows.Forms.Label()
        Me.lblText = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblNrUniqueIdentifier = New System.Windows.Forms.Label()
        Me.txtNumberID = New System.Windows.Forms.TextBox()
        Me.btnInfo1 = New Elegant.Ui.Button()
        Me.lblShownName = New System.Windows.Forms.Label()
        Me.txtShownName = New System.Windows.Forms.TextBox()
        Me.grpTotals = New System.Windows.Forms.Panel()
        Me.rbFormula = New System.Windows.Forms.RadioButton()
        Me.rbSum = New System.Windows.Forms.RadioButton()
        Me.rbNothing = New System.Windows.Forms.RadioButton()
        Me.chkFormatting = New System.Windows.Forms.CheckBox()
        Me.chkFormulaOnExtraRows = New System.Windows.Forms.CheckBox()
        Me.chkFormulaOnBranches = New System.Windows.Forms.CheckBox()
        Me.grpShowEditValues = New System.Windows.Forms.Panel()
        Me.chkMinutes = New System.Windows.Forms.CheckBox()
        Me.chkShared = New System.Windows.Forms.CheckBox()
        Me.chkTotals = New System.Windows.Forms.CheckBox()
        Me.chkBranches = New System.Windows.Forms.CheckBox()
        Me.LblOntotalRows = New System.Windows.Forms.Label()
        Me.LblEditValues = New System.Windows.Forms.Label()
        Me.LblShow = New System.Windows.Forms.Label()
        Me.LblColumn = New System.Windows.Forms.Label()
        Me.btnInfo = New Elegant.Ui.Button()
        Me.LblUniqueIdentifier = New System.Windows.Forms.Label()
        Me.txtColumnID = New System.Windows.Forms.TextBox()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LneShowName = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LneUnique = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LneShow = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LneColumn = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.lblShowValues = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.grpTotals.SuspendLayout()
        Me.grpShowEditValues.SuspendLayout()
        Me.SuspendLayout()
        '
        'chkFormula
        '
        Me.chkFormula.Id = "870cb69f-c77b-49c3-8645-4c51ecfa9a6a"
        resources.ApplyResources(Me.chkFormula, "chkFormula")
        Me.chkFormula.Name = "chkFormula"
        Me.chkFormula.ScreenTip.Caption = resources.GetString("chkFormula.ScreenTip.Caption")
        Me.chkFormula.ScreenTip.Image = My.Resources.Resources.info
        Me.chkFormula.ScreenTip.Text = resources.GetString("chkFormula.ScreenTip.Text")
        Me.chkFormula.UseVisualThemeForBackground = False
        Me.chkFormula.UseVisualThemeForForeground = False
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.BackColor = System.Drawing.SystemColors.Control
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.lblComment)
        Me.Panel1.Controls.Add(Me.txtComment)
        Me.Panel1.Controls.Add(Me.chkCumulate)
        Me.Panel1.Controls.Add(Me.chkReturnQtyProgress)
        Me.Panel1.Controls.Add(Me.ChkReturnQtyEstimates)
        Me.Panel1.Controls.Add(Me.chkHideInProgress)
        Me.Panel1.Controls.Add(Me.chkHideInEstimate)
        Me.Panel1.Controls.Add(Me.lblText1)
        Me.Panel1.Controls.Add(Me.lblText)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.lblNrUniqueIdentifier)
        Me.Panel1.Controls.Add(Me.txtNumberID)
        Me.Panel1.Controls.Add(Me.btnInfo1)
        Me.Panel1.Controls.Add(Me.lblShownName)
        Me.Panel1.Controls.Add(Me.txtShownName)
        Me.Panel1.Controls.Add(Me.grpTotals)
        Me.Panel1.Controls.Add(Me.grpShowEditValues)
        Me.Panel1.Controls.Add(Me.LblOntotalRows)
        Me.Panel1.Controls.Add(Me.LblEditValues)
        Me.Panel1.Controls.Add(Me.LblShow)
        Me.Panel1.Controls.Add(Me.LblColumn)
        Me.Panel1.Controls.Add(Me.btnInfo)
        Me.Panel1.Controls.Add(Me.LblUniqueIdentifier)
        Me.Panel1.Controls.Add(Me.txtColumnID)
        Me.Panel1.Controls.Add(Me.chkFormula)
        Me.Panel1.Controls.Add(Me.ShapeContainer1)
        Me.Panel1.Name = "Panel1"
        '
        'lblComment
        '
        resources.ApplyResources(Me.lblComment, "lblComment")
        Me.lblComment.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblComment.Name = "lblComment"
        '
        'txtComment
        '
        Me.txtComment.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.txtComment, "txtComment")
        Me.txtComment.Name = "txtComment"
        '
        'chkCumulate
        '
        Me.chkCumulate.Id = "501a316d-d5b4-483b-953d-fd74b020178e"
        resources.ApplyResources(Me.chkCumulate, "chkCumulate")
        Me.chkCumulate.Name = "chkCumulate"
        Me.chkCumulate.ScreenTip.Caption = resources.GetString("chkCumulate.ScreenTip.Caption")
        Me.chkCumulate.ScreenTip.Image = My.Resources.Resources.info
        Me.chkCumulate.ScreenTip.Text = resources.GetString("chkCumulate.ScreenTip.Text")
        Me.chkCumulate.UseVisualThemeForBackground = False
        Me.chkCumulate.UseVisualThemeForForeground = False
        '
        'chkReturnQtyProgress
        '
        Me.chkReturnQtyProgress.Id = "0a54d4b0-64dc-471e-8194-461c7b6b50ee"
        resources.ApplyResources(Me.chkReturnQtyProgress, "chkReturnQtyProgress")
        Me.chkReturnQtyProgress.Name = "chkReturnQtyProgress"
        Me.chkReturnQtyProgress.ScreenTip.Caption = resources.GetString("chkReturnQtyProgress.ScreenTip.Caption")
        Me.chkReturnQtyProgress.ScreenTip.Image = My.Resources.Resources.info
        Me.chkReturnQtyProgress.ScreenTip.Text = resources.GetString("chkReturnQtyProgress.ScreenTip.Text")
        Me.chkReturnQtyProgress.UseVisualThemeForBackground = False
        Me.chkReturnQtyProgress.UseVisualThemeForForeground = False
        '
        'ChkReturnQtyEstimates
        '
        Me.ChkReturnQtyEstimates.Id = "94851a1d-c420-4eed-9730-637b08ca3a8d"
        resources.ApplyResources(Me.ChkReturnQtyEstimates, "ChkReturnQtyEstimates")
        Me.ChkReturnQtyEstimates.Name = "ChkReturnQtyEstimates"
        Me.ChkReturnQtyEstimates.ScreenTip.Caption = resources.GetString("ChkReturnQtyEstimates.ScreenTip.Caption")
        Me.ChkReturnQtyEstimates.ScreenTip.Image = My.Resources.Resources.info
        Me.ChkReturnQtyEstimates.ScreenTip.Text = resources.GetString("ChkReturnQtyEstimates.ScreenTip.Text")
        Me.ChkReturnQtyEstimates.UseVisualThemeForBackground = False
        Me.ChkReturnQtyEstimates.UseVisualThemeForForeground = False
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
        'lblText1
        '
        resources.ApplyResources(Me.lblText1, "lblText1")
        Me.lblText1.BackColor = System.Drawing.SystemColors.Info
        Me.lblText1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblText1.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.lblText1.Name = "lblText1"
        '
        'lblText
        '
        resources.ApplyResources(Me.lblText, "lblText")
        Me.lblText.BackColor = System.Drawing.SystemColors.Info
        Me.lblText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblText.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.lblText.Name = "lblText"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label1.Name = "Label1"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Name = "Label3"
        '
        'lblNrUniqueIdentifier
        '
        resources.ApplyResources(Me.lblNrUniqueIdentifier, "lblNrUniqueIdentifier")
        Me.lblNrUniqueIdentifier.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblNrUniqueIdentifier.Name = "lblNrUniqueIdentifier"
        '
        'txtNumberID
        '
        Me.txtNumberID.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.txtNumberID, "txtNumberID")
        Me.txtNumberID.Name = "txtNumberID"
        Me.txtNumberID.ReadOnly = True
        '
        'btnInfo1
        '
        Me.btnInfo1.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfo1.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.btnInfo1.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo1.Id = "2ce4c41e-96ef-4425-86be-69ae7f28f6f6"
        resources.ApplyResources(Me.btnInfo1, "btnInfo1")
        Me.btnInfo1.Name = "btnInfo1"
        Me.btnInfo1.ScreenTip.Caption = resources.GetString("btnInfo1.ScreenTip.Caption")
        Me.btnInfo1.ScreenTip.Image = My.Resources.Resources.info
        Me.btnInfo1.ScreenTip.Text = resources.GetString("btnInfo1.ScreenTip.Text")
        Me.btnInfo1.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo1.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo1.UseVisualThemeForForeground = False
        '
        'lblShownName
        '
        resources.ApplyResources(Me.lblShownName, "lblShownName")
        Me.lblShownName.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblShownName.Name = "lblShownName"
        '
        'txtShownName
        '
        Me.txtShownName.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.txtShownName, "txtShownName")
        Me.txtShownName.Name = "txtShownName"
        '
        'grpTotals
        '
        Me.grpTotals.Controls.Add(Me.rbFormula)
        Me.grpTotals.Controls.Add(Me.rbSum)
        Me.grpTotals.Controls.Add(Me.rbNothing)
        Me.grpTotals.Controls.Add(Me.chkFormatting)
        Me.grpTotals.Controls.Add(Me.chkFormulaOnExtraRows)
        Me.grpTotals.Controls.Add(Me.chkFormulaOnBranches)
        resources.ApplyResources(Me.grpTotals, "grpTotals")
        Me.grpTotals.Name = "grpTotals"
        '
        'rbFormula
        '
        resources.ApplyResources(Me.rbFormula, "rbFormula")
        Me.rbFormula.Name = "rbFormula"
        Me.rbFormula.UseVisualStyleBackColor = True
        '
        'rbSum
        '
        resources.ApplyResources(Me.rbSum, "rbSum")
        Me.rbSum.Name = "rbSum"
        Me.rbSum.UseVisualStyleBackColor = True
        '
        'rbNothing
        '
        resources.ApplyResources(Me.rbNothing, "rbNothing")
        Me.rbNothing.Checked = True
        Me.rbNothing.Name = "rbNothing"
        Me.rbNothing.TabStop = True
        Me.rbNothing.UseVisualStyleBackColor = True
        '
        'chkFormatting
        '
        resources.ApplyResources(Me.chkFormatting, "chkFormatting")
        Me.chkFormatting.Name = "chkFormatting"
        Me.chkFormatting.UseVisualStyleBackColor = True
        '
        'chkFormulaOnExtraRows
        '
        resources.ApplyResources(Me.chkFormulaOnExtraRows, "chkFormulaOnExtraRows")
        Me.chkFormulaOnExtraRows.Name = "chkFormulaOnExtraRows"
        Me.chkFormulaOnExtraRows.UseVisualStyleBackColor = True
        '
        'chkFormulaOnBranches
        '
        resources.ApplyResources(Me.chkFormulaOnBranches, "chkFormulaOnBranches")
        Me.chkFormulaOnBranches.Name = "chkFormulaOnBranches"
        Me.chkFormulaOnBranches.UseVisualStyleBackColor = True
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
        'LblOntotalRows
        '
        resources.ApplyResources(Me.LblOntotalRows, "LblOntotalRows")
        Me.LblOntotalRows.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblOntotalRows.Name = "LblOntotalRows"
        '
        'LblEditValues
        '
        resources.ApplyResources(Me.LblEditValues, "LblEditValues")
        Me.LblEditValues.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblEditValues.Name = "LblEditValues"
        '
        'LblShow
        '
        resources.ApplyResources(Me.LblShow, "LblShow")
        Me.LblShow.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblShow.Name = "LblShow"
        '
        'LblColumn
        '
        resources.ApplyResources(Me.LblColumn, "LblColumn")
        Me.LblColumn.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblColumn.Name = "LblColumn"
        '
        'btnInfo
        '
        Me.btnInfo.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfo.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.btnInfo.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo.Id = "c05a3cfb-5641-4106-afc8-9290feaef589"
        resources.ApplyResources(Me.btnInfo, "btnInfo")
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.ScreenTip.Caption = resources.GetString("btnInfo.ScreenTip.Caption")
        Me.btnInfo.ScreenTip.Image = My.Resources.Resources.info
        Me.btnInfo.ScreenTip.Text = resources.GetString("btnInfo.ScreenTip.Text")
        Me.btnInfo.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo.UseVisualThemeForForeground = False
        '
        'LblUniqueIdentifier
        '
        resources.ApplyResources(Me.LblUniqueIdentifier, "LblUniqueIdentifier")
        Me.LblUniqueIdentifier.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblUniqueIdentifier.Name = "LblUniqueIdentifier"
        '
        'txtColumnID
        '
        Me.txtColumnID.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.txtColumnID, "txtColumnID")
        Me.txtColumnID.Name = "txtColumnID"
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape1, Me.LneShowName, Me.LneUnique, Me.LneShow, Me.LneColumn})
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Cursor = System.Windows.Forms.Cursors.Default
        Me.LineShape1.Name = "LineShape1"
        '
        'LneShowName
        '
        resources.ApplyResources(Me.LneShowName, "LneShowName")
        Me.LneShowName.Name = "LneShowName"
        '
        'LneUnique
        '
        resources.ApplyResources(Me.LneUnique, "LneUnique")
        Me.LneUnique.Name = "LneUnique"
        '
        'LneShow
        '
        resources.ApplyResources(Me.LneShow, "LneShow")
        Me.LneShow.Name = "LneShow"
        '
        'LneColumn
        '
        resources.ApplyResources(Me.LneColumn, "LneColumn")
        Me.LneColumn.Name = "LneColumn"
        '
        'lblShowValues
        '
        resources.ApplyResources(Me.lblShowValues, "lblShowValues")
        Me.lblShowValues.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblShowValues.Name = "lblShowValues"
        '
        'frmBoQUserColumns
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.lblShowValues)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBoQUserColumns"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.grpTotals.ResumeLayout(False)
        Me.grpTotals.PerformLayout()
        Me.grpShowEditValues.ResumeLayout(False)
        Me.grpShowEditValues.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents chkFormula As Elegant.Ui.CheckBox
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents Panel1 As Panel
    Friend WithEvents txtColumnID As TextBox
    Friend WithEvents LblUniqueIdentifier As Label
    Friend WithEvents btnInfo As Elegant.Ui.Button
    Friend WithEvents LblColumn As Label
    Friend WithEvents lblShownName As Label
    Friend WithEvents txtShownName As TextBox
    Friend WithEvents LblShow As Label
    Friend WithEvents LblOntotalRows As Label
    Friend WithEvents LblEditValues As Label
    Friend WithEvents rbFormula As RadioButton
    Friend WithEvents rbSum As RadioButton
    Friend WithEvents rbNothing As RadioButton
    Friend WithEvents chkTotals As CheckBox
    Friend WithEvents chkMinutes As CheckBox
    Friend WithEvents chkBranches As CheckBox
    Friend WithEvents grpShowEditValues As Panel
    Friend WithEvents grpTotals As Panel
    Friend WithEvents btnInfo1 As Elegant.Ui.Button
    Friend WithEvents chkShared As CheckBox
    Friend WithEvents chkFormulaOnExtraRows As CheckBox
    Friend WithEvents chkFormulaOnBranches As CheckBox
    Friend WithEvents chkFormatting As CheckBox
    Friend WithEvents lblNrUniqueIdentifier As Label
    Friend WithEvents txtNumberID As TextBox
    Friend WithEvents lblText As Label
    Friend WithEvents lblText1 As Label
    Friend WithEvents lblShowValues As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents chkHideInProgress As CheckBox
    Friend WithEvents chkHideInEstimate As CheckBox
    Friend WithEvents Label3 As Label
    Friend WithEvents chkReturnQtyProgress As Elegant.Ui.CheckBox
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents LneShowName As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents LneColumn As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents LneShow As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents LneUnique As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents chkCumulate As Elegant.Ui.CheckBox
    Friend WithEvents ChkReturnQtyEstimates As Elegant.Ui.CheckBox
    Friend WithEvents lblComment As Label
    Friend WithEvents txtComment As TextBox
End Class
End Namespace
