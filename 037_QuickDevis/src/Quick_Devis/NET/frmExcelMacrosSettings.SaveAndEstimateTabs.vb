' Copies the macro dialog's controls into MacroSettings and drives the save, WBS, BOQ, minute,
' nomenclature and planner export tabs. SaveMacroSettings reads every tab in one pass: it trims
' each path box, turns each radio group into an enum value and maps combo texts through lookup
' lists on _FrmEstimate.MatchingEstimate. Each tab's Test button creates its own clRunExcelMacros
' for _FrmEstimate and runs one export with the current control values, rather than reading them
' back from MacroSettings. Test exports write to _RootPath joined to the adapted path text. A
' non-empty returned string is shown as a warning, and an empty one leads to an offer to open the
' file. CheckedChanged handlers enable a tab's panel when its export box is ticked, and
' TextChanged handlers enable its Test button when its path box holds non-blank text.
Imports System.IO
Imports PdfLibrary
Imports Ixdaza.Macro

Namespace Quick_Devis.NET
Partial Public Class frmExcelMacrosSettings
    Inherits System.Windows.Forms.Form

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   Save the macro settings
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Sub SaveMacroSettings()

        ' Trim removes surrounding spaces from every path and name, so a box holding only spaces
        ' is saved as an empty string.
        MacroSettings.FileContainingMacro = TextBoxFileContainingMacro.Text.Trim
        MacroSettings.MacroName = TextBoxMacroToRun.Text.Trim
        MacroSettings.OpenResultFrom = TextBoxResultingFile.Text.Trim
        MacroSettings.CopyMacroFirstTo = TextBoxFileToCopyMacroTo.Text.Trim
        ' The three flags are stored as they are ticked, whatever the enabled state of the related
        ' text boxes, so a path typed earlier is kept even while its option is off.
        MacroSettings.MustOpenResultFrom = CheckBoxOpenResultFrom.Checked
        MacroSettings.MustCopyMacroFirst = CheckBoxCopyMacroTo.Checked
        MacroSettings.MustUseTemporaryFile = CheckBoxUseTempFile.Checked
        ' Hide is chosen first, AtEnd second, and AtStartup for any other state of the group, so
        ' every combination of the radio buttons gives exactly one WhenToDisplayProcess value.
        If RadioButtonHideProcess.Checked Then : MacroSettings.DisplayProcess = clRunExcelMacros.WhenToDisplayProcess.Hide
        ElseIf RadioButtonShowProcessAtEnding.Checked Then : MacroSettings.DisplayProcess = clRunExcelMacros.WhenToDisplayProcess.AtEnd
        Else : MacroSettings.DisplayProcess = clRunExcelMacros.WhenToDisplayProcess.AtStartup
        End If

        ' The WBS target is stored as typed (trimmed); _RootPath and the user-name adaptation are
        ' applied only when an export runs, as in ButtonTestWBS_Click.
        MacroSettings.WBSSettings.ExportWhere = TextBoxWhereWBS.Text.Trim
        ' WholeWBS is the fallback for any state other than condensed or expanded, which is the
        ' same mapping ButtonTestWBS_Click uses, so a test matches what gets saved.
        If RadioButtonCondensedWBS.Checked Then : MacroSettings.WBSSettings.ExportWhat = clRunExcelMacros.ExportWBSType.CondensedOnly
        ElseIf RadioButtonExpandedWBS.Checked Then : MacroSettings.WBSSettings.ExportWhat = clRunExcelMacros.ExportWBSType.ExpandedOnly
        Else : MacroSettings.WBSSettings.ExportWhat = clRunExcelMacros.ExportWBSType.WholeWBS
        End If
        ' The export flag is saved separately from the path, so unticking the box keeps the WBS
        ' path and type for later.
        MacroSettings.WBSSettings.ExportWBS = CheckBoxExportWBS.Checked

        ' Only RadioButtonRawBOQ is tested here, and any other state saves FinalDocument.
        ' ButtonTestBOQ_Click tests RadioButtonFinalBOQ instead, so the saved value and the test
        ' agree while exactly one of the two is checked.
        MacroSettings.BOQSettings.ExportWhere = TextBoxBOQExportTo.Text.Trim
        If RadioButtonRawBOQ.Checked Then : MacroSettings.BOQSettings.SortOfBOQ = clRunExcelMacros.WhatInBOQ.RawData
        Else : MacroSettings.BOQSettings.SortOfBOQ = clRunExcelMacros.WhatInBOQ.FinalDocument
        End If
        MacroSettings.BOQSettings.ExportBOQ = CheckBoxExportBOQ.Checked

        ' The minute export target is saved trimmed, like every other path in this method.
        MacroSettings.MinuteSettings.ExportWhere = TextBoxExportFileMinutes.Text.Trim
        ' AllColumns only when RadioButtonAllColsMin is checked, and VisibleColumns otherwise;
        ' ButtonTestMinutes_Click applies the same rule.
        If RadioButtonAllColsMin.Checked Then : MacroSettings.MinuteSettings.ExportWhat = clRunExcelMacros.WhichColumns.AllColumns
        Else : MacroSettings.MinuteSettings.ExportWhat = clRunExcelMacros.WhichColumns.VisibleColumns
        End If
        ' Saved apart from the path, so a path stays stored while the minute export is switched
        ' off.
        MacroSettings.MinuteSettings.ExportMinute = CheckBoxExportMinute.Checked

        '---------------------------------------------------------------------------
        ' Nomenclatures
        '---------------------------------------------------------------------------
        MacroSettings.NomenclaturesSettings.ExportWhere = TextBoxNomenclaturesWhere.Text.Trim
        ' The nomenclature flag is saved before the combo lookups, and it is saved whatever they
        ' produce.
        MacroSettings.NomenclaturesSettings.ExportNomenclatures = CheckBoxExportNomenclatures.Checked
        ' Each combo shows a display text, and the matching list on MatchingEstimate maps that
        ' text to the stored value. ContainsKey is checked before indexing, so an unknown or blank
        ' text falls back to a fixed default instead of being looked up.
        If _FrmEstimate.MatchingEstimate.GroupbySortedList.ContainsKey(ComboBoxNomenclaturesGroupBy.Text) Then
            MacroSettings.NomenclaturesSettings.GroupBy = _FrmEstimate.MatchingEstimate.GroupbySortedList(ComboBoxNomenclaturesGroupBy.Text)
        Else
            ' Fallback grouping: an empty or unknown combo text saves GroupBy = "Manufacturer",
            ' the same default ButtonTestNomenclatures_Click starts from.
            MacroSettings.NomenclaturesSettings.GroupBy = "Manufacturer"
        End If
        If _FrmEstimate.MatchingEstimate.SortBySortedListReport.ContainsKey(ComboBoxNomenclaturesSortBy.Text) Then
            MacroSettings.NomenclaturesSettings.SortBy = _FrmEstimate.MatchingEstimate.SortBySortedListReport(ComboBoxNomenclaturesSortBy.Text)
        Else
            ' An empty string is saved as the sort key when the combo text is not in
            ' SortBySortedListReport.
            MacroSettings.NomenclaturesSettings.SortBy = ""
        End If
        If _FrmEstimate.MatchingEstimate.Filter1SortedList.ContainsKey(ComboBoxNomenclaturesFilter.Text) Then
            MacroSettings.NomenclaturesSettings.Filter = _FrmEstimate.MatchingEstimate.Filter1SortedList(ComboBoxNomenclaturesFilter.Text)
        Else
            ' NoFilter is the fallback when the filter text is not a key of Filter1SortedList.
            MacroSettings.NomenclaturesSettings.Filter = QDAPI.Estimate.NomenFilterIDs.NoFilter
        End If
        If _FrmEstimate.MatchingEstimate.ColorSortedList.ContainsKey(ComboBoxNomenclaturesColor.Text) Then
            MacroSettings.NomenclaturesSettings.Color = _FrmEstimate.MatchingEstimate.ColorSortedList(ComboBoxNomenclaturesColor.Text)
        Else
            ' NoColor is the fallback when the color text is not a key of ColorSortedList.
            MacroSettings.NomenclaturesSettings.Color = QDAPI.Estimate.ColorMarking.NoColor
        End If
        If _FrmEstimate.MatchingEstimate.ModeList.ContainsKey(ComboBoxNomenclaturesMode.Text) Then
            MacroSettings.NomenclaturesSettings.Mode = _FrmEstimate.MatchingEstimate.ModeList(ComboBoxNomenclaturesMode.Text)
        Else
            ' Mode falls back to NomenFilterIDs.NoFilter, the same enum and default value used for
            ' Filter.
            MacroSettings.NomenclaturesSettings.Mode = QDAPI.Estimate.NomenFilterIDs.NoFilter
        End If
        ' Scope is taken from the form field _NomenclatureTask, not from a control on this tab.
        MacroSettings.NomenclaturesSettings.Scope = _NomenclatureTask
        ' Whether overhead minutes are included comes straight from its check box, with no
        ' dependency on the combos above.
        MacroSettings.NomenclaturesSettings.IncludeOverheadMinute = CheckBoxNomenclaturesIncludeOverhead.Checked

        '------------------------------------------------------------------------------------------
        ' Planner
        '------------------------------------------------------------------------------------------
        MacroSettings.PlannerSettings.ExportWhere = TextBoxPlannerWhere.Text.Trim
        ' The three planner options are saved as ticked even when the planner export itself is
        ' off, so they survive toggling CheckBoxExportPlanner.
        MacroSettings.PlannerSettings.ExportCalendar = CheckBoxPlannerCalendar.Checked
        MacroSettings.PlannerSettings.ExportConstraints = CheckBoxPlannerConstraints.Checked
        ' The same auto-schedule flag is the fourth argument passed to XLMacro_ExportPlanner in
        ' ButtonTestPlanner_Click.
        MacroSettings.PlannerSettings.SetAllTasksToAutoSchedule = CheckBoxPlannerAutoSchedule.Checked
        ' The planner export flag is written last in this section, after its options.
        MacroSettings.PlannerSettings.ExportPlanner = CheckBoxExportPlanner.Checked

        '-------------------------------------------------------------------------------------------------
        ' Overhead
        '-------------------------------------------------------------------------------------------------
        MacroSettings.OverheadSettings.ExportWhere = TextBoxOverheadWhere.Text.Trim
        ' ExportAllSheets is True only when the all-sheets radio button is checked. SheetsToExport
        ' below is built from the checked list in every case, whatever this flag is.
        If (RadioButtonOverheadAllSheets.Checked) Then
            MacroSettings.OverheadSettings.ExportAllSheets = True
        Else
            MacroSettings.OverheadSettings.ExportAllSheets = False
        End If
        ' Builds a pipe-terminated list. For example, if ExtractNativeName returns "Sheet1" and
        ' "Sheet3" for the two checked items, the result is "Sheet1|Sheet3|" with a trailing pipe.
        ' With nothing checked it stays "".
        Dim NativeSheets As String = ""
        ' This clRunExcelMacros instance is used here only for ExtractNativeName on each checked
        ' item's text.
        Dim clrem As New clRunExcelMacros(_FrmEstimate)
        ' The index runs from 0 to Count - 1 in list order, so names are appended in the order the
        ' items appear. An empty list gives no iterations.
        For Cpt As Integer = 0 To CheckedListBoxOverheadSheets.Items.Count - 1
            If CheckedListBoxOverheadSheets.GetItemChecked(Cpt) Then
                ' Each name is followed by "|", including the last, so a reader of SheetsToExport
                ' splitting on "|" gets one trailing empty entry.
                NativeSheets = NativeSheets & clrem.ExtractNativeName(CheckedListBoxOverheadSheets.Items(Cpt).ToString) & "|"
            End If
        Next
        ' The whole string is stored at once after the loop, replacing any earlier sheet list.
        MacroSettings.OverheadSettings.SheetsToExport = NativeSheets
        MacroSettings.OverheadSettings.ExportOverhead = CheckBoxExportOverhead.Checked
        ' ReportsSettings takes the TempMacroSettings object as a whole, not values read from
        ' controls in this method.
        MacroSettings.ReportsSettings = TempMacroSettings

        '-----------------------------------------------------------------------------------------------------
        ' Export Global variables to Excel files
        '-----------------------------------------------------------------------------------------------------
        MacroSettings.GlobalVariablesSettings.ExportWhere = TextBoxExportToGlobalVariables.Text.Trim
        ' The global-variables flag is saved last, independently of whether its path box is empty.
        MacroSettings.GlobalVariablesSettings.ExportGlobalVariables = CheckBoxExportGlobalVariables.Checked

    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   Select the Excel file containing the macros
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub ButtonBroseFileMacro_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBroseFileMacro.Click

        ' The macro source uses an OpenFileDialog with CheckFileExists = True, because the macro
        ' must come from an existing workbook. The other browse buttons use SaveFileDialog so that
        ' a new file name can be chosen.
        Dim diaBrowse As New OpenFileDialog()
        diaBrowse.Title = My.Resources.Resources.SelectFileContainingMacros
        diaBrowse.Filter = My.Resources.Resources.ExcelMacroFiles
        diaBrowse.CheckFileExists = True
        diaBrowse.CheckPathExists = True
        diaBrowse.FilterIndex = 0

        ' Only OK replaces the path; Cancel leaves the text box unchanged.
        Dim Ret As Windows.Forms.DialogResult = diaBrowse.ShowDialog()
        If Ret = Windows.Forms.DialogResult.OK Then
            ' Setting Text raises TextChanged, so TextBoxFileContainingMacro_TextChanged runs and
            ' re-applies the BOQ Test button rule.
            TextBoxFileContainingMacro.Text = diaBrowse.FileName
        End If
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   Select the File (and not necessarily exists) containing the results from the macro
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub ButtonBrowseResultingFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBrowseResultingFile.Click

        ' CheckFileExists = False because the resulting file is produced by the macro and may not
        ' exist yet. CheckPathExists still requires an existing folder.
        Dim diaBrowse As New SaveFileDialog()
        diaBrowse.Title = My.Resources.Resources.SelectResultingFile
        ' This dialog uses the extended filter, unlike the macro source and copy target dialogs,
        ' which use ExcelMacroFiles.
        diaBrowse.Filter = My.Resources.Resources.ExcelMacroFilesExtended
        diaBrowse.CheckFileExists = False
        diaBrowse.CheckPathExists = True
        diaBrowse.FilterIndex = 0

        Dim Ret As Windows.Forms.DialogResult = diaBrowse.ShowDialog()
        If Ret = Windows.Forms.DialogResult.OK Then
            TextBoxResultingFile.Text = diaBrowse.FileName
        End If
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   Select the Excel file where the macro will be copied to
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub ButtonBrowseFileToCopyTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBrowseFileToCopyTo.Click

        ' SaveFileDialog so the copy target can be a file that does not exist yet, with the same
        ' macro-workbook filter as the source.
        Dim diaBrowse As New SaveFileDialog()
        diaBrowse.Title = My.Resources.Resources.FilesToCopyMacroTo
        diaBrowse.Filter = My.Resources.Resources.ExcelMacroFiles
        diaBrowse.CheckFileExists = False
        diaBrowse.CheckPathExists = True
        diaBrowse.FilterIndex = 0

        Dim Ret As Windows.Forms.DialogResult = diaBrowse.ShowDialog()
        ' Only an OK result overwrites the copy target path.
        If Ret = Windows.Forms.DialogResult.OK Then
            TextBoxFileToCopyMacroTo.Text = diaBrowse.FileName
        End If
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   If the user want to open the result file, enable the parameters
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub CheckBoxOpenResultFrom_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxOpenResultFrom.CheckedChanged
        ' The result path box and its browse button are enabled together, so the path can only be
        ' edited while the option is ticked. The stored text is kept when it is disabled.
        If CheckBoxOpenResultFrom.Checked Then
            TextBoxResultingFile.Enabled = True
            ButtonBrowseResultingFile.Enabled = True
        Else
            TextBoxResultingFile.Enabled = False
            ButtonBrowseResultingFile.Enabled = False
        End If
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   If the user want to copy the macro to, enable the parameters
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub CheckBoxCopyMacroTo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxCopyMacroTo.CheckedChanged
        ' Same pairing for the copy target box and its browse button.
        If CheckBoxCopyMacroTo.Checked Then
            TextBoxFileToCopyMacroTo.Enabled = True
            ButtonBrowseFileToCopyTo.Enabled = True
        Else
            TextBoxFileToCopyMacroTo.Enabled = False
            ButtonBrowseFileToCopyTo.Enabled = False
        End If
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   If the user want to use a temp file, disable the copy macro
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub CheckBoxUseTempFile_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxUseTempFile.CheckedChanged
        ' Ticking the temp-file option disables and unchecks the copy option. Unchecking it raises
        ' CheckBoxCopyMacroTo_CheckedChanged, which then disables the copy target box and its
        ' browse button as well.
        If CheckBoxUseTempFile.Checked Then
            CheckBoxCopyMacroTo.Enabled = False
            CheckBoxCopyMacroTo.Checked = False
        Else
            ' Unticking only re-enables the copy check box. It stays unchecked, so its target
            ' controls stay disabled until the user ticks it again.
            CheckBoxCopyMacroTo.Enabled = True
        End If
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   If change the file, enable the test button
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub TextBoxWhereWBS_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxWhereWBS.TextChanged
        ' The Test button follows the trimmed text alone, so "   " counts as blank. This rule does
        ' not look at CheckBoxExportWBS.
        If TextBoxWhereWBS.Text.Trim <> "" Then ButtonTestWBS.Enabled = True Else ButtonTestWBS.Enabled = False
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   Browse to get the Excel file where the WBS will be put.to
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub ButtonBrowseWBS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBrowseWBS.Click

        ' Target workbook for the WBS export. CheckFileExists = False allows a new file name, and
        ' the chosen name fires TextBoxWhereWBS_TextChanged.
        Dim diaBrowse As New SaveFileDialog()
        diaBrowse.Title = My.Resources.Resources.ExportWBSTo
        diaBrowse.Filter = My.Resources.Resources.ExcelFiles
        diaBrowse.CheckFileExists = False
        diaBrowse.CheckPathExists = True
        diaBrowse.FilterIndex = 0

        Dim Ret As Windows.Forms.DialogResult = diaBrowse.ShowDialog()
        If Ret = Windows.Forms.DialogResult.OK Then
            ' Filling the box here enables ButtonTestWBS through the TextChanged handler.
            TextBoxWhereWBS.Text = diaBrowse.FileName
        End If
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   Enable/Disable the WBS settings and the test button
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub CheckBoxExportWBS_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxExportWBS.CheckedChanged
        ' When ticked, the panel is enabled and the Test button is re-evaluated with the same
        ' non-blank rule as TextBoxWhereWBS_TextChanged. When unticked, only the panel is disabled
        ' and ButtonTestWBS.Enabled is not touched.
        If CheckBoxExportWBS.Checked Then
            PanelInsideWBS.Enabled = True
            If TextBoxWhereWBS.Text.Trim <> "" Then
                ButtonTestWBS.Enabled = True
            Else
                ButtonTestWBS.Enabled = False
            End If
        Else
            PanelInsideWBS.Enabled = False
        End If
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   Test the macro on the WBS
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub ButtonTestWBS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonTestWBS.Click
        ' A fresh clRunExcelMacros bound to _FrmEstimate is created for each test click, so each
        ' test reads the estimate as it currently is.
        Dim clRem As New clRunExcelMacros(_FrmEstimate)

        ' Mirrors the WBS mapping in SaveMacroSettings, with WholeWBS as the fallback, so the test
        ' uses the type that would be saved.
        Dim WBSType As clRunExcelMacros.ExportWBSType
        If RadioButtonCondensedWBS.Checked Then
            WBSType = clRunExcelMacros.ExportWBSType.CondensedOnly
        ElseIf RadioButtonExpandedWBS.Checked Then
            WBSType = clRunExcelMacros.ExportWBSType.ExpandedOnly
        Else
            WBSType = clRunExcelMacros.ExportWBSType.WholeWBS
        End If

        ' The target is plain string concatenation with no separator added. For example, _RootPath
        ' "C:\Root\" and adapted text "Exports\wbs.xlsx" give "C:\Root\Exports\wbs.xlsx". An empty
        ' return means the export succeeded.
        Dim ErrorString As String = clRem.XLMacro_ExportWBS(_RootPath & _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TextBoxWhereWBS.Text.Trim), WBSType)

        ' Any non-empty string is taken as an error message and shown as is. In that case no
        ' open-file prompt follows.
        If ErrorString <> "" Then
            ' There is an error -> Warning message
            MsgBox(ErrorString, vbOKOnly + MsgBoxStyle.Exclamation)
        Else
            ' The path is rebuilt exactly as for the export, so the file offered for opening is
            ' the one just written.
            ExportSucceded(_RootPath & _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TextBoxWhereWBS.Text.Trim))
        End If
    End Sub

    ''' <summary>
    ''' Shared by the WBS, BOQ, minute and nomenclature tests, and by the planner test for
    ''' extensions other than .xml and .ppp. It asks whether to open the written file, and on OK
    ''' passes FileName to Process.Start, which opens it with the program registered for its
    ''' extension.
    ''' </summary>
    Private Sub ExportSucceded(ByVal FileName As String)

        Dim MsgBoxResult1 As MsgBoxResult = MsgBox(My.Resources.Resources.ExportSuccessful & vbNewLine & vbNewLine & My.Resources.Resources.WantToOpenFile, vbOKCancel + MsgBoxStyle.Question, "Open file?", MsgBoxResult.Cancel)
        ' Only OK starts the process; any other answer returns without opening anything.
        If MsgBoxResult1 = MsgBoxResult.Ok Then Process.Start(FileName)

    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   Enable/Disable the BOQ settings and the test button
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub CheckBoxExportBOQ_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxExportBOQ.CheckedChanged
        ' Same pattern as the WBS tab: ticking enables PanelBOQWhere and re-applies the non-blank
        ' path rule to ButtonTestBOQ, and unticking disables only the panel.
        If CheckBoxExportBOQ.Checked Then
            PanelBOQWhere.Enabled = True
            If TextBoxBOQExportTo.Text.Trim <> "" Then
                ButtonTestBOQ.Enabled = True
            Else
                ButtonTestBOQ.Enabled = False
            End If
        Else
            PanelBOQWhere.Enabled = False
        End If
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   Browse to get the Excel file where the BOQ will be put.to
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub ButtonBrowseBOQ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBrowseBOQ.Click

        ' Target workbook for the BOQ export; a new file name is allowed because CheckFileExists
        ' is False.
        Dim diaBrowse As New SaveFileDialog()
        diaBrowse.Title = My.Resources.Resources.ExportBOQTo
        diaBrowse.Filter = My.Resources.Resources.ExcelFiles
        diaBrowse.CheckFileExists = False
        diaBrowse.CheckPathExists = True
        diaBrowse.FilterIndex = 0

        Dim Ret As Windows.Forms.DialogResult = diaBrowse.ShowDialog()
        If Ret = Windows.Forms.DialogResult.OK Then
            ' Setting the text fires TextBoxBOQExportTo_TextChanged, which enables ButtonTestBOQ.
            TextBoxBOQExportTo.Text = diaBrowse.FileName
        End If
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   Test the macro on the BOQ lines
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub ButtonTestBOQ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonTestBOQ.Click
        ' Test the macro
        Dim clRem As New clRunExcelMacros(_FrmEstimate)
        ' FinalDocument only when RadioButtonFinalBOQ is checked; any other state tests with
        ' RawData.
        Dim SortOfBOQ As clRunExcelMacros.WhatInBOQ = If(RadioButtonFinalBOQ.Checked, clRunExcelMacros.WhatInBOQ.FinalDocument, clRunExcelMacros.WhatInBOQ.RawData)
        ' The path is built the same way as in the WBS test: _RootPath followed by the adapted,
        ' trimmed BOQ path.
        Dim ErrorString As String = clRem.XLMacro_ExportBOQ(_RootPath & _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TextBoxBOQExportTo.Text.Trim), SortOfBOQ)
        If ErrorString <> "" Then
            ' There is an error -> Warning message
            MsgBox(ErrorString, vbOKOnly + MsgBoxStyle.Exclamation)
        Else
            ' On success, the same concatenated path is handed to ExportSucceded.
            ExportSucceded(_RootPath & _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TextBoxBOQExportTo.Text.Trim))
        End If
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   If the BOQ file name change, enable the test button
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub TextBoxBOQExportTo_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxBOQExportTo.TextChanged
        ' Blank or whitespace-only text disables the BOQ Test button.
        If TextBoxBOQExportTo.Text.Trim <> "" Then
            ButtonTestBOQ.Enabled = True
        Else
            ButtonTestBOQ.Enabled = False
        End If
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   If the macro file change, update the BOQ test button
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub TextBoxFileContainingMacro_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxFileContainingMacro.TextChanged
        ' Fires on changes to the macro file box but evaluates the BOQ path box. Editing the macro
        ' file therefore re-applies the BOQ Test button rule, and the rule depends only on the BOQ
        ' path text.
        If TextBoxBOQExportTo.Text.Trim <> "" Then
            ButtonTestBOQ.Enabled = True
        Else
            ButtonTestBOQ.Enabled = False
        End If
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   Display the list on right click
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub TextBoxFileContainingMacro_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextBoxFileContainingMacro.MouseDown

        ' A right click stores the clicked box in TextClicked and passes it to PaintListbox. Any
        ' other button hides ListFile.
        If e.Button = MouseButtons.Right Then
            TextClicked = TextBoxFileContainingMacro
            PaintListbox(TextClicked)
        Else : ListFile.Visible = False
        End If
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   If the Minute file name change, enable the test button
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub TextBoxExportFileMinutes_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxExportFileMinutes.TextChanged
        ' The minute Test button is enabled only for non-blank trimmed text.
        If TextBoxExportFileMinutes.Text.Trim <> "" Then
            ButtonTestMinutes.Enabled = True
        Else
            ButtonTestMinutes.Enabled = False
        End If
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   Browse to get the Excel file where the Minute will be put.to
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub ButtonMinuteWhere_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonMinuteWhere.Click

        ' Target workbook for the minute export; the file need not exist, but its folder must.
        Dim diaBrowse As New SaveFileDialog()
        diaBrowse.Title = My.Resources.Resources.ExportMinuteTo
        diaBrowse.Filter = My.Resources.Resources.ExcelFiles
        diaBrowse.CheckFileExists = False
        diaBrowse.CheckPathExists = True
        diaBrowse.FilterIndex = 0

        Dim Ret As Windows.Forms.DialogResult = diaBrowse.ShowDialog()
        If Ret = Windows.Forms.DialogResult.OK Then
            ' Filling the box triggers TextBoxExportFileMinutes_TextChanged and so enables
            ' ButtonTestMinutes.
            TextBoxExportFileMinutes.Text = diaBrowse.FileName
        End If
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   Test the macro on the Minute lines
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub ButtonTestMinutes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonTestMinutes.Click
        ' Test the macro
        Dim clRem As New clRunExcelMacros(_FrmEstimate)

        ' Same column rule as SaveMacroSettings: AllColumns only when RadioButtonAllColsMin is
        ' checked.
        Dim WhichColumns As clRunExcelMacros.WhichColumns
        If RadioButtonAllColsMin.Checked Then
            WhichColumns = clRunExcelMacros.WhichColumns.AllColumns
        Else
            WhichColumns = clRunExcelMacros.WhichColumns.VisibleColumns
        End If

        ' Exports the current minute with the chosen column set to _RootPath followed by the
        ' adapted minute path.
        Dim ErrorString As String = clRem.XLMacro_ExportCurrentMinute(_RootPath & _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TextBoxExportFileMinutes.Text.Trim), WhichColumns)
        If ErrorString <> "" Then
            ' There is an error -> Warning message
            MsgBox(ErrorString, vbOKOnly + MsgBoxStyle.Exclamation)
        Else
            ' The success prompt is given the same rebuilt path that the export wrote to.
            ExportSucceded(_RootPath & _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TextBoxExportFileMinutes.Text.Trim))
        End If

    End Sub


    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   Enable/Disable the Minute settings and the test button
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub CheckBoxExportMinute_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxExportMinute.CheckedChanged
        ' Ticking enables PanelMinInside and re-checks the path for ButtonTestMinutes. Unticking
        ' disables only the panel.
        If CheckBoxExportMinute.Checked Then
            PanelMinInside.Enabled = True
            If TextBoxExportFileMinutes.Text.Trim <> "" Then
                ButtonTestMinutes.Enabled = True
            Else
                ButtonTestMinutes.Enabled = False
            End If
        Else
            PanelMinInside.Enabled = False
        End If
    End Sub


    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   If the user want to export the Nomenclatures, enable the parameters
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub CheckBoxExportNomenclatures_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxExportNomenclatures.CheckedChanged
        ' Same enable pattern for the nomenclature panel and its Test button.
        If CheckBoxExportNomenclatures.Checked Then
            PanelNomenclaturesWhere.Enabled = True
            If TextBoxNomenclaturesWhere.Text.Trim <> "" Then
                ButtonTestNomenclatures.Enabled = True
            Else
                ButtonTestNomenclatures.Enabled = False
            End If
        Else
            PanelNomenclaturesWhere.Enabled = False
        End If
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   Browse to get the Excel file where the Nomenclatures will be put.to
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub ButtonNomenclaturesWhere_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonNomenclaturesWhere.Click

        ' Target workbook for the nomenclature export; a new name is accepted.
        Dim diaBrowse As New SaveFileDialog()
        diaBrowse.Title = My.Resources.Resources.ExportNomsTo
        diaBrowse.Filter = My.Resources.Resources.ExcelFiles
        diaBrowse.CheckFileExists = False
        diaBrowse.CheckPathExists = True
        diaBrowse.FilterIndex = 0

        Dim Ret As Windows.Forms.DialogResult = diaBrowse.ShowDialog()
        If Ret = Windows.Forms.DialogResult.OK Then
            ' Setting Text here runs TextBoxNomenclaturesWhere_TextChanged, which refreshes
            ' ButtonTestNomenclatures.
            TextBoxNomenclaturesWhere.Text = diaBrowse.FileName
        End If
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   If the Nomenclatures file name change, enable the test button
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub TextBoxNomenclaturesWhere_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxNomenclaturesWhere.TextChanged
        ' Whitespace-only text keeps the nomenclature Test button disabled.
        If TextBoxNomenclaturesWhere.Text.Trim <> "" Then
            ButtonTestNomenclatures.Enabled = True
        Else
            ButtonTestNomenclatures.Enabled = False
        End If
    End Sub


    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   Display the list on right click
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub TextBoxNomenclaturesWhere_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextBoxNomenclaturesWhere.MouseDown

        ' Same right-click behaviour as the macro file box: TextClicked becomes this box before
        ' PaintListbox runs, and other buttons hide ListFile.
        If e.Button = MouseButtons.Right Then
            TextClicked = TextBoxNomenclaturesWhere
            PaintListbox(TextClicked)
        Else : ListFile.Visible = False
        End If
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   Test the macro on the Nomenclatures lines
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub ButtonTestNomenclatures_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonTestNomenclatures.Click

        ' Each local starts at the same fallback SaveMacroSettings uses and is replaced only when
        ' the combo text is a key of the matching list. An empty group combo therefore tests with
        ' "Manufacturer", as a save would store.
        Dim GroupBy As String = "Manufacturer"
        If _FrmEstimate.MatchingEstimate.GroupbySortedList.ContainsKey(ComboBoxNomenclaturesGroupBy.Text) Then GroupBy = _FrmEstimate.MatchingEstimate.GroupbySortedList(ComboBoxNomenclaturesGroupBy.Text)
        Dim SortBy As String = ""
        If _FrmEstimate.MatchingEstimate.SortBySortedListReport.ContainsKey(ComboBoxNomenclaturesSortBy.Text) Then SortBy = _FrmEstimate.MatchingEstimate.SortBySortedListReport(ComboBoxNomenclaturesSortBy.Text)
        ' Filter and Mode share the NomenFilterIDs type and both default to NoFilter.
        Dim Filter As QDAPI.Estimate.NomenFilterIDs = QDAPI.Estimate.NomenFilterIDs.NoFilter
        If _FrmEstimate.MatchingEstimate.Filter1SortedList.ContainsKey(ComboBoxNomenclaturesFilter.Text) Then Filter = _FrmEstimate.MatchingEstimate.Filter1SortedList(ComboBoxNomenclaturesFilter.Text)
        Dim Color As QDAPI.Estimate.ColorMarking = QDAPI.Estimate.ColorMarking.NoColor
        If _FrmEstimate.MatchingEstimate.ColorSortedList.ContainsKey(ComboBoxNomenclaturesColor.Text) Then Color = _FrmEstimate.MatchingEstimate.ColorSortedList(ComboBoxNomenclaturesColor.Text)
        Dim Mode As QDAPI.Estimate.NomenFilterIDs = QDAPI.Estimate.NomenFilterIDs.NoFilter
        If _FrmEstimate.MatchingEstimate.ModeList.ContainsKey(ComboBoxNomenclaturesMode.Text) Then Mode = _FrmEstimate.MatchingEstimate.ModeList(ComboBoxNomenclaturesMode.Text)
        ' This test also writes _NomenclatureTask into MacroSettings.NomenclaturesSettings.Scope;
        ' the export call below receives _NomenclatureTask directly.
        MacroSettings.NomenclaturesSettings.Scope = _NomenclatureTask


        Dim clRem As New clRunExcelMacros(_FrmEstimate)
        ' The arguments are passed in the order target path, GroupBy, SortBy, Filter, Color, Mode,
        ' scope and the include-overhead flag.
        Dim ErrorString As String = clRem.XLMacro_ExportNomenclatures(_RootPath & _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TextBoxNomenclaturesWhere.Text.Trim), GroupBy, SortBy, _
                                                                      Filter, Color, Mode, _NomenclatureTask, CheckBoxNomenclaturesIncludeOverhead.Checked)

        ' Any non-empty string from XLMacro_ExportNomenclatures is shown as a warning and nothing
        ' is opened.
        If ErrorString <> "" Then
            ' There is an error -> Warning message
            MsgBox(ErrorString, vbOKOnly + MsgBoxStyle.Exclamation)
        Else
            ' On success the same rebuilt path is offered for opening.
            ExportSucceded(_RootPath & _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TextBoxNomenclaturesWhere.Text.Trim))
        End If
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   If the file name change
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub TextBoxPlannerWhere_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxPlannerWhere.TextChanged
        ' Test button state follows the trimmed planner path, as on the other tabs.
        If TextBoxPlannerWhere.Text.Trim <> "" Then
            ButtonTestPlanner.Enabled = True
        Else
            ButtonTestPlanner.Enabled = False
        End If
        ' CheckFormatPlanner runs after every text change, whatever the Test button state, so it
        ' always sees the current path.
        CheckFormatPlanner()
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   Test the macro on the Planner lines
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub ButtonTestPlanner_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonTestPlanner.Click
        ' Test the macro
        Dim clRem As New clRunExcelMacros(_FrmEstimate)
        ' Passes the adapted planner path and the calendar, constraints and auto-schedule check
        ' boxes, in that order.
        Dim ErrorString As String = clRem.XLMacro_ExportPlanner(_RootPath & _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TextBoxPlannerWhere.Text.Trim), CheckBoxPlannerCalendar.Checked, CheckBoxPlannerConstraints.Checked, CheckBoxPlannerAutoSchedule.Checked)
        If ErrorString <> "" Then
            ' There is an error -> Warning message
            MsgBox(ErrorString, vbOKOnly + MsgBoxStyle.Exclamation)
        Else
            ' The text box value is lowercased before adaptation, so that an upper-case extension
            ' such as "Plan.XML" still compares equal to ".xml" here or to ".ppp" below.
            If Path.GetExtension(_RootPath & _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TextBoxPlannerWhere.Text.Trim.ToLower())) = ".xml" Then
                ' Same open-file question as ExportSucceded, but an OK answer hands the file to a
                ' project interface object instead of the shell.
                Dim MsgBoxResult1 As MsgBoxResult = MsgBox(My.Resources.Resources.ExportSuccessful & vbNewLine & vbNewLine & My.Resources.Resources.WantToOpenFile, vbOKCancel + MsgBoxStyle.Question, "Open file?", MsgBoxResult.Cancel)
                If MsgBoxResult1 = MsgBoxResult.Ok Then
                    ' The .xml file path passed here is built from the original-case text, not the
                    ' lowercased one used for the extension test.
                    Dim OpenProject As String = New GarvaNor.InterfaceMsProject().RunUnderMsProject(_RootPath & _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TextBoxPlannerWhere.Text.Trim))
                End If
            ElseIf Path.GetExtension(_RootPath & _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TextBoxPlannerWhere.Text.Trim.ToLower())) = ".ppp" Then
                ' For .ppp output, an OK answer starts ProjectPlanner.exe from the application
                ' startup folder rather than using the shell association.
                Dim MsgBoxResult1 As MsgBoxResult = MsgBox(My.Resources.Resources.ExportSuccessful & vbNewLine & vbNewLine & My.Resources.Resources.WantToOpenFile, vbOKCancel + MsgBoxStyle.Question, "Open file?", MsgBoxResult.Cancel)
                If MsgBoxResult1 = MsgBoxResult.Ok Then
                    ' The executable's existence is checked first, so a missing program gives an
                    ' information message instead of a process start on a file that is not there.
                    If IO.File.Exists(LorsaTro.Common.CommonUtility.ApplicationStartupPath() & "\ProjectPlanner.exe") Then
                        Dim myProcess As New System.Diagnostics.ProcessStartInfo()
                        myProcess.FileName = LorsaTro.Common.CommonUtility.ApplicationStartupPath() & "\ProjectPlanner.exe"
                        ' The path is wrapped in double quotes so that spaces in it stay one
                        ' argument. It is built from the lowercased text box value.
                        myProcess.Arguments = """" & _RootPath & _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TextBoxPlannerWhere.Text.Trim.ToLower()) & """"
                        ' The planner window is opened maximized.
                        myProcess.WindowStyle = System.Diagnostics.ProcessWindowStyle.Maximized
                        System.Diagnostics.Process.Start(myProcess)
                    Else
                        ' Only this information box is shown when ProjectPlanner.exe is missing;
                        ' the exported file itself is left where it was written.
                        MsgBox(My.Resources.Resources.CannotFindProjectPlanner & vbNewLine & vbNewLine & My.Resources.Resources.FreewareFromKS, vbOKOnly + MsgBoxStyle.Information, My.Resources.Resources.KSNotFound)
                    End If
                End If
            Else
                ' Any extension other than .xml or .ppp falls back to ExportSucceded and the
                ' shell's file association.
                ExportSucceded(_RootPath & _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TextBoxPlannerWhere.Text.Trim))
            End If
        End If
    End Sub

    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    '   Enable/Disable the Planner settings and the test button
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Sub CheckBoxExportPlanner_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxExportPlanner.CheckedChanged
        ' Ticking enables PanelPlannerWhere and re-applies the non-blank path rule to
        ' ButtonTestPlanner. Unticking disables only the panel.
        If CheckBoxExportPlanner.Checked Then
            PanelPlannerWhere.Enabled = True
            If TextBoxPlannerWhere.Text.Trim <> "" Then
                ButtonTestPlanner.Enabled = True
            Else
                ButtonTestPlanner.Enabled = False
            End If
        Else
            PanelPlannerWhere.Enabled = False
        End If
        ' CheckFormatPlanner runs on both ticking and unticking, after the panel state has been
        ' updated.
        CheckFormatPlanner()
    End Sub

End Class
End Namespace
