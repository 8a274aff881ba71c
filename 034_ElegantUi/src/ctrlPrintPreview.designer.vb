<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctrlPrintPreview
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctrlPrintPreview))
        Me.PanelControl = New System.Windows.Forms.Panel()
        Me.btnPreview = New System.Windows.Forms.Button()
        Me.chkOnDemand = New System.Windows.Forms.CheckBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.ZoomButton = New System.Windows.Forms.Button()
        Me.lblPages = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown()
        Me.PanelPreview = New System.Windows.Forms.Panel()
        Me.PrintPreviewControl = New Elegant.Ui.CoolPrintPreviewControl()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.PanelControl.SuspendLayout()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelPreview.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelControl
        '
        Me.PanelControl.Controls.Add(Me.btnPreview)
        Me.PanelControl.Controls.Add(Me.chkOnDemand)
        Me.PanelControl.Controls.Add(Me.btnCancel)
        Me.PanelControl.Controls.Add(Me.ZoomButton)
        Me.PanelControl.Controls.Add(Me.lblPages)
        Me.PanelControl.Controls.Add(Me.Label2)
        Me.PanelControl.Controls.Add(Me.Label1)
        Me.PanelControl.Controls.Add(Me.NumericUpDown1)
        resources.ApplyResources(Me.PanelControl, "PanelControl")
        Me.PanelControl.Name = "PanelControl"
        '
        'btnPreview
        '
        resources.ApplyResources(Me.btnPreview, "btnPreview")
        Me.btnPreview.Name = "btnPreview"
        Me.btnPreview.UseVisualStyleBackColor = True
        '
        'chkOnDemand
        '
        resources.ApplyResources(Me.chkOnDemand, "chkOnDemand")
        Me.chkOnDemand.Name = "chkOnDemand"
        Me.chkOnDemand.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'ZoomButton
        '
        resources.ApplyResources(Me.ZoomButton, "ZoomButton")
        Me.ZoomButton.Name = "ZoomButton"
        Me.ZoomButton.UseVisualStyleBackColor = True
        '
        'lblPages
        '
        resources.ApplyResources(Me.lblPages, "lblPages")
        Me.lblPages.Name = "lblPages"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'NumericUpDown1
        '
        resources.ApplyResources(Me.NumericUpDown1, "NumericUpDown1")
        Me.NumericUpDown1.Name = "NumericUpDown1"
        '
        'PanelPreview
        '
        Me.PanelPreview.BackColor = System.Drawing.SystemColors.Control
        Me.PanelPreview.Controls.Add(Me.PrintPreviewControl)
        resources.ApplyResources(Me.PanelPreview, "PanelPreview")
        Me.PanelPreview.Name = "PanelPreview"
        '
        'PrintPreviewControl
        '
        resources.ApplyResources(Me.PrintPreviewControl, "PrintPreviewControl")
        Me.PrintPreviewControl.Document = Nothing
        Me.PrintPreviewControl.Name = "PrintPreviewControl"
        Me.PrintPreviewControl.ZoomMode = Elegant.Ui.ZoomMode.FullPage
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ctrlPrintPreview
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.PanelPreview)
        Me.Controls.Add(Me.PanelControl)
        Me.Name = "ctrlPrintPreview"
        resources.ApplyResources(Me, "$this")
        Me.PanelControl.ResumeLayout(False)
        Me.PanelControl.PerformLayout()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelPreview.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelControl As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents PanelPreview As System.Windows.Forms.Panel
    Friend WithEvents PrintPreviewControl As Elegant.Ui.CoolPrintPreviewControl
    Friend WithEvents ZoomButton As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents lblPages As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnPreview As System.Windows.Forms.Button
    Friend WithEvents chkOnDemand As System.Windows.Forms.CheckBox
End Class
