<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFormulaEditor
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFormulaEditor))
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.PanelFormula = New System.Windows.Forms.Panel()
        Me.LblResearch = New System.Windows.Forms.Label()
        Me.TxbSearch = New System.Windows.Forms.TextBox()
        Me.btnInfo1 = New Elegant.Ui.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblFormula = New System.Windows.Forms.Label()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lblText1 = New System.Windows.Forms.Label()
        Me.lblText = New System.Windows.Forms.Label()
        Me.txtFormula = New System.Windows.Forms.TextBox()
        Me.btnInfo = New Elegant.Ui.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PanelRule = New System.Windows.Forms.Panel()
        Me.BtnDeleteRule = New System.Windows.Forms.Button()
        Me.cmbRule = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.PanelFormat = New System.Windows.Forms.Panel()
        Me.lblConditionalFormat = New System.Windows.Forms.Label()
        Me.btnClearFormat = New System.Windows.Forms.Button()
        Me.BtnFormat = New System.Windows.Forms.Button()
        Me.MyWorkbookView1 = New MelneRia.MyWorkbookView()
        Me.PanelFilter = New System.Windows.Forms.Panel()
        Me.ChbTotals = New System.Windows.Forms.CheckBox()
        Me.ChbMinutes = New System.Windows.Forms.CheckBox()
        Me.ChbBranches = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.PanelFormula.SuspendLayout()
        Me.PanelRule.SuspendLayout()
        Me.PanelFormat.SuspendLayout()
        Me.PanelFilter.SuspendLayout()
        Me.SuspendLayout()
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
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel1.Controls.Add(Me.PanelFormula, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.PanelRule, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.PanelFormat, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.PanelFilter, 0, 2)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'PanelFormula
        '
        Me.PanelFormula.Controls.Add(Me.LblResearch)
        Me.PanelFormula.Controls.Add(Me.TxbSearch)
        Me.PanelFormula.Controls.Add(Me.btnInfo1)
        Me.PanelFormula.Controls.Add(Me.Label2)
        Me.PanelFormula.Controls.Add(Me.lblFormula)
        Me.PanelFormula.Controls.Add(Me.ListView1)
        Me.PanelFormula.Controls.Add(Me.lblText1)
        Me.PanelFormula.Controls.Add(Me.lblText)
        Me.PanelFormula.Controls.Add(Me.txtFormula)
        Me.PanelFormula.Controls.Add(Me.btnInfo)
        Me.PanelFormula.Controls.Add(Me.Label1)
        resources.ApplyResources(Me.PanelFormula, "PanelFormula")
        Me.PanelFormula.Name = "PanelFormula"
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
        Me.btnInfo1.Id = "4f1bc021-39de-4aa3-b25d-c14114454b9c"
        Me.btnInfo1.Name = "btnInfo1"
        Me.btnInfo1.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo1.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo1.UseVisualThemeForBackground = False
        Me.btnInfo1.UseVisualThemeForForeground = False
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label2.Name = "Label2"
        '
        'lblFormula
        '
        resources.ApplyResources(Me.lblFormula, "lblFormula")
        Me.lblFormula.Name = "lblFormula"
        '
        'ListView1
        '
        Me.ListView1.Activation = System.Windows.Forms.ItemActivation.OneClick
        resources.ApplyResources(Me.ListView1, "ListView1")
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4})
        Me.ListView1.FullRowSelect = True
        Me.ListView1.HideSelection = False
        Me.ListView1.Items.AddRange(New System.Windows.Forms.ListViewItem() {CType(resources.GetObject("ListView1.Items"), System.Windows.Forms.ListViewItem)})
        Me.ListView1.MultiSelect = False
        Me.ListView1.Name = "ListView1"
        Me.ListView1.ShowItemToolTips = True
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
        'lblText1
        '
        resources.ApplyResources(Me.lblText1, "lblText1")
        Me.lblText1.BackColor = System.Drawing.SystemColors.Info
        Me.lblText1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblText1.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.lblText1.Name = "lblText1"
        '
        'lblText
        '
        resources.ApplyResources(Me.lblText, "lblText")
        Me.lblText.BackColor = System.Drawing.SystemColors.Info
        Me.lblText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblText.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.lblText.Name = "lblText"
        '
        'txtFormula
        '
        resources.ApplyResources(Me.txtFormula, "txtFormula")
        Me.txtFormula.Name = "txtFormula"
        '
        'btnInfo
        '
        resources.ApplyResources(Me.btnInfo, "btnInfo")
        Me.btnInfo.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfo.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.btnInfo.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo.Id = "47dbf5a3-8775-4796-badc-0dfe6720e511"
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo.UseVisualThemeForBackground = False
        Me.btnInfo.UseVisualThemeForForeground = False
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label1.Name = "Label1"
        '
        'PanelRule
        '
        Me.PanelRule.Controls.Add(Me.BtnDeleteRule)
        Me.PanelRule.Controls.Add(Me.cmbRule)
        Me.PanelRule.Controls.Add(Me.Label3)
        resources.ApplyResources(Me.PanelRule, "PanelRule")
        Me.PanelRule.Name = "PanelRule"
        '
        'BtnDeleteRule
        '
        resources.ApplyResources(Me.BtnDeleteRule, "BtnDeleteRule")
        Me.BtnDeleteRule.Name = "BtnDeleteRule"
        Me.BtnDeleteRule.UseVisualStyleBackColor = True
        '
        'cmbRule
        '
        resources.ApplyResources(Me.cmbRule, "cmbRule")
        Me.cmbRule.FormattingEnabled = True
        Me.cmbRule.Items.AddRange(New Object() {resources.GetString("cmbRule.Items")})
        Me.cmbRule.Name = "cmbRule"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label3.Name = "Label3"
        '
        'PanelFormat
        '
        Me.PanelFormat.Controls.Add(Me.lblConditionalFormat)
        Me.PanelFormat.Controls.Add(Me.btnClearFormat)
        Me.PanelFormat.Controls.Add(Me.BtnFormat)
        Me.PanelFormat.Controls.Add(Me.MyWorkbookView1)
        resources.ApplyResources(Me.PanelFormat, "PanelFormat")
        Me.PanelFormat.Name = "PanelFormat"
        '
        'lblConditionalFormat
        '
        resources.ApplyResources(Me.lblConditionalFormat, "lblConditionalFormat")
        Me.lblConditionalFormat.BackColor = System.Drawing.SystemColors.Window
        Me.lblConditionalFormat.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblConditionalFormat.Name = "lblConditionalFormat"
        '
        'btnClearFormat
        '
        resources.ApplyResources(Me.btnClearFormat, "btnClearFormat")
        Me.btnClearFormat.Name = "btnClearFormat"
        Me.btnClearFormat.UseVisualStyleBackColor = True
        '
        'BtnFormat
        '
        resources.ApplyResources(Me.BtnFormat, "BtnFormat")
        Me.BtnFormat.Name = "BtnFormat"
        Me.BtnFormat.UseVisualStyleBackColor = True
        '
        'MyWorkbookView1
        '
        Me.MyWorkbookView1.AllowChartExplorer = False
        Me.MyWorkbookView1.AllowEditCommands = False
        Me.MyWorkbookView1.AllowRangeExplorer = False
        Me.MyWorkbookView1.AllowShapeExplorer = False
        Me.MyWorkbookView1.AllowWorkbookDesigner = False
        Me.MyWorkbookView1.AllowWorkbookExplorer = False
        resources.ApplyResources(Me.MyWorkbookView1, "MyWorkbookView1")
        Me.MyWorkbookView1.DisplayReference = "A1:C3"
        Me.MyWorkbookView1.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.MyWorkbookView1.FormulaBar = Nothing
        Me.MyWorkbookView1.Name = "MyWorkbookView1"
        Me.MyWorkbookView1.WorkbookSetState = resources.GetString("MyWorkbookView1.WorkbookSetState")
        '
        'PanelFilter
        '
        Me.PanelFilter.Controls.Add(Me.ChbTotals)
        Me.PanelFilter.Controls.Add(Me.ChbMinutes)
        Me.PanelFilter.Controls.Add(Me.ChbBranches)
        Me.PanelFilter.Controls.Add(Me.Label4)
        resources.ApplyResources(Me.PanelFilter, "PanelFilter")
        Me.PanelFilter.Name = "PanelFilter"
        '
        'ChbTotals
        '
        resources.ApplyResources(Me.ChbTotals, "ChbTotals")
        Me.ChbTotals.Name = "ChbTotals"
        Me.ChbTotals.UseVisualStyleBackColor = True
        '
        'ChbMinutes
        '
        resources.ApplyResources(Me.ChbMinutes, "ChbMinutes")
        Me.ChbMinutes.Name = "ChbMinutes"
        Me.ChbMinutes.UseVisualStyleBackColor = True
        '
        'ChbBranches
        '
        resources.ApplyResources(Me.ChbBranches, "ChbBranches")
        Me.ChbBranches.Name = "ChbBranches"
        Me.ChbBranches.UseVisualStyleBackColor = True
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label4.Name = "Label4"
        '
        'Timer1
        '
        '
        'frmFormulaEditor
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFormulaEditor"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.PanelFormula.ResumeLayout(False)
        Me.PanelFormula.PerformLayout()
        Me.PanelRule.ResumeLayout(False)
        Me.PanelRule.PerformLayout()
        Me.PanelFormat.ResumeLayout(False)
        Me.PanelFormat.PerformLayout()
        Me.PanelFilter.ResumeLayout(False)
        Me.PanelFilter.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents Timer1 As Timer
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents PanelFormula As Panel
    Friend WithEvents LblResearch As Label
    Friend WithEvents TxbSearch As TextBox
    Friend WithEvents btnInfo1 As Elegant.Ui.Button
    Friend WithEvents Label2 As Label
    Friend WithEvents lblFormula As Label
    Friend WithEvents ListView1 As ListView
    Friend WithEvents ColumnHeader1 As ColumnHeader
    Friend WithEvents ColumnHeader2 As ColumnHeader
    Friend WithEvents ColumnHeader3 As ColumnHeader
    Friend WithEvents ColumnHeader4 As ColumnHeader
    Friend WithEvents lblText1 As Label
    Friend WithEvents lblText As Label
    Friend WithEvents txtFormula As TextBox
    Friend WithEvents btnInfo As Elegant.Ui.Button
    Friend WithEvents Label1 As Label
    Friend WithEvents PanelRule As Panel
    Friend WithEvents Label3 As Label
    Friend WithEvents cmbRule As ComboBox
    Friend WithEvents BtnDeleteRule As Button
    Friend WithEvents PanelFormat As Panel
    Friend WithEvents lblConditionalFormat As Label
    Friend WithEvents btnClearFormat As Button
    Friend WithEvents BtnFormat As Button
    Friend WithEvents MyWorkbookView1 As MyWorkbookView
    Friend WithEvents PanelFilter As Panel
    Friend WithEvents ChbTotals As CheckBox
    Friend WithEvents ChbMinutes As CheckBox
    Friend WithEvents ChbBranches As CheckBox
    Friend WithEvents Label4 As Label
End Class
