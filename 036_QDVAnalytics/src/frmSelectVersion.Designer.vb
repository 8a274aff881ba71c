<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectVersion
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSelectVersion))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.CheckBoxAllowMultiple = New System.Windows.Forms.CheckBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ListViewMyReports = New System.Windows.Forms.ListView()
        Me.ColumnVersionNum = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnID = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnType = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnOpeningComment = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnClosingComment = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.CheckBoxAllowMultiple)
        Me.Panel1.Controls.Add(Me.Button2)
        Me.Panel1.Controls.Add(Me.Button1)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'CheckBoxAllowMultiple
        '
        resources.ApplyResources(Me.CheckBoxAllowMultiple, "CheckBoxAllowMultiple")
        Me.CheckBoxAllowMultiple.Name = "CheckBoxAllowMultiple"
        Me.CheckBoxAllowMultiple.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Name = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ListViewMyReports
        '
        Me.ListViewMyReports.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnVersionNum, Me.ColumnID, Me.ColumnType, Me.ColumnOpeningComment, Me.ColumnClosingComment})
        resources.ApplyResources(Me.ListViewMyReports, "ListViewMyReports")
        Me.ListViewMyReports.FullRowSelect = True
        Me.ListViewMyReports.HideSelection = False
        Me.ListViewMyReports.MultiSelect = False
        Me.ListViewMyReports.Name = "ListViewMyReports"
        Me.ListViewMyReports.UseCompatibleStateImageBehavior = False
        Me.ListViewMyReports.View = System.Windows.Forms.View.Details
        '
        'ColumnVersionNum
        '
        resources.ApplyResources(Me.ColumnVersionNum, "ColumnVersionNum")
        '
        'ColumnID
        '
        resources.ApplyResources(Me.ColumnID, "ColumnID")
        '
        'ColumnType
        '
        resources.ApplyResources(Me.ColumnType, "ColumnType")
        '
        'ColumnOpeningComment
        '
        resources.ApplyResources(Me.ColumnOpeningComment, "ColumnOpeningComment")
        '
        'ColumnClosingComment
        '
        resources.ApplyResources(Me.ColumnClosingComment, "ColumnClosingComment")
        '
        'frmSelectVersion
        '
        Me.AcceptButton = Me.Button1
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.Controls.Add(Me.ListViewMyReports)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmSelectVersion"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ListViewMyReports As System.Windows.Forms.ListView
    Friend WithEvents ColumnVersionNum As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnID As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnOpeningComment As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnClosingComment As System.Windows.Forms.ColumnHeader
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ColumnType As System.Windows.Forms.ColumnHeader
    Friend WithEvents CheckBoxAllowMultiple As System.Windows.Forms.CheckBox
End Class
