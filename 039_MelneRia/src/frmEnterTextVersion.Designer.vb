<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEnterTextVersion
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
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

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEnterTextVersion))
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.LblClose = New System.Windows.Forms.Label()
        Me.TxbEnd = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LblBeginVersion = New System.Windows.Forms.Label()
        Me.LblEndVersion = New System.Windows.Forms.Label()
        Me.LblOpen = New System.Windows.Forms.Label()
        Me.TxbOpen = New System.Windows.Forms.TextBox()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape4 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.txtStoreImage = New System.Windows.Forms.Label()
        Me.LineShape5 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.chkBoq = New System.Windows.Forms.CheckBox()
        Me.chkWordTemplates = New System.Windows.Forms.CheckBox()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'LblClose
        '
        resources.ApplyResources(Me.LblClose, "LblClose")
        Me.LblClose.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblClose.Name = "LblClose"
        '
        'TxbEnd
        '
        resources.ApplyResources(Me.TxbEnd, "TxbEnd")
        Me.TxbEnd.Name = "TxbEnd"
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.chkWordTemplates)
        Me.Panel1.Controls.Add(Me.chkBoq)
        Me.Panel1.Controls.Add(Me.txtStoreImage)
        Me.Panel1.Controls.Add(Me.LblBeginVersion)
        Me.Panel1.Controls.Add(Me.LblEndVersion)
        Me.Panel1.Controls.Add(Me.LblOpen)
        Me.Panel1.Controls.Add(Me.TxbOpen)
        Me.Panel1.Controls.Add(Me.TxbEnd)
        Me.Panel1.Controls.Add(Me.LblClose)
        Me.Panel1.Controls.Add(Me.ShapeContainer1)
        Me.Panel1.Name = "Panel1"
        '
        'LblBeginVersion
        '
        resources.ApplyResources(Me.LblBeginVersion, "LblBeginVersion")
        Me.LblBeginVersion.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LblBeginVersion.Name = "LblBeginVersion"
        '
        'LblEndVersion
        '
        resources.ApplyResources(Me.LblEndVersion, "LblEndVersion")
        Me.LblEndVersion.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LblEndVersion.Name = "LblEndVersion"
        '
        'LblOpen
        '
        resources.ApplyResources(Me.LblOpen, "LblOpen")
        Me.LblOpen.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblOpen.Name = "LblOpen"
        '
        'TxbOpen
        '
        resources.ApplyResources(Me.TxbOpen, "TxbOpen")
        Me.TxbOpen.Name = "TxbOpen"
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape5, Me.LineShape3, Me.LineShape4, Me.LineShape2, Me.LineShape1})
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape3
        '
        resources.ApplyResources(Me.LineShape3, "LineShape3")
        Me.LineShape3.Name = "LineShape3"
        '
        'LineShape4
        '
        resources.ApplyResources(Me.LineShape4, "LineShape4")
        Me.LineShape4.Name = "LineShape4"
        '
        'LineShape2
        '
        resources.ApplyResources(Me.LineShape2, "LineShape2")
        Me.LineShape2.Name = "LineShape2"
        '
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Name = "LineShape1"
        '
        'txtStoreImage
        '
        resources.ApplyResources(Me.txtStoreImage, "txtStoreImage")
        Me.txtStoreImage.ForeColor = System.Drawing.Color.SteelBlue
        Me.txtStoreImage.Name = "txtStoreImage"
        '
        'LineShape5
        '
        resources.ApplyResources(Me.LineShape5, "LineShape5")
        Me.LineShape5.Cursor = System.Windows.Forms.Cursors.Default
        Me.LineShape5.Name = "LineShape2"
        '
        'chkBoq
        '
        resources.ApplyResources(Me.chkBoq, "chkBoq")
        Me.chkBoq.Name = "chkBoq"
        Me.chkBoq.UseVisualStyleBackColor = True
        '
        'chkWordTemplates
        '
        resources.ApplyResources(Me.chkWordTemplates, "chkWordTemplates")
        Me.chkWordTemplates.Name = "chkWordTemplates"
        Me.chkWordTemplates.UseVisualStyleBackColor = True
        '
        'frmEnterTextVersion
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEnterTextVersion"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents LblClose As System.Windows.Forms.Label
    Friend WithEvents TxbEnd As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents TxbOpen As System.Windows.Forms.TextBox
    Friend WithEvents LblEndVersion As System.Windows.Forms.Label
    Friend WithEvents LblOpen As System.Windows.Forms.Label
    Friend WithEvents LblBeginVersion As System.Windows.Forms.Label
    Friend WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineShape4 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineShape3 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents chkBoq As System.Windows.Forms.CheckBox
    Friend WithEvents txtStoreImage As Label
    Friend WithEvents LineShape5 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents chkWordTemplates As CheckBox
End Class
