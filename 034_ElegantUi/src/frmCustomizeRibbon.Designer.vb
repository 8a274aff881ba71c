<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCustomizeRibbon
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCustomizeRibbon))
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.TreeListSettings = New DevExpress.XtraTreeList.TreeList()
        Me.ControlText = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.ControlName = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.Hidden = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.RepositoryItemCheckEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ConfirmPassword = New System.Windows.Forms.Label()
        Me.Password = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.ButtonReset = New System.Windows.Forms.Button()
        Me.ButtonSaveSettingsUserOnly = New System.Windows.Forms.Button()
        Me.ButtonSaveSettingsAllUsers = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeListSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        resources.ApplyResources(Me.ImageList1, "ImageList1")
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.task_16
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = My.Resources.Office2010Black
        resources.ApplyResources(Me.PictureBox2, "PictureBox2")
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.TabStop = False
        '
        'TreeListSettings
        '
        Me.TreeListSettings.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {Me.ControlText, Me.ControlName, Me.Hidden})
        Me.TreeListSettings.DataSource = Nothing
        resources.ApplyResources(Me.TreeListSettings, "TreeListSettings")
        Me.TreeListSettings.Name = "TreeListSettings"
        Me.TreeListSettings.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemCheckEdit1})
        Me.TreeListSettings.SelectImageList = Me.ImageList1
        '
        'ControlText
        '
        Me.ControlText.AppearanceHeader.Font = CType(resources.GetObject("ControlText.AppearanceHeader.Font"), System.Drawing.Font)
        Me.ControlText.AppearanceHeader.Options.UseFont = True
        resources.ApplyResources(Me.ControlText, "ControlText")
        Me.ControlText.FieldName = "Control Text"
        Me.ControlText.Name = "ControlText"
        Me.ControlText.OptionsColumn.AllowEdit = False
        Me.ControlText.OptionsColumn.AllowMove = False
        Me.ControlText.OptionsColumn.AllowMoveToCustomizationForm = False
        Me.ControlText.OptionsColumn.AllowSize = False
        Me.ControlText.OptionsColumn.AllowSort = False
        Me.ControlText.OptionsColumn.FixedWidth = True
        Me.ControlText.OptionsColumn.ReadOnly = True
        '
        'ControlName
        '
        resources.ApplyResources(Me.ControlName, "ControlName")
        Me.ControlName.FieldName = "Control Name"
        Me.ControlName.Name = "ControlName"
        Me.ControlName.OptionsColumn.AllowEdit = False
        Me.ControlName.OptionsColumn.AllowMove = False
        Me.ControlName.OptionsColumn.AllowMoveToCustomizationForm = False
        Me.ControlName.OptionsColumn.AllowSize = False
        Me.ControlName.OptionsColumn.AllowSort = False
        Me.ControlName.OptionsColumn.FixedWidth = True
        Me.ControlName.OptionsColumn.ReadOnly = True
        '
        'Hidden
        '
        resources.ApplyResources(Me.Hidden, "Hidden")
        Me.Hidden.ColumnEdit = Me.RepositoryItemCheckEdit1
        Me.Hidden.FieldName = "Hidden"
        Me.Hidden.Name = "Hidden"
        Me.Hidden.OptionsColumn.AllowMove = False
        Me.Hidden.OptionsColumn.AllowMoveToCustomizationForm = False
        Me.Hidden.OptionsColumn.AllowSize = False
        Me.Hidden.OptionsColumn.AllowSort = False
        Me.Hidden.OptionsColumn.FixedWidth = True
        '
        'RepositoryItemCheckEdit1
        '
        resources.ApplyResources(Me.RepositoryItemCheckEdit1, "RepositoryItemCheckEdit1")
        Me.RepositoryItemCheckEdit1.Name = "RepositoryItemCheckEdit1"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ConfirmPassword)
        Me.Panel1.Controls.Add(Me.Password)
        Me.Panel1.Controls.Add(Me.TextBox2)
        Me.Panel1.Controls.Add(Me.TextBox1)
        Me.Panel1.Controls.Add(Me.ButtonReset)
        Me.Panel1.Controls.Add(Me.ButtonSaveSettingsUserOnly)
        Me.Panel1.Controls.Add(Me.ButtonSaveSettingsAllUsers)
        Me.Panel1.Controls.Add(Me.ButtonCancel)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'ConfirmPassword
        '
        resources.ApplyResources(Me.ConfirmPassword, "ConfirmPassword")
        Me.ConfirmPassword.Name = "ConfirmPassword"
        '
        'Password
        '
        resources.ApplyResources(Me.Password, "Password")
        Me.Password.Name = "Password"
        '
        'TextBox2
        '
        resources.ApplyResources(Me.TextBox2, "TextBox2")
        Me.TextBox2.Name = "TextBox2"
        '
        'TextBox1
        '
        resources.ApplyResources(Me.TextBox1, "TextBox1")
        Me.TextBox1.Name = "TextBox1"
        '
        'ButtonReset
        '
        resources.ApplyResources(Me.ButtonReset, "ButtonReset")
        Me.ButtonReset.Name = "ButtonReset"
        Me.ButtonReset.UseVisualStyleBackColor = True
        '
        'ButtonSaveSettingsUserOnly
        '
        resources.ApplyResources(Me.ButtonSaveSettingsUserOnly, "ButtonSaveSettingsUserOnly")
        Me.ButtonSaveSettingsUserOnly.Name = "ButtonSaveSettingsUserOnly"
        Me.ButtonSaveSettingsUserOnly.UseVisualStyleBackColor = True
        '
        'ButtonSaveSettingsAllUsers
        '
        resources.ApplyResources(Me.ButtonSaveSettingsAllUsers, "ButtonSaveSettingsAllUsers")
        Me.ButtonSaveSettingsAllUsers.Name = "ButtonSaveSettingsAllUsers"
        Me.ButtonSaveSettingsAllUsers.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        resources.ApplyResources(Me.ButtonCancel, "ButtonCancel")
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'frmCustomizeRibbon
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.TreeListSettings)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.PictureBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmCustomizeRibbon"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeListSettings, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents TreeListSettings As DevExpress.XtraTreeList.TreeList
    Friend WithEvents ControlText As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents ControlName As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents Hidden As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents RepositoryItemCheckEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ButtonSaveSettingsUserOnly As System.Windows.Forms.Button
    Friend WithEvents ButtonSaveSettingsAllUsers As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonReset As System.Windows.Forms.Button
    Friend WithEvents ConfirmPassword As System.Windows.Forms.Label
    Friend WithEvents Password As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox

End Class
