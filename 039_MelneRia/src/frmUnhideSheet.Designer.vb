<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUnhideSheet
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUnhideSheet))
        Me.formFrameSkinner = New Elegant.Ui.FormFrameSkinner()
        Me.Panel1 = New Elegant.Ui.Panel()
        Me.btnCancel = New Elegant.Ui.Button()
        Me.btnOK = New Elegant.Ui.Button()
        Me.lblUnhideSheet = New Elegant.Ui.Label()
        Me.lstSheets = New System.Windows.Forms.ListBox()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'formFrameSkinner
        '
        Me.formFrameSkinner.Form = Me
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.btnOK)
        Me.Panel1.Controls.Add(Me.lblUnhideSheet)
        Me.Panel1.Controls.Add(Me.lstSheets)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Id = "ec6fc67d-4396-4d39-87b9-4ad2452fe88b"
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        '
        'btnOK
        '
        Me.btnOK.Id = "417adf91-1c62-4229-b564-9e436d7c20f8"
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        '
        'lblUnhideSheet
        '
        resources.ApplyResources(Me.lblUnhideSheet, "lblUnhideSheet")
        Me.lblUnhideSheet.Name = "lblUnhideSheet"
        '
        'lstSheets
        '
        Me.lstSheets.FormattingEnabled = True
        resources.ApplyResources(Me.lstSheets, "lstSheets")
        Me.lstSheets.Name = "lstSheets"
        '
        'frmUnhideSheet
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnCancel
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUnhideSheet"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents formFrameSkinner As Elegant.Ui.FormFrameSkinner
    Friend WithEvents Panel1 As Elegant.Ui.Panel
    Friend WithEvents lstSheets As ListBox
    Friend WithEvents lblUnhideSheet As Elegant.Ui.Label
    Friend WithEvents btnCancel As Elegant.Ui.Button
    Friend WithEvents btnOK As Elegant.Ui.Button
End Class
