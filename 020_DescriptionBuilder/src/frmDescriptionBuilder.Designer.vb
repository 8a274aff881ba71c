Imports Elegant.Ui

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDescriptionBuilder
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDescriptionBuilder))
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.LanguageBox = New System.Windows.Forms.ComboBox()
        Me.GroupedNavigationBar1 = New Elegant.Ui.GroupedNavigationBar()
        Me.NavigationBarGroup1 = New Elegant.Ui.NavigationBarGroup()
        Me.ListBox1 = New Elegant.Ui.ListBox()
        Me.NavigationBarGroup2 = New Elegant.Ui.NavigationBarGroup()
        Me.ListBox2 = New Elegant.Ui.ListBox()
        Me.NavigationBarGroup3 = New Elegant.Ui.NavigationBarGroup()
        Me.ListBox3 = New Elegant.Ui.ListBox()
        Me.NavigationBarGroup4 = New Elegant.Ui.NavigationBarGroup()
        Me.ListBox4 = New Elegant.Ui.ListBox()
        Me.NavigationBarGroup5 = New Elegant.Ui.NavigationBarGroup()
        Me.ListBox5 = New Elegant.Ui.ListBox()
        Me.NavigationBarGroup6 = New Elegant.Ui.NavigationBarGroup()
        Me.ListBox6 = New Elegant.Ui.ListBox()
        Me.NavigationBarGroup7 = New Elegant.Ui.NavigationBarGroup()
        Me.ListBox7 = New Elegant.Ui.ListBox()
        Me.NavigationBarGroup8 = New Elegant.Ui.NavigationBarGroup()
        Me.ListBox8 = New Elegant.Ui.ListBox()
        Me.NavigationBarGroup9 = New Elegant.Ui.NavigationBarGroup()
        Me.ListBox9 = New Elegant.Ui.ListBox()
        Me.NavigationBarGroup10 = New Elegant.Ui.NavigationBarGroup()
        Me.ListBox10 = New Elegant.Ui.ListBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.InsertAsLine = New System.Windows.Forms.Button()
        Me.InsertAsWordDocument = New System.Windows.Forms.Button()
        CType(Me.GroupedNavigationBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ListBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ListBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ListBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ListBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ListBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ListBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ListBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ListBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ListBox9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ListBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ButtonCancel
        '
        Me.ButtonCancel.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.ButtonCancel, "ButtonCancel")
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.UseVisualStyleBackColor = False
        '
        'Timer1
        '
        '
        'LanguageBox
        '
        Me.LanguageBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LanguageBox.FormattingEnabled = True
        resources.ApplyResources(Me.LanguageBox, "LanguageBox")
        Me.LanguageBox.Name = "LanguageBox"
        '
        'GroupedNavigationBar1
        '
        Me.GroupedNavigationBar1.CaptionFont = New System.Drawing.Font("Calibri", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupedNavigationBar1.Groups.AddRange(New Elegant.Ui.NavigationBarGroup() {Me.NavigationBarGroup1, Me.NavigationBarGroup2, Me.NavigationBarGroup3, Me.NavigationBarGroup4, Me.NavigationBarGroup5, Me.NavigationBarGroup6, Me.NavigationBarGroup7, Me.NavigationBarGroup8, Me.NavigationBarGroup9, Me.NavigationBarGroup10})
        Me.GroupedNavigationBar1.Id = "9817eb53-9d46-478d-8d3f-ddb2c9736402"
        Me.GroupedNavigationBar1.ItemActionMode = Elegant.Ui.GroupedNavigationBarItemActionMode.SingleClick
        resources.ApplyResources(Me.GroupedNavigationBar1, "GroupedNavigationBar1")
        Me.GroupedNavigationBar1.Name = "GroupedNavigationBar1"
        Me.GroupedNavigationBar1.OnlyOneGroupCanBeExpanded = True
        Me.GroupedNavigationBar1.OutlookHeadersSplitterVisible = False
        Me.GroupedNavigationBar1.VisibleOutlookGroupHeadersCount = 0
        '
        'NavigationBarGroup1
        '
        Me.NavigationBarGroup1.ContentControl = Me.ListBox1
        resources.ApplyResources(Me.ListBox1, "ListBox1")
        Me.ListBox1.CommandName = "a"
        Me.ListBox1.Id = "e5d0c3b5-e15e-425a-82d0-3804ba7f022a"
        Me.ListBox1.Name = "ListBox1"
        '
        'NavigationBarGroup2
        '
        Me.NavigationBarGroup2.ContentControl = Me.ListBox2
        Me.NavigationBarGroup2.Expanded = False
        resources.ApplyResources(Me.ListBox2, "ListBox2")
        Me.ListBox2.Id = "fafea0f2-8272-4eaf-91c6-ba1985b16a3c"
        Me.ListBox2.Name = "ListBox2"
        '
        'NavigationBarGroup3
        '
        Me.NavigationBarGroup3.ContentControl = Me.ListBox3
        Me.NavigationBarGroup3.Expanded = False
        resources.ApplyResources(Me.ListBox3, "ListBox3")
        Me.ListBox3.Id = "acc0633a-d4c1-4b4d-b22e-16f43099465e"
        Me.ListBox3.Name = "ListBox3"
        '
        'NavigationBarGroup4
        '
        Me.NavigationBarGroup4.ContentControl = Me.ListBox4
        Me.NavigationBarGroup4.Expanded = False
        resources.ApplyResources(Me.ListBox4, "ListBox4")
        Me.ListBox4.Id = "e65fd308-5fe8-4d12-a12d-888984533a99"
        Me.ListBox4.Name = "ListBox4"
        '
        'NavigationBarGroup5
        '
        Me.NavigationBarGroup5.ContentControl = Me.ListBox5
        Me.NavigationBarGroup5.Expanded = False
        resources.ApplyResources(Me.ListBox5, "ListBox5")
        Me.ListBox5.Id = "f5953684-1bae-4df9-aa84-b8cf48d89138"
        Me.ListBox5.Name = "ListBox5"
        '
        'NavigationBarGroup6
        '
        Me.NavigationBarGroup6.ContentControl = Me.ListBox6
        Me.NavigationBarGroup6.Expanded = False
        resources.ApplyResources(Me.ListBox6, "ListBox6")
        Me.ListBox6.Id = "c1e936c3-03d4-4f2f-90ca-ec5dd6f223dc"
        Me.ListBox6.Name = "ListBox6"
        '
        'NavigationBarGroup7
        '
        Me.NavigationBarGroup7.ContentControl = Me.ListBox7
        Me.NavigationBarGroup7.Expanded = False
        resources.ApplyResources(Me.ListBox7, "ListBox7")
        Me.ListBox7.Id = "7a57bd32-e00e-49c8-8294-13896d3381fc"
        Me.ListBox7.Name = "ListBox7"
        '
        'NavigationBarGroup8
        '
        Me.NavigationBarGroup8.ContentControl = Me.ListBox8
        Me.NavigationBarGroup8.Expanded = False
        resources.ApplyResources(Me.ListBox8, "ListBox8")
        Me.ListBox8.Id = "c4bb71f5-599a-431f-84c2-362f68eb0440"
        Me.ListBox8.Name = "ListBox8"
        '
        'NavigationBarGroup9
        '
        Me.NavigationBarGroup9.ContentControl = Me.ListBox9
        Me.NavigationBarGroup9.Expanded = False
        resources.ApplyResources(Me.ListBox9, "ListBox9")
        Me.ListBox9.Id = "4dbb0ad2-dc27-4b6f-ae6e-6d2e9cf0a44f"
        Me.ListBox9.Name = "ListBox9"
        '
        'NavigationBarGroup10
        '
        Me.NavigationBarGroup10.ContentControl = Me.ListBox10
        Me.NavigationBarGroup10.Expanded = False
        resources.ApplyResources(Me.ListBox10, "ListBox10")
        Me.ListBox10.Id = "b0f89012-c5d8-46cc-b08d-55567e32deae"
        Me.ListBox10.Name = "ListBox10"
        '
        'TabControl1
        '
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'InsertAsLine
        '
        Me.InsertAsLine.BackColor = System.Drawing.SystemColors.Control
        Me.InsertAsLine.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.InsertAsLine, "InsertAsLine")
        Me.InsertAsLine.Name = "InsertAsLine"
        Me.InsertAsLine.UseVisualStyleBackColor = False
        '
        'InsertAsWordDocument
        '
        Me.InsertAsWordDocument.BackColor = System.Drawing.SystemColors.Control
        Me.InsertAsWordDocument.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.InsertAsWordDocument, "InsertAsWordDocument")
        Me.InsertAsWordDocument.Name = "InsertAsWordDocument"
        Me.InsertAsWordDocument.UseVisualStyleBackColor = False
        '
        'frmDescriptionBuilder
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.ButtonCancel
        Me.Controls.Add(Me.InsertAsWordDocument)
        Me.Controls.Add(Me.InsertAsLine)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.GroupedNavigationBar1)
        Me.Controls.Add(Me.LanguageBox)
        Me.Controls.Add(Me.ButtonCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmDescriptionBuilder"
        CType(Me.GroupedNavigationBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ListBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ListBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ListBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ListBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ListBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ListBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ListBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ListBox8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ListBox9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ListBox10, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents LanguageBox As System.Windows.Forms.ComboBox
    Friend WithEvents GroupedNavigationBar1 As Elegant.Ui.GroupedNavigationBar
    Friend WithEvents NavigationBarGroup1 As Elegant.Ui.NavigationBarGroup
    Friend WithEvents NavigationBarGroup2 As Elegant.Ui.NavigationBarGroup
    Friend WithEvents NavigationBarGroup3 As Elegant.Ui.NavigationBarGroup
    Friend WithEvents NavigationBarGroup4 As Elegant.Ui.NavigationBarGroup
    Friend WithEvents ListBox1 As Elegant.Ui.ListBox
    Friend WithEvents ListBox2 As Elegant.Ui.ListBox
    Friend WithEvents ListBox3 As Elegant.Ui.ListBox
    Friend WithEvents ListBox4 As Elegant.Ui.ListBox
    Friend WithEvents NavigationBarGroup5 As Elegant.Ui.NavigationBarGroup
    Friend WithEvents ListBox5 As Elegant.Ui.ListBox
    Friend WithEvents NavigationBarGroup6 As Elegant.Ui.NavigationBarGroup
    Friend WithEvents ListBox6 As Elegant.Ui.ListBox
    Friend WithEvents NavigationBarGroup7 As Elegant.Ui.NavigationBarGroup
    Friend WithEvents ListBox7 As Elegant.Ui.ListBox
    Friend WithEvents NavigationBarGroup8 As Elegant.Ui.NavigationBarGroup
    Friend WithEvents ListBox8 As Elegant.Ui.ListBox
    Friend WithEvents NavigationBarGroup9 As Elegant.Ui.NavigationBarGroup
    Friend WithEvents ListBox9 As Elegant.Ui.ListBox
    Friend WithEvents NavigationBarGroup10 As Elegant.Ui.NavigationBarGroup
    Friend WithEvents ListBox10 As Elegant.Ui.ListBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents InsertAsLine As System.Windows.Forms.Button
    Friend WithEvents InsertAsWordDocument As System.Windows.Forms.Button
End Class
