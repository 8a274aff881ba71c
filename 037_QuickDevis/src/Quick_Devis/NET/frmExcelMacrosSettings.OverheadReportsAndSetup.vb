' Edits the settings of one Excel macro attached to an estimate, covering planner, overhead,
' report and global-variable exports, and lets each export be tried at once. The constructor fills
' the combos, the ten-slot report list and the overhead sheet list from the estimate, then calls
' LoadMacroSettings. Per-report edits are written into TempMacroSettings at the index selected in
' ListBoxReports, and FillSelectedReportSettings copies that slot back into the controls. Save
' writes MacroSettings as XML into the macro file under the entry "Settings.xml" and registers the
' macro with the estimate when a GUID was given. Each test button builds a clRunExcelMacros and
' shows any non-empty message it returns as an error.
Imports System.IO
Imports System.Xml.Serialization
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports LorsaTro.Common
Imports System.Data.SQLite

Namespace Quick_Devis.NET
Partial Public Class frmExcelMacrosSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>Checks the planner's format.</summary>
    Private Sub CheckFormatPlanner()
        ' The extension is lower-cased, so ".XML" and ".xml" both open the planner options panel;
        ' any other extension, including none, disables it.
        If System.IO.Path.GetExtension(Me._FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(Me.TextBoxPlannerWhere.Text.Trim)).ToLower = ".xml" Then
            Me.PanelPlannerWhat.Enabled = True
        ElseIf System.IO.Path.GetExtension(Me._FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(Me.TextBoxPlannerWhere.Text.Trim)).ToLower = ".ppp" Then
            ' A ".ppp" target disables the panel but still forces calendar and constraints on and
            ' auto-schedule off, so those three settings are fixed for that format.
            Me.PanelPlannerWhat.Enabled = False
            Me.CheckBoxPlannerCalendar.Checked = True
            Me.CheckBoxPlannerAutoSchedule.Checked = False
            Me.CheckBoxPlannerConstraints.Checked = True
        Else
            ' For an unknown extension, every planner option is unchecked as well as disabled.
            Me.PanelPlannerWhat.Enabled = False
            Me.CheckBoxPlannerCalendar.Checked = False
            Me.CheckBoxPlannerAutoSchedule.Checked = False
            Me.CheckBoxPlannerConstraints.Checked = False
        End If
    End Sub

    Private Sub ButtonPlannerWhere_Click(sender As System.Object, e As System.EventArgs) Handles ButtonPlannerWhere.Click
        ' CheckFileExists is False, so a new file name can be typed as the export target; only its
        ' folder has to exist.
        Dim OFD1 As New SaveFileDialog ' open dialog box
        OFD1.Title = My.Resources.Resources.ExportPlannerTo
        OFD1.Filter = My.Resources.Resources.AllPlannerFiles
        OFD1.CheckFileExists = False
        OFD1.CheckPathExists = True
        OFD1.FilterIndex = 0
        If OFD1.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            Me.TextBoxPlannerWhere.Text = OFD1.FileName
        End If
    End Sub

    Private Sub CheckBoxExportOverhead_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBoxExportOverhead.CheckedChanged
        If CheckBoxExportOverhead.Checked Then
            Me.PanelOverheadWhere.Enabled = True
            ' Test stays disabled while the path is blank or only spaces, matching the rule in
            ' TextBoxOverheadWhere_TextChanged.
            If Me.TextBoxOverheadWhere.Text.Trim <> "" Then
                Me.ButtonTestOverhead.Enabled = True
            Else
                Me.ButtonTestOverhead.Enabled = False
            End If
        Else
            Me.PanelOverheadWhere.Enabled = False
        End If
        ' The sheet list's enabled state is refreshed here too, so it follows the all-sheets radio
        ' button even when export is toggled.
        Me.CheckListSheets()
    End Sub

    Private Sub CheckListSheets()
        ' The checked list only matters when specific sheets are chosen, so it is greyed out while
        ' "all sheets" is selected.
        If Me.RadioButtonOverheadAllSheets.Checked Then
            Me.CheckedListBoxOverheadSheets.Enabled = False
        Else
            Me.CheckedListBoxOverheadSheets.Enabled = True
        End If
    End Sub

    Private Sub TextBoxOverheadWhere_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBoxOverheadWhere.TextChanged
        If Me.TextBoxOverheadWhere.Text.Trim <> "" Then
            Me.ButtonTestOverhead.Enabled = True
        Else
            Me.ButtonTestOverhead.Enabled = False
        End If
    End Sub

    Private Sub ButtonOverheadWhere_Click(sender As System.Object, e As System.EventArgs) Handles ButtonOverheadWhere.Click
        Dim OFD1 As New SaveFileDialog ' open dialog box
        OFD1.Title = My.Resources.Resources.ExportOverheadTo
        OFD1.Filter = My.Resources.Resources.ExcelFiles
        OFD1.CheckFileExists = False
        OFD1.CheckPathExists = True
        OFD1.FilterIndex = 0
        If OFD1.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            Me.TextBoxOverheadWhere.Text = OFD1.FileName
        End If
    End Sub

    Private Sub ButtonTestOverhead_Click(sender As System.Object, e As System.EventArgs) Handles ButtonTestOverhead.Click
        ' Each test builds its own clRunExcelMacros on the owning estimate form, so no runner
        ' state carries over between tests.
        Dim MacroExec As clRunExcelMacros = New clRunExcelMacros(Me._FrmEstimate)
        Dim SheetList() As String = Nothing
        Dim SheetFull As String = ""
        Dim BackMessage As String
        ' With "all sheets" selected, SheetFull stays empty and the all-sheets flag alone tells
        ' the export what to take.
        If Me.RadioButtonOverheadAllSheets.Checked = False Then
            If Me.CheckedListBoxOverheadSheets.CheckedItems.Count > 0 Then
                ReDim SheetList(Me.CheckedListBoxOverheadSheets.CheckedItems.Count - 1)
                For i As Integer = 0 To Me.CheckedListBoxOverheadSheets.CheckedItems.Count - 1
                    ' Items for sheets that have a GUID were added as "Name [GUID]", so the text
                    ' from "[" onward is kept; for example "Costs [X1]" becomes "[X1]", while an
                    ' item without a bracket keeps its full name.
                    SheetList(i) = Me.CheckedListBoxOverheadSheets.CheckedItems(i).ToString.Trim
                    If InStr(SheetList(i), "[") > 0 Then
                        SheetList(i) = Mid(SheetList(i), InStr(SheetList(i), "[")).Trim
                    End If
                    ' Every entry is followed by "|", including the last; for example two checked
                    ' items give "[X1]|Summary|".
                    SheetFull &= SheetList(i) & "|"
                Next
            End If
            ' SheetList is only allocated when at least one item is checked, so Nothing here means
            ' none were checked.
            If IsNothing(SheetList) Then
                MdlCommonQDV.MsgBox("Must select some sheets to export!", MsgBoxStyle.Exclamation, "", Nothing)
                Exit Sub
            End If
        End If
        ' The root path and the user-adapted path are joined by plain concatenation, so any
        ' separator between them has to come from the values themselves.
        BackMessage = MacroExec.XLMacro_ExportOverhead(Me._RootPath & Me._FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(Me.TextBoxOverheadWhere.Text.Trim), SheetFull, Me.RadioButtonOverheadAllSheets.Checked)
        If BackMessage <> "" Then
            MdlCommonQDV.MsgBox(BackMessage, MsgBoxStyle.Exclamation, "", Nothing)
        Else
            ' The success path is rebuilt the same way as the export path, so the message names
            ' the file that was written.
            Me.ExportSucceded(Me._RootPath & Me._FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(Me.TextBoxOverheadWhere.Text.Trim))
        End If
    End Sub

    Private Sub CheckBoxExportReports_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBoxExportReports.CheckedChanged
        If CheckBoxExportReports.Checked Then
            ' The flag is stored in the temporary settings and not only in the panel state, so it
            ' is kept with the other per-report values.
            Me.TempMacroSettings.ExportReports = True
            Me.PanelReportsWhere.Enabled = True
            Me.CheckExportButtonReport()
        Else
            Me.TempMacroSettings.ExportReports = False
            Me.PanelReportsWhere.Enabled = False
        End If
        ' Refreshing here reloads the selected report's fields and the Test button state after the
        ' panel is toggled.
        Me.FillSelectedReportSettings()
    End Sub

    Private Sub ButtonReportProfile_Click(sender As System.Object, e As System.EventArgs) Handles ButtonReportProfile.Click
        Dim OFD1 As New OpenFileDialog ' open dialog box
        OFD1.Title = My.Resources.Resources.SelectReportProfile
        OFD1.Filter = My.Resources.Resources.ReportProfilesPattern
        ' Unlike the export targets, the profile must already exist, so CheckFileExists is True.
        OFD1.CheckFileExists = True
        OFD1.CheckPathExists = True
        OFD1.FilterIndex = 0
        If OFD1.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            Me.TextBoxReportProfile.Text = OFD1.FileName
        End If
    End Sub

    Private Sub ButtonReportsWhere_Click(sender As System.Object, e As System.EventArgs) Handles ButtonReportsWhere.Click
        Dim OFD1 As New SaveFileDialog ' open dialog box
        OFD1.Title = My.Resources.Resources.ExportReportTo
        OFD1.Filter = My.Resources.Resources.ExcelFiles
        OFD1.CheckFileExists = False
        OFD1.CheckPathExists = True
        OFD1.FilterIndex = 0
        If OFD1.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            Me.TextBoxReportsWhere.Text = OFD1.FileName
        End If
    End Sub

    Private Sub TextBoxReportProfile_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBoxReportProfile.TextChanged
        ' Edits are written to the slot of the selected report; with no selection the text stays
        ' on screen only, and FillSelectedReportSettings then blanks it.
        If Me.ListBoxReports.SelectedIndex >= 0 Then
            Me.TempMacroSettings.FromProfile(Me.ListBoxReports.SelectedIndex) = Me.TextBoxReportProfile.Text.Trim
        End If
        Me.CheckExportButtonReport()
    End Sub
    Private Sub TextBoxReportProfile_MouseClick(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles TextBoxReportProfile.MouseDown
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            ' A right click records which text box was clicked and calls PaintListbox for it; any
            ' other button hides ListFile.
            TextClicked = Me.TextBoxReportProfile
            Call PaintListbox(TextClicked)
        Else
            Me.ListFile.Visible = False
        End If
    End Sub

    Private Sub TextBoxReportsWhere_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBoxReportsWhere.TextChanged
        ' FillSelectedReportSettings sets this text from the same slot, so the write-back during
        ' that fill stores an unchanged value.
        If Me.ListBoxReports.SelectedIndex >= 0 Then
            Me.TempMacroSettings.ExportWhere(Me.ListBoxReports.SelectedIndex) = Me.TextBoxReportsWhere.Text.Trim
        End If
        Me.CheckExportButtonReport()
    End Sub

    Private Sub CheckExportButtonReport()
        ' Both the profile and the target are required before a report can be tested; blanks and
        ' spaces count as empty.
        If Me.TextBoxReportProfile.Text.Trim <> "" And Me.TextBoxReportsWhere.Text.Trim <> "" Then
            Me.ButtonTestReport.Enabled = True
        Else
            Me.ButtonTestReport.Enabled = False
        End If
    End Sub

    Private Sub ButtonTestReport_Click(sender As System.Object, e As System.EventArgs) Handles ButtonTestReport.Click
        Dim MacroExec As clRunExcelMacros = New clRunExcelMacros(Me._FrmEstimate)
        ' Only the target path gets the root path prefix; the profile path is user-adapted but
        ' passed as it is. The with-formula radio button decides the mode.
        Dim BackMessage As String = MacroExec.XLMacro_ExportReport(Me._RootPath & Me._FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(Me.TextBoxReportsWhere.Text.Trim), Me._FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(Me.TextBoxReportProfile.Text.Trim), Me.RadioButtonReportWithFmla.Checked)
        If BackMessage <> "" Then
            MdlCommonQDV.MsgBox(BackMessage, MsgBoxStyle.Exclamation, "", Nothing)
        Else
            Me.ExportSucceded(Me._RootPath & Me._FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(Me.TextBoxReportsWhere.Text.Trim))
        End If
    End Sub

    Private Sub CheckBoxExportGlobalVariables_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBoxExportGlobalVariables.CheckedChanged
        ' Unlike the overhead and report panels, this toggle changes only the panel and does not
        ' re-check the Test button.
        If CheckBoxExportGlobalVariables.Checked Then
            Me.PanelGlobalVariables.Enabled = True
        Else
            Me.PanelGlobalVariables.Enabled = False
        End If
    End Sub

    Private Sub TextBoxExportToGlobalVariables_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBoxExportToGlobalVariables.TextChanged
        If Me.TextBoxExportToGlobalVariables.Text.Trim <> "" Then
            Me.ButtonTestGlobalVariables.Enabled = True
        Else
            Me.ButtonTestGlobalVariables.Enabled = False
        End If
    End Sub

    Private Sub ButtonBrowseGlobalVariables_Click(sender As System.Object, e As System.EventArgs) Handles ButtonBrowseGlobalVariables.Click
        Dim OFD1 As New SaveFileDialog ' open dialog box
        OFD1.Title = My.Resources.Resources.ExportGLVTo
        OFD1.Filter = My.Resources.Resources.ExcelFiles
        OFD1.CheckFileExists = False
        OFD1.CheckPathExists = True
        OFD1.FilterIndex = 0
        If OFD1.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            Me.TextBoxExportToGlobalVariables.Text = OFD1.FileName
        End If
    End Sub

    Private Sub ButtonTestGlobalVariables_Click(sender As System.Object, e As System.EventArgs) Handles ButtonTestGlobalVariables.Click
        Dim MacroExec As clRunExcelMacros = New clRunExcelMacros(Me._FrmEstimate)
        ' Global variables take only a target path, built like the other exports from the root
        ' path plus the user-adapted text.
        Dim BackMessage As String = MacroExec.XLMacro_ExportGlobalVariables(Me._RootPath & Me._FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(Me.TextBoxExportToGlobalVariables.Text.Trim))
        If BackMessage <> "" Then
            MdlCommonQDV.MsgBox(BackMessage, MsgBoxStyle.Exclamation, "", Nothing)
        Else
            Me.ExportSucceded(Me._RootPath & Me._FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(Me.TextBoxExportToGlobalVariables.Text.Trim))
        End If
    End Sub

#Region "Variables"
    ''' <summary>
    ''' This is the object that Serialize writes and that Deserialize replaces, and its four report
    ''' arrays are sized in the constructor.
    ''' </summary>
    Dim MacroSettings As clRunExcelMacros.MacroSettings = New clRunExcelMacros.MacroSettings
    Dim _FrmEstimate As frmEstimate
    ''' <summary>
    ''' Defaults to the 24-character task id that GetTextFromTaskID shows as the full estimate, so
    ''' the scope starts at the whole estimate until a task is picked.
    ''' </summary>
    Dim _NomenclatureTask As String = "001000000000000000000000"
    Dim _MacroName As String = ""
    Dim _FullPath As String = ""
    Dim _RootPath As String = ""
    Dim _GUID As String = ""
#End Region

    ''' <summary>Initializes a new instance of the <see cref="frmExcelMacrosSettings" /> class.</summary>
    ''' <param name="FrmEstimateImage">The FRM estimate image.</param>
    Public Sub New(ByVal FrmEstimateImage As frmEstimate, ByVal MacroName As String, ByVal FullPath As String, ByVal RootPath As String, ByVal GUID As String)
        Dim WB As SpreadsheetGear.IWorkbook
        Dim i As Integer
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _FrmEstimate = FrmEstimateImage
        ' _Estimate is used by Serialize and Deserialize for the temp-file and archive calls.
        _Estimate = FrmEstimateImage.MatchingEstimate
        _MacroName = MacroName
        _FullPath = FullPath
        _RootPath = RootPath
        Me._GUID = GUID
        Me.Text = My.Resources.Resources.EditingExcelMacro & " " & MacroName
        ' Reports
        Me.ListBoxReports.Items.Clear()
        ' Ten fixed entries, whose indexes 0 to 9 match the ten slots of the per-report arrays
        ' sized below.
        For i = 1 To 10
            Me.ListBoxReports.Items.Add(String.Format("Report #{0}", i.ToString))
        Next
        ' Nomenclature
        WB = Me._FrmEstimate.MatchingEstimate.GetOverheadWorkbook
        ' The overhead workbook is read before the nomenclature set-up and is used further down to
        ' build the overhead sheet list.
        Me._FrmEstimate.clNomen.Initialize(False)
        ' GroupBy
        Me.ComboBoxNomenclaturesGroupBy.Items.Clear()
        For Each Pair As KeyValuePair(Of String, String) In Me._FrmEstimate.MatchingEstimate.GroupbySortedList
            ' The None entry is left out of the group-by choices.
            If My.Resources.Resources.General_None <> Pair.Key.ToString Then
                Me.ComboBoxNomenclaturesGroupBy.Items.Add(Pair.Key.ToString)
            End If
        Next
        ' Group-by starts on "Manufacturer": the combo shows that column's display name and the
        ' estimate form gets the internal key.
        Me.ComboBoxNomenclaturesGroupBy.Text = Me._FrmEstimate.clNomen.VarColsNomen("Manufacturer").ShownName("")
        Me._FrmEstimate.NomenclaturesGroupBy = "Manufacturer"
        ' Column Sort
        Me.ComboBoxNomenclaturesSortBy.Items.Clear()
        For Each Pair As KeyValuePair(Of String, String) In Me._FrmEstimate.MatchingEstimate.SortBySortedListReport
            Me.ComboBoxNomenclaturesSortBy.Items.Add(Pair.Key.ToString)
        Next
        Me.ComboBoxNomenclaturesSortBy.Text = My.Resources.Resources.General_None
        ' The sort combo shows the None label while the form's sort key is the empty string.
        Me._FrmEstimate.NomenclaturesSortBy = ""
        ' Filters
        Me.ComboBoxNomenclaturesFilter.Items.Clear()
        For Each Pair As KeyValuePair(Of String, Integer) In Me._FrmEstimate.MatchingEstimate.Filter1SortedList
            Me.ComboBoxNomenclaturesFilter.Items.Add(Pair.Key.ToString)
        Next
        ' The index is set first and the Text is then set to the resource label, so the combo
        ' shows that label.
        ComboBoxNomenclaturesFilter.SelectedIndex = 3
        Me.ComboBoxNomenclaturesFilter.Text = My.Resources.Resources.Nomen_Filter1_AllRowsWithValuesAndQuantities
        ComboBoxNomenclaturesColor.Items.Clear()
        For Each Pair As KeyValuePair(Of String, Integer) In Me._FrmEstimate.MatchingEstimate.ColorSortedList
            Me.ComboBoxNomenclaturesColor.Items.Add(Pair.Key.ToString)
        Next
        ComboBoxNomenclaturesColor.SelectedIndex = 0
        Me.ComboBoxNomenclaturesColor.Text = My.Resources.Resources.FiltersAll
        ' Modes
        ComboBoxNomenclaturesMode.Items.Clear()
        For Each Pair As KeyValuePair(Of String, Integer) In Me._FrmEstimate.MatchingEstimate.ModeList
            Me.ComboBoxNomenclaturesMode.Items.Add(Pair.Key.ToString)
        Next
        ComboBoxNomenclaturesMode.SelectedIndex = 2
        Me.ComboBoxNomenclaturesMode.Text = My.Resources.Resources.Nomen_Mode_GroupedRows
        ' Taches
        ComboBoxNomenclaturesScope.Items.Clear()
        ' The scope combo holds only one item at a time and starts at the full estimate;
        ' ComboBoxNomenclaturesScope_Click replaces it with the chosen task.
        ComboBoxNomenclaturesScope.Items.Add(My.Resources.Resources.FullEstimate)
        Me.ComboBoxNomenclaturesScope.Text = My.Resources.Resources.FullEstimate
        Me.CheckedListBoxOverheadSheets.Items.Clear()
        For Each WS As IWorksheet In WB.Worksheets
            Dim SheetTmp As String = WS.Name.ToLower.Trim
            ' Names are compared lower-cased and trimmed, so template and name sheets are skipped
            ' whatever their casing.
            If SheetTmp <> "workforce_template" AndAlso SheetTmp <> "material_template" AndAlso SheetTmp <> "timeframew_template" AndAlso SheetTmp <> "timeframem_template" AndAlso SheetTmp <> "listbox_template" AndAlso SheetTmp <> "qdv_names" Then
                Dim SheetGUID As String = ""
                ' Only sheets that clOverhead.IsUserSheet rejects have their GUID read from cell
                ' IV2; user sheets are always listed by plain name.
                If clOverhead.IsUserSheet(WS) = False Then
                    SheetGUID = WS.Cells("IV2").Text
                End If
                ' Sheets whose IV2 holds either of these markers lose their GUID, so they appear
                ' by name only and the test export passes their name.
                If SheetGUID = "LIST BOX" Or SheetGUID = "CASHDATA" Then ' On n'exporte pas les listbox
                    SheetGUID = ""
                End If
                If SheetGUID <> "" Then
                    Me.CheckedListBoxOverheadSheets.Items.Add(WS.Name & " [" & SheetGUID & "]")
                Else
                    Me.CheckedListBoxOverheadSheets.Items.Add(WS.Name)
                End If
            End If
        Next
        ' Each array gets upper bound 9, which is ten elements and one per entry in
        ' ListBoxReports.
        ReDim Me.MacroSettings.ReportsSettings.ExportThisReport(9)
        ReDim Me.MacroSettings.ReportsSettings.ExportWhere(9)
        ReDim Me.MacroSettings.ReportsSettings.FromProfile(9)
        ReDim Me.MacroSettings.ReportsSettings.ExportWithFormulas(9)
        ' Called last, once the combos, the sheet list and the report arrays are all in place.
        Me.LoadMacroSettings()
    End Sub

    Private Sub ListBoxReports_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ListBoxReports.SelectedIndexChanged
        Me.FillSelectedReportSettings()
    End Sub

    Private Sub FillSelectedReportSettings()
        ' With no report selected, every per-report control is cleared and disabled, and the radio
        ' pair falls back to "without formulas".
        If Me.ListBoxReports.SelectedIndex < 0 Then
            Me.TextBoxReportProfile.Enabled = False
            Me.TextBoxReportProfile.Text = ""
            Me.TextBoxReportsWhere.Enabled = False
            Me.TextBoxReportsWhere.Text = ""
            Me.ButtonReportProfile.Enabled = False
            Me.ButtonReportsWhere.Enabled = False
            Me.ButtonTestReport.Enabled = False
            Me.ExportThisReport.Enabled = False
            Me.ExportThisReport.Checked = False
            Me.RadioButtonReportWithFmla.Enabled = False
            Me.RadioButtonReportWithoutFmla.Enabled = False
            Me.RadioButtonReportWithoutFmla.Checked = True
            Me.RadioButtonReportWithFmla.Checked = False
        Else
            Me.RadioButtonReportWithFmla.Enabled = True
            Me.RadioButtonReportWithoutFmla.Enabled = True
            Me.TextBoxReportProfile.Enabled = True
            Me.TextBoxReportsWhere.Enabled = True
            Me.ButtonReportProfile.Enabled = True
            Me.ButtonReportsWhere.Enabled = True
            ' Test is enabled here and then re-checked by CheckExportButtonReport below, which
            ' disables it again if the profile or the target is blank.
            Me.ButtonTestReport.Enabled = True
            Me.ExportThisReport.Enabled = True
            ' Setting these texts fires their TextChanged handlers, which write the same values
            ' back into the selected slot.
            Me.TextBoxReportsWhere.Text = Me.TempMacroSettings.ExportWhere(Me.ListBoxReports.SelectedIndex)
            Me.TextBoxReportProfile.Text = Me.TempMacroSettings.FromProfile(Me.ListBoxReports.SelectedIndex)
            Me.ExportThisReport.Checked = Me.TempMacroSettings.ExportThisReport(Me.ListBoxReports.SelectedIndex)
            ' The stored flag drives both radio buttons, so exactly one of them ends up checked.
            If Me.TempMacroSettings.ExportWithFormulas(Me.ListBoxReports.SelectedIndex) Then
                Me.RadioButtonReportWithFmla.Checked = True
                Me.RadioButtonReportWithoutFmla.Checked = False
            Else
                Me.RadioButtonReportWithFmla.Checked = False
                Me.RadioButtonReportWithoutFmla.Checked = True
            End If
            Me.CheckExportButtonReport()
        End If
    End Sub

    Private Sub ExportThisReport_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ExportThisReport.CheckedChanged
        If Me.ListBoxReports.SelectedIndex >= 0 Then
            Me.TempMacroSettings.ExportThisReport(Me.ListBoxReports.SelectedIndex) = Me.ExportThisReport.Checked
        End If
    End Sub

    Private Sub RadioButtonReportWithoutFmla_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles RadioButtonReportWithoutFmla.CheckedChanged
        If Me.ListBoxReports.SelectedIndex >= 0 Then
            ' Both radio handlers store the state of the with-formula button, so whichever of the
            ' pair fires, the slot holds true only when "with formulas" is checked.
            Me.TempMacroSettings.ExportWithFormulas(Me.ListBoxReports.SelectedIndex) = Me.RadioButtonReportWithFmla.Checked
        End If
    End Sub

    Private Sub RadioButtonReportWithFmla_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles RadioButtonReportWithFmla.CheckedChanged
        If Me.ListBoxReports.SelectedIndex >= 0 Then
            Me.TempMacroSettings.ExportWithFormulas(Me.ListBoxReports.SelectedIndex) = Me.RadioButtonReportWithFmla.Checked
        End If
    End Sub
    Private Sub ButtonSave_Click(sender As System.Object, e As System.EventArgs) Handles ButtonSave.Click
        ' Serialize writes MacroSettings as it stands after SaveMacroSettings. Serialize catches
        ' its own errors, so the form is disposed even when saving failed.
        SaveMacroSettings()
        Serialize()
        Me.Dispose()
    End Sub

    Private Sub BtnCancel_Click(sender As System.Object, e As System.EventArgs) Handles BtnCancel.Click
        ' Cancel disposes the form without saving, so edits made in the dialog are not written.
        Me.Dispose()
    End Sub

    Private Sub Deserialize()
        Try
            ' The settings entry is extracted from the macro file into a temp file and read back
            ' from there; a return value of 0 from ExpandFile is taken as success.
            Dim TempFile As String = Me._Estimate.MyAPI.GetQdvTempFileName("xml", "QDVtemp_", False)
            If Me._Estimate.MyAPI.ExpandFile(Me._FullPath, TempFile, "Settings.xml", "", False, "", "", False, Nothing) = 0 Then
                Dim xmlreader As StreamReader = New StreamReader(TempFile)
                Dim xmlserializer As XmlSerializer = New XmlSerializer(Me.MacroSettings.GetType)
                Try
                    ' If the XML does not deserialize, the error is swallowed and MacroSettings
                    ' keeps the object it already held.
                    Me.MacroSettings = CType(xmlserializer.Deserialize(xmlreader), Quick_Devis.NET.clRunExcelMacros.MacroSettings)
                Catch
                End Try
                xmlreader.Close()
            Else
                MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.CannotReadFrom, Me._FullPath), MsgBoxStyle.Critical, "", Nothing)
            End If
        Catch ex As Exception
            MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.CannotReadFrom, Me._FullPath) & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "", Nothing)
        End Try
    End Sub

    Private Sub Serialize()
        Try
            ' Settings are first written to a temp file, then stored in the macro file under the
            ' entry "Settings.xml", the same entry Deserialize reads.
            Dim TempFile As String = Me._Estimate.MyAPI.GetQdvTempFileName("xml", "QDVtemp_", False)
            Dim xmlwriter As New StreamWriter(TempFile)
            Dim xmlserializer As New XmlSerializer(Me.MacroSettings.GetType)
            xmlserializer.Serialize(xmlwriter, Me.MacroSettings)
            xmlwriter.Close()
            ' A non-zero result only shows a message; the macro is still registered below.
            If Me._Estimate.MyAPI.CompressFiles(TempFile, Me._FullPath, "Settings.xml", "", False, False) <> 0 Then
                MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.CannotSaveTo, Me._FullPath), MsgBoxStyle.Critical, "", Nothing)
            End If
            ' Maintenant on sauvegarde le macro
            If Me._GUID <> "" Then
                Dim strMacroTypeExcel As String = "#EXCEL#"
                Try
                    _FrmEstimate.MacroOwner.SaveMacro(strMacroTypeExcel & Me._GUID, _FullPath, _MacroName & "|" & _RootPath)
                    ' The estimate is flagged for saving only after SaveMacro succeeded, so the
                    ' macro entry is kept with the estimate.
                    Me._FrmEstimate.MatchingEstimate.MustBeSaved = True
                Catch Generate As Exception
                    MdlCommonQDV.MsgBox(My.Resources.Resources.UnableToSaveMacroToEstimate & vbCrLf & vbCrLf & Generate.Message & "!", MsgBoxStyle.Exclamation, "", Nothing)
                    Exit Sub
                End Try
            End If
        Catch ex As Exception
            MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.CannotSaveTo, Me._FullPath) & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "", Nothing)
        End Try
    End Sub

    Private Sub RadioButtonOverheadAllSheets_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles RadioButtonOverheadAllSheets.CheckedChanged
        ' Both radio handlers only refresh the sheet list's enabled state.
        Me.CheckListSheets()
    End Sub

    Private Sub RadioButtonOverheadThisSheet_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles RadioButtonOverheadThisSheet.CheckedChanged
        Me.CheckListSheets()
    End Sub

    Private Sub ComboBoxNomenclaturesScope_Click(sender As Object, e As System.EventArgs) Handles ComboBoxNomenclaturesScope.Click
        Dim frmTVN As New frmTreeViewNomen(Me._FrmEstimate)
        ' Scope and task id change only when the tree dialog returns OK; cancelling keeps the
        ' previous task.
        If frmTVN.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            Me._NomenclatureTask = frmTVN.GetSelectedTask
            Me.ComboBoxNomenclaturesScope.Items.Clear()
            Dim Text As String = frmTVN.GetSelectedText
            Me.ComboBoxNomenclaturesScope.Items.Add(Text)
            Me.ComboBoxNomenclaturesScope.Text = Text
        End If
        frmTVN.Dispose()
    End Sub

    Private Function GetTextFromTaskID(ByVal TaskID As String) As String
        ' Any id that is not 24 characters long, or that equals the default task id, maps to the
        ' full-estimate label without a database query.
        If Len(TaskID) <> 24 OrElse TaskID = "001000000000000000000000" Then
            Return My.Resources.Resources.FullEstimate
        Else
            Dim NodeTask As String = ""
            Dim Reader As SQLiteDataReader
            ' The task is looked up in the BoQ table for the estimate's current progress
            ' statement, and only rows with a position of 0 or above count. Single quotes in the
            ' id are doubled so it stays inside the SQL literal.
            Reader = Me._FrmEstimate.MatchingEstimate.GetReader("SELECT `BOQHexIndex`, `BOQPosOnScreen`, `BOQLabel` FROM `BoQ` WHERE `BOQHexIndex` = '" & TaskID.Replace("'", "''") & "' AND ProgressStatementItBelongs = " & Me._FrmEstimate.MatchingEstimate.ProgressStatement & " AND BOQPosOnScreen >= 0 ORDER BY `BOQPosOnScreen`, `BOQHexIndex`")
            ' If no row matches, NodeTask stays empty and an empty string is returned.
            If Reader.HasRows Then
                Dim wksValue As IValues = Nothing
                Reader.Read()
                wksValue = Me._FrmEstimate.MatchingEstimate.GetWBSWorkbook.Worksheets(0)
                Dim BOQPosOnScreen As Integer = Reader.GetInt32(Reader.GetOrdinal("BOQPosOnScreen"))
                Dim Label As String = NotNull(Reader.GetString(Reader.GetOrdinal("BOQLabel")))
                ' The WBS grid is read one row below the on-screen position, column 1; for
                ' example, position 4 reads row 5. When that cell has a value, its text is
                ' appended as "Label - text".
                If wksValue(BOQPosOnScreen + 1, 1) IsNot Nothing Then
                    Label &= " - " & wksValue(BOQPosOnScreen + 1, 1).Text
                End If
                NodeTask = Label
            End If
            ' The reader is closed on both paths, whether or not a row was found.
            Reader.Close()
            Return NodeTask
        End If
    End Function


End Class
End Namespace
