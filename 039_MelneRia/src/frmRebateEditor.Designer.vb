<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRebateEditor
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRebateEditor))
        Me.btnExport = New System.Windows.Forms.Button()
        Me.btnDeleteDerogationRebates = New System.Windows.Forms.Button()
        Me.btnQuit = New System.Windows.Forms.Button()
        Me.ww = New SpreadsheetGear.Windows.Forms.WorkbookView()
        Me.lblDatabases = New System.Windows.Forms.Label()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.lwManufacturers = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.btnSave = New System.Windows.Forms.Button()
        Me.txtComment = New System.Windows.Forms.TextBox()
        Me.lblComment = New System.Windows.Forms.Label()
        Me.dtRebates = New System.Windows.Forms.DateTimePicker()
        Me.lblRebatesDate = New System.Windows.Forms.Label()
        Me.txtManName = New System.Windows.Forms.TextBox()
        Me.lblManName = New System.Windows.Forms.Label()
        Me.txtManCode = New System.Windows.Forms.TextBox()
        Me.lblManCode = New System.Windows.Forms.Label()
        Me.btnDeleteMan = New System.Windows.Forms.Button()
        Me.btnNewMan = New System.Windows.Forms.Button()
        Me.btnCancelMan = New System.Windows.Forms.Button()
        Me.btnSaveMan = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.PlInfo = New System.Windows.Forms.Panel()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.nupVersion = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape7 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape6 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape5 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape4 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.btnImportRebates = New System.Windows.Forms.Button()
        Me.btnAddRebateCode = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ShapeContainer3 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.PlInfo.SuspendLayout()
        CType(Me.nupVersion, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel5.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnExport
        '
        resources.ApplyResources(Me.btnExport, "btnExport")
        Me.btnExport.Name = "btnExport"
        Me.btnExport.UseVisualStyleBackColor = True
        '
        'btnDeleteDerogationRebates
        '
        resources.ApplyResources(Me.btnDeleteDerogationRebates, "btnDeleteDerogationRebates")
        Me.btnDeleteDerogationRebates.Name = "btnDeleteDerogationRebates"
        Me.btnDeleteDerogationRebates.UseVisualStyleBackColor = True
        '
        'btnQuit
        '
        resources.ApplyResources(Me.btnQuit, "btnQuit")
        Me.btnQuit.Name = "btnQuit"
        Me.btnQuit.UseVisualStyleBackColor = True
        '
        'ww
        '
        resources.ApplyResources(Me.ww, "ww")
        Me.ww.FormulaBar = Nothing
        Me.ww.Name = "ww"
        Me.ww.WorkbookSetState = resources.GetString("ww.WorkbookSetState")
        '
        'lblDatabases
        '
        resources.ApplyResources(Me.lblDatabases, "lblDatabases")
        Me.lblDatabases.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblDatabases.Name = "lblDatabases"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "dummy.png")
        Me.ImageList1.Images.SetKeyName(1, "articles_16.png")
        Me.ImageList1.Images.SetKeyName(2, "imgDBNet.png")
        Me.ImageList1.Images.SetKeyName(3, "groupe_16.png")
        Me.ImageList1.Images.SetKeyName(4, "imgDBNet.png")
        '
        'lwManufacturers
        '
        resources.ApplyResources(Me.lwManufacturers, "lwManufacturers")
        Me.lwManufacturers.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lwManufacturers.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4})
        Me.lwManufacturers.FullRowSelect = True
        Me.lwManufacturers.HideSelection = False
        Me.lwManufacturers.Items.AddRange(New System.Windows.Forms.ListViewItem() {CType(resources.GetObject("lwManufacturers.Items"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("lwManufacturers.Items1"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("lwManufacturers.Items2"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("lwManufacturers.Items3"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("lwManufacturers.Items4"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("lwManufacturers.Items5"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("lwManufacturers.Items6"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("lwManufacturers.Items7"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("lwManufacturers.Items8"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("lwManufacturers.Items9"), System.Windows.Forms.ListViewItem)})
        Me.lwManufacturers.MultiSelect = False
        Me.lwManufacturers.Name = "lwManufacturers"
        Me.lwManufacturers.SmallImageList = Me.ImageList1
        Me.lwManufacturers.UseCompatibleStateImageBehavior = False
        Me.lwManufacturers.View = System.Windows.Forms.View.Details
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
        'btnSave
        '
        resources.ApplyResources(Me.btnSave, "btnSave")
        Me.btnSave.Name = "btnSave"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'txtComment
        '
        resources.ApplyResources(Me.txtComment, "txtComment")
        Me.txtComment.Name = "txtComment"
        '
        'lblComment
        '
        resources.ApplyResources(Me.lblComment, "lblComment")
        Me.lblComment.Name = "lblComment"
        '
        'dtRebates
        '
        resources.ApplyResources(Me.dtRebates, "dtRebates")
        Me.dtRebates.Name = "dtRebates"
        '
        'lblRebatesDate
        '
        resources.ApplyResources(Me.lblRebatesDate, "lblRebatesDate")
        Me.lblRebatesDate.Name = "lblRebatesDate"
        '
        'txtManName
        '
        resources.ApplyResources(Me.txtManName, "txtManName")
        Me.txtManName.Name = "txtManName"
        '
        'lblManName
        '
        resources.ApplyResources(Me.lblManName, "lblManName")
        Me.lblManName.Name = "lblManName"
        '
        'txtManCode
        '
        resources.ApplyResources(Me.txtManCode, "txtManCode")
        Me.txtManCode.Name = "txtManCode"
        '
        'lblManCode
        '
        resources.ApplyResources(Me.lblManCode, "lblManCode")
        Me.lblManCode.Name = "lblManCode"
        '
        'btnDeleteMan
        '
        resources.ApplyResources(Me.btnDeleteMan, "btnDeleteMan")
        Me.btnDeleteMan.Name = "btnDeleteMan"
        Me.btnDeleteMan.UseVisualStyleBackColor = True
        '
        'btnNewMan
        '
        resources.ApplyResources(Me.btnNewMan, "btnNewMan")
        Me.btnNewMan.Name = "btnNewMan"
        Me.btnNewMan.UseVisualStyleBackColor = True
        '
        'btnCancelMan
        '
        resources.ApplyResources(Me.btnCancelMan, "btnCancelMan")
        Me.btnCancelMan.Name = "btnCancelMan"
        Me.btnCancelMan.UseVisualStyleBackColor = True
        '
        'btnSaveMan
        '
        resources.ApplyResources(Me.btnSaveMan, "btnSaveMan")
        Me.btnSaveMan.Name = "btnSaveMan"
        Me.btnSaveMan.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.lblDatabases)
        Me.Panel1.Controls.Add(Me.lwManufacturers)
        Me.Panel1.Controls.Add(Me.ShapeContainer1)
        Me.Panel1.Name = "Panel1"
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
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Controls.Add(Me.btnDeleteMan)
        Me.Panel2.Controls.Add(Me.btnNewMan)
        Me.Panel2.Controls.Add(Me.btnSaveMan)
        Me.Panel2.Controls.Add(Me.btnCancelMan)
        Me.Panel2.Name = "Panel2"
        '
        'PlInfo
        '
        resources.ApplyResources(Me.PlInfo, "PlInfo")
        Me.PlInfo.BackColor = System.Drawing.SystemColors.Window
        Me.PlInfo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PlInfo.Controls.Add(Me.lblVersion)
        Me.PlInfo.Controls.Add(Me.nupVersion)
        Me.PlInfo.Controls.Add(Me.txtComment)
        Me.PlInfo.Controls.Add(Me.Label1)
        Me.PlInfo.Controls.Add(Me.lblComment)
        Me.PlInfo.Controls.Add(Me.lblManCode)
        Me.PlInfo.Controls.Add(Me.dtRebates)
        Me.PlInfo.Controls.Add(Me.txtManCode)
        Me.PlInfo.Controls.Add(Me.lblRebatesDate)
        Me.PlInfo.Controls.Add(Me.lblManName)
        Me.PlInfo.Controls.Add(Me.txtManName)
        Me.PlInfo.Controls.Add(Me.ShapeContainer2)
        Me.PlInfo.Name = "PlInfo"
        '
        'lblVersion
        '
        resources.ApplyResources(Me.lblVersion, "lblVersion")
        Me.lblVersion.Name = "lblVersion"
        '
        'nupVersion
        '
        resources.ApplyResources(Me.nupVersion, "nupVersion")
        Me.nupVersion.Name = "nupVersion"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label1.Name = "Label1"
        '
        'ShapeContainer2
        '
        resources.ApplyResources(Me.ShapeContainer2, "ShapeContainer2")
        Me.ShapeContainer2.Name = "ShapeContainer2"
        Me.ShapeContainer2.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape7, Me.LineShape6, Me.LineShape5, Me.LineShape4, Me.LineShape2})
        Me.ShapeContainer2.TabStop = False
        '
        'LineShape7
        '
        resources.ApplyResources(Me.LineShape7, "LineShape7")
        Me.LineShape7.Name = "LineShape7"
        '
        'LineShape6
        '
        resources.ApplyResources(Me.LineShape6, "LineShape6")
        Me.LineShape6.Name = "LineShape6"
        '
        'LineShape5
        '
        resources.ApplyResources(Me.LineShape5, "LineShape5")
        Me.LineShape5.Name = "LineShape5"
        '
        'LineShape4
        '
        resources.ApplyResources(Me.LineShape4, "LineShape4")
        Me.LineShape4.Name = "LineShape4"
        '
        'LineShape2
        '
        resources.ApplyResources(Me.LineShape2, "LineShape2")
        Me.LineShape2.Name = "LineShape2"
        '
        'Panel5
        '
        resources.ApplyResources(Me.Panel5, "Panel5")
        Me.Panel5.BackColor = System.Drawing.SystemColors.Window
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel5.Controls.Add(Me.btnImportRebates)
        Me.Panel5.Controls.Add(Me.btnAddRebateCode)
        Me.Panel5.Controls.Add(Me.Label2)
        Me.Panel5.Controls.Add(Me.btnCancel)
        Me.Panel5.Controls.Add(Me.btnDeleteDerogationRebates)
        Me.Panel5.Controls.Add(Me.btnExport)
        Me.Panel5.Controls.Add(Me.btnSave)
        Me.Panel5.Controls.Add(Me.ww)
        Me.Panel5.Controls.Add(Me.ShapeContainer3)
        Me.Panel5.Name = "Panel5"
        '
        'btnImportRebates
        '
        resources.ApplyResources(Me.btnImportRebates, "btnImportRebates")
        Me.btnImportRebates.Name = "btnImportRebates"
        Me.btnImportRebates.UseVisualStyleBackColor = True
        '
        'btnAddRebateCode
        '
        resources.ApplyResources(Me.btnAddRebateCode, "btnAddRebateCode")
        Me.btnAddRebateCode.Name = "btnAddRebateCode"
        Me.btnAddRebateCode.UseVisualStyleBackColor = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label2.Name = "Label2"
        '
        'ShapeContainer3
        '
        resources.ApplyResources(Me.ShapeContainer3, "ShapeContainer3")
        Me.ShapeContainer3.Name = "ShapeContainer3"
        Me.ShapeContainer3.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape3})
        Me.ShapeContainer3.TabStop = False
        '
        'LineShape3
        '
        resources.ApplyResources(Me.LineShape3, "LineShape3")
        Me.LineShape3.Name = "LineShape3"
        '
        'frmRebateEditor
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.PlInfo)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.btnQuit)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRebateEditor"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.PlInfo.ResumeLayout(False)
        Me.PlInfo.PerformLayout()
        CType(Me.nupVersion, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents btnDeleteDerogationRebates As System.Windows.Forms.Button
    Friend WithEvents btnQuit As System.Windows.Forms.Button
    Friend WithEvents lblDatabases As System.Windows.Forms.Label
    Friend WithEvents ww As SpreadsheetGear.Windows.Forms.WorkbookView
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents lwManufacturers As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents txtComment As System.Windows.Forms.TextBox
    Friend WithEvents lblComment As System.Windows.Forms.Label
    Friend WithEvents dtRebates As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblRebatesDate As System.Windows.Forms.Label
    Friend WithEvents txtManName As System.Windows.Forms.TextBox
    Friend WithEvents lblManName As System.Windows.Forms.Label
    Friend WithEvents txtManCode As System.Windows.Forms.TextBox
    Friend WithEvents lblManCode As System.Windows.Forms.Label
    Friend WithEvents btnDeleteMan As System.Windows.Forms.Button
    Friend WithEvents btnNewMan As System.Windows.Forms.Button
    Friend WithEvents btnCancelMan As System.Windows.Forms.Button
    Friend WithEvents btnSaveMan As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents PlInfo As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ShapeContainer2 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ShapeContainer3 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape3 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineShape6 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineShape5 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineShape4 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents btnAddRebateCode As System.Windows.Forms.Button
    Friend WithEvents btnImportRebates As Button
    Friend WithEvents lblVersion As Label
    Friend WithEvents nupVersion As NumericUpDown
    Friend WithEvents LineShape7 As Microsoft.VisualBasic.PowerPacks.LineShape
End Class
