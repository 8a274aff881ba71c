<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BorrowToken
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BorrowToken))
    Me.Button1 = New System.Windows.Forms.Button()
    Me.Button2 = New System.Windows.Forms.Button()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.ComboBox1 = New Elegant.Ui.ComboBox()
    Me.Panel1 = New System.Windows.Forms.Panel()
    Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
    Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
    Me.Panel1.SuspendLayout()
    Me.SuspendLayout()
    '
    'Button1
    '
    Me.Button1.DialogResult = System.Windows.Forms.DialogResult.Cancel
    resources.ApplyResources(Me.Button1, "Button1")
    Me.Button1.Name = "Button1"
    Me.Button1.UseVisualStyleBackColor = True
    '
    'Button2
    '
    resources.ApplyResources(Me.Button2, "Button2")
    Me.Button2.Name = "Button2"
    Me.Button2.UseVisualStyleBackColor = True
    '
    'Label1
    '
    resources.ApplyResources(Me.Label1, "Label1")
    Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
    Me.Label1.Name = "Label1"
    '
    'ComboBox1
    '
    Me.ComboBox1.BannerTextColor = System.Drawing.SystemColors.WindowText
    Me.ComboBox1.Editable = False
    Me.ComboBox1.FormattingEnabled = False
    Me.ComboBox1.Id = "948b60bb-a288-4363-8ff2-a29c6e5f978e"
    resources.ApplyResources(Me.ComboBox1, "ComboBox1")
    Me.ComboBox1.Name = "ComboBox1"
    Me.ComboBox1.TextEditorWidth = 211
    Me.ComboBox1.UseVisualThemeForBackground = False
    Me.ComboBox1.UseVisualThemeForForeground = False
    '
    'Panel1
    '
    Me.Panel1.BackColor = System.Drawing.SystemColors.Window
    Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.Panel1.Controls.Add(Me.ComboBox1)
    Me.Panel1.Controls.Add(Me.Label1)
    Me.Panel1.Controls.Add(Me.ShapeContainer1)
    resources.ApplyResources(Me.Panel1, "Panel1")
    Me.Panel1.Name = "Panel1"
    '
    'LineShape1
    '
    resources.ApplyResources(Me.LineShape1, "LineShape1")
    Me.LineShape1.Name = "LineShape1"
    '
    'ShapeContainer1
    '
    resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
    Me.ShapeContainer1.Name = "ShapeContainer1"
    Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape1})
    Me.ShapeContainer1.TabStop = False
    '
    'BorrowToken
    '
    Me.AcceptButton = Me.Button2
    resources.ApplyResources(Me, "$this")
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
    Me.CancelButton = Me.Button1
    Me.Controls.Add(Me.Panel1)
    Me.Controls.Add(Me.Button2)
    Me.Controls.Add(Me.Button1)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "BorrowToken"
    Me.Panel1.ResumeLayout(False)
    Me.Panel1.PerformLayout()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents Button1 As System.Windows.Forms.Button
  Friend WithEvents Button2 As System.Windows.Forms.Button
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents ComboBox1 As Elegant.Ui.ComboBox
  Friend WithEvents Panel1 As System.Windows.Forms.Panel
  Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
  Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
End Class
