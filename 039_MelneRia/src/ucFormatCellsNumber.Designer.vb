<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucFormatCellsNumber
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lstCategory = New System.Windows.Forms.ListBox()
        Me.gbSample = New System.Windows.Forms.GroupBox()
        Me.lblSample = New System.Windows.Forms.Label()
        Me.lblType = New System.Windows.Forms.Label()
        Me.txtFormat = New System.Windows.Forms.TextBox()
        Me.lstFormats = New System.Windows.Forms.ListBox()
        Me.gbSample.SuspendLayout()
        Me.SuspendLayout()
        '
        'lstCategory
        '
        Me.lstCategory.IntegralHeight = False
        Me.lstCategory.Location = New System.Drawing.Point(8, 8)
        Me.lstCategory.Name = "lstCategory"
        Me.lstCategory.Size = New System.Drawing.Size(130, 340)
        Me.lstCategory.TabIndex = 0
        '
        'gbSample
        '
        Me.gbSample.Controls.Add(Me.lblSample)
        Me.gbSample.Location = New System.Drawing.Point(148, 4)
        Me.gbSample.Name = "gbSample"
        Me.gbSample.Size = New System.Drawing.Size(288, 52)
        Me.gbSample.TabIndex = 1
        Me.gbSample.TabStop = False
        '
        'lblSample
        '
        Me.lblSample.Location = New System.Drawing.Point(8, 20)
        Me.lblSample.Name = "lblSample"
        Me.lblSample.Size = New System.Drawing.Size(272, 22)
        '
        'lblType
        '
        Me.lblType.Location = New System.Drawing.Point(148, 64)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(288, 18)
        '
        'txtFormat
        '
        Me.txtFormat.Location = New System.Drawing.Point(148, 84)
        Me.txtFormat.Name = "txtFormat"
        Me.txtFormat.Size = New System.Drawing.Size(288, 20)
        Me.txtFormat.TabIndex = 2
        '
        'lstFormats
        '
        Me.lstFormats.IntegralHeight = False
        Me.lstFormats.Location = New System.Drawing.Point(148, 110)
        Me.lstFormats.Name = "lstFormats"
        Me.lstFormats.Size = New System.Drawing.Size(288, 238)
        Me.lstFormats.TabIndex = 3
        '
        'ucFormatCellsNumber
        '
        Me.Controls.Add(Me.lstCategory)
        Me.Controls.Add(Me.gbSample)
        Me.Controls.Add(Me.lblType)
        Me.Controls.Add(Me.txtFormat)
        Me.Controls.Add(Me.lstFormats)
        Me.Name = "ucFormatCellsNumber"
        Me.Size = New System.Drawing.Size(444, 364)
        Me.gbSample.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lstCategory As System.Windows.Forms.ListBox
    Friend WithEvents gbSample As System.Windows.Forms.GroupBox
    Friend WithEvents lblSample As System.Windows.Forms.Label
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents txtFormat As System.Windows.Forms.TextBox
    Friend WithEvents lstFormats As System.Windows.Forms.ListBox

End Class
