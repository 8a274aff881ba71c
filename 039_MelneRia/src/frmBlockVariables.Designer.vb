<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBlockVariables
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
        Me.lwVariables = New System.Windows.Forms.ListView()
        Me.NameColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.ValueColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.lblCount = New System.Windows.Forms.Label()
        Me.btnNonEmpty = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lwVariables
        '
        Me.lwVariables.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lwVariables.CheckBoxes = True
        Me.lwVariables.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.NameColumnHeader, Me.ValueColumnHeader})
        Me.lwVariables.FullRowSelect = True
        Me.lwVariables.Location = New System.Drawing.Point(12, 12)
        Me.lwVariables.Name = "lwVariables"
        Me.lwVariables.Size = New System.Drawing.Size(536, 320)
        Me.lwVariables.TabIndex = 0
        Me.lwVariables.View = System.Windows.Forms.View.Details
        '
        'NameColumnHeader
        '
        Me.NameColumnHeader.Width = 220
        '
        'ValueColumnHeader
        '
        Me.ValueColumnHeader.Width = 290
        '
        'lblCount
        '
        Me.lblCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblCount.Location = New System.Drawing.Point(12, 344)
        Me.lblCount.Name = "lblCount"
        Me.lblCount.Size = New System.Drawing.Size(180, 20)
        '
        'btnNonEmpty
        '
        Me.btnNonEmpty.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnNonEmpty.Location = New System.Drawing.Point(198, 340)
        Me.btnNonEmpty.Name = "btnNonEmpty"
        Me.btnNonEmpty.Size = New System.Drawing.Size(188, 26)
        Me.btnNonEmpty.TabIndex = 1
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(392, 340)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 26)
        Me.btnOK.TabIndex = 2
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(473, 340)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 26)
        Me.btnCancel.TabIndex = 3
        '
        'frmBlockVariables
        '
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(560, 378)
        Me.Controls.Add(Me.lwVariables)
        Me.Controls.Add(Me.lblCount)
        Me.Controls.Add(Me.btnNonEmpty)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.MinimizeBox = False
        Me.Name = "frmBlockVariables"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lwVariables As System.Windows.Forms.ListView
    Friend WithEvents NameColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents ValueColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblCount As System.Windows.Forms.Label
    Friend WithEvents btnNonEmpty As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

End Class
