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
        Me.LblFind = New System.Windows.Forms.Label()
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.Tab2Replace = New System.Windows.Forms.TabPage()
        Me.BtnReplaceAll = New System.Windows.Forms.Button()
        Me.BtnReplace = New System.Windows.Forms.Button()
        Me.BtnFindReplace = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmbReplace = New System.Windows.Forms.ComboBox()
        Me.LblFindReplace = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbText2 = New System.Windows.Forms.ComboBox()
        Me.ShapeContainer3 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape7 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape6 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape4 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.PnOptions = New System.Windows.Forms.Panel()
        Me.chkAllSets = New System.Windows.Forms.CheckBox()
        Me.cmbLookIn = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmbSearch = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbWithin = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ShapeContainer4 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.TabFind.SuspendLayout()
        Me.Tab1Find.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Tab2Replace.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.PnOptions.SuspendLayout()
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
        Me.Panel4.Controls.Add(Me.cmbText)
        Me.Panel4.Controls.Add(Me.LblFind)
        Me.Panel4.Controls.Add(Me.lblText)
        Me.Panel4.Controls.Add(Me.ShapeContainer2)
        resources.ApplyResources(Me.Panel4, "Panel4")
        Me.Panel4.Name = "Panel4"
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
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.cmbReplace)
        Me.Panel1.Controls.Add(Me.LblFindReplace)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.cmbText2)
        Me.Panel1.Controls.Add(Me.ShapeContainer3)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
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
        Me.LineShape4.Name = "LineShape2"
        '
        'PnOptions
        '
        Me.PnOptions.BackColor = System.Drawing.SystemColors.Window
        Me.PnOptions.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PnOptions.Controls.Add(Me.chkAllSets)
        Me.PnOptions.Controls.Add(Me.cmbLookIn)
        Me.PnOptions.Controls.Add(Me.Label5)
        Me.PnOptions.Controls.Add(Me.cmbSearch)
        Me.PnOptions.Controls.Add(Me.Label2)
        Me.PnOptions.Controls.Add(Me.cmbWithin)
        Me.PnOptions.Controls.Add(Me.Label1)
        Me.PnOptions.Controls.Add(Me.chkUserField)
        Me.PnOptions.Controls.Add(Me.LblOptions)
        Me.PnOptions.Controls.Add(Me.chkWholeWord)
        Me.PnOptions.Controls.Add(Me.chkMatch)
        Me.PnOptions.Controls.Add(Me.ShapeContainer4)
        resources.ApplyResources(Me.PnOptions, "PnOptions")
        Me.PnOptions.Name = "PnOptions"
        '
        'chkAllSets
        '
        resources.ApplyResources(Me.chkAllSets, "chkAllSets")
        Me.chkAllSets.Name = "chkAllSets"
        Me.chkAllSets.UseVisualStyleBackColor = True
        '
        'cmbLookIn
        '
        Me.cmbLookIn.FormattingEnabled = True
        Me.cmbLookIn.Items.AddRange(New Object() {resources.GetString("cmbLookIn.Items"), resources.GetString("cmbLookIn.Items1")})
        resources.ApplyResources(Me.cmbLookIn, "cmbLookIn")
        Me.cmbLookIn.Name = "cmbLookIn"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'cmbSearch
        '
        Me.cmbSearch.FormattingEnabled = True
        Me.cmbSearch.Items.AddRange(New Object() {resources.GetString("cmbSearch.Items"), resources.GetString("cmbSearch.Items1")})
        resources.ApplyResources(Me.cmbSearch, "cmbSearch")
        Me.cmbSearch.Name = "cmbSearch"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'cmbWithin
        '
        Me.cmbWithin.FormattingEnabled = True
        Me.cmbWithin.Items.AddRange(New Object() {resources.GetString("cmbWithin.Items"), resources.GetString("cmbWithin.Items1")})
        resources.ApplyResources(Me.cmbWithin, "cmbWithin")
        Me.cmbWithin.Name = "cmbWithin"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'ShapeContainer4
        '
        resources.ApplyResources(Me.ShapeContainer4, "ShapeContainer4")
        Me.ShapeContainer4.Name = "ShapeContainer4"
        Me.ShapeContainer4.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape3})
        Me.ShapeContainer4.TabStop = False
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
    Friend WithEvents TabFind As TabControl
    Friend WithEvents Tab1Find As TabPage
    Friend WithEvents Tab2Replace As TabPage
    Friend WithEvents LblFind As Label
    Friend WithEvents Panel4 As Panel
    Friend WithEvents ShapeContainer2 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents PnOptions As Panel
    Friend WithEvents ShapeContainer4 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape3 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label4 As Label
    Friend WithEvents cmbReplace As ComboBox
    Friend WithEvents LblFindReplace As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents cmbText2 As ComboBox
    Friend WithEvents ShapeContainer3 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape4 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents BtnReplaceAll As Button
    Friend WithEvents BtnReplace As Button
    Friend WithEvents BtnFindReplace As Button
    Friend WithEvents Timer1 As Timer
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineShape7 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineShape6 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents Label1 As Label
    Friend WithEvents chkAllSets As CheckBox
    Friend WithEvents cmbLookIn As ComboBox
    Friend WithEvents Label5 As Label
    Friend WithEvents cmbSearch As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents cmbWithin As ComboBox
End Class
