Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProperties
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmProperties))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LwNomenclature = New System.Windows.Forms.ListView()
        Me.ColumnHeader24 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader25 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lwVisibility = New System.Windows.Forms.ListView()
        Me.ColumnHeader18 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader19 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader20 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader21 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lwGrouping = New System.Windows.Forms.ListView()
        Me.ColumnHeader11 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader12 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader13 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader30 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.BtnOptions = New System.Windows.Forms.Button()
        Me.lwKey2 = New System.Windows.Forms.ListView()
        Me.ColumnHeader17 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader7 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader8 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader9 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbFormula = New Elegant.Ui.ComboBox()
        Me.lwKey = New System.Windows.Forms.ListView()
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader14 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.ColumnHeader10 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader15 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader16 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label1.Name = "Label1"
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.LwNomenclature)
        Me.Panel1.Controls.Add(Me.lwVisibility)
        Me.Panel1.Controls.Add(Me.lwGrouping)
        Me.Panel1.Controls.Add(Me.BtnOptions)
        Me.Panel1.Controls.Add(Me.lwKey2)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.cmbFormula)
        Me.Panel1.Controls.Add(Me.lwKey)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.ShapeContainer1)
        Me.Panel1.Name = "Panel1"
        '
        'LwNomenclature
        '
        resources.ApplyResources(Me.LwNomenclature, "LwNomenclature")
        Me.LwNomenclature.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader24, Me.ColumnHeader25})
        Me.LwNomenclature.FullRowSelect = True
        Me.LwNomenclature.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.LwNomenclature.MultiSelect = False
        Me.LwNomenclature.Name = "LwNomenclature"
        Me.LwNomenclature.UseCompatibleStateImageBehavior = False
        Me.LwNomenclature.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader24
        '
        resources.ApplyResources(Me.ColumnHeader24, "ColumnHeader24")
        '
        'ColumnHeader25
        '
        resources.ApplyResources(Me.ColumnHeader25, "ColumnHeader25")
        '
        'lwVisibility
        '
        resources.ApplyResources(Me.lwVisibility, "lwVisibility")
        Me.lwVisibility.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader18, Me.ColumnHeader19, Me.ColumnHeader20, Me.ColumnHeader21, Me.ColumnHeader10, Me.ColumnHeader15, Me.ColumnHeader16})
        Me.lwVisibility.FullRowSelect = True
        Me.lwVisibility.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lwVisibility.Name = "lwVisibility"
        Me.lwVisibility.ShowItemToolTips = True
        Me.lwVisibility.UseCompatibleStateImageBehavior = False
        Me.lwVisibility.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader18
        '
        resources.ApplyResources(Me.ColumnHeader18, "ColumnHeader18")
        '
        'ColumnHeader19
        '
        resources.ApplyResources(Me.ColumnHeader19, "ColumnHeader19")
        '
        'ColumnHeader20
        '
        resources.ApplyResources(Me.ColumnHeader20, "ColumnHeader20")
        '
        'ColumnHeader21
        '
        resources.ApplyResources(Me.ColumnHeader21, "ColumnHeader21")
        '
        'lwGrouping
        '
        resources.ApplyResources(Me.lwGrouping, "lwGrouping")
        Me.lwGrouping.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader11, Me.ColumnHeader12, Me.ColumnHeader13, Me.ColumnHeader30})
        Me.lwGrouping.FullRowSelect = True
        Me.lwGrouping.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lwGrouping.MultiSelect = False
        Me.lwGrouping.Name = "lwGrouping"
        Me.lwGrouping.UseCompatibleStateImageBehavior = False
        Me.lwGrouping.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader11
        '
        resources.ApplyResources(Me.ColumnHeader11, "ColumnHeader11")
        '
        'ColumnHeader12
        '
        resources.ApplyResources(Me.ColumnHeader12, "ColumnHeader12")
        '
        'ColumnHeader13
        '
        resources.ApplyResources(Me.ColumnHeader13, "ColumnHeader13")
        '
        'ColumnHeader30
        '
        resources.ApplyResources(Me.ColumnHeader30, "ColumnHeader30")
        '
        'BtnOptions
        '
        resources.ApplyResources(Me.BtnOptions, "BtnOptions")
        Me.BtnOptions.Name = "BtnOptions"
        Me.BtnOptions.UseVisualStyleBackColor = True
        '
        'lwKey2
        '
        resources.ApplyResources(Me.lwKey2, "lwKey2")
        Me.lwKey2.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader17, Me.ColumnHeader4, Me.ColumnHeader3, Me.ColumnHeader7, Me.ColumnHeader8, Me.ColumnHeader9})
        Me.lwKey2.FullRowSelect = True
        Me.lwKey2.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lwKey2.MultiSelect = False
        Me.lwKey2.Name = "lwKey2"
        Me.lwKey2.Scrollable = False
        Me.lwKey2.UseCompatibleStateImageBehavior = False
        Me.lwKey2.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader17
        '
        resources.ApplyResources(Me.ColumnHeader17, "ColumnHeader17")
        '
        'ColumnHeader4
        '
        resources.ApplyResources(Me.ColumnHeader4, "ColumnHeader4")
        '
        'ColumnHeader3
        '
        resources.ApplyResources(Me.ColumnHeader3, "ColumnHeader3")
        '
        'ColumnHeader7
        '
        resources.ApplyResources(Me.ColumnHeader7, "ColumnHeader7")
        '
        'ColumnHeader8
        '
        resources.ApplyResources(Me.ColumnHeader8, "ColumnHeader8")
        '
        'ColumnHeader9
        '
        resources.ApplyResources(Me.ColumnHeader9, "ColumnHeader9")
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'cmbFormula
        '
        resources.ApplyResources(Me.cmbFormula, "cmbFormula")
        CType(Me.cmbFormula, System.Windows.Forms.Control).BackColor = System.Drawing.Color.AliceBlue
        CType(Me.cmbFormula, Elegant.Ui.InputControlWithLabel).BannerTextColor = System.Drawing.SystemColors.WindowText
        Me.cmbFormula.Editable = False
        Me.cmbFormula.FormattingEnabled = False
        CType(Me.cmbFormula, Elegant.Ui.Control).Id = "ec74611d-de39-4314-b445-fa1b1e33880b"
        CType(Me.cmbFormula, System.Windows.Forms.Control).Name = "cmbFormula"
        CType(Me.cmbFormula, Elegant.Ui.InputControlWithLabel).TextEditorWidth = 685
        CType(Me.cmbFormula, Elegant.Ui.Control).UseVisualThemeForBackground = False
        CType(Me.cmbFormula, Elegant.Ui.Control).UseVisualThemeForForeground = False
        '
        'lwKey
        '
        resources.ApplyResources(Me.lwKey, "lwKey")
        Me.lwKey.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader6, Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader5, Me.ColumnHeader14})
        Me.lwKey.FullRowSelect = True
        Me.lwKey.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lwKey.MultiSelect = False
        Me.lwKey.Name = "lwKey"
        Me.lwKey.Scrollable = False
        Me.lwKey.UseCompatibleStateImageBehavior = False
        Me.lwKey.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader6
        '
        resources.ApplyResources(Me.ColumnHeader6, "ColumnHeader6")
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ColumnHeader2
        '
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        '
        'ColumnHeader5
        '
        resources.ApplyResources(Me.ColumnHeader5, "ColumnHeader5")
        '
        'ColumnHeader14
        '
        resources.ApplyResources(Me.ColumnHeader14, "ColumnHeader14")
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        CType(Me.ShapeContainer1, System.Windows.Forms.Control).Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape1})
        CType(Me.ShapeContainer1, System.Windows.Forms.Control).TabStop = False
        '
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        CType(Me.LineShape1, Microsoft.VisualBasic.PowerPacks.Shape).Name = "LineShape1"
        '
        'btnClose
        '
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Name = "btnClose"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'ColumnHeader10
        '
        resources.ApplyResources(Me.ColumnHeader10, "ColumnHeader10")
        '
        'ColumnHeader15
        '
        resources.ApplyResources(Me.ColumnHeader15, "ColumnHeader15")
        '
        'ColumnHeader16
        '
        resources.ApplyResources(Me.ColumnHeader16, "ColumnHeader16")
        '
        'frmProperties
        '
        Me.AcceptButton = Me.btnClose
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnClose
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.Panel1)
        Me.MinimizeBox = False
        Me.Name = "frmProperties"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lwKey2 As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader7 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader8 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader9 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbFormula As Elegant.Ui.ComboBox
    Friend WithEvents lwKey As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents BtnOptions As Button
    Friend WithEvents lwGrouping As ListView
    Friend WithEvents ColumnHeader11 As ColumnHeader
    Friend WithEvents ColumnHeader12 As ColumnHeader
    Friend WithEvents ColumnHeader13 As ColumnHeader
    Friend WithEvents lwVisibility As ListView
    Friend WithEvents ColumnHeader18 As ColumnHeader
    Friend WithEvents ColumnHeader19 As ColumnHeader
    Friend WithEvents ColumnHeader20 As ColumnHeader
    Friend WithEvents ColumnHeader21 As ColumnHeader
    Friend WithEvents ColumnHeader17 As ColumnHeader
    Friend WithEvents LwNomenclature As ListView
    Friend WithEvents ColumnHeader24 As ColumnHeader
    Friend WithEvents ColumnHeader25 As ColumnHeader
    Friend WithEvents ColumnHeader30 As ColumnHeader
    Friend WithEvents ColumnHeader14 As ColumnHeader
    Friend WithEvents ColumnHeader10 As ColumnHeader
    Friend WithEvents ColumnHeader15 As ColumnHeader
    Friend WithEvents ColumnHeader16 As ColumnHeader
    Private WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
End Class
End Namespace
