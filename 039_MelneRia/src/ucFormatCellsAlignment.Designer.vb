<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.ComponentModel.ToolboxItem(False)>
Partial Class ucFormatCellsAlignment
    Inherits System.Windows.Forms.UserControl

    'UserControl-Element überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Panel1 = New Elegant.Ui.Panel()
        Me.gbTextAlignment = New Elegant.Ui.GroupBox()
        Me.cmbVerticalAlignment = New Elegant.Ui.ComboBox()
        Me.cmbHorizontalAlignment = New Elegant.Ui.ComboBox()
        Me.lblVertical = New Elegant.Ui.Label()
        Me.lblHorizontal = New Elegant.Ui.Label()
        Me.gbTextControl = New Elegant.Ui.GroupBox()
        Me.chkMergeCells = New Elegant.Ui.CheckBox()
        Me.chkShrinkToFit = New Elegant.Ui.CheckBox()
        Me.chkWrapText = New Elegant.Ui.CheckBox()
        Me.gbOrientation = New Elegant.Ui.GroupBox()
        Me.lblOrientation = New System.Windows.Forms.Label()
        Me.lblVertText = New System.Windows.Forms.Label()
        Me.lblDegrees = New Elegant.Ui.Label()
        Me.nupDegrees = New Elegant.Ui.NumericUpDown()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.RectangleShape1 = New Microsoft.VisualBasic.PowerPacks.RectangleShape()
        Me.gbRightToLeft = New Elegant.Ui.GroupBox()
        Me.cmbTextDirection = New Elegant.Ui.ComboBox()
        Me.lblTextDirection = New Elegant.Ui.Label()
        Me.Panel1.SuspendLayout()
        Me.gbTextAlignment.SuspendLayout()
        Me.gbTextControl.SuspendLayout()
        Me.gbOrientation.SuspendLayout()
        CType(Me.nupDegrees, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbRightToLeft.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.gbTextAlignment)
        Me.Panel1.Controls.Add(Me.gbTextControl)
        Me.Panel1.Controls.Add(Me.gbOrientation)
        Me.Panel1.Controls.Add(Me.gbRightToLeft)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(444, 364)
        Me.Panel1.TabIndex = 17
        Me.Panel1.Text = "Panel1"
        '
        'gbTextAlignment
        '
        Me.gbTextAlignment.BackColor = System.Drawing.SystemColors.Window
        Me.gbTextAlignment.Controls.Add(Me.cmbVerticalAlignment)
        Me.gbTextAlignment.Controls.Add(Me.cmbHorizontalAlignment)
        Me.gbTextAlignment.Controls.Add(Me.lblVertical)
        Me.gbTextAlignment.Controls.Add(Me.lblHorizontal)
        Me.gbTextAlignment.Id = "97822ff8-9608-4e99-8620-a75c06a8906f"
        Me.gbTextAlignment.Location = New System.Drawing.Point(3, 3)
        Me.gbTextAlignment.Name = "gbTextAlignment"
        Me.gbTextAlignment.Size = New System.Drawing.Size(281, 107)
        Me.gbTextAlignment.TabIndex = 17
        Me.gbTextAlignment.Text = "GroupBox1"
        '
        'cmbVerticalAlignment
        '
        Me.cmbVerticalAlignment.Editable = False
        Me.cmbVerticalAlignment.FormattingEnabled = False
        Me.cmbVerticalAlignment.Id = "cd287409-3052-4f41-bd21-07c4223e2846"
        Me.cmbVerticalAlignment.Location = New System.Drawing.Point(8, 77)
        Me.cmbVerticalAlignment.Name = "cmbVerticalAlignment"
        Me.cmbVerticalAlignment.Size = New System.Drawing.Size(204, 21)
        Me.cmbVerticalAlignment.TabIndex = 3
        Me.cmbVerticalAlignment.TextEditorWidth = 185
        '
        'cmbHorizontalAlignment
        '
        Me.cmbHorizontalAlignment.Editable = False
        Me.cmbHorizontalAlignment.FormattingEnabled = False
        Me.cmbHorizontalAlignment.Id = "e59de003-743a-4d85-b0fe-c0d1d670fdae"
        Me.cmbHorizontalAlignment.Location = New System.Drawing.Point(8, 37)
        Me.cmbHorizontalAlignment.Name = "cmbHorizontalAlignment"
        Me.cmbHorizontalAlignment.Size = New System.Drawing.Size(204, 21)
        Me.cmbHorizontalAlignment.TabIndex = 2
        Me.cmbHorizontalAlignment.TextEditorWidth = 185
        '
        'lblVertical
        '
        Me.lblVertical.Location = New System.Drawing.Point(8, 61)
        Me.lblVertical.Name = "lblVertical"
        Me.lblVertical.Size = New System.Drawing.Size(32, 13)
        Me.lblVertical.TabIndex = 1
        Me.lblVertical.Text = "Label2"
        '
        'lblHorizontal
        '
        Me.lblHorizontal.Location = New System.Drawing.Point(8, 20)
        Me.lblHorizontal.Name = "lblHorizontal"
        Me.lblHorizontal.Size = New System.Drawing.Size(32, 13)
        Me.lblHorizontal.TabIndex = 0
        Me.lblHorizontal.Text = "Label1"
        '
        'gbTextControl
        '
        Me.gbTextControl.BackColor = System.Drawing.SystemColors.Window
        Me.gbTextControl.Controls.Add(Me.chkMergeCells)
        Me.gbTextControl.Controls.Add(Me.chkShrinkToFit)
        Me.gbTextControl.Controls.Add(Me.chkWrapText)
        Me.gbTextControl.Id = "50652154-856b-46f6-8cde-b0f2234a6caf"
        Me.gbTextControl.Location = New System.Drawing.Point(3, 116)
        Me.gbTextControl.Name = "gbTextControl"
        Me.gbTextControl.Size = New System.Drawing.Size(281, 94)
        Me.gbTextControl.TabIndex = 18
        Me.gbTextControl.Text = "GroupBox1"
        '
        'chkMergeCells
        '
        Me.chkMergeCells.Id = "1e8a8941-05a6-4531-9b99-a59a3c153c23"
        Me.chkMergeCells.Location = New System.Drawing.Point(8, 62)
        Me.chkMergeCells.MaximumSize = New System.Drawing.Size(270, 26)
        Me.chkMergeCells.Name = "chkMergeCells"
        Me.chkMergeCells.Size = New System.Drawing.Size(270, 23)
        Me.chkMergeCells.TabIndex = 2
        Me.chkMergeCells.Text = "CheckBox3"
        '
        'chkShrinkToFit
        '
        Me.chkShrinkToFit.Id = "6b22b9f3-aee6-45b0-a863-bd8eefc55ecb"
        Me.chkShrinkToFit.Location = New System.Drawing.Point(8, 39)
        Me.chkShrinkToFit.MaximumSize = New System.Drawing.Size(270, 26)
        Me.chkShrinkToFit.Name = "chkShrinkToFit"
        Me.chkShrinkToFit.Size = New System.Drawing.Size(270, 23)
        Me.chkShrinkToFit.TabIndex = 1
        Me.chkShrinkToFit.Text = "CheckBox2"
        '
        'chkWrapText
        '
        Me.chkWrapText.Id = "a362f384-db97-489e-9544-883dcfe1d829"
        Me.chkWrapText.Location = New System.Drawing.Point(8, 16)
        Me.chkWrapText.MaximumSize = New System.Drawing.Size(270, 26)
        Me.chkWrapText.Name = "chkWrapText"
        Me.chkWrapText.Size = New System.Drawing.Size(270, 23)
        Me.chkWrapText.TabIndex = 0
        Me.chkWrapText.Text = "CheckBox1"
        '
        'gbOrientation
        '
        Me.gbOrientation.BackColor = System.Drawing.SystemColors.Window
        Me.gbOrientation.Controls.Add(Me.lblOrientation)
        Me.gbOrientation.Controls.Add(Me.lblVertText)
        Me.gbOrientation.Controls.Add(Me.lblDegrees)
        Me.gbOrientation.Controls.Add(Me.nupDegrees)
        Me.gbOrientation.Controls.Add(Me.ShapeContainer1)
        Me.gbOrientation.Id = "0fdbfccb-66c0-4e46-8ef2-64652ec53078"
        Me.gbOrientation.Location = New System.Drawing.Point(293, 4)
        Me.gbOrientation.Name = "gbOrientation"
        Me.gbOrientation.Size = New System.Drawing.Size(141, 206)
        Me.gbOrientation.TabIndex = 20
        Me.gbOrientation.Text = "GroupBox1"
        '
        'lblOrientation
        '
        Me.lblOrientation.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblOrientation.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOrientation.Location = New System.Drawing.Point(35, 16)
        Me.lblOrientation.Name = "lblOrientation"
        Me.lblOrientation.Size = New System.Drawing.Size(96, 160)
        Me.lblOrientation.TabIndex = 8
        '
        'lblVertText
        '
        Me.lblVertText.BackColor = System.Drawing.Color.White
        Me.lblVertText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblVertText.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVertText.ForeColor = System.Drawing.Color.Black
        Me.lblVertText.Location = New System.Drawing.Point(9, 20)
        Me.lblVertText.Name = "lblVertText"
        Me.lblVertText.Size = New System.Drawing.Size(20, 152)
        Me.lblVertText.TabIndex = 11
        Me.lblVertText.Text = "Text"
        Me.lblVertText.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDegrees
        '
        Me.lblDegrees.Location = New System.Drawing.Point(69, 183)
        Me.lblDegrees.Name = "lblDegrees"
        Me.lblDegrees.Size = New System.Drawing.Size(65, 18)
        Me.lblDegrees.TabIndex = 5
        Me.lblDegrees.Text = "Label4"
        '
        'nupDegrees
        '
        Me.nupDegrees.BannerTextStyle = System.Drawing.FontStyle.Regular
        Me.nupDegrees.Id = "3c29dba4-d238-40e8-a9b6-9b837c5a8190"
        Me.nupDegrees.Location = New System.Drawing.Point(5, 179)
        Me.nupDegrees.Maximum = New Decimal(New Integer() {90, 0, 0, 0})
        Me.nupDegrees.Minimum = New Decimal(New Integer() {90, 0, 0, -2147483648})
        Me.nupDegrees.Name = "nupDegrees"
        Me.nupDegrees.Size = New System.Drawing.Size(62, 21)
        Me.nupDegrees.TabIndex = 4
        Me.nupDegrees.TextEditorWidth = 39
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(3, 16)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.RectangleShape1})
        Me.ShapeContainer1.Size = New System.Drawing.Size(135, 187)
        Me.ShapeContainer1.TabIndex = 12
        Me.ShapeContainer1.TabStop = False
        '
        'RectangleShape1
        '
        Me.RectangleShape1.Location = New System.Drawing.Point(2, 0)
        Me.RectangleShape1.Name = "RectangleShape1"
        Me.RectangleShape1.Size = New System.Drawing.Size(27, 158)
        '
        'gbRightToLeft
        '
        Me.gbRightToLeft.BackColor = System.Drawing.SystemColors.Window
        Me.gbRightToLeft.Controls.Add(Me.cmbTextDirection)
        Me.gbRightToLeft.Controls.Add(Me.lblTextDirection)
        Me.gbRightToLeft.Id = "7e53dbc7-0f9f-4c4f-bf91-ed7f1b04e37d"
        Me.gbRightToLeft.Location = New System.Drawing.Point(3, 216)
        Me.gbRightToLeft.Name = "gbRightToLeft"
        Me.gbRightToLeft.Size = New System.Drawing.Size(281, 77)
        Me.gbRightToLeft.TabIndex = 19
        Me.gbRightToLeft.Text = "not visible"
        Me.gbRightToLeft.Visible = False
        '
        'cmbTextDirection
        '
        Me.cmbTextDirection.Editable = False
        Me.cmbTextDirection.FormattingEnabled = False
        Me.cmbTextDirection.Id = "f3c748e6-023f-4e55-9e08-21792fe4b5ba"
        Me.cmbTextDirection.Location = New System.Drawing.Point(8, 39)
        Me.cmbTextDirection.Name = "cmbTextDirection"
        Me.cmbTextDirection.Size = New System.Drawing.Size(204, 21)
        Me.cmbTextDirection.TabIndex = 4
        Me.cmbTextDirection.TextEditorWidth = 185
        '
        'lblTextDirection
        '
        Me.lblTextDirection.Location = New System.Drawing.Point(8, 22)
        Me.lblTextDirection.Name = "lblTextDirection"
        Me.lblTextDirection.Size = New System.Drawing.Size(32, 13)
        Me.lblTextDirection.TabIndex = 3
        Me.lblTextDirection.Text = "Label3"
        '
        'ucFormatCellsAlignment
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.Panel1)
        Me.Name = "ucFormatCellsAlignment"
        Me.Size = New System.Drawing.Size(444, 364)
        Me.Panel1.ResumeLayout(False)
        Me.gbTextAlignment.ResumeLayout(False)
        Me.gbTextAlignment.PerformLayout()
        Me.gbTextControl.ResumeLayout(False)
        Me.gbOrientation.ResumeLayout(False)
        Me.gbOrientation.PerformLayout()
        CType(Me.nupDegrees, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbRightToLeft.ResumeLayout(False)
        Me.gbRightToLeft.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As Elegant.Ui.Panel
    Friend WithEvents gbTextAlignment As Elegant.Ui.GroupBox
    Friend WithEvents cmbVerticalAlignment As Elegant.Ui.ComboBox
    Friend WithEvents cmbHorizontalAlignment As Elegant.Ui.ComboBox
    Friend WithEvents lblVertical As Elegant.Ui.Label
    Friend WithEvents lblHorizontal As Elegant.Ui.Label
    Friend WithEvents gbTextControl As Elegant.Ui.GroupBox
    Friend WithEvents chkMergeCells As Elegant.Ui.CheckBox
    Friend WithEvents chkShrinkToFit As Elegant.Ui.CheckBox
    Friend WithEvents chkWrapText As Elegant.Ui.CheckBox
    Friend WithEvents gbOrientation As Elegant.Ui.GroupBox
    Friend WithEvents lblOrientation As Label
    Friend WithEvents lblVertText As Label
    Friend WithEvents lblDegrees As Elegant.Ui.Label
    Friend WithEvents nupDegrees As Elegant.Ui.NumericUpDown
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents RectangleShape1 As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Friend WithEvents gbRightToLeft As Elegant.Ui.GroupBox
    Friend WithEvents cmbTextDirection As Elegant.Ui.ComboBox
    Friend WithEvents lblTextDirection As Elegant.Ui.Label

End Class
