Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBoQCondensedCol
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBoQCondensedCol))
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LneShowName = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LneUnique = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.txtColumnID = New System.Windows.Forms.TextBox()
        Me.LblUniqueIdentifier = New System.Windows.Forms.Label()
        Me.btnInfo = New Elegant.Ui.Button()
        Me.txtShownName = New System.Windows.Forms.TextBox()
        Me.lblShownName = New System.Windows.Forms.Label()
        Me.LblInfoName = New System.Windows.Forms.Label()
        Me.BtnDefaultName = New System.Windows.Forms.Button()
        Me.txtNumberID = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblText = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.chkHideInEstimate = New System.Windows.Forms.CheckBox()
        Me.chkHideInProgress = New System.Windows.Forms.CheckBox()
        Me.txtComment = New System.Windows.Forms.TextBox()
        Me.lblComment = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.BackColor = System.Drawing.SystemColors.Control
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape1, Me.LneShowName, Me.LneUnique})
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Name = "LineShape1"
        '
        'LneShowName
        '
        resources.ApplyResources(Me.LneShowName, "LneShowName")
        Me.LneShowName.Name = "LneShowName"
        '
        'LneUnique
        '
        Me.LneUnique.AccessibleRole = System.Windows.Forms.AccessibleRole.Default
        resources.ApplyResources(Me.LneUnique, "LneUnique")
        Me.LneUnique.Name = "LneUnique"
        '
        'txtColumnID
        '
        Me.txtColumnID.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.txtColumnID, "txtColumnID")
        Me.txtColumnID.Name = "txtColumnID"
        '
        'LblUniqueIdentifier
        '
        resources.ApplyResources(Me.LblUniqueIdentifier, "LblUniqueIdentifier")
        Me.LblUniqueIdentifier.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblUniqueIdentifier.Name = "LblUniqueIdentifier"
        '
        'btnInfo
        '
        Me.btnInfo.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfo.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.btnInfo.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo.Id = "4070b6e0-6587-45c1-851a-8291f55ca166"
        resources.ApplyResources(Me.btnInfo, "btnInfo")
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.ScreenTip.Caption = resources.GetString("btnInfo.ScreenTip.Caption")
        Me.btnInfo.ScreenTip.Image = My.Resources.Resources.info
        Me.btnInfo.ScreenTip.Text = resources.GetString("btnInfo.ScreenTip.Text")
        Me.btnInfo.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo.UseVisualThemeForForeground = False
        '
        'txtShownName
        '
        Me.txtShownName.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.txtShownName, "txtShownName")
        Me.txtShownName.Name = "txtShownName"
        '
        'lblShownName
        '
        resources.ApplyResources(Me.lblShownName, "lblShownName")
        Me.lblShownName.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblShownName.Name = "lblShownName"
        '
        'LblInfoName
        '
        Me.LblInfoName.BackColor = System.Drawing.SystemColors.Info
        Me.LblInfoName.ForeColor = System.Drawing.SystemColors.InfoText
        resources.ApplyResources(Me.LblInfoName, "LblInfoName")
        Me.LblInfoName.Name = "LblInfoName"
        '
        'BtnDefaultName
        '
        resources.ApplyResources(Me.BtnDefaultName, "BtnDefaultName")
        Me.BtnDefaultName.Name = "BtnDefaultName"
        Me.BtnDefaultName.UseVisualStyleBackColor = True
        '
        'txtNumberID
        '
        Me.txtNumberID.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.txtNumberID, "txtNumberID")
        Me.txtNumberID.Name = "txtNumberID"
        Me.txtNumberID.ReadOnly = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Name = "Label1"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Name = "Label3"
        '
        'lblText
        '
        resources.ApplyResources(Me.lblText, "lblText")
        Me.lblText.BackColor = System.Drawing.SystemColors.Info
        Me.lblText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblText.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.lblText.Name = "lblText"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label2.Name = "Label2"
        '
        'chkHideInEstimate
        '
        resources.ApplyResources(Me.chkHideInEstimate, "chkHideInEstimate")
        Me.chkHideInEstimate.Name = "chkHideInEstimate"
        Me.chkHideInEstimate.UseVisualStyleBackColor = True
        '
        'chkHideInProgress
        '
        resources.ApplyResources(Me.chkHideInProgress, "chkHideInProgress")
        Me.chkHideInProgress.Name = "chkHideInProgress"
        Me.chkHideInProgress.UseVisualStyleBackColor = True
        '
        'txtComment
        '
        Me.txtComment.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.txtComment, "txtComment")
        Me.txtComment.Name = "txtComment"
        '
        'lblComment
        '
        resources.ApplyResources(Me.lblComment, "lblComment")
        Me.lblComment.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblComment.Name = "lblComment"
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.lblComment)
        Me.Panel1.Controls.Add(Me.txtComment)
        Me.Panel1.Controls.Add(Me.chkHideInProgress)
        Me.Panel1.Controls.Add(Me.chkHideInEstimate)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.lblText)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.txtNumberID)
        Me.Panel1.Controls.Add(Me.BtnDefaultName)
        Me.Panel1.Controls.Add(Me.LblInfoName)
        Me.Panel1.Controls.Add(Me.lblShownName)
        Me.Panel1.Controls.Add(Me.txtShownName)
        Me.Panel1.Controls.Add(Me.btnInfo)
        Me.Panel1.Controls.Add(Me.LblUniqueIdentifier)
        Me.Panel1.Controls.Add(Me.txtColumnID)
        Me.Panel1.Controls.Add(Me.ShapeContainer1)
        Me.Panel1.Name = "Panel1"
        '
        'frmBoQCondensedCol
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBoQCondensedCol"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents LneShowName As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents LneUnique As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents txtColumnID As System.Windows.Forms.TextBox
    Friend WithEvents LblUniqueIdentifier As System.Windows.Forms.Label
    Friend WithEvents btnInfo As Elegant.Ui.Button
    Friend WithEvents txtShownName As System.Windows.Forms.TextBox
    Friend WithEvents lblShownName As System.Windows.Forms.Label
    Friend WithEvents LblInfoName As System.Windows.Forms.Label
    Friend WithEvents BtnDefaultName As System.Windows.Forms.Button
    Friend WithEvents txtNumberID As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblText As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents chkHideInEstimate As System.Windows.Forms.CheckBox
    Friend WithEvents chkHideInProgress As System.Windows.Forms.CheckBox
    Friend WithEvents txtComment As System.Windows.Forms.TextBox
    Friend WithEvents lblComment As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
End Class
End Namespace
