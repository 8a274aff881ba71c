<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.ComponentModel.ToolboxItem(False)> _
Partial Class ucFormatCellsFill
    Inherits System.Windows.Forms.UserControl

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
        Me.cpPatternColor = New Elegant.Ui.DropDownColorPicker()
        Me.MoreColorsButton2 = New Elegant.Ui.MoreColorsButton()
        Me.tbPatternAutoColor = New Elegant.Ui.ToggleButton()
        Me.cpBackColor = New Elegant.Ui.DropDownColorPicker()
        Me.MoreColorsButton1 = New Elegant.Ui.MoreColorsButton()
        Me.tbBackAutoColor = New Elegant.Ui.ToggleButton()
        Me.lblSelPatStyle = New System.Windows.Forms.Label()
        Me.cmbPatternStyle = New MelneRia.CustomComboBox.BrushComboBox()
        Me.btnFillEffects = New Elegant.Ui.Button()
        Me.lblPatternStyle = New Elegant.Ui.Label()
        Me.PatternColorLabel = New Elegant.Ui.Label()
        Me.gbFillSample = New Elegant.Ui.GroupBox()
        Me.lblFillSample = New Elegant.Ui.Label()
        Me.BackgroundColorLabel = New Elegant.Ui.Label()
        Me.ColorDialog1 = New Elegant.Ui.ColorDialog()
        Me.Panel2 = New Elegant.Ui.Panel()
        Me.Panel3 = New Elegant.Ui.Panel()
        Me.Panel1.SuspendLayout
        CType(Me.cpPatternColor,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.cpBackColor,System.ComponentModel.ISupportInitialize).BeginInit
        Me.gbFillSample.SuspendLayout
        Me.Panel2.SuspendLayout
        Me.Panel3.SuspendLayout
        Me.SuspendLayout
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.Panel3)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.lblSelPatStyle)
        Me.Panel1.Controls.Add(Me.cmbPatternStyle)
        Me.Panel1.Controls.Add(Me.btnFillEffects)
        Me.Panel1.Controls.Add(Me.lblPatternStyle)
        Me.Panel1.Controls.Add(Me.PatternColorLabel)
        Me.Panel1.Controls.Add(Me.gbFillSample)
        Me.Panel1.Controls.Add(Me.BackgroundColorLabel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(444, 364)
        Me.Panel1.TabIndex = 0
        Me.Panel1.Text = "Panel1"
        '
        'cpPatternColor
        '
        Me.cpPatternColor.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.cpPatternColor.Id = "fc1ecb91-bd82-4dd9-99e3-4bab88f64ef4"
        Me.cpPatternColor.ItemCategories.AddRange(New Elegant.Ui.GalleryItemCategory() {New Elegant.Ui.ColorItemCategory("StandardColors", Nothing, False, True, Nothing, Nothing), New Elegant.Ui.ColorItemCategory("RecentColors", Nothing, False, True, Nothing, Nothing)})
        Me.cpPatternColor.Items.AddRange(New Object() {New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(128,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(128,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(128,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(128,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(255,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(192,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(255,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(0,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(0,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(64,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(192,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(192,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(255,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(64,Byte),Integer), CType(CType(64,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(64,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(0,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(128,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(64,Byte),Integer), CType(CType(128,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(255,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(64,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(128,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(0,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(0,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(64,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(255,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(160,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(128,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(255,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(64,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(64,Byte),Integer), CType(CType(0,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(64,Byte),Integer), CType(CType(0,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(64,Byte),Integer), CType(CType(64,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(128,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(64,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(64,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(64,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(64,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(128,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(0,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(64,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(128,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(64,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(128,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(192,Byte),Integer), CType(CType(192,Byte),Integer), CType(CType(192,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(64,Byte),Integer), CType(CType(64,Byte),Integer), CType(CType(64,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer)), Nothing, "StandardColors")})
        Me.cpPatternColor.Location = New System.Drawing.Point(3, 3)
        '
        '
        '
        Me.cpPatternColor.MoreColorsButton = Me.MoreColorsButton2
        Me.cpPatternColor.Name = "cpPatternColor"
        '
        '
        '
        Me.cpPatternColor.Popup.Items.AddRange(New System.Windows.Forms.Control() {Me.MoreColorsButton2, Me.tbPatternAutoColor})
        Me.cpPatternColor.Popup.KeepPopupsWithOffsetPlacementWithinPlacementArea = false
        Me.cpPatternColor.Popup.PlacementMode = Elegant.Ui.PopupPlacementMode.Bottom
        Me.cpPatternColor.Popup.Size = New System.Drawing.Size(100, 100)
        Me.cpPatternColor.PopupMinimumItemsInRowCount = 8
        Me.cpPatternColor.Size = New System.Drawing.Size(194, 16)
        Me.cpPatternColor.TabIndex = 35
        Me.cpPatternColor.Text = "DropDownColorPicker2"
        '
        'MoreColorsButton2
        '
        Me.MoreColorsButton2.Id = "d8bea2ee-1cf8-4ca0-981a-7bc9b64e6207"
        Me.MoreColorsButton2.Location = New System.Drawing.Point(0, 0)
        Me.MoreColorsButton2.Name = "MoreColorsButton2"
        Me.MoreColorsButton2.Size = New System.Drawing.Size(144, 23)
        Me.MoreColorsButton2.TabIndex = 5
        '
        'tbPatternAutoColor
        '
        Me.tbPatternAutoColor.Id = "3a0b4812-f292-4f29-8a4b-d577d8b34455"
        Me.tbPatternAutoColor.Location = New System.Drawing.Point(0, 23)
        Me.tbPatternAutoColor.Name = "tbPatternAutoColor"
        Me.tbPatternAutoColor.Size = New System.Drawing.Size(144, 23)
        Me.tbPatternAutoColor.TabIndex = 4
        Me.tbPatternAutoColor.Text = "ToggleButton2"
        '
        'cpBackColor
        '
        Me.cpBackColor.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.cpBackColor.Id = "1b83a46e-b3df-4a55-85f3-953d40604f04"
        Me.cpBackColor.ItemCategories.AddRange(New Elegant.Ui.GalleryItemCategory() {New Elegant.Ui.ColorItemCategory("StandardColors", Nothing, False, True, Nothing, Nothing), New Elegant.Ui.ColorItemCategory("RecentColors", Nothing, False, True, Nothing, Nothing)})
        Me.cpBackColor.Items.AddRange(New Object() {New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(128,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(128,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(128,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(128,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(255,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(192,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(255,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(0,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(0,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(64,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(192,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(192,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(255,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(64,Byte),Integer), CType(CType(64,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(64,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(0,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(128,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(64,Byte),Integer), CType(CType(128,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(255,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(64,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(128,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(0,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(0,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(64,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(255,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(160,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(128,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(255,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(64,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(64,Byte),Integer), CType(CType(0,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(64,Byte),Integer), CType(CType(0,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(64,Byte),Integer), CType(CType(64,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(128,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(64,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(64,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(64,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(64,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(128,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(0,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(64,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(128,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(64,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(128,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(192,Byte),Integer), CType(CType(192,Byte),Integer), CType(CType(192,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(64,Byte),Integer), CType(CType(64,Byte),Integer), CType(CType(64,Byte),Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer)), Nothing, "StandardColors")})
        Me.cpBackColor.Location = New System.Drawing.Point(3, 3)
        '
        '
        '
        Me.cpBackColor.MoreColorsButton = Me.MoreColorsButton1
        Me.cpBackColor.Name = "cpBackColor"
        '
        '
        '
        Me.cpBackColor.Popup.Items.AddRange(New System.Windows.Forms.Control() {Me.MoreColorsButton1, Me.tbBackAutoColor})
        Me.cpBackColor.Popup.KeepPopupsWithOffsetPlacementWithinPlacementArea = false
        Me.cpBackColor.Popup.PlacementMode = Elegant.Ui.PopupPlacementMode.Bottom
        Me.cpBackColor.Popup.Size = New System.Drawing.Size(100, 100)
        Me.cpBackColor.PopupMinimumItemsInRowCount = 8
        Me.cpBackColor.Size = New System.Drawing.Size(194, 16)
        Me.cpBackColor.TabIndex = 34
        Me.cpBackColor.Text = "DropDownColorPicker1"
        '
        'MoreColorsButton1
        '
        Me.MoreColorsButton1.Id = "3bcebc92-429c-439c-8328-07beaa67456f"
        Me.MoreColorsButton1.Location = New System.Drawing.Point(0, 0)
        Me.MoreColorsButton1.Name = "MoreColorsButton1"
        Me.MoreColorsButton1.Size = New System.Drawing.Size(144, 23)
        Me.MoreColorsButton1.TabIndex = 5
        '
        'tbBackAutoColor
        '
        Me.tbBackAutoColor.Id = "4a304362-c0a1-449a-9330-3600f103710d"
        Me.tbBackAutoColor.Location = New System.Drawing.Point(0, 23)
        Me.tbBackAutoColor.Name = "tbBackAutoColor"
        Me.tbBackAutoColor.Size = New System.Drawing.Size(144, 23)
        Me.tbBackAutoColor.TabIndex = 4
        Me.tbBackAutoColor.Text = "ToggleButton1"
        '
        'lblSelPatStyle
        '
        Me.lblSelPatStyle.BackColor = System.Drawing.Color.White
        Me.lblSelPatStyle.Location = New System.Drawing.Point(235, 193)
        Me.lblSelPatStyle.Name = "lblSelPatStyle"
        Me.lblSelPatStyle.Size = New System.Drawing.Size(182, 16)
        Me.lblSelPatStyle.TabIndex = 33
        '
        'cmbPatternStyle
        '
        Me.cmbPatternStyle.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
        Me.cmbPatternStyle.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.cmbPatternStyle.BackColor = System.Drawing.Color.White
        Me.cmbPatternStyle.DisplayMember = "BrushName"
        Me.cmbPatternStyle.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbPatternStyle.DropDownHeight = 262
        Me.cmbPatternStyle.DropDownWidth = 191
        Me.cmbPatternStyle.FormattingEnabled = false
        Me.cmbPatternStyle.Id = "89e3522d-d167-4221-96e9-7089ff01f4d4"
        Me.cmbPatternStyle.ItemHeight = 42
        Me.cmbPatternStyle.ItemScreentipTextPropertyName = "BrushName"
        Me.cmbPatternStyle.Location = New System.Drawing.Point(232, 190)
        Me.cmbPatternStyle.Name = "cmbPatternStyle"
        Me.cmbPatternStyle.Size = New System.Drawing.Size(203, 21)
        Me.cmbPatternStyle.TabIndex = 32
        Me.cmbPatternStyle.Text = "Hard Round 1 pixel"
        Me.cmbPatternStyle.TextEditorWidth = 184
        '
        'btnFillEffects
        '
        Me.btnFillEffects.Enabled = false
        Me.btnFillEffects.Id = "0a333f6d-5e61-4a48-a7bd-5f24b64b60d9"
        Me.btnFillEffects.Location = New System.Drawing.Point(7, 190)
        Me.btnFillEffects.Name = "btnFillEffects"
        Me.btnFillEffects.Size = New System.Drawing.Size(97, 23)
        Me.btnFillEffects.TabIndex = 26
        Me.btnFillEffects.Text = "Fill Effects - not supported"
        Me.btnFillEffects.Visible = false
        '
        'lblPatternStyle
        '
        Me.lblPatternStyle.Location = New System.Drawing.Point(232, 170)
        Me.lblPatternStyle.Name = "lblPatternStyle"
        Me.lblPatternStyle.Size = New System.Drawing.Size(203, 13)
        Me.lblPatternStyle.TabIndex = 25
        Me.lblPatternStyle.Text = "Label1"
        '
        'PatternColorLabel
        '
        Me.PatternColorLabel.Location = New System.Drawing.Point(232, 7)
        Me.PatternColorLabel.Name = "PatternColorLabel"
        Me.PatternColorLabel.Size = New System.Drawing.Size(203, 13)
        Me.PatternColorLabel.TabIndex = 23
        Me.PatternColorLabel.Text = "Label1"
        '
        'gbFillSample
        '
        Me.gbFillSample.BackColor = System.Drawing.SystemColors.Window
        Me.gbFillSample.Controls.Add(Me.lblFillSample)
        Me.gbFillSample.Id = "eb914e35-73be-4c3c-8d2f-536598e36c29"
        Me.gbFillSample.Location = New System.Drawing.Point(6, 213)
        Me.gbFillSample.Name = "gbFillSample"
        Me.gbFillSample.Size = New System.Drawing.Size(428, 65)
        Me.gbFillSample.TabIndex = 22
        Me.gbFillSample.Text = "GroupBox1"
        '
        'lblFillSample
        '
        Me.lblFillSample.Location = New System.Drawing.Point(7, 15)
        Me.lblFillSample.Name = "lblFillSample"
        Me.lblFillSample.Size = New System.Drawing.Size(416, 40)
        Me.lblFillSample.TabIndex = 0
        Me.lblFillSample.UseVisualThemeForBackground = false
        '
        'BackgroundColorLabel
        '
        Me.BackgroundColorLabel.Location = New System.Drawing.Point(7, 7)
        Me.BackgroundColorLabel.Name = "BackgroundColorLabel"
        Me.BackgroundColorLabel.Size = New System.Drawing.Size(203, 13)
        Me.BackgroundColorLabel.TabIndex = 21
        Me.BackgroundColorLabel.Text = "Label1"
        '
        'ColorDialog1
        '
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = Elegant.Ui.PanelBorderStyle.DottedLine
        Me.Panel2.Controls.Add(Me.cpBackColor)
        Me.Panel2.Location = New System.Drawing.Point(7, 20)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(202, 23)
        Me.Panel2.TabIndex = 36
        Me.Panel2.Text = "Panel2"
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = Elegant.Ui.PanelBorderStyle.DottedLine
        Me.Panel3.Controls.Add(Me.cpPatternColor)
        Me.Panel3.Location = New System.Drawing.Point(232, 20)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(202, 23)
        Me.Panel3.TabIndex = 37
        Me.Panel3.Text = "Panel3"
        '
        'ucFormatCellsFill
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.Panel1)
        Me.Name = "ucFormatCellsFill"
        Me.Size = New System.Drawing.Size(444, 364)
        Me.Panel1.ResumeLayout(false)
        Me.Panel1.PerformLayout
        CType(Me.cpPatternColor,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.cpBackColor,System.ComponentModel.ISupportInitialize).EndInit
        Me.gbFillSample.ResumeLayout(false)
        Me.gbFillSample.PerformLayout
        Me.Panel2.ResumeLayout(false)
        Me.Panel3.ResumeLayout(false)
        Me.ResumeLayout(false)

End Sub

    Friend WithEvents Panel1 As Elegant.Ui.Panel
    Friend WithEvents lblSelPatStyle As System.Windows.Forms.Label
    Friend WithEvents cmbPatternStyle As CustomComboBox.BrushComboBox
    Friend WithEvents btnFillEffects As Elegant.Ui.Button
    Friend WithEvents lblPatternStyle As Elegant.Ui.Label
    Friend WithEvents PatternColorLabel As Elegant.Ui.Label
    Friend WithEvents gbFillSample As Elegant.Ui.GroupBox
    Friend WithEvents lblFillSample As Elegant.Ui.Label
    Friend WithEvents BackgroundColorLabel As Elegant.Ui.Label
    Friend WithEvents ColorDialog1 As Elegant.Ui.ColorDialog
    Friend WithEvents cpPatternColor As Elegant.Ui.DropDownColorPicker
    Friend WithEvents MoreColorsButton2 As Elegant.Ui.MoreColorsButton
    Friend WithEvents tbPatternAutoColor As Elegant.Ui.ToggleButton
    Friend WithEvents cpBackColor As Elegant.Ui.DropDownColorPicker
    Friend WithEvents MoreColorsButton1 As Elegant.Ui.MoreColorsButton
    Friend WithEvents tbBackAutoColor As Elegant.Ui.ToggleButton
    Friend WithEvents Panel3 As Elegant.Ui.Panel
    Protected WithEvents Panel2 As Elegant.Ui.Panel
End Class
