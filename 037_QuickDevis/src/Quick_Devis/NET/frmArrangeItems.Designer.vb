Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmArrangeItems
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmArrangeItems))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TreeViewArrange = New System.Windows.Forms.TreeView()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.rbMoveAsChildToTop = New System.Windows.Forms.RadioButton()
        Me.rbMoveAsChildToBottom = New System.Windows.Forms.RadioButton()
        Me.RbMoveAbove = New System.Windows.Forms.RadioButton()
        Me.rbMoveBelow = New System.Windows.Forms.RadioButton()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnAccept = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.TreeViewArrange)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'TreeViewArrange
        '
        resources.ApplyResources(Me.TreeViewArrange, "TreeViewArrange")
        Me.TreeViewArrange.Name = "TreeViewArrange"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rbMoveAsChildToTop)
        Me.GroupBox1.Controls.Add(Me.rbMoveAsChildToBottom)
        Me.GroupBox1.Controls.Add(Me.RbMoveAbove)
        Me.GroupBox1.Controls.Add(Me.rbMoveBelow)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'rbMoveAsChildToTop
        '
        resources.ApplyResources(Me.rbMoveAsChildToTop, "rbMoveAsChildToTop")
        Me.rbMoveAsChildToTop.Name = "rbMoveAsChildToTop"
        Me.rbMoveAsChildToTop.UseVisualStyleBackColor = True
        '
        'rbMoveAsChildToBottom
        '
        resources.ApplyResources(Me.rbMoveAsChildToBottom, "rbMoveAsChildToBottom")
        Me.rbMoveAsChildToBottom.Name = "rbMoveAsChildToBottom"
        Me.rbMoveAsChildToBottom.UseVisualStyleBackColor = True
        '
        'RbMoveAbove
        '
        resources.ApplyResources(Me.RbMoveAbove, "RbMoveAbove")
        Me.RbMoveAbove.Name = "RbMoveAbove"
        Me.RbMoveAbove.UseVisualStyleBackColor = True
        '
        'rbMoveBelow
        '
        resources.ApplyResources(Me.rbMoveBelow, "rbMoveBelow")
        Me.rbMoveBelow.Checked = True
        Me.rbMoveBelow.Name = "rbMoveBelow"
        Me.rbMoveBelow.TabStop = True
        Me.rbMoveBelow.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnAccept
        '
        resources.ApplyResources(Me.btnAccept, "btnAccept")
        Me.btnAccept.Name = "btnAccept"
        Me.btnAccept.UseVisualStyleBackColor = True
        '
        'frmArrangeItems
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnAccept)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmArrangeItems"
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TreeViewArrange As System.Windows.Forms.TreeView
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbMoveAsChildToTop As System.Windows.Forms.RadioButton
    Friend WithEvents rbMoveAsChildToBottom As System.Windows.Forms.RadioButton
    Friend WithEvents RbMoveAbove As System.Windows.Forms.RadioButton
    Friend WithEvents rbMoveBelow As System.Windows.Forms.RadioButton
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnAccept As System.Windows.Forms.Button

End Class
End Namespace
