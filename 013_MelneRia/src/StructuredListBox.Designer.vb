<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StructuredListBox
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(StructuredListBox))
        Me.WorkbookView1 = New SpreadsheetGear.Windows.Forms.WorkbookView()
        Me.QuitTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ProtectTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SuspendLayout()
        '
        'WorkbookView1
        '
        Me.WorkbookView1.AllowChartExplorer = False
        Me.WorkbookView1.AllowEditCommands = False
        Me.WorkbookView1.AllowRangeExplorer = False
        Me.WorkbookView1.AllowShapeExplorer = False
        Me.WorkbookView1.AllowWorkbookDesigner = False
        Me.WorkbookView1.AllowWorkbookExplorer = False
        Me.WorkbookView1.BackgroundCalculation = False
        Me.WorkbookView1.CausesValidation = False
        Me.WorkbookView1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.WorkbookView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WorkbookView1.FormulaBar = Nothing
        Me.WorkbookView1.Location = New System.Drawing.Point(0, 0)
        Me.WorkbookView1.Name = "WorkbookView1"
        Me.WorkbookView1.Size = New System.Drawing.Size(284, 261)
        Me.WorkbookView1.TabIndex = 0
        Me.WorkbookView1.WorkbookSetState = resources.GetString("WorkbookView1.WorkbookSetState")
        '
        'QuitTimer
        '
        '
        'ProtectTimer
        '
        Me.ProtectTimer.Interval = 150
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(61, 4)
        '
        'StructuredListBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(284, 261)
        Me.Controls.Add(Me.WorkbookView1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "StructuredListBox"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents WorkbookView1 As SpreadsheetGear.Windows.Forms.WorkbookView
    Friend WithEvents QuitTimer As Timer
    Friend WithEvents ProtectTimer As Timer
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
End Class
