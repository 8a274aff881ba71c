<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCopyPrompting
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCopyPrompting))
        Me.lblReference = New System.Windows.Forms.Label()
        Me.txtReference = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnOverwrite = New System.Windows.Forms.Button()
        Me.btnSkip = New System.Windows.Forms.Button()
        Me.btnCreateNew = New System.Windows.Forms.Button()
        Me.btnOverwriteAllways = New System.Windows.Forms.Button()
        Me.btnSkipAllways = New System.Windows.Forms.Button()
        Me.btnCreateNewAlways = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblReference
        '
        resources.ApplyResources(Me.lblReference, "lblReference")
        Me.lblReference.Name = "lblReference"
        '
        'txtReference
        '
        resources.ApplyResources(Me.txtReference, "txtReference")
        Me.txtReference.Name = "txtReference"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'btnOverwrite
        '
        resources.ApplyResources(Me.btnOverwrite, "btnOverwrite")
        Me.btnOverwrite.Name = "btnOverwrite"
        Me.btnOverwrite.UseVisualStyleBackColor = True
        '
        'btnSkip
        '
        resources.ApplyResources(Me.btnSkip, "btnSkip")
        Me.btnSkip.Name = "btnSkip"
        Me.btnSkip.UseVisualStyleBackColor = True
        '
        'btnCreateNew
        '
        resources.ApplyResources(Me.btnCreateNew, "btnCreateNew")
        Me.btnCreateNew.Name = "btnCreateNew"
        Me.btnCreateNew.UseVisualStyleBackColor = True
        '
        'btnOverwriteAllways
        '
        resources.ApplyResources(Me.btnOverwriteAllways, "btnOverwriteAllways")
        Me.btnOverwriteAllways.Name = "btnOverwriteAllways"
        Me.btnOverwriteAllways.UseVisualStyleBackColor = True
        '
        'btnSkipAllways
        '
        resources.ApplyResources(Me.btnSkipAllways, "btnSkipAllways")
        Me.btnSkipAllways.Name = "btnSkipAllways"
        Me.btnSkipAllways.UseVisualStyleBackColor = True
        '
        'btnCreateNewAlways
        '
        resources.ApplyResources(Me.btnCreateNewAlways, "btnCreateNewAlways")
        Me.btnCreateNewAlways.Name = "btnCreateNewAlways"
        Me.btnCreateNewAlways.UseVisualStyleBackColor = True
        '
        'frmCopyPrompting
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.btnCreateNew)
        Me.Controls.Add(Me.btnSkip)
        Me.Controls.Add(Me.btnCreateNewAlways)
        Me.Controls.Add(Me.btnSkipAllways)
        Me.Controls.Add(Me.btnOverwriteAllways)
        Me.Controls.Add(Me.btnOverwrite)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtReference)
        Me.Controls.Add(Me.lblReference)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCopyPrompting"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblReference As System.Windows.Forms.Label
    Friend WithEvents txtReference As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnOverwrite As System.Windows.Forms.Button
    Friend WithEvents btnSkip As System.Windows.Forms.Button
    Friend WithEvents btnCreateNew As System.Windows.Forms.Button
    Friend WithEvents btnOverwriteAllways As System.Windows.Forms.Button
    Friend WithEvents btnSkipAllways As System.Windows.Forms.Button
    Friend WithEvents btnCreateNewAlways As System.Windows.Forms.Button
End Class
