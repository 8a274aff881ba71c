Namespace QDV
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class OptionsForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer = Nothing

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OptionsForm))
        Me.formFrameSkinner1 = New Elegant.Ui.FormFrameSkinner()
        Me.OptionsNavigationBar = New Elegant.Ui.NavigationBar()
        Me.PopularPageToggleButton = New Elegant.Ui.ToggleButton()
        Me.DisplayPageToggleButton = New Elegant.Ui.ToggleButton()
        Me.ProofingPageToggleButton = New Elegant.Ui.ToggleButton()
        Me.separator1 = New Elegant.Ui.Separator()
        Me.ResourcesPageToggleButton = New Elegant.Ui.ToggleButton()
        Me.PopularPagePanel = New Panel()
        Me.checkBox1 = New Elegant.Ui.CheckBox()
        Me.numericUpDown1 = New Elegant.Ui.NumericUpDown()
        Me.textBox1 = New Elegant.Ui.TextBox()
        Me.DialogButtonsPanel = New Panel()
        Me.OkButton = New Elegant.Ui.Button()
        Me.CancelBtn = New Elegant.Ui.Button()
        Me.DisplayPagePanel = New Panel()
        Me.label1 = New Elegant.Ui.Label()
        Me.ProofingPagePanel = New Panel()
        Me.label2 = New Elegant.Ui.Label()
        Me.ResourcesPagePanel = New Panel()
        Me.label3 = New Elegant.Ui.Label()
        Me.OptionsNavigationBar.SuspendLayout()
        Me.PopularPagePanel.SuspendLayout()
        CType(Me.numericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DialogButtonsPanel.SuspendLayout()
        Me.DisplayPagePanel.SuspendLayout()
        Me.ProofingPagePanel.SuspendLayout()
        Me.ResourcesPagePanel.SuspendLayout()
        Me.SuspendLayout()
        ' 
        ' formFrameSkinner1
        ' 
        Me.formFrameSkinner1.Form = Me
        ' 
        ' OptionsNavigationBar
        ' 
        Me.OptionsNavigationBar.Controls.Add(Me.PopularPageToggleButton)
        Me.OptionsNavigationBar.Controls.Add(Me.DisplayPageToggleButton)
        Me.OptionsNavigationBar.Controls.Add(Me.ProofingPageToggleButton)
        Me.OptionsNavigationBar.Controls.Add(Me.separator1)
        Me.OptionsNavigationBar.Controls.Add(Me.ResourcesPageToggleButton)
        resources.ApplyResources(Me.OptionsNavigationBar, "OptionsNavigationBar")
        Me.OptionsNavigationBar.Id = "115c9382-c893-4d82-894a-edf4c854e725"
        Me.OptionsNavigationBar.Name = "OptionsNavigationBar"
        Me.OptionsNavigationBar.UseTabToNavigate = False
        Me.OptionsNavigationBar.WrapNavigation = False
        ' 
        ' PopularPageToggleButton
        ' 
        resources.ApplyResources(Me.PopularPageToggleButton, "PopularPageToggleButton")
        Me.PopularPageToggleButton.Id = "e693e7e7-b158-480b-85f2-1713061201ed"
        Me.PopularPageToggleButton.Name = "PopularPageToggleButton"
        Me.PopularPageToggleButton.RadioGroupName = "NavigationBarToggleButtons"
        Me.PopularPageToggleButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.PopularPageToggleButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        ' 
        ' DisplayPageToggleButton
        ' 
        Me.DisplayPageToggleButton.Id = "34e9abd3-a47f-420c-8548-1a90fd557799"
        resources.ApplyResources(Me.DisplayPageToggleButton, "DisplayPageToggleButton")
        Me.DisplayPageToggleButton.Name = "DisplayPageToggleButton"
        Me.DisplayPageToggleButton.RadioGroupName = "NavigationBarToggleButtons"
        Me.DisplayPageToggleButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.DisplayPageToggleButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        ' 
        ' ProofingPageToggleButton
        ' 
        Me.ProofingPageToggleButton.Id = "958b6cee-9d82-4cdd-ae37-5225335a7d46"
        resources.ApplyResources(Me.ProofingPageToggleButton, "ProofingPageToggleButton")
        Me.ProofingPageToggleButton.Name = "ProofingPageToggleButton"
        Me.ProofingPageToggleButton.RadioGroupName = "NavigationBarToggleButtons"
        Me.ProofingPageToggleButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ProofingPageToggleButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        ' 
        ' separator1
        ' 
        Me.separator1.Id = "39424560-a8f8-40c5-b371-5a1061fe707b"
        resources.ApplyResources(Me.separator1, "separator1")
        Me.separator1.Name = "separator1"
        Me.separator1.Orientation = Elegant.Ui.SeparatorOrientation.Vertical
        ' 
        ' ResourcesPageToggleButton
        ' 
        Me.ResourcesPageToggleButton.Id = "436864ee-806c-4b0e-bdcd-4fbb380c276c"
        resources.ApplyResources(Me.ResourcesPageToggleButton, "ResourcesPageToggleButton")
        Me.ResourcesPageToggleButton.Name = "ResourcesPageToggleButton"
        Me.ResourcesPageToggleButton.RadioGroupName = "NavigationBarToggleButtons"
        Me.ResourcesPageToggleButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ResourcesPageToggleButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        ' 
        ' PopularPagePanel
        ' 
        Me.PopularPagePanel.Controls.Add(Me.checkBox1)
        Me.PopularPagePanel.Controls.Add(Me.numericUpDown1)
        Me.PopularPagePanel.Controls.Add(Me.textBox1)
        resources.ApplyResources(Me.PopularPagePanel, "PopularPagePanel")
        Me.PopularPagePanel.Name = "PopularPagePanel"
        ' 
        ' checkBox1
        ' 
        Me.checkBox1.Id = "507018b1-f4ac-4758-87e4-9cfe7e0b712e"
        resources.ApplyResources(Me.checkBox1, "checkBox1")
        Me.checkBox1.Name = "checkBox1"
        ' 
        ' numericUpDown1
        ' 
        Me.numericUpDown1.BackColor = System.Drawing.SystemColors.Window
        Me.numericUpDown1.BannerTextStyle = System.Drawing.FontStyle.Regular
        Me.numericUpDown1.Id = "f4795c63-c774-4be9-948a-139931c1dd89"
        Me.numericUpDown1.InformativenessFixedLevel = "Elegant.Ui.NumericUpDownInformativenessLevel:NumericUpDownWithLabel"
        resources.ApplyResources(Me.numericUpDown1, "numericUpDown1")
        Me.numericUpDown1.Name = "numericUpDown1"
        Me.numericUpDown1.TextEditorWidth = 51
        ' 
        ' textBox1
        ' 
        Me.textBox1.BackColor = System.Drawing.SystemColors.Window
        Me.textBox1.Id = "e4f60273-8885-4619-abb4-2910538af285"
        Me.textBox1.InformativenessFixedLevel = "Elegant.Ui.TextBoxInformativenessLevel:TextBoxWithLabel"
        resources.ApplyResources(Me.textBox1, "textBox1")
        Me.textBox1.Name = "textBox1"
        Me.textBox1.TextEditorWidth = 116
        ' 
        ' DialogButtonsPanel
        ' 
        Me.DialogButtonsPanel.Controls.Add(Me.OkButton)
        Me.DialogButtonsPanel.Controls.Add(Me.CancelBtn)
        resources.ApplyResources(Me.DialogButtonsPanel, "DialogButtonsPanel")
        Me.DialogButtonsPanel.Name = "DialogButtonsPanel"
        ' 
        ' OkButton
        ' 
        Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OkButton.Id = "57fdda10-bea7-4e67-8d1f-2add31d79179"
        resources.ApplyResources(Me.OkButton, "OkButton")
        Me.OkButton.Name = "OkButton"
        ' 
        ' CancelBtn
        ' 
        Me.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelBtn.Id = "973ac621-b014-4bc3-90ca-b8150fc9c05d"
        resources.ApplyResources(Me.CancelBtn, "CancelBtn")
        Me.CancelBtn.Name = "CancelBtn"
        ' 
        ' DisplayPagePanel
        ' 
        Me.DisplayPagePanel.Controls.Add(Me.label1)
        resources.ApplyResources(Me.DisplayPagePanel, "DisplayPagePanel")
        Me.DisplayPagePanel.Name = "DisplayPagePanel"
        ' 
        ' label1
        ' 
        resources.ApplyResources(Me.label1, "label1")
        Me.label1.Name = "label1"
        ' 
        ' ProofingPagePanel
        ' 
        Me.ProofingPagePanel.Controls.Add(Me.label2)
        resources.ApplyResources(Me.ProofingPagePanel, "ProofingPagePanel")
        Me.ProofingPagePanel.Name = "ProofingPagePanel"
        ' 
        ' label2
        ' 
        resources.ApplyResources(Me.label2, "label2")
        Me.label2.Name = "label2"
        ' 
        ' ResourcesPagePanel
        ' 
        Me.ResourcesPagePanel.Controls.Add(Me.label3)
        resources.ApplyResources(Me.ResourcesPagePanel, "ResourcesPagePanel")
        Me.ResourcesPagePanel.Name = "ResourcesPagePanel"
        ' 
        ' label3
        ' 
        resources.ApplyResources(Me.label3, "label3")
        Me.label3.Name = "label3"
        ' 
        ' OptionsForm
        ' 
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.CancelBtn
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.ResourcesPagePanel)
        Me.Controls.Add(Me.ProofingPagePanel)
        Me.Controls.Add(Me.DisplayPagePanel)
        Me.Controls.Add(Me.OptionsNavigationBar)
        Me.Controls.Add(Me.DialogButtonsPanel)
        Me.Controls.Add(Me.PopularPagePanel)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "OptionsForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.OptionsNavigationBar.ResumeLayout(False)
        Me.OptionsNavigationBar.PerformLayout()
        Me.PopularPagePanel.ResumeLayout(False)
        Me.PopularPagePanel.PerformLayout()
        CType(Me.numericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DialogButtonsPanel.ResumeLayout(False)
        Me.DisplayPagePanel.ResumeLayout(False)
        Me.DisplayPagePanel.PerformLayout()
        Me.ProofingPagePanel.ResumeLayout(False)
        Me.ProofingPagePanel.PerformLayout()
        Me.ResourcesPagePanel.ResumeLayout(False)
        Me.ResourcesPagePanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Private formFrameSkinner1 As FormFrameSkinner
    Private OptionsNavigationBar As NavigationBar
    Private PopularPagePanel As Panel
    Private WithEvents PopularPageToggleButton As ToggleButton
    Private WithEvents DisplayPageToggleButton As ToggleButton
    Private WithEvents ProofingPageToggleButton As ToggleButton
    Private separator1 As Separator
    Private WithEvents ResourcesPageToggleButton As ToggleButton
    Private DialogButtonsPanel As Panel
    Private numericUpDown1 As NumericUpDown
    Private textBox1 As TextBox
    Private ResourcesPagePanel As Panel
    Private label3 As Label
    Private ProofingPagePanel As Panel
    Private label2 As Label
    Private DisplayPagePanel As Panel
    Private label1 As Label
    Private checkBox1 As CheckBox
    Private OkButton As Button
    Private CancelBtn As Button
End Class
End Namespace
