<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PlannerSettings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PlannerSettings))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.chkFollowPlannerAll = New System.Windows.Forms.CheckBox()
        Me.chkFollowPlanner = New System.Windows.Forms.CheckBox()
        Me.chkPartOfCost = New System.Windows.Forms.CheckBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.CheckBoxEnableCurves = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.DateTimePicker1 = New System.Windows.Forms.DateTimePicker()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.LabelPeriodsRange = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ComboBoxUseWhat = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown()
        Me.ComboBoxDataType = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ComboBoxSubPeriod = New System.Windows.Forms.ComboBox()
        Me.ComboBoxMainPeriod = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnDetails = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.ComboDuration = New System.Windows.Forms.ComboBox()
        Me.ComboStartPeriod = New System.Windows.Forms.ComboBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.WorkbookView1 = New SpreadsheetGear.Windows.Forms.WorkbookView()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.cmbDefaultCurve = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cmbDefaultCurve)
        Me.Panel1.Controls.Add(Me.chkFollowPlannerAll)
        Me.Panel1.Controls.Add(Me.chkFollowPlanner)
        Me.Panel1.Controls.Add(Me.chkPartOfCost)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.CheckBoxEnableCurves)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.DateTimePicker1)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.LabelPeriodsRange)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.ComboBoxUseWhat)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.NumericUpDown1)
        Me.Panel1.Controls.Add(Me.ComboBoxDataType)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.ComboBoxSubPeriod)
        Me.Panel1.Controls.Add(Me.ComboBoxMainPeriod)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'chkFollowPlannerAll
        '
        resources.ApplyResources(Me.chkFollowPlannerAll, "chkFollowPlannerAll")
        Me.chkFollowPlannerAll.Name = "chkFollowPlannerAll"
        Me.chkFollowPlannerAll.UseVisualStyleBackColor = True
        '
        'chkFollowPlanner
        '
        resources.ApplyResources(Me.chkFollowPlanner, "chkFollowPlanner")
        Me.chkFollowPlanner.Name = "chkFollowPlanner"
        Me.chkFollowPlanner.UseVisualStyleBackColor = True
        '
        'chkPartOfCost
        '
        resources.ApplyResources(Me.chkPartOfCost, "chkPartOfCost")
        Me.chkPartOfCost.Checked = True
        Me.chkPartOfCost.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkPartOfCost.Name = "chkPartOfCost"
        Me.chkPartOfCost.UseVisualStyleBackColor = True
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'CheckBoxEnableCurves
        '
        resources.ApplyResources(Me.CheckBoxEnableCurves, "CheckBoxEnableCurves")
        Me.CheckBoxEnableCurves.Name = "CheckBoxEnableCurves"
        Me.CheckBoxEnableCurves.UseVisualStyleBackColor = True
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'DateTimePicker1
        '
        resources.ApplyResources(Me.DateTimePicker1, "DateTimePicker1")
        Me.DateTimePicker1.Name = "DateTimePicker1"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'LabelPeriodsRange
        '
        resources.ApplyResources(Me.LabelPeriodsRange, "LabelPeriodsRange")
        Me.LabelPeriodsRange.Name = "LabelPeriodsRange"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'ComboBoxUseWhat
        '
        Me.ComboBoxUseWhat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxUseWhat.FormattingEnabled = True
        resources.ApplyResources(Me.ComboBoxUseWhat, "ComboBoxUseWhat")
        Me.ComboBoxUseWhat.Name = "ComboBoxUseWhat"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.InterceptArrowKeys = False
        resources.ApplyResources(Me.NumericUpDown1, "NumericUpDown1")
        Me.NumericUpDown1.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'ComboBoxDataType
        '
        Me.ComboBoxDataType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxDataType.FormattingEnabled = True
        resources.ApplyResources(Me.ComboBoxDataType, "ComboBoxDataType")
        Me.ComboBoxDataType.Name = "ComboBoxDataType"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'ComboBoxSubPeriod
        '
        Me.ComboBoxSubPeriod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxSubPeriod.FormattingEnabled = True
        resources.ApplyResources(Me.ComboBoxSubPeriod, "ComboBoxSubPeriod")
        Me.ComboBoxSubPeriod.Name = "ComboBoxSubPeriod"
        '
        'ComboBoxMainPeriod
        '
        Me.ComboBoxMainPeriod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxMainPeriod.FormattingEnabled = True
        resources.ApplyResources(Me.ComboBoxMainPeriod, "ComboBoxMainPeriod")
        Me.ComboBoxMainPeriod.Name = "ComboBoxMainPeriod"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'btnDetails
        '
        resources.ApplyResources(Me.btnDetails, "btnDetails")
        Me.btnDetails.Name = "btnDetails"
        Me.btnDetails.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.ComboDuration)
        Me.Panel2.Controls.Add(Me.btnDetails)
        Me.Panel2.Controls.Add(Me.ComboStartPeriod)
        Me.Panel2.Controls.Add(Me.Button1)
        Me.Panel2.Controls.Add(Me.btnApply)
        Me.Panel2.Controls.Add(Me.ButtonOK)
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'ComboDuration
        '
        Me.ComboDuration.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboDuration.FormattingEnabled = True
        resources.ApplyResources(Me.ComboDuration, "ComboDuration")
        Me.ComboDuration.Name = "ComboDuration"
        '
        'ComboStartPeriod
        '
        Me.ComboStartPeriod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboStartPeriod.FormattingEnabled = True
        resources.ApplyResources(Me.ComboStartPeriod, "ComboStartPeriod")
        Me.ComboStartPeriod.Name = "ComboStartPeriod"
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'btnApply
        '
        resources.ApplyResources(Me.btnApply, "btnApply")
        Me.btnApply.Name = "btnApply"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'ButtonOK
        '
        resources.ApplyResources(Me.ButtonOK, "ButtonOK")
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.WorkbookView1)
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.Name = "Panel3"
        '
        'WorkbookView1
        '
        Me.WorkbookView1.AllowChartExplorer = False
        Me.WorkbookView1.AllowEditCommands = False
        Me.WorkbookView1.AllowRangeExplorer = False
        Me.WorkbookView1.AllowShapeExplorer = False
        Me.WorkbookView1.AllowWorkbookDesigner = False
        Me.WorkbookView1.AllowWorkbookExplorer = False
        resources.ApplyResources(Me.WorkbookView1, "WorkbookView1")
        Me.WorkbookView1.FormulaBar = Nothing
        Me.WorkbookView1.Name = "WorkbookView1"
        Me.WorkbookView1.WorkbookSetState = resources.GetString("WorkbookView1.WorkbookSetState")
        '
        'Timer1
        '
        '
        'cmbDefaultCurve
        '
        Me.cmbDefaultCurve.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDefaultCurve.FormattingEnabled = True
        resources.ApplyResources(Me.cmbDefaultCurve, "cmbDefaultCurve")
        Me.cmbDefaultCurve.Name = "cmbDefaultCurve"
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'PlannerSettings
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.MinimizeBox = False
        Me.Name = "PlannerSettings"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As Panel
    Friend WithEvents LabelPeriodsRange As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents ComboBoxUseWhat As ComboBox
    Friend WithEvents Label4 As Label
    Friend WithEvents NumericUpDown1 As NumericUpDown
    Friend WithEvents ComboBoxDataType As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents ComboBoxSubPeriod As ComboBox
    Friend WithEvents ComboBoxMainPeriod As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Panel3 As Panel
    Friend WithEvents WorkbookView1 As SpreadsheetGear.Windows.Forms.WorkbookView
    Friend WithEvents DateTimePicker1 As DateTimePicker
    Friend WithEvents Label6 As Label
    Friend WithEvents Timer1 As Timer
    Friend WithEvents Button1 As Button
    Friend WithEvents ButtonOK As Button
    Friend WithEvents Label7 As Label
    Friend WithEvents CheckBoxEnableCurves As CheckBox
    Friend WithEvents Label8 As Label
    Friend WithEvents ComboDuration As ComboBox
    Friend WithEvents ComboStartPeriod As ComboBox
    Friend WithEvents btnDetails As Button
    Friend WithEvents btnApply As Button
    Friend WithEvents chkPartOfCost As CheckBox
    Friend WithEvents chkFollowPlanner As CheckBox
    Friend WithEvents chkFollowPlannerAll As CheckBox
    Friend WithEvents cmbDefaultCurve As ComboBox
    Friend WithEvents Label9 As Label
End Class
