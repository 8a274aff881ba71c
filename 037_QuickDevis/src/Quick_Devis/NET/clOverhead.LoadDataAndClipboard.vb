' Keeps the overhead workbook in step with the estimate: it marks the overhead as changed, reloads
' and recomputes overhead data, limits each visible sheet to its display area, and runs cut, copy
' and paste-special with per-sheet edit checks. Every method finds a sheet's kind from the tag
' text in cell IV2, so the kind branches in AdaptDisplayReference, RangeAllowed, Copy and
' IsEditableSheet must be kept in step. LoadData recomputes costs and quantities, reloads the
' overhead, refreshes cash sheets when needed, and then calls AdaptDisplayReference and
' AdaptRibbon. Edits on user and summary sheets go through OverHeadChanged, which flags dependent
' records for recalculation and the estimate for saving.
Option Explicit On

Imports System.Data.SQLite
Imports SpreadsheetGear
Imports SpreadsheetGear.Commands
Imports MelneRia
Imports LorsaTro.Common
Imports Elegant.Ui
Imports SpreadsheetGear.Advanced.Cells
Imports LorsaTro.WorkbookView
Imports System.Collections.Generic
Imports LorsaTro.ManagementBridge
Imports LorsaTro
Imports LorsaTro.Data
Imports QDAPI

