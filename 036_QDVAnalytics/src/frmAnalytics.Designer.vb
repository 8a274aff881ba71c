<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmAnalytics
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAnalytics))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabWBS = New System.Windows.Forms.TabPage()
        Me.WorkbookView1 = New SpreadsheetGear.Windows.Forms.WorkbookView()
        Me.TabFields = New System.Windows.Forms.TabPage()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.ButtonUnSelectReportOnlyColumns = New System.Windows.Forms.Button()
        Me.ComboBoxGroupsStatus = New System.Windows.Forms.ComboBox()
        Me.ButtonUnselectSellingPriceFields = New System.Windows.Forms.Button()
        Me.ButtonSelectFieldsUsedInReport = New System.Windows.Forms.Button()
        Me.ButtonLoadConfiguration = New System.Windows.Forms.Button()
        Me.ButtonSaveConfiguration = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TreeListSettings = New DevExpress.XtraTreeList.TreeList()
        Me.FldTake = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.RepositoryItemCheckEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.FldID = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.FldName = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.FldType = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.FldAllLevels = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.RepositoryItemCheckEdit2 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.TimerStart = New System.Windows.Forms.Timer(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.ButtonReportingEngine = New System.Windows.Forms.Button()
        Me.ButtonSaveDataSourceAs = New System.Windows.Forms.Button()
        Me.ButtonBuildDataSource = New System.Windows.Forms.Button()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.TabControl1.SuspendLayout()
        Me.TabWBS.SuspendLayout()
        Me.TabFields.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.TreeListSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckEdit2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel5.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabWBS)
        Me.TabControl1.Controls.Add(Me.TabFields)
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabWBS
        '
        Me.TabWBS.Controls.Add(Me.WorkbookView1)
        resources.ApplyResources(Me.TabWBS, "TabWBS")
        Me.TabWBS.Name = "TabWBS"
        Me.TabWBS.UseVisualStyleBackColor = True
        '
        'WorkbookView1
        '
        Me.WorkbookView1.AllowChartExplorer = False
        Me.WorkbookView1.AllowEditCommands = False
        Me.WorkbookView1.AllowRangeExplorer = False
        Me.WorkbookView1.AllowShapeExplorer = False
        Me.WorkbookView1.AllowWorkbookDesigner = False
        Me.WorkbookView1.AllowWorkbookExplorer = False
        resources.ApplyResources(Me.WorkbookView1, "WorkbookView1")
        Me.WorkbookView1.FormulaBar = Nothing
        Me.WorkbookView1.Name = "WorkbookView1"
        Me.WorkbookView1.WorkbookSetState = resources.GetString("WorkbookView1.WorkbookSetState")
        '
        'TabFields
        '
        Me.TabFields.Controls.Add(Me.Panel2)
        Me.TabFields.Controls.Add(Me.Panel1)
        resources.ApplyResources(Me.TabFields, "TabFields")
        Me.TabFields.Name = "TabFields"
        Me.TabFields.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.ButtonUnSelectReportOnlyColumns)
        Me.Panel2.Controls.Add(Me.ComboBoxGroupsStatus)
        Me.Panel2.Controls.Add(Me.ButtonUnselectSellingPriceFields)
        Me.Panel2.Controls.Add(Me.ButtonSelectFieldsUsedInReport)
        Me.Panel2.Controls.Add(Me.ButtonLoadConfiguration)
        Me.Panel2.Controls.Add(Me.ButtonSaveConfiguration)
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'ButtonUnSelectReportOnlyColumns
        '
        resources.ApplyResources(Me.ButtonUnSelectReportOnlyColumns, "ButtonUnSelectReportOnlyColumns")
        Me.ButtonUnSelectReportOnlyColumns.Name = "ButtonUnSelectReportOnlyColumns"
        Me.ButtonUnSelectReportOnlyColumns.UseVisualStyleBackColor = True
        '
        'ComboBoxGroupsStatus
        '
        Me.ComboBoxGroupsStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxGroupsStatus.FormattingEnabled = True
        Me.ComboBoxGroupsStatus.Items.AddRange(New Object() {resources.GetString("ComboBoxGroupsStatus.Items"), resources.GetString("ComboBoxGroupsStatus.Items1")})
        resources.ApplyResources(Me.ComboBoxGroupsStatus, "ComboBoxGroupsStatus")
        Me.ComboBoxGroupsStatus.Name = "ComboBoxGroupsStatus"
        '
        'ButtonUnselectSellingPriceFields
        '
        resources.ApplyResources(Me.ButtonUnselectSellingPriceFields, "ButtonUnselectSellingPriceFields")
        Me.ButtonUnselectSellingPriceFields.Name = "ButtonUnselectSellingPriceFields"
        Me.ButtonUnselectSellingPriceFields.UseVisualStyleBackColor = True
        '
        'ButtonSelectFieldsUsedInReport
        '
        resources.ApplyResources(Me.ButtonSelectFieldsUsedInReport, "ButtonSelectFieldsUsedInReport")
        Me.ButtonSelectFieldsUsedInReport.Name = "ButtonSelectFieldsUsedInReport"
        Me.ButtonSelectFieldsUsedInReport.UseVisualStyleBackColor = True
        '
        'ButtonLoadConfiguration
        '
        resources.ApplyResources(Me.ButtonLoadConfiguration, "ButtonLoadConfiguration")
        Me.ButtonLoadConfiguration.Name = "ButtonLoadConfiguration"
        Me.ButtonLoadConfiguration.UseVisualStyleBackColor = True
        '
        'ButtonSaveConfiguration
        '
        resources.ApplyResources(Me.ButtonSaveConfiguration, "ButtonSaveConfiguration")
        Me.ButtonSaveConfiguration.Name = "ButtonSaveConfiguration"
        Me.ButtonSaveConfiguration.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.TreeListSettings)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'TreeListSettings
        '
        Me.TreeListSettings.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {Me.FldTake, Me.FldID, Me.FldName, Me.FldType, Me.FldAllLevels})
        Me.TreeListSettings.DataSource = Nothing
        resources.ApplyResources(Me.TreeListSettings, "TreeListSettings")
        Me.TreeListSettings.Name = "TreeListSettings"
        Me.TreeListSettings.OptionsFilter.DefaultFilterEditorView = DevExpress.XtraEditors.FilterEditorViewMode.Table
        Me.TreeListSettings.OptionsFilter.ExpandNodesOnFiltering = True
        Me.TreeListSettings.OptionsFilter.FilterMode = DevExpress.XtraTreeList.FilterMode.Smart
        Me.TreeListSettings.OptionsFilter.ShowAllValuesInFilterPopup = True
        Me.TreeListSettings.OptionsFind.AlwaysVisible = True
        Me.TreeListSettings.OptionsFind.FindMode = DevExpress.XtraTreeList.FindMode.Always
        Me.TreeListSettings.OptionsFind.ShowClearButton = False
        Me.TreeListSettings.OptionsFind.ShowFindButton = False
        Me.TreeListSettings.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemCheckEdit1, Me.RepositoryItemCheckEdit2})
        '
        'FldTake
        '
        resources.ApplyResources(Me.FldTake, "FldTake")
        Me.FldTake.ColumnEdit = Me.RepositoryItemCheckEdit1
        Me.FldTake.FieldName = "FldTake"
        Me.FldTake.Name = "FldTake"
        Me.FldTake.OptionsColumn.AllowMove = False
        Me.FldTake.OptionsColumn.AllowMoveToCustomizationForm = False
        Me.FldTake.OptionsColumn.AllowSize = False
        Me.FldTake.OptionsColumn.AllowSort = False
        Me.FldTake.OptionsColumn.FixedWidth = True
        '
        'RepositoryItemCheckEdit1
        '
        resources.ApplyResources(Me.RepositoryItemCheckEdit1, "RepositoryItemCheckEdit1")
        Me.RepositoryItemCheckEdit1.Name = "RepositoryItemCheckEdit1"
        '
        'FldID
        '
        Me.FldID.AppearanceHeader.Font = CType(resources.GetObject("FldID.AppearanceHeader.Font"), System.Drawing.Font)
        Me.FldID.AppearanceHeader.Options.UseFont = True
        resources.ApplyResources(Me.FldID, "FldID")
        Me.FldID.FieldName = "FldID"
        Me.FldID.Name = "FldID"
        Me.FldID.OptionsColumn.AllowEdit = False
        Me.FldID.OptionsColumn.AllowMove = False
        Me.FldID.OptionsColumn.AllowMoveToCustomizationForm = False
        Me.FldID.OptionsColumn.AllowSize = False
        Me.FldID.OptionsColumn.AllowSort = False
        Me.FldID.OptionsColumn.FixedWidth = True
        Me.FldID.OptionsColumn.ReadOnly = True
        '
        'FldName
        '
        resources.ApplyResources(Me.FldName, "FldName")
        Me.FldName.FieldName = "FldName"
        Me.FldName.Name = "FldName"
        Me.FldName.OptionsColumn.AllowEdit = False
        Me.FldName.OptionsColumn.AllowMove = False
        Me.FldName.OptionsColumn.AllowMoveToCustomizationForm = False
        Me.FldName.OptionsColumn.AllowSize = False
        Me.FldName.OptionsColumn.AllowSort = False
        Me.FldName.OptionsColumn.FixedWidth = True
        Me.FldName.OptionsColumn.ReadOnly = True
        '
        'FldType
        '
        resources.ApplyResources(Me.FldType, "FldType")
        Me.FldType.FieldName = "FldType"
        Me.FldType.Name = "FldType"
        Me.FldType.OptionsColumn.AllowEdit = False
        Me.FldType.OptionsColumn.AllowMove = False
        Me.FldType.OptionsColumn.AllowMoveToCustomizationForm = False
        Me.FldType.OptionsColumn.AllowSize = False
        Me.FldType.OptionsColumn.AllowSort = False
        Me.FldType.OptionsColumn.FixedWidth = True
        Me.FldType.OptionsColumn.ReadOnly = True
        '
        'FldAllLevels
        '
        resources.ApplyResources(Me.FldAllLevels, "FldAllLevels")
        Me.FldAllLevels.ColumnEdit = Me.RepositoryItemCheckEdit2
        Me.FldAllLevels.FieldName = "FldAllLevels"
        Me.FldAllLevels.Name = "FldAllLevels"
        Me.FldAllLevels.OptionsColumn.AllowMove = False
        Me.FldAllLevels.OptionsColumn.AllowMoveToCustomizationForm = False
        Me.FldAllLevels.OptionsColumn.AllowSize = False
        Me.FldAllLevels.OptionsColumn.AllowSort = False
        Me.FldAllLevels.OptionsColumn.FixedWidth = True
        '
        'RepositoryItemCheckEdit2
        '
        resources.ApplyResources(Me.RepositoryItemCheckEdit2, "RepositoryItemCheckEdit2")
        Me.RepositoryItemCheckEdit2.Name = "RepositoryItemCheckEdit2"
        '
        'TimerStart
        '
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.ButtonReportingEngine)
        Me.Panel5.Controls.Add(Me.ButtonSaveDataSourceAs)
        Me.Panel5.Controls.Add(Me.ButtonBuildDataSource)
        Me.Panel5.Controls.Add(Me.Panel6)
        resources.ApplyResources(Me.Panel5, "Panel5")
        Me.Panel5.Name = "Panel5"
        '
        'ButtonReportingEngine
        '
        resources.ApplyResources(Me.ButtonReportingEngine, "ButtonReportingEngine")
        Me.ButtonReportingEngine.Name = "ButtonReportingEngine"
        Me.ButtonReportingEngine.UseVisualStyleBackColor = True
        '
        'ButtonSaveDataSourceAs
        '
        resources.ApplyResources(Me.ButtonSaveDataSourceAs, "ButtonSaveDataSourceAs")
        Me.ButtonSaveDataSourceAs.Name = "ButtonSaveDataSourceAs"
        Me.ButtonSaveDataSourceAs.UseVisualStyleBackColor = True
        '
        'ButtonBuildDataSource
        '
        resources.ApplyResources(Me.ButtonBuildDataSource, "ButtonBuildDataSource")
        Me.ButtonBuildDataSource.Name = "ButtonBuildDataSource"
        Me.ButtonBuildDataSource.UseVisualStyleBackColor = True
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.ButtonClose)
        resources.ApplyResources(Me.Panel6, "Panel6")
        Me.Panel6.Name = "Panel6"
        '
        'ButtonClose
        '
        resources.ApplyResources(Me.ButtonClose, "ButtonClose")
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.UseVisualStyleBackColor = True
        '
        'frmAnalytics
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.Label1)
        Me.MinimizeBox = False
        Me.Name = "frmAnalytics"
        Me.ShowInTaskbar = False
        Me.TabControl1.ResumeLayout(False)
        Me.TabWBS.ResumeLayout(False)
        Me.TabFields.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me.TreeListSettings, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckEdit2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel5.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabWBS As TabPage
    Friend WithEvents WorkbookView1 As SpreadsheetGear.Windows.Forms.WorkbookView
    Friend WithEvents TabFields As TabPage
    Friend WithEvents Panel1 As Panel
    Friend WithEvents TreeListSettings As DevExpress.XtraTreeList.TreeList
    Friend WithEvents FldID As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents FldName As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents FldTake As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents RepositoryItemCheckEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents FldType As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents FldAllLevels As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents RepositoryItemCheckEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents TimerStart As Timer
    Friend WithEvents Label1 As Label
    Friend WithEvents Panel5 As Panel
    Friend WithEvents Panel6 As Panel
    Friend WithEvents ButtonClose As Button
    Friend WithEvents ButtonBuildDataSource As Button
    Friend WithEvents ButtonSaveDataSourceAs As Button
    Friend WithEvents ButtonReportingEngine As Button
    Friend WithEvents Panel2 As Panel
    Friend WithEvents ButtonLoadConfiguration As Button
    Friend WithEvents ButtonSaveConfiguration As Button
    Friend WithEvents ButtonSelectFieldsUsedInReport As Button
    Friend WithEvents ButtonUnselectSellingPriceFields As Button
    Friend WithEvents ComboBoxGroupsStatus As ComboBox
    Friend WithEvents ButtonUnSelectReportOnlyColumns As Button
End Class
