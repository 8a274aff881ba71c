<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class SaveCurveAs
    Inherits System.Windows.Forms.Form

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
        Me.LabelMnemonic = New System.Windows.Forms.Label()
        Me.TextBoxMnemonic = New System.Windows.Forms.TextBox()
        Me.LabelFullName = New System.Windows.Forms.Label()
        Me.TextBoxFullName = New System.Windows.Forms.TextBox()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LabelMnemonic
        '
        Me.LabelMnemonic.AutoSize = True
        Me.LabelMnemonic.Location = New System.Drawing.Point(12, 9)
        Me.LabelMnemonic.Name = "LabelMnemonic"
        Me.LabelMnemonic.Text = "Mnemonic"
        '
        'TextBoxMnemonic
        '
        Me.TextBoxMnemonic.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TextBoxMnemonic.Location = New System.Drawing.Point(12, 25)
        Me.TextBoxMnemonic.Name = "TextBoxMnemonic"
        Me.TextBoxMnemonic.Size = New System.Drawing.Size(250, 20)
        Me.TextBoxMnemonic.TabIndex = 0
        '
        'LabelFullName
        '
        Me.LabelFullName.AutoSize = True
        Me.LabelFullName.Location = New System.Drawing.Point(12, 52)
        Me.LabelFullName.Name = "LabelFullName"
        Me.LabelFullName.Text = "Name"
        '
        'TextBoxFullName
        '
        Me.TextBoxFullName.Location = New System.Drawing.Point(12, 68)
        Me.TextBoxFullName.Name = "TextBoxFullName"
        Me.TextBoxFullName.Size = New System.Drawing.Size(250, 20)
        Me.TextBoxFullName.TabIndex = 1
        '
        'ButtonOK
        '
        Me.ButtonOK.Location = New System.Drawing.Point(12, 100)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(111, 23)
        Me.ButtonOK.TabIndex = 2
        Me.ButtonOK.Text = "&OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(151, 100)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(111, 23)
        Me.ButtonCancel.TabIndex = 3
        Me.ButtonCancel.Text = "&Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'SaveCurveAs
        '
        Me.AcceptButton = Me.ButtonOK
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(275, 135)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.TextBoxFullName)
        Me.Controls.Add(Me.LabelFullName)
        Me.Controls.Add(Me.TextBoxMnemonic)
        Me.Controls.Add(Me.LabelMnemonic)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "SaveCurveAs"
        Me.Text = "Save the curve as"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LabelMnemonic As System.Windows.Forms.Label
    Friend WithEvents TextBoxMnemonic As System.Windows.Forms.TextBox
    Friend WithEvents LabelFullName As System.Windows.Forms.Label
    Friend WithEvents TextBoxFullName As System.Windows.Forms.TextBox
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
End Class
