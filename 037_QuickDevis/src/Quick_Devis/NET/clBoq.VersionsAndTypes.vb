' Fills the all-versions window with one row per progress statement for the BoQ line selected in
' the estimate, and declares helper types for clBoq. ShowAllVersions resolves the selected
' condensed or expanded row to a BoQGuid through the BoQ table, creates the versions form on first
' use and passes it the guid through the form's ShowGuid. ShowVersionsForGuid builds the grid on
' wsheet. On first use it copies the header from the active worksheet. Level 0 values come from
' the live sheets and other levels from VersionWBSInfo. ShowVersionsForGuid and ClearData share
' LastRow: rows 0 and 1 hold the header, and each version row adds one to LastRow.
Imports System.Data.SQLite
Imports LorsaTro.Common
Imports LorsaTro.Data
Imports MelneRia
Imports SpreadsheetGear

Namespace Quick_Devis.NET
    Partial Public Class clBoq
        Implements ISpecialCommands

        Friend Sub ShowAllVersions()
            'Note: This data is shown for elements in the condensed part!
            Dim ClearFromForm As Boolean = False
            Try
                'ensure to have valid data
                Dim elin As Integer = 0
                ' Selections in the condensed-part contexts boqc, lineitemspart and boqside are
                ' treated as invalid for this view.
                Select Case GetContext(False, elin, True, False, Nothing)
                    Case QDAPI.Common.Context.boqc, QDAPI.Common.Context.lineitemspart, QDAPI.Common.Context.boqside
                        ClearFromForm = True
                    Case Else
                        Dim Context2 As QDAPI.Common.Context = GetContext2(Nothing, False, False)
                        ' The check relies on enum order: only contexts whose values lie between
                        ' lineitems and subtotals inclusive are resolved to a BoQ line.
                        If Context2 >= QDAPI.Common.Context.lineitems AndAlso Context2 <= QDAPI.Common.Context.subtotals Then
                            Dim BoQPos As Integer
                            ' On tab 0 the screen position is the sheet row minus one, so row 5
                            ' gives position 4; on the expanded tab column 5 holds a value from
                            ' which 2 is subtracted, so 6 also gives position 4.
                            If wbView.ActiveTabIndex = 0 Then
                                BoQPos = wbView.RangeSelection.Row - 1
                            Else
                                BoQPos = CInt(ExpandedWorksheet.Cells(wbView.RangeSelection.Row, 5).Value - 2)
                            End If
                            ' The lookup is limited to the current progress statement, so the guid
                            ' belongs to the version shown on screen.
                            Dim cmd As New SQLiteCommand("Select BoQGuid From BoQ " _
                                                         & "Where ProgressStatementItBelongs = @ProgressStatement" _
                                                         & " AND BoQPosOnScreen = @BoQPos" _
                                                         , estimate.EstimateConnection)
                            cmd.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
                            cmd.Parameters.AddWithValue("@BoQPos", BoQPos)
                            Dim result As Object = cmd.ExecuteScalar
                            cmd.Dispose()
                            ' ExecuteScalar yields Nothing when no row matches and DBNull when the
                            ' column is null; both count as no line and lead to clearing.
                            If Not result Is Nothing AndAlso Not IsDBNull(result) Then
                                ' The form is created once and kept on frmEstimate, so later calls
                                ' reuse the same window.
                                If frmEstimate.frmAllVersionsWBS Is Nothing Then
                                    frmEstimate.frmAllVersionsWBS = New frmShowAllVersionsWBS(frmEstimate)
                                End If
                                Dim UseTotalRow As Boolean
                                Select Case Context2
                                    ' The Case range also depends on enum order: every context
                                    ' from totals through subtotals is shown with UseTotalRow set.
                                    Case QDAPI.Common.Context.totals To QDAPI.Common.Context.subtotals
                                        UseTotalRow = True
                                        frmEstimate.frmAllVersionsWBS.ShowGuid(result.ToString, UseTotalRow)
                                    Case Else
                                        UseTotalRow = False
                                        frmEstimate.frmAllVersionsWBS.ShowGuid(result.ToString, UseTotalRow)
                                End Select
                            Else
                                ClearFromForm = True
                            End If
                        Else
                            ClearFromForm = True
                        End If
                End Select
                ' A warning is shown only when there is no versions form yet that could be emptied
                ' instead.
                If ClearFromForm AndAlso frmEstimate.frmAllVersionsWBS Is Nothing Then
                    MdlCommonQDV.MsgBox(My.Resources.Resources.SelectedLineWrong, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                End If
                If ClearFromForm AndAlso Not frmEstimate.frmAllVersionsWBS Is Nothing Then
                    frmEstimate.frmAllVersionsWBS.ClearData()
                End If
            Catch ex As Exception
                ' Any exception is reported through MyError instead of being passed to the caller.
                MyError(ex, True)
            End Try
        End Sub

        Friend Sub ShowVersionsForGuid(ByVal Guid As String, ByVal UseTotalRow As Boolean)
            ' BeginUpdate suspends redrawing while rows are rebuilt; the matching EndUpdate sits
            ' in Finally so the view is released even when filling fails.
            wbviewAll.BeginUpdate()

            'Use this code for the worksheet only.
            wbviewAll.ActiveWorksheet.Unprotect("")

            Try
                ' Earlier version rows are removed first, so the grid only ever shows the versions
                ' of one guid.
                ClearData()
                ' A used range of a single row means the header has not been built yet, so it is
                ' copied only once per sheet.
                If wsheet.UsedRange.RowCount = 1 Then
                    'Header has to be copied in if called the first time
                    If wbView.ActiveTabIndex = 0 Then
                        ' Condensed columns 0 to 27 shift one to the right, so condensed column 0
                        ' becomes report column 1 and column 0 stays free for the
                        ' progress-statement label; formats come from condensed row 2.
                        For i As Integer = 0 To 27
                            wsheet.Cells(0, i + 1).EntireColumn.ColumnWidth = CondensedWorksheet.Cells(0, i).EntireColumn.ColumnWidth
                            wsheet.Cells(0, i + 1).EntireColumn.NumberFormat = CondensedWorksheet.Cells(2, i).NumberFormat
                            wsheet.Cells(0, i + 1).EntireColumn.HorizontalAlignment = CondensedWorksheet.Cells(2, i).HorizontalAlignment
                            wsheet.Cells(0, i + 1).EntireColumn.Interior.Color = CondensedWorksheet.Cells(2, i).Interior.Color
                        Next
                        ' The two condensed header rows 0 and 1 become rows 0 and 1 of the report,
                        ' starting at column 1.
                        CondensedWorksheet.Cells(0, 0, 1, 27).Copy(wsheet.Cells(0, 1))
                    Else
                        ' Expanded columns map to report column i - 25, so column 26 becomes 1 and
                        ' column 30 becomes 5; formats come from expanded row 13.
                        For i As Integer = 26 To MaxCol
                            wsheet.Cells(0, i - 25).EntireColumn.ColumnWidth = ExpandedWorksheet.Cells(0, i).EntireColumn.ColumnWidth
                            wsheet.Cells(0, i - 25).EntireColumn.NumberFormat = ExpandedWorksheet.Cells(13, i).NumberFormat
                            wsheet.Cells(0, i - 25).EntireColumn.HorizontalAlignment = ExpandedWorksheet.Cells(13, i).HorizontalAlignment
                            wsheet.Cells(0, i - 25).EntireColumn.Interior.Color = ExpandedWorksheet.Cells(13, i).Interior.Color
                            ' Description columns, including each language variant, are forced to
                            ' left alignment regardless of the source format.
                            If (ColumnDesc = i) OrElse (ColumnDescLanguages.ContainsKey(i)) Then
                                wsheet.Cells(0, i - 25).EntireColumn.HorizontalAlignment = HAlign.Left
                            End If
                        Next
                        ' Expanded header rows 10 and 11 become report rows 0 and 1.
                        ExpandedWorksheet.Cells(10, 26, 11, MaxCol).Copy(wsheet.Cells(0, 1))
                    End If
                    ' The label column takes the colour of column 1 and gets double black borders
                    ' and centred text to separate it from the data.
                    wsheet.Cells(0, 0).EntireColumn.Interior.Color = wsheet.Cells(0, 1).Interior.Color
                    wsheet.Cells(0, 0).EntireColumn.Borders.Color = Colors.Black
                    wsheet.Cells(0, 0).EntireColumn.Borders.LineStyle = LineStyle.Double
                    wsheet.Cells(0, 0).EntireColumn.HorizontalAlignment = HAlign.Center
                End If
                ' Each progress level is queried separately, and a level gets a row only when the
                ' guid has a BoQ record for that level.
                For Each ProgressLevel As Integer In Progresslevels.Keys
                    'Get BoQPos
                    Dim cmd As New SQLiteCommand("Select BoQPosOnScreen From BoQ " _
                                                 & "Where ProgressStatementItBelongs = @ProgressLevel" _
                                                 & " And BoQGuid = @Guid", estimate.EstimateConnection)
                    cmd.Parameters.AddWithValue("@ProgressLevel", ProgressLevel)
                    cmd.Parameters.AddWithValue("@Guid", Guid)
                    Dim result As Object = cmd.ExecuteScalar
                    ' @ColDef is added after the first ExecuteScalar, so the BoQPosOnScreen query
                    ' runs without it; the same command then keeps @ProgressLevel and @Guid and
                    ' only changes @ColDef for each VersionWBSInfo lookup.
                    Dim ColDefParam As SQLiteParameter = cmd.Parameters.Add("@ColDef", DbType.String)
                    If Not result Is Nothing AndAlso Not IsDBNull(result) Then
                        ' LastRow advances only for levels that exist; with the header in rows 0
                        ' and 1 the first version lands in row 2.
                        LastRow += 1
                        wsheet.Cells(LastRow, 0).Value = Progresslevels.Item(ProgressLevel)
                        ' Adding 1 to the screen position gives the condensed sheet row, so
                        ' position 4 reads row 5, the inverse of the row - 1 in ShowAllVersions.
                        Dim CondensedBoQpos As Integer = CInt(result) + 1

                        If wbView.ActiveTabIndex = 0 Then
                            ' Level 0 is copied from the live condensed sheet, while every other
                            ' level reads its stored values from VersionWBSInfo.
                            If ProgressLevel = 0 Then
                                For scrnCols As Integer = 0 To 16
                                    ' Hidden condensed columns are skipped, which leaves their
                                    ' report cells empty.
                                    If Not CondensedWorksheet.Cells(0, scrnCols).EntireColumn.Hidden Then
                                        ' Column 0 takes the displayed text with leading spaces
                                        ' trimmed; the other columns take the raw cell value.
                                        If scrnCols = 0 Then
                                            wsheet.Cells(LastRow, scrnCols + 1).Value = CondensedWorksheet.Cells(CondensedBoQpos, scrnCols).Text.TrimStart
                                        Else
                                            wsheet.Cells(LastRow, scrnCols + 1).Value = CondensedWorksheet.Cells(CondensedBoQpos, scrnCols).Value
                                        End If
                                    End If
                                Next
                            Else
                                For scrnCols As Integer = 0 To 16
                                    If Not CondensedWorksheet.Cells(0, scrnCols).EntireColumn.Hidden Then
                                        ' In the condensed view the column definer is the column
                                        ' index as text, so column 3 is looked up as "3".
                                        Dim ColDef As String = scrnCols.ToString
                                        cmd.CommandText = "Select WBSValue From VersionWBSInfo " _
                                                        & "Where ProgressStatement = @ProgressLevel AND " _
                                                        & "Guid = @Guid AND ColumnDefiner = @ColDef"
                                        ColDefParam.Value = ColDef
                                        result = cmd.ExecuteScalar
                                        ' When no stored value exists for a column, the report
                                        ' cell is left blank.
                                        If Not result Is Nothing AndAlso Not IsDBNull(result) Then
                                            wsheet.Cells(LastRow, scrnCols + 1).Value = result
                                        End If
                                    End If
                                Next
                            End If
                        Else
                            If ProgressLevel = 0 Then
                                ' Condensed columns 226 and 228 hold values that, minus one, are
                                ' used as row indices in ExpandedWorksheet, so a value of 15 reads
                                ' row 14.
                                Dim Item As Integer = CInt(CondensedWorksheet.Cells(CondensedBoQpos, 226).Value - 1)
                                Dim ItemCondensed As Integer = CInt(CondensedWorksheet.Cells(CondensedBoQpos, 228).Value - 1)
                                ' A result of -1, which comes from a 0 in column 228, falls back
                                ' to the item row.
                                If ItemCondensed = -1 Then ItemCondensed = Item
                                For scrnCols As Integer = 26 To MaxCol
                                    If Not ExpandedWorksheet.Cells(0, scrnCols).EntireColumn.Hidden Then
                                        Dim colDef As String = estimate.GetFieldMnemonic(ExpandedWorksheet.Cells(7, scrnCols).Text)
                                        ' Item number and description columns are read from the
                                        ' Item row; all other columns come from the ItemCondensed
                                        ' row.
                                        If (scrnCols = ColumnItem) OrElse (scrnCols = ColumnDesc) OrElse (ColumnDescLanguages.ContainsKey(scrnCols)) Then
                                            wsheet.Cells(LastRow, scrnCols - 25).Value = ExpandedWorksheet.Cells(Item, scrnCols).Value
                                        Else
                                            wsheet.Cells(LastRow, scrnCols - 25).Value = ExpandedWorksheet.Cells(ItemCondensed, scrnCols).Value
                                        End If
                                    End If
                                Next
                            Else
                                For scrnCols As Integer = 26 To MaxCol
                                    If Not ExpandedWorksheet.Cells(0, scrnCols).EntireColumn.Hidden Then
                                        ' In the expanded view the column definer is computed by
                                        ' estimate.GetColumndefiner for that single column.
                                        Dim ColDef As String = estimate.GetColumndefiner(ExpandedWorksheet, {scrnCols})
                                        cmd.CommandText = "Select WBSValue From VersionWBSInfo " _
                                                        & "Where ProgressStatement = @ProgressLevel AND " _
                                                        & "Guid = @Guid AND ColumnDefiner = @ColDef"
                                        ColDefParam.Value = ColDef
                                        result = cmd.ExecuteScalar
                                        If Not result Is Nothing AndAlso Not IsDBNull(result) Then
                                            wsheet.Cells(LastRow, scrnCols - 25).Value = result
                                        End If
                                    End If
                                Next
                            End If
                        End If

                    End If
                    ' The command is disposed on every pass, and a new one is created for the next
                    ' level.
                    cmd.Dispose()
                Next
                If wbView.ActiveTabIndex = 0 Then
                    ' DisplayReference limits the visible area to the header plus version rows:
                    ' columns 0 to 28 for the condensed view, or 0 to MaxCol - 25 for the expanded
                    ' one.
                    wbviewAll.DisplayReference = wsheet.Cells(0, 0, LastRow, 28).Address
                Else
                    wbviewAll.DisplayReference = wsheet.Cells(0, 0, LastRow, MaxCol - 25).Address
                End If
                ' All cells are locked, so the grid becomes read-only once protection is restored
                ' in Finally.
                wsheet.Cells.Locked = True
                wsheet.Cells(0, 0).EntireColumn.AutoFit()
                wsheet.WindowInfo.DisplayHeadings = False
                wbviewAll.ActiveWorkbook.WindowInfo.DisplayWorkbookTabs = False
            Catch ex As Exception
                MyError(ex, True)
            Finally
                'Use this code for the worksheet only.
                wbviewAll.ActiveWorksheet.Protect("")

                wbviewAll.EndUpdate()
            End Try
        End Sub

        Friend Sub ClearData()
            ' Rows 0 and 1 hold the header, so a LastRow below 2 means there are no version rows
            ' to delete.
            If LastRow < 2 Then Exit Sub
            'We use here the ProtectContents property because this is changed also in the normal item tree
            Dim bProt As Boolean = wsheet.ProtectContents
            Try
                wsheet.Unprotect("")
                ' Whole rows 2 through LastRow are deleted, and LastRow returns to 1 so the next
                ' version is written to row 2.
                wsheet.Range(2, 0, LastRow, 0).EntireRow.Delete()
                LastRow = 1
            Finally
                ' Protection is restored only if the sheet was protected before, and Finally
                ' ensures this even when the delete throws.
                If bProt Then wsheet.Protect("")
            End Try
        End Sub

        ''' <summary>
        ''' Drops the references to the versions view, its sheet and the progress-level map; they
        ''' must be assigned again before ShowVersionsForGuid runs, because it dereferences all
        ''' three.
        ''' </summary>
        Friend Sub ClearAllVersionResources()
            wbviewAll = Nothing
            wsheet = Nothing
            Progresslevels = Nothing
        End Sub

        ''' <summary>
        ''' Groups integer row markers: first and last rows of an area in both the condensed and
        ''' expanded sheets, plus single rows for the last normal line, total header, free area and
        ''' option header.
        ''' </summary>
        Private Structure RowInfo
            Public FirstRowInCondensed As Integer
            Public LastRowInCondensed As Integer
            Public FirstRowInExpanded As Integer
            Public LastRowInExpanded As Integer
            Public LastNormalRow As Integer
            Public TotalHeaderRow As Integer
            Public FreeArea As Integer
            Public OptionHeaderRow As Integer
        End Structure

        Private Enum TypeOfCols
            SellingPriceColumns
            SystemColoredBackground
            SystemColoredForeground
        End Enum

        ''' <summary>
        ''' Links a column in a report to a column in an expanded workbook for one progress
        ''' statement.
        ''' </summary>
        Private Structure ExpandedRefInfo
            Public ColInReport As Integer
            Public ProgressStatement As Integer
            Public ExpandedWorkbook As IWorkbook
            Public ColInExpanded As Integer
        End Structure


        Private Enum ClassState
            Idle
            Busy
            Init
        End Enum

        ''' <summary>
        ''' Values are set explicitly from 1 to 7, so a value of 0 matches no member.
        ''' </summary>
        Private Enum TypeOfRange
            CellInBoQ = 1
            CellInSpacingRow = 2
            MultipleCells = 3
            SingleCell = 4
            UnprotectedCellsOnly = 5
            Columns = 6
            Sheet = 7
        End Enum

        ''' <summary>
        ''' Pairs a row with a byte memo, an owner string and a merge id.
        ''' </summary>
        Private Structure PushOnBoQ
            Public Row As Integer
            Public DataMemo() As Byte
            Public Owner As String
            Public MergeId As String
        End Structure

        ''' <summary>
        ''' Extends PositionInfo with undo and redo text, plus a second PositionInfo kept in
        ''' PosInfoMinutes.
        ''' </summary>
        Private Class EditInfo
            Inherits clUndoBase2.PositionInfo
            Public Undodata As String
            Public Redodata As String
            Public PosInfoMinutes As clUndoBase2.PositionInfo
        End Class

        Private Class MultiEditInfo
            Inherits clUndoBase2.PositionInfo

            ''' <summary>
            ''' ChangedFields is created with each instance, so a new MultiEditInfo never has it as
            ''' Nothing; each integer key maps to one old/new text pair.
            ''' </summary>
            Public ChangedFields As Dictionary(Of Integer, OldNewData) = New Dictionary(Of Integer, OldNewData)
            ''' <summary>
            ''' zeigt, in welcher Zeile es im Expanded-Bereich passiert ist. So wird deutlicher, welches Feld geändert wird.
            ''' </summary>
            Public RowInExpanded As Integer

            Public Class OldNewData
                Public OldData As String
                Public NewData As String
            End Class
        End Class

        ''' <summary>
        ''' Holds the search text together with its match, whole-word, text-search and by-columns
        ''' options.
        ''' </summary>
        Friend Structure SearchData
            Public text As String
            Public OptionMatch As Boolean
            Public OptionWholeWord As Boolean
            Public TextSearch As Boolean
            Public ByColumns As Boolean
        End Structure

        ''' <summary>
        ''' normal starts at 1, so cut is 2 and delete is 3, and no member equals 0.
        ''' </summary>
        Friend Enum CopyType
            normal = 1
            cut
            [delete]
        End Enum

        ''' <summary>
        ''' Without explicit values AllRows is 0, OnlyFirstRow 1 and OtherRows 2.
        ''' </summary>
        Friend Enum ApplyTo
            AllRows
            OnlyFirstRow
            OtherRows
        End Enum
        Friend Enum FontSelections
            All
            Selection
        End Enum
        Friend Enum FontTypes
            Description
            Basic
            Totals
            Levels
        End Enum

    End Class
End Namespace
