' Fills the Excel macro settings form from a saved settings file. It checks whether the file at
' _FullPath exists and gives the four per-report arrays in TempMacroSettings ten slots each. If
' the file exists, it calls Deserialize and copies each section of MacroSettings into the matching
' controls: run options, WBS, BOQ, minutes, nomenclatures, planner, overhead, reports and global
' variables. Nomenclature combo boxes are set by looking up stored values in the estimate's lists,
' and overhead sheets are matched by native name. Report values are staged in TempMacroSettings
' and shown for the first report, and FileList runs last.
Option Explicit On
Imports System
Imports PdfLibrary.NET
Imports System.Drawing
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.PowerPacks
Imports BridgeVecteurPlus.clsUtilities
Imports PrintProperties.clsPrintTemplate
Imports PrintProperties.clsReportTemplate
Imports PrintProperties.clsSheetLayOut
Imports PrintProperties.clsReportSheetLayOut
Namespace Quick_Devis.NET
Partial Public Class frmExcelMacrosSettings
    Inherits System.Windows.Forms.Form


    Public Sub LoadMacroSettings()
        Dim FileExists As Boolean = False

        ' File.Exists returns False rather than throwing for a missing or invalid path. The empty
        ' Catch also leaves FileExists False, so with no readable file every control keeps its
        ' current state.
        Try
            If IO.File.Exists(_FullPath) = True Then
                FileExists = True
            End If
        Catch ex As Exception

        End Try
        ' ReDim to 9 gives indices 0 through 9, ten slots per array. It runs even when no file
        ' exists, and because it has no Preserve it discards any earlier staged report values.
        ReDim TempMacroSettings.ExportWhere(9)
        ReDim TempMacroSettings.FromProfile(9)
        ReDim TempMacroSettings.ExportThisReport(9)
        ReDim TempMacroSettings.ExportWithFormulas(9)
        If FileExists = True Then
            ' Deserialize is expected to fill MacroSettings, which every assignment below reads.
            Deserialize()
            TextBoxFileContainingMacro.Text = MacroSettings.FileContainingMacro
            TextBoxMacroToRun.Text = MacroSettings.MacroName
            TextBoxResultingFile.Text = MacroSettings.OpenResultFrom
            TextBoxFileToCopyMacroTo.Text = MacroSettings.CopyMacroFirstTo
            CheckBoxOpenResultFrom.Checked = MacroSettings.MustOpenResultFrom
            CheckBoxCopyMacroTo.Checked = MacroSettings.MustCopyMacroFirst
            CheckBoxUseTempFile.Checked = MacroSettings.MustUseTemporaryFile
            ' Any DisplayProcess value other than Hide or AtEnd selects the startup option.
            If MacroSettings.DisplayProcess = clRunExcelMacros.WhenToDisplayProcess.Hide Then
                RadioButtonHideProcess.Checked = True
            ElseIf MacroSettings.DisplayProcess = clRunExcelMacros.WhenToDisplayProcess.AtEnd Then
                RadioButtonShowProcessAtEnding.Checked = True
            Else
                RadioButtonDisplayProcessAtStartup.Checked = True
            End If

            TextBoxWhereWBS.Text = MacroSettings.WBSSettings.ExportWhere


            ' Any ExportWhat other than condensed-only or expanded-only falls back to exporting
            ' both WBS views.
            Select Case MacroSettings.WBSSettings.ExportWhat
                Case clRunExcelMacros.ExportWBSType.CondensedOnly
                    RadioButtonCondensedWBS.Checked = True
                Case clRunExcelMacros.ExportWBSType.ExpandedOnly
                    RadioButtonExpandedWBS.Checked = True
                Case Else
                    RadioButtonBothWBSs.Checked = True
            End Select
            CheckBoxExportWBS.Checked = MacroSettings.WBSSettings.ExportWBS
            TextBoxBOQExportTo.Text = MacroSettings.BOQSettings.ExportWhere
            ' Only RawBOQ selects the raw option; every other value shows the final BOQ.
            Select Case MacroSettings.BOQSettings.SortOfBOQ
                Case clRunExcelMacros.WhatInBOQ.RawBOQ
                    RadioButtonRawBOQ.Checked = True
                Case Else
                    RadioButtonFinalBOQ.Checked = True
            End Select
            CheckBoxExportBOQ.Checked = MacroSettings.BOQSettings.ExportBOQ
            TextBoxExportFileMinutes.Text = MacroSettings.MinuteSettings.ExportWhere
            Select Case MacroSettings.MinuteSettings.ExportWhat
                Case clRunExcelMacros.WhichColumns.AllColumns
                    RadioButtonAllColsMin.Checked = True
                Case Else
                    RadioButtonVisibleColsMin.Checked = True
            End Select
            CheckBoxExportMinute.Checked = MacroSettings.MinuteSettings.ExportMinute
            TextBoxNomenclaturesWhere.Text = MacroSettings.NomenclaturesSettings.ExportWhere
            ' The list maps display text (Key) to a stored value (Value), so the search runs in
            ' reverse: the first entry whose value equals the saved GroupBy supplies the combo
            ' text. If nothing matches, the combo keeps whatever text it had.
            For Each lItem As KeyValuePair(Of String, String) In _FrmEstimate.MatchingEstimate.GroupbySortedList
                If lItem.Value = MacroSettings.NomenclaturesSettings.GroupBy Then
                    Try
                        ComboBoxNomenclaturesGroupBy.Text = lItem.Key
                    Catch ex As Exception

                    End Try

                    Exit For
                End If
            Next
            For Each lItem As KeyValuePair(Of String, String) In _FrmEstimate.MatchingEstimate.SortBySortedListReport
                If lItem.Value = MacroSettings.NomenclaturesSettings.SortBy Then
                    Try
                        ComboBoxNomenclaturesSortBy.Text = lItem.Key
                    Catch ex As Exception

                    End Try

                    Exit For
                End If
            Next
            ' Filter, color and mode lists store Integer values, so these lookups compare numbers
            ' rather than strings.
            For Each lItem As KeyValuePair(Of String, Integer) In _FrmEstimate.MatchingEstimate.Filter1SortedList
                If lItem.Value = MacroSettings.NomenclaturesSettings.Filter Then
                    Try
                        ComboBoxNomenclaturesFilter.Text = lItem.Key
                    Catch ex As Exception

                    End Try

                    Exit For
                End If
            Next
            For Each lItem As KeyValuePair(Of String, Integer) In _FrmEstimate.MatchingEstimate.ColorSortedList
                If lItem.Value = MacroSettings.NomenclaturesSettings.Color Then
                    Try
                        ComboBoxNomenclaturesColor.Text = lItem.Key
                    Catch ex As Exception

                    End Try

                    Exit For
                End If
            Next
            For Each lItem As KeyValuePair(Of String, Integer) In _FrmEstimate.MatchingEstimate.ModeList
                If lItem.Value = MacroSettings.NomenclaturesSettings.Mode Then
                    Try
                        ComboBoxNomenclaturesMode.Text = lItem.Key
                    Catch ex As Exception

                    End Try

                    Exit For
                End If
            Next
            Try
                Dim ScopeText As String = My.Resources.Resources.FullEstimate
                ' Only a trimmed scope exactly 24 characters long is converted to display text by
                ' GetTextFromTaskID. Any other length, including empty, keeps the FullEstimate
                ' resource text and resets _NomenclatureTask to the fixed 24-character ID.
                If Len(MacroSettings.NomenclaturesSettings.Scope.Trim) <> 24 Then
                    _NomenclatureTask = "001000000000000000000000"
                Else
                    ScopeText = GetTextFromTaskID(MacroSettings.NomenclaturesSettings.Scope.Trim)
                End If
                ' The scope combo is rebuilt to hold only the single entry for the current scope.
                ComboBoxNomenclaturesScope.Items.Clear()
                ComboBoxNomenclaturesScope.Items.Add(ScopeText)
                ComboBoxNomenclaturesScope.Text = ScopeText
            Catch ex As Exception

            End Try
            CheckBoxNomenclaturesIncludeOverhead.Checked = MacroSettings.NomenclaturesSettings.IncludeOverheadMinute
            CheckBoxExportNomenclatures.Checked = MacroSettings.NomenclaturesSettings.ExportNomenclatures
            TextBoxPlannerWhere.Text = MacroSettings.PlannerSettings.ExportWhere
            CheckBoxPlannerCalendar.Checked = MacroSettings.PlannerSettings.ExportCalendar
            CheckBoxPlannerConstraints.Checked = MacroSettings.PlannerSettings.ExportConstraints
            CheckBoxPlannerAutoSchedule.Checked = MacroSettings.PlannerSettings.SetAllTasksToAutoSchedule
            CheckBoxExportPlanner.Checked = MacroSettings.PlannerSettings.ExportPlanner
            TextBoxOverheadWhere.Text = MacroSettings.OverheadSettings.ExportWhere
            If MacroSettings.OverheadSettings.ExportAllSheets = True Then
                RadioButtonOverheadAllSheets.Checked = True
            Else
                RadioButtonOverheadThisSheet.Checked = True
            End If
            ' SheetsToExport is pipe-delimited. For example, "Sheet A|Sheet B|" splits into three
            ' parts, and the empty last part is skipped by the blank check below.
            Dim LstSheetsToExport() As String = Split(MacroSettings.OverheadSettings.SheetsToExport, "|")
            ' Every sheet is unchecked first, so sheets missing from the saved list end up
            ' unchecked.
            For I As Integer = 0 To CheckedListBoxOverheadSheets.Items.Count - 1
                CheckedListBoxOverheadSheets.SetItemChecked(I, False)
            Next
            If IsNothing(LstSheetsToExport) = False Then
                ' An instance is created only to call ExtractNativeName on each listed sheet.
                Dim runExcelMacros As New clRunExcelMacros(_FrmEstimate)
                For I As Integer = 0 To UBound(LstSheetsToExport)
                    If LstSheetsToExport(I).Trim = "" Then
                    Else
                        For J As Integer = 0 To CheckedListBoxOverheadSheets.Items.Count - 1
                            ' Both sides are lower-cased, so matching ignores case. Each list item
                            ' goes through ExtractNativeName before comparison, and only the first
                            ' match is checked.
                            If runExcelMacros.ExtractNativeName(CheckedListBoxOverheadSheets.Items(J).ToString.ToLower) = LstSheetsToExport(I).Trim.ToLower Then
                                CheckedListBoxOverheadSheets.SetItemChecked(J, True)
                                Exit For
                            End If
                        Next
                    End If
                Next
            End If
            CheckBoxExportOverhead.Checked = MacroSettings.OverheadSettings.ExportOverhead
            Try
                ' Copies all ten report slots. If the saved arrays are shorter or Nothing, the
                ' resulting exception stops the copy, and the remaining slots keep the values set
                ' by the ReDim above.
                For I As Integer = 0 To 9
                    TempMacroSettings.ExportWhere(I) = MacroSettings.ReportsSettings.ExportWhere(I)
                    TempMacroSettings.FromProfile(I) = MacroSettings.ReportsSettings.FromProfile(I)
                    TempMacroSettings.ExportThisReport(I) = MacroSettings.ReportsSettings.ExportThisReport(I)
                    TempMacroSettings.ExportWithFormulas(I) = MacroSettings.ReportsSettings.ExportWithFormulas(I)
                Next
            Catch ex As Exception

            End Try
            CheckBoxExportReports.Checked = MacroSettings.ReportsSettings.ExportReports
            ' Selecting the first report lets FillSelectedReportSettings show that report's staged
            ' values from TempMacroSettings.
            ListBoxReports.SelectedIndex = 0
            FillSelectedReportSettings()
            TextBoxExportToGlobalVariables.Text = MacroSettings.GlobalVariablesSettings.ExportWhere
            CheckBoxExportGlobalVariables.Checked = MacroSettings.GlobalVariablesSettings.ExportGlobalVariables
            ' FileList runs last, after every section has been applied to the form.
            FileList()
        End If
    End Sub


End Class
End Namespace
