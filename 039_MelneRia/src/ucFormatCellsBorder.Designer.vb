<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucFormatCellsBorder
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucFormatCellsBorder))
        Me.Panel1 = New Elegant.Ui.Panel()
        Me.gbBorder = New Elegant.Ui.GroupBox()
        Me.lblBorderPreview = New System.Windows.Forms.Label()
        Me.EdgeTop = New Elegant.Ui.ToggleButton()
        Me.DiagonalUp = New Elegant.Ui.ToggleButton()
        Me.InsideHorizontal = New Elegant.Ui.ToggleButton()
        Me.EdgeLeft = New Elegant.Ui.ToggleButton()
        Me.EdgeBottom = New Elegant.Ui.ToggleButton()
        Me.InsideVertical = New Elegant.Ui.ToggleButton()
        Me.DiagonalDown = New Elegant.Ui.ToggleButton()
        Me.EdgeRight = New Elegant.Ui.ToggleButton()
        Me.gbPresets = New Elegant.Ui.GroupBox()
        Me.lblPresetInside = New Elegant.Ui.Label()
        Me.btnPresetNone = New Elegant.Ui.Button()
        Me.lblPresetOutline = New Elegant.Ui.Label()
        Me.btnPresetOutline = New Elegant.Ui.Button()
        Me.lblPresetNone = New Elegant.Ui.Label()
        Me.btnPresetInside = New Elegant.Ui.Button()
        Me.gbLine = New Elegant.Ui.GroupBox()
        Me.Panel2 = New Elegant.Ui.Panel()
        Me.cpColor = New Elegant.Ui.DropDownColorPicker()
        Me.MoreColorsButton1 = New Elegant.Ui.MoreColorsButton()
        Me.tbAutoColor = New Elegant.Ui.ToggleButton()
        Me.lblSelLineStyle = New Elegant.Ui.Label()
        Me.lblLineStyle = New Elegant.Ui.Label()
        Me.lblLineColor = New Elegant.Ui.Label()
        Me.txtBorderInfo = New Elegant.Ui.TextBox()
        Me.ColorDialog1 = New Elegant.Ui.ColorDialog()
        Me.cmbLineStyle = New MelneRia.CustomComboBox.LineComboBox()
        Me.Panel1.SuspendLayout()
        Me.gbBorder.SuspendLayout()
        Me.gbPresets.SuspendLayout()
        Me.gbLine.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.cpColor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.gbBorder)
        Me.Panel1.Controls.Add(Me.gbPresets)
        Me.Panel1.Controls.Add(Me.gbLine)
        Me.Panel1.Controls.Add(Me.txtBorderInfo)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(444, 364)
        Me.Panel1.TabIndex = 0
        Me.Panel1.Text = "Panel1"
        '
        'gbBorder
        '
        Me.gbBorder.Controls.Add(Me.lblBorderPreview)
        Me.gbBorder.Controls.Add(Me.EdgeTop)
        Me.gbBorder.Controls.Add(Me.DiagonalUp)
        Me.gbBorder.Controls.Add(Me.InsideHorizontal)
        Me.gbBorder.Controls.Add(Me.EdgeLeft)
        Me.gbBorder.Controls.Add(Me.EdgeBottom)
        Me.gbBorder.Controls.Add(Me.InsideVertical)
        Me.gbBorder.Controls.Add(Me.DiagonalDown)
        Me.gbBorder.Controls.Add(Me.EdgeRight)
        Me.gbBorder.Id = "9e7a5d5b-e17b-4a2e-a175-d0918c1883c1"
        Me.gbBorder.Location = New System.Drawing.Point(151, 88)
        Me.gbBorder.Name = "gbBorder"
        Me.gbBorder.Size = New System.Drawing.Size(285, 162)
        Me.gbBorder.TabIndex = 21
        Me.gbBorder.Text = "GroupBox1"
        '
        'lblBorderPreview
        '
        Me.lblBorderPreview.BackColor = System.Drawing.SystemColors.Window
        Me.lblBorderPreview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblBorderPreview.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBorderPreview.Location = New System.Drawing.Point(53, 16)
        Me.lblBorderPreview.Name = "lblBorderPreview"
        Me.lblBorderPreview.Size = New System.Drawing.Size(170, 110)
        Me.lblBorderPreview.TabIndex = 9
        '
        'EdgeTop
        '
        Me.EdgeTop.FlatStyle = Elegant.Ui.FlatStyle.System
        Me.EdgeTop.Id = "e3230a61-489f-4e8b-8919-93651351d926"
        Me.EdgeTop.Location = New System.Drawing.Point(19, 16)
        Me.EdgeTop.Name = "EdgeTop"
        Me.EdgeTop.Size = New System.Drawing.Size(28, 27)
        Me.EdgeTop.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("EdgeTop.SmallImages.Images"), System.Drawing.Image))})
        Me.EdgeTop.TabIndex = 8
        '
        'DiagonalUp
        '
        Me.DiagonalUp.FlatStyle = Elegant.Ui.FlatStyle.System
        Me.DiagonalUp.Id = "ffc406b3-28dd-4f87-8671-9c22a55449ae"
        Me.DiagonalUp.Location = New System.Drawing.Point(19, 130)
        Me.DiagonalUp.Name = "DiagonalUp"
        Me.DiagonalUp.Size = New System.Drawing.Size(28, 27)
        Me.DiagonalUp.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("DiagonalUp.SmallImages.Images"), System.Drawing.Image))})
        Me.DiagonalUp.TabIndex = 1
        '
        'InsideHorizontal
        '
        Me.InsideHorizontal.FlatStyle = Elegant.Ui.FlatStyle.System
        Me.InsideHorizontal.Id = "f6531558-6d91-46f9-996d-f76e49e64a7b"
        Me.InsideHorizontal.Location = New System.Drawing.Point(19, 56)
        Me.InsideHorizontal.Name = "InsideHorizontal"
        Me.InsideHorizontal.Size = New System.Drawing.Size(28, 27)
        Me.InsideHorizontal.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("InsideHorizontal.SmallImages.Images"), System.Drawing.Image))})
        Me.InsideHorizontal.TabIndex = 7
        '
        'EdgeLeft
        '
        Me.EdgeLeft.FlatStyle = Elegant.Ui.FlatStyle.System
        Me.EdgeLeft.Id = "d2cd3d58-9382-4382-9b84-cf7a2ec64857"
        Me.EdgeLeft.Location = New System.Drawing.Point(53, 130)
        Me.EdgeLeft.Name = "EdgeLeft"
        Me.EdgeLeft.Size = New System.Drawing.Size(28, 27)
        Me.EdgeLeft.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("EdgeLeft.SmallImages.Images"), System.Drawing.Image))})
        Me.EdgeLeft.TabIndex = 2
        '
        'EdgeBottom
        '
        Me.EdgeBottom.FlatStyle = Elegant.Ui.FlatStyle.System
        Me.EdgeBottom.Id = "b6cae255-d0ac-446b-b443-c35cc136c708"
        Me.EdgeBottom.Location = New System.Drawing.Point(19, 98)
        Me.EdgeBottom.Name = "EdgeBottom"
        Me.EdgeBottom.Size = New System.Drawing.Size(28, 27)
        Me.EdgeBottom.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("EdgeBottom.SmallImages.Images"), System.Drawing.Image))})
        Me.EdgeBottom.TabIndex = 6
        '
        'InsideVertical
        '
        Me.InsideVertical.FlatStyle = Elegant.Ui.FlatStyle.System
        Me.InsideVertical.Id = "2bfa0208-599c-4666-ab97-b838c48f2772"
        Me.InsideVertical.Location = New System.Drawing.Point(125, 130)
        Me.InsideVertical.Name = "InsideVertical"
        Me.InsideVertical.Size = New System.Drawing.Size(28, 27)
        Me.InsideVertical.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("InsideVertical.SmallImages.Images"), System.Drawing.Image))})
        Me.InsideVertical.TabIndex = 3
        '
        'DiagonalDown
        '
        Me.DiagonalDown.FlatStyle = Elegant.Ui.FlatStyle.System
        Me.DiagonalDown.Id = "72b4f082-69e9-4b40-b84d-3d06d2c92ea3"
        Me.DiagonalDown.Location = New System.Drawing.Point(230, 130)
        Me.DiagonalDown.Name = "DiagonalDown"
        Me.DiagonalDown.Size = New System.Drawing.Size(28, 27)
        Me.DiagonalDown.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("DiagonalDown.SmallImages.Images"), System.Drawing.Image))})
        Me.DiagonalDown.TabIndex = 5
        '
        'EdgeRight
        '
        Me.EdgeRight.FlatStyle = Elegant.Ui.FlatStyle.System
        Me.EdgeRight.Id = "704905e0-46ca-424c-956c-7024a24c92e8"
        Me.EdgeRight.Location = New System.Drawing.Point(195, 130)
        Me.EdgeRight.Name = "EdgeRight"
        Me.EdgeRight.Size = New System.Drawing.Size(28, 27)
        Me.EdgeRight.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("EdgeRight.SmallImages.Images"), System.Drawing.Image))})
        Me.EdgeRight.TabIndex = 4
        '
        'gbPresets
        '
        Me.gbPresets.Controls.Add(Me.lblPresetInside)
        Me.gbPresets.Controls.Add(Me.btnPresetNone)
        Me.gbPresets.Controls.Add(Me.lblPresetOutline)
        Me.gbPresets.Controls.Add(Me.btnPresetOutline)
        Me.gbPresets.Controls.Add(Me.lblPresetNone)
        Me.gbPresets.Controls.Add(Me.btnPresetInside)
        Me.gbPresets.Id = "54d92bea-3f0c-4c2a-9e7e-da08d4416dd4"
        Me.gbPresets.Location = New System.Drawing.Point(151, 5)
        Me.gbPresets.Name = "gbPresets"
        Me.gbPresets.Size = New System.Drawing.Size(285, 83)
        Me.gbPresets.TabIndex = 20
        Me.gbPresets.Text = "GroupBox1"
        '
        'lblPresetInside
        '
        Me.lblPresetInside.Location = New System.Drawing.Point(187, 66)
        Me.lblPresetInside.Name = "lblPresetInside"
        Me.lblPresetInside.Size = New System.Drawing.Size(60, 13)
        Me.lblPresetInside.TabIndex = 5
        Me.lblPresetInside.Text = "Label3"
        Me.lblPresetInside.TextAlignment = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnPresetNone
        '
        Me.btnPresetNone.FlatStyle = Elegant.Ui.FlatStyle.System
        Me.btnPresetNone.Id = "25872cad-487f-44d2-924d-ecfec16cb115"
        Me.btnPresetNone.Location = New System.Drawing.Point(46, 13)
        Me.btnPresetNone.Name = "btnPresetNone"
        Me.btnPresetNone.Size = New System.Drawing.Size(49, 50)
        Me.btnPresetNone.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnPresetNone.SmallImages.Images"), System.Drawing.Image))})
        Me.btnPresetNone.TabIndex = 0
        Me.btnPresetNone.Tag = "0"
        '
        'lblPresetOutline
        '
        Me.lblPresetOutline.Location = New System.Drawing.Point(113, 66)
        Me.lblPresetOutline.Name = "lblPresetOutline"
        Me.lblPresetOutline.Size = New System.Drawing.Size(60, 13)
        Me.lblPresetOutline.TabIndex = 4
        Me.lblPresetOutline.Text = "Label2"
        Me.lblPresetOutline.TextAlignment = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnPresetOutline
        '
        Me.btnPresetOutline.FlatStyle = Elegant.Ui.FlatStyle.System
        Me.btnPresetOutline.Id = "66fa9ad2-dbef-4d6e-a92b-606456142f81"
        Me.btnPresetOutline.Location = New System.Drawing.Point(119, 13)
        Me.btnPresetOutline.Name = "btnPresetOutline"
        Me.btnPresetOutline.Size = New System.Drawing.Size(49, 50)
        Me.btnPresetOutline.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", My.Resources.Resources.PresetOutline)})
        Me.btnPresetOutline.TabIndex = 1
        Me.btnPresetOutline.Tag = "1"
        '
        'lblPresetNone
        '
        Me.lblPresetNone.Location = New System.Drawing.Point(38, 66)
        Me.lblPresetNone.Name = "lblPresetNone"
        Me.lblPresetNone.Size = New System.Drawing.Size(60, 13)
        Me.lblPresetNone.TabIndex = 3
        Me.lblPresetNone.Text = "Label1"
        Me.lblPresetNone.TextAlignment = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnPresetInside
        '
        Me.btnPresetInside.FlatStyle = Elegant.Ui.FlatStyle.System
        Me.btnPresetInside.Id = "21bf9bc2-f1c6-4201-a143-699ece559c6f"
        Me.btnPresetInside.Location = New System.Drawing.Point(192, 13)
        Me.btnPresetInside.Name = "btnPresetInside"
        Me.btnPresetInside.Size = New System.Drawing.Size(49, 50)
        Me.btnPresetInside.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnPresetInside.SmallImages.Images"), System.Drawing.Image))})
        Me.btnPresetInside.TabIndex = 2
        Me.btnPresetInside.Tag = "2"
        '
        'gbLine
        '
        Me.gbLine.Controls.Add(Me.Panel2)
        Me.gbLine.Controls.Add(Me.lblSelLineStyle)
        Me.gbLine.Controls.Add(Me.lblLineStyle)
        Me.gbLine.Controls.Add(Me.cmbLineStyle)
        Me.gbLine.Controls.Add(Me.lblLineColor)
        Me.gbLine.Id = "bb858c0f-6ce8-42e0-a36e-3c5f0ebb1be1"
        Me.gbLine.Location = New System.Drawing.Point(6, 5)
        Me.gbLine.Name = "gbLine"
        Me.gbLine.Size = New System.Drawing.Size(136, 241)
        Me.gbLine.TabIndex = 19
        Me.gbLine.Text = "GroupBox1"
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = Elegant.Ui.PanelBorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.cpColor)
        Me.Panel2.Location = New System.Drawing.Point(5, 99)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(121, 23)
        Me.Panel2.TabIndex = 22
        Me.Panel2.Text = "Panel2"
        '
        'cpColor
        '
        Me.cpColor.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.cpColor.DropDownStyle = Elegant.Ui.DropDownControlStyle.NoBorder
        Me.cpColor.Id = "4606353d-8177-4ff0-a5d8-ae82325dd4b9"
        Me.cpColor.ItemCategories.AddRange(New Elegant.Ui.GalleryItemCategory() {New Elegant.Ui.ColorItemCategory("StandardColors", Nothing, False, True, Nothing, Nothing), New Elegant.Ui.ColorItemCategory("RecentColors", Nothing, False, True, Nothing, Nothing)})
        Me.cpColor.Items.AddRange(New Object() {New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(192, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(64, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(192, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(192, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(128, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(160, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(64, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer)), Nothing, "StandardColors"), New Elegant.Ui.ColorItem(System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer)), Nothing, "StandardColors")})
        Me.cpColor.Location = New System.Drawing.Point(3, 3)
        Me.cpColor.MoreColorsButton = Me.MoreColorsButton1
        Me.cpColor.Name = "cpColor"
        Me.cpColor.Popup.Items.AddRange(New System.Windows.Forms.Control() {Me.MoreColorsButton1, Me.tbAutoColor})
        Me.cpColor.Popup.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.cpColor.Popup.PlacementMode = Elegant.Ui.PopupPlacementMode.BelowLeftTopOffset
        Me.cpColor.Popup.Size = New System.Drawing.Size(100, 100)
        Me.cpColor.PopupMinimumItemsInRowCount = 8
        Me.cpColor.Size = New System.Drawing.Size(113, 16)
        Me.cpColor.TabIndex = 22
        Me.cpColor.Text = "Automatique"
        '
        'MoreColorsButton1
        '
        Me.MoreColorsButton1.Id = "f19a685d-95df-4d81-8c31-09b93dedd3f2"
        Me.MoreColorsButton1.Location = New System.Drawing.Point(0, 0)
        Me.MoreColorsButton1.Name = "MoreColorsButton1"
        Me.MoreColorsButton1.Size = New System.Drawing.Size(144, 23)
        Me.MoreColorsButton1.TabIndex = 5
        '
        'tbAutoColor
        '
        Me.tbAutoColor.Id = "1bfa9883-8d25-4391-afb5-50810176ce51"
        Me.tbAutoColor.Location = New System.Drawing.Point(0, 23)
        Me.tbAutoColor.Name = "tbAutoColor"
        Me.tbAutoColor.Size = New System.Drawing.Size(144, 23)
        Me.tbAutoColor.TabIndex = 4
        Me.tbAutoColor.Text = "ToggleButton1"
        '
        'lblSelLineStyle
        '
        Me.lblSelLineStyle.BackColor = System.Drawing.SystemColors.Window
        Me.lblSelLineStyle.Location = New System.Drawing.Point(9, 43)
        Me.lblSelLineStyle.Name = "lblSelLineStyle"
        Me.lblSelLineStyle.Size = New System.Drawing.Size(99, 15)
        Me.lblSelLineStyle.TabIndex = 21
        Me.lblSelLineStyle.UseVisualThemeForBackground = False
        '
        'lblLineStyle
        '
        Me.lblLineStyle.Location = New System.Drawing.Point(5, 16)
        Me.lblLineStyle.Name = "lblLineStyle"
        Me.lblLineStyle.Size = New System.Drawing.Size(121, 21)
        Me.lblLineStyle.TabIndex = 20
        Me.lblLineStyle.Text = "Label1"
        '
        'lblLineColor
        '
        Me.lblLineColor.Location = New System.Drawing.Point(5, 83)
        Me.lblLineColor.Name = "lblLineColor"
        Me.lblLineColor.Size = New System.Drawing.Size(121, 21)
        Me.lblLineColor.TabIndex = 1
        Me.lblLineColor.Text = "Label1"
        '
        'txtBorderInfo
        '
        Me.txtBorderInfo.Id = "b8a555dd-a9b1-41d5-b5ca-17df3b84be32"
        Me.txtBorderInfo.Location = New System.Drawing.Point(6, 254)
        Me.txtBorderInfo.Multiline = True
        Me.txtBorderInfo.Name = "txtBorderInfo"
        Me.txtBorderInfo.ReadOnly = True
        Me.txtBorderInfo.Size = New System.Drawing.Size(430, 65)
        Me.txtBorderInfo.TabIndex = 16
        Me.txtBorderInfo.TextEditorWidth = 424
        '
        'cmbLineStyle
        '
        Me.cmbLineStyle.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
        Me.cmbLineStyle.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbLineStyle.DropDownHeight = 262
        Me.cmbLineStyle.DropDownWidth = 158
        Me.cmbLineStyle.FormattingEnabled = False
        Me.cmbLineStyle.Id = "e15112d6-9720-46a4-8647-9f90f01315d0"
        Me.cmbLineStyle.ItemHeight = 42
        Me.cmbLineStyle.Location = New System.Drawing.Point(5, 40)
        Me.cmbLineStyle.Name = "cmbLineStyle"
        Me.cmbLineStyle.Size = New System.Drawing.Size(121, 21)
        Me.cmbLineStyle.TabIndex = 0
        Me.cmbLineStyle.Text = "-1"
        Me.cmbLineStyle.TextEditorWidth = 102
        '
        'ucFormatCellsBorder
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.Panel1)
        Me.Name = "ucFormatCellsBorder"
        Me.Size = New System.Drawing.Size(444, 364)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.gbBorder.ResumeLayout(False)
        Me.gbPresets.ResumeLayout(False)
        Me.gbPresets.PerformLayout()
        Me.gbLine.ResumeLayout(False)
        Me.gbLine.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        CType(Me.cpColor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As Elegant.Ui.Panel
    Friend WithEvents lblPresetInside As Elegant.Ui.Label
    Friend WithEvents lblPresetOutline As Elegant.Ui.Label
    Friend WithEvents lblPresetNone As Elegant.Ui.Label
    Friend WithEvents btnPresetInside As Elegant.Ui.Button
    Friend WithEvents btnPresetOutline As Elegant.Ui.Button
    Friend WithEvents btnPresetNone As Elegant.Ui.Button
    Friend WithEvents txtBorderInfo As Elegant.Ui.TextBox
    Friend WithEvents lblSelLineStyle As Elegant.Ui.Label
    Friend WithEvents lblLineStyle As Elegant.Ui.Label
    Friend WithEvents lblLineColor As Elegant.Ui.Label
    Friend WithEvents cmbLineStyle As MelneRia.CustomComboBox.LineComboBox
    Friend WithEvents ColorDialog1 As Elegant.Ui.ColorDialog
    Friend WithEvents gbLine As Elegant.Ui.GroupBox
    Friend WithEvents gbPresets As Elegant.Ui.GroupBox
    Friend WithEvents gbBorder As Elegant.Ui.GroupBox
    Friend WithEvents lblBorderPreview As System.Windows.Forms.Label
    Friend WithEvents EdgeTop As Elegant.Ui.ToggleButton
    Friend WithEvents DiagonalUp As Elegant.Ui.ToggleButton
    Friend WithEvents InsideHorizontal As Elegant.Ui.ToggleButton
    Friend WithEvents EdgeLeft As Elegant.Ui.ToggleButton
    Friend WithEvents EdgeBottom As Elegant.Ui.ToggleButton
    Friend WithEvents InsideVertical As Elegant.Ui.ToggleButton
    Friend WithEvents DiagonalDown As Elegant.Ui.ToggleButton
    Friend WithEvents EdgeRight As Elegant.Ui.ToggleButton
    Friend WithEvents cpColor As Elegant.Ui.DropDownColorPicker
    Friend WithEvents MoreColorsButton1 As Elegant.Ui.MoreColorsButton
    Friend WithEvents tbAutoColor As Elegant.Ui.ToggleButton
    Friend WithEvents Panel2 As Elegant.Ui.Panel
End Class
