' Connects ribbon commands to the report's handlers and implements the page-break and
' report-option handlers. InitializeEventTables fills two lookup tables, one keyed by command for
' Executed handlers and one for DataChanged handlers. SubscribeCommandEvents and
' UnSubscribeCommandEvents walk those tables to attach or detach every handler, so the tables must
' be filled before subscribing. Most option handlers store the command's Data in ReportSettings,
' call SaveProfile(""), then ReFill. The page-break handlers write or clear marker text in a
' marker column, then either repaginate the expanded worksheet or call AdaptHeaders for any other
' sheet.
Imports SpreadsheetGear
Imports LorsaTro.Common.QDException
Imports System.Threading
Imports QDAPI
Imports QDV
Imports MelneRia
Imports Ixdaza.DynamicCompilation
Imports System.Data.SqlClient

Namespace Quick_Devis.NET
    Partial Public MustInherit Class clReports
        Inherits clReportsBase
        Implements ISpecialCommands

        '-Municipality_5.4
        Private GivenProfileBlob As Byte() 'ALERTING
        '-End-Municipality_5.4


#Region "Test-Lot4"


#Region "Visibility"

        '-standard_4.0

#End Region

#End Region

        'Group03-Changes16
        'END_Group03


        'LOG4.8.4.0
        Friend ExpandedWorksheet As IWorksheet
        'END-LOG4.8.4.0

        Protected DetailedValues As SpreadsheetGear.Advanced.Cells.IValues
        Protected CellsImageDetailed As SpreadsheetGear.IRange

        ''' <summary>
        ''' ReportRemovePageBreak_Executed reads the normal-area and optional-area row bounds from
        ''' Rows. An End value of 0 is treated as having no upper bound.
        ''' </summary>
        Friend clPageBreak As clPageBreak

        'BEGIN_Group03-Changes18-PAGE BREAK instead of bottom area
        '-multi_3.4
        '-END-multi_3.4

        'LOG4.8.4.0
        'END-LOG4.8.4.0

        'BEGIN_Group01-Changes16-Column width
        Protected HiddenColumns As List(Of Integer)
        'END_Group01

        'BEGIN__GEMBOX_SET_COMMAND
        Protected commandLauncher As clCommandLauncherSpecial
        'END__GEMBOX_SET_COMMAND


        '-municipality_4.9
        Private PaperSizes As Dictionary(Of System.Drawing.Printing.PaperKind, System.Drawing.Printing.PaperSize)
        'LOG.Municipality_4.24.5NF
        Protected uCPager As ucPaginating
        'END-LOG.Municipality_4.24.5NF

        'BEGIN-RTE220 
        'END-RTE220  

        'Group01-Changes16_standard-4.0
        '-END-municipality_4.9

        'BEGIN-RPS002

        '-standard_4.0
        '-START-QDV.Classes_for_multi-threading_reports-4.0.Lot5
        Public EngineVars As FillEngine
        Private _ParentMultiReport As clMultiReports


        'IRP-33-new-member: Check if we are currently filling a report from normal Ribbon 
        'END-QDV.Classes_for_multi-threading_reports-4.0.Lot5
        

        'Group04-Changes16_standard-4.0
        Protected FillVarsBase As FillVariablesBase
        'END_Group04

        'LOG4.8.4.0
        'END-RPS002

#Region "param_dev_Lot6"

        '-multi_3.4.Lot15
        '-End-multi_3.4.Lot15

        'Group03-Changes9
        'multi_3.5.Lot22.Undo_disabling
        Private clUndoHeader As clUndoBase2
        'End_multi_3.5.Lot22.Undo_disabling
        '-Gui_connector-3.5.Lot30.App2
        Protected MyGuiConnector As clGuiConnectorReport
        '-End_Gui_connector-3.5.Lot30.App2
        'END_Group03

        'BEGIN_GR07_CHANGES33
        Private MyContextMenuHeader As frmContextMenuReportHeader
        'END_GR07_CHANGES33


        'BEGIN_Group06-Changes9 Customized feature
        Protected MyContextMenuMain As frmContextMenuReportMain
        'END_Group06

        'BEGIN_Group02-Changes9-Autosave-Merge-conditional-formating

#Region "Flags"

        '-multi_3.4
        '-end-multi_3.4
        'NF-LOT27 Lot27-2.6.1

   

