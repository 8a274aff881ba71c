<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReports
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmReports))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.ButtonViewReport = New System.Windows.Forms.Button()
        Me.ButtonRemoveAllReports = New System.Windows.Forms.Button()
        Me.ButtonRemoveReport = New System.Windows.Forms.Button()
        Me.ButtonAddReport = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPageMyReports = New System.Windows.Forms.TabPage()
        Me.ListViewMyReports = New System.Windows.Forms.ListView()
        Me.ColumnFileName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnType = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnPath = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabPageSampleReports = New System.Windows.Forms.TabPage()
        Me.ListViewSampleReports = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabPageSelectEstimateAndVersions = New System.Windows.Forms.TabPage()
        Me.TreeListSettings = New DevExpress.XtraTreeList.TreeList()
        Me.FldTake = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.RepositoryItemCheckEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.FldEstimAndVersion = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.FldOpeningComment = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.FldClosingComment = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.FullPathToEstimate = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.VersionIndex = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.IsProgress = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.VersionLetter = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.RepositoryItemCheckEdit2 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.TimerStart = New System.Windows.Forms.Timer(Me.components)
        Me.CollapseNode = New System.Windows.Forms.Timer(Me.components)
        Me.Panel1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPageMyReports.SuspendLayout()
        Me.TabPageSampleReports.SuspendLayout()
        Me.TabPageSelectEstimateAndVersions.SuspendLayout()
        CType(Me.TreeListSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckEdit2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ButtonClose)
        Me.Panel1.Controls.Add(Me.ButtonViewReport)
        Me.Panel1.Controls.Add(Me.ButtonRemoveAllReports)
        Me.Panel1.Controls.Add(Me.ButtonRemoveReport)
        Me.Panel1.Controls.Add(Me.ButtonAddReport)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'ButtonClose
        '
        Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.ButtonClose, "ButtonClose")
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.UseVisualStyleBackColor = True
        '
        'ButtonViewReport
        '
        resources.ApplyResources(Me.ButtonViewReport, "ButtonViewReport")
        Me.ButtonViewReport.Name = "ButtonViewReport"
        Me.ButtonViewReport.UseVisualStyleBackColor = True
        '
        'ButtonRemoveAllReports
        '
        resources.ApplyResources(Me.ButtonRemoveAllReports, "ButtonRemoveAllReports")
        Me.ButtonRemoveAllReports.Name = "ButtonRemoveAllReports"
        Me.ButtonRemoveAllReports.UseVisualStyleBackColor = True
        '
        'ButtonRemoveReport
        '
        resources.ApplyResources(Me.ButtonRemoveReport, "ButtonRemoveReport")
        Me.ButtonRemoveReport.Name = "ButtonRemoveReport"
        Me.ButtonRemoveReport.UseVisualStyleBackColor = True
        '
        'ButtonAddReport
        '
        resources.ApplyResources(Me.ButtonAddReport, "ButtonAddReport")
        Me.ButtonAddReport.Name = "ButtonAddReport"
        Me.ButtonAddReport.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPageMyReports)
        Me.TabControl1.Controls.Add(Me.TabPageSampleReports)
        Me.TabControl1.Controls.Add(Me.TabPageSelectEstimateAndVersions)
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabPageMyReports
        '
        Me.TabPageMyReports.Controls.Add(Me.ListViewMyReports)
        resources.ApplyResources(Me.TabPageMyReports, "TabPageMyReports")
        Me.TabPageMyReports.Name = "TabPageMyReports"
        Me.TabPageMyReports.UseVisualStyleBackColor = True
        '
        'ListViewMyReports
        '
        Me.ListViewMyReports.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnFileName, Me.ColumnType, Me.ColumnPath})
        resources.ApplyResources(Me.ListViewMyReports, "ListViewMyReports")
        Me.ListViewMyReports.FullRowSelect = True
        Me.ListViewMyReports.HideSelection = False
        Me.ListViewMyReports.MultiSelect = False
        Me.ListViewMyReports.Name = "ListViewMyReports"
        Me.ListViewMyReports.UseCompatibleStateImageBehavior = False
        Me.ListViewMyReports.View = System.Windows.Forms.View.Details
        '
        'ColumnFileName
        '
        resources.ApplyResources(Me.ColumnFileName, "ColumnFileName")
        '
        'ColumnType
        '
        resources.ApplyResources(Me.ColumnType, "ColumnType")
        '
        'ColumnPath
        '
        resources.ApplyResources(Me.ColumnPath, "ColumnPath")
        '
        'TabPageSampleReports
        '
        Me.TabPageSampleReports.Controls.Add(Me.ListViewSampleReports)
        resources.ApplyResources(Me.TabPageSampleReports, "TabPageSampleReports")
        Me.TabPageSampleReports.Name = "TabPageSampleReports"
        Me.TabPageSampleReports.UseVisualStyleBackColor = True
        '
        'ListViewSampleReports
        '
        Me.ListViewSampleReports.BackColor = System.Drawing.SystemColors.Window
        Me.ListViewSampleReports.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        resources.ApplyResources(Me.ListViewSampleReports, "ListViewSampleReports")
        Me.ListViewSampleReports.FullRowSelect = True
        Me.ListViewSampleReports.HideSelection = False
        Me.ListViewSampleReports.MultiSelect = False
        Me.ListViewSampleReports.Name = "ListViewSampleReports"
        Me.ListViewSampleReports.UseCompatibleStateImageBehavior = False
        Me.ListViewSampleReports.View = System.Windows.Forms.View.Details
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
        'TabPageSelectEstimateAndVersions
        '
        Me.TabPageSelectEstimateAndVersions.Controls.Add(Me.TreeListSettings)
        resources.ApplyResources(Me.TabPageSelectEstimateAndVersions, "TabPageSelectEstimateAndVersions")
        Me.TabPageSelectEstimateAndVersions.Name = "TabPageSelectEstimateAndVersions"
        Me.TabPageSelectEstimateAndVersions.UseVisualStyleBackColor = True
        '
        'TreeListSettings
        '
        Me.TreeListSettings.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {Me.FldTake, Me.FldEstimAndVersion, Me.FldOpeningComment, Me.FldClosingComment, Me.FullPathToEstimate, Me.VersionIndex, Me.IsProgress, Me.VersionLetter})
        Me.TreeListSettings.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.TreeListSettings, "TreeListSettings")
        Me.TreeListSettings.Name = "TreeListSettings"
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
        'FldEstimAndVersion
        '
        Me.FldEstimAndVersion.AppearanceHeader.Font = CType(resources.GetObject("FldEstimAndVersion.AppearanceHeader.Font"), System.Drawing.Font)
        Me.FldEstimAndVersion.AppearanceHeader.Options.UseFont = True
        resources.ApplyResources(Me.FldEstimAndVersion, "FldEstimAndVersion")
        Me.FldEstimAndVersion.FieldName = "EstimAndVersion"
        Me.FldEstimAndVersion.Name = "FldEstimAndVersion"
        Me.FldEstimAndVersion.OptionsColumn.AllowEdit = False
        Me.FldEstimAndVersion.OptionsColumn.AllowMove = False
        Me.FldEstimAndVersion.OptionsColumn.AllowMoveToCustomizationForm = False
        Me.FldEstimAndVersion.OptionsColumn.AllowSort = False
        Me.FldEstimAndVersion.OptionsColumn.ReadOnly = True
        '
        'FldOpeningComment
        '
        resources.ApplyResources(Me.FldOpeningComment, "FldOpeningComment")
        Me.FldOpeningComment.FieldName = "OpeningComment"
        Me.FldOpeningComment.Name = "FldOpeningComment"
        Me.FldOpeningComment.OptionsColumn.AllowEdit = False
        Me.FldOpeningComment.OptionsColumn.AllowMove = False
        Me.FldOpeningComment.OptionsColumn.AllowMoveToCustomizationForm = False
        Me.FldOpeningComment.OptionsColumn.AllowSort = False
        Me.FldOpeningComment.OptionsColumn.ReadOnly = True
        '
        'FldClosingComment
        '
        resources.ApplyResources(Me.FldClosingComment, "FldClosingComment")
        Me.FldClosingComment.FieldName = "ClosingComment"
        Me.FldClosingComment.Name = "FldClosingComment"
        Me.FldClosingComment.OptionsColumn.AllowEdit = False
        Me.FldClosingComment.OptionsColumn.AllowMove = False
        Me.FldClosingComment.OptionsColumn.AllowMoveToCustomizationForm = False
        Me.FldClosingComment.OptionsColumn.AllowSort = False
        Me.FldClosingComment.OptionsColumn.ReadOnly = True
        '
        'FullPathToEstimate
        '
        resources.ApplyResources(Me.FullPathToEstimate, "FullPathToEstimate")
        Me.FullPathToEstimate.FieldName = "FullPathToEstimate"
        Me.FullPathToEstimate.Name = "FullPathToEstimate"
        Me.FullPathToEstimate.OptionsColumn.AllowEdit = False
        Me.FullPathToEstimate.OptionsColumn.AllowMove = False
        Me.FullPathToEstimate.OptionsColumn.AllowMoveToCustomizationForm = False
        Me.FullPathToEstimate.OptionsColumn.AllowSort = False
        Me.FullPathToEstimate.OptionsColumn.ReadOnly = True
        '
        'VersionIndex
        '
        resources.ApplyResources(Me.VersionIndex, "VersionIndex")
        Me.VersionIndex.FieldName = "VersionIndex"
        Me.VersionIndex.Name = "VersionIndex"
        Me.VersionIndex.OptionsColumn.AllowEdit = False
        Me.VersionIndex.OptionsColumn.AllowFocus = False
        Me.VersionIndex.OptionsColumn.AllowMove = False
        Me.VersionIndex.OptionsColumn.AllowMoveToCustomizationForm = False
        Me.VersionIndex.OptionsColumn.AllowSize = False
        Me.VersionIndex.OptionsColumn.AllowSort = False
        Me.VersionIndex.OptionsColumn.FixedWidth = True
        '
        'IsProgress
        '
        resources.ApplyResources(Me.IsProgress, "IsProgress")
        Me.IsProgress.FieldName = "IsProgress"
        Me.IsProgress.Name = "IsProgress"
        Me.IsProgress.OptionsColumn.AllowEdit = False
        Me.IsProgress.OptionsColumn.AllowFocus = False
        Me.IsProgress.OptionsColumn.AllowMove = False
        Me.IsProgress.OptionsColumn.AllowMoveToCustomizationForm = False
        Me.IsProgress.OptionsColumn.AllowSize = False
        Me.IsProgress.OptionsColumn.AllowSort = False
        Me.IsProgress.OptionsColumn.FixedWidth = True
        '
        'VersionLetter
        '
        resources.ApplyResources(Me.VersionLetter, "VersionLetter")
        Me.VersionLetter.FieldName = "VersionLetter"
        Me.VersionLetter.Name = "VersionLetter"
        Me.VersionLetter.OptionsColumn.AllowEdit = False
        Me.VersionLetter.OptionsColumn.AllowFocus = False
        Me.VersionLetter.OptionsColumn.AllowMove = False
        Me.VersionLetter.OptionsColumn.AllowMoveToCustomizationForm = False
        Me.VersionLetter.OptionsColumn.AllowSize = False
        Me.VersionLetter.OptionsColumn.AllowSort = False
        Me.VersionLetter.OptionsColumn.FixedWidth = True
        '
        'RepositoryItemCheckEdit2
        '
        resources.ApplyResources(Me.RepositoryItemCheckEdit2, "RepositoryItemCheckEdit2")
        Me.RepositoryItemCheckEdit2.Name = "RepositoryItemCheckEdit2"
        '
        'CollapseNode
        '
        Me.CollapseNode.Interval = 200
        '
        'frmReports
        '
        Me.AcceptButton = Me.ButtonViewReport
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonClose
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Panel1)
        Me.MinimizeBox = False
        Me.Name = "frmReports"
        Me.Panel1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPageMyReports.ResumeLayout(False)
        Me.TabPageSampleReports.ResumeLayout(False)
        Me.TabPageSelectEstimateAndVersions.ResumeLayout(False)
        CType(Me.TreeListSettings, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckEdit2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As Panel
    Friend WithEvents ButtonViewReport As Button
    Friend WithEvents ButtonRemoveAllReports As Button
    Friend WithEvents ButtonRemoveReport As Button
    Friend WithEvents ButtonAddReport As Button
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPageMyReports As TabPage
    Friend WithEvents TabPageSampleReports As TabPage
    Friend WithEvents ButtonClose As Button
    Friend WithEvents ListViewMyReports As ListView
    Friend WithEvents ColumnFileName As ColumnHeader
    Friend WithEvents ColumnType As ColumnHeader
    Friend WithEvents ColumnPath As ColumnHeader
    Friend WithEvents ListViewSampleReports As ListView
    Friend WithEvents ColumnHeader1 As ColumnHeader
    Friend WithEvents ColumnHeader2 As ColumnHeader
    Friend WithEvents ColumnHeader3 As ColumnHeader
    Friend WithEvents TimerStart As Timer
    Friend WithEvents TabPageSelectEstimateAndVersions As TabPage
    Friend WithEvents TreeListSettings As DevExpress.XtraTreeList.TreeList
    Friend WithEvents FldTake As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents RepositoryItemCheckEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents FldEstimAndVersion As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents FldOpeningComment As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents FldClosingComment As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents RepositoryItemCheckEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents FullPathToEstimate As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents VersionIndex As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents IsProgress As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents CollapseNode As Timer
    Friend WithEvents VersionLetter As DevExpress.XtraTreeList.Columns.TreeListColumn
End Class
