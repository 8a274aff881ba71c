Namespace Quick_Devis.NET
Partial Class frmExcelMacrosSettings
    Inherits System.Windows.Forms.Form

    Friend WithEvents TextBoxOverheadWhere As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents PanelOverheadWhat As System.Windows.Forms.Panel
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents RadioButtonOverheadThisSheet As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonOverheadAllSheets As System.Windows.Forms.RadioButton
    Friend WithEvents CheckBoxExportOverhead As System.Windows.Forms.CheckBox
    Friend WithEvents Panel17 As System.Windows.Forms.Panel
    Friend WithEvents PanelReportsWhere As System.Windows.Forms.Panel
    Friend WithEvents ButtonReportProfile As Elegant.Ui.Button
    Friend WithEvents TextBoxReportProfile As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents ButtonReportsWhere As Elegant.Ui.Button
    Friend WithEvents TextBoxReportsWhere As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxExportReports As System.Windows.Forms.CheckBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents PanelFiles As System.Windows.Forms.Panel
    Friend WithEvents CheckBoxOpenResultFrom As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonBrowseResultingFile As Elegant.Ui.Button
    Friend WithEvents TextBoxResultingFile As System.Windows.Forms.TextBox
    Friend WithEvents CheckBoxCopyMacroTo As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonBrowseFileToCopyTo As Elegant.Ui.Button
    Friend WithEvents TextBoxFileToCopyMacroTo As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents ButtonBroseFileMacro As Elegant.Ui.Button
    Friend WithEvents TextBoxFileContainingMacro As System.Windows.Forms.TextBox
    Friend WithEvents ButtonSave As System.Windows.Forms.Button
    Friend WithEvents CheckBoxUseTempFile As System.Windows.Forms.CheckBox
    Friend WithEvents TabMinute As System.Windows.Forms.TabPage
    Friend WithEvents PanelMin As System.Windows.Forms.Panel
    Friend WithEvents PanelMinInside As System.Windows.Forms.Panel
    Friend WithEvents ButtonMinuteWhere As Elegant.Ui.Button
    Friend WithEvents TextBoxExportFileMinutes As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents PanelMinuteWhat As System.Windows.Forms.Panel
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents RadioButtonVisibleColsMin As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonAllColsMin As System.Windows.Forms.RadioButton
    Friend WithEvents CheckBoxExportMinute As System.Windows.Forms.CheckBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents TextBoxMacroToRun As System.Windows.Forms.TextBox
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents ButtonTestWBS As Elegant.Ui.Button
    Friend WithEvents ButtonTestBOQ As Elegant.Ui.Button
    Friend WithEvents ButtonTestMinutes As Elegant.Ui.Button
    Friend WithEvents ButtonTestNomenclatures As Elegant.Ui.Button
    Friend WithEvents ButtonTestPlanner As Elegant.Ui.Button
    Friend WithEvents ButtonTestOverhead As Elegant.Ui.Button
End Class
End Namespace