Namespace Quick_Devis.NET
Partial Public Class clOverhead

    ''' <summary>
    ''' Finds the gross column and the total columns of coldef's field set, using row 7 as the
    ''' field-name header and only columns whose row 8 is blank. It then writes gross × Factor into
    ''' every total column of Row. Example: a gross value of 200 with Factor 1.5 puts 300 into each
    ''' total column. If several columns carry the gross name, the rightmost one is used.
    ''' </summary>
    Private Sub AdaptFieldsAccordingToFactor(Sheet As IWorksheet, Row As Integer, coldef As ColumnDefiner, Factor As Double)
        Dim GrossFieldName As String = ""
        Dim TotalFieldName As String = ""
        Dim fieldnr As Integer
        Dim multrowfields As List(Of Integer)

        Select Case coldef.HardColumnName
            ' Material coefficients pair the cost after rebate with the total cost, and workforce
            ' coefficients pair gross time with total time.
            Case "CoefficientMT", "CoefficientMTPct"
                GrossFieldName = coldef.SetOfFields & "_CostAfterRebate"
                TotalFieldName = coldef.SetOfFields & "_TotalCost"
            Case "CoefficientWF", "CoefficientWFPct"
                GrossFieldName = coldef.SetOfFields & "_GrossTime"
                TotalFieldName = coldef.SetOfFields & "_TotalTime"
        End Select

        ' -1 means no gross column was found, and then nothing on the row is written.
        fieldnr = -1
        multrowfields = New List(Of Integer)
        For c As Integer = 0 To Estimate.GetLastColumn(Sheet)
            If Sheet.Cells(8, c).Text = "" Then
                If Sheet.Cells(7, c).Text = GrossFieldName Then
                    fieldnr = c
                ElseIf Sheet.Cells(7, c).Text = TotalFieldName Then
                    multrowfields.Add(c)
                End If
            End If
        Next

        If fieldnr >= 0 Then
            ' An empty gross cell converts to 0, so the totals become 0.
            Dim GrossCalcTotal As Double = CDbl(Sheet.Cells(Row, fieldnr).Value) * Factor
            ' The sheet is unprotected with an empty password only for these writes and is
            ' protected again right after.
            Sheet.Unprotect("")
            For Each i As Integer In multrowfields
                Sheet.Cells(Row, i).Value = GrossCalcTotal
            Next
            Sheet.Protect("")
        End If
    End Sub

    ''' <summary>
    ''' Uses the active worksheet when no sheet is passed. A user sheet marks the overhead as
    ''' changed and refreshes the user-column visibility, a SUMMARY sheet only marks the change, and
    ''' any other sheet leaves everything as it is.
    ''' </summary>
    Public Sub SetCurrentlyEditingIfUserSheet(Optional ByVal Sheet As SpreadsheetGear.ISheet = Nothing)
        Dim NormalSheet As IWorksheet = Nothing

        If Sheet Is Nothing Then
            NormalSheet = wbView.ActiveWorksheet
        Else
            NormalSheet = CType(Sheet, IWorksheet)
        End If

        If IsUserSheet(NormalSheet) Then
            OverHeadChanged()
            ShowHideInUserColumns(False, False)
        Else
            Dim loc As String = NormalSheet.Cells("IV2").Text
            Select Case loc
                Case "SUMMARY"
                    OverHeadChanged()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Every call flags the estimate for a possible recalculation and drops its cached global
    ''' variables. The database update and the save flag run only while MustStoreOverheadSheet is
    ''' False, so a run of edits issues a single update until that flag is cleared elsewhere.
    ''' </summary>
    Public Sub OverHeadChanged()
        estimate.SetMightNeedRecalc()
        estimate.InvalidateGlobalVariables()
        If MustStoreOverheadSheet = False Then
            ' Flags for recalculation every Minutes row whose embedded workbook uses the variable
            ' OVH_Overhead, as listed in VarsUsage.
            Using cmd As New SQLiteCommand("Update Minutes Set EmbeddedExcelNeedsCalc = 1 Where RowID IN (Select m.RowID from Minutes m Inner Join VarsUsage v ON m.RowID = v.IDInMinutes Where v.VarName = 'OVH_Overhead')", estimate.EstimateConnection)
                cmd.ExecuteNonQuery()
            End Using
            estimate.mustrecord = True
            MustStoreOverheadSheet = True
        End If
    End Sub

    ''' <summary>
    ''' The static flag makes any nested call return at once while a load is in progress. It is
    ''' reset in Finally, so a failed load does not block later loads.
    ''' </summary>
    Friend Sub LoadData(ByVal forced As Boolean)
        Static loadingoverhead As Boolean

        ' Reentry voorkomen..
        If loadingoverhead = True Then
            Exit Sub
        Else
            loadingoverhead = True
        End If

        Try
            Initialize(False)
            wbView.BeginUpdate()

            ' intransaction is True only when this method opened the transaction itself, so only
            ' then does it commit or roll back; a transaction that was already pending is left to
            ' its owner.
            If estimate.GetMustRecalcCosts() Then
                Dim intransaction As Boolean = Not estimate.IsTransactionPending
                If intransaction Then estimate.BeginTransaction("clOverhead1", False)
                Try
                    If estimate.WBSInOverhead Then
                        ' With the WBS in the overhead, internal quantities are rebuilt before the
                        ' BoQ only when cost factors exist or a forced recalculation is flagged.
                        If estimate.HasCostFactors OrElse estimate.CalculationFlags.GetFlag(clCalculationFlags.FL.HH_FORCED_RECALC) Then
                            estimate.RecalcInternalQuantities(False, "", True)
                            frmEstimate.EstimateCalc.AdaptInternalQuantityFields()
                            estimate.LoadWBSSheet()
                        End If
                    End If
                    estimate.ComputeBoQ(False, False, True)
                    If intransaction Then estimate.CommitTransaction()
                Catch ex As Exception
                    If intransaction Then estimate.RollbackTransaction()
                    ' A failure here is reported and the load carries on with the steps below.
                    MyError(ex, True)
                End Try
            End If
            stopWatch = System.Diagnostics.Stopwatch.StartNew()
            estimate.RecalcInternalQuantities(False, "", True)
            frmEstimate.EstimateCalc.AdaptInternalQuantityFields()
            estimate.LoadWBSSheet()

            ' The overhead is loaded twice, first with False and then with True, and both calls
            ' pass on the forced flag.
            estimate.OverheadLoad(False, forced)
            estimate.OverheadLoad(True, forced)

            ' AndAlso binds tighter than OrElse, so there are three separate triggers: a cash
            ' sheet with its refresh flag set, the planner with its flag set, or a time-frame
            ' sheet with its flag set.
            If (wbView.ActiveWorksheet.Cells("IV2").Text = "CASHDATA" OrElse IsSheetWitCashCurve(wbView.ActiveWorksheet)) AndAlso estimate.MustReFreshCashDataSheets _
                OrElse (wbView.ActiveWorksheet.Cells("IV2").Text = "PLANNER" AndAlso estimate.MustReFreshPlannerSheet) _
                OrElse ((wbView.ActiveWorksheet.Cells("IV2").Text = "TIMEFRAMEM" OrElse wbView.ActiveWorksheet.Cells("IV2").Text = "TIMEFRAMEW") AndAlso estimate.MustRefreshTimeFrameDetails) Then
                frmEstimate.EstimateCalc.RefreshCash()
            End If
            If wbView.ActiveWorksheet.Cells("IV2").Text = "WBS" Then HandleThumbNails()
            ShowHideInUserColumns(False, False)
            AdaptDisplayReference()
            AdaptRibbon()

        Catch ex As Exception
            MyError(ex, True)
        Finally
            ' Ending the update in Finally keeps the view from staying frozen after an error.
            wbView.EndUpdate()
            loadingoverhead = False
        End Try
        ' This is cleared even after a reported error, but not when a nested call returned early.
        ReloadRequired = False
    End Sub

    ''' <summary>
    ''' Rebuilds displayreference as a ListSeparator-joined list of absolute areas, one per visible
    ''' sheet, and hides the rows and columns outside each area. The busy flag stops nested calls,
    ''' and it is cleared in Finally.
    ''' </summary>
    Public Sub AdaptDisplayReference()
        If AdaptDispRefBusy Then Exit Sub
        AdaptDispRefBusy = True
        Try
            wbView.DisplayReference = ""
            displayreference = ""
            ' The workbook set's row and column limits are the far edges used when hiding
            ' everything past a sheet's area.
            Dim DisplayRows As Integer = wbView.ActiveWorkbookSet.MaxRows
            Dim DisplayCols As Integer = wbView.ActiveWorkbookSet.MaxColumns

            For Each sheet As IWorksheet In wbView.ActiveWorkbook.Worksheets
                If sheet.Visible = SheetVisibility.Visible Then

                    sheet.Unprotect("")
                    Dim SheetType As String = sheet.Cells("IV2").Text

                    Select Case SheetType
                        Case "SUMMARY"
                            ' Columns from R onward and rows from 40 onward are hidden. Columns L
                            ' to Q show only while editing, which matches the A1:Q38 and A1:K38
                            ' references below.
                            sheet.Cells(0, 17, 0, DisplayCols - 1).EntireColumn.Hidden = True
                            sheet.Cells(39, 0, DisplayRows - 1, 0).EntireRow.Hidden = True
                            sheet.Cells(0, 11, 0, 16).EntireColumn.Hidden = Not CurrentlyEditing
                            If CurrentlyEditing Then
                                displayreference &= ListSeparator & sheet.Name & "!" & "A1:Q38"
                            Else
                                displayreference &= ListSeparator & sheet.Name & "!" & "A1:K38"
                            End If
                        ' List sheets show their used block from A1 to the last used row and
                        ' column, and the same block becomes the print area.
                        Case "CURRENCIES", "MATERIAL", "WORKFORCE", "TIMEFRAMEM", "TIMEFRAMEW", "FAMILIES", "PLANNER", "MANUFACTURERS", "SUPPLIERS", "USER DEFINED FIELDS", "CUSTOM COLUMNS", "LIST BOX", "WBS"
                            Dim lastcol As Integer = Estimate.GetLastColumn(sheet)
                            Dim lastrow As Integer = Estimate.GetLastRow(sheet)
                            displayreference &= ListSeparator & sheet.Range(0, 0, lastrow, lastcol).GetAddress(True, True, ReferenceStyle.A1, True)
                            sheet.PageSetup.PrintArea = sheet.Range(0, 0, lastrow, lastcol).GetAddress(True, True, ReferenceStyle.A1, True)
                            sheet.Cells(0, lastcol + 1, 0, DisplayCols - 1).EntireColumn.Hidden = True
                            sheet.Cells(lastrow + 1, 0, DisplayRows - 1, 0).EntireRow.Hidden = True

                            ' Very tall or wide used ranges are cut back: rows from 15 below the
                            ' last row are deleted when more than 65000 rows are used, and columns
                            ' from index 256 onward are deleted when more than 256 are used.
                            If sheet.UsedRange.RowCount > 65000 Then
                                If lastrow + 15 < DisplayRows - 1 Then sheet.Cells(lastrow + 15, 0, DisplayRows - 1, 0).EntireRow.Delete()
                            End If
                            If sheet.UsedRange.ColumnCount > 256 Then
                                sheet.Cells(0, 256, 0, DisplayCols - 1).EntireColumn.Delete()
                            End If

                        Case "CASHDATA"
                            ' The column count comes from I2, or from B2 when I2 gives 0. Example:
                            ' a count of 12 shows columns A to M and hides N onward.
                            Dim numcols As Integer = CInt(sheet.Cells(1, 8).Value)
                            If numcols = 0 Then numcols = CInt(sheet.Cells(1, 1).Value)
                            displayreference &= ListSeparator & sheet.Cells(0, 0, sheet.UsedRange.RowCount - 1, numcols).GetAddress(True, True, ReferenceStyle.A1, True)
                            sheet.PageSetup.PrintArea = sheet.Cells(0, 0, sheet.UsedRange.RowCount - 1, numcols).GetAddress(True, True, ReferenceStyle.A1, True)
                            sheet.Cells(0, numcols + 1, 0, DisplayCols - 1).EntireColumn.Hidden = True

                        Case Else
                            ' Other sheets use their QDV_System_VisibleArea name when it resolves
                            ' to a range and no editing is under way. Example: an area starting at
                            ' row 2 with 10 rows hides rows 0–1 and every row from 12 on.
                            Dim VisibleArea As IName = sheet.Names("QDV_System_VisibleArea")
                            If (Not VisibleArea Is Nothing) AndAlso (Not VisibleArea.RefersToRange Is Nothing) AndAlso (Not CurrentlyEditing) Then
                                displayreference &= ListSeparator & VisibleArea.RefersTo.TrimStart("="c)
                                If VisibleArea.RefersToRange.Row > 0 Then
                                    sheet.Cells(0, 0, VisibleArea.RefersToRange.Row - 1, 0).EntireRow.Hidden = True
                                End If
                                If VisibleArea.RefersToRange.Column > 0 Then
                                    sheet.Cells(0, 0, 0, VisibleArea.RefersToRange.Column - 1).EntireColumn.Hidden = True
                                End If
                                Dim lastdispLine As Integer = VisibleArea.RefersToRange.Row + VisibleArea.RefersToRange.RowCount - 1
                                Dim LastDispCol As Integer = VisibleArea.RefersToRange.Column + VisibleArea.RefersToRange.ColumnCount - 1
                                ' The last shown row and column are capped at the classic
                                ' 65536-row by 256-column grid.
                                If lastdispLine > 65535 Then lastdispLine = 65535
                                If LastDispCol > 255 Then LastDispCol = 255
                                If lastdispLine < DisplayRows - 1 Then
                                    sheet.Cells(lastdispLine + 1, 0, DisplayRows - 1, 0).EntireRow.Hidden = True
                                End If
                                If LastDispCol < DisplayCols - 1 Then
                                    sheet.Cells(0, LastDispCol + 1, 0, DisplayCols - 1).EntireColumn.Hidden = True
                                End If
                            Else
                                ' Without a usable visible area, or while editing, the whole sheet
                                ' is referenced, but rows past 65536 and columns past 256 are
                                ' hidden.
                                sheet.Cells(65536, 0, DisplayRows - 1, 0).EntireRow.Hidden = True
                                sheet.Cells(0, 256, 0, DisplayCols - 1).EntireColumn.Hidden = True
                                displayreference &= ListSeparator & sheet.Cells(0, 0, DisplayRows - 1, DisplayCols - 1).GetAddress(True, True, ReferenceStyle.A1, True)
                            End If

                    End Select
                    sheet.Protect("")

                End If
            Next

            ' Every entry was added with a leading separator, so only the first one needs
            ' stripping.
            displayreference = displayreference.TrimStart(ListSeparator)

        Catch ex As Exception
            MyError(ex, True)
        Finally
            AdaptDispRefBusy = False
        End Try
    End Sub

    ''' <summary>
    ''' A database NULL reads as 0.
    ''' </summary>
    Private Function ReadDouble(ByVal reader As SQLiteDataReader, ByVal field As String) As Double
        Dim tmpVal = reader.GetValue(reader.GetOrdinal(field))
        If IsDBNull(tmpVal) Then
            Return 0.0
        Else
            Return CDbl(tmpVal)
        End If
    End Function

    ''' <summary>
    ''' Returns the default when the cell has no value or its value has no text.
    ''' </summary>
    Private Function GetTextFromCell(ByVal values As IValues, ByVal row As Integer, ByVal col As Integer, ByVal defaultvalue As String) As String
        If values(row, col) Is Nothing Then
            Return defaultvalue
        ElseIf values(row, col).Text Is Nothing Then
            Return defaultvalue
        Else
            Return values(row, col).Text
        End If
    End Function

    ''' <summary>
    ''' Returns the cell's Number when IsNumeric accepts it, and the default otherwise or when the
    ''' cell has no value.
    ''' </summary>
    Private Function GetNumberFromCell(ByVal values As IValues, ByVal row As Integer, ByVal col As Integer, ByVal defaultvalue As Double) As Double
        If values(row, col) Is Nothing Then
            Return defaultvalue
        ElseIf IsNumeric(values(row, col).Number) Then
            Return values(row, col).Number
        Else
            Return defaultvalue
        End If
    End Function

    ''' <summary>
    ''' On sheets that are not user sheets, Delete(False) is called instead of clGuiConnector.Cut.
    ''' On user sheets the cut runs only when the sheet is not protected, is recorded as "Cut", and
    ''' counts as an overhead change.
    ''' </summary>
    Friend Sub Cut()
        If Not IsUserSheet(wbView.ActiveWorksheet) Then
            Delete(False)
        Else
            If Me.IsNotProtectedUserSheet() Then
                clGuiConnector.Cut()
                PasteBuffer = "Cut"
                SetCurrentlyEditingIfUserSheet()
            End If
        End If
    End Sub

    ''' <summary>
    ''' After the normal copy, list sheets get extra handling when the selection starts in column A
    ''' and none of its cells holds a formula. The clipboard is pasted into a scratch workbook, each
    ''' column-A value is prefixed with its source row's outline level, and the result is copied
    ''' again. Example: "Pipes" on a level-2 row becomes "{2}Pipes".
    ''' </summary>
    Friend Sub Copy()
        clGuiConnector.Copy()
        Dim loc As String = wbView.ActiveWorksheet.Cells("IV2").Text
        Select Case loc
            Case "MATERIAL", "WORKFORCE", "TIMEFRAMEM", "TIMEFRAMEW", "LIST BOX"
                If wbView.RangeSelection.Column = 0 AndAlso wbView.RangeSelection.HasFormulaDefined AndAlso Not wbView.RangeSelection.HasFormula Then
                    Dim wbView2 As New SpreadsheetGear.Windows.Forms.WorkbookView
                    wbView2.BackgroundCalculation = False
                    Dim wb2 As IWorkbook = wbView2.ActiveWorkbookSet.Workbooks.Add
                    wbView2.RangeSelection = wb2.ActiveWorksheet.Cells("A1")
                    Dim paste As New MyPasteCommand(wbView2.RangeSelection)
                    Dim result As Boolean = wbView2.ActiveCommandManager.Execute(paste)
                    If result Then
                        For r As Integer = wbView.RangeSelection.Row To wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1
                            Dim lvl As Integer = wbView.ActiveWorksheet.Cells(r, 0).EntireRow.OutlineLevel
                            ' Subtracting the selection's first row maps each source row onto the
                            ' scratch sheet, which starts at A1.
                            Dim c As IRange = wb2.ActiveWorksheet.Cells(r - wbView.RangeSelection.Row, 0)
                            c.Value = "{" & lvl & "}" & c.Text
                        Next
                        Dim copy2 As New MyCopyCommand(wbView2.ActiveWorksheet.UsedRange)
                        wbView2.ActiveCommandManager.Execute(copy2)
                    End If
                    ' The scratch workbook and view are released whether or not the paste into
                    ' them worked.
                    wb2.Close()
                    wbView2.Dispose()
                End If
        End Select
        PasteBuffer = "Copy"
    End Sub

    ''' <summary>
    ''' Returns True only for a single-area range in which every column is a return-field or
    ''' user-defined column, hidden or not.
    ''' </summary>
    Private Function CheckIfReturnfields(ByVal Range As IRange) As Boolean
        If Range.AreaCount > 1 Then Return False
        Dim lastrow As Integer = Estimate.GetLastRow(Range.Worksheet)
        For c As Integer = Range.Column To Range.Column + Range.ColumnCount - 1
            Select Case estimate.GetColumnKind(Range.Worksheet, c)
                Case Estimate.SortOfColumn.Returnfields, Estimate.SortOfColumn.ReturnfieldsHidden, Estimate.SortOfColumn.UserDefined, Estimate.SortOfColumn.UserDefinedHidden
                Case Else
                    Return False
            End Select
        Next
        Return True
    End Function

    ''' <summary>
    ''' User sheets always allow the range. On other sheets, ranges that lie wholly left of a
    ''' boundary column are allowed, and so is a single column at the listed add-column positions;
    ''' anything else must consist only of return or user-defined fields. Example on MATERIAL:
    ''' column 8 alone is allowed, while columns 5–6 go through CheckIfReturnfields.
    ''' </summary>
    Private Function RangeAllowed(ByVal Range As IRange) As Boolean
        If IsUserSheet(Range.Worksheet) Then Return True

        Select Case Range.Worksheet.Range("IV2").MergeArea.Text
            Case "MATERIAL"
                If Range.Column + Range.ColumnCount - 1 < 2 Then
                    Return True
                ElseIf Range.Column = 8 Or Range.Column = 9 Then
                    If Range.ColumnCount = 1 Then Return True ' add col
                End If
                Return CheckIfReturnfields(Range)

            Case "TIMEFRAMEM"
                Return True

            Case "WORKFORCE"
                If Range.Column + Range.ColumnCount - 1 < 6 Then
                    Return True
                ElseIf Range.Column = 15 Or Range.Column = 16 Then
                    If Range.ColumnCount = 1 Then Return True ' add col
                End If
                Return CheckIfReturnfields(Range)

            Case "TIMEFRAMEW"
                Return True
            Case "LIST BOX"
                If Range.Column + Range.ColumnCount - 1 < 2 Then
                    Return True
                End If
                Return CheckIfReturnfields(Range)

            Case "CURRENCIES"
                ' A CURRENCIES range that reaches column D or beyond falls through to False.
                If Range.Column + Range.ColumnCount - 1 < 3 Then
                    Return True
                End If

            Case "CASHDATA"
                Return True
            Case "WBS"
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' The dialog's choices are read before it is disposed and then passed to Paste. A cancelled
    ''' dialog only disposes it.
    ''' </summary>
    Friend Sub PasteSpecial()
        If IsEditableSheet(wbView.ActiveWorksheet) Then
            Dim frmPasteSpecial As New frmPasteSpecial
            If frmPasteSpecial.ShowDialog <> System.Windows.Forms.DialogResult.OK Then
                frmPasteSpecial.Dispose()
            Else
                Dim pastetype As PasteType = frmPasteSpecial.PasteType
                Dim op As PasteOperation = frmPasteSpecial.PasteOperation
                Dim SkipBlanks As Boolean = frmPasteSpecial.SkipBlanks
                Dim transpose As Boolean = frmPasteSpecial.Transpose
                frmPasteSpecial.Dispose()
                Paste(pastetype, op, SkipBlanks, transpose)
            End If
        End If
    End Sub

    ''' <summary>
    ''' While editing, every sheet counts as editable. User, SUMMARY and CASHDATA sheets follow the
    ''' user profile's Editable setting, and all other sheet kinds are editable.
    ''' </summary>
    Friend Function IsEditableSheet(ByVal sheet As IWorksheet) As Boolean
        If CurrentlyEditing Then Return True
        If IsUserSheet(sheet) Then
            Return frmEstimate.clUserProfile.GetSheetProfile(sheet, False).Editable
        Else
            Select Case sheet.Cells("IV2").Text
                Case "SUMMARY"
                    Return frmEstimate.clUserProfile.GetSheetProfile(sheet, False).Editable
                Case "CASHDATA"
                    Return frmEstimate.clUserProfile.GetSheetProfile(sheet, False).Editable
                Case Else
                    Return True
            End Select
        End If

    End Function


End Class
End Namespace
