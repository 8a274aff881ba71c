Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditMultipleGanttTasks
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditMultipleGanttTasks))
        Me.ComboBoxTaskType = New System.Windows.Forms.ComboBox()
        Me.ComboBoxDurationType = New System.Windows.Forms.ComboBox()
        Me.LabelDurationType = New System.Windows.Forms.Label()
        Me.TextBoxDuration = New System.Windows.Forms.TextBox()
        Me.LabelDuration = New System.Windows.Forms.Label()
        Me.DateTimePickerStartDate = New System.Windows.Forms.DateTimePicker()
        Me.LabelStartDate = New System.Windows.Forms.Label()
        Me.DateTimePickerEndDate = New System.Windows.Forms.DateTimePicker()
        Me.LabelEndDate = New System.Windows.Forms.Label()
        Me.LabelTaskType = New System.Windows.Forms.Label()
        Me.CheckBoxASAP = New System.Windows.Forms.CheckBox()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.CheckBoxKeepStartDate = New System.Windows.Forms.CheckBox()
        Me.CheckBoxKeepEndDate = New System.Windows.Forms.CheckBox()
        Me.CheckBoxKeepDurations = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'ComboBoxTaskType
        '
        Me.ComboBoxTaskType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxTaskType.FormattingEnabled = True
        Me.ComboBoxTaskType.Items.AddRange(New Object() {resources.GetString("ComboBoxTaskType.Items"), resources.GetString("ComboBoxTaskType.Items1"), resources.GetString("ComboBoxTaskType.Items2"), resources.GetString("ComboBoxTaskType.Items3"), resources.GetString("ComboBoxTaskType.Items4")})
        resources.ApplyResources(Me.ComboBoxTaskType, "ComboBoxTaskType")
        Me.ComboBoxTaskType.Name = "ComboBoxTaskType"
        '
        'ComboBoxDurationType
        '
        Me.ComboBoxDurationType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxDurationType.FormattingEnabled = True
        Me.ComboBoxDurationType.Items.AddRange(New Object() {resources.GetString("ComboBoxDurationType.Items"), resources.GetString("ComboBoxDurationType.Items1"), resources.GetString("ComboBoxDurationType.Items2")})
        resources.ApplyResources(Me.ComboBoxDurationType, "ComboBoxDurationType")
        Me.ComboBoxDurationType.Name = "ComboBoxDurationType"
        '
        'LabelDurationType
        '
        resources.ApplyResources(Me.LabelDurationType, "LabelDurationType")
        Me.LabelDurationType.Name = "LabelDurationType"
        '
        'TextBoxDuration
        '
        resources.ApplyResources(Me.TextBoxDuration, "TextBoxDuration")
        Me.TextBoxDuration.Name = "TextBoxDuration"
        '
        'LabelDuration
        '
        resources.ApplyResources(Me.LabelDuration, "LabelDuration")
        Me.LabelDuration.Name = "LabelDuration"
        '
        'DateTimePickerStartDate
        '
        resources.ApplyResources(Me.DateTimePickerStartDate, "DateTimePickerStartDate")
        Me.DateTimePickerStartDate.Name = "DateTimePickerStartDate"
        '
        'LabelStartDate
        '
        resources.ApplyResources(Me.LabelStartDate, "LabelStartDate")
        Me.LabelStartDate.Name = "LabelStartDate"
        '
        'DateTimePickerEndDate
        '
        resources.ApplyResources(Me.DateTimePickerEndDate, "DateTimePickerEndDate")
        Me.DateTimePickerEndDate.Name = "DateTimePickerEndDate"
        '
        'LabelEndDate
        '
        resources.ApplyResources(Me.LabelEndDate, "LabelEndDate")
        Me.LabelEndDate.Name = "LabelEndDate"
        '
        'LabelTaskType
        '
        resources.ApplyResources(Me.LabelTaskType, "LabelTaskType")
        Me.LabelTaskType.Name = "LabelTaskType"
        '
        'CheckBoxASAP
        '
        resources.ApplyResources(Me.CheckBoxASAP, "CheckBoxASAP")
        Me.CheckBoxASAP.Checked = True
        Me.CheckBoxASAP.CheckState = System.Windows.Forms.CheckState.Indeterminate
        Me.CheckBoxASAP.Name = "CheckBoxASAP"
        Me.CheckBoxASAP.ThreeState = True
        Me.CheckBoxASAP.UseVisualStyleBackColor = True
        '
        'ButtonOK
        '
        resources.ApplyResources(Me.ButtonOK, "ButtonOK")
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.ButtonCancel, "ButtonCancel")
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        '
        'CheckBoxKeepStartDate
        '
        resources.ApplyResources(Me.CheckBoxKeepStartDate, "CheckBoxKeepStartDate")
        Me.CheckBoxKeepStartDate.Name = "CheckBoxKeepStartDate"
        Me.CheckBoxKeepStartDate.UseVisualStyleBackColor = True
        '
        'CheckBoxKeepEndDate
        '
        resources.ApplyResources(Me.CheckBoxKeepEndDate, "CheckBoxKeepEndDate")
        Me.CheckBoxKeepEndDate.Name = "CheckBoxKeepEndDate"
        Me.CheckBoxKeepEndDate.UseVisualStyleBackColor = True
        '
        'CheckBoxKeepDurations
        '
        resources.ApplyResources(Me.CheckBoxKeepDurations, "CheckBoxKeepDurations")
        Me.CheckBoxKeepDurations.Name = "CheckBoxKeepDurations"
        Me.CheckBoxKeepDurations.UseVisualStyleBackColor = True
        '
        'frmEditMultipleGanttTasks
        '
        Me.AcceptButton = Me.ButtonOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.Controls.Add(Me.CheckBoxKeepDurations)
        Me.Controls.Add(Me.CheckBoxKeepEndDate)
        Me.Controls.Add(Me.CheckBoxKeepStartDate)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.CheckBoxASAP)
        Me.Controls.Add(Me.LabelTaskType)
        Me.Controls.Add(Me.LabelStartDate)
        Me.Controls.Add(Me.DateTimePickerStartDate)
        Me.Controls.Add(Me.LabelDurationType)
        Me.Controls.Add(Me.ComboBoxDurationType)
        Me.Controls.Add(Me.ComboBoxTaskType)
        Me.Controls.Add(Me.DateTimePickerEndDate)
        Me.Controls.Add(Me.LabelEndDate)
        Me.Controls.Add(Me.LabelDuration)
        Me.Controls.Add(Me.TextBoxDuration)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmEditMultipleGanttTasks"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ComboBoxTaskType As ComboBox
    Friend WithEvents ComboBoxDurationType As ComboBox
    Friend WithEvents LabelDurationType As Label
    Friend WithEvents TextBoxDuration As TextBox
    Friend WithEvents LabelDuration As Label
    Friend WithEvents DateTimePickerStartDate As DateTimePicker
    Friend WithEvents LabelStartDate As Label
    Friend WithEvents DateTimePickerEndDate As DateTimePicker
    Friend WithEvents LabelEndDate As Label
    Friend WithEvents LabelTaskType As Label
    Friend WithEvents CheckBoxASAP As CheckBox
    Friend WithEvents ButtonOK As Button
    Friend WithEvents ButtonCancel As Button
    Friend WithEvents Timer1 As Timer
    Friend WithEvents CheckBoxKeepStartDate As CheckBox
    Friend WithEvents CheckBoxKeepEndDate As CheckBox
    Friend WithEvents CheckBoxKeepDurations As CheckBox
End Class
End Namespace
