<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmHyperlink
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmHyperlink))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LblScreenTip = New System.Windows.Forms.Label()
        Me.TxtScreenTip = New System.Windows.Forms.TextBox()
        Me.LblTextToDisplay = New System.Windows.Forms.Label()
        Me.TxtTextToDisplay = New System.Windows.Forms.TextBox()
        Me.LblEmailSubject = New System.Windows.Forms.Label()
        Me.TxtEmailSubject = New System.Windows.Forms.TextBox()
        Me.LblAddress = New System.Windows.Forms.Label()
        Me.LblChose = New System.Windows.Forms.Label()
        Me.cmbLinkType = New Elegant.Ui.ComboBox()
        Me.TxtAddress = New System.Windows.Forms.TextBox()
        Me.LblEndVersion = New System.Windows.Forms.Label()
        Me.LblClose = New System.Windows.Forms.Label()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.LblScreenTip)
        Me.Panel1.Controls.Add(Me.TxtScreenTip)
        Me.Panel1.Controls.Add(Me.LblTextToDisplay)
        Me.Panel1.Controls.Add(Me.TxtTextToDisplay)
        Me.Panel1.Controls.Add(Me.LblEmailSubject)
        Me.Panel1.Controls.Add(Me.TxtEmailSubject)
        Me.Panel1.Controls.Add(Me.LblAddress)
        Me.Panel1.Controls.Add(Me.LblChose)
        Me.Panel1.Controls.Add(Me.cmbLinkType)
        Me.Panel1.Controls.Add(Me.TxtAddress)
        Me.Panel1.Controls.Add(Me.LblEndVersion)
        Me.Panel1.Controls.Add(Me.LblClose)
        Me.Panel1.Controls.Add(Me.ShapeContainer1)
        Me.Panel1.Name = "Panel1"
        '
        'LblScreenTip
        '
        Me.LblScreenTip.ForeColor = System.Drawing.SystemColors.WindowText
        resources.ApplyResources(Me.LblScreenTip, "LblScreenTip")
        Me.LblScreenTip.MaximumSize = New System.Drawing.Size(91, 28)
        Me.LblScreenTip.Name = "LblScreenTip"
        '
        'TxtScreenTip
        '
        resources.ApplyResources(Me.TxtScreenTip, "TxtScreenTip")
        Me.TxtScreenTip.Name = "TxtScreenTip"
        '
        'LblTextToDisplay
        '
        Me.LblTextToDisplay.ForeColor = System.Drawing.SystemColors.WindowText
        resources.ApplyResources(Me.LblTextToDisplay, "LblTextToDisplay")
        Me.LblTextToDisplay.MaximumSize = New System.Drawing.Size(91, 28)
        Me.LblTextToDisplay.Name = "LblTextToDisplay"
        '
        'TxtTextToDisplay
        '
        resources.ApplyResources(Me.TxtTextToDisplay, "TxtTextToDisplay")
        Me.TxtTextToDisplay.Name = "TxtTextToDisplay"
        '
        'LblEmailSubject
        '
        Me.LblEmailSubject.ForeColor = System.Drawing.SystemColors.WindowText
        resources.ApplyResources(Me.LblEmailSubject, "LblEmailSubject")
        Me.LblEmailSubject.MaximumSize = New System.Drawing.Size(91, 28)
        Me.LblEmailSubject.Name = "LblEmailSubject"
        '
        'TxtEmailSubject
        '
        resources.ApplyResources(Me.TxtEmailSubject, "TxtEmailSubject")
        Me.TxtEmailSubject.Name = "TxtEmailSubject"
        '
        'LblAddress
        '
        Me.LblAddress.ForeColor = System.Drawing.SystemColors.WindowText
        resources.ApplyResources(Me.LblAddress, "LblAddress")
        Me.LblAddress.MaximumSize = New System.Drawing.Size(91, 28)
        Me.LblAddress.Name = "LblAddress"
        '
        'LblChose
        '
        resources.ApplyResources(Me.LblChose, "LblChose")
        Me.LblChose.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblChose.Name = "LblChose"
        '
        'cmbLinkType
        '
        Me.cmbLinkType.BannerTextColor = System.Drawing.SystemColors.WindowText
        Me.cmbLinkType.Editable = False
        Me.cmbLinkType.FormattingEnabled = False
        Me.cmbLinkType.Id = "15bb8ff7-9419-4cc2-8065-b6e4ba2bb4eb"
        Me.cmbLinkType.Items.AddRange(New Object() {"None", "Web Address", "Email Address", "Existing File", "Place in This Workbook"})
        resources.ApplyResources(Me.cmbLinkType, "cmbLinkType")
        Me.cmbLinkType.Name = "cmbLinkType"
        Me.cmbLinkType.TextEditorWidth = 291
        Me.cmbLinkType.UseVisualThemeForBackground = False
        Me.cmbLinkType.UseVisualThemeForForeground = False
        '
        'TxtAddress
        '
        resources.ApplyResources(Me.TxtAddress, "TxtAddress")
        Me.TxtAddress.Name = "TxtAddress"
        '
        'LblEndVersion
        '
        resources.ApplyResources(Me.LblEndVersion, "LblEndVersion")
        Me.LblEndVersion.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LblEndVersion.Name = "LblEndVersion"
        '
        'LblClose
        '
        resources.ApplyResources(Me.LblClose, "LblClose")
        Me.LblClose.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblClose.Name = "LblClose"
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape2, Me.LineShape1})
        Me.ShapeContainer1.TabStop = False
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
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'FrmHyperlink
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmHyperlink"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As Panel
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnOK As Button
    Friend WithEvents LblClose As Label
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LblEndVersion As Label
    Friend WithEvents TxtAddress As TextBox
    Friend WithEvents cmbLinkType As Elegant.Ui.ComboBox
    Friend WithEvents LblScreenTip As Label
    Friend WithEvents TxtScreenTip As TextBox
    Friend WithEvents LblTextToDisplay As Label
    Friend WithEvents TxtTextToDisplay As TextBox
    Friend WithEvents LblEmailSubject As Label
    Friend WithEvents TxtEmailSubject As TextBox
    Friend WithEvents LblAddress As Label
    Friend WithEvents LblChose As Label
    Friend WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
End Class
