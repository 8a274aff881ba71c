<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInsertColumns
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInsertColumns))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape4 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.BtnInfo2 = New Elegant.Ui.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.lblText1 = New System.Windows.Forms.Label()
        Me.LblResearch = New System.Windows.Forms.Label()
        Me.TxbSearch = New System.Windows.Forms.TextBox()
        Me.btnInfo1 = New Elegant.Ui.Button()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label1.Name = "Label1"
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
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'ListView1
        '
        Me.ListView1.Activation = System.Windows.Forms.ItemActivation.OneClick
        resources.ApplyResources(Me.ListView1, "ListView1")
        Me.ListView1.CheckBoxes = True
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4})
        Me.ListView1.FullRowSelect = True
        Me.ListView1.HideSelection = False
        Me.ListView1.Items.AddRange(New System.Windows.Forms.ListViewItem() {CType(resources.GetObject("ListView1.Items"), System.Windows.Forms.ListViewItem)})
        Me.ListView1.MultiSelect = False
        Me.ListView1.Name = "ListView1"
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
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
        'ColumnHeader4
        '
        resources.ApplyResources(Me.ColumnHeader4, "ColumnHeader4")
        '
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Name = "LineShape1"
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.ShapeContainer2)
        Me.Panel1.Name = "Panel1"
        '
        'Panel2
        '
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.BackColor = System.Drawing.SystemColors.Info
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Name = "Panel2"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.BackColor = System.Drawing.SystemColors.Info
        Me.Label2.Name = "Label2"
        '
        'ShapeContainer2
        '
        resources.ApplyResources(Me.ShapeContainer2, "ShapeContainer2")
        Me.ShapeContainer2.Name = "ShapeContainer2"
        Me.ShapeContainer2.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape4, Me.LineShape1})
        Me.ShapeContainer2.TabStop = False
        '
        'LineShape4
        '
        resources.ApplyResources(Me.LineShape4, "LineShape4")
        Me.LineShape4.Name = "LineShape4"
        '
        'BtnInfo2
        '
        resources.ApplyResources(Me.BtnInfo2, "BtnInfo2")
        Me.BtnInfo2.BackColor = System.Drawing.SystemColors.Info
        Me.BtnInfo2.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.BtnInfo2.ForeColor = System.Drawing.Color.SteelBlue
        Me.BtnInfo2.Id = "85ab6e11-6ccc-4879-9396-2d438f1238eb"
        Me.BtnInfo2.Name = "BtnInfo2"
        Me.BtnInfo2.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BtnInfo2.SmallImages.Images"), System.Drawing.Image))})
        Me.BtnInfo2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnInfo2.UseVisualThemeForBackground = False
        Me.BtnInfo2.UseVisualThemeForForeground = False
        '
        'lblText1
        '
        resources.ApplyResources(Me.lblText1, "lblText1")
        Me.lblText1.BackColor = System.Drawing.SystemColors.Info
        Me.lblText1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblText1.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.lblText1.Name = "lblText1"
        '
        'LblResearch
        '
        resources.ApplyResources(Me.LblResearch, "LblResearch")
        Me.LblResearch.BackColor = System.Drawing.SystemColors.Window
        Me.LblResearch.Name = "LblResearch"
        '
        'TxbSearch
        '
        resources.ApplyResources(Me.TxbSearch, "TxbSearch")
        Me.TxbSearch.Name = "TxbSearch"
        '
        'btnInfo1
        '
        resources.ApplyResources(Me.btnInfo1, "btnInfo1")
        Me.btnInfo1.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfo1.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.btnInfo1.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo1.Id = "de397251-a40c-466e-ba8a-f8a11108a3ad"
        Me.btnInfo1.Name = "btnInfo1"
        Me.btnInfo1.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo1.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo1.UseVisualThemeForBackground = False
        Me.btnInfo1.UseVisualThemeForForeground = False
        '
        'frmInsertColumns
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnCancel
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.BtnInfo2)
        Me.Controls.Add(Me.lblText1)
        Me.Controls.Add(Me.LblResearch)
        Me.Controls.Add(Me.TxbSearch)
        Me.Controls.Add(Me.btnInfo1)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInsertColumns"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ShapeContainer2 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents lblText1 As System.Windows.Forms.Label
    Friend WithEvents LblResearch As System.Windows.Forms.Label
    Friend WithEvents TxbSearch As System.Windows.Forms.TextBox
    Friend WithEvents btnInfo1 As Elegant.Ui.Button
    Friend WithEvents LineShape4 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents Panel2 As Panel
    Friend WithEvents BtnInfo2 As Elegant.Ui.Button
    Friend WithEvents Label2 As Label
End Class