#End Region

        'END_Group02

        Protected MustOverride Sub FillInBooksInit(ForOptions As Boolean, FirstRowInExpanded As Integer)
        ''' <summary>
        ''' Abstract, paired with FillInBooksInit declared just above it, so every concrete report
        ''' class must implement both. The meaning of the Integer result is set by those
        ''' implementations.
        ''' </summary>
        Protected MustOverride Function FillInBooksNext() As Integer
        'BEGIN-RTE220
        'BEGIN-RPS002
        Protected Overrides Sub InitializeEventTables()
            ' Both tables are cleared first, so a repeated call rebuilds them instead of adding
            ' the same command keys a second time.
            ExecuteHandlers.Clear()
            DataChangedHandlers.Clear()

            ' Each command appears once as a key. Entries in this table are wired to the command's
            ' Executed event by SubscribeCommandEvents.
            ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ReportLoad, AddressOf ReportLoad_Executed)
            ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ReportLoadStandard, AddressOf ReportLoadStandard_Executed)
            ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ReportLoadRecent, AddressOf ReportLoadRecent_Executed)
            ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ReportLoadDefault, AddressOf ReportLoadDefault_Executed)
            ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ReportSave, AddressOf ReportSave_Executed)
            ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ReportSnapshot, AddressOf ReportSnapshot_Executed)
            ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ReportStoreSnapshot, AddressOf ReportStoreSnapshot_Executed)
            ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ReportReadSnapshot, AddressOf ReportReadSnapshot_Executed)
            ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ReportApplyCurrentDataToSnapshot, AddressOf ReportApplyCurrentDataToSnapshot_Executed)
            ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ReportPageBreaks, AddressOf ReportPageBreaks_Executed)
            ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ReportAddPageBreak, AddressOf ReportAddPageBreak_Executed)
            ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ReportRemovePageBreak, AddressOf ReportRemovePageBreak_Executed)
            ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ReportRemoveAllPageBreaks, AddressOf ReportRemoveAllPageBreaks_Executed)
            ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ReportStructure, AddressOf ReportStructure_Executed)
            ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ReportHideShow, AddressOf ReportHideShow_Executed)

            ' Entries in this table are wired to the command's DataChanged event. Most handlers in
            ' this class copy e.Command.Data into the matching ReportSettings member.
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportDetailedRows, AddressOf ReportDetailedRows_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportDatabaseOfEstimate, AddressOf ReportDatabaseOfEstimate_DataChanged)
            '---municipality_4.9
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportOverheadCostsMinute, AddressOf ReportOverheadCostsMinute_DataChanged)
            '---End-municipality_4.9
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportPricesOnDetailedRows, AddressOf ReportPricesOnDetailedRows_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportDetailsOfOptions, AddressOf ReportDetailsOfOptions_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportGroupsContents, AddressOf ReportGroupsContents_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportExpandAllSets, AddressOf ReportExpandAllSets_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportHideGroupDetailPrices, AddressOf ReportHideGroupDetailPrices_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportContractingFactors, AddressOf ReportContractingFactors_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportGrandTotalRow, AddressOf ReportGrandTotalRow_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportValueAddedTaxRows, AddressOf ReportValueAddedTaxRows_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportBottomAreaOfWBS, AddressOf ReportBottomAreaOfWBS_DataChanged)
            '---municipality_4.9--
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportCoreEstimate, AddressOf ReportCoreEstimate_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportOptionalArea, AddressOf ReportOptionalArea_DataChanged)
            '---End-municipality_4.9
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportCurrenciesOnTotals, AddressOf ReportCurrenciesOnTotals_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportPricesPerUnit, AddressOf ReportPricesPerUnit_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportReferencesInColumnItem, AddressOf ReportReferencesInColumnItem_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.TakeAllRowsRegardlessTheirQuantities, AddressOf TakeAllRowsRegardlessTheirQuantities_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportNonSignificantZerosInReferences, AddressOf ReportNonSignificantZerosInReferences_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportGridLines, AddressOf ReportGridLines_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportColorMakers, AddressOf ReportColorMakers_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportColorGroups, AddressOf ReportColorGroups_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportColorBase, AddressOf ReportColorBase_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportNoHeadersInExport, AddressOf ReportNoHeadersInExport_DataChanged)
            ' Executed and DataChanged registrations can be mixed in any order, because
            ' subscription walks each table's keys separately.
            ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ReportCallOfContracts, AddressOf ReportCallOfContracts_Executed)
            ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ReportEditFamilyTable, AddressOf ReportEditFamilyTable_Executed)
            ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ReportMiscellaneous, AddressOf ReportMiscellaneous_Executed)

            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportSubTotalsTitleColor, AddressOf ReportSubTotalsTitleColor_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportDescriptionsOnSubTotals, AddressOf ReportDescriptionsOnSubTotals_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportIgnoreBOQStructure, AddressOf ReportIgnoreBOQStructure_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportAccurateSellingPrices, AddressOf ReportAccurateSellingPrices_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportSortAndGroupRows, AddressOf ReportSortAndGroupRows_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportCoCWithDatabase, AddressOf ReportCoCWithDatabase_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportCoCWithTable, AddressOf ReportCoCWithTable_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportPageBreakBeforeOptions, AddressOf ReportPageBreakBeforeOptions_DataChanged)

            '-Municipality_5.7
            ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ReportSecurity, AddressOf ReportSecurity_Executed)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportLockReport, AddressOf ReportLockReport_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportUnlockReport, AddressOf ReportUnLockReport_DataChanged)
            '-END-Municipality_5.7

            '-OV_Discount_Customer-4.3.Lot12
            ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ReportAllowance, AddressOf ReportAllowance_Executed)
            '-End-OV_Discount_Customer-4.3.Lot12


            '-multi_3.4
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportType, AddressOf ReportType_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportHeader, AddressOf ReportHeader_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportPageHeader, AddressOf ReportPageHeader_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportOptionPage, AddressOf ReportOptionPage_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportFooter, AddressOf ReportFooter_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportWBSBottom, AddressOf ReportWBSBottom_DataChanged)

            ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ReportSetLanguage, AddressOf ReportSetLanguage_Executed)

            '-multi_3.8.6
            ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.ReportAmountsInWords, AddressOf ReportAmountsInWords_Executed)
            '-End-multi_3.8.6

            '-multi
            ExecuteHandlers.Add(Elegant.Ui.ApplicationCommands.MultiReportSettings, AddressOf MultiReportSettings_Executed)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportPart, AddressOf ReportPart_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportGlobalTotalRows, AddressOf ReportGlobalTotalRows_DataChanged)
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportShowTotalsInBranch, AddressOf ReportShowTotalsInBranch_DataChanged)
            '-municipality_4.9
            DataChangedHandlers.Add(Elegant.Ui.ApplicationCommands.ReportHideTotals, AddressOf ReportHideTotals_DataChanged)
            '-end-municipality_4.9
        End Sub
        'END-RPS002
        '-END-multi_3.4


        'LOG4.8.4.0
        '-Municipality_5.4
        'ALERTING
#End Region

#Region "Rememberer"

#End Region

#Region "Events"

        ''' <summary>
        ''' The Subscribed flag keeps handlers from being attached twice, which would make each
        ''' handler run twice per event. If the tables are still empty when this runs, Subscribed
        ''' still becomes True, and later calls attach nothing until UnSubscribeCommandEvents resets
        ''' the flag.
        ''' </summary>
        Public Overrides Sub SubscribeCommandEvents()
            If Subscribed = False Then

                ' Each key's delegate is looked up with Item and attached to that command's
                ' Executed event.
                For Each CurCommand As Elegant.Ui.Command In ExecuteHandlers.Keys
                    AddHandler CurCommand.Executed, ExecuteHandlers.Item(CurCommand)
                Next CurCommand

                For Each CurCommand As Elegant.Ui.Command In DataChangedHandlers.Keys
                    AddHandler CurCommand.DataChanged, DataChangedHandlers.Item(CurCommand)
                Next CurCommand

                ' The flag is set only after both loops have finished attaching handlers.
                Subscribed = True
            End If

        End Sub
        ''' <summary>
        ''' Mirrors SubscribeCommandEvents. The flag guard means handlers are detached only when
        ''' they were attached, using the delegates still held in the two tables.
        ''' </summary>
        Public Overrides Sub UnSubscribeCommandEvents()

            If Subscribed Then

                For Each CurCommand As Elegant.Ui.Command In ExecuteHandlers.Keys
                    RemoveHandler CurCommand.Executed, ExecuteHandlers.Item(CurCommand)
                Next CurCommand

                For Each CurCommand As Elegant.Ui.Command In DataChangedHandlers.Keys
                    RemoveHandler CurCommand.DataChanged, DataChangedHandlers.Item(CurCommand)
                Next CurCommand

                Subscribed = False
            End If

        End Sub

#Region "multi_3.4"

        'MULTI-CALL-OF-CONTRACTS-M1.A.3
        '/multi/call_contracts
#End Region

#Region "Ribbon events"
        'MULTI-CALL-OF-CONTRACTS-M1.A.3
#End Region

#End Region

        '-multi
        Private Sub MultiReportSettings_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
            ' At most one settings window is opened. While frmEstimate.frmMultiSettings refers to
            ' a form, this command does nothing. The new form is shown with frmEstimate as its
            ' owner.
            If Me.frmEstimate.frmMultiSettings Is Nothing Then
                Me.frmEstimate.frmMultiSettings = New frmMultiSettings(Me.frmEstimate)
                Me.frmEstimate.frmMultiSettings.Show(Me.frmEstimate)
            End If

        End Sub

#Region "Home"


        '-standard_m4.0
        Private Sub ReportLoadDefault_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)

            LoadDefaultReport(True)

        End Sub

        Private Sub ReportSnapshot_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
            MsgBox("Not supported so far!", MsgBoxStyle.Exclamation, "", 0)
        End Sub

        Private Sub ReportStoreSnapshot_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
            MsgBox("Not supported so far!", MsgBoxStyle.Exclamation, "", 0)
        End Sub

        Private Sub ReportReadSnapshot_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
            MsgBox("Not supported so far!", MsgBoxStyle.Exclamation, "", 0)
        End Sub

        Private Sub ReportApplyCurrentDataToSnapshot_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
            MsgBox("Not supported so far!", MsgBoxStyle.Exclamation, "", 0)
        End Sub
        ''' <summary>
        ''' The page-breaks command behaves exactly like adding a page break at the current
        ''' selection.
        ''' </summary>
        Friend Sub ReportPageBreaks_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
            ReportAddPageBreak_Executed(sender, e)
        End Sub

        ''' <summary>
        ''' Marks a manual break on every single-row area of the selection by writing
        ''' "&lt;MANUAL_BREAK&gt;" into a marker column. It then refreshes once, from the first row
        ''' it marked. The sheet is unprotected for the writes and protected again at the end.
        ''' </summary>
        Friend Sub ReportAddPageBreak_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
            Unprotect()
            ' Holds the first row marked, in the order the areas are visited. A value of -1 means
            ' nothing was marked, and in that case no refresh happens.
            Dim RowNumber As Integer = -1
            For Each CurArea As SpreadsheetGear.IRange In wbView.RangeSelection.Areas
                ' Only areas exactly one row tall are used. Multi-row areas in the selection are
                ' skipped.
                If CurArea.RowCount = 1 Then
                    If CurArea.Worksheet Is ExpandedWorksheet Then
                        ' On the expanded sheet, rows up to index 10 are never marked (the index
                        ' is zero-based). Selecting row index 10 does nothing, while index 11
                        ' writes the marker into column index 13.
                        If CurArea.Row > 10 Then
                            CurArea.Worksheet.Cells(CurArea.Row, 13).Value = "<MANUAL_BREAK>"
                            If RowNumber = -1 Then
                                RowNumber = CurArea.Row
                            End If
                        End If
                    Else
                        ' Other sheets keep the marker 25 columns before MaxCol and have no lower
                        ' row limit. For example, if MaxCol were 100 the marker would go into
                        ' column index 75. MarkChangesDone(True) is called only for these sheets.
                        CurArea.Worksheet.Cells(CurArea.Row, MaxCol - 25).Value = "<MANUAL_BREAK>"

                        MarkChangesDone(True)
                        If RowNumber = -1 Then
                            RowNumber = CurArea.Row
                        End If
                    End If

                End If
            Next
            ' The refresh depends on the selection's worksheet. The expanded sheet is repaginated
            ' starting at the first marked row. Any other sheet gets AdaptHeaders with both flags
            ' False.
            If RowNumber <> -1 Then
                If wbView.RangeSelection.Worksheet Is ExpandedWorksheet Then
                    Repaginate(False, RowNumber)
                Else
                    AdaptHeaders(wbView.RangeSelection.Worksheet, False, False)
                End If
            End If
            Protect()
        End Sub

        ''' <summary>
        ''' Clears break markers over each selected area. On the expanded sheet the cleared range
        ''' can reach past the selection, so that the marker belonging to the selected break is
        ''' removed too.
        ''' </summary>
        Friend Sub ReportRemovePageBreak_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
            Unprotect()
            ' As in ReportAddPageBreak_Executed, RowNumber keeps the first area's starting row,
            ' and -1 means nothing was cleared.
            Dim RowNumber As Integer = -1
            For Each CurArea As SpreadsheetGear.IRange In wbView.RangeSelection.Areas
                Dim LastRow As Integer

                If CurArea.Worksheet Is ExpandedWorksheet Then
                    ' LastRow starts as the bottom row of the area. For example, an area starting
                    ' at row 30 with 3 rows gives 32.
                    LastRow = CurArea.Row + CurArea.RowCount - 1

                    'BEGIN_RT1194_V5.25
                    '-Improve_User_Experience-4.6.E 
                    If LastRow >= clPageBreak.Rows.StartNormalArea And (clPageBreak.Rows.EndNormalArea = 0 Or LastRow <= clPageBreak.Rows.EndNormalArea) OrElse
                        LastRow >= clPageBreak.Rows.StartOptionalArea And (clPageBreak.Rows.EndOptionalArea = 0 Or LastRow <= clPageBreak.Rows.EndOptionalArea) Then
                        'END_RT1194_V5.25
                        For LastRow = LastRow To ExpandedWorksheet.UsedRange.Row + ExpandedWorksheet.UsedRange.RowCount - 1
                            ' Scans down from LastRow and stops at the first row whose column-15
                            ' text is not empty. If there is no such row, the For loop leaves
                            ' LastRow one row past the used range, and that row is then cleared as
                            ' well.
                            If ExpandedWorksheet.Cells(LastRow, 15).Text <> "" Then
                                Exit For
                            End If
                        Next LastRow
                        'BEGIN_RT1194_V5.25
                        '-Improve_User_Experience-4.6.E
                    Else
                        ' Outside both areas, the range is extended by exactly one row when the
                        ' row below the selection shows "<SIMPLE_PAGE_BREAK>" in column 11.
                        ' Otherwise LastRow stays at the bottom of the area.
                        If ExpandedWorksheet.Cells(LastRow, 11).Text = "<SIMPLE_PAGE_BREAK>" Then
                            LastRow += 1
                        End If
                    End If
                    'END_RT1194_V5.25

                    CurArea.Worksheet.Cells(CurArea.Row, 13, LastRow, 13).Value = ""
                    ' Column 13, from the top of the area down to LastRow, was just emptied. Only
                    ' the first area's row is kept for repagination.
                    If RowNumber = -1 Then
                        RowNumber = CurArea.Row
                    End If
                Else
                    ' Non-expanded sheets clear the marker column across exactly the selected
                    ' rows, with no extension, and the change is recorded with
                    ' MarkChangesDone(True).
                    CurArea.Worksheet.Cells(CurArea.Row, MaxCol - 25, CurArea.Row + CurArea.RowCount - 1, MaxCol - 25).Value = ""
                    MarkChangesDone(True)
                    If RowNumber = -1 Then
                        RowNumber = CurArea.Row
                    End If
                End If
            Next
            ' One refresh per command: repaginate the expanded sheet from the first cleared row,
            ' or adapt headers on any other sheet.
            If RowNumber <> -1 Then
                If wbView.RangeSelection.Worksheet Is ExpandedWorksheet Then
                    Repaginate(False, RowNumber)
                Else
                    AdaptHeaders(wbView.RangeSelection.Worksheet, False, False)
                End If
            End If
            Protect()
        End Sub
        ''' <summary>
        ''' Works on the active worksheet rather than the selection. It clears the marker column
        ''' across every row of the used range.
        ''' </summary>
        Friend Sub ReportRemoveAllPageBreaks_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
            Unprotect()
            Dim TheSheet As SpreadsheetGear.IWorksheet = wbView.ActiveWorksheet
            If TheSheet Is ExpandedWorksheet Then
                ' The whole marker column of the expanded sheet is emptied, so Repaginate is given
                ' 0 as its starting row.
                TheSheet.Cells(TheSheet.UsedRange.Row, 13, TheSheet.UsedRange.Row + TheSheet.UsedRange.RowCount - 1, 13).Value = ""
                Repaginate(False, 0)
            Else
                ' Non-expanded sheets use the same MaxCol - 25 marker column as the add and remove
                ' commands, and the change is recorded with MarkChangesDone(True).
                TheSheet.Cells(TheSheet.UsedRange.Row, MaxCol - 25, TheSheet.UsedRange.Row + TheSheet.UsedRange.RowCount - 1, MaxCol - 25).Value = ""
                MarkChangesDone(True)
                AdaptHeaders(TheSheet, False, False)
            End If
            Protect()
        End Sub
        ''' <summary>
        ''' This does nothing in this class. Because it is Overridable, a derived report class can
        ''' supply the behavior.
        ''' </summary>
        Protected Overridable Sub ReportStructure_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)


        End Sub

        Private Sub ReportHideShow_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
            MsgBox("Not supported so far!", MsgBoxStyle.Exclamation, "", 0)
        End Sub
#End Region

#Region "Options"

        ''' <summary>
        ''' The pattern for option toggles: ignore the change while MDIChildHandler.AdaptRibbonBusy
        ''' is True, otherwise store the value, save the profile and refill. When the flag is set,
        ''' the report is neither saved nor refilled.
        ''' </summary>
        Private Sub ReportDetailedRows_DataChanged(ByVal sender As Object, ByVal e As Elegant.Ui.CommandDataEventArgs)
            If MDIChildHandler.AdaptRibbonBusy = True Then Exit Sub
            ReportSettings.ReportDetailedRows = e.Command.Data
            ' BEGIN-Municipality_4.9/Remove_Idiq_materials
            If ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso estimate.IdiqMode = QDAPI.Estimate.IdiqModeKind.Family Then
                ' This message is only informational. The new setting is still stored, saved and
                ' applied by the refill below.
                MsgBox(My.Resources.NoEffectForFamilyBased2, vbInformation, My.Resources.General_Information, 0)
            End If
            ' ENDRemove_Idiq_materials

            SaveProfile("")
            ' The refill runs after SaveProfile(""), so the stored setting is already in
            ' ReportSettings when the report is rebuilt.
            ReFill()

        End Sub

        '---municipality_4.9
