Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEstimateSettings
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEstimateSettings))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnAppend = New System.Windows.Forms.Button()
        Me.btnRemove = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.chkPromptName = New System.Windows.Forms.CheckBox()
        Me.chkAutoRecord = New System.Windows.Forms.CheckBox()
        Me.rbUsingButton = New System.Windows.Forms.RadioButton()
        Me.rbWhenCalculating = New System.Windows.Forms.RadioButton()
        Me.rbWhenRecording = New System.Windows.Forms.RadioButton()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnUp = New Elegant.Ui.Button()
        Me.btnDown = New Elegant.Ui.Button()
        Me.lwFavorites = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnDirManagement = New System.Windows.Forms.Button()
        Me.txtDirManagement = New System.Windows.Forms.TextBox()
        Me.chkOpenManagementCommon = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btnGetCurrentDomain = New System.Windows.Forms.Button()
        Me.txtDomain = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape4 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.BtnOptions = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label1.Name = "Label1"
        '
        'btnAppend
        '
        resources.ApplyResources(Me.btnAppend, "btnAppend")
        Me.btnAppend.Name = "btnAppend"
        Me.btnAppend.UseVisualStyleBackColor = True
        '
        'btnRemove
        '
        resources.ApplyResources(Me.btnRemove, "btnRemove")
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'chkPromptName
        '
        resources.ApplyResources(Me.chkPromptName, "chkPromptName")
        Me.chkPromptName.Name = "chkPromptName"
        Me.chkPromptName.UseVisualStyleBackColor = True
        '
        'chkAutoRecord
        '
        resources.ApplyResources(Me.chkAutoRecord, "chkAutoRecord")
        Me.chkAutoRecord.Name = "chkAutoRecord"
        Me.chkAutoRecord.UseVisualStyleBackColor = True
        '
        'rbUsingButton
        '
        resources.ApplyResources(Me.rbUsingButton, "rbUsingButton")
        Me.rbUsingButton.Checked = True
        Me.rbUsingButton.Name = "rbUsingButton"
        Me.rbUsingButton.TabStop = True
        Me.rbUsingButton.UseVisualStyleBackColor = True
        '
        'rbWhenCalculating
        '
        resources.ApplyResources(Me.rbWhenCalculating, "rbWhenCalculating")
        Me.rbWhenCalculating.Name = "rbWhenCalculating"
        Me.rbWhenCalculating.UseVisualStyleBackColor = True
        '
        'rbWhenRecording
        '
        resources.ApplyResources(Me.rbWhenRecording, "rbWhenRecording")
        Me.rbWhenRecording.Name = "rbWhenRecording"
        Me.rbWhenRecording.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.btnUp)
        Me.Panel1.Controls.Add(Me.btnDown)
        Me.Panel1.Controls.Add(Me.lwFavorites)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.ShapeContainer1)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'btnUp
        '
        Me.btnUp.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.btnUp, "btnUp")
        Me.btnUp.Id = "2743d3e7-1cad-41e6-adbc-db3775d09260"
        Me.btnUp.Name = "btnUp"
        Me.btnUp.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnUp.SmallImages.Images"), System.Drawing.Image))})
        Me.btnUp.UseVisualThemeForForeground = False
        '
        'btnDown
        '
        Me.btnDown.BackColor = System.Drawing.SystemColors.ButtonFace
        resources.ApplyResources(Me.btnDown, "btnDown")
        Me.btnDown.Id = "3adb9293-d650-43af-9ebe-b166d61f910b"
        Me.btnDown.Name = "btnDown"
        Me.btnDown.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnDown.SmallImages.Images"), System.Drawing.Image))})
        Me.btnDown.UseVisualThemeForBackground = False
        Me.btnDown.UseVisualThemeForForeground = False
        '
        'lwFavorites
        '
        Me.lwFavorites.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lwFavorites.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.lwFavorites.FullRowSelect = True
        Me.lwFavorites.HideSelection = False
        resources.ApplyResources(Me.lwFavorites, "lwFavorites")
        Me.lwFavorites.MultiSelect = False
        Me.lwFavorites.Name = "lwFavorites"
        Me.lwFavorites.SmallImageList = Me.ImageList1
        Me.lwFavorites.UseCompatibleStateImageBehavior = False
        Me.lwFavorites.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ColumnHeader2
        '
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        '
        'ColumnHeader3
        '
        resources.ApplyResources(Me.ColumnHeader3, "ColumnHeader3")
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "Master_estimate_16.png")
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape1})
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Name = "LineShape1"
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.SystemColors.Window
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Controls.Add(Me.btnDirManagement)
        Me.Panel2.Controls.Add(Me.txtDirManagement)
        Me.Panel2.Controls.Add(Me.chkOpenManagementCommon)
        Me.Panel2.Controls.Add(Me.Label5)
        Me.Panel2.Controls.Add(Me.Label4)
        Me.Panel2.Controls.Add(Me.btnGetCurrentDomain)
        Me.Panel2.Controls.Add(Me.txtDomain)
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Controls.Add(Me.rbWhenRecording)
        Me.Panel2.Controls.Add(Me.rbWhenCalculating)
        Me.Panel2.Controls.Add(Me.rbUsingButton)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.chkPromptName)
        Me.Panel2.Controls.Add(Me.chkAutoRecord)
        Me.Panel2.Controls.Add(Me.ShapeContainer2)
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'btnDirManagement
        '
        resources.ApplyResources(Me.btnDirManagement, "btnDirManagement")
        Me.btnDirManagement.Name = "btnDirManagement"
        Me.btnDirManagement.UseVisualStyleBackColor = True
        '
        'txtDirManagement
        '
        resources.ApplyResources(Me.txtDirManagement, "txtDirManagement")
        Me.txtDirManagement.Name = "txtDirManagement"
        '
        'chkOpenManagementCommon
        '
        resources.ApplyResources(Me.chkOpenManagementCommon, "chkOpenManagementCommon")
        Me.chkOpenManagementCommon.Name = "chkOpenManagementCommon"
        Me.chkOpenManagementCommon.UseVisualStyleBackColor = True
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label5.Name = "Label5"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label4.Name = "Label4"
        '
        'btnGetCurrentDomain
        '
        resources.ApplyResources(Me.btnGetCurrentDomain, "btnGetCurrentDomain")
        Me.btnGetCurrentDomain.Name = "btnGetCurrentDomain"
        Me.btnGetCurrentDomain.UseVisualStyleBackColor = True
        '
        'txtDomain
        '
        resources.ApplyResources(Me.txtDomain, "txtDomain")
        Me.txtDomain.Name = "txtDomain"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label2.Name = "Label2"
        '
        'ShapeContainer2
        '
        resources.ApplyResources(Me.ShapeContainer2, "ShapeContainer2")
        Me.ShapeContainer2.Name = "ShapeContainer2"
        Me.ShapeContainer2.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape4, Me.LineShape3, Me.LineShape2})
        Me.ShapeContainer2.TabStop = False
        '
        'LineShape4
        '
        resources.ApplyResources(Me.LineShape4, "LineShape4")
        Me.LineShape4.Name = "LineShape4"
        '
        'LineShape3
        '
        resources.ApplyResources(Me.LineShape3, "LineShape3")
        Me.LineShape3.Name = "LineShape3"
        '
        'LineShape2
        '
        resources.ApplyResources(Me.LineShape2, "LineShape2")
        Me.LineShape2.Name = "LineShape2"
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel3.Controls.Add(Me.BtnOptions)
        Me.Panel3.Controls.Add(Me.btnRemove)
        Me.Panel3.Controls.Add(Me.btnAppend)
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.Name = "Panel3"
        '
        'BtnOptions
        '
        Me.BtnOptions.Image = My.Resources.fleche_droite_16
        resources.ApplyResources(Me.BtnOptions, "BtnOptions")
        Me.BtnOptions.Name = "BtnOptions"
        Me.BtnOptions.UseVisualStyleBackColor = True
        '
        'frmEstimateSettings
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnCancel
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.Panel3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEstimateSettings"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents btnAppend As Button
    Friend WithEvents btnRemove As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnOK As Button
    Friend WithEvents chkPromptName As CheckBox
    Friend WithEvents chkAutoRecord As CheckBox
    Friend WithEvents rbUsingButton As RadioButton
    Friend WithEvents rbWhenCalculating As RadioButton
    Friend WithEvents rbWhenRecording As RadioButton
    Friend WithEvents Panel1 As Panel
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents lwFavorites As ListView
    Friend WithEvents ColumnHeader1 As ColumnHeader
    Friend WithEvents ColumnHeader2 As ColumnHeader
    Friend WithEvents ColumnHeader3 As ColumnHeader
    Friend WithEvents btnUp As Elegant.Ui.Button
    Friend WithEvents btnDown As Elegant.Ui.Button
    Friend WithEvents ImageList1 As ImageList
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Label2 As Label
    Friend WithEvents ShapeContainer2 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents Panel3 As Panel
    Friend WithEvents btnGetCurrentDomain As Button
    Friend WithEvents txtDomain As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents BtnOptions As Button
    Friend WithEvents Label4 As Label
    Friend WithEvents LineShape3 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents Label5 As Label
    Friend WithEvents LineShape4 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents chkOpenManagementCommon As CheckBox
    Friend WithEvents txtDirManagement As TextBox
    Friend WithEvents btnDirManagement As Button
End Class
End Namespace
