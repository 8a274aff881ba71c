<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectDatabaseCollation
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
        Me.rbServerCollation = New System.Windows.Forms.RadioButton()
        Me.rbSelectedCollation = New System.Windows.Forms.RadioButton()
        Me.lwCollations = New System.Windows.Forms.ListView()
        Me.NameColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.DescriptionColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'rbServerCollation
        '
        Me.rbServerCollation.Location = New System.Drawing.Point(12, 10)
        Me.rbServerCollation.Name = "rbServerCollation"
        Me.rbServerCollation.Size = New System.Drawing.Size(536, 22)
        Me.rbServerCollation.TabIndex = 0
        '
        'rbSelectedCollation
        '
        Me.rbSelectedCollation.Location = New System.Drawing.Point(12, 36)
        Me.rbSelectedCollation.Name = "rbSelectedCollation"
        Me.rbSelectedCollation.Size = New System.Drawing.Size(536, 22)
        Me.rbSelectedCollation.TabIndex = 1
        '
        'lwCollations
        '
        Me.lwCollations.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.NameColumnHeader, Me.DescriptionColumnHeader})
        Me.lwCollations.FullRowSelect = True
        Me.lwCollations.HideSelection = False
        Me.lwCollations.Location = New System.Drawing.Point(30, 62)
        Me.lwCollations.MultiSelect = False
        Me.lwCollations.Name = "lwCollations"
        Me.lwCollations.Size = New System.Drawing.Size(518, 260)
        Me.lwCollations.TabIndex = 2
        Me.lwCollations.View = System.Windows.Forms.View.Details
        '
        'NameColumnHeader
        '
        Me.NameColumnHeader.Width = 200
        '
        'DescriptionColumnHeader
        '
        Me.DescriptionColumnHeader.Width = 300
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(392, 332)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 26)
        Me.btnOK.TabIndex = 3
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(473, 332)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 26)
        Me.btnCancel.TabIndex = 4
        '
        'SelectDatabaseCollation
        '
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(560, 370)
        Me.Controls.Add(Me.rbServerCollation)
        Me.Controls.Add(Me.rbSelectedCollation)
        Me.Controls.Add(Me.lwCollations)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SelectDatabaseCollation"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents rbServerCollation As System.Windows.Forms.RadioButton
    Friend WithEvents rbSelectedCollation As System.Windows.Forms.RadioButton
    Friend WithEvents lwCollations As System.Windows.Forms.ListView
    Friend WithEvents NameColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents DescriptionColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

End Class