#Region "Files/phases"


        'BEGIN_Group06-Changes9 Customized feature


#End Region

        ''' <summary>
        ''' Same guard, store, save and refill sequence as ReportDetailedRows_DataChanged, here for
        ''' the ReportDatabaseOfEstimate setting.
        ''' </summary>
        Private Sub ReportDatabaseOfEstimate_DataChanged(ByVal sender As Object, ByVal e As Elegant.Ui.CommandDataEventArgs)
            If MDIChildHandler.AdaptRibbonBusy = True Then Exit Sub
            ReportSettings.ReportDatabaseOfEstimate = e.Command.Data

            SaveProfile("")
            ReFill()

        End Sub

        '---municipality_4.9
        Private Sub ReportOverheadCostsMinute_DataChanged(ByVal sender As Object, ByVal e As Elegant.Ui.CommandDataEventArgs)
            ' While the ribbon is busy adapting, this Data change is dropped and
            ' ReportOverheadCostsMinute keeps its previous value.
            If MDIChildHandler.AdaptRibbonBusy = True Then Exit Sub
            ReportSettings.ReportOverheadCostsMinute = e.Command.Data

            SaveProfile("")
            ReFill()

        End Sub
        '---End-municipality_4.9

        Private Sub ReportPricesOnDetailedRows_DataChanged(ByVal sender As Object, ByVal e As Elegant.Ui.CommandDataEventArgs)
            ' Stores the prices-on-detailed-rows choice. The refill that follows rebuilds the
            ' report with it.
            If MDIChildHandler.AdaptRibbonBusy = True Then Exit Sub
            ReportSettings.ReportPricesOnDetailedRows = e.Command.Data

            SaveProfile("")
            ReFill()

        End Sub
        ''' <summary>
        ''' The details-of-options value is stored, persisted through SaveProfile(""), then applied
        ''' by ReFill.
        ''' </summary>
        Private Sub ReportDetailsOfOptions_DataChanged(ByVal sender As Object, ByVal e As Elegant.Ui.CommandDataEventArgs)
            If MDIChildHandler.AdaptRibbonBusy = True Then Exit Sub
            ReportSettings.ReportDetailsOfOptions = e.Command.Data

            SaveProfile("")
            ReFill()

        End Sub
        ''' <summary>
        ''' Uses the same three-step sequence for the contracting-factors flag, and skips everything
        ''' while AdaptRibbonBusy is True.
        ''' </summary>
        Private Sub ReportContractingFactors_DataChanged(ByVal sender As Object, ByVal e As Elegant.Ui.CommandDataEventArgs)
            If MDIChildHandler.AdaptRibbonBusy = True Then Exit Sub
            ReportSettings.ReportContractingFactors = e.Command.Data

            SaveProfile("")
            ReFill()

        End Sub
        'multi_3.6.Lot21
        Protected Overridable Sub ReportValueAddedTaxRows_DataChanged(ByVal sender As Object, ByVal e As Elegant.Ui.CommandDataEventArgs)


        End Sub
        ''' <summary>
        ''' Like ReportValueAddedTaxRows_DataChanged, this is an empty Overridable hook. It does
        ''' nothing unless a derived class overrides it.
        ''' </summary>
        Protected Overridable Sub ReportGrandTotalRow_DataChanged(ByVal sender As Object, ByVal e As Elegant.Ui.CommandDataEventArgs)


        End Sub
        'end-multi_3.6.Lot21

        '---municipality_4.9
        Private Sub ReportHideTotals_DataChanged(ByVal sender As Object, ByVal e As Elegant.Ui.CommandDataEventArgs)
            ' The same busy guard applies here, but the stored value is not the raw command Data.
            If MDIChildHandler.AdaptRibbonBusy = True Then Exit Sub
            ' The command Data is passed through estimate.HideTotalsList, and the result of that
            ' call is what goes into ReportHideTotals.
            ReportSettings.ReportHideTotals = estimate.HideTotalsList(e.Command.Data)

            SaveProfile("")
            ReFill()

        End Sub
        '---End-municipality_4.9

        '-standard_3.6.Lot21.App1
        Private Sub ReportShowTotalsInBranch_DataChanged(ByVal sender As Object, ByVal e As Elegant.Ui.CommandDataEventArgs)
            ' Stores the show-totals-in-branch value, then saves and refills in that order.
            If MDIChildHandler.AdaptRibbonBusy = True Then Exit Sub
            ReportSettings.ReportShowTotalsInBranch = e.Command.Data

            SaveProfile("")
            ReFill()

        End Sub
        Private Sub ReportGlobalTotalRows_DataChanged(ByVal sender As Object, ByVal e As Elegant.Ui.CommandDataEventArgs)
            ' Changes that arrive while the ribbon is being adapted are ignored, so no save or
            ' refill runs for them.
            If MDIChildHandler.AdaptRibbonBusy = True Then Exit Sub

            ReportSettings.ReportGlobalTotalRows = e.Command.Data

            SaveProfile("")
            ReFill()

        End Sub
        ''' <summary>
        ''' Same sequence for the WBS bottom-area setting. The refill rebuilds the report with the
        ''' stored value.
        ''' </summary>
        Private Sub ReportBottomAreaOfWBS_DataChanged(ByVal sender As Object, ByVal e As Elegant.Ui.CommandDataEventArgs)
            If MDIChildHandler.AdaptRibbonBusy = True Then Exit Sub

            ReportSettings.ReportBottomAreaOfWBS = e.Command.Data

            SaveProfile("")
            ReFill()

        End Sub

        '---municipality_4.9
        Private Sub ReportCoreEstimate_DataChanged(ByVal sender As Object, ByVal e As Elegant.Ui.CommandDataEventArgs)
            ' Guarded like the other options. Only changes made outside ribbon adaptation update
            ' ReportCoreEstimate.
            If MDIChildHandler.AdaptRibbonBusy = True Then Exit Sub

            ReportSettings.ReportCoreEstimate = e.Command.Data

            SaveProfile("")
            ReFill()

        End Sub
        ''' <summary>
        ''' This is the last option handler and follows the same guard, store, save and refill
        ''' order, here for ReportOptionalArea.
        ''' </summary>
        Private Sub ReportOptionalArea_DataChanged(ByVal sender As Object, ByVal e As Elegant.Ui.CommandDataEventArgs)
            If MDIChildHandler.AdaptRibbonBusy = True Then Exit Sub

            ReportSettings.ReportOptionalArea = e.Command.Data

            SaveProfile("")
            ReFill()

        End Sub
        '---End-municipality_4.9


#End Region

    End Class

End Namespace
