Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmContractDatabase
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmContractDatabase))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LineShape4 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.CheckBoxEmptyContractDb = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.CheckBoxEmptyCostDb = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CheckBoxEmptySetDb = New System.Windows.Forms.CheckBox()
        Me.ckbPushBlankRows = New System.Windows.Forms.CheckBox()
        Me.lblText2 = New System.Windows.Forms.Label()
        Me.ckbPushTitleRows = New System.Windows.Forms.CheckBox()
        Me.lblText1 = New System.Windows.Forms.Label()
        Me.ckbLockSets = New System.Windows.Forms.CheckBox()
        Me.lblText3 = New System.Windows.Forms.Label()
        Me.lblTreeStructureBoundOn = New System.Windows.Forms.Label()
        Me.cmbTreeStructureField = New Elegant.Ui.ComboBox()
        Me.ShapeContainer3 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.btnInfo1 = New Elegant.Ui.Button()
        Me.btnInfo2 = New Elegant.Ui.Button()
        Me.btnInfo3 = New Elegant.Ui.Button()
        Me.ckbRecordOnly = New System.Windows.Forms.CheckBox()
        Me.ckbUpdate = New System.Windows.Forms.CheckBox()
        Me.txbSetDatabase = New System.Windows.Forms.TextBox()
        Me.btnSetsDatabase = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnLinkedArticles = New System.Windows.Forms.Button()
        Me.txbLinkedArticles = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnContractArticles = New System.Windows.Forms.Button()
        Me.txbContractArticles = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ckbWriteSelling = New System.Windows.Forms.CheckBox()
        Me.ckbCreateTreeview = New System.Windows.Forms.CheckBox()
        Me.ckbPlaceOnly = New System.Windows.Forms.CheckBox()
        Me.ckbAppendArticles = New System.Windows.Forms.CheckBox()
        Me.ckbCreateArticles = New System.Windows.Forms.CheckBox()
        Me.ckbCreateContract = New System.Windows.Forms.CheckBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnBuild = New System.Windows.Forms.Button()
        Me.pnlExtraFields = New System.Windows.Forms.Panel()
        Me.lstExtraFields = New System.Windows.Forms.CheckedListBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.pnlExtraFields.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.BackColor = System.Drawing.SystemColors.Window
        Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label1.Name = "Label1"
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
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.CheckBoxEmptyContractDb)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.CheckBoxEmptyCostDb)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.CheckBoxEmptySetDb)
        Me.Panel1.Controls.Add(Me.ckbPushBlankRows)
        Me.Panel1.Controls.Add(Me.lblText2)
        Me.Panel1.Controls.Add(Me.ckbPushTitleRows)
        Me.Panel1.Controls.Add(Me.lblText1)
        Me.Panel1.Controls.Add(Me.ckbLockSets)
        Me.Panel1.Controls.Add(Me.lblText3)
        Me.Panel1.Controls.Add(Me.lblTreeStructureBoundOn)
        Me.Panel1.Controls.Add(Me.cmbTreeStructureField)
        Me.Panel1.Controls.Add(Me.ShapeContainer3)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'CheckBoxEmptyContractDb
        '
        Me.CheckBoxEmptyContractDb.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.CheckBoxEmptyContractDb, "CheckBoxEmptyContractDb")
        Me.CheckBoxEmptyContractDb.Checked = True
        Me.CheckBoxEmptyContractDb.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxEmptyContractDb.Name = "CheckBoxEmptyContractDb"
        Me.CheckBoxEmptyContractDb.UseVisualStyleBackColor = False
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'CheckBoxEmptyCostDb
        '
        Me.CheckBoxEmptyCostDb.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.CheckBoxEmptyCostDb, "CheckBoxEmptyCostDb")
        Me.CheckBoxEmptyCostDb.Checked = True
        Me.CheckBoxEmptyCostDb.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxEmptyCostDb.Name = "CheckBoxEmptyCostDb"
        Me.CheckBoxEmptyCostDb.UseVisualStyleBackColor = False
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'CheckBoxEmptySetDb
        '
        Me.CheckBoxEmptySetDb.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.CheckBoxEmptySetDb, "CheckBoxEmptySetDb")
        Me.CheckBoxEmptySetDb.Checked = True
        Me.CheckBoxEmptySetDb.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxEmptySetDb.Name = "CheckBoxEmptySetDb"
        Me.CheckBoxEmptySetDb.UseVisualStyleBackColor = False
        '
        'ckbPushBlankRows
        '
        resources.ApplyResources(Me.ckbPushBlankRows, "ckbPushBlankRows")
        Me.ckbPushBlankRows.BackColor = System.Drawing.SystemColors.Window
        Me.ckbPushBlankRows.Name = "ckbPushBlankRows"
        Me.ckbPushBlankRows.UseVisualStyleBackColor = False
        '
        'lblText2
        '
        resources.ApplyResources(Me.lblText2, "lblText2")
        Me.lblText2.BackColor = System.Drawing.SystemColors.Info
        Me.lblText2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblText2.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.lblText2.Name = "lblText2"
        '
        'ckbPushTitleRows
        '
        resources.ApplyResources(Me.ckbPushTitleRows, "ckbPushTitleRows")
        Me.ckbPushTitleRows.BackColor = System.Drawing.SystemColors.Window
        Me.ckbPushTitleRows.Name = "ckbPushTitleRows"
        Me.ckbPushTitleRows.UseVisualStyleBackColor = False
        '
        'lblText1
        '
        resources.ApplyResources(Me.lblText1, "lblText1")
        Me.lblText1.BackColor = System.Drawing.SystemColors.Info
        Me.lblText1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblText1.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.lblText1.Name = "lblText1"
        '
        'ckbLockSets
        '
        resources.ApplyResources(Me.ckbLockSets, "ckbLockSets")
        Me.ckbLockSets.BackColor = System.Drawing.SystemColors.Window
        Me.ckbLockSets.Name = "ckbLockSets"
        Me.ckbLockSets.UseVisualStyleBackColor = False
        '
        'lblText3
        '
        resources.ApplyResources(Me.lblText3, "lblText3")
        Me.lblText3.BackColor = System.Drawing.SystemColors.Info
        Me.lblText3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblText3.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.lblText3.Name = "lblText3"
        '
        'lblTreeStructureBoundOn
        '
        Me.lblTreeStructureBoundOn.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.lblTreeStructureBoundOn, "lblTreeStructureBoundOn")
        Me.lblTreeStructureBoundOn.Name = "lblTreeStructureBoundOn"
        '
        'cmbTreeStructureField
        '
        Me.cmbTreeStructureField.BackColor = System.Drawing.SystemColors.Window
        Me.cmbTreeStructureField.BannerTextColor = System.Drawing.SystemColors.WindowText
        Me.cmbTreeStructureField.Editable = False
        Me.cmbTreeStructureField.FormattingEnabled = False
        Me.cmbTreeStructureField.Id = "d4616f73-8592-4459-be84-16c96b38345c"
        resources.ApplyResources(Me.cmbTreeStructureField, "cmbTreeStructureField")
        Me.cmbTreeStructureField.Name = "cmbTreeStructureField"
        Me.cmbTreeStructureField.TextEditorWidth = 229
        Me.cmbTreeStructureField.UseVisualThemeForBackground = False
        Me.cmbTreeStructureField.UseVisualThemeForForeground = False
        '
        'ShapeContainer3
        '
        resources.ApplyResources(Me.ShapeContainer3, "ShapeContainer3")
        Me.ShapeContainer3.Name = "ShapeContainer3"
        Me.ShapeContainer3.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape4, Me.LineShape3, Me.LineShape2, Me.LineShape1})
        Me.ShapeContainer3.TabStop = False
        '
        'btnInfo1
        '
        Me.btnInfo1.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfo1.FlatStyle = Elegant.Ui.FlatStyle.Popup
        Me.btnInfo1.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo1.Id = "f9b068f8-88b2-4464-aa4c-25fdf542ffc9"
        resources.ApplyResources(Me.btnInfo1, "btnInfo1")
        Me.btnInfo1.Name = "btnInfo1"
        Me.btnInfo1.ScreenTip.Caption = resources.GetString("btnInfo1.ScreenTip.Caption")
        Me.btnInfo1.ScreenTip.Image = My.Resources.Resources.info
        Me.btnInfo1.ScreenTip.Text = resources.GetString("btnInfo1.ScreenTip.Text")
        Me.btnInfo1.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo1.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo1.UseVisualThemeForBackground = False
        Me.btnInfo1.UseVisualThemeForForeground = False
        '
        'btnInfo2
        '
        Me.btnInfo2.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfo2.FlatStyle = Elegant.Ui.FlatStyle.Popup
        Me.btnInfo2.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo2.Id = "48860068-798e-4b4b-96b1-565afe384f6d"
        resources.ApplyResources(Me.btnInfo2, "btnInfo2")
        Me.btnInfo2.Name = "btnInfo2"
        Me.btnInfo2.ScreenTip.Caption = resources.GetString("btnInfo2.ScreenTip.Caption")
        Me.btnInfo2.ScreenTip.Image = My.Resources.Resources.info
        Me.btnInfo2.ScreenTip.Text = resources.GetString("btnInfo2.ScreenTip.Text")
        Me.btnInfo2.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo2.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo2.UseVisualThemeForBackground = False
        Me.btnInfo2.UseVisualThemeForForeground = False
        '
        'btnInfo3
        '
        Me.btnInfo3.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfo3.FlatStyle = Elegant.Ui.FlatStyle.Popup
        Me.btnInfo3.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo3.Id = "fdedcb68-99f2-430a-a5f9-fb3e90e65034"
        resources.ApplyResources(Me.btnInfo3, "btnInfo3")
        Me.btnInfo3.Name = "btnInfo3"
        Me.btnInfo3.ScreenTip.Caption = resources.GetString("btnInfo3.ScreenTip.Caption")
        Me.btnInfo3.ScreenTip.Image = My.Resources.Resources.info
        Me.btnInfo3.ScreenTip.Text = resources.GetString("btnInfo3.ScreenTip.Text")
        Me.btnInfo3.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo3.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo3.UseVisualThemeForBackground = False
        Me.btnInfo3.UseVisualThemeForForeground = False
        '
        'ckbRecordOnly
        '
        resources.ApplyResources(Me.ckbRecordOnly, "ckbRecordOnly")
        Me.ckbRecordOnly.BackColor = System.Drawing.SystemColors.Window
        Me.ckbRecordOnly.Name = "ckbRecordOnly"
        Me.ckbRecordOnly.UseVisualStyleBackColor = False
        '
        'ckbUpdate
        '
        resources.ApplyResources(Me.ckbUpdate, "ckbUpdate")
        Me.ckbUpdate.BackColor = System.Drawing.SystemColors.Window
        Me.ckbUpdate.Name = "ckbUpdate"
        Me.ckbUpdate.UseVisualStyleBackColor = False
        '
        'txbSetDatabase
        '
        Me.txbSetDatabase.Cursor = System.Windows.Forms.Cursors.No
        resources.ApplyResources(Me.txbSetDatabase, "txbSetDatabase")
        Me.txbSetDatabase.Name = "txbSetDatabase"
        Me.txbSetDatabase.ReadOnly = True
        '
        'btnSetsDatabase
        '
        resources.ApplyResources(Me.btnSetsDatabase, "btnSetsDatabase")
        Me.btnSetsDatabase.Name = "btnSetsDatabase"
        Me.btnSetsDatabase.UseVisualStyleBackColor = True
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.BackColor = System.Drawing.SystemColors.Window
        Me.Label3.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label3.Name = "Label3"
        '
        'btnLinkedArticles
        '
        resources.ApplyResources(Me.btnLinkedArticles, "btnLinkedArticles")
        Me.btnLinkedArticles.Name = "btnLinkedArticles"
        Me.btnLinkedArticles.UseVisualStyleBackColor = True
        '
        'txbLinkedArticles
        '
        Me.txbLinkedArticles.Cursor = System.Windows.Forms.Cursors.No
        resources.ApplyResources(Me.txbLinkedArticles, "txbLinkedArticles")
        Me.txbLinkedArticles.Name = "txbLinkedArticles"
        Me.txbLinkedArticles.ReadOnly = True
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.BackColor = System.Drawing.SystemColors.Window
        Me.Label5.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label5.Name = "Label5"
        '
        'btnContractArticles
        '
        resources.ApplyResources(Me.btnContractArticles, "btnContractArticles")
        Me.btnContractArticles.Name = "btnContractArticles"
        Me.btnContractArticles.UseVisualStyleBackColor = True
        '
        'txbContractArticles
        '
        Me.txbContractArticles.Cursor = System.Windows.Forms.Cursors.No
        resources.ApplyResources(Me.txbContractArticles, "txbContractArticles")
        Me.txbContractArticles.Name = "txbContractArticles"
        Me.txbContractArticles.ReadOnly = True
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.BackColor = System.Drawing.SystemColors.Window
        Me.Label6.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label6.Name = "Label6"
        '
        'ckbWriteSelling
        '
        resources.ApplyResources(Me.ckbWriteSelling, "ckbWriteSelling")
        Me.ckbWriteSelling.BackColor = System.Drawing.SystemColors.Window
        Me.ckbWriteSelling.Name = "ckbWriteSelling"
        Me.ckbWriteSelling.UseVisualStyleBackColor = False
        '
        'ckbCreateTreeview
        '
        resources.ApplyResources(Me.ckbCreateTreeview, "ckbCreateTreeview")
        Me.ckbCreateTreeview.BackColor = System.Drawing.SystemColors.Window
        Me.ckbCreateTreeview.Name = "ckbCreateTreeview"
        Me.ckbCreateTreeview.UseVisualStyleBackColor = False
        '
        'ckbPlaceOnly
        '
        resources.ApplyResources(Me.ckbPlaceOnly, "ckbPlaceOnly")
        Me.ckbPlaceOnly.BackColor = System.Drawing.SystemColors.Window
        Me.ckbPlaceOnly.Name = "ckbPlaceOnly"
        Me.ckbPlaceOnly.UseVisualStyleBackColor = False
        '
        'ckbAppendArticles
        '
        resources.ApplyResources(Me.ckbAppendArticles, "ckbAppendArticles")
        Me.ckbAppendArticles.BackColor = System.Drawing.SystemColors.Window
        Me.ckbAppendArticles.Name = "ckbAppendArticles"
        Me.ckbAppendArticles.UseVisualStyleBackColor = False
        '
        'ckbCreateArticles
        '
        resources.ApplyResources(Me.ckbCreateArticles, "ckbCreateArticles")
        Me.ckbCreateArticles.BackColor = System.Drawing.SystemColors.Window
        Me.ckbCreateArticles.Name = "ckbCreateArticles"
        Me.ckbCreateArticles.UseVisualStyleBackColor = False
        '
        'ckbCreateContract
        '
        resources.ApplyResources(Me.ckbCreateContract, "ckbCreateContract")
        Me.ckbCreateContract.BackColor = System.Drawing.SystemColors.Window
        Me.ckbCreateContract.Name = "ckbCreateContract"
        Me.ckbCreateContract.UseVisualStyleBackColor = False
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnBuild
        '
        resources.ApplyResources(Me.btnBuild, "btnBuild")
        Me.btnBuild.Name = "btnBuild"
        Me.btnBuild.UseVisualStyleBackColor = True
        '
        'pnlExtraFields
        '
        Me.pnlExtraFields.Controls.Add(Me.lstExtraFields)
        Me.pnlExtraFields.Controls.Add(Me.Label2)
        resources.ApplyResources(Me.pnlExtraFields, "pnlExtraFields")
        Me.pnlExtraFields.Name = "pnlExtraFields"
        '
        'lstExtraFields
        '
        Me.lstExtraFields.CheckOnClick = True
        Me.lstExtraFields.FormattingEnabled = True
        resources.ApplyResources(Me.lstExtraFields, "lstExtraFields")
        Me.lstExtraFields.Name = "lstExtraFields"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label2.Name = "Label2"
        '
        'frmContractDatabase
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.ckbWriteSelling)
        Me.Controls.Add(Me.pnlExtraFields)
        Me.Controls.Add(Me.btnBuild)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.ckbAppendArticles)
        Me.Controls.Add(Me.ckbCreateArticles)
        Me.Controls.Add(Me.ckbCreateContract)
        Me.Controls.Add(Me.ckbPlaceOnly)
        Me.Controls.Add(Me.ckbCreateTreeview)
        Me.Controls.Add(Me.ckbUpdate)
        Me.Controls.Add(Me.ckbRecordOnly)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.btnContractArticles)
        Me.Controls.Add(Me.txbContractArticles)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.btnLinkedArticles)
        Me.Controls.Add(Me.txbLinkedArticles)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnSetsDatabase)
        Me.Controls.Add(Me.txbSetDatabase)
        Me.Controls.Add(Me.btnInfo1)
        Me.Controls.Add(Me.btnInfo2)
        Me.Controls.Add(Me.btnInfo3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmContractDatabase"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.pnlExtraFields.ResumeLayout(False)
        Me.pnlExtraFields.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents txbSetDatabase As TextBox
    Friend WithEvents btnSetsDatabase As Button
    Friend WithEvents lblText1 As Label
    Friend WithEvents btnInfo1 As Elegant.Ui.Button
    Friend WithEvents lblText2 As Label
    Friend WithEvents btnInfo2 As Elegant.Ui.Button
    Friend WithEvents Label3 As Label
    Friend WithEvents btnLinkedArticles As Button
    Friend WithEvents txbLinkedArticles As TextBox
    Friend WithEvents lblText3 As Label
    Friend WithEvents btnInfo3 As Elegant.Ui.Button
    Friend WithEvents Label5 As Label
    Friend WithEvents btnContractArticles As Button
    Friend WithEvents txbContractArticles As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents ckbWriteSelling As CheckBox
    Friend WithEvents ckbCreateTreeview As CheckBox
    Friend WithEvents ckbLockSets As CheckBox
    Friend WithEvents ckbRecordOnly As CheckBox
    Friend WithEvents ckbUpdate As CheckBox
    Friend WithEvents ckbPlaceOnly As CheckBox
    Friend WithEvents ckbAppendArticles As CheckBox
    Friend WithEvents ckbCreateArticles As CheckBox
    Friend WithEvents ckbCreateContract As CheckBox
    Friend WithEvents btnCancel As Button
    Private WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents LineShape4 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents LineShape3 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents ShapeContainer3 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents btnBuild As Button
    Friend WithEvents lblTreeStructureBoundOn As Label
    Friend WithEvents cmbTreeStructureField As Elegant.Ui.ComboBox
    Friend WithEvents pnlExtraFields As Panel
    Friend WithEvents lstExtraFields As CheckedListBox
    Friend WithEvents Label2 As Label
    Friend WithEvents ckbPushTitleRows As CheckBox
    Friend WithEvents ckbPushBlankRows As CheckBox
    Friend WithEvents Label7 As Label
    Friend WithEvents CheckBoxEmptyCostDb As CheckBox
    Friend WithEvents Label4 As Label
    Friend WithEvents CheckBoxEmptySetDb As CheckBox
    Friend WithEvents Label8 As Label
    Friend WithEvents CheckBoxEmptyContractDb As CheckBox
End Class
End Namespace
