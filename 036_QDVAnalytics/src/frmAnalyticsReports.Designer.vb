<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAnalyticsReports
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAnalyticsReports))
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.ButtonUsersManual = New System.Windows.Forms.Button()
        Me.ButtonRemoveAllDataSources = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.ButtonViewReport = New System.Windows.Forms.Button()
        Me.ButtonOpenDataSource = New System.Windows.Forms.Button()
        Me.ButtonAddDataSource = New System.Windows.Forms.Button()
        Me.ButtonRemoveDataSource = New System.Windows.Forms.Button()
        Me.ButtonRemoveAllReports = New System.Windows.Forms.Button()
        Me.ButtonBlankDesigner = New System.Windows.Forms.Button()
        Me.ButtonOpenInDesigner = New System.Windows.Forms.Button()
        Me.ButtonRemoveReport = New System.Windows.Forms.Button()
        Me.ButtonAddReport = New System.Windows.Forms.Button()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.ListViewDataSources = New System.Windows.Forms.ListView()
        Me.ColumnDataSourceName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnSourceEstimate = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnVersion = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeadItem = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnDateOfIssue = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnFullPath = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPageMyReports = New System.Windows.Forms.TabPage()
        Me.ListViewReports = New System.Windows.Forms.ListView()
        Me.ColumnFileName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnType = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnPath = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabPageSampleReports = New System.Windows.Forms.TabPage()
        Me.ListViewSamples = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TimerStart = New System.Windows.Forms.Timer(Me.components)
        Me.PanelBottom.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPageMyReports.SuspendLayout()
        Me.TabPageSampleReports.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.ButtonUsersManual)
        Me.PanelBottom.Controls.Add(Me.ButtonRemoveAllDataSources)
        Me.PanelBottom.Controls.Add(Me.Panel3)
        Me.PanelBottom.Controls.Add(Me.ButtonViewReport)
        Me.PanelBottom.Controls.Add(Me.ButtonOpenDataSource)
        Me.PanelBottom.Controls.Add(Me.ButtonAddDataSource)
        Me.PanelBottom.Controls.Add(Me.ButtonRemoveDataSource)
        Me.PanelBottom.Controls.Add(Me.ButtonRemoveAllReports)
        Me.PanelBottom.Controls.Add(Me.ButtonBlankDesigner)
        Me.PanelBottom.Controls.Add(Me.ButtonOpenInDesigner)
        Me.PanelBottom.Controls.Add(Me.ButtonRemoveReport)
        Me.PanelBottom.Controls.Add(Me.ButtonAddReport)
        resources.ApplyResources(Me.PanelBottom, "PanelBottom")
        Me.PanelBottom.Name = "PanelBottom"
        '
        'ButtonUsersManual
        '
        resources.ApplyResources(Me.ButtonUsersManual, "ButtonUsersManual")
        Me.ButtonUsersManual.Name = "ButtonUsersManual"
        Me.ButtonUsersManual.UseVisualStyleBackColor = True
        '
        'ButtonRemoveAllDataSources
        '
        resources.ApplyResources(Me.ButtonRemoveAllDataSources, "ButtonRemoveAllDataSources")
        Me.ButtonRemoveAllDataSources.Name = "ButtonRemoveAllDataSources"
        Me.ButtonRemoveAllDataSources.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.ButtonClose)
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.Name = "Panel3"
        '
        'ButtonClose
        '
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
        'ButtonOpenDataSource
        '
        resources.ApplyResources(Me.ButtonOpenDataSource, "ButtonOpenDataSource")
        Me.ButtonOpenDataSource.Name = "ButtonOpenDataSource"
        Me.ButtonOpenDataSource.UseVisualStyleBackColor = True
        '
        'ButtonAddDataSource
        '
        resources.ApplyResources(Me.ButtonAddDataSource, "ButtonAddDataSource")
        Me.ButtonAddDataSource.Name = "ButtonAddDataSource"
        Me.ButtonAddDataSource.UseVisualStyleBackColor = True
        '
        'ButtonRemoveDataSource
        '
        resources.ApplyResources(Me.ButtonRemoveDataSource, "ButtonRemoveDataSource")
        Me.ButtonRemoveDataSource.Name = "ButtonRemoveDataSource"
        Me.ButtonRemoveDataSource.UseVisualStyleBackColor = True
        '
        'ButtonRemoveAllReports
        '
        resources.ApplyResources(Me.ButtonRemoveAllReports, "ButtonRemoveAllReports")
        Me.ButtonRemoveAllReports.Name = "ButtonRemoveAllReports"
        Me.ButtonRemoveAllReports.UseVisualStyleBackColor = True
        '
        'ButtonBlankDesigner
        '
        resources.ApplyResources(Me.ButtonBlankDesigner, "ButtonBlankDesigner")
        Me.ButtonBlankDesigner.Name = "ButtonBlankDesigner"
        Me.ButtonBlankDesigner.UseVisualStyleBackColor = True
        '
        'ButtonOpenInDesigner
        '
        resources.ApplyResources(Me.ButtonOpenInDesigner, "ButtonOpenInDesigner")
        Me.ButtonOpenInDesigner.Name = "ButtonOpenInDesigner"
        Me.ButtonOpenInDesigner.UseVisualStyleBackColor = True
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
        'SplitContainer1
        '
        resources.ApplyResources(Me.SplitContainer1, "SplitContainer1")
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.ListViewDataSources)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.TabControl1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Label2)
        '
        'ListViewDataSources
        '
        Me.ListViewDataSources.CheckBoxes = True
        Me.ListViewDataSources.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnDataSourceName, Me.ColumnSourceEstimate, Me.ColumnVersion, Me.ColumnHeadItem, Me.ColumnDateOfIssue, Me.ColumnFullPath})
        resources.ApplyResources(Me.ListViewDataSources, "ListViewDataSources")
        Me.ListViewDataSources.FullRowSelect = True
        Me.ListViewDataSources.HideSelection = False
        Me.ListViewDataSources.MultiSelect = False
        Me.ListViewDataSources.Name = "ListViewDataSources"
        Me.ListViewDataSources.UseCompatibleStateImageBehavior = False
        Me.ListViewDataSources.View = System.Windows.Forms.View.Details
        '
        'ColumnDataSourceName
        '
        resources.ApplyResources(Me.ColumnDataSourceName, "ColumnDataSourceName")
        '
        'ColumnSourceEstimate
        '
        resources.ApplyResources(Me.ColumnSourceEstimate, "ColumnSourceEstimate")
        '
        'ColumnVersion
        '
        resources.ApplyResources(Me.ColumnVersion, "ColumnVersion")
        '
        'ColumnHeadItem
        '
        resources.ApplyResources(Me.ColumnHeadItem, "ColumnHeadItem")
        '
        'ColumnDateOfIssue
        '
        resources.ApplyResources(Me.ColumnDateOfIssue, "ColumnDateOfIssue")
        '
        'ColumnFullPath
        '
        resources.ApplyResources(Me.ColumnFullPath, "ColumnFullPath")
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPageMyReports)
        Me.TabControl1.Controls.Add(Me.TabPageSampleReports)
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabPageMyReports
        '
        Me.TabPageMyReports.Controls.Add(Me.ListViewReports)
        resources.ApplyResources(Me.TabPageMyReports, "TabPageMyReports")
        Me.TabPageMyReports.Name = "TabPageMyReports"
        Me.TabPageMyReports.UseVisualStyleBackColor = True
        '
        'ListViewReports
        '
        Me.ListViewReports.BackColor = System.Drawing.SystemColors.Window
        Me.ListViewReports.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnFileName, Me.ColumnType, Me.ColumnPath})
        resources.ApplyResources(Me.ListViewReports, "ListViewReports")
        Me.ListViewReports.FullRowSelect = True
        Me.ListViewReports.HideSelection = False
        Me.ListViewReports.MultiSelect = False
        Me.ListViewReports.Name = "ListViewReports"
        Me.ListViewReports.UseCompatibleStateImageBehavior = False
        Me.ListViewReports.View = System.Windows.Forms.View.Details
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
        Me.TabPageSampleReports.Controls.Add(Me.ListViewSamples)
        resources.ApplyResources(Me.TabPageSampleReports, "TabPageSampleReports")
        Me.TabPageSampleReports.Name = "TabPageSampleReports"
        Me.TabPageSampleReports.UseVisualStyleBackColor = True
        '
        'ListViewSamples
        '
        Me.ListViewSamples.BackColor = System.Drawing.SystemColors.Window
        Me.ListViewSamples.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        resources.ApplyResources(Me.ListViewSamples, "ListViewSamples")
        Me.ListViewSamples.FullRowSelect = True
        Me.ListViewSamples.HideSelection = False
        Me.ListViewSamples.MultiSelect = False
        Me.ListViewSamples.Name = "ListViewSamples"
        Me.ListViewSamples.UseCompatibleStateImageBehavior = False
        Me.ListViewSamples.View = System.Windows.Forms.View.Details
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
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'TimerStart
        '
        '
        'frmAnalyticsReports
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.PanelBottom)
        Me.MinimizeBox = False
        Me.Name = "frmAnalyticsReports"
        Me.PanelBottom.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPageMyReports.ResumeLayout(False)
        Me.TabPageSampleReports.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents ButtonRemoveAllReports As System.Windows.Forms.Button
    Friend WithEvents ButtonBlankDesigner As System.Windows.Forms.Button
    Friend WithEvents ButtonOpenInDesigner As System.Windows.Forms.Button
    Friend WithEvents ButtonViewReport As System.Windows.Forms.Button
    Friend WithEvents ButtonRemoveReport As System.Windows.Forms.Button
    Friend WithEvents ButtonAddReport As System.Windows.Forms.Button
    Friend WithEvents ButtonOpenDataSource As System.Windows.Forms.Button
    Friend WithEvents ButtonAddDataSource As System.Windows.Forms.Button
    Friend WithEvents ButtonRemoveDataSource As System.Windows.Forms.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents ButtonClose As System.Windows.Forms.Button
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents ListViewDataSources As System.Windows.Forms.ListView
    Friend WithEvents ColumnDataSourceName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnSourceEstimate As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnVersion As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeadItem As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnFullPath As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TimerStart As System.Windows.Forms.Timer
    Friend WithEvents ButtonRemoveAllDataSources As System.Windows.Forms.Button
    Friend WithEvents ColumnDateOfIssue As System.Windows.Forms.ColumnHeader
    Friend WithEvents ButtonUsersManual As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPageMyReports As System.Windows.Forms.TabPage
    Friend WithEvents ListViewReports As System.Windows.Forms.ListView
    Friend WithEvents ColumnFileName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnType As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnPath As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabPageSampleReports As System.Windows.Forms.TabPage
    Friend WithEvents ListViewSamples As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
End Class
