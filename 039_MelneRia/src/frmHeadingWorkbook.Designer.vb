<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHeadingWorkbook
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
        Me.tvWBS = New System.Windows.Forms.TreeView()
        Me.lblItem = New System.Windows.Forms.Label()
        Me.wbView = New MelneRia.MyWorkbookView()
        Me.PanelButtons = New System.Windows.Forms.Panel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.PanelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'tvWBS
        '
        Me.tvWBS.Dock = System.Windows.Forms.DockStyle.Left
        Me.tvWBS.HideSelection = False
        Me.tvWBS.Name = "tvWBS"
        Me.tvWBS.Size = New System.Drawing.Size(220, 520)
        Me.tvWBS.TabIndex = 2
        '
        'lblItem
        '
        Me.lblItem.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblItem.Name = "lblItem"
        Me.lblItem.Padding = New System.Windows.Forms.Padding(4)
        Me.lblItem.Size = New System.Drawing.Size(680, 24)
        '
        'wbView
        '
        Me.wbView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wbView.Name = "wbView"
        Me.wbView.TabIndex = 0
        '
        'PanelButtons
        '
        Me.PanelButtons.Controls.Add(Me.btnOK)
        Me.PanelButtons.Controls.Add(Me.btnCancel)
        Me.PanelButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(900, 40)
        Me.PanelButtons.TabIndex = 1
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(732, 7)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 26)
        Me.btnOK.TabIndex = 0
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(813, 7)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 26)
        Me.btnCancel.TabIndex = 1
        '
        'frmHeadingWorkbook
        '
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(900, 560)
        Me.Controls.Add(Me.wbView)
        Me.Controls.Add(Me.lblItem)
        Me.Controls.Add(Me.tvWBS)
        Me.Controls.Add(Me.PanelButtons)
        Me.MinimizeBox = False
        Me.Name = "frmHeadingWorkbook"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.PanelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tvWBS As System.Windows.Forms.TreeView
    Friend WithEvents lblItem As System.Windows.Forms.Label
    Friend WithEvents wbView As MelneRia.MyWorkbookView
    Friend WithEvents PanelButtons As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

End Class
