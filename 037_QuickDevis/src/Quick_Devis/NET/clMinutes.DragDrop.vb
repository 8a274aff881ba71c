' Handles drops onto the minutes worksheet and gathers the contents of rows before they are
' deleted. DragDrop turns the drop row into a task index and an insert line number, then handles
' the first supported format found in the dropped data. For articles, minutes and builder lines it
' inserts and fills rows inside a clUndo transaction, then repaints the view and selects the new
' rows. On failure it rolls the transaction back. Each insert registers its rows with
' GeneralRowsInserted and moves the stored last line number before committing.
' GetInfoFromRowsToBeDeleted reads every column needed to rebuild a range of rows, including
' embedded blobs and Gantt data.
Imports Microsoft.Office.Core
Imports System.Data.SQLite
Imports SpreadsheetGear
Imports QDAPI
Imports MelneRia
Imports LorsaTro.Common
Imports Elegant.Ui
Imports Microsoft.Office.Interop.Word
Imports Quick_Devis.NET.MdlLight

Namespace Quick_Devis.NET
Partial Public Class clMinutes
    Implements IEditColumns





    ''' <summary>
    ''' Does all the checks and calls all lowlevel functions to copy one or more rows
    ''' When succeeded returns true and repaints
    ''' </summary>
    ''' <param name="data">The DataObject which should contain values defined in MelneRia.DragDrop, as follows:
    ''' With DragDrop.DragArticleRefs  the datavalue should contain an ArticleDatabase.ArticlesImage
    ''' With DragDrop.DragMinutes  the datavalue should contain an Estimate.ImportMinutesImage
    ''' </param>
    Friend Function DragDrop(ByVal sender As MelneRia.MyWorkbookView, ByVal data As System.Windows.Forms.IDataObject, ByVal range As SpreadsheetGear.IRange) As Boolean
        Dim i As Integer

        ' A null range means the drop applies to the current selection. Otherwise the selection is
        ' moved to the drop target, so the later selection code and GetPositionInfo refer to it.
        If range Is Nothing Then
            range = wbView.RangeSelection
        Else
            wbView.RangeSelection = range
        End If


        ' Task and line number come from the drop row. lineNr is then turned into the line after
        ' which new rows go, because every insert below targets lineNr + 1.
        Dim Taskindex As String = GetParentTaskId(range.Row)
        Dim lineNr As Integer = GetLineNrAndPosition(range.Row, 0)

        ' Word drops skip this adjustment because they overwrite the target row at lineNr itself
        ' instead of inserting.
        If Not data.GetDataPresent(MelneRia.DragDrop.DragWordFromBuilder) Then
            If Not MinutesShowTotal AndAlso Not MinutesShowFirstRow AndAlso lineNr = 1 AndAlso range.Row > 2 Then
                'Minutes view
                Taskindex = GetParentTaskId(range.Row - 1) 'take previous task index!
                Using cmd As New SQLiteCommand("Select Max(LineNumber) as MaxLineNr From Minutes Where ProgressStatementItBelongs = @ProgressStatement AND TaskIndex = @TaskIndex", estimate.EstimateConnection)
                    cmd.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
                    cmd.Parameters.AddWithValue("@TaskIndex", Taskindex)
                    Dim MaxLineNr As Object = cmd.ExecuteScalar()
                    lineNr = If(MaxLineNr Is Nothing OrElse IsDBNull(MaxLineNr), 0, CInt(MaxLineNr))
                End Using

            ElseIf Not MinutesShowTotal AndAlso MinutesShowFirstRow AndAlso lineNr = 0 AndAlso range.Row > 2 Then
                'Minutes view
                Taskindex = GetParentTaskId(range.Row - 1) 'take previous task index!
                Using cmd As New SQLiteCommand("Select Max(LineNumber) as MaxLineNr From Minutes Where ProgressStatementItBelongs = @ProgressStatement AND TaskIndex = @TaskIndex", estimate.EstimateConnection)
                    cmd.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
                    cmd.Parameters.AddWithValue("@TaskIndex", Taskindex)
                    Dim MaxLineNr As Object = cmd.ExecuteScalar()
                    lineNr = If(MaxLineNr Is Nothing OrElse IsDBNull(MaxLineNr), 0, CInt(MaxLineNr))
                End Using
            ElseIf lineNr < 0 Then

                If ActualViewType = ViewType.Database AndAlso StoredLastLineNr >= 0 Then
                    lineNr = StoredLastLineNr
                Else
                    'get last line nr from database
                    Using cmd As New SQLiteCommand("Select Max(LineNumber) as MaxLineNr From Minutes Where ProgressStatementItBelongs = @ProgressStatement AND TaskIndex = @TaskIndex", estimate.EstimateConnection)
                        cmd.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
                        cmd.Parameters.AddWithValue("@TaskIndex", Taskindex)
                        Dim MaxLineNr As Object = cmd.ExecuteScalar()
                        lineNr = If(MaxLineNr Is Nothing OrElse IsDBNull(MaxLineNr), 0, CInt(MaxLineNr))
                    End Using
                End If
            Else
                lineNr -= 1
            End If
        End If

        ' Formats are tested in a fixed order and only the first present one is handled. An empty
        ' article or minutes list, or no known format, ends in Return False.
        If data.GetDataPresent(MelneRia.DragDrop.DragArticleRefs) Then
            Dim Imageclass As QDAPI.ArticleDatabase.ArticlesImage = data.GetData(MelneRia.DragDrop.DragArticleRefs)
            If Imageclass.Articles.Count > 0 Then
                'check type!!!
                If Imageclass.Articles(0).DatabaseName.ToLower.EndsWith(".grp") Then
                    'Inferring groups

                    clUndo.BeginTransaction(My.Resources.Resources.Undo_DropGroups, GetPositionInfo, True)
                    ' These are reset here and read after the insert, so the merged-sets warning
                    ' below only reflects values set during this drop.
                    QuantityChanged = False
                    QuantityChangedLineNr = 0
                    Dim AddedLines As Integer

                    Try
                        Dim firstNonSetLine As Integer
                        Dim NrSetLines As Integer

                        'if inserting lines after last row in set,  change existing set!!! 
                        If estimate.GetMainHeaderRowOfSet(Taskindex, lineNr + 1, NrSetLines, firstNonSetLine, -1) = lineNr + 1 And firstNonSetLine > 1 And frmEstimate.InsertAsSet Then
                            Dim LastLineNr As Integer = lineNr + 1
                            LastLineNr = Math.Max(LastLineNr, GetLastAffectedLineInSet(CheckMode.NoAction, Taskindex, lineNr + 1, 1))
                            clUndo.WriteRowInfoBegin(Taskindex, lineNr + 1, LastLineNr - (lineNr + 1) + 1, False, False)
                            NrSetLines = 1
                        Else
                            NrSetLines = GetLevelFillTreeQuantities(Taskindex, lineNr + 1, estimate, False, 0)
                        End If

                        If NrSetLines = 0 Then NrSetLines = 1
                        AddedLines = CreateGroup(Imageclass, Taskindex, lineNr, frmEstimate, NrSetLines, Nothing, True, False)

                        ' A result of -1 from CreateGroup aborts the drop and undoes everything
                        ' written since BeginTransaction.
                        If AddedLines = -1 Then
                            clUndo.RollBackTransaction()
                            Return False
                        End If
                        clUndo.GeneralRowsInserted(Taskindex, lineNr + 1, AddedLines)
                        AdaptStoredLastLineNr(AddedLines - lineNr)

                        clUndo.CommitTransaction(Nothing)
                        frmEstimate.ComputeAllIfNeeded()

                    Catch ex As QDAPI.QDAPIException
                        clUndo.RollBackTransaction()
                        ' Errors 30145, 30111 and 30105 map to their own warning messages, and any
                        ' other API error goes through MyError. Every failure path rolls back
                        ' first and returns False.
                        If ex.ContainsErrorNumber(30145) Or ex.ContainsErrorNumber(30111) Then

                            MsgBox(My.Resources.Resources.ArticlesCouldNotBeInserted, vbExclamation, My.Resources.Resources.General_Warning, Nothing)
                        ElseIf ex.ContainsErrorNumber(30105) Then
                            MsgBox(My.Resources.Resources.SomeSetsAreInNewerDatabase, vbExclamation, My.Resources.Resources.General_Warning, Nothing)
                        Else
                            MyError(ex, True)
                        End If
                        Return False
                    Catch ex As System.Exception
                        clUndo.RollBackTransaction()
                        MyError(ex, True)
                        Return False
                    End Try

                    RepaintView(False)
                    If ActualViewType = ViewType.Hat Then frmEstimate.RepaintTreeView4()

                    ' Selects from the drop row down to the row before the first one whose line
                    ' number is beyond the inserted block or is 1 or less. If no such row is
                    ' found, the selection set at the start stays.
                    For i = range.Row + 1 To LastRow
                        Dim RowLineNr As Integer = GetLineNr(i)
                        If RowLineNr > AddedLines OrElse RowLineNr <= 1 Then
                            wbView.RangeSelection = wsheet.Cells(range.Row, 0, i - 1, Maxcol)
                            Exit For
                        End If
                    Next

                    ' The merged-sets warning appears only when a quantity change was recorded on
                    ' a line after the inserted block and the MergeSets editing option is on.
                    If QuantityChanged AndAlso QuantityChangedLineNr > AddedLines Then
                        If estimate.EditingOptions.GetFlag(clEditingOptions.FL.MergeSets) Then MsgBox(My.Resources.Resources.YouHaveMergedTwoSets, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                    End If

                    Return True

                Else


                    ' Plain articles go in one row each from lineNr + 1. On success, exactly that
                    ' many rows are selected from the drop row.
                    Dim Copied As Boolean = CopyArticles(Imageclass, Taskindex, lineNr + 1, False)
                    If Copied = True Then
                        wbView.RangeSelection = wsheet.Cells(range.Row, 0, range.Row + Imageclass.Articles.Count - 1, Maxcol)
                    End If
                    Return Copied

                End If


            End If
        ElseIf data.GetDataPresent(MelneRia.DragDrop.DragMinutes) Then
            Dim ImageClass As QDAPI.Estimate.ImportMinutesImage = data.GetData(MelneRia.DragDrop.DragMinutes)
            If ImageClass.Minutes.Count > 0 Then
                Try
                    clUndo.BeginTransaction(My.Resources.Resources.Undo_DropMinutes, GetPositionInfo, True)

                    ' All rows are inserted first and then filled, so entry i of the image lands
                    ' on line lineNr + 1 + i. Its description font flags become row attributes
                    ' with no colour marking.
                    clUndo.InsertRowsIntoDetail(Taskindex, lineNr, ImageClass.Minutes.Count, QDAPI.Estimate.InsertRowMode.FirstRows, QDAPI.Common.RowType.MinutesN)

                    For i = 0 To ImageClass.Minutes.Count - 1
                        Dim ImageAttribute As QDAPI.Estimate.ImportMinutesImage.ImportMinutesImg = ImageClass.Minutes.Item(i)
                        clUndo.WriteRowInfo(ImageAttribute.Fields, Taskindex, lineNr + 1 + i, False, False, False, False)
                        With ImageAttribute
                            estimate.SetAttributesOnRow(Taskindex, lineNr + 1 + i, lineNr + 1 + i, If(.DescriptionFieldBold, 1, 0), If(.DescriptionFieldItalic, 1, 0), If(.DescriptionFieldUnderline, 1, 0), If(.DescriptionFieldStrikethrough, 1, 0), QDAPI.Estimate.ColorMarking.NoColor)
                        End With
                    Next

                    ' The last argument is the last inserted line, lineNr + count, the same
                    ' meaning AddedLines has in the group branch.
                    clUndo.GeneralRowsInserted(Taskindex, lineNr + 1, lineNr + ImageClass.Minutes.Count)

                    AdaptStoredLastLineNr(ImageClass.Minutes.Count)

                    clUndo.CommitTransaction(Nothing)
                    RepaintView(False)
                    If ActualViewType = ViewType.Hat Then frmEstimate.RepaintTreeView4()

                    wbView.RangeSelection = wsheet.Cells(range.Row, 0, range.Row + ImageClass.Minutes.Count - 1, Maxcol)

                Catch ex As System.Exception
                    clUndo.RollBackTransaction()
                    MyError(ex, True)
                    Return False
                End Try
                ' Recalculation runs only after a successful commit.
                frmEstimate.ComputeAllIfNeeded()
                Return True
            End If

        ElseIf data.GetDataPresent(MelneRia.DragDrop.DragArticles) Then
            ' copy and paste should also be able to copy in another estimate!
            Try
                ' The data holds the source workbook view rather than row values. Its form's
                ' clMinutes copies its own selection, and this view pastes it at the drop row,
                ' which also works between two estimates.
                Dim frmEstimateOfSender = CType(DirectCast(data.GetData(MelneRia.DragDrop.DragArticles), MelneRia.MyWorkbookView).FindForm(), frmEstimate)
                Dim SenderMinutes = frmEstimateOfSender.clMinutes

                'minutes are the same, so always copy (not cut)
                SenderMinutes.CopyRows(False)
                wbView.RangeSelection = wsheet.Cells(range.Row, Me.FirstVisiblecolumn)
                Me.PasteRows(False)
                Return True

            Catch ex As System.Exception

                MyError(ex, True)
                Return False
            End Try


        ElseIf data.GetDataPresent(MelneRia.DragDrop.DragLineFromBuilder) Then

            Dim fields As Dictionary(Of String, String) = CType(data.GetData(MelneRia.DragDrop.DragLineFromBuilder), Dictionary(Of String, String))

            Dim datafields As New Dictionary(Of String, Object)
            Dim HasDescription As Boolean = False

            ' Keys are language codes. Each maps to the variable column DESCRIPTION_ plus the code
            ' with dashes turned into underscores; for example, en-GB gives DESCRIPTION_en_GB,
            ' since only the prefix is upper-cased. A value is kept only if that column exists.
            ' The key matching the interface language, compared case-insensitively, also fills the
            ' main Description.
            For Each key As String In fields.Keys
                Dim discriptionstring As String = "Description".ToUpper() & "_" & key.Replace("-", "_")
                If VarColsMinutes.ContainsKey(discriptionstring) Then
                    datafields.Add(discriptionstring, fields(key))
                End If
                If key.ToUpper = estimate.MyAPI.CommonSettings.UserInterfaceLanguageCode.ToUpper Then
                    datafields.Add("Description", fields(key))
                    HasDescription = True
                End If
            Next

            ' Without a key for the interface language, the first value in the dictionary becomes
            ' the description.
            If HasDescription = False Then
                datafields.Add("Description", fields.Values(0))
                HasDescription = True
            End If

            If datafields.Count <> 0 Then
                Try

                    clUndo.BeginTransaction(My.Resources.Resources.Undo_DropMinutes, GetPositionInfo, True)
                    ' One row is inserted at lineNr + 1 and written, then registered and counted
                    ' in the stored last line number before the commit.
                    Me.clUndo.InsertRowsIntoDetail(Taskindex, lineNr, 1, QDAPI.Estimate.InsertRowMode.FirstRows, QDAPI.Common.RowType.MinutesN)
                    Me.clUndo.WriteRowInfo(datafields, Taskindex, lineNr + 1, False, False, False, False)
                    clUndo.GeneralRowsInserted(Taskindex, lineNr + 1, lineNr + 1)

                    AdaptStoredLastLineNr(1)

                    clUndo.CommitTransaction(Nothing)

                    RepaintView(False)
                    If ActualViewType = ViewType.Hat Then
                        frmEstimate.RepaintTreeView4()
                    End If
                    wbView.RangeSelection = wsheet.Cells(range.Row, 0, range.Row, Maxcol)

                    frmEstimate.ComputeAllIfNeeded()
                    Return True
                Catch ex As System.Exception
                    clUndo.RollBackTransaction()
                    MyError(ex, True)
                    Return False
                End Try

            Else
                Return False
            End If
        ElseIf data.GetDataPresent(MelneRia.DragDrop.DragWordFromBuilder) Then
            ' The Word document bytes go into the EmbeddedWord field of the existing row at the
            ' unadjusted lineNr, so no row is inserted. The sheet is unprotected for the write and
            ' protected again on both success and failure.
            Dim WordBytes() As Byte = data.GetData(MelneRia.DragDrop.DragWordFromBuilder)
            Dim datafields As New Dictionary(Of String, Object)
            datafields.Add("EmbeddedWord", WordBytes)
            clUndo.BeginTransaction(My.Resources.Resources.Undo_DropMinutes, GetPositionInfo, False)
            Try
                frmEstimate.UnprotectBOQ()
                Me.clUndo.WriteRowInfo(datafields, Taskindex, lineNr, False, False, False, True)
                AdaptChangedRow(Taskindex, lineNr, range.Row, False)

                frmEstimate.ProtectBOQ()
                clUndo.CommitTransaction(Nothing)
                AdaptRibbon()
                Return True
            Catch ex As System.Exception
                clUndo.RollBackTransaction()
                frmEstimate.ProtectBOQ()
                MyError(ex, True)
                Return False
            End Try
        ElseIf data.GetDataPresent(MelneRia.DragDrop.DragBufferID) Then
            ' The data carries a buffer line number and CopyFromBuffer does the insert. No undo
            ' transaction is opened here, and True is returned once it returns.
            Dim BufferLineNr As Integer = data.GetData(MelneRia.DragDrop.DragBufferID)
            CopyFromBuffer(BufferLineNr)
            Return True

        End If

        Return False

    End Function

    ''' <summary>
    ''' Reads, for NrLines rows starting at Linenr, every column needed to rebuild them, so their
    ''' content is still available after deletion. Column names are added to the caller's fields
    ''' dictionary, which must not already hold any of them or Add throws. ReadFields receives a new
    ''' dictionary with the same keys, which GetRowInfo fills; it is read by index 0 to NrLines - 1.
    ''' </summary>
    Private Sub GetInfoFromRowsToBeDeleted(ByVal fields As Dictionary(Of String, Dictionary(Of Integer, Object)), ByRef ReadFields As Dictionary(Of String, Dictionary(Of Integer, Object)), ByVal Taskindex As String, ByVal Linenr As Integer, ByVal NrLines As Integer, Optional ByVal ForSets As Boolean = True, Optional ByVal ForCtrlW As Boolean = True)

        ' SetDepth and IsGroupHeader are read unless ForSets and ForCtrlW are both True, which is
        ' the default.
        If (ForSets And Not ForCtrlW) OrElse Not ForSets Then
            fields.Add("SetDepth", Nothing)
            fields.Add("IsGroupHeader", Nothing)
        End If

        fields.Add("InternalArticleName", Nothing)
        fields.Add("FreeField", Nothing)
        fields.Add("Guid", Nothing)
        fields.Add("SumGroupQuantities", Nothing)
        fields.Add("SetVisibility", Nothing)

        ' Every variable column marked ForArticles = 1 is read, except the quantity, date and
        ' RowID columns excluded by name.
        For Each item In VarColsMinutes.Values
            Select Case item.ColumnId
                Case "Quantity", "AlterDate", "ArticleDate", "RowID", QuantityRep
                Case Else
                    If item.ForArticles = 1 Then
                        fields.Add(item.ColumnId, Nothing)
                    End If
            End Select
        Next


        ' QuantityRep and QuantityPerUnit are always read; they are added here only when not
        ' already present.
        If fields.ContainsKey(QuantityRep) = False Then fields.Add(QuantityRep, Nothing)

        If fields.ContainsKey("QuantityPerUnit") = False Then fields.Add("QuantityPerUnit", Nothing)


        ' ReadFields gets its own outer dictionary with the same keys for GetRowInfo to fill. The
        ' inner dictionaries are shared references and are all Nothing at this point.
        ReadFields = New Dictionary(Of String, Dictionary(Of Integer, Object))(fields)

        estimate.GetRowInfo(Taskindex, Linenr, Linenr + NrLines - 1, ReadFields, False, False, True, False, Nothing, False, 0.0, False, False, False)

        For i = 0 To NrLines - 1
            ' Some columns come back from GetRowInfo as markers. A non-empty Gantt entry is
            ' replaced by the full Gantt data. In embedded Excel or Word columns, an "x" is
            ' replaced by the stored blob and any other value by Nothing, so a restore gets the
            ' real content.
            If ReadFields.ContainsKey("TaskInGantt") AndAlso ReadFields("TaskInGantt")(i) <> "" Then
                ReadFields("TaskInGantt")(i) = estimate.GetRowInfoGantt(Taskindex, Linenr + i)
            End If
            If ReadFields.ContainsKey("EmbeddedExcel") Then
                If ReadFields("EmbeddedExcel")(i) = "x" Then
                    ReadFields("EmbeddedExcel")(i) = estimate.GetRowInfoBlob(Taskindex, Linenr + i, "EmbeddedExcel", Nothing)
                Else
                    ReadFields("EmbeddedExcel")(i) = Nothing
                End If
            End If
            If ReadFields.ContainsKey("EmbeddedWord") Then
                If ReadFields("EmbeddedWord")(i) = "x" Then
                    ReadFields("EmbeddedWord")(i) = estimate.GetRowInfoBlob(Taskindex, Linenr + i, "EmbeddedWord", Nothing)
                Else
                    ReadFields("EmbeddedWord")(i) = Nothing
                End If
            End If

            ' Variable columns in EmbeddedWord format whose FromWhichTable is 3 get the same
            ' blob-or-Nothing treatment for each row.
            For Each columnName In ReadFields.Keys
                If VarColsMinutes.ContainsKey(columnName) AndAlso VarColsMinutes(columnName).FieldFormat = Ixdaza.CommonApi.FieldFormat.EmbeddedWord AndAlso VarColsMinutes(columnName).FromWhichTable = 3 Then
                    'article image emb word
                    If ReadFields(columnName)(i) = "x" Then
                        ReadFields(columnName)(i) = estimate.GetRowInfoBlob(Taskindex, Linenr + i, columnName, Nothing)
                    Else
                        ReadFields(columnName)(i) = Nothing
                    End If
                End If
            Next

        Next

    End Sub


End Class
End Namespace
