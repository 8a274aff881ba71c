Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGlossary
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
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGlossary))
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.lblMode = New System.Windows.Forms.Label()
        Me.txtField = New System.Windows.Forms.TextBox()
        Me.cmbGlossaries = New System.Windows.Forms.ComboBox()
        Me.btnSaveGlossary = New System.Windows.Forms.Button()
        Me.btnRemoveGlossary = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblTransfer = New System.Windows.Forms.Label()
        Me.lblTo = New System.Windows.Forms.Label()
        Me.lblFrom = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblTo2 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnRemove = New Elegant.Ui.Button()
        Me.BtnOption = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnSort = New Elegant.Ui.Button()
        Me.btnSens2 = New Elegant.Ui.Button()
        Me.btnSens = New Elegant.Ui.Button()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape4 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.WorkbookView1 = New Quick_Devis.NET.WorkbookSimple()
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'lblMode
        '
        resources.ApplyResources(Me.lblMode, "lblMode")
        Me.lblMode.Name = "lblMode"
        '
        'txtField
        '
        resources.ApplyResources(Me.txtField, "txtField")
        Me.txtField.Name = "txtField"
        '
        'cmbGlossaries
        '
        Me.cmbGlossaries.FormattingEnabled = True
        resources.ApplyResources(Me.cmbGlossaries, "cmbGlossaries")
        Me.cmbGlossaries.Name = "cmbGlossaries"
        '
        'btnSaveGlossary
        '
        resources.ApplyResources(Me.btnSaveGlossary, "btnSaveGlossary")
        Me.btnSaveGlossary.Name = "btnSaveGlossary"
        Me.btnSaveGlossary.UseVisualStyleBackColor = True
        '
        'btnRemoveGlossary
        '
        resources.ApplyResources(Me.btnRemoveGlossary, "btnRemoveGlossary")
        Me.btnRemoveGlossary.Name = "btnRemoveGlossary"
        Me.btnRemoveGlossary.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblTransfer
        '
        resources.ApplyResources(Me.lblTransfer, "lblTransfer")
        Me.lblTransfer.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblTransfer.Name = "lblTransfer"
        '
        'lblTo
        '
        resources.ApplyResources(Me.lblTo, "lblTo")
        Me.lblTo.Name = "lblTo"
        '
        'lblFrom
        '
        resources.ApplyResources(Me.lblFrom, "lblFrom")
        Me.lblFrom.Name = "lblFrom"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label6.Name = "Label6"
        '
        'lblTo2
        '
        resources.ApplyResources(Me.lblTo2, "lblTo2")
        Me.lblTo2.Name = "lblTo2"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.btnRemove)
        Me.Panel1.Controls.Add(Me.BtnOption)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.btnSort)
        Me.Panel1.Controls.Add(Me.btnSens2)
        Me.Panel1.Controls.Add(Me.btnSens)
        Me.Panel1.Controls.Add(Me.lblTo)
        Me.Panel1.Controls.Add(Me.WorkbookView1)
        Me.Panel1.Controls.Add(Me.lblTo2)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.lblFrom)
        Me.Panel1.Controls.Add(Me.lblTransfer)
        Me.Panel1.Controls.Add(Me.cmbGlossaries)
        Me.Panel1.Controls.Add(Me.txtField)
        Me.Panel1.Controls.Add(Me.lblMode)
        Me.Panel1.Controls.Add(Me.ShapeContainer1)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'btnRemove
        '
        Me.btnRemove.Id = "c6b19d13-4d70-4b64-9044-f70ff76ab766"
        resources.ApplyResources(Me.btnRemove, "btnRemove")
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.ScreenTip.Caption = resources.GetString("btnRemove.ScreenTip.Caption")
        Me.btnRemove.ScreenTip.Text = resources.GetString("btnRemove.ScreenTip.Text")
        '
        'BtnOption
        '
        resources.ApplyResources(Me.BtnOption, "BtnOption")
        Me.BtnOption.Name = "BtnOption"
        Me.BtnOption.UseVisualStyleBackColor = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label2.Name = "Label2"
        '
        'btnSort
        '
        Me.btnSort.BackColor = System.Drawing.SystemColors.Control
        resources.ApplyResources(Me.btnSort, "btnSort")
        Me.btnSort.Id = "09458f38-75b2-4350-8696-6900c5f46592"
        Me.btnSort.Name = "btnSort"
        Me.btnSort.ScreenTip.Caption = resources.GetString("btnSort.ScreenTip.Caption")
        Me.btnSort.ScreenTip.Text = resources.GetString("btnSort.ScreenTip.Text")
        Me.btnSort.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnSort.UseVisualThemeForForeground = False
        '
        'btnSens2
        '
        Me.btnSens2.ForeColor = System.Drawing.Color.Crimson
        Me.btnSens2.Id = "cba36f26-496e-488c-b266-0383618586f1"
        resources.ApplyResources(Me.btnSens2, "btnSens2")
        Me.btnSens2.Name = "btnSens2"
        Me.btnSens2.ScreenTip.Caption = resources.GetString("btnSens2.ScreenTip.Caption")
        Me.btnSens2.ScreenTip.Image = My.Resources.Resources.info
        Me.btnSens2.ScreenTip.Text = resources.GetString("btnSens2.ScreenTip.Text")
        Me.btnSens2.UseVisualThemeForForeground = False
        '
        'btnSens
        '
        Me.btnSens.BackColor = System.Drawing.SystemColors.Window
        Me.btnSens.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnSens.Id = "cd46ad16-cc84-4ef7-aa66-d4e5d4b3922b"
        resources.ApplyResources(Me.btnSens, "btnSens")
        Me.btnSens.Name = "btnSens"
        Me.btnSens.ScreenTip.Caption = resources.GetString("btnSens.ScreenTip.Caption")
        Me.btnSens.ScreenTip.Image = My.Resources.Resources.info
        Me.btnSens.ScreenTip.Text = resources.GetString("btnSens.ScreenTip.Text")
        Me.btnSens.UseVisualThemeForForeground = False
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape4, Me.LineShape3, Me.LineShape1})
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
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Name = "LineShape1"
        '
        'Timer1
        '
        Me.Timer1.Interval = 250
        '
        'WorkbookView1
        '
        Me.WorkbookView1.AllowChartExplorer = False
        Me.WorkbookView1.AllowEditCommands = False
        Me.WorkbookView1.AllowRangeExplorer = False
        Me.WorkbookView1.AllowShapeExplorer = False
        Me.WorkbookView1.AllowWorkbookDesigner = False
        Me.WorkbookView1.AllowWorkbookExplorer = False
        Me.WorkbookView1.CausesValidation = False
        Me.WorkbookView1.DisplayReference = "Sheet1!A1:C10000"
        Me.WorkbookView1.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.WorkbookView1.FormulaBar = Nothing
        resources.ApplyResources(Me.WorkbookView1, "WorkbookView1")
        Me.WorkbookView1.Name = "WorkbookView1"
        Me.WorkbookView1.WorkbookSetState = resources.GetString("WorkbookView1.WorkbookSetState")
        '
        'Timer2
        '
        Me.Timer2.Interval = 250
        '
        'frmGlossary
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnCancel
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnSaveGlossary)
        Me.Controls.Add(Me.btnRemoveGlossary)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGlossary"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents WorkbookView1 As WorkbookSimple
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents lblMode As System.Windows.Forms.Label
    Friend WithEvents txtField As System.Windows.Forms.TextBox
    Friend WithEvents cmbGlossaries As System.Windows.Forms.ComboBox
    Friend WithEvents btnSaveGlossary As System.Windows.Forms.Button
    Friend WithEvents btnRemoveGlossary As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblTransfer As System.Windows.Forms.Label
    Friend WithEvents lblTo As System.Windows.Forms.Label
    Friend WithEvents lblFrom As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblTo2 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnSens2 As Elegant.Ui.Button
    Friend WithEvents btnSens As Elegant.Ui.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnSort As Elegant.Ui.Button
    Friend WithEvents BtnOption As System.Windows.Forms.Button
    Friend WithEvents btnRemove As Elegant.Ui.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Private WithEvents ShapeContainer1 As PowerPacks.ShapeContainer
    Private WithEvents LineShape3 As PowerPacks.LineShape
    Private WithEvents LineShape1 As PowerPacks.LineShape
    Private WithEvents LineShape4 As PowerPacks.LineShape
    Friend WithEvents Timer2 As System.Windows.Forms.Timer

End Class
End Namespace
