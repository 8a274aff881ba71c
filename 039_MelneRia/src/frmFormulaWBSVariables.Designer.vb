<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFormulaWBSVariables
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFormulaWBSVariables))
        Me.PanelWBSVariables = New System.Windows.Forms.Panel()
        Me.wbViewWBSVariables = New SpreadsheetGear.Windows.Forms.WorkbookView()
        Me.TextBoxFormulaWBSVariables = New System.Windows.Forms.TextBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.PanelWBSVariables.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelWBSVariables
        '
        Me.PanelWBSVariables.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelWBSVariables.Controls.Add(Me.wbViewWBSVariables)
        Me.PanelWBSVariables.Controls.Add(Me.TextBoxFormulaWBSVariables)
        Me.PanelWBSVariables.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelWBSVariables.Location = New System.Drawing.Point(0, 0)
        Me.PanelWBSVariables.Name = "PanelWBSVariables"
        Me.PanelWBSVariables.Size = New System.Drawing.Size(454, 124)
        Me.PanelWBSVariables.TabIndex = 20
        '
        'wbViewWBSVariables
        '
        Me.wbViewWBSVariables.AllowChartExplorer = False
        Me.wbViewWBSVariables.AllowEditCommands = False
        Me.wbViewWBSVariables.AllowRangeExplorer = False
        Me.wbViewWBSVariables.AllowShapeExplorer = False
        Me.wbViewWBSVariables.AllowWorkbookDesigner = False
        Me.wbViewWBSVariables.AllowWorkbookExplorer = False
        Me.wbViewWBSVariables.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wbViewWBSVariables.FormulaBar = Nothing
        Me.wbViewWBSVariables.Location = New System.Drawing.Point(0, 0)
        Me.wbViewWBSVariables.Name = "wbViewWBSVariables"
        Me.wbViewWBSVariables.Size = New System.Drawing.Size(452, 100)
        Me.wbViewWBSVariables.TabIndex = 1
        Me.wbViewWBSVariables.WorkbookSetState = resources.GetString("wbViewWBSVariables.WorkbookSetState")
        '
        'TextBoxFormulaWBSVariables
        '
        Me.TextBoxFormulaWBSVariables.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TextBoxFormulaWBSVariables.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxFormulaWBSVariables.HideSelection = False
        Me.TextBoxFormulaWBSVariables.Location = New System.Drawing.Point(0, 100)
        Me.TextBoxFormulaWBSVariables.Name = "TextBoxFormulaWBSVariables"
        Me.TextBoxFormulaWBSVariables.Size = New System.Drawing.Size(452, 22)
        Me.TextBoxFormulaWBSVariables.TabIndex = 0
        '
        'Timer1
        '
        '
        'Timer2
        '
        Me.Timer2.Interval = 50
        '
        'frmFormulaWBSVariables
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(454, 124)
        Me.Controls.Add(Me.PanelWBSVariables)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmFormulaWBSVariables"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmFormulaWBSVariables"
        Me.PanelWBSVariables.ResumeLayout(False)
        Me.PanelWBSVariables.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelWBSVariables As System.Windows.Forms.Panel
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents TextBoxFormulaWBSVariables As TextBox
    Friend WithEvents wbViewWBSVariables As SpreadsheetGear.Windows.Forms.WorkbookView
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
End Class
