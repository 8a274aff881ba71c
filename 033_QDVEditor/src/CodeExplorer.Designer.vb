<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CodeExplorer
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CodeExplorer))
        Me.tvSyntax = New System.Windows.Forms.TreeView()
        Me.imageList = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'tvSyntax
        '
        Me.tvSyntax.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvSyntax.ImageIndex = 0
        Me.tvSyntax.ImageList = Me.imageList
        Me.tvSyntax.Location = New System.Drawing.Point(0, 0)
        Me.tvSyntax.Name = "tvSyntax"
        Me.tvSyntax.SelectedImageIndex = 0
        Me.tvSyntax.Size = New System.Drawing.Size(203, 302)
        Me.tvSyntax.TabIndex = 3
        '
        'imageList
        '
        Me.imageList.ImageStream = CType(resources.GetObject("imageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imageList.TransparentColor = System.Drawing.Color.Transparent
        Me.imageList.Images.SetKeyName(0, "")
        Me.imageList.Images.SetKeyName(1, "")
        Me.imageList.Images.SetKeyName(2, "")
        Me.imageList.Images.SetKeyName(3, "")
        Me.imageList.Images.SetKeyName(4, "")
        Me.imageList.Images.SetKeyName(5, "")
        Me.imageList.Images.SetKeyName(6, "")
        Me.imageList.Images.SetKeyName(7, "")
        Me.imageList.Images.SetKeyName(8, "")
        Me.imageList.Images.SetKeyName(9, "")
        Me.imageList.Images.SetKeyName(10, "")
        Me.imageList.Images.SetKeyName(11, "")
        Me.imageList.Images.SetKeyName(12, "")
        Me.imageList.Images.SetKeyName(13, "")
        Me.imageList.Images.SetKeyName(14, "")
        Me.imageList.Images.SetKeyName(15, "")
        Me.imageList.Images.SetKeyName(16, "")
        Me.imageList.Images.SetKeyName(17, "")
        Me.imageList.Images.SetKeyName(18, "")
        Me.imageList.Images.SetKeyName(19, "")
        Me.imageList.Images.SetKeyName(20, "")
        Me.imageList.Images.SetKeyName(21, "")
        Me.imageList.Images.SetKeyName(22, "")
        Me.imageList.Images.SetKeyName(23, "")
        Me.imageList.Images.SetKeyName(24, "")
        Me.imageList.Images.SetKeyName(25, "")
        Me.imageList.Images.SetKeyName(26, "")
        Me.imageList.Images.SetKeyName(27, "")
        Me.imageList.Images.SetKeyName(28, "")
        Me.imageList.Images.SetKeyName(29, "")
        Me.imageList.Images.SetKeyName(30, "")
        Me.imageList.Images.SetKeyName(31, "")
        Me.imageList.Images.SetKeyName(32, "")
        Me.imageList.Images.SetKeyName(33, "")
        Me.imageList.Images.SetKeyName(34, "")
        Me.imageList.Images.SetKeyName(35, "")
        Me.imageList.Images.SetKeyName(36, "")
        Me.imageList.Images.SetKeyName(37, "")
        Me.imageList.Images.SetKeyName(38, "")
        Me.imageList.Images.SetKeyName(39, "")
        Me.imageList.Images.SetKeyName(40, "")
        Me.imageList.Images.SetKeyName(41, "")
        Me.imageList.Images.SetKeyName(42, "")
        Me.imageList.Images.SetKeyName(43, "")
        Me.imageList.Images.SetKeyName(44, "")
        Me.imageList.Images.SetKeyName(45, "")
        Me.imageList.Images.SetKeyName(46, "")
        Me.imageList.Images.SetKeyName(47, "")
        Me.imageList.Images.SetKeyName(48, "")
        Me.imageList.Images.SetKeyName(49, "")
        Me.imageList.Images.SetKeyName(50, "")
        Me.imageList.Images.SetKeyName(51, "")
        Me.imageList.Images.SetKeyName(52, "")
        Me.imageList.Images.SetKeyName(53, "")
        Me.imageList.Images.SetKeyName(54, "")
        Me.imageList.Images.SetKeyName(55, "")
        Me.imageList.Images.SetKeyName(56, "")
        Me.imageList.Images.SetKeyName(57, "")
        Me.imageList.Images.SetKeyName(58, "")
        Me.imageList.Images.SetKeyName(59, "")
        Me.imageList.Images.SetKeyName(60, "")
        Me.imageList.Images.SetKeyName(61, "")
        Me.imageList.Images.SetKeyName(62, "")
        Me.imageList.Images.SetKeyName(63, "")
        Me.imageList.Images.SetKeyName(64, "")
        Me.imageList.Images.SetKeyName(65, "")
        '
        'CodeExplorer
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.tvSyntax)
        Me.Name = "CodeExplorer"
        Me.Size = New System.Drawing.Size(203, 302)
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents tvSyntax As TreeView
    Friend WithEvents imageList As ImageList
End Class
