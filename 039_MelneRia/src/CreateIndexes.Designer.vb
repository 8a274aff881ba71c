<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class CreateIndexes
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CreateIndexes))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtDrag = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.chkPublishRebateCodes = New System.Windows.Forms.CheckBox()
        Me.chkPublishRebatesManufacturers = New System.Windows.Forms.CheckBox()
        Me.chkDeletePublishDatabases = New System.Windows.Forms.CheckBox()
        Me.chkPublishDatabases = New System.Windows.Forms.CheckBox()
        Me.rbManufacturer = New System.Windows.Forms.RadioButton()
        Me.rbFamily = New System.Windows.Forms.RadioButton()
        Me.rbUserDefinedField = New System.Windows.Forms.RadioButton()
        Me.rbReference = New System.Windows.Forms.RadioButton()
        Me.rbDescription = New System.Windows.Forms.RadioButton()
        Me.btnInfo = New Elegant.Ui.Button()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape4 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BtnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.TxtDrag)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.chkPublishRebateCodes)
        Me.Panel1.Controls.Add(Me.chkPublishRebatesManufacturers)
        Me.Panel1.Controls.Add(Me.chkDeletePublishDatabases)
        Me.Panel1.Controls.Add(Me.chkPublishDatabases)
        Me.Panel1.Controls.Add(Me.rbManufacturer)
        Me.Panel1.Controls.Add(Me.rbFamily)
        Me.Panel1.Controls.Add(Me.rbUserDefinedField)
        Me.Panel1.Controls.Add(Me.rbReference)
        Me.Panel1.Controls.Add(Me.rbDescription)
        Me.Panel1.Controls.Add(Me.btnInfo)
        Me.Panel1.Controls.Add(Me.ShapeContainer1)
        Me.Panel1.Name = "Panel1"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label4.ImageKey = My.Resources.String1
        Me.Label4.Name = "Label4"
        '
        'TxtDrag
        '
        resources.ApplyResources(Me.TxtDrag, "TxtDrag")
        Me.TxtDrag.BackColor = System.Drawing.SystemColors.Info
        Me.TxtDrag.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtDrag.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.TxtDrag.ImageKey = My.Resources.String1
        Me.TxtDrag.Name = "TxtDrag"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label3.ImageKey = My.Resources.String1
        Me.Label3.Name = "Label3"
        '
        'chkPublishRebateCodes
        '
        resources.ApplyResources(Me.chkPublishRebateCodes, "chkPublishRebateCodes")
        Me.chkPublishRebateCodes.ImageKey = My.Resources.String1
        Me.chkPublishRebateCodes.Name = "chkPublishRebateCodes"
        Me.chkPublishRebateCodes.UseVisualStyleBackColor = True
        '
        'chkPublishRebatesManufacturers
        '
        resources.ApplyResources(Me.chkPublishRebatesManufacturers, "chkPublishRebatesManufacturers")
        Me.chkPublishRebatesManufacturers.ImageKey = My.Resources.String1
        Me.chkPublishRebatesManufacturers.Name = "chkPublishRebatesManufacturers"
        Me.chkPublishRebatesManufacturers.UseVisualStyleBackColor = True
        '
        'chkDeletePublishDatabases
        '
        resources.ApplyResources(Me.chkDeletePublishDatabases, "chkDeletePublishDatabases")
        Me.chkDeletePublishDatabases.ImageKey = My.Resources.String1
        Me.chkDeletePublishDatabases.Name = "chkDeletePublishDatabases"
        Me.chkDeletePublishDatabases.UseVisualStyleBackColor = True
        '
        'chkPublishDatabases
        '
        resources.ApplyResources(Me.chkPublishDatabases, "chkPublishDatabases")
        Me.chkPublishDatabases.ImageKey = My.Resources.String1
        Me.chkPublishDatabases.Name = "chkPublishDatabases"
        Me.chkPublishDatabases.UseVisualStyleBackColor = True
        '
        'rbManufacturer
        '
        resources.ApplyResources(Me.rbManufacturer, "rbManufacturer")
        Me.rbManufacturer.ImageKey = My.Resources.String1
        Me.rbManufacturer.Name = "rbManufacturer"
        Me.rbManufacturer.Tag = "Manufacturer"
        Me.rbManufacturer.UseVisualStyleBackColor = True
        '
        'rbFamily
        '
        resources.ApplyResources(Me.rbFamily, "rbFamily")
        Me.rbFamily.ImageKey = My.Resources.String1
        Me.rbFamily.Name = "rbFamily"
        Me.rbFamily.Tag = "Family"
        Me.rbFamily.UseVisualStyleBackColor = True
        '
        'rbUserDefinedField
        '
        resources.ApplyResources(Me.rbUserDefinedField, "rbUserDefinedField")
        Me.rbUserDefinedField.ImageKey = My.Resources.String1
        Me.rbUserDefinedField.Name = "rbUserDefinedField"
        Me.rbUserDefinedField.Tag = "UserDefinedField"
        Me.rbUserDefinedField.UseVisualStyleBackColor = True
        '
        'rbReference
        '
        resources.ApplyResources(Me.rbReference, "rbReference")
        Me.rbReference.ImageKey = My.Resources.String1
        Me.rbReference.Name = "rbReference"
        Me.rbReference.Tag = "Reference"
        Me.rbReference.UseVisualStyleBackColor = True
        '
        'rbDescription
        '
        resources.ApplyResources(Me.rbDescription, "rbDescription")
        Me.rbDescription.ImageKey = My.Resources.String1
        Me.rbDescription.Name = "rbDescription"
        Me.rbDescription.Tag = "Description"
        Me.rbDescription.UseVisualStyleBackColor = True
        '
        'btnInfo
        '
        resources.ApplyResources(Me.btnInfo, "btnInfo")
        Me.btnInfo.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfo.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.btnInfo.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo.Id = "0a319c00-73e5-49a6-9ab1-adeaa4855614"
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo.UseVisualThemeForBackground = False
        Me.btnInfo.UseVisualThemeForForeground = False
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape4, Me.LineShape3, Me.LineShape2, Me.LineShape1})
        Me.ShapeContainer1.TabStop = False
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
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Name = "LineShape1"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label1.ImageKey = My.Resources.String1
        Me.Label1.Name = "Label1"
        '
        'BtnCancel
        '
        resources.ApplyResources(Me.BtnCancel, "BtnCancel")
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.ImageKey = My.Resources.String1
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.ImageKey = My.Resources.String1
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'CreateIndexes
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.BtnCancel
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CreateIndexes"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LineShape3 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents TxtDrag As Label
    Friend WithEvents chkPublishRebateCodes As CheckBox
    Friend WithEvents chkPublishRebatesManufacturers As CheckBox
    Friend WithEvents chkDeletePublishDatabases As CheckBox
    Friend WithEvents chkPublishDatabases As CheckBox
    Friend WithEvents rbManufacturer As RadioButton
    Friend WithEvents rbFamily As RadioButton
    Friend WithEvents rbUserDefinedField As RadioButton
    Friend WithEvents rbReference As RadioButton
    Friend WithEvents rbDescription As RadioButton
    Friend WithEvents btnInfo As Elegant.Ui.Button
    Friend WithEvents LineShape4 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents Label4 As Label
    Friend WithEvents Label3 As Label
End Class
