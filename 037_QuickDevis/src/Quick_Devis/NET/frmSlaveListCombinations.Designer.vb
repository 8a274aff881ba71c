Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSlaveListCombinations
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSlaveListCombinations))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnSetAll = New System.Windows.Forms.Button()
        Me.btnClearAll = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.lblText1 = New System.Windows.Forms.Label()
        Me.LblList = New System.Windows.Forms.Label()
        Me.btnInfo1 = New Elegant.Ui.Button()
        Me.wbView = New MelneRia.MyWorkbookView()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Name = "Panel1"
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnSetAll
        '
        resources.ApplyResources(Me.btnSetAll, "btnSetAll")
        Me.btnSetAll.Name = "btnSetAll"
        Me.btnSetAll.UseVisualStyleBackColor = True
        '
        'btnClearAll
        '
        resources.ApplyResources(Me.btnClearAll, "btnClearAll")
        Me.btnClearAll.Name = "btnClearAll"
        Me.btnClearAll.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.BackColor = System.Drawing.SystemColors.Window
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Controls.Add(Me.ShapeContainer2)
        Me.Panel2.Name = "Panel2"
        '
        'ShapeContainer2
        '
        resources.ApplyResources(Me.ShapeContainer2, "ShapeContainer2")
        Me.ShapeContainer2.Name = "ShapeContainer2"
        Me.ShapeContainer2.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape1})
        Me.ShapeContainer2.TabStop = False
        '
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Name = "LineShape1"
        '
        'lblText1
        '
        resources.ApplyResources(Me.lblText1, "lblText1")
        Me.lblText1.BackColor = System.Drawing.SystemColors.Info
        Me.lblText1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblText1.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.lblText1.Name = "lblText1"
        '
        'LblList
        '
        resources.ApplyResources(Me.LblList, "LblList")
        Me.LblList.BackColor = System.Drawing.SystemColors.Window
        Me.LblList.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblList.Name = "LblList"
        '
        'btnInfo1
        '
        resources.ApplyResources(Me.btnInfo1, "btnInfo1")
        Me.btnInfo1.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfo1.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.btnInfo1.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo1.Id = "e414e3fb-b508-4e58-abcd-b51531fa80fe"
        Me.btnInfo1.Name = "btnInfo1"
        Me.btnInfo1.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo1.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo1.UseVisualThemeForBackground = False
        Me.btnInfo1.UseVisualThemeForForeground = False
        '
        'wbView
        '
        Me.wbView.AllowChartExplorer = False
        Me.wbView.AllowRangeExplorer = False
        Me.wbView.AllowShapeExplorer = False
        Me.wbView.AllowWorkbookDesigner = False
        Me.wbView.AllowWorkbookExplorer = False
        resources.ApplyResources(Me.wbView, "wbView")
        Me.wbView.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.wbView.FormulaBar = Nothing
        Me.wbView.Name = "wbView"
        Me.wbView.WorkbookSetState = resources.GetString("wbView.WorkbookSetState")
        '
        'frmSlaveListCombinations
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.lblText1)
        Me.Controls.Add(Me.wbView)
        Me.Controls.Add(Me.btnInfo1)
        Me.Controls.Add(Me.LblList)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.btnClearAll)
        Me.Controls.Add(Me.btnSetAll)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.Panel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSlaveListCombinations"
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel1 As Panel
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnOK As Button
    Friend WithEvents btnSetAll As Button
    Friend WithEvents btnClearAll As Button
    Friend WithEvents wbView As MelneRia.MyWorkbookView
    Friend WithEvents Panel2 As Panel
    Friend WithEvents lblText1 As Label
    Friend WithEvents btnInfo1 As Elegant.Ui.Button
    Friend WithEvents LblList As Label
    Friend WithEvents LineShape1 As PowerPacks.LineShape
    Friend WithEvents ShapeContainer2 As PowerPacks.ShapeContainer
End Class
End Namespace
