' Pastes clipboard content into one column of the minutes sheet. The first half checks the
' selection and the clipboard shape, then builds one dictionary of column id to new value per
' target row, including the merged formula and comment field. The second half opens an undo
' transaction sized to every line the change can reach, applies each row through AdaptRow,
' WriteRowInfo or the group handlers, and then commits. Every refusal found while building the
' values exits before the undo transaction starts, so nothing is written in that case. A shared
' breakPerform flag, together with the GroupQtyChanged field, decides whether the view is
' repainted at the end. CheckIfArticleExistsInBase decides whether clearing
' ReferenceToInternalArticle breaks an existing link.
Imports SpreadsheetGear

Imports Ixdaza.CommonApi
Imports LorsaTro.Common
Imports LorsaTro.Data
Imports MelneRia
Imports MelneRia.Utilities

Namespace Quick_Devis.NET

Partial Public Class clMinutes
    Implements MelneRia.IEditColumns

    ''' <summary>
    ''' transaction names the undo transaction opened later. When delete is True, an empty numeric
    ''' or description value may fall back to the column default instead of "0" or empty text. Each
    ''' refusal shows a message and leaves with Exit Sub; any exception rolls the undo transaction
    ''' back.
    ''' </summary>
    Friend Sub PasteCell(dataobject As IDataObject, transaction As String, Optional delete As Boolean = False)

        ' These are handed to GetTaskAndLineToEditFromRow, and the rest of the method then uses
        ' them as the task key, the first line and the repaint flag for the selected row.
        Dim beginLine As Integer
        Dim beginLineInGroup As String = ""
        Dim beginKeyInGroup As String = ""
        Dim diagnostic As String = ""
        ' Set to True by any step after which the grid no longer matches the stored lines; it is
        ' checked once at the end to trigger RepaintView.
        Dim breakPerform As Boolean = False

        Try


            If Not IsNothing(wbView.RangeSelection) Then
                ' A comma or semicolon in the address means a multi-area selection, for example
                ' "B2:B4,B7"; that case and a selection wider than one column are both refused.
                If wbView.RangeSelection.Address.Contains(",") OrElse wbView.RangeSelection.Address.Contains(";") _
                    OrElse wbView.RangeSelection.ColumnCount > 1 Then
                    MdlCommonQDV.MsgBox(My.Resources.Resources.CannotPasteToNonJuxtaosedCells,
                                           vbExclamation)
                    Exit Sub
                End If
            End If

            Dim containsLinkInSelection As Boolean = False

            ' The date/time flag is computed only for a single selected column that has an entry
            ' in VarInfoOnPosition; otherwise it stays False.
            If wbView.RangeSelection.ColumnCount = 1 Then
                Dim selectedColumn As Integer = wbView.RangeSelection.Column
                ' The flag is True only when that column's definition has the date/time field
                ' format; it is passed on as the last argument of EvaluateClipBoardText.
                containsLinkInSelection = VarInfoOnPosition.ContainsKey(selectedColumn) AndAlso _
                    VarColsMinutes(VarInfoOnPosition(selectedColumn).ColumnID).FieldFormat = FieldFormat.jcFF_Datetime
            End If

            Dim clipBoardInfo As ClipBoardData = MyWbkViewUtility.EvaluateClipBoardText(dataobject, 0, 0, True, containsLinkInSelection)

            ' Falls back to the system clipboard so the later checks for the "BlobWithFileName"
            ' and "GanttImage" formats have an object to query.
            If dataobject Is Nothing Then dataobject = Clipboard.GetDataObject

            ' newRange and nbRows start as the selection and are only reshaped below when the
            ' clipboard holds several rows.
            Dim newRange As IRange = wbView.RangeSelection
            Dim nbRows As Integer = wbView.RangeSelection.RowCount

            '..For now we allow paste of only one row of min 1 Cell
            If clipBoardInfo.NbCols <> 1 Then
                MdlCommonQDV.MsgBox(My.Resources.Resources.General_Msg_NoValidInfoInClipboard, vbExclamation,
                               My.Resources.Resources.General_Warning)
                Exit Sub
            End If

            '..for now we don't allow selection of multiple cells to paste entire row, except based on one cell
            If clipBoardInfo.NbRows > 1 Then
                ' Selecting B5 alone with three clipboard rows gives B5:B7 and nbRows 3. Selecting
                ' B5:B10 (six rows) also shrinks to B5:B7. Selecting B5:B6 keeps two rows, so only
                ' the first two clipboard values are used.
                If wbView.RangeSelection.RowCount = 1 OrElse
                    (wbView.RangeSelection.RowCount > 1 And wbView.RangeSelection.RowCount > clipBoardInfo.NbRows) Then
                    newRange =
                        wsheet.Range(wbView.RangeSelection.Row, wbView.RangeSelection.Column,
                                     wbView.RangeSelection.Row + clipBoardInfo.NbRows - 1, wbView.RangeSelection.Column)
                    nbRows = clipBoardInfo.NbRows
                End If
            End If

            ' The first clipboard cell is the value used for a header paste; inside the row loop
            ' it is replaced for each row.
            Dim clipBoardText As String = clipBoardInfo.Values(0, 0)
            Dim clipBoardComment As String = clipBoardInfo.Comments(0, 0)


            ' Only minutes cells and copy-down ranges write lines; a header cell goes through
            ' EndEdit, and any other range type does nothing.
            Select Case RangeType(newRange)

                Case TypeOfRange.CellInMinutes, TypeOfRange.CellsForCopyDown
                    ' The column definition comes from the selected sheet column through
                    ' VarInfoOnPosition, so every row of the paste targets the same column.
                    Dim columnToEdit As QDAPI.ColumnDefiner = VarColsMinutes(VarInfoOnPosition(wbView.RangeSelection.Column).ColumnID)
                    '..Bitmap can only be "pasted" once at the time of two cells inform 1 cell before actual insert


                    If nbRows > 1 Then
                        For lineNr As Integer = wbView.RangeSelection.Row To wbView.RangeSelection.Row + nbRows - 1
                            ' Every target row is checked before anything is written; one row
                            ' whose line number is 100000 blocks the whole multi-row paste.
                            If GetLineNr(lineNr) = 100000 Then
                                MdlCommonQDV.MsgBox(My.Resources.Resources.CannotPasteOnMultipleCellsFromBase,
                                                       vbExclamation, My.Resources.Resources.General_Warning)
                                Exit Sub
                            End If
                        Next
                    End If

                    ' If the row cannot be resolved to a task and line, the paste stops silently.
                    If Not GetTaskAndLineToEditFromRow(wbView.RangeSelection.Row, columnToEdit.ColumnId, beginLineInGroup,
                                                      beginKeyInGroup, beginLine, breakPerform) Then Exit Sub

                    ' Only one of these three outcomes can apply. They choose the stored value
                    ' further down and decide whether the lock checks run.
                    Dim isPicReset As Boolean = False
                    Dim isDatabaseReset As Boolean = False
                    Dim pictureInBlob As Byte() = Nothing

                    With newRange
                        ' The picture and database reset detection only runs when the range has a
                        ' defined font colour equal to black; otherwise all three stay unset.
                        If .Font.ColorDefined And .Font.Color.ToArgb = SpreadsheetGear.Colors.Black.ToArgb Then
                            '..in case the colum to edit is the one with the bitmap, the user can just click somewhere to reset it.
                            '.... but he has to do it twice: once to select the cell and once to erase the picture in the cell
                            If columnToEdit.FieldFormat = FieldFormat.jcFF_Image Then
                                ' An image column takes a single clipboard row only.
                                If clipBoardInfo.NbRows > 1 Then
                                    MdlCommonQDV.MsgBox(My.Resources.Resources.General_Msg_NoValidInfoInClipboard, _
                                                        vbExclamation, My.Resources.Resources.General_Warning)
                                    Exit Sub
                                End If

                                ' Empty text in an image column clears the stored picture.
                                If clipBoardText = "" Then
                                    isPicReset = True
                                ElseIf clipBoardText = "x" AndAlso Not dataobject Is Nothing AndAlso
                                    dataobject.GetDataPresent("BlobWithFileName") Then
                                    '..clipBoardText = "x" means : this cells had a bitmap (not just showing MANUAL, PERCENT, QTY, ...
                                    Dim clipBoardArray As clClipBoardArray = dataobject.GetData("BlobWithFileName")
                                    pictureInBlob = clipBoardArray.blob

                                    ' The extension is lower-cased, so ".DOCX" and ".docx" are
                                    ' treated alike.
                                    Dim extension As String = System.IO.Path.GetExtension(clipBoardArray.FileName).ToLower()
                                    Dim ExtensionOK As Boolean = False

                                    ' Allowed extensions: EmbeddedExcel accepts only ".xlsint" and
                                    ' EmbeddedWord only ".docx". Other columns follow UseWhat:
                                    ' UW_XL accepts ".xls" or ".xlsx", UW_WORD ".docx", and
                                    ' UW_EXCEL_WORD anything except ".xlsint". Any other UseWhat
                                    ' value leaves ExtensionOK False, so the paste is refused.
                                    Select Case columnToEdit.ColumnId
                                        Case "EmbeddedExcel"
                                            If extension = ".xlsint" Then ExtensionOK = True
                                        Case "EmbeddedWord"
                                            If extension = ".docx" Then ExtensionOK = True
                                        Case Else
                                            Select Case columnToEdit.UseWhat
                                                Case QDAPI.UseWhatEnum.UW_XL
                                                    If extension = ".xls" OrElse extension = ".xlsx" Then ExtensionOK = True
                                                Case QDAPI.UseWhatEnum.UW_WORD
                                                    If extension = ".docx" Then ExtensionOK = True
                                                Case QDAPI.UseWhatEnum.UW_EXCEL_WORD
                                                    If extension <> ".xlsint" Then
                                                        ExtensionOK = True
                                                        If extension = ".docx" Then
                                                            ' For a mixed Excel/Word column, a Word blob has the
                                                            ' name "a.docx" written into it before it is stored.
                                                            estimate.MyAPI.WriteFileNameInBlob(pictureInBlob, "a.docx")
                                                        End If
                                                    End If
                                            End Select

                                    End Select

                                    If Not ExtensionOK Then
                                        MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.InvalidExtension, extension), _
                                                            vbExclamation, My.Resources.Resources.General_Warning)
                                        Exit Sub
                                    End If

                                End If
                            Else

                                ' Emptying DatabasePath or DatabaseSource counts as a reset, which
                                ' skips the lock checks below.
                                If columnToEdit.ColumnId = "DatabasePath" OrElse columnToEdit.ColumnId = "DatabaseSource" Then
                                    If clipBoardText = "" Then
                                        isDatabaseReset = True
                                    End If
                                End If

                            End If

                        End If
                    End With


                    ' The lock checks apply only to ordinary values; a picture reset, a database
                    ' reset or a pasted blob bypass them.
                    If Not isPicReset And Not isDatabaseReset And pictureInBlob Is Nothing Then
                        '..check on protection, both of column and line.

                        If Not newRange.LockedDefined OrElse newRange.Locked Then
                            MdlCommonQDV.MsgBox(My.Resources.Resources.Minutes_Msg_CannotDeleteOrPasteLockedCells, _
                                                vbExclamation, My.Resources.Resources.General_Warning)
                            Exit Sub
                        End If

                        ' A column with AllowEntry 0 is refused with the same locked-cell message.
                        If columnToEdit.AllowEntry = 0 Then
                            MdlCommonQDV.MsgBox(My.Resources.Resources.Minutes_Msg_CannotDeleteOrPasteLockedCells, _
                                                vbExclamation, My.Resources.Resources.General_Warning)
                            Exit Sub
                        End If

                    End If

                    ' The outer key is the row offset, 0 to nbRows-1; each inner dictionary maps
                    ' column ids to new values and is later handed to AdaptRow or WriteRowInfo.
                    Dim values As New Dictionary(Of Integer, Dictionary(Of String, Object))
                    For rowdelta As Integer = 0 To nbRows - 1
                        Dim lineNr As Integer = GetLineNr(wsheet.WindowInfo.RangeSelection.Row + rowdelta)
                        ' With a multi-row clipboard each row takes its own value. With a
                        ' single-row clipboard the first value is repeated into every selected
                        ' row.
                        If clipBoardInfo.NbRows > 1 Then
                            clipBoardText = clipBoardInfo.Values(rowdelta, 0)
                            clipBoardComment = clipBoardInfo.Comments(rowdelta, 0)
                        Else
                            clipBoardText = clipBoardInfo.Values(0, 0)
                            clipBoardComment = clipBoardInfo.Comments(0, 0)
                        End If

                        Dim columnValues As New Dictionary(Of String, Object)
                        '..extend value to string representation of Dictionary of changes

                        Dim commentsMin As QDAPI.Comments
                        ' The line's current serialized formulas and comments are read first, so
                        ' the pasted formula or comment is merged into them instead of replacing
                        ' the whole field.
                        Using commentsCommand As New SQLite.SQLiteCommand("Select NewFreeTextField from Minutes Where ProgressStatementItBelongs = " & _
                                        estimate.ProgressStatement & " AND Taskindex = @TaskIndex AND LineNumber = " & lineNr, estimate.EstimateConnection)
                            commentsCommand.Parameters.AddWithValue("@TaskIndex", beginKeyInGroup)
                            commentsMin = QDAPI.Comments.DeSerialize(CStr(commentsCommand.ExecuteScalar))
                        End Using

                        Dim formula As String = ""
                        Dim comment As String = ""
                        Dim RefreshPriceWhenSwitchingPrice As Boolean = True

                        ' EvaluateComment splits the pasted cell comment into its formula part and
                        ' its free comment part.
                        QDAPI.Comments.EvaluateComment(clipBoardComment, formula, comment)
                        Dim ColId As String = columnToEdit.ColumnId

                        ' A positioned column stores its formula and comment under "id|position";
                        ' for example, column "X" at position 3 uses the key "X|3".
                        If VarInfoOnPosition(wbView.RangeSelection.Column).Position > 0 Then
                            ColId &= "|" & VarInfoOnPosition(wbView.RangeSelection.Column).Position
                        End If

                        ' An empty part removes any stored entry for this key, so pasting a plain
                        ' value also clears an old formula.
                        If formula = "" Then
                            commentsMin.RemoveFormula(ColId)
                        Else
                            commentsMin.AddFormula(ColId, formula)
                        End If
                        If comment = "" Then
                            commentsMin.RemoveComment(ColId)
                        Else
                            commentsMin.AddComment(ColId, comment)
                        End If

                        ' The field is only added to the changes when the merge actually altered
                        ' it.
                        If commentsMin.IsChanged Then
                            columnValues.Add("NewFreeTextField", commentsMin.Serialize)
                        End If


                        Select Case columnToEdit.FieldFormat
                            Case FieldFormat.jcFF_Number, FieldFormat.jcFF_Currency
                                ' An empty numeric value becomes the column default when delete is
                                ' set and either ShowDefaultValue is 0 or bit 16 of AllowEntryDef
                                ' is set; otherwise it becomes "0".
                                If clipBoardText = "" Then
                                    If delete AndAlso (columnToEdit.ShowDefaultValue = 0 OrElse (columnToEdit.AllowEntryDef And 16)) Then
                                        clipBoardText = columnToEdit.DefaultValue
                                    Else
                                        clipBoardText = "0"
                                    End If
                                    ' A forced selling field also writes its companion take field:
                                    ' 0 when emptied and 1 when a number is pasted. Without a take
                                    ' field, Exit Select skips the rest of this format case.
                                    If estimate.IsForcedSellingField(columnToEdit) Then
                                        Dim takeField As String = estimate.GetTakeForcedField(columnToEdit)
                                        If takeField = "" Then Exit Select
                                        columnValues.Add(takeField, 0)
                                    ElseIf columnToEdit.ColumnId = "DatabasePath" Then
                                        '..if database size is reset, force DatabaseSource to an empty string
                                        columnValues.Add("DatabaseSource", "")
                                    End If
                                Else
                                    ' Non-numeric text in a number or currency column refuses the
                                    ' whole paste.
                                    If Not IsNumeric(clipBoardText) Then
                                        MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.Minutes_Msg_MustBeNumeric, columnToEdit.ShownName), _
                                                            vbExclamation, My.Resources.Resources.General_Warning)

                                        Exit Sub
                                    End If

                                    If estimate.IsForcedSellingField(columnToEdit) Then
                                        Dim takeField As String = estimate.GetTakeForcedField(columnToEdit)
                                        If takeField = "" Then Exit Select
                                        columnValues.Add(takeField, 1)
                                    End If
                                End If
                            Case FieldFormat.jcFF_Description
                                ' Emptying DatabaseSource also resets DatabasePath to 0, mirroring
                                ' the DatabasePath case above.
                                If clipBoardText = "" Then
                                    If columnToEdit.ColumnId = "DatabaseSource" Then columnValues.Add("DatabasePath", 0)
                                    Select Case columnToEdit.HardColumnName
                                        ' These four columns keep their current default text even
                                        ' on delete.
                                        Case "MaterialKindID", "TimeKindID", "PlannerKindID", "Curve"
                                            '..DefaultValueTextField contains a value, should not be deleted!
                                        Case Else
                                            If delete Then
                                                If columnToEdit.ShowDefaultValue = 0 OrElse (columnToEdit.AllowEntryDef And 16) Then
                                                    clipBoardText = columnToEdit.DefaultValueTextField
                                                End If
                                            End If
                                    End Select

                                    ' Any emptied description skips ValidationCheck below, even
                                    ' when a default text was filled in.
                                    RefreshPriceWhenSwitchingPrice = False
                                End If

                        End Select


                        Dim messageInfo As New QDAPI.Common.MessageInfo
                        ' FitInField adapts the text to the target field. QUANTITY_FACTOR is
                        ' checked by its column id and every other column by its hard column name.
                        If clipBoardText <> "" Then

                            '..controlling the rangechecking and formatting, for equations this has been done previously
                            clipBoardText = QDAPI.Common.FitInField(clipBoardText, If(columnToEdit.ColumnId = "QUANTITY_FACTOR", _
                                                                                            columnToEdit.ColumnId, columnToEdit.HardColumnName), _
                                                                         diagnostic, messageInfo)

                            ' Every diagnostic aborts the paste except InformOfTruncation, which
                            ' only warns and continues with the fitted text.
                            If diagnostic <> "" Then
                                Select Case messageInfo.MessageIdx
                                    Case QDAPI.Common.MessageIndex.MessageNonAdapted
                                        MdlCommonQDV.MsgBox(diagnostic, vbExclamation, My.Resources.Resources.General_Warning)
                                        Exit Sub
                                    Case QDAPI.Common.MessageIndex.MustBeNumeric
                                        MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.Minutes_Msg_MustBeNumeric, columnToEdit.ShownName), _
                                                            vbExclamation, My.Resources.Resources.General_Warning)
                                        Exit Sub
                                    Case QDAPI.Common.MessageIndex.MustBeFixedLength
                                        MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.Minutes_Msg_MustBeFixedLength, columnToEdit.ShownName, CInt(messageInfo.param1)), _
                                                            vbExclamation, My.Resources.Resources.General_Warning)
                                        Exit Sub
                                    Case QDAPI.Common.MessageIndex.MustBeRange
                                        MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.Minutes_Msg_MustBeInRange, columnToEdit.ShownName, _
                                                                          messageInfo.param1, messageInfo.param2), _
                                                            vbExclamation, My.Resources.Resources.General_Warning)
                                        Exit Sub
                                    Case QDAPI.Common.MessageIndex.InformOfTruncation
                                        MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.Minutes_IsTruncated, columnToEdit.ShownName, messageInfo.param1), _
                                                            vbExclamation, My.Resources.Resources.General_Warning)
                                    Case QDAPI.Common.MessageIndex.InvalidFilename
                                        MdlCommonQDV.MsgBox(My.Resources.Resources.InvalidFileName, vbExclamation, My.Resources.Resources.General_Warning)
                                        Exit Sub
                                    Case Else
                                        MdlCommonQDV.MsgBox(diagnostic, vbExclamation, My.Resources.Resources.General_Warning)
                                        Exit Sub
                                End Select

                            End If
                        End If

                        '..for those filterkeys ProcessPriceChange is in charge of setting the Prices properly
                        If clipBoardText <> "" AndAlso RefreshPriceWhenSwitchingPrice _
                            AndAlso columnToEdit.HardColumnName <> "StartPeriod" Then
                            ' A failed ValidationCheck stops the paste before the undo transaction
                            ' starts.
                            If Not ValidationCheck(wbView.RangeSelection.Column, clipBoardText, 0) Then Exit Sub
                        End If

                        ' The stored value is chosen in this order: picture reset, pasted blob,
                        ' Gantt image, empty date, data-dimension dictionary, then plain text.
                        If isPicReset Then
                            columnValues.Add(columnToEdit.ColumnId, Nothing)
                        ElseIf Not pictureInBlob Is Nothing Then
                            columnValues.Add(columnToEdit.ColumnId, pictureInBlob)
                        ElseIf columnToEdit.ColumnId = "TaskInGantt" Then
                            If clipBoardText = "" Then
                                columnValues.Add(columnToEdit.ColumnId, Nothing)
                            Else
                                ' A non-empty Gantt cell needs a "GanttImage" payload; without
                                ' one, the paste stops.
                                If Not dataobject Is Nothing AndAlso dataobject.GetDataPresent("GanttImage") Then
                                    Dim ganttImage As QDAPI.GanttImage = CType(dataobject.GetData("GanttImage"), clClipBoardGanttImage).Value
                                    columnValues.Add(columnToEdit.ColumnId, ganttImage)
                                Else
                                    Exit Sub
                                End If
                            End If
                        ElseIf columnToEdit.FieldFormat = FieldFormat.jcFF_Datetime And clipBoardText = "" Then
                            ' An emptied date is stored as the text of 1 January 1900.
                            clipBoardText = New DateTime(1900, 1, 1).ToString
                            columnValues.Add(columnToEdit.ColumnId, clipBoardText)

                        Else

                            If columnToEdit.FromWhichTable = QDAPI.FromWhichTableEnum.LT_DataDimension Then

                                ' Data-dimension columns store a dictionary from the column
                                ' position to the text, not the bare text.
                                Dim information As New Dictionary(Of Integer, Object)
                                information.Add(VarInfoOnPosition(wbView.RangeSelection.Column).Position, clipBoardText)
                                columnValues.Add(columnToEdit.ColumnId, information)

                            Else
                                columnValues.Add(columnToEdit.ColumnId, clipBoardText)
                            End If


                        End If
                        values.Add(rowdelta, columnValues)
                    Next

                    ' lastLine starts as beginLine plus the selected row count minus one; for
                    ' example, beginLine 10 and 3 rows give 12. Each check below can only extend
                    ' it, because Math.Max never shrinks it.
                    Dim nbRowsSelected As Integer = newRange.RowCount
                    ExpandSelection(beginKeyInGroup, beginLine, nbRowsSelected, newRange)

                    Dim lastLine As Integer = beginLine + nbRowsSelected - 1

                    '..if the range selection is an AdaptSetDepth command, we have an additional check
                    If values(0).ContainsKey("SetDepth") Then
                        lastLine = Math.Max(lastLine, GetLastAffectedLineInSet(CheckMode.AdaptSetDepth, beginKeyInGroup, beginLine, nbRowsSelected))
                    End If

                    ' FieldBehavior "S" extends the undo range to the last line affected in the
                    ' set.
                    If columnToEdit.FieldBehavior.Contains("S") Then
                        lastLine = Math.Max(lastLine, GetLastAffectedLineInSet(CheckMode.NoAction, beginKeyInGroup, beginLine, nbRowsSelected))
                    End If

                    '..detect if whoel group has to be covered by undo based on ForcedFields (multiple or single line) or else.
                    If estimate.IsForcedFieldAll(columnToEdit, True) OrElse columnToEdit.FieldBehavior.Contains("C") Then
                        lastLine = Math.Max(lastLine, GetLastLineOfGroup(beginKeyInGroup, beginLine + nbRowsSelected - 1))
                    End If

                    ' clipBoardText now holds the last row's value. Clearing the article reference
                    ' cannot be undone, so on Yes the whole undo stack is reset and no transaction
                    ' is opened; on No nothing is written.
                    If clipBoardText = "" AndAlso columnToEdit.ColumnId = "ReferenceToInternalArticle" Then
                        If MdlCommonQDV.MsgBox(My.Resources.Resources.NoUndoForBreakingTheLink, _
                                               vbYesNo + vbQuestion, My.Resources.Resources.General_Question, _
                                               MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                            clUndo.InitUndoStack()
                        Else
                            Exit Sub
                        End If
                    Else
                        ' The undo snapshot covers beginLine through lastLine, so its count is
                        ' lastLine - beginLine + 1.
                        clUndo.BeginTransaction(transaction, GetPositionInfo, True)
                        clUndo.WriteRowInfoBegin(beginKeyInGroup, beginLine, lastLine - beginLine + 1, False, False)
                    End If

                    For rowdelta As Integer = 0 To nbRows - 1

                        ' The first row uses the resolved beginLine; the following rows are mapped
                        ' from their sheet rows.
                        Dim lineNr As Integer = If(rowdelta = 0, beginLine, GetLineNr(wsheet.WindowInfo.RangeSelection.Row + rowdelta))

                        '..undo by break the link to BaseArticle, wouldn't work in case of CopyDown
                        If clipBoardText = "" AndAlso columnToEdit.ColumnId = "ReferenceToInternalArticle" _
                            AndAlso CheckIfArticleExistsInBase(wsheet.Cells(wsheet.WindowInfo.RangeSelection.Row + rowdelta, ColReferenceToBase).Text) Then

                            BreakTheLinkToBase(beginKeyInGroup, lineNr, True)
                            breakPerform = True

                        Else

                            ' Forced selling fields are handled one row at a time for a single row
                            ' or for a grouped row without a base reference. Other multi-row cases
                            ' fall through to the generic branch.
                            If estimate.IsForcedSellingField(columnToEdit) AndAlso (nbRows = 1 OrElse (MinutesGrouped AndAlso wsheet.Cells(wsheet.WindowInfo.RangeSelection.Row + rowdelta, ColIsGrouped).Value = 1 _
                                AndAlso wsheet.Cells(wsheet.WindowInfo.RangeSelection.Row + rowdelta, ColReferenceToBase).Text = "")) Then

                                AdaptRow(values(rowdelta), beginKeyInGroup, lineNr, wsheet.WindowInfo.RangeSelection.Row + rowdelta, breakPerform)

                                Dim takeField As String = estimate.GetTakeForcedField(columnToEdit)
                                If takeField <> "" Then

                                    ' The take field was set to 1 when a number was pasted and to
                                    ' 0 when the value was emptied.
                                    Dim onOffInGroup As Boolean = If(values(rowdelta).Item(takeField) = 1, True, False)
                                    If HandleForcedPricesInGroup(columnToEdit.ColumnId, takeField, onOffInGroup, beginKeyInGroup, lineNr, _
                                                              wsheet.WindowInfo.RangeSelection.Row + rowdelta) Then
                                        breakPerform = True
                                    End If

                                End If

                            ElseIf estimate.IsTakeForcedField(columnToEdit) AndAlso (nbRows = 1 OrElse (MinutesGrouped AndAlso wsheet.Cells(wsheet.WindowInfo.RangeSelection.Row + rowdelta, ColIsGrouped).Value = 1 _
                                        AndAlso wsheet.Cells(wsheet.WindowInfo.RangeSelection.Row + rowdelta, ColReferenceToBase).Text = "")) Then

                                AdaptRow(values(rowdelta), beginKeyInGroup, lineNr, wsheet.WindowInfo.RangeSelection.Row + rowdelta, breakPerform)

                                ' For the take field itself, the pasted value equal to 1 switches
                                ' the forced prices on.
                                Dim onOffInGroup As Boolean = If(values(rowdelta).Item(columnToEdit.ColumnId) = 1, True, False)
                                If HandleForcedPricesInGroup("", columnToEdit.ColumnId, onOffInGroup, _
                                                          beginKeyInGroup, lineNr, wsheet.WindowInfo.RangeSelection.Row + rowdelta) Then
                                    breakPerform = True
                                End If

                            Else
                                ' A single row goes through AdaptRow. For several rows each change
                                ' is only recorded with WriteRowInfo, so a repaint is always
                                ' forced.
                                If nbRows = 1 Then
                                    AdaptRow(values(rowdelta), beginKeyInGroup, lineNr, wsheet.WindowInfo.RangeSelection.Row + rowdelta, breakPerform)
                                    If HandleCopyAcrossGroup(values(rowdelta), beginKeyInGroup, lineNr, wsheet.WindowInfo.RangeSelection.Row + rowdelta) Then
                                        breakPerform = True
                                    End If
                                Else
                                    clUndo.WriteRowInfo(values(rowdelta), beginKeyInGroup, lineNr, False, False, False, True)
                                    HandleCopyAcrossGroup(values(rowdelta), beginKeyInGroup, lineNr, wsheet.WindowInfo.RangeSelection.Row + rowdelta)
                                    breakPerform = True
                                End If
                            End If

                            ' A reference shared by more than one loaded task forces a repaint.
                            If columnToEdit.ColumnId = "ReferenceToInternalArticle" _
                                AndAlso GetNrOfLinkedTasksLoaded(beginKeyInGroup) > 1 Then breakPerform = True

                            ' This key is the same literal task index that
                            ' CheckIfArticleExistsInBase queries; its rows update their hosting
                            ' rows, except for the three columns listed, which force a repaint.
                            If beginKeyInGroup = "YYYYYYYYYYYYYYYYYYYYYYYY" Then
                                Select Case columnToEdit.ColumnId
                                    Case "ReferenceToInternalArticle", "InternalArticleName", "SetDepth"
                                        '..This function return the Cells Text value, but not the
                                        '.. AdaptHostingRow OldValue parameter
                                        '..AdaptHosting was ok for ColumnId but not for All, but even than we need the
                                        '..QuickCellsData information to set decimals in style
                                        breakPerform = True
                                    Case Else
                                        AdaptHostingRows(beginKeyInGroup, lineNr, 1)
                                End Select

                            End If

                        End If

                    Next
                    '..we only commit if the action is not deletion of the Article Reference and Name. No rollBack possible in that case
                    If clipBoardText <> "" OrElse columnToEdit.ColumnId <> "ReferenceToInternalArticle" Then
                        ' This is the opposite of the confirmation case above, so a commit only
                        ' happens when a transaction was opened.
                        clUndo.WriteRowInfoEnd(beginKeyInGroup, beginLine, lastLine - beginLine + 1)
                        clUndo.CommitTransaction(Nothing)
                    End If

                    ' GroupQtyChanged is cleared here so the next edit starts without a pending
                    ' repaint.
                    If breakPerform OrElse GroupQtyChanged Then
                        GroupQtyChanged = False
                        RepaintView(False)
                    End If

                    AdaptRibbon()
                    AdaptContextMenus()
                    ' The ribbon, the context menus and the computed values are refreshed after
                    ' every minutes paste, whether or not a repaint took place.
                    frmEstimate.ComputeAllIfNeeded()

                Case TypeOfRange.CellInHeader
                    ' A header cell receives only the first clipboard value.
                    EndEdit(clipBoardText, False, Nothing, Nothing, False)
            End Select

        Catch ex As Exception
            ' Any exception rolls back the undo transaction before the error is reported.
            clUndo.RollBackTransaction()
            MdlCommonQDV.MyError(ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' An empty name returns False without querying. Otherwise the method counts rows of the
    ''' current progress statement under the fixed task index whose InternalArticleName matches, and
    ''' returns True only for a count above zero; a Nothing or DBNull result also gives False.
    ''' </summary>
    Private Function CheckIfArticleExistsInBase(ArticleName As String) As Boolean


        If ArticleName = "" Then
            Return False

        Else

            Dim countCommand As New SQLite.SQLiteCommand("Select count(*) from " & "Minutes" & _
                                                         " Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND TaskIndex = 'YYYYYYYYYYYYYYYYYYYYYYYY' AND " & _
                                                         "InternalArticleName = @ArticleName", estimate.EstimateConnection)
            countCommand.Parameters.AddWithValue("@ArticleName", ArticleName)
            Dim resultQueryCountArticle As Object = countCommand.ExecuteScalar

            If Not resultQueryCountArticle Is Nothing AndAlso Not IsDBNull(resultQueryCountArticle) AndAlso CInt(resultQueryCountArticle) > 0 Then

                Return True

            Else

                Return False

            End If

        End If


    End Function


End Class

End Namespace
