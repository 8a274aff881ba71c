<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGlobalVars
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGlobalVars))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BtnInfo2 = New Elegant.Ui.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.ButtonEditBranch = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.lblText = New System.Windows.Forms.Label()
        Me.MyWorkbookView1 = New MelneRia.MyWorkbookView()
        Me.ButtonFocusQtyEval = New System.Windows.Forms.Button()
        Me.ButtonWorkbook = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Name = "Panel1"
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.SystemColors.Info
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.BtnInfo2)
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Info
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'BtnInfo2
        '
        resources.ApplyResources(Me.BtnInfo2, "BtnInfo2")
        Me.BtnInfo2.BackColor = System.Drawing.SystemColors.Info
        Me.BtnInfo2.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.BtnInfo2.ForeColor = System.Drawing.Color.SteelBlue
        Me.BtnInfo2.Id = "029489b6-fcff-4584-b848-4e1f6d56089c"
        Me.BtnInfo2.Name = "BtnInfo2"
        Me.BtnInfo2.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BtnInfo2.SmallImages.Images"), System.Drawing.Image))})
        Me.BtnInfo2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnInfo2.UseVisualThemeForBackground = False
        Me.BtnInfo2.UseVisualThemeForForeground = False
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
        'ButtonEditBranch
        '
        resources.ApplyResources(Me.ButtonEditBranch, "ButtonEditBranch")
        Me.ButtonEditBranch.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonEditBranch.Name = "ButtonEditBranch"
        Me.ButtonEditBranch.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        '
        'lblText
        '
        resources.ApplyResources(Me.lblText, "lblText")
        Me.lblText.BackColor = System.Drawing.SystemColors.Info
        Me.lblText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblText.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.lblText.Name = "lblText"
        '
        'MyWorkbookView1
        '
        Me.MyWorkbookView1.AllowChartExplorer = False
        Me.MyWorkbookView1.AllowRangeExplorer = False
        Me.MyWorkbookView1.AllowShapeExplorer = False
        Me.MyWorkbookView1.AllowWorkbookDesigner = False
        Me.MyWorkbookView1.AllowWorkbookExplorer = False
        resources.ApplyResources(Me.MyWorkbookView1, "MyWorkbookView1")
        Me.MyWorkbookView1.DisplayReference = "$A$1:$H$1000"
        Me.MyWorkbookView1.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.MyWorkbookView1.FormulaBar = Nothing
        Me.MyWorkbookView1.Name = "MyWorkbookView1"
        Me.MyWorkbookView1.WorkbookSetState = resources.GetString("MyWorkbookView1.WorkbookSetState")
        '
        'ButtonFocusQtyEval
        '
        resources.ApplyResources(Me.ButtonFocusQtyEval, "ButtonFocusQtyEval")
        Me.ButtonFocusQtyEval.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonFocusQtyEval.Name = "ButtonFocusQtyEval"
        Me.ButtonFocusQtyEval.UseVisualStyleBackColor = True
        '
        'ButtonWorkbook
        '
        resources.ApplyResources(Me.ButtonWorkbook, "ButtonWorkbook")
        Me.ButtonWorkbook.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonWorkbook.Name = "ButtonWorkbook"
        Me.ButtonWorkbook.UseVisualStyleBackColor = True
        '
        'frmGlobalVars
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.ButtonWorkbook)
        Me.Controls.Add(Me.ButtonFocusQtyEval)
        Me.Controls.Add(Me.lblText)
        Me.Controls.Add(Me.ButtonEditBranch)
        Me.Controls.Add(Me.MyWorkbookView1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.Panel1)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGlobalVars"
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

End Sub
    Private WithEvents MyWorkbookView1 As MelneRia.MyWorkbookView
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents ButtonEditBranch As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents BtnInfo2 As Elegant.Ui.Button
    Friend WithEvents Label1 As Label
    Friend WithEvents lblText As Label
    Friend WithEvents ButtonFocusQtyEval As System.Windows.Forms.Button
    Friend WithEvents ButtonWorkbook As Button
End Class
