<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEstimateSelect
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblPrompt = New System.Windows.Forms.Label()
        Me.lwMasters = New System.Windows.Forms.ListView()
        Me.NameColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.FileColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.btnUseSelected = New System.Windows.Forms.Button()
        Me.btnUseBasic = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblPrompt
        '
        Me.lblPrompt.Location = New System.Drawing.Point(12, 9)
        Me.lblPrompt.Name = "lblPrompt"
        Me.lblPrompt.Size = New System.Drawing.Size(536, 20)
        '
        'lwMasters
        '
        Me.lwMasters.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lwMasters.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.NameColumnHeader, Me.FileColumnHeader})
        Me.lwMasters.FullRowSelect = True
        Me.lwMasters.HideSelection = False
        Me.lwMasters.Location = New System.Drawing.Point(12, 32)
        Me.lwMasters.MultiSelect = False
        Me.lwMasters.Name = "lwMasters"
        Me.lwMasters.Size = New System.Drawing.Size(536, 220)
        Me.lwMasters.TabIndex = 0
        Me.lwMasters.View = System.Windows.Forms.View.Details
        '
        'NameColumnHeader
        '
        Me.NameColumnHeader.Width = 180
        '
        'FileColumnHeader
        '
        Me.FileColumnHeader.Width = 340
        '
        'btnUseSelected
        '
        Me.btnUseSelected.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUseSelected.Location = New System.Drawing.Point(176, 262)
        Me.btnUseSelected.Name = "btnUseSelected"
        Me.btnUseSelected.Size = New System.Drawing.Size(120, 26)
        Me.btnUseSelected.TabIndex = 1
        '
        'btnUseBasic
        '
        Me.btnUseBasic.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUseBasic.Location = New System.Drawing.Point(302, 262)
        Me.btnUseBasic.Name = "btnUseBasic"
        Me.btnUseBasic.Size = New System.Drawing.Size(120, 26)
        Me.btnUseBasic.TabIndex = 2
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(428, 262)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(120, 26)
        Me.btnCancel.TabIndex = 3
        '
        'frmEstimateSelect
        '
        Me.AcceptButton = Me.btnUseSelected
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(560, 300)
        Me.Controls.Add(Me.lblPrompt)
        Me.Controls.Add(Me.lwMasters)
        Me.Controls.Add(Me.btnUseSelected)
        Me.Controls.Add(Me.btnUseBasic)
        Me.Controls.Add(Me.btnCancel)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEstimateSelect"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblPrompt As System.Windows.Forms.Label
    Friend WithEvents lwMasters As System.Windows.Forms.ListView
    Friend WithEvents NameColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents FileColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnUseSelected As System.Windows.Forms.Button
    Friend WithEvents btnUseBasic As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

End Class
