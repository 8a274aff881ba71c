Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPageSettings
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPageSettings))
        Me.gbMargins = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtRightMargin = New System.Windows.Forms.TextBox()
        Me.txtLeftMargin = New System.Windows.Forms.TextBox()
        Me.txtBottomMargin = New System.Windows.Forms.TextBox()
        Me.txtTopMargin = New System.Windows.Forms.TextBox()
        Me.gbAlignOrient = New System.Windows.Forms.GroupBox()
        Me.rbOrientLandscape = New System.Windows.Forms.RadioButton()
        Me.rbOrientPortrait = New System.Windows.Forms.RadioButton()
        Me.chkCenterVer = New System.Windows.Forms.CheckBox()
        Me.chkCenterHor = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.gbPrinters = New System.Windows.Forms.GroupBox()
        Me.btnPrinterSettings = New System.Windows.Forms.Button()
        Me.lstPrinters = New System.Windows.Forms.ListBox()
        Me.gbPapers = New System.Windows.Forms.GroupBox()
        Me.lstPapers = New System.Windows.Forms.ListBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.gbBWorColor = New System.Windows.Forms.GroupBox()
        Me.chkPrintBW = New System.Windows.Forms.CheckBox()
        Me.gbHeader = New System.Windows.Forms.GroupBox()
        Me.btnHeaders = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtHeaderMargin = New System.Windows.Forms.TextBox()
        Me.gbFooter = New System.Windows.Forms.GroupBox()
        Me.btnFooters = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtFooterMargin = New System.Windows.Forms.TextBox()
        Me.gbMargins.SuspendLayout()
        Me.gbAlignOrient.SuspendLayout()
        Me.gbPrinters.SuspendLayout()
        Me.gbPapers.SuspendLayout()
        Me.gbBWorColor.SuspendLayout()
        Me.gbHeader.SuspendLayout()
        Me.gbFooter.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbMargins
        '
        Me.gbMargins.Controls.Add(Me.Label4)
        Me.gbMargins.Controls.Add(Me.Label3)
        Me.gbMargins.Controls.Add(Me.Label2)
        Me.gbMargins.Controls.Add(Me.Label1)
        Me.gbMargins.Controls.Add(Me.txtRightMargin)
        Me.gbMargins.Controls.Add(Me.txtLeftMargin)
        Me.gbMargins.Controls.Add(Me.txtBottomMargin)
        Me.gbMargins.Controls.Add(Me.txtTopMargin)
        resources.ApplyResources(Me.gbMargins, "gbMargins")
        Me.gbMargins.Name = "gbMargins"
        Me.gbMargins.TabStop = False
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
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
        'txtRightMargin
        '
        resources.ApplyResources(Me.txtRightMargin, "txtRightMargin")
        Me.txtRightMargin.Name = "txtRightMargin"
        '
        'txtLeftMargin
        '
        resources.ApplyResources(Me.txtLeftMargin, "txtLeftMargin")
        Me.txtLeftMargin.Name = "txtLeftMargin"
        '
        'txtBottomMargin
        '
        resources.ApplyResources(Me.txtBottomMargin, "txtBottomMargin")
        Me.txtBottomMargin.Name = "txtBottomMargin"
        '
        'txtTopMargin
        '
        resources.ApplyResources(Me.txtTopMargin, "txtTopMargin")
        Me.txtTopMargin.Name = "txtTopMargin"
        '
        'gbAlignOrient
        '
        Me.gbAlignOrient.Controls.Add(Me.rbOrientLandscape)
        Me.gbAlignOrient.Controls.Add(Me.rbOrientPortrait)
        Me.gbAlignOrient.Controls.Add(Me.chkCenterVer)
        Me.gbAlignOrient.Controls.Add(Me.chkCenterHor)
        Me.gbAlignOrient.Controls.Add(Me.Label6)
        Me.gbAlignOrient.Controls.Add(Me.Label5)
        resources.ApplyResources(Me.gbAlignOrient, "gbAlignOrient")
        Me.gbAlignOrient.Name = "gbAlignOrient"
        Me.gbAlignOrient.TabStop = False
        '
        'rbOrientLandscape
        '
        resources.ApplyResources(Me.rbOrientLandscape, "rbOrientLandscape")
        Me.rbOrientLandscape.Name = "rbOrientLandscape"
        Me.rbOrientLandscape.TabStop = True
        Me.rbOrientLandscape.UseVisualStyleBackColor = True
        '
        'rbOrientPortrait
        '
        resources.ApplyResources(Me.rbOrientPortrait, "rbOrientPortrait")
        Me.rbOrientPortrait.Name = "rbOrientPortrait"
        Me.rbOrientPortrait.TabStop = True
        Me.rbOrientPortrait.UseVisualStyleBackColor = True
        '
        'chkCenterVer
        '
        resources.ApplyResources(Me.chkCenterVer, "chkCenterVer")
        Me.chkCenterVer.Name = "chkCenterVer"
        Me.chkCenterVer.UseVisualStyleBackColor = True
        '
        'chkCenterHor
        '
        resources.ApplyResources(Me.chkCenterHor, "chkCenterHor")
        Me.chkCenterHor.Name = "chkCenterHor"
        Me.chkCenterHor.UseVisualStyleBackColor = True
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'gbPrinters
        '
        Me.gbPrinters.Controls.Add(Me.btnPrinterSettings)
        Me.gbPrinters.Controls.Add(Me.lstPrinters)
        resources.ApplyResources(Me.gbPrinters, "gbPrinters")
        Me.gbPrinters.Name = "gbPrinters"
        Me.gbPrinters.TabStop = False
        '
        'btnPrinterSettings
        '
        resources.ApplyResources(Me.btnPrinterSettings, "btnPrinterSettings")
        Me.btnPrinterSettings.Name = "btnPrinterSettings"
        Me.btnPrinterSettings.UseVisualStyleBackColor = True
        '
        'lstPrinters
        '
        resources.ApplyResources(Me.lstPrinters, "lstPrinters")
        Me.lstPrinters.FormattingEnabled = True
        Me.lstPrinters.Name = "lstPrinters"
        '
        'gbPapers
        '
        Me.gbPapers.Controls.Add(Me.lstPapers)
        resources.ApplyResources(Me.gbPapers, "gbPapers")
        Me.gbPapers.Name = "gbPapers"
        Me.gbPapers.TabStop = False
        '
        'lstPapers
        '
        resources.ApplyResources(Me.lstPapers, "lstPapers")
        Me.lstPapers.FormattingEnabled = True
        Me.lstPapers.Name = "lstPapers"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        resources.ApplyResources(Me.btnOk, "btnOk")
        Me.btnOk.Name = "btnOk"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'gbBWorColor
        '
        Me.gbBWorColor.Controls.Add(Me.chkPrintBW)
        resources.ApplyResources(Me.gbBWorColor, "gbBWorColor")
        Me.gbBWorColor.Name = "gbBWorColor"
        Me.gbBWorColor.TabStop = False
        '
        'chkPrintBW
        '
        resources.ApplyResources(Me.chkPrintBW, "chkPrintBW")
        Me.chkPrintBW.Name = "chkPrintBW"
        Me.chkPrintBW.UseVisualStyleBackColor = True
        '
        'gbHeader
        '
        Me.gbHeader.Controls.Add(Me.btnHeaders)
        Me.gbHeader.Controls.Add(Me.Label7)
        Me.gbHeader.Controls.Add(Me.txtHeaderMargin)
        resources.ApplyResources(Me.gbHeader, "gbHeader")
        Me.gbHeader.Name = "gbHeader"
        Me.gbHeader.TabStop = False
        '
        'btnHeaders
        '
        resources.ApplyResources(Me.btnHeaders, "btnHeaders")
        Me.btnHeaders.Name = "btnHeaders"
        Me.btnHeaders.UseVisualStyleBackColor = True
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'txtHeaderMargin
        '
        resources.ApplyResources(Me.txtHeaderMargin, "txtHeaderMargin")
        Me.txtHeaderMargin.Name = "txtHeaderMargin"
        '
        'gbFooter
        '
        Me.gbFooter.Controls.Add(Me.btnFooters)
        Me.gbFooter.Controls.Add(Me.Label8)
        Me.gbFooter.Controls.Add(Me.txtFooterMargin)
        resources.ApplyResources(Me.gbFooter, "gbFooter")
        Me.gbFooter.Name = "gbFooter"
        Me.gbFooter.TabStop = False
        '
        'btnFooters
        '
        resources.ApplyResources(Me.btnFooters, "btnFooters")
        Me.btnFooters.Name = "btnFooters"
        Me.btnFooters.UseVisualStyleBackColor = True
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'txtFooterMargin
        '
        resources.ApplyResources(Me.txtFooterMargin, "txtFooterMargin")
        Me.txtFooterMargin.Name = "txtFooterMargin"
        '
        'frmPageSettings
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.gbBWorColor)
        Me.Controls.Add(Me.gbFooter)
        Me.Controls.Add(Me.gbHeader)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.gbAlignOrient)
        Me.Controls.Add(Me.gbPapers)
        Me.Controls.Add(Me.gbPrinters)
        Me.Controls.Add(Me.gbMargins)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPageSettings"
        Me.gbMargins.ResumeLayout(False)
        Me.gbMargins.PerformLayout()
        Me.gbAlignOrient.ResumeLayout(False)
        Me.gbAlignOrient.PerformLayout()
        Me.gbPrinters.ResumeLayout(False)
        Me.gbPapers.ResumeLayout(False)
        Me.gbBWorColor.ResumeLayout(False)
        Me.gbBWorColor.PerformLayout()
        Me.gbHeader.ResumeLayout(False)
        Me.gbHeader.PerformLayout()
        Me.gbFooter.ResumeLayout(False)
        Me.gbFooter.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbMargins As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtRightMargin As System.Windows.Forms.TextBox
    Friend WithEvents txtLeftMargin As System.Windows.Forms.TextBox
    Friend WithEvents txtBottomMargin As System.Windows.Forms.TextBox
    Friend WithEvents txtTopMargin As System.Windows.Forms.TextBox
    Friend WithEvents gbAlignOrient As System.Windows.Forms.GroupBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents rbOrientPortrait As System.Windows.Forms.RadioButton
    Friend WithEvents chkCenterVer As System.Windows.Forms.CheckBox
    Friend WithEvents chkCenterHor As System.Windows.Forms.CheckBox
    Friend WithEvents rbOrientLandscape As System.Windows.Forms.RadioButton
    Friend WithEvents gbPrinters As System.Windows.Forms.GroupBox
    Friend WithEvents lstPrinters As System.Windows.Forms.ListBox
    Friend WithEvents gbPapers As System.Windows.Forms.GroupBox
    Friend WithEvents lstPapers As System.Windows.Forms.ListBox
    Friend WithEvents btnPrinterSettings As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents gbBWorColor As System.Windows.Forms.GroupBox
    Friend WithEvents chkPrintBW As System.Windows.Forms.CheckBox
    Friend WithEvents gbHeader As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtHeaderMargin As System.Windows.Forms.TextBox
    Friend WithEvents gbFooter As System.Windows.Forms.GroupBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtFooterMargin As System.Windows.Forms.TextBox
    Friend WithEvents btnHeaders As System.Windows.Forms.Button
    Friend WithEvents btnFooters As System.Windows.Forms.Button
End Class
End Namespace
