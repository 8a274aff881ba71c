' Handles pasting into and deleting from the BoQ workbook view, plus three small helpers for
' selling prices, value recalculation and WBS columns. pasteObject checks the selection and reads
' the incoming data into a ClipBoardData block. It then picks one of three paths: a data-table
' path, an article-edition path, or the BoQ-page path, which writes through a scratch worksheet
' and then updates the task memo and tree. Delete runs its own lock and context checks, then turns
' the selection into a data object with Copy(CopyType.delete) and passes it to pasteObject with
' FromClipBoard False, so deletion reuses the paste path. Every write path shares wbView's
' selection, clUndo transactions and the protection state of ExpandedWorksheet, which is lifted
' only around the writes that need it.
Imports Qdv.BoQCellHistoryMgt
Imports SpreadsheetGear
Imports Elegant.Ui
Imports Ixdaza.CommonApi.BlobManagement
Imports System.Math
Imports System.ComponentModel
Imports Ixdaza.CommonApi
Imports System.Messaging
Imports System.Windows.Forms
Imports Qdv.Common
Imports Qdv.QueryAnalyzer
Imports Qdv.Common.QueriesCommonApi
Imports Qdv.Common.Risks
Imports Qdv.ThreadMgt.ThreadMgr
Imports Qdv.Telemetry.TimePerformance
Imports Qdv.CommandContext
Imports Qdv.ImageManagement
Imports Qdv.Indices
Imports Qdv.DbInit

