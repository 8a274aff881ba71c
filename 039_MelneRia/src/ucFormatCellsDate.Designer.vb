<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.ComponentModel.ToolboxItem(False)> _
Partial Class ucFormatCellsDate
    Inherits System.Windows.Forms.UserControl

    'UserControl remplace la méthode Dispose pour nettoyer la liste des composants.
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
        Me.Panel1 = New Elegant.Ui.Panel()
        Me.gbSample = New Elegant.Ui.GroupBox()
        Me.lblSample = New System.Windows.Forms.Label()
        Me.lblCategory = New Elegant.Ui.Label()
        Me.lstNumberDateType = New System.Windows.Forms.ListBox()
        Me.Panel1.SuspendLayout()
        Me.gbSample.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.gbSample)
        Me.Panel1.Controls.Add(Me.lblCategory)
        Me.Panel1.Controls.Add(Me.lstNumberDateType)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(470, 355)
        Me.Panel1.TabIndex = 17
        Me.Panel1.Text = "Panel1"
        '
        'gbSample
        '
        Me.gbSample.BackColor = System.Drawing.SystemColors.Window
        Me.gbSample.Controls.Add(Me.lblSample)
        Me.gbSample.Id = "eba4a662-9e96-4169-8ac7-ade08a77f442"
        Me.gbSample.Location = New System.Drawing.Point(6, 294)
        Me.gbSample.Name = "gbSample"
        Me.gbSample.Size = New System.Drawing.Size(292, 50)
        Me.gbSample.TabIndex = 19
        Me.gbSample.Text = "GroupBox1"
        '
        'lblSample
        '
        Me.lblSample.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblSample.Location = New System.Drawing.Point(3, 18)
        Me.lblSample.Name = "lblSample"
        Me.lblSample.Size = New System.Drawing.Size(283, 24)
        Me.lblSample.TabIndex = 0
        Me.lblSample.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCategory
        '
        Me.lblCategory.Location = New System.Drawing.Point(6, 9)
        Me.lblCategory.Name = "lblCategory"
        Me.lblCategory.Size = New System.Drawing.Size(136, 19)
        Me.lblCategory.TabIndex = 18
        Me.lblCategory.Text = "Label1"
        '
        'lstNumberDateType
        '
        Me.lstNumberDateType.FormattingEnabled = True
        Me.lstNumberDateType.Location = New System.Drawing.Point(6, 31)
        Me.lstNumberDateType.Name = "lstNumberDateType"
        Me.lstNumberDateType.Size = New System.Drawing.Size(292, 251)
        Me.lstNumberDateType.TabIndex = 17
        '
        'ucFormatCellsDate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.Panel1)
        Me.Name = "ucFormatCellsDate"
        Me.Size = New System.Drawing.Size(470, 355)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.gbSample.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As Elegant.Ui.Panel
    Friend WithEvents gbSample As Elegant.Ui.GroupBox
    Friend WithEvents lblSample As System.Windows.Forms.Label
    Friend WithEvents lblCategory As Elegant.Ui.Label
    Friend WithEvents lstNumberDateType As System.Windows.Forms.ListBox

End Class
