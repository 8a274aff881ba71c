<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class OverwriteTmpFolderDlg
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.btnOverwrite = New System.Windows.Forms.Button()
        Me.btnOpenExisting = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblMessage
        '
        Me.lblMessage.Location = New System.Drawing.Point(12, 12)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(436, 90)
        Me.lblMessage.TabIndex = 0
        '
        'btnOverwrite
        '
        Me.btnOverwrite.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.btnOverwrite.Location = New System.Drawing.Point(130, 112)
        Me.btnOverwrite.Name = "btnOverwrite"
        Me.btnOverwrite.Size = New System.Drawing.Size(100, 25)
        Me.btnOverwrite.TabIndex = 1
        Me.btnOverwrite.Text = "Overwrite"
        '
        'btnOpenExisting
        '
        Me.btnOpenExisting.DialogResult = System.Windows.Forms.DialogResult.No
        Me.btnOpenExisting.Location = New System.Drawing.Point(238, 112)
        Me.btnOpenExisting.Name = "btnOpenExisting"
        Me.btnOpenExisting.Size = New System.Drawing.Size(100, 25)
        Me.btnOpenExisting.TabIndex = 2
        Me.btnOpenExisting.Text = "Open existing"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(346, 112)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(100, 25)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        '
        'OverwriteTmpFolderDlg
        '
        Me.AcceptButton = Me.btnOpenExisting
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(460, 149)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.btnOverwrite)
        Me.Controls.Add(Me.btnOpenExisting)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "OverwriteTmpFolderDlg"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Visual Studio solution"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents btnOverwrite As System.Windows.Forms.Button
    Friend WithEvents btnOpenExisting As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
