Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSearch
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSearch))
        Me.cmbText = New System.Windows.Forms.ComboBox()
        Me.lblText = New System.Windows.Forms.Label()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.chkMatch = New System.Windows.Forms.CheckBox()
        Me.chkWholeWord = New System.Windows.Forms.CheckBox()
        Me.LblOptions = New System.Windows.Forms.Label()
        Me.chkUserField = New System.Windows.Forms.CheckBox()
        Me.TabFind = New System.Windows.Forms.TabControl()
        Me.Tab1Find = New System.Windows.Forms.TabPage()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.F3forContinue = New System.Windows.Forms.Label()
        Me.btnInfo = New Elegant.Ui.Button()
        Me.LblFind = New System.Windows.Forms.Label()
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.Tab2Replace = New System.Windows.Forms.TabPage()
        Me.BtnReplaceAll = New System.Windows.Forms.Button()
        Me.BtnReplace = New System.Windows.Forms.Button()
        Me.BtnFindReplace = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.F3ForContinueReplace = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmbReplace = New System.Windows.Forms.ComboBox()
        Me.BtnInfoReplace = New Elegant.Ui.Button()
        Me.LblFindReplace = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbText2 = New System.Windows.Forms.ComboBox()
        Me.ShapeContainer3 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape7 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape6 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape4 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.PnOptions = New System.Windows.Forms.Panel()
        Me.cmbField = New Elegant.Ui.ComboBox()
        Me.PanelCurrentTask = New System.Windows.Forms.Panel()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.chkInEstimate = New System.Windows.Forms.RadioButton()
        Me.PanelNumbers = New System.Windows.Forms.Panel()
        Me.rbNumber = New System.Windows.Forms.RadioButton()
        Me.rbText = New System.Windows.Forms.RadioButton()
        Me.Panelbyrows = New System.Windows.Forms.Panel()
        Me.rbByRows = New System.Windows.Forms.RadioButton()
        Me.rbByColumns = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ShapeContainer4 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape5 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.TabFind.SuspendLayout()
        Me.Tab1Find.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Tab2Replace.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.PnOptions.SuspendLayout()
        Me.PanelCurrentTask.SuspendLayout()
        Me.PanelNumbers.SuspendLayout()
        Me.Panelbyrows.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmbText
        '
        Me.cmbText.FormattingEnabled = True
        resources.ApplyResources(Me.cmbText, "cmbText")
        Me.cmbText.Name = "cmbText"
        '
        'lblText
        '
        resources.ApplyResources(Me.lblText, "lblText")
        Me.lblText.Name = "lblText"
        '
        'btnSearch
        '
        resources.ApplyResources(Me.btnSearch, "btnSearch")
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'chkMatch
        '
        resources.ApplyResources(Me.chkMatch, "chkMatch")
        Me.chkMatch.Name = "chkMatch"
        Me.chkMatch.UseVisualStyleBackColor = True
        '
        'chkWholeWord
        '
        resources.ApplyResources(Me.chkWholeWord, "chkWholeWord")
        Me.chkWholeWord.Name = "chkWholeWord"
        Me.chkWholeWord.UseVisualStyleBackColor = True
        '
        'LblOptions
        '
        resources.ApplyResources(Me.LblOptions, "LblOptions")
        Me.LblOptions.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblOptions.Name = "LblOptions"
        '
        'chkUserField
        '
        resources.ApplyResources(Me.chkUserField, "chkUserField")
        Me.chkUserField.Name = "chkUserField"
        Me.chkUserField.UseVisualStyleBackColor = True
        '
        'TabFind
        '
        Me.TabFind.Controls.Add(Me.Tab1Find)
        Me.TabFind.Controls.Add(Me.Tab2Replace)
        resources.ApplyResources(Me.TabFind, "TabFind")
        Me.TabFind.Name = "TabFind"
        Me.TabFind.SelectedIndex = 0
        '
        'Tab1Find
        '
        Me.Tab1Find.BackColor = System.Drawing.SystemColors.Control
        Me.Tab1Find.Controls.Add(Me.Panel4)
        Me.Tab1Find.Controls.Add(Me.btnSearch)
        resources.ApplyResources(Me.Tab1Find, "Tab1Find")
        Me.Tab1Find.Name = "Tab1Find"
        '
        'Panel4
        '
        Me.Panel4.BackColor = System.Drawing.SystemColors.Window
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel4.Controls.Add(Me.F3forContinue)
        Me.Panel4.Controls.Add(Me.cmbText)
        Me.Panel4.Controls.Add(Me.btnInfo)
        Me.Panel4.Controls.Add(Me.LblFind)
        Me.Panel4.Controls.Add(Me.lblText)
        Me.Panel4.Controls.Add(Me.ShapeContainer2)
        resources.ApplyResources(Me.Panel4, "Panel4")
        Me.Panel4.Name = "Panel4"
        '
        'F3forContinue
        '
        resources.ApplyResources(Me.F3forContinue, "F3forContinue")
        Me.F3forContinue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.F3forContinue.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.F3forContinue.Name = "F3forContinue"
        '
        'btnInfo
        '
        Me.btnInfo.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfo.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.btnInfo.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo.Id = "a262dc37-7ff4-4c55-a3aa-4829c157418f"
        resources.ApplyResources(Me.btnInfo, "btnInfo")
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo.UseVisualThemeForForeground = False
        '
        'LblFind
        '
        resources.ApplyResources(Me.LblFind, "LblFind")
        Me.LblFind.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblFind.Name = "LblFind"
        '
        'ShapeContainer2
        '
        resources.ApplyResources(Me.ShapeContainer2, "ShapeContainer2")
        Me.ShapeContainer2.Name = "ShapeContainer2"
        Me.ShapeContainer2.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape1, Me.LineShape2})
        Me.ShapeContainer2.TabStop = False
        '
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Name = "LineShape1"
        '
        'LineShape2
        '
        resources.ApplyResources(Me.LineShape2, "LineShape2")
        Me.LineShape2.Name = "LineShape2"
        '
        'Tab2Replace
        '
        Me.Tab2Replace.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Tab2Replace.Controls.Add(Me.BtnReplaceAll)
        Me.Tab2Replace.Controls.Add(Me.BtnReplace)
        Me.Tab2Replace.Controls.Add(Me.BtnFindReplace)
        Me.Tab2Replace.Controls.Add(Me.Panel1)
        resources.ApplyResources(Me.Tab2Replace, "Tab2Replace")
        Me.Tab2Replace.Name = "Tab2Replace"
        '
        'BtnReplaceAll
        '
        resources.ApplyResources(Me.BtnReplaceAll, "BtnReplaceAll")
        Me.BtnReplaceAll.Name = "BtnReplaceAll"
        Me.BtnReplaceAll.UseVisualStyleBackColor = True
        '
        'BtnReplace
        '
        resources.ApplyResources(Me.BtnReplace, "BtnReplace")
        Me.BtnReplace.Name = "BtnReplace"
        Me.BtnReplace.UseVisualStyleBackColor = True
        '
        'BtnFindReplace
        '
        resources.ApplyResources(Me.BtnFindReplace, "BtnFindReplace")
        Me.BtnFindReplace.Name = "BtnFindReplace"
        Me.BtnFindReplace.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.F3ForContinueReplace)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.cmbReplace)
        Me.Panel1.Controls.Add(Me.BtnInfoReplace)
        Me.Panel1.Controls.Add(Me.LblFindReplace)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.cmbText2)
        Me.Panel1.Controls.Add(Me.ShapeContainer3)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'F3ForContinueReplace
        '
        resources.ApplyResources(Me.F3ForContinueReplace, "F3ForContinueReplace")
        Me.F3ForContinueReplace.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.F3ForContinueReplace.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.F3ForContinueReplace.Name = "F3ForContinueReplace"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'cmbReplace
        '
        Me.cmbReplace.FormattingEnabled = True
        resources.ApplyResources(Me.cmbReplace, "cmbReplace")
        Me.cmbReplace.Name = "cmbReplace"
        '
        'BtnInfoReplace
        '
        Me.BtnInfoReplace.BackColor = System.Drawing.SystemColors.Window
        Me.BtnInfoReplace.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.BtnInfoReplace.ForeColor = System.Drawing.Color.SteelBlue
        Me.BtnInfoReplace.Id = "5475fe58-b659-4104-b177-8fcd7630b3c1"
        resources.ApplyResources(Me.BtnInfoReplace, "BtnInfoReplace")
        Me.BtnInfoReplace.Name = "BtnInfoReplace"
        Me.BtnInfoReplace.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BtnInfoReplace.SmallImages.Images"), System.Drawing.Image))})
        Me.BtnInfoReplace.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnInfoReplace.UseVisualThemeForForeground = False
        '
        'LblFindReplace
        '
        resources.ApplyResources(Me.LblFindReplace, "LblFindReplace")
        Me.LblFindReplace.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblFindReplace.Name = "LblFindReplace"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'cmbText2
        '
        Me.cmbText2.FormattingEnabled = True
        resources.ApplyResources(Me.cmbText2, "cmbText2")
        Me.cmbText2.Name = "cmbText2"
        '
        'ShapeContainer3
        '
        resources.ApplyResources(Me.ShapeContainer3, "ShapeContainer3")
        Me.ShapeContainer3.Name = "ShapeContainer3"
        Me.ShapeContainer3.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape7, Me.LineShape6, Me.LineShape4})
        Me.ShapeContainer3.TabStop = False
        '
        'LineShape7
        '
        resources.ApplyResources(Me.LineShape7, "LineShape7")
        Me.LineShape7.Name = "LineShape7"
        '
        'LineShape6
        '
        resources.ApplyResources(Me.LineShape6, "LineShape6")
        Me.LineShape6.Name = "LineShape6"
        '
        'LineShape4
        '
        resources.ApplyResources(Me.LineShape4, "LineShape4")
        Me.LineShape4.Name = "LineShape4"
        '
        'PnOptions
        '
        Me.PnOptions.BackColor = System.Drawing.SystemColors.Window
        Me.PnOptions.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PnOptions.Controls.Add(Me.cmbField)
        Me.PnOptions.Controls.Add(Me.PanelCurrentTask)
        Me.PnOptions.Controls.Add(Me.PanelNumbers)
        Me.PnOptions.Controls.Add(Me.Panelbyrows)
        Me.PnOptions.Controls.Add(Me.Label1)
        Me.PnOptions.Controls.Add(Me.chkUserField)
        Me.PnOptions.Controls.Add(Me.LblOptions)
        Me.PnOptions.Controls.Add(Me.chkWholeWord)
        Me.PnOptions.Controls.Add(Me.chkMatch)
        Me.PnOptions.Controls.Add(Me.ShapeContainer4)
        resources.ApplyResources(Me.PnOptions, "PnOptions")
        Me.PnOptions.Name = "PnOptions"
        '
        'cmbField
        '
        Me.cmbField.Editable = False
        Me.cmbField.FormattingEnabled = False
        Me.cmbField.Id = "cb8d2e25-ce96-4b75-9092-4959fb389749"
        resources.ApplyResources(Me.cmbField, "cmbField")
        Me.cmbField.Name = "cmbField"
        Me.cmbField.TextEditorWidth = 356
        Me.cmbField.UseVisualThemeForBackground = False
        Me.cmbField.UseVisualThemeForForeground = False
        '
        'PanelCurrentTask
        '
        Me.PanelCurrentTask.Controls.Add(Me.RadioButton2)
        Me.PanelCurrentTask.Controls.Add(Me.chkInEstimate)
        resources.ApplyResources(Me.PanelCurrentTask, "PanelCurrentTask")
        Me.PanelCurrentTask.Name = "PanelCurrentTask"
        '
        'RadioButton2
        '
        resources.ApplyResources(Me.RadioButton2, "RadioButton2")
        Me.RadioButton2.Checked = True
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.TabStop = True
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'chkInEstimate
        '
        resources.ApplyResources(Me.chkInEstimate, "chkInEstimate")
        Me.chkInEstimate.Name = "chkInEstimate"
        Me.chkInEstimate.UseVisualStyleBackColor = True
        '
        'PanelNumbers
        '
        Me.PanelNumbers.Controls.Add(Me.rbNumber)
        Me.PanelNumbers.Controls.Add(Me.rbText)
        resources.ApplyResources(Me.PanelNumbers, "PanelNumbers")
        Me.PanelNumbers.Name = "PanelNumbers"
        '
        'rbNumber
        '
        resources.ApplyResources(Me.rbNumber, "rbNumber")
        Me.rbNumber.Name = "rbNumber"
        Me.rbNumber.UseVisualStyleBackColor = True
        '
        'rbText
        '
        resources.ApplyResources(Me.rbText, "rbText")
        Me.rbText.Checked = True
        Me.rbText.Name = "rbText"
        Me.rbText.TabStop = True
        Me.rbText.UseVisualStyleBackColor = True
        '
        'Panelbyrows
        '
        Me.Panelbyrows.Controls.Add(Me.rbByRows)
        Me.Panelbyrows.Controls.Add(Me.rbByColumns)
        resources.ApplyResources(Me.Panelbyrows, "Panelbyrows")
        Me.Panelbyrows.Name = "Panelbyrows"
        '
        'rbByRows
        '
        resources.ApplyResources(Me.rbByRows, "rbByRows")
        Me.rbByRows.Checked = True
        Me.rbByRows.Name = "rbByRows"
        Me.rbByRows.TabStop = True
        Me.rbByRows.UseVisualStyleBackColor = True
        '
        'rbByColumns
        '
        resources.ApplyResources(Me.rbByColumns, "rbByColumns")
        Me.rbByColumns.Name = "rbByColumns"
        Me.rbByColumns.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label1.Name = "Label1"
        '
        'ShapeContainer4
        '
        resources.ApplyResources(Me.ShapeContainer4, "ShapeContainer4")
        Me.ShapeContainer4.Name = "ShapeContainer4"
        Me.ShapeContainer4.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape5, Me.LineShape3})
        Me.ShapeContainer4.TabStop = False
        '
        'LineShape5
        '
        resources.ApplyResources(Me.LineShape5, "LineShape5")
        Me.LineShape5.Name = "LineShape5"
        '
        'LineShape3
        '
        resources.ApplyResources(Me.LineShape3, "LineShape3")
        Me.LineShape3.Name = "LineShape3"
        '
        'frmSearch
        '
        Me.AcceptButton = Me.btnSearch
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.PnOptions)
        Me.Controls.Add(Me.TabFind)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSearch"
        Me.TabFind.ResumeLayout(False)
        Me.Tab1Find.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.Tab2Replace.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.PnOptions.ResumeLayout(False)
        Me.PnOptions.PerformLayout()
        Me.PanelCurrentTask.ResumeLayout(False)
        Me.PanelCurrentTask.PerformLayout()
        Me.PanelNumbers.ResumeLayout(False)
        Me.PanelNumbers.PerformLayout()
        Me.Panelbyrows.ResumeLayout(False)
        Me.Panelbyrows.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents cmbText As System.Windows.Forms.ComboBox
    Friend WithEvents lblText As System.Windows.Forms.Label
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents chkMatch As System.Windows.Forms.CheckBox
    Friend WithEvents chkWholeWord As System.Windows.Forms.CheckBox
    Friend WithEvents LblOptions As System.Windows.Forms.Label
    Friend WithEvents chkUserField As System.Windows.Forms.CheckBox
    Friend WithEvents TabFind As System.Windows.Forms.TabControl
    Friend WithEvents Tab1Find As System.Windows.Forms.TabPage
    Friend WithEvents Tab2Replace As System.Windows.Forms.TabPage
    Friend WithEvents LblFind As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents ShapeContainer2 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents btnInfo As Elegant.Ui.Button
    Friend WithEvents PnOptions As System.Windows.Forms.Panel
    Friend WithEvents ShapeContainer4 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape3 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmbReplace As System.Windows.Forms.ComboBox
    Friend WithEvents BtnInfoReplace As Elegant.Ui.Button
    Friend WithEvents LblFindReplace As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbText2 As System.Windows.Forms.ComboBox
    Friend WithEvents ShapeContainer3 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape4 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents BtnReplaceAll As System.Windows.Forms.Button
    Friend WithEvents BtnReplace As System.Windows.Forms.Button
    Friend WithEvents BtnFindReplace As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LineShape5 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents rbByRows As System.Windows.Forms.RadioButton
    Friend WithEvents rbByColumns As System.Windows.Forms.RadioButton
    Friend WithEvents Panelbyrows As System.Windows.Forms.Panel
    Friend WithEvents PanelCurrentTask As System.Windows.Forms.Panel
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents chkInEstimate As System.Windows.Forms.RadioButton
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents PanelNumbers As System.Windows.Forms.Panel
    Friend WithEvents rbNumber As System.Windows.Forms.RadioButton
    Friend WithEvents rbText As System.Windows.Forms.RadioButton
    Friend WithEvents cmbField As Elegant.Ui.ComboBox
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineShape7 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineShape6 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents F3forContinue As Label
    Friend WithEvents F3ForContinueReplace As Label
End Class
End Namespace
