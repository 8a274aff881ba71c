Imports QDV_Editor
Namespace Global.QDV_Editor
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CodeElementSelector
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cbMethods = New System.Windows.Forms.ComboBox()
        Me.cbClasses = New System.Windows.Forms.ComboBox()
        Me.imageList = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'cbMethods
        '
        Me.cbMethods.Dock = System.Windows.Forms.DockStyle.Right
        Me.cbMethods.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cbMethods.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbMethods.FormattingEnabled = True
        Me.cbMethods.Location = New System.Drawing.Point(364, 0)
        Me.cbMethods.Name = "cbMethods"
        Me.cbMethods.Size = New System.Drawing.Size(366, 21)
        Me.cbMethods.TabIndex = 3
        '
        'cbClasses
        '
        Me.cbClasses.Dock = System.Windows.Forms.DockStyle.Left
        Me.cbClasses.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cbClasses.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbClasses.FormattingEnabled = True
        Me.cbClasses.Location = New System.Drawing.Point(0, 0)
        Me.cbClasses.Name = "cbClasses"
        Me.cbClasses.Size = New System.Drawing.Size(344, 21)
        Me.cbClasses.TabIndex = 2
        '
        'imageList
        '
        Me.imageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.imageList.ImageSize = New System.Drawing.Size(16, 16)
        Me.imageList.TransparentColor = System.Drawing.Color.Transparent
        '
        'CodeElementSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.cbMethods)
        Me.Controls.Add(Me.cbClasses)
        Me.Name = "CodeElementSelector"
        Me.Size = New System.Drawing.Size(730, 21)
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents cbMethods As System.Windows.Forms.ComboBox
    Private WithEvents cbClasses As System.Windows.Forms.ComboBox
    Private WithEvents imageList As System.Windows.Forms.ImageList
End Class
End Namespace