Namespace Quick_Devis.NET
Partial Public Class clBoq
    Implements ISpecialCommands

    ' BoQ zones on expanded page


    Private Sub pasteObject(ByVal iData As System.Windows.Forms.IDataObject, ByVal UndoText As String,
                            ByVal pasteType As SpreadsheetGear.PasteType,
                            ByVal pasteOperation As SpreadsheetGear.PasteOperation,
                            ByVal skipBlanks As Boolean, ByVal transpose As Boolean, ByVal FromClipBoard As Boolean)
        ' Any exception not caught by an inner handler is reported through MyError; in that case
        ' no undo transaction is committed or rolled back at this level.
        Try
            ' The selection is clamped to a valid range first, so every later check and range
            ' calculation uses the adjusted selection rather than what the user dragged.
            wbView.RangeSelection = GetValidRange(ValidRangeType.All, Nothing)
            Dim Context As QDAPI.Common.Context
            ' Context decides the data-table path, while fileContext from GetContext2 decides the
            ' article-edition path; the data-table test runs first and wins if both match.
            Context = GetContext(False, 0, True, False, Nothing)
            Dim fileContext As QDAPI.Common.Context = GetContext2(Nothing, False, False)

            Dim RangeToBePasted As SpreadsheetGear.IRange = Nothing

            'get information teh clipboard

            'Check for monoselection
            If wbView.RangeSelection.AreaCount <> 1 Then
                ' A selection with several areas is rejected before any data is read.
                MsgBox(My.Resources.Resources.BoQ_Msg_CopyNotInMultipleAreas, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                Exit Sub
            End If

            ' True when the active cell's number format contains "dd", "yy" or "mm"; for example
            ' "dd/mm/yyyy" gives True and "0.00" gives False. The flag is forwarded to
            ' EvaluateClipBoardText.
            Dim dateNotBeingCopied = wbView.ActiveCell.NumberFormat.Contains("dd") OrElse (wbView.ActiveCell.NumberFormat.Contains("yy") OrElse wbView.ActiveCell.NumberFormat.Contains("mm"))
            Dim Data As LorsaTro.Common.ClipBoardData
            If FromClipBoard Then
                ' For a Comment2 destination column, the fourth argument is always True and the
                ' date flag is always False, whatever the paste type.
                Dim contextDestination = GetContextOfCol(wbView.ActiveCell.Column, False)
                If contextDestination = QDAPI.Common.Context.Comment2 Then
                    Data = MelneRia.MyWbkViewUtility.EvaluateClipBoardText(Nothing, wbView.ActiveCell.Row, wbView.ActiveCell.Column, True, False)
                Else
                    ' Paste types that carry formulas pass False as the fourth argument;
                    ' value-only and format-only types pass True.
                    Select Case pasteType
                        Case SpreadsheetGear.PasteType.All, SpreadsheetGear.PasteType.AllExceptBorders, SpreadsheetGear.PasteType.Formulas, SpreadsheetGear.PasteType.FormulasAndNumberFormats
                            Data = MelneRia.MyWbkViewUtility.EvaluateClipBoardText(Nothing, wbView.ActiveCell.Row, wbView.ActiveCell.Column, False, dateNotBeingCopied)
                        Case Else
                            Data = MelneRia.MyWbkViewUtility.EvaluateClipBoardText(Nothing, wbView.ActiveCell.Row, wbView.ActiveCell.Column, True, dateNotBeingCopied)
                    End Select
                End If
            Else
                ' When not reading the clipboard, as when Delete calls this method, the supplied
                ' data object is evaluated with row and column 0 as the anchor.
                Data = MelneRia.MyWbkViewUtility.EvaluateClipBoardText(iData, 0, 0, False, dateNotBeingCopied)
            End If

            ' The target block is the larger of the selection and the incoming data in each
            ' direction, anchored at the selection's top-left cell. Example: a 1x1 selection at
            ' row 10, column 5 with 3x2 data gives rows 10 to 12, columns 5 to 6.
            Dim extentionRows = Math.Max(wbView.RangeSelection.RowCount, Data.NbRows)
            Dim extentionColumns = Math.Max(wbView.RangeSelection.ColumnCount, Data.NbCols)
            RangeToBePasted = wbView.ActiveWorksheet.Cells(wbView.RangeSelection.Row, wbView.RangeSelection.Column, (wbView.RangeSelection.Row + extentionRows - 1), wbView.RangeSelection.Column + extentionColumns - 1)    'fault 6/09/2017
            ' Data-table path: the paste goes through commandLauncher inside its own undo
            ' transaction, and none of the BoQ checks below apply.
            If Context = QDAPI.Common.Context.DataTable Then
                ' Nothing is pasted and no transaction is opened when the free-area profile is
                ' read-only.
                If Not GetFreeAreaProfile().Editable Then Exit Sub
                If Not wbView.RangeSelection Is Nothing Then
                    clUndo.BeginTransaction(My.Resources.Resources.General_Paste, GetPositionInfo(), False)

                    Try
                        ' The sheet is unprotected only when editing is enabled, and the Finally
                        ' block re-protects under the same condition, so protection is restored
                        ' even if the paste throws.
                        If Me.frmEstimate.EditEnabled Then ExpandedWorksheet.Unprotect("")
                        ' The transaction commits only when both the paste special and the unmerge
                        ' report success; a False from either one rolls back the whole paste.
                        If commandLauncher.ExcelPasteSpecial(wbView.RangeSelection, pasteType, pasteOperation, skipBlanks, transpose) Then
                            If commandLauncher.ExcelUnMerge(wbView.RangeSelection) Then
                                clUndo.CommitTransaction(Nothing)
                            Else
                                clUndo.RollBackTransaction()
                            End If
                        Else
                            clUndo.RollBackTransaction()
                        End If
                    Catch ex As Exception
                        clUndo.RollBackTransaction()
                        MyError(ex, True)
                    Finally
                        If Me.frmEstimate.EditEnabled Then ExpandedWorksheet.Protect("")
                    End Try
                End If
                Exit Sub
            ElseIf fileContext = QDAPI.Common.Context.ArticleEdition Then
                If Not wbView.RangeSelection Is Nothing Then
                    clUndo.BeginTransaction(My.Resources.Resources.General_Paste, GetPositionInfo(), False)

                    Try
                        If Me.frmEstimate.EditEnabled Then ExpandedWorksheet.Unprotect("")
                        If commandLauncher.ExcelPasteSpecial(wbView.RangeSelection, pasteType, pasteOperation, skipBlanks, transpose) Then

                            clUndo.CommitTransaction(Nothing)
                        Else
                            clUndo.RollBackTransaction()
                        End If
                    Catch ex As Exception
                        clUndo.RollBackTransaction()
                        MyError(ex, True)
                    Finally
                        If Me.frmEstimate.EditEnabled Then ExpandedWorksheet.Protect("")
                    End Try
                End If
                ' Runs after the article-edition paste to bring the condensed header back in line
                ' with the expanded sheet.
                ConformCondensedHeaderToExpandedHeader()
                Exit Sub
            End If

            'if the range is locked we reject
            If (Not RangeToBePasted.LockedDefined Or RangeToBePasted.Locked) Then
                ' Also reached when lock state is mixed across the range, because LockedDefined is
                ' then False, so a partly locked target is refused as well.
                MsgBox(My.Resources.Resources.BoQ_Msg_CopyNotOnLockedCells, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                Exit Sub
            End If

            ' Pasteable areas take multi-cell data; everything else falls to the single-cell
            ' branch at the end.
            If IsPasteAbleArea(RangeToBePasted) = True Then
                ' BoQ Page
                If Data.NbRows < 1 OrElse Data.NbCols < 1 Then Exit Sub
                ' A fresh scratch workbook is used as a staging sheet, so the values can be pasted
                ' with SpreadsheetGear's own Copy.
                Dim ws As SpreadsheetGear.IWorksheet = SpreadsheetGear.Factory.GetWorkbook.Sheets(0)
                For i As Integer = 0 To Data.NbRows - 1
                    For j As Integer = 0 To Data.NbCols - 1
                        ' The apostrophe prefix stores each value as text, so pasted strings are
                        ' not re-parsed as numbers, dates or formulas.
                        ws.Cells(i, j).Value = "'" & Data.Values(i, j)
                    Next j
                Next i
                ' A full paste is downgraded to AllExceptBorders, which keeps the destination's
                ' borders.
                If pasteType = SpreadsheetGear.PasteType.All Then pasteType = SpreadsheetGear.PasteType.AllExceptBorders
                ' Only values are copied into the target here; formats come only from the
                ' BoQ-format block below.
                ws.Cells(0, 0, Data.NbRows - 1, Data.NbCols - 1).Copy(RangeToBePasted, SpreadsheetGear.PasteType.Values, SpreadsheetGear.PasteOperation.None, False, False)
                ' Rich formatting is applied only when the data carries the custom "BoQFormat"
                ' format and the target is a single column that is either the main description
                ' column or one of the language description columns.
                If iData.GetDataPresent("BoQFormat") AndAlso RangeToBePasted.ColumnCount = 1 AndAlso (RangeToBePasted.Column = ColumnDesc OrElse ColumnDescLanguages.ContainsKey(RangeToBePasted.Column)) Then
                    ' The clClipBoardFmt payload string is converted to bytes and then rebuilt
                    ' into a task image whose buffer holds one entry per pasted row.
                    Dim bytes() As Byte = QDAPI.BlobManager.StrToByteArray(CType(iData.GetData("BoQFormat"), clClipBoardFmt).Value)
                    'convert tgeb clipboardformat into byte()
                    Dim BoQTaskImage = QDAPI.BlobManager.GetBoqTaskImage(bytes)
                    ' A new scratch sheet receives the formatted descriptions, one buffer entry
                    ' per row in column 0.
                    ws = SpreadsheetGear.Factory.GetWorkbook.Sheets(0)
                    For i As Integer = 0 To UBound(BoQTaskImage.BoQTaskBuffer)
                        ' Each description is resolved to one exact string from its multi-language
                        ' value and again prefixed with an apostrophe to keep it as text.
                        ws.Cells(i, 0).Value = "'" & QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(BoQTaskImage.BoQTaskBuffer(i).Description, "")
                        ws.Cells(i, 0).Font.Bold = BoQTaskImage.BoQTaskBuffer(i).FontBold
                        ws.Cells(i, 0).Font.Italic = BoQTaskImage.BoQTaskBuffer(i).FontItalic
                        ws.Cells(i, 0).Font.Strikethrough = BoQTaskImage.BoQTaskBuffer(i).FontStrikeThrough
                        ws.Cells(i, 0).Font.Underline = CType(IIf(BoQTaskImage.BoQTaskBuffer(i).FontUnderlined, SpreadsheetGear.UnderlineStyle.Single, SpreadsheetGear.UnderlineStyle.None), SpreadsheetGear.UnderlineStyle)
                        ws.Cells(i, 0).Font.Name = BoQTaskImage.BoQTaskBuffer(i).FontName
                        ws.Cells(i, 0).Font.Size = BoQTaskImage.BoQTaskBuffer(i).FontSize
                        ws.Cells(i, 0).HorizontalAlignment = BoQTaskImage.BoQTaskBuffer(i).Halign
                        ws.Cells(i, 0).Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(BoQTaskImage.BoQTaskBuffer(i).ForeColor)
                        ws.Cells(i, 0).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(BoQTaskImage.BoQTaskBuffer(i).BackColor)
                        ws.Cells(i, 0).WrapText = BoQTaskImage.BoQTaskBuffer(i).WrapText
                        ws.Cells(i, 0).Orientation = BoQTaskImage.BoQTaskBuffer(i).Orientation
                        ' Left and right borders are cleared on each staged cell, so column
                        ' separators are not pasted over the target.
                        ws.Cells(i, 0).Borders(BordersIndex.EdgeLeft).LineStyle = LineStyle.None
                        ws.Cells(i, 0).Borders(BordersIndex.EdgeRight).LineStyle = LineStyle.None
                    Next
                    'copy/paste format of the descriptions cell from excel cell range to the paste zone
                    If pasteType = SpreadsheetGear.PasteType.All Then pasteType = SpreadsheetGear.PasteType.AllExceptBorders
                    ' The staged cells, formatting included, are pasted over the current selection
                    ' using the possibly downgraded paste type.
                    ws.Cells(0, 0, UBound(BoQTaskImage.BoQTaskBuffer), 0).Copy(wbView.RangeSelection, pasteType, SpreadsheetGear.PasteOperation.None, False, False)
                    ' For paste types that carry formatting, the same formats are copied onto the
                    ' main description column, column 0 and every language column across the
                    ' selected rows.
                    If pasteType = SpreadsheetGear.PasteType.All OrElse pasteType = SpreadsheetGear.PasteType.AllExceptBorders OrElse pasteType = SpreadsheetGear.PasteType.Formats Then
                        Dim descRange = ExpandedWorksheet.Cells(wbView.RangeSelection.Row, ColumnDesc, wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1, ColumnDesc)
                        'get all the columns with languages besides the default
                        Dim descLanguagesRanges = ExpandedWorksheet.Cells(wbView.RangeSelection.Row, 0, wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1, 0)
                        ws.Cells(0, 0, UBound(BoQTaskImage.BoQTaskBuffer), 0).Copy(descRange, SpreadsheetGear.PasteType.Formats, SpreadsheetGear.PasteOperation.None, False, False)
                        ' Column 0 needs the sheet unprotected, so protection is lifted only
                        ' around that copy.
                        ExpandedWorksheet.Unprotect("")
                        ws.Cells(0, 0, UBound(BoQTaskImage.BoQTaskBuffer), 0).Copy(descLanguagesRanges, SpreadsheetGear.PasteType.Formats, SpreadsheetGear.PasteOperation.None, False, False)
                        ExpandedWorksheet.Protect("")
                        For Each languageKey In ColumnDescLanguages.Keys
                            descRange = ExpandedWorksheet.Cells(wbView.RangeSelection.Row, languageKey, wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1, languageKey)
                            ws.Cells(0, 0, UBound(BoQTaskImage.BoQTaskBuffer), 0).Copy(descRange, SpreadsheetGear.PasteType.Formats, SpreadsheetGear.PasteOperation.None, False, False)
                        Next
                        'in case of images changes in lines coloured White, pasted not in the BOQ zone but in the image column, we have to update the background color of the description column
                        For row = wbView.RangeSelection.Row To wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1
                            If ExpandedWorksheet.Cells(row, wbView.RangeSelection.Column).Interior.Color.ToArgb() = System.Drawing.Color.White.ToArgb() Then
                                ExpandedWorksheet.Cells(row, ColumnDesc).Interior.Color = ExpandedWorksheet.Cells(12, ColumnDesc).Interior.Color
                                ExpandedWorksheet.Unprotect("")
                                ExpandedWorksheet.Cells(row, 0).Interior.Color = ExpandedWorksheet.Cells(12, 0).Interior.Color
                                ExpandedWorksheet.Protect("")
                                'set the same background color to the languages columns
                                For Each languageKey In ColumnDescLanguages.Keys
                                    ExpandedWorksheet.Cells(row, languageKey).Interior.Color = ExpandedWorksheet.Cells(12, languageKey).Interior.Color
                                Next
                            End If

                        Next

                    End If
                End If

                ' Row heights for the pasted rows are recomputed with the sheet unprotected,
                ' starting from the active cell's row.
                ExpandedWorksheet.Unprotect("")
                SetRowHeight(wbView.ActiveCell.Row, wbView.ActiveCell.Row + RangeToBePasted.RowCount - 1)
                ExpandedWorksheet.Protect("")

                Try
                    Dim node As String = ""
                    Dim row As Integer
                    ' The task memo and tree are updated only when the estimate form reports
                    ' location "B"; elsewhere the method stops after the sheet paste.
                    If Not frmEstimate.WhereAmI(False, False) = "B" Then
                        Exit Sub
                    Else
                        clUndo.BeginTransaction(UndoText, GetPositionInfo(), False)
                        ' Row 0 holds the descriptor, so no task update is made there and the
                        ' just-opened transaction is rolled back.
                        If RangeToBePasted.Row > 0 Then
                            ' Fills node and row by reference for the first pasted row.
                            GetInfoOfDetailedRow(RangeToBePasted.Row, node, row, 0)
                        Else
                            'descriptor
                            clUndo.RollBackTransaction()
                            Exit Sub
                        End If

                        ' Only a node key of exactly 24 characters leads to a task write; any
                        ' other length just commits the empty transaction.
                        If Len(node) = 24 Then
                            Dim TaskInfo As New QDAPI.Estimate.TaskInfo
                            Dim mask As New QDAPI.Estimate.TaskMask
                            ' The mask is cleared and then only DataMemo and Description are
                            ' enabled, so WriteTaskInfo touches just those two fields.
                            mask.ReturnNone()
                            mask.DataMemo = True
                            mask.Description = True
                            TaskInfo.TaskMaskObject = mask
                            TaskInfo.UseTaskMask = True

                            TaskInfo.DataMemo = GetBytes2Write2BoqMemo(row, 0, wbView.ActiveCell.Column, "", "", TaskInfo.Description)
                            ' Written through clUndo, so the memo change belongs to the same undo
                            ' step as the paste.
                            clUndo.WriteTaskInfo(TaskInfo, node, False, False, False)
                            Dim _Col As Integer = GetColWithDescriptionForTree(True)
                            Dim TaskCode As String = ""
                            ' The tree label is rebuilt from the item cell's text and the
                            ' description column, so the tree shows the pasted description.
                            Dim TaskIdUser As String = ExpandedWorksheet.Cells(row, ColumnItem).Text
                            Dim strDesc As String = ""
                            GetDescriptionForTree(False, row, _Col, TaskIdUser, TaskCode, strDesc)
                            frmEstimate.WriteTextToTree(node, TaskCode, strDesc)
                        End If

                        ' Reached only if nothing above threw; an exception rolls back instead and
                        ' is reported.
                        clUndo.CommitTransaction(Nothing)

                    End If
                Catch ex As Exception
                    clUndo.RollBackTransaction()
                    MyError(ex, True)
                End Try
            Else
                'mono selection, i.e. one cell!
                If RangeToBePasted.CellCount > 1 Then
                    ' Outside pasteable areas only a single target cell is allowed, even if the
                    ' incoming data is larger.
                    MsgBox(My.Resources.Resources.CurrentSelectionNotAllowed, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                    Exit Sub
                End If

                ' The incoming data must also be exactly one row by one column.
                If Data.NbRows <> 1 Or Data.NbCols <> 1 Or
                  wbView.RangeSelection.AreaCount > 1 Or wbView.RangeSelection.CellCount > 1 Then
                    MsgBox(My.Resources.Resources.BoQ_Msg_CopyNotInMultipleCells, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                    Exit Sub
                End If

                If wbView.RangeSelection.Locked Then
                    MsgBox(My.Resources.Resources.BoQ_Msg_CopyNotOnLockedCells, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                    Exit Sub
                End If

                ' take the first element buffer (it can be only one!)
                Dim Value As String = Data.Values(0, 0).TrimEnd()

                ' Trailing spaces are already trimmed; leading spaces are kept only for
                ' description and language columns. Example: "  abc  " becomes "  abc" in a
                ' description column and "abc" anywhere else.
                If Not wbView.ActiveCell.Column = ColumnDesc And Not ColumnDescLanguages.ContainsKey(wbView.ActiveCell.Column) Then Value = Value.Trim()  'carefull in case of description pasting with trailing spaces

                '//////////////////////////////
                ' Write value into the pasted cell.
                '//////////////////////////////

                ' Set the new cell.formula content only if we are a modification (else the formula is still correct)
                If Not GetColumnProfile(Nothing).Editable Then Exit Sub

                ' If value is empty (already deleted from the textbox) this means we delete.
                Dim Handled As Boolean = False
                ' EndEditBOQ gets the first chance to apply the value, like a normal cell edit;
                ' only when it leaves Handled False is the raw text written as the cell formula.
                EndEditBOQ(wbView.ActiveCell.Row, wbView.ActiveCell.Column, Value, Handled, False, UndoText, Nothing, False, False)
                If Not Handled Then wbView.ActiveCell.Formula = Value

            End If


        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub


    ''' <summary>
    ''' Clears the selection and returns True on every path, including the rejected ones.
    ''' </summary>
    Friend Function Delete(ByVal ClearAll As Boolean) As Boolean
        'fait le traitement du paste et l'interaction pour le moment
        Dim Result As Boolean = True
        Try
            ' As in pasteObject, the selection is clamped before any check, and cuts across
            ' several areas are refused.
            wbView.RangeSelection = GetValidRange(ValidRangeType.All, Nothing)
            If wbView.RangeSelection.AreaCount > 1 Then
                MsgBox(My.Resources.Resources.BoQ_Msg_CutOnlyForSingleArea, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                Return Result
            End If

            Dim Context As QDAPI.Common.Context
            Dim fileContext As QDAPI.Common.Context
            Context = GetContext(False, 0, True, False, Nothing)
            fileContext = GetContext2(Nothing, False, False)
            'if the range is locked we reject
            If Not wbView.RangeSelection.LockedDefined Or wbView.RangeSelection.Locked Then
                ' A single locked cell on tab 1 in the document, workbook or variables columns
                ' opens that column's own action instead of deleting.
                If wbView.RangeSelection.AreaCount = 1 AndAlso wbView.RangeSelection.CellCount = 1 AndAlso wbView.ActiveTabIndex = 1 Then
                    Select Case wbView.ActiveCell.Column
                        Case ColumnDocument
                            DeleteInrowDocument()
                            Result = True
                            Return Result

                        Case ColumnWorkbook
                            DeleteInrowWorkbook()
                            Result = True
                            Return Result
                        Case ColumnHasWBSVariables
                            EditWBSVariablesFromInterraction()
                            Result = True
                            Return Result
                        Case ColumnVariablesWorkbook
                            EditVariablesWorkbookFromInterraction()
                            Result = True
                            Return Result

                    End Select
                End If

                ' Other locked ranges are refused unless the context is a data table, which falls
                ' through to the clear below.
                If Not Context = QDAPI.Common.Context.DataTable Then
                    MsgBox(My.Resources.Resources.BoQ_Msg_CutNotOnLockedCells, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                    Return Result
                End If
            End If

            ' Data-table and article-edition contexts clear cells directly through commandLauncher
            ' inside one undo transaction, without the copy-and-paste path.
            If Context = QDAPI.Common.Context.DataTable OrElse fileContext = QDAPI.Common.Context.ArticleEdition Then
                '------
                clUndo.BeginTransaction(String.Format(My.Resources.Resources.Undo_Delete, ""), GetPositionInfo(), False)

                ' The original protection state is recorded, so the Finally block re-protects only
                ' a sheet that was protected before and only when editing is enabled.
                Dim WasProtected As Boolean = wbView.ActiveWorksheet.ProtectContents
                If Me.frmEstimate.EditEnabled Then wbView.ActiveWorksheet.Unprotect("")
                Try
                    ' ClearAll clears the whole cell, while the other branch clears contents only.
                    If ClearAll Then
                        If commandLauncher.ExcelClear(wbView.RangeSelection) Then
                            clUndo.CommitTransaction(Nothing)
                        Else
                            clUndo.RollBackTransaction()
                        End If

                        ' After a full clear the cells are set unlocked under unprotected BoQ,
                        ' whether the clear was committed or rolled back.
                        frmEstimate.UnprotectBOQ()
                        wbView.RangeSelection.Locked = False
                        frmEstimate.ProtectBOQ()
                    Else
                        If commandLauncher.ExcelClearContents(wbView.RangeSelection) Then
                            clUndo.CommitTransaction(Nothing)
                        Else
                            clUndo.RollBackTransaction()
                        End If

                    End If
                Catch ex As Exception
                    clUndo.RollBackTransaction()
                    MyError(ex, True)
                Finally
                    If WasProtected And Me.frmEstimate.EditEnabled Then wbView.ActiveWorksheet.Protect("")
                End Try
                'fault 63321: reset the Active cells out of the edit areas of the expanded page
                If fileContext = QDAPI.Common.Context.ArticleEdition Then ConformCondensedHeaderToExpandedHeader()
                ' This return skips the copy-and-paste path at the end.
                Return Result
            End If


            ' Outside pasteable areas only a single column may be cut; several cells are allowed
            ' only in column 1 on tab 0, or in description and language columns on tab 1.
            If IsPasteAbleArea(wbView.RangeSelection) = False Then
                If wbView.RangeSelection.ColumnCount > 1 Then
                    MsgBox(My.Resources.Resources.BoQ_Msg_CutNotOnMultipleColumns, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                    Return Result
                End If
                If ((wbView.ActiveTabIndex = 0 And wbView.RangeSelection.Column <> 1) Or
                    (wbView.ActiveTabIndex = 1 And
                     wbView.RangeSelection.Column <> ColumnDesc And Not ColumnDescLanguages.ContainsKey(wbView.RangeSelection.Column))) And
                    wbView.RangeSelection.CellCount > 1 Then
                    MsgBox(My.Resources.Resources.BoQ_Msg_CutNotOnMultipleCells, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                    Return Result
                End If
            End If
            Dim Data As System.Windows.Forms.DataObject
            ' Copy with CopyType.delete produces the data object that the paste path writes back
            ' in place of the selection.
            Data = Copy(CopyType.delete)

            ' FromClipBoard False makes pasteObject read this data object instead of the system
            ' clipboard, and the undo step is labelled with the erase text.
            pasteObject(Data, My.Resources.Resources.General_Erase, SpreadsheetGear.PasteType.All, SpreadsheetGear.PasteOperation.None, False, False, False)

        Catch ex As Exception
            MyError(ex, True)
        End Try
        Return Result
    End Function

	'called to set NA in case of no rates
	Friend Sub SetNAinSellingPrices()
		' Selects the on-screen positions of minute tasks in the current progress statement that
		' are not in forced mode.
		Dim Command = New SQLite.SQLiteCommand("Select BoQPosOnscreen From BoQ Where ProgressStatementItBelongs = @ProgressStatement AND BoqIsAMinute = 1 and BoQForcedMode = 0 and BoQHexIndex Like '001%'", estimate.EstimateConnection)	'BoQHexIndex Like '001%' eliminates minutes in allied subtasks
		' The progress statement is bound as a parameter, not joined into the SQL text.
		Command.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
		Dim DataAdapter As New SQLite.SQLiteDataAdapter(Command)
		Dim datareader As New DataTable

		' Results are loaded before BeginUpdate, so a failing query never leaves the view in
		' update mode.
		DataAdapter.Fill(datareader)
		Try
			' BeginUpdate and EndUpdate in Finally group all the formula writes into one refresh,
			' and the view is released even if a write throws.
			wbView.BeginUpdate()
			For Each Row As DataRow In datareader.Rows
				'Beware of the fact that the BoQPosOnScreen starts @ 0 but first row is 1
				Dim rowNum As Integer = CInt(Row.Item(0) + 1)
				' Column 7 of each matching condensed row gets =NA(); for example, BoQPosOnscreen
				' 4 marks row 5.
				CondensedValues.SetFormula(rowNum, 7, "=NA()")
			Next
		Finally
			wbView.EndUpdate()
		End Try
	End Sub


	Friend Sub AdaptValues(ByVal taskindex As String)
		' The calculation engine does the work; this wrapper only handles local state.
		frmEstimate.EstimateCalc.AdaptValues(taskindex)
		' An empty task index also resets the Invalidated flag and empties ChangedTasks after the
		' calculation.
		If taskindex = "" Then
			Invalidated = False
			ChangedTasks.Clear()
		End If
	End Sub

	Friend Sub AdaptWBSColumnInExpanded(ByVal taskindex As String, ByVal constructedColumnID As String)
		'asuming row index 7 holds the column IDs
		For i = 26 To MaxCol
			' Scans columns 26 through MaxCol for the first cell whose text equals the constructed
			' column ID; if none matches, nothing happens.
			If ExpandedWorksheet.Cells(7, i).Text = constructedColumnID Then
				' The overload that takes the column number does the update, and Exit For ensures
				' it runs at most once.
				AdaptWBSColumnInExpanded(taskindex, i, constructedColumnID)
				Exit For
			End If
		Next
	End Sub

End Class
End Namespace
