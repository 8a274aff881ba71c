Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmReplaceArticles
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmReplaceArticles))
        Me.lblUserField = New Elegant.Ui.Label()
        Me.lwArticle = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.ChkYes = New Elegant.Ui.CheckBox()
        Me.ChkYesToAll = New Elegant.Ui.CheckBox()
        Me.LblText = New System.Windows.Forms.Label()
        Me.LblQuestion = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnInfo = New Elegant.Ui.Button()
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblUserField
        '
        resources.ApplyResources(Me.lblUserField, "lblUserField")
        Me.lblUserField.Name = "lblUserField"
        '
        'lwArticle
        '
        Me.lwArticle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lwArticle.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        resources.ApplyResources(Me.lwArticle, "lwArticle")
        Me.lwArticle.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lwArticle.HideSelection = False
        Me.lwArticle.MultiSelect = False
        Me.lwArticle.Name = "lwArticle"
        Me.lwArticle.Scrollable = False
        Me.lwArticle.UseCompatibleStateImageBehavior = False
        Me.lwArticle.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ColumnHeader2
        '
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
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
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Name = "LineShape1"
        '
        'ChkYes
        '
        Me.ChkYes.BackColor = System.Drawing.SystemColors.Control
        Me.ChkYes.Cursor = System.Windows.Forms.Cursors.Default
        Me.ChkYes.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ChkYes.Id = "c502560e-365f-4c5b-b1bb-89ed690e75fa"
        resources.ApplyResources(Me.ChkYes, "ChkYes")
        Me.ChkYes.Name = "ChkYes"
        Me.ChkYes.RadioGroupName = "Radio"
        Me.ChkYes.UseVisualThemeForForeground = False
        '
        'ChkYesToAll
        '
        Me.ChkYesToAll.Id = "e28c8597-6480-4ca3-b1fc-a7daf56fba76"
        resources.ApplyResources(Me.ChkYesToAll, "ChkYesToAll")
        Me.ChkYesToAll.Name = "ChkYesToAll"
        Me.ChkYesToAll.RadioGroupName = "Radio"
        Me.ChkYesToAll.UseVisualThemeForForeground = False
        '
        'LblText
        '
        Me.LblText.BackColor = System.Drawing.SystemColors.Window
        Me.LblText.ForeColor = System.Drawing.Color.SteelBlue
        resources.ApplyResources(Me.LblText, "LblText")
        Me.LblText.Name = "LblText"
        '
        'LblQuestion
        '
        resources.ApplyResources(Me.LblQuestion, "LblQuestion")
        Me.LblQuestion.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblQuestion.Name = "LblQuestion"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.btnInfo)
        Me.Panel1.Controls.Add(Me.LblText)
        Me.Panel1.Controls.Add(Me.lwArticle)
        Me.Panel1.Controls.Add(Me.LblQuestion)
        Me.Panel1.Controls.Add(Me.ChkYes)
        Me.Panel1.Controls.Add(Me.ChkYesToAll)
        Me.Panel1.Controls.Add(Me.ShapeContainer2)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'btnInfo
        '
        Me.btnInfo.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfo.FlatStyle = CType(1, Elegant.Ui.FlatStyle)
        Me.btnInfo.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo.Id = "b4a1165c-e24a-4f0d-9de5-8309e2cfcef6"
        resources.ApplyResources(Me.btnInfo, "btnInfo")
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo.UseVisualThemeForForeground = False
        '
        'ShapeContainer2
        '
        resources.ApplyResources(Me.ShapeContainer2, "ShapeContainer2")
        Me.ShapeContainer2.Name = "ShapeContainer2"
        Me.ShapeContainer2.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape1})
        Me.ShapeContainer2.TabStop = False
        '
        'frmReplaceArticles
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lblUserField)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmReplaceArticles"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblUserField As Elegant.Ui.Label
    Friend WithEvents lwArticle As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents ChkYes As Elegant.Ui.CheckBox
    Friend WithEvents ChkYesToAll As Elegant.Ui.CheckBox
    Friend WithEvents LblText As Label
    Friend WithEvents LblQuestion As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents ShapeContainer2 As PowerPacks.ShapeContainer
    Friend WithEvents btnInfo As Elegant.Ui.Button
End Class
End Namespace
