Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFeedBaseFromEstimates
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFeedBaseFromEstimates))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.ButtonDeselectAll = New System.Windows.Forms.Button()
        Me.ButtonSelectAll = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.ButtonRemoveAllReports = New System.Windows.Forms.Button()
        Me.ButtonRemoveReport = New System.Windows.Forms.Button()
        Me.ButtonAddEstimate = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.ButtonImport = New System.Windows.Forms.Button()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.ListViewDataSources = New System.Windows.Forms.ListView()
        Me.ColumnInternalName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPageOpenedEstimates = New System.Windows.Forms.TabPage()
        Me.ListViewReports = New System.Windows.Forms.ListView()
        Me.ColumnName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabPageForeignEstimates = New System.Windows.Forms.TabPage()
        Me.ListViewSamples = New System.Windows.Forms.ListView()
        Me.EstimateName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.EstimatePath = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPageOpenedEstimates.SuspendLayout()
        Me.TabPageForeignEstimates.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Panel4)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.Panel3)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.ButtonDeselectAll)
        Me.Panel4.Controls.Add(Me.ButtonImport)
        Me.Panel4.Controls.Add(Me.ButtonSelectAll)
        resources.ApplyResources(Me.Panel4, "Panel4")
        Me.Panel4.Name = "Panel4"
        '
        'ButtonDeselectAll
        '
        resources.ApplyResources(Me.ButtonDeselectAll, "ButtonDeselectAll")
        Me.ButtonDeselectAll.Name = "ButtonDeselectAll"
        Me.ButtonDeselectAll.UseVisualStyleBackColor = True
        '
        'ButtonSelectAll
        '
        resources.ApplyResources(Me.ButtonSelectAll, "ButtonSelectAll")
        Me.ButtonSelectAll.Name = "ButtonSelectAll"
        Me.ButtonSelectAll.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.ButtonRemoveAllReports)
        Me.Panel2.Controls.Add(Me.ButtonRemoveReport)
        Me.Panel2.Controls.Add(Me.ButtonAddEstimate)
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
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
        'ButtonAddEstimate
        '
        resources.ApplyResources(Me.ButtonAddEstimate, "ButtonAddEstimate")
        Me.ButtonAddEstimate.Name = "ButtonAddEstimate"
        Me.ButtonAddEstimate.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.ButtonClose)
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.Name = "Panel3"
        '
        'ButtonClose
        '
        Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.ButtonClose, "ButtonClose")
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.UseVisualStyleBackColor = True
        '
        'ButtonImport
        '
        resources.ApplyResources(Me.ButtonImport, "ButtonImport")
        Me.ButtonImport.Name = "ButtonImport"
        Me.ButtonImport.UseVisualStyleBackColor = True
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
        Me.ListViewDataSources.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnInternalName})
        resources.ApplyResources(Me.ListViewDataSources, "ListViewDataSources")
        Me.ListViewDataSources.FullRowSelect = True
        Me.ListViewDataSources.HideSelection = False
        Me.ListViewDataSources.MultiSelect = False
        Me.ListViewDataSources.Name = "ListViewDataSources"
        Me.ListViewDataSources.UseCompatibleStateImageBehavior = False
        Me.ListViewDataSources.View = System.Windows.Forms.View.Details
        '
        'ColumnInternalName
        '
        resources.ApplyResources(Me.ColumnInternalName, "ColumnInternalName")
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPageOpenedEstimates)
        Me.TabControl1.Controls.Add(Me.TabPageForeignEstimates)
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabPageOpenedEstimates
        '
        Me.TabPageOpenedEstimates.Controls.Add(Me.ListViewReports)
        resources.ApplyResources(Me.TabPageOpenedEstimates, "TabPageOpenedEstimates")
        Me.TabPageOpenedEstimates.Name = "TabPageOpenedEstimates"
        Me.TabPageOpenedEstimates.UseVisualStyleBackColor = True
        '
        'ListViewReports
        '
        Me.ListViewReports.BackColor = System.Drawing.SystemColors.Window
        Me.ListViewReports.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnName})
        resources.ApplyResources(Me.ListViewReports, "ListViewReports")
        Me.ListViewReports.FullRowSelect = True
        Me.ListViewReports.HideSelection = False
        Me.ListViewReports.MultiSelect = False
        Me.ListViewReports.Name = "ListViewReports"
        Me.ListViewReports.UseCompatibleStateImageBehavior = False
        Me.ListViewReports.View = System.Windows.Forms.View.Details
        '
        'ColumnName
        '
        resources.ApplyResources(Me.ColumnName, "ColumnName")
        '
        'TabPageForeignEstimates
        '
        Me.TabPageForeignEstimates.Controls.Add(Me.ListViewSamples)
        resources.ApplyResources(Me.TabPageForeignEstimates, "TabPageForeignEstimates")
        Me.TabPageForeignEstimates.Name = "TabPageForeignEstimates"
        Me.TabPageForeignEstimates.UseVisualStyleBackColor = True
        '
        'ListViewSamples
        '
        Me.ListViewSamples.BackColor = System.Drawing.SystemColors.Window
        Me.ListViewSamples.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.EstimateName, Me.EstimatePath})
        resources.ApplyResources(Me.ListViewSamples, "ListViewSamples")
        Me.ListViewSamples.FullRowSelect = True
        Me.ListViewSamples.HideSelection = False
        Me.ListViewSamples.MultiSelect = False
        Me.ListViewSamples.Name = "ListViewSamples"
        Me.ListViewSamples.UseCompatibleStateImageBehavior = False
        Me.ListViewSamples.View = System.Windows.Forms.View.Details
        '
        'EstimateName
        '
        resources.ApplyResources(Me.EstimateName, "EstimateName")
        '
        'EstimatePath
        '
        resources.ApplyResources(Me.EstimatePath, "EstimatePath")
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'frmFeedBaseFromEstimates
        '
        Me.AcceptButton = Me.ButtonImport
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonClose
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "frmFeedBaseFromEstimates"
        Me.Panel1.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPageOpenedEstimates.ResumeLayout(False)
        Me.TabPageForeignEstimates.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As Panel
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents ListViewDataSources As ListView
    Friend WithEvents ColumnInternalName As ColumnHeader
    Friend WithEvents Label1 As Label
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPageOpenedEstimates As TabPage
    Friend WithEvents ListViewReports As ListView
    Friend WithEvents ColumnName As ColumnHeader
    Friend WithEvents TabPageForeignEstimates As TabPage
    Friend WithEvents ListViewSamples As ListView
    Friend WithEvents EstimateName As ColumnHeader
    Friend WithEvents EstimatePath As ColumnHeader
    Friend WithEvents Label2 As Label
    Friend WithEvents Panel3 As Panel
    Friend WithEvents Panel4 As Panel
    Friend WithEvents ButtonDeselectAll As Button
    Friend WithEvents ButtonSelectAll As Button
    Friend WithEvents Panel2 As Panel
    Friend WithEvents ButtonRemoveAllReports As Button
    Friend WithEvents ButtonRemoveReport As Button
    Friend WithEvents ButtonAddEstimate As Button
    Friend WithEvents ButtonClose As Button
    Friend WithEvents ButtonImport As Button
End Class
End Namespace
