<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.ComponentModel.ToolboxItem(False)> _
Partial Class ucFormatCellsFont
    Inherits UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.Panel1 = New Elegant.Ui.Panel()
        Me.cpColor = New Elegant.Ui.DropDownColorPicker()
        Me.MoreColorsButton1 = New Elegant.Ui.MoreColorsButton()
        Me.tbAutoColor = New Elegant.Ui.ToggleButton()
        Me.txtFontInfo = New Elegant.Ui.TextBox()
        Me.lblSize = New Elegant.Ui.Label()
        Me.lblFontStyle = New Elegant.Ui.Label()
        Me.lblFont = New Elegant.Ui.Label()
        Me.lblColor = New Elegant.Ui.Label()
        Me.lblUnderline = New Elegant.Ui.Label()
        Me.gbPreview = New Elegant.Ui.GroupBox()
        Me.lblPreview = New Elegant.Ui.Label()
        Me.gbEffects = New Elegant.Ui.GroupBox()
        Me.chkSubscript = New Elegant.Ui.CheckBox()
        Me.chkSuperscript = New Elegant.Ui.CheckBox()
        Me.chkStrikethrough = New Elegant.Ui.CheckBox()
        Me.chkNormalFont = New Elegant.Ui.CheckBox()
        Me.cmbUnderline = New Elegant.Ui.ComboBox()
        Me.cmbFontSize = New System.Windows.Forms.ComboBox()
        Me.cmbFontStyle = New System.Windows.Forms.ComboBox()
        Me.cmbFontName = New System.Windows.Forms.ComboBox()
        Me.ColorDialog1 = New Elegant.Ui.ColorDialog()
        Me.Panel2 = New Elegant.Ui.Panel()
        Me.Panel1.SuspendLayout()
        CType(Me.cpColor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbPreview.SuspendLayout()
        Me.gbEffects.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.txtFontInfo)
        Me.Panel1.Controls.Add(Me.lblSize)
        Me.Panel1.Controls.Add(Me.lblFontStyle)
        Me.Panel1.Controls.Add(Me.lblFont)
        Me.Panel1.Controls.Add(Me.lblColor)
        Me.Panel1.Controls.Add(Me.lblUnderline)
        Me.Panel1.Controls.Add(Me.gbPreview)
        Me.Panel1.Controls.Add(Me.gbEffects)
        Me.Panel1.Controls.Add(Me.chkNormalFont)
        Me.Panel1.Controls.Add(Me.cmbUnderline)
        Me.Panel1.Controls.Add(Me.cmbFontSize)
        Me.Panel1.Controls.Add(Me.cmbFontStyle)
        Me.Panel1.Controls.Add(Me.cmbFontName)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(444, 364)
        Me.Panel1.TabIndex = 0
        Me.Panel1.Text = "Panel1"
        '
        'cpColor
        '
        Me.cpColor.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.cpColor.Id = "c406c964-56d8-44b6-9997-2794dd4ea465"
        Me.cpColor.ItemCategories.AddRange(New Elegant.Ui.GalleryItemCategory() {New Elegant.Ui.ColorItemCategory("StandardColors", Nothing, False, True, Nothing, Nothing), New Elegant.Ui.ColorItemCategory("RecentColors", Nothing, False, True, Nothing, Nothing)})
        Me.cpColor.Items.AddRange(New Object() {New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(192, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(64, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(192, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(192, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(128, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(160, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer)), Nothing, "StandardColors")})
        Me.cpColor.Location = New System.Drawing.Point(3, 3)
        Me.cpColor.MoreColorsButton = Me.MoreColorsButton1
        Me.cpColor.Name = "cpColor"
        Me.cpColor.Popup.Items.AddRange(New System.Windows.Forms.Control() {Me.MoreColorsButton1, Me.tbAutoColor})
        Me.cpColor.Popup.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.cpColor.Popup.PlacementMode = CType(3, Elegant.Ui.PopupPlacementMode)
        Me.cpColor.Popup.Size = New System.Drawing.Size(100, 100)
        Me.cpColor.PopupMinimumItemsInRowCount = 8
        Me.cpColor.Size = New System.Drawing.Size(113, 16)
        Me.cpColor.TabIndex = 36
        Me.cpColor.Text = " "
        '
        'MoreColorsButton1
        '
        Me.MoreColorsButton1.Id = "8c18d082-9ca2-46c1-afa2-5c5efdacba07"
        Me.MoreColorsButton1.Location = New System.Drawing.Point(0, 0)
        Me.MoreColorsButton1.Name = "MoreColorsButton1"
        Me.MoreColorsButton1.Size = New System.Drawing.Size(144, 23)
        Me.MoreColorsButton1.TabIndex = 5
        '
        'tbAutoColor
        '
        Me.tbAutoColor.Id = "113625fb-a374-4468-8926-77692d9f14db"
        Me.tbAutoColor.Location = New System.Drawing.Point(0, 23)
        Me.tbAutoColor.Name = "tbAutoColor"
        Me.tbAutoColor.Size = New System.Drawing.Size(144, 23)
        Me.tbAutoColor.TabIndex = 4
        Me.tbAutoColor.Text = "_automatic"
        '
        'txtFontInfo
        '
        Me.txtFontInfo.Id = "885a09f7-f044-42c0-80fa-f3f6a2548a58"
        Me.txtFontInfo.Location = New System.Drawing.Point(7, 312)
        Me.txtFontInfo.Multiline = True
        Me.txtFontInfo.Name = "txtFontInfo"
        Me.txtFontInfo.ReadOnly = True
        Me.txtFontInfo.Size = New System.Drawing.Size(428, 50)
        Me.txtFontInfo.TabIndex = 35
        Me.txtFontInfo.TextEditorWidth = 422
        '
        'lblSize
        '
        Me.lblSize.Location = New System.Drawing.Point(345, 8)
        Me.lblSize.Name = "lblSize"
        Me.lblSize.Size = New System.Drawing.Size(89, 18)
        Me.lblSize.TabIndex = 32
        Me.lblSize.Text = "Label1"
        '
        'lblFontStyle
        '
        Me.lblFontStyle.Location = New System.Drawing.Point(218, 8)
        Me.lblFontStyle.Name = "lblFontStyle"
        Me.lblFontStyle.Size = New System.Drawing.Size(121, 18)
        Me.lblFontStyle.TabIndex = 31
        Me.lblFontStyle.Text = "Label1"
        '
        'lblFont
        '
        Me.lblFont.Location = New System.Drawing.Point(7, 8)
        Me.lblFont.Name = "lblFont"
        Me.lblFont.Size = New System.Drawing.Size(201, 18)
        Me.lblFont.TabIndex = 30
        Me.lblFont.Text = "Label5"
        '
        'lblColor
        '
        Me.lblColor.Location = New System.Drawing.Point(218, 166)
        Me.lblColor.Name = "lblColor"
        Me.lblColor.Size = New System.Drawing.Size(121, 18)
        Me.lblColor.TabIndex = 29
        Me.lblColor.Text = "Label1"
        '
        'lblUnderline
        '
        Me.lblUnderline.Location = New System.Drawing.Point(7, 166)
        Me.lblUnderline.Name = "lblUnderline"
        Me.lblUnderline.Size = New System.Drawing.Size(189, 18)
        Me.lblUnderline.TabIndex = 28
        Me.lblUnderline.Text = "Label1"
        '
        'gbPreview
        '
        Me.gbPreview.BackColor = System.Drawing.SystemColors.Window
        Me.gbPreview.Controls.Add(Me.lblPreview)
        Me.gbPreview.Id = "abc8a727-8c1f-4d39-9e2a-ce794059c28d"
        Me.gbPreview.Location = New System.Drawing.Point(218, 209)
        Me.gbPreview.Name = "gbPreview"
        Me.gbPreview.Size = New System.Drawing.Size(219, 100)
        Me.gbPreview.TabIndex = 27
        Me.gbPreview.Text = "GroupBox1"
        '
        'lblPreview
        '
        Me.lblPreview.Location = New System.Drawing.Point(10, 22)
        Me.lblPreview.Name = "lblPreview"
        Me.lblPreview.Size = New System.Drawing.Size(201, 64)
        Me.lblPreview.TabIndex = 0
        Me.lblPreview.Text = "AaBbCcYyZz"
        Me.lblPreview.TextAlignment = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblPreview.UseVisualThemeForBackground = False
        Me.lblPreview.UseVisualThemeForForeground = False
        '
        'gbEffects
        '
        Me.gbEffects.BackColor = System.Drawing.SystemColors.Window
        Me.gbEffects.Controls.Add(Me.chkSubscript)
        Me.gbEffects.Controls.Add(Me.chkSuperscript)
        Me.gbEffects.Controls.Add(Me.chkStrikethrough)
        Me.gbEffects.Id = "4458e192-f1ac-4c1d-84e9-3927f15ef512"
        Me.gbEffects.Location = New System.Drawing.Point(7, 209)
        Me.gbEffects.Name = "gbEffects"
        Me.gbEffects.Size = New System.Drawing.Size(200, 100)
        Me.gbEffects.TabIndex = 26
        Me.gbEffects.Text = "GroupBox1"
        '
        'chkSubscript
        '
        Me.chkSubscript.Id = "13ef81e0-adef-43ab-b97e-b8db9e0cf3d7"
        Me.chkSubscript.Location = New System.Drawing.Point(7, 63)
        Me.chkSubscript.MaximumSize = New System.Drawing.Size(190, 26)
        Me.chkSubscript.Name = "chkSubscript"
        Me.chkSubscript.Size = New System.Drawing.Size(75, 26)
        Me.chkSubscript.TabIndex = 8
        Me.chkSubscript.Text = "CheckBox1"
        '
        'chkSuperscript
        '
        Me.chkSuperscript.Id = "cf8b882a-6fc8-4ac1-a79a-536485ba9c47"
        Me.chkSuperscript.Location = New System.Drawing.Point(7, 42)
        Me.chkSuperscript.MaximumSize = New System.Drawing.Size(190, 26)
        Me.chkSuperscript.Name = "chkSuperscript"
        Me.chkSuperscript.Size = New System.Drawing.Size(75, 26)
        Me.chkSuperscript.TabIndex = 7
        Me.chkSuperscript.Text = "CheckBox1"
        '
        'chkStrikethrough
        '
        Me.chkStrikethrough.Id = "dc613cec-91ba-482c-8b8b-b854d8f5bea0"
        Me.chkStrikethrough.Location = New System.Drawing.Point(7, 20)
        Me.chkStrikethrough.MaximumSize = New System.Drawing.Size(190, 26)
        Me.chkStrikethrough.Name = "chkStrikethrough"
        Me.chkStrikethrough.Size = New System.Drawing.Size(75, 26)
        Me.chkStrikethrough.TabIndex = 6
        Me.chkStrikethrough.Text = "CheckBox1"
        '
        'chkNormalFont
        '
        Me.chkNormalFont.Id = "31e6e588-f92c-41b9-b617-107ed6a0776f"
        Me.chkNormalFont.Location = New System.Drawing.Point(345, 184)
        Me.chkNormalFont.MaximumSize = New System.Drawing.Size(89, 23)
        Me.chkNormalFont.Name = "chkNormalFont"
        Me.chkNormalFont.Size = New System.Drawing.Size(75, 23)
        Me.chkNormalFont.TabIndex = 25
        Me.chkNormalFont.Text = "CheckBox1"
        '
        'cmbUnderline
        '
        Me.cmbUnderline.Editable = False
        Me.cmbUnderline.FormattingEnabled = False
        Me.cmbUnderline.Id = "57ae80e9-2fcf-443f-836a-4e3f14df5f53"
        Me.cmbUnderline.Location = New System.Drawing.Point(7, 184)
        Me.cmbUnderline.Name = "cmbUnderline"
        Me.cmbUnderline.Size = New System.Drawing.Size(199, 21)
        Me.cmbUnderline.TabIndex = 24
        Me.cmbUnderline.TextEditorWidth = 180
        '
        'cmbFontSize
        '
        Me.cmbFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.Simple
        Me.cmbFontSize.FormattingEnabled = True
        Me.cmbFontSize.Location = New System.Drawing.Point(345, 29)
        Me.cmbFontSize.Name = "cmbFontSize"
        Me.cmbFontSize.Size = New System.Drawing.Size(89, 137)
        Me.cmbFontSize.TabIndex = 23
        '
        'cmbFontStyle
        '
        Me.cmbFontStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.Simple
        Me.cmbFontStyle.FormattingEnabled = True
        Me.cmbFontStyle.Location = New System.Drawing.Point(218, 29)
        Me.cmbFontStyle.Name = "cmbFontStyle"
        Me.cmbFontStyle.Size = New System.Drawing.Size(121, 137)
        Me.cmbFontStyle.TabIndex = 22
        '
        'cmbFontName
        '
        Me.cmbFontName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.Simple
        Me.cmbFontName.FormattingEnabled = True
        Me.cmbFontName.Location = New System.Drawing.Point(7, 29)
        Me.cmbFontName.Name = "cmbFontName"
        Me.cmbFontName.Size = New System.Drawing.Size(204, 137)
        Me.cmbFontName.TabIndex = 21
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = CType(1, Elegant.Ui.PanelBorderStyle)
        Me.Panel2.Controls.Add(Me.cpColor)
        Me.Panel2.Location = New System.Drawing.Point(218, 184)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(121, 23)
        Me.Panel2.TabIndex = 37
        Me.Panel2.Text = "Panel2"
        '
        'ucFormatCellsFont
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.Panel1)
        Me.Name = "ucFormatCellsFont"
        Me.Size = New System.Drawing.Size(444, 364)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.cpColor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbPreview.ResumeLayout(False)
        Me.gbPreview.PerformLayout()
        Me.gbEffects.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As Elegant.Ui.Panel
    Friend WithEvents lblSize As Elegant.Ui.Label
    Friend WithEvents lblFontStyle As Elegant.Ui.Label
    Friend WithEvents lblFont As Elegant.Ui.Label
    Friend WithEvents lblColor As Elegant.Ui.Label
    Friend WithEvents lblUnderline As Elegant.Ui.Label
    Friend WithEvents gbPreview As Elegant.Ui.GroupBox
    Friend WithEvents lblPreview As Elegant.Ui.Label
    Friend WithEvents gbEffects As Elegant.Ui.GroupBox
    Friend WithEvents chkSubscript As Elegant.Ui.CheckBox
    Friend WithEvents chkSuperscript As Elegant.Ui.CheckBox
    Friend WithEvents chkStrikethrough As Elegant.Ui.CheckBox
    Friend WithEvents chkNormalFont As Elegant.Ui.CheckBox
    Friend WithEvents cmbUnderline As Elegant.Ui.ComboBox
    Friend WithEvents cmbFontSize As System.Windows.Forms.ComboBox
    Friend WithEvents cmbFontStyle As System.Windows.Forms.ComboBox
    Friend WithEvents cmbFontName As System.Windows.Forms.ComboBox
    Friend WithEvents txtFontInfo As Elegant.Ui.TextBox
    Friend WithEvents ColorDialog1 As Elegant.Ui.ColorDialog
    Friend WithEvents cpColor As Elegant.Ui.DropDownColorPicker
    Friend WithEvents MoreColorsButton1 As Elegant.Ui.MoreColorsButton
    Friend WithEvents tbAutoColor As Elegant.Ui.ToggleButton
    Friend WithEvents Panel2 As Elegant.Ui.Panel
End Class
