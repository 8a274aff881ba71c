Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmCreateTestEstimate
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCreateTestEstimate))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtTask1 = New System.Windows.Forms.TextBox()
        Me.txtTask2 = New System.Windows.Forms.TextBox()
        Me.txtTask3 = New System.Windows.Forms.TextBox()
        Me.txtTask4 = New System.Windows.Forms.TextBox()
        Me.txtTask5 = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtTasksTotal = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtMinutes = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtMaterialSets = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtWorkforceSets = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtExtendedFields = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtNrLists = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtWorkforceKinds = New System.Windows.Forms.TextBox()
        Me.txtListKinds = New System.Windows.Forms.TextBox()
        Me.txtMaterialKinds = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.txtFamilies = New System.Windows.Forms.TextBox()
        Me.txtManufacturers = New System.Windows.Forms.TextBox()
        Me.txtSuplliers = New System.Windows.Forms.TextBox()
        Me.txtUserDefined = New System.Windows.Forms.TextBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.chkReferences = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'txtTask1
        '
        resources.ApplyResources(Me.txtTask1, "txtTask1")
        Me.txtTask1.Name = "txtTask1"
        '
        'txtTask2
        '
        resources.ApplyResources(Me.txtTask2, "txtTask2")
        Me.txtTask2.Name = "txtTask2"
        '
        'txtTask3
        '
        resources.ApplyResources(Me.txtTask3, "txtTask3")
        Me.txtTask3.Name = "txtTask3"
        '
        'txtTask4
        '
        resources.ApplyResources(Me.txtTask4, "txtTask4")
        Me.txtTask4.Name = "txtTask4"
        '
        'txtTask5
        '
        resources.ApplyResources(Me.txtTask5, "txtTask5")
        Me.txtTask5.Name = "txtTask5"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'txtTasksTotal
        '
        resources.ApplyResources(Me.txtTasksTotal, "txtTasksTotal")
        Me.txtTasksTotal.Name = "txtTasksTotal"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'txtMinutes
        '
        resources.ApplyResources(Me.txtMinutes, "txtMinutes")
        Me.txtMinutes.Name = "txtMinutes"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'txtMaterialSets
        '
        resources.ApplyResources(Me.txtMaterialSets, "txtMaterialSets")
        Me.txtMaterialSets.Name = "txtMaterialSets"
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'txtWorkforceSets
        '
        resources.ApplyResources(Me.txtWorkforceSets, "txtWorkforceSets")
        Me.txtWorkforceSets.Name = "txtWorkforceSets"
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'txtExtendedFields
        '
        resources.ApplyResources(Me.txtExtendedFields, "txtExtendedFields")
        Me.txtExtendedFields.Name = "txtExtendedFields"
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'txtNrLists
        '
        resources.ApplyResources(Me.txtNrLists, "txtNrLists")
        Me.txtNrLists.Name = "txtNrLists"
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.Name = "Label14"
        '
        'txtWorkforceKinds
        '
        resources.ApplyResources(Me.txtWorkforceKinds, "txtWorkforceKinds")
        Me.txtWorkforceKinds.Name = "txtWorkforceKinds"
        '
        'txtListKinds
        '
        resources.ApplyResources(Me.txtListKinds, "txtListKinds")
        Me.txtListKinds.Name = "txtListKinds"
        '
        'txtMaterialKinds
        '
        resources.ApplyResources(Me.txtMaterialKinds, "txtMaterialKinds")
        Me.txtMaterialKinds.Name = "txtMaterialKinds"
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Name = "Label15"
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Name = "Label16"
        '
        'Label17
        '
        resources.ApplyResources(Me.Label17, "Label17")
        Me.Label17.Name = "Label17"
        '
        'Label18
        '
        resources.ApplyResources(Me.Label18, "Label18")
        Me.Label18.Name = "Label18"
        '
        'txtFamilies
        '
        resources.ApplyResources(Me.txtFamilies, "txtFamilies")
        Me.txtFamilies.Name = "txtFamilies"
        '
        'txtManufacturers
        '
        resources.ApplyResources(Me.txtManufacturers, "txtManufacturers")
        Me.txtManufacturers.Name = "txtManufacturers"
        '
        'txtSuplliers
        '
        resources.ApplyResources(Me.txtSuplliers, "txtSuplliers")
        Me.txtSuplliers.Name = "txtSuplliers"
        '
        'txtUserDefined
        '
        resources.ApplyResources(Me.txtUserDefined, "txtUserDefined")
        Me.txtUserDefined.Name = "txtUserDefined"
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
        'chkReferences
        '
        resources.ApplyResources(Me.chkReferences, "chkReferences")
        Me.chkReferences.Name = "chkReferences"
        Me.chkReferences.UseVisualStyleBackColor = True
        '
        'frmCreateTestEstimate
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.chkReferences)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.txtTasksTotal)
        Me.Controls.Add(Me.txtTask5)
        Me.Controls.Add(Me.txtTask4)
        Me.Controls.Add(Me.txtTask3)
        Me.Controls.Add(Me.txtTask2)
        Me.Controls.Add(Me.txtExtendedFields)
        Me.Controls.Add(Me.txtListKinds)
        Me.Controls.Add(Me.txtUserDefined)
        Me.Controls.Add(Me.txtNrLists)
        Me.Controls.Add(Me.txtSuplliers)
        Me.Controls.Add(Me.txtWorkforceKinds)
        Me.Controls.Add(Me.txtWorkforceSets)
        Me.Controls.Add(Me.txtManufacturers)
        Me.Controls.Add(Me.txtMaterialKinds)
        Me.Controls.Add(Me.txtFamilies)
        Me.Controls.Add(Me.txtMaterialSets)
        Me.Controls.Add(Me.txtMinutes)
        Me.Controls.Add(Me.txtTask1)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Name = "frmCreateTestEstimate"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtTask1 As System.Windows.Forms.TextBox
    Friend WithEvents txtTask2 As System.Windows.Forms.TextBox
    Friend WithEvents txtTask3 As System.Windows.Forms.TextBox
    Friend WithEvents txtTask4 As System.Windows.Forms.TextBox
    Friend WithEvents txtTask5 As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtTasksTotal As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtMinutes As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtMaterialSets As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtWorkforceSets As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtExtendedFields As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtNrLists As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtWorkforceKinds As System.Windows.Forms.TextBox
    Friend WithEvents txtListKinds As System.Windows.Forms.TextBox
    Friend WithEvents txtMaterialKinds As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents txtFamilies As System.Windows.Forms.TextBox
    Friend WithEvents txtManufacturers As System.Windows.Forms.TextBox
    Friend WithEvents txtSuplliers As System.Windows.Forms.TextBox
    Friend WithEvents txtUserDefined As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents chkReferences As System.Windows.Forms.CheckBox
End Class
End Namespace
