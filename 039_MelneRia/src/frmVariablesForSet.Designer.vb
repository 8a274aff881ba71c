<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVariablesForSet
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmVariablesForSet))
        Me.PanelWBSVariables = New System.Windows.Forms.Panel()
        Me.wbViewListOfVariablesForSet = New SpreadsheetGear.Windows.Forms.WorkbookView()
        Me.TextBoxEditedVariablesForSet = New System.Windows.Forms.TextBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.PanelWBSVariables.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelWBSVariables
        '
        Me.PanelWBSVariables.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelWBSVariables.Controls.Add(Me.wbViewListOfVariablesForSet)
        Me.PanelWBSVariables.Controls.Add(Me.TextBoxEditedVariablesForSet)
        Me.PanelWBSVariables.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelWBSVariables.Location = New System.Drawing.Point(0, 0)
        Me.PanelWBSVariables.Name = "PanelWBSVariables"
        Me.PanelWBSVariables.Size = New System.Drawing.Size(454, 124)
        Me.PanelWBSVariables.TabIndex = 20
        '
        'wbViewListOfVariablesForSet
        '
        Me.wbViewListOfVariablesForSet.AllowChartExplorer = False
        Me.wbViewListOfVariablesForSet.AllowEditCommands = False
        Me.wbViewListOfVariablesForSet.AllowRangeExplorer = False
        Me.wbViewListOfVariablesForSet.AllowShapeExplorer = False
        Me.wbViewListOfVariablesForSet.AllowWorkbookDesigner = False
        Me.wbViewListOfVariablesForSet.AllowWorkbookExplorer = False
        Me.wbViewListOfVariablesForSet.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wbViewListOfVariablesForSet.FormulaBar = Nothing
        Me.wbViewListOfVariablesForSet.Location = New System.Drawing.Point(0, 0)
        Me.wbViewListOfVariablesForSet.Name = "wbViewListOfVariablesForSet"
        Me.wbViewListOfVariablesForSet.Size = New System.Drawing.Size(452, 100)
        Me.wbViewListOfVariablesForSet.TabIndex = 1
        Me.wbViewListOfVariablesForSet.WorkbookSetState = resources.GetString("wbViewListOfVariablesForSet.WorkbookSetState")
        '
        'TextBoxEditedVariablesForSet
        '
        Me.TextBoxEditedVariablesForSet.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TextBoxEditedVariablesForSet.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxEditedVariablesForSet.HideSelection = False
        Me.TextBoxEditedVariablesForSet.Location = New System.Drawing.Point(0, 100)
        Me.TextBoxEditedVariablesForSet.Name = "TextBoxEditedVariablesForSet"
        Me.TextBoxEditedVariablesForSet.Size = New System.Drawing.Size(452, 22)
        Me.TextBoxEditedVariablesForSet.TabIndex = 0
        '
        'Timer2
        '
        Me.Timer2.Interval = 250
        '
        'Timer3
        '
        Me.Timer3.Interval = 250
        '
        'frmVariablesForSet
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(454, 124)
        Me.Controls.Add(Me.PanelWBSVariables)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "frmVariablesForSet"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmFormulaWBSVariables"
        Me.PanelWBSVariables.ResumeLayout(False)
        Me.PanelWBSVariables.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelWBSVariables As System.Windows.Forms.Panel
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents TextBoxEditedVariablesForSet As System.Windows.Forms.TextBox
    Friend WithEvents wbViewListOfVariablesForSet As SpreadsheetGear.Windows.Forms.WorkbookView
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents Timer3 As System.Windows.Forms.Timer
End Class
