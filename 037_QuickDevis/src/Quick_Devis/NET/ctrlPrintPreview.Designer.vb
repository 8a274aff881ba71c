Namespace Quick_Devis.NET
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
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnPageSetup = New System.Windows.Forms.Button()
        Me.btnPrintCurrent = New System.Windows.Forms.Button()
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.ZoomButton = New System.Windows.Forms.Button()
        Me.lblPages = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown()
        Me.PanelPreview = New System.Windows.Forms.Panel()
        Me.PrintPreviewControl = New Quick_Devis.NET.CoolPrintPreviewControl()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.PanelControl.SuspendLayout()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelPreview.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelControl
        '
        Me.PanelControl.Controls.Add(Me.btnClose)
        Me.PanelControl.Controls.Add(Me.btnPageSetup)
        Me.PanelControl.Controls.Add(Me.btnPrintCurrent)
        Me.PanelControl.Controls.Add(Me.btnPrint)
        Me.PanelControl.Controls.Add(Me.ZoomButton)
        Me.PanelControl.Controls.Add(Me.lblPages)
        Me.PanelControl.Controls.Add(Me.Label2)
        Me.PanelControl.Controls.Add(Me.Label1)
        Me.PanelControl.Controls.Add(Me.NumericUpDown1)
        resources.ApplyResources(Me.PanelControl, "PanelControl")
        Me.PanelControl.Name = "PanelControl"
        '
        'btnClose
        '
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.Name = "btnClose"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnPageSetup
        '
        resources.ApplyResources(Me.btnPageSetup, "btnPageSetup")
        Me.btnPageSetup.Name = "btnPageSetup"
        Me.btnPageSetup.UseVisualStyleBackColor = True
        '
        'btnPrintCurrent
        '
        resources.ApplyResources(Me.btnPrintCurrent, "btnPrintCurrent")
        Me.btnPrintCurrent.Name = "btnPrintCurrent"
        Me.btnPrintCurrent.UseVisualStyleBackColor = True
        '
        'btnPrint
        '
        resources.ApplyResources(Me.btnPrint, "btnPrint")
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.UseVisualStyleBackColor = True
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
        Me.NumericUpDown1.InterceptArrowKeys = False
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
        Me.PrintPreviewControl.ZoomMode = ZoomMode.FullPage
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
    Private WithEvents PrintPreviewControl As NET.CoolPrintPreviewControl
    Friend WithEvents ZoomButton As System.Windows.Forms.Button
    Friend WithEvents Button1 As Button
    Friend WithEvents lblPages As Label
    Friend WithEvents btnClose As Button
    Friend WithEvents btnPageSetup As Button
    Friend WithEvents btnPrintCurrent As Button
    Friend WithEvents btnPrint As Button
End Class
End Namespace
