' Inserts rows into the minutes grid of an estimate. CreateGroups pastes a group image as a set at
' a line, optionally overwriting the existing set and writing chosen old field values back onto
' it. InsertDataToMinutes inserts an imported minutes image at the active cell, optionally
' updating articles and computing costs. Both follow the same order inside one clUndo transaction:
' BeginTransaction, row edits, GeneralRowsInserted, AdaptStoredLastLineNr, CommitTransaction, with
' RollBackTransaction on failure, then repaint and selection. ContinueUpdate is the callback
' handed to UpdateRows.
Imports SpreadsheetGear
Imports Ixdaza.CommonApi
Imports MelneRia
Imports System.Windows.Forms
Imports QDAPI.Common
Imports Ixdaza
Imports QDAPI
Imports SpreadsheetGear.Windows.Forms

Namespace Quick_Devis.NET
Partial Public Class clMinutes
    Implements MelneRia.IEditColumns

    ''' <summary>
    ''' Returns True on success or when there is nothing to insert, and False when the selection is
    ''' refused, the user cancels, BoQ references block an update, CreateGroup fails, or an
    ''' exception occurs. LastLineNr is ByRef: with ForUpdateSets it brings in the last line of the
    ''' set being replaced, and on output it holds the last line written by CreateGroup, or -1 on
    ''' failure.
    ''' </summary>
    Friend Function CreateGroups(Groupimage As QDAPI.ArticleDatabase.ArticlesImage,
                                Optional taskindex As String = "",
                                Optional linenr As Integer = 0,
                                Optional Overwrite As Boolean = False,
                                Optional ByRef LastLineNr As Integer = -1,
                                Optional ForCtrlW As Boolean = False,
                                Optional ForUpdateSets As Boolean = False,
                                Optional KeepUpdateWhenBlankFields As Boolean = True,
                                Optional DestroyPossibleBoQreferences As Boolean = False) As Boolean
        Dim NrOfLines As Integer, Level As Integer, TypeOfSel As Integer
        ' An empty image counts as success, and no undo transaction is opened.
        If Groupimage.Articles.Count = 0 Then Return True
        ' The grid selection is validated only when no task index is passed. Callers that pass a
        ' task index skip every selection check.
        If taskindex = "" Then
            TypeOfSel = CheckSelection(taskindex, linenr, NrOfLines, False, 0)
            If TypeOfSel = clMinutes.TypeOfSelection.Wrong Then
                MsgBox(My.Resources.Resources.Minutes_Msg_SelectedLinesMustBeMinutes, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Return False
            ElseIf TypeOfSel = clMinutes.TypeOfSelection.FromBasePartial Then
                MsgBox(My.Resources.Resources.Minutes_Msg_NotAllowedOnRowsFromBase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Return False
            ElseIf TypeOfSel = clMinutes.TypeOfSelection.FromBase Then
                If Overwrite Then
                    MsgBox(My.Resources.Resources.Minutes_Msg_NotAllowedOnSetsFromBase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                    Return False
                End If
            End If
        End If
        ' In update-sets mode the caller gives the range, e.g. linenr 10 and LastLineNr 14 give
        ' NrOfLines = 14 - 10 + 1 = 5. Otherwise ExpandSelection works out the extent.
        If ForUpdateSets Then
            NrOfLines = LastLineNr - linenr + 1
        Else
            ExpandSelection(taskindex, linenr, NrOfLines, Nothing)
        End If
        If Overwrite AndAlso NrOfLines > 1 AndAlso estimate.UsedInBoQReferences(taskindex, linenr + 1, NrOfLines - 1) Then
            ' Update-sets mode never shows a dialog and logs the outcome to the report instead.
            ' Without DestroyPossibleBoQreferences the set is skipped.
            If ForUpdateSets Then
                If DestroyPossibleBoQreferences Then
                    frmEstimate.AddRecordToUpdateSetsReport(My.Resources.Resources.BoQReferencesDestroyed, "", taskindex, linenr)
                Else
                    frmEstimate.AddRecordToUpdateSetsReport(My.Resources.Resources.SetNotUpdated, My.Resources.Resources.BoqHasReferencesToThisSet, taskindex, linenr)
                    Return False
                End If
            Else
                ' Yes is the default button. Answering No returns before any undo transaction is
                ' opened, so nothing needs rolling back.
                If MsgBox(String.Format(My.Resources.Resources.SelectionHasReferencesToBoq, ControlChars.NewLine),
                                        MsgBoxStyle.Question + MsgBoxStyle.YesNo,
                                        My.Resources.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then
                    Return False
                End If
            End If
        End If
        ' These flags can be set while the group is written, and they are checked after commit to
        ' warn about merged quantities.
        QuantityChanged = False : QuantityChangedLineNr = 0
        ' From here every exit path either commits or rolls back this transaction, so partial
        ' changes are never left behind.
        clUndo.BeginTransaction(My.Resources.Resources.Undo_PasteGroups, GetPositionInfo, True)
        Try
            Dim MainHeaderLineNr As Integer, NrOfDetailLines As Integer
            ' When linenr is the main header of a set with more than one detail line and
            ' InsertAsSet is on, row info for the whole affected range is saved for undo and the
            ' level is forced to 1.
            If estimate.GetMainHeaderRowOfSet(taskindex, linenr, MainHeaderLineNr, NrOfDetailLines) = linenr And NrOfDetailLines > 1 And frmEstimate.InsertAsSet Then
                Dim LastAffectedLine As Integer = linenr
                LastAffectedLine = Math.Max(LastAffectedLine, GetLastAffectedLineInSet(CheckMode.NoAction, taskindex, linenr, 1))
                clUndo.WriteRowInfoBegin(taskindex, linenr, LastAffectedLine - linenr + 1, False, False)
                Level = 1
            End If
            ' GetLevelFillTreeQuantities is always called, but its result is used only when the
            ' level was not forced. A result of 0 becomes 1.
            Dim ComputedLevel As Integer = GetLevelFillTreeQuantities(taskindex, linenr, estimate, Overwrite, 0)
            If Level <> 1 Then Level = ComputedLevel
            If Level = 0 Then Level = 1
            Dim BackupOldFields As New Dictionary(Of String, Dictionary(Of Integer, Object)),
                OldFields As New Dictionary(Of String, Dictionary(Of Integer, Object)), OldNrOfRows As Integer = 0
            ' The old rows are captured before they are deleted. OldNrOfRows starts negative, so
            ' adding the new row count later gives the net change.
            If Overwrite Then
                GetInfoFromRowsToBeDeleted(BackupOldFields, OldFields, taskindex, linenr, 1, True, ForCtrlW)
                clUndo.DeleteRowsFromDetail(taskindex, linenr, NrOfLines, False)
                OldNrOfRows = -NrOfLines
            End If
            ' This is evaluated before the zero-quantity default below, so a single article with
            ' quantity 0 is not treated as having an existing quantity.
            Dim ExistingQuan As Boolean = (Groupimage.Articles.Count >= 1 AndAlso Groupimage.Articles(0).Quantity > 0)
            ' A lone zero-quantity article takes the old quantity when the replaced row came from
            ' a .grp source. Otherwise it gets 1. OldFields is empty when not overwriting, so the
            ' quantity is then always 1.
            If Groupimage.Articles.Count = 1 AndAlso Groupimage.Articles(0).Quantity = 0 Then
                If OldFields.ContainsKey(QuantityRep) AndAlso OldFields.ContainsKey("DatabaseSource") AndAlso
                    OldFields("DatabaseSource")(0).ToString.ToLower.EndsWith(".grp") Then
                    Groupimage.Articles(0).Quantity = OldFields(QuantityRep)(0)
                Else
                    Groupimage.Articles(0).Quantity = 1
                End If
            End If
            Dim merged As Boolean = False
            Dim SpecialFieldsUsed As Dictionary(Of String, Object)

            ' CreateGroup inserts after linenr - 1, so the group starts at linenr. It returns the
            ' last line written or -1, and it fills SpecialFieldsUsed and merged.
            LastLineNr = CreateGroup(Groupimage, taskindex, linenr - 1, frmEstimate, Level, SpecialFieldsUsed, merged, ForUpdateSets)
            If LastLineNr <> -1 Then
                ' Old values are carried forward only when an overwrite captured some and
                ' CreateGroup reports a merge.
                If BackupOldFields.Count > 0 Then
                    If merged Then
                        Dim descr As String = "" ' descriptions should not be shown since there are more for each unit: only quantity
                        ' Builds the list shown in the dialog from article columns not replaced on
                        ' update (ReplaceWhenUpdating 0) that the new group actually filled.
                        ' Quantity, the dates and RowID are left out here.
                        For Each colDef As QDAPI.ColumnDefiner In VarColsMinutes.Values
                            Select Case colDef.ColumnId
                                Case "Quantity",
                                        "AlterDate",
                                        "ArticleDate",
                                        "RowID"
                                Case Else
                                    If colDef.ReplaceWhenUpdating = 0 AndAlso
                                        colDef.ForArticles = 1 Then
                                        If SpecialFieldsUsed.ContainsKey(colDef.ColumnId) Then
                                            descr &= ControlChars.NewLine & "-" & colDef.ShownNameNoSlash
                                        End If
                                    End If
                            End Select
                        Next
                        ' Quantity is listed when the image brought a positive first quantity or
                        ' when any other column is listed.
                        If ExistingQuan Or descr <> "" Then
                            descr &= ControlChars.NewLine & "-" & VarColsMinutes("Quantity").ShownNameNoSlash
                        End If
                        ' The default is to keep everything. In update-sets mode AskKeepFields
                        ' comes from KeepUpdateWhenBlankFields, and no dialog is shown.
                        Dim AskKeepFields As Boolean = True,
                            KeepAllDescriptionFields As Boolean = True
                        If ForUpdateSets Then
                            AskKeepFields = KeepUpdateWhenBlankFields
                        End If
                        ' The dialog appears only for an interactive paste with something to list.
                        ' It is never shown for ForCtrlW or update-sets calls.
                        If descr <> "" AndAlso
                            Not ForCtrlW AndAlso
                            Not ForUpdateSets Then
                            Dim frm As New frmKeepFields(String.Format(My.Resources.Resources.DoYouWishToKeepDataSerts, descr), False)
                            frm.ShowDialog()
                            ' Each answer sets the two flags. RedCross rolls back the whole
                            ' transaction, including the deletion and the new group, and returns
                            ' False.
                            Select Case frm.Answer
                                Case frmKeepFields.result.KeepAll
                                    AskKeepFields = True
                                    KeepAllDescriptionFields = True
                                Case frmKeepFields.result.KeepOnlyQuantities
                                    AskKeepFields = False
                                    KeepAllDescriptionFields = True
                                Case frmKeepFields.result.ReplaceAll
                                    AskKeepFields = False
                                    KeepAllDescriptionFields = False
                                Case frmKeepFields.result.RedCross
                                    frm.Dispose()
                                    clUndo.RollBackTransaction()
                                    Return False
                            End Select
                            frm.Dispose()
                        End If
                        ' Collects the backed-up columns whose old value must give way to the new
                        ' group's value. Removal happens in a second loop because a Dictionary
                        ' cannot be changed while its Keys are being enumerated.
                        Dim KeysToRemove As New List(Of String)
                        For Each ColDefName As String In BackupOldFields.Keys
                            Dim colDef As QDAPI.ColumnDefiner = VarColsMinutes(ColDefName)
                            Select Case colDef.ColumnId
                                Case "AlterDate",
                                        "ArticleDate",
                                        "RowID"
                                    ' won't be updated or seen in SpecialFieldsUsed
                                Case QuantityRep,
                                        "QuantityPerUnit"
                                    If Not KeepAllDescriptionFields Then KeysToRemove.Add(ColDefName)
                                ' Set structure always comes from the new group.
                                Case "SetDepth",
                                        "IsGroupHeader"
                                    KeysToRemove.Add(ColDefName)
                                Case Else
                                    ' In keep mode, only filled columns flagged
                                    ' ReplaceWhenUpdating 1 are dropped. Otherwise every filled
                                    ' column is dropped unless it is flagged 2. For example, a
                                    ' filled column flagged 0 keeps its old value in keep mode and
                                    ' loses it in replace mode.
                                    If AskKeepFields Then
                                        If colDef.ReplaceWhenUpdating = 1 AndAlso
                                            SpecialFieldsUsed.ContainsKey(colDef.ColumnId) Then
                                            KeysToRemove.Add(ColDefName)
                                        End If
                                    Else
                                        If colDef.ReplaceWhenUpdating <> 2 AndAlso
                                            SpecialFieldsUsed.ContainsKey(colDef.ColumnId) Then
                                            KeysToRemove.Add(ColDefName)
                                        End If
                                    End If
                            End Select
                        Next
                        For Each ColDefName As String In KeysToRemove
                            BackupOldFields.Remove(ColDefName)
                        Next
                        ' Outside ForCtrlW every surviving key is copied. With ForCtrlW an old
                        ' value is skipped when it is Nothing, equals the column default, is empty
                        ' for the three kind-ID columns, or is a date in 1900 or earlier.
                        ' InternalArticleName is also skipped when the new group already gave it a
                        ' non-empty value. Only entry 0 of each column is used.
                        Dim ForCtrlWFromOtherDTB As New Dictionary(Of String, Object)
                        For Each ColDefName As String In BackupOldFields.Keys
                            If ForCtrlW AndAlso VarColsMinutes.ContainsKey(ColDefName) Then
                                If OldFields(ColDefName)(0) Is Nothing Then Continue For
                                Dim colDef As QDAPI.ColumnDefiner = VarColsMinutes(ColDefName)
                                If ColDefName = "InternalArticleName" AndAlso
                                    SpecialFieldsUsed.ContainsKey(ColDefName) AndAlso
                                    SpecialFieldsUsed(ColDefName) <> "" Then Continue For
                                Select Case colDef.FieldFormat
                                    Case Ixdaza.CommonApi.FieldFormat.Text
                                        If OldFields(ColDefName)(0).ToString = colDef.DefaultValueTextField Then Continue For
                                        If OldFields(ColDefName)(0).ToString = "" Then
                                            If colDef.HardColumnName = "MaterialKindID" OrElse
                                                colDef.HardColumnName = "TimeKindID" OrElse
                                                colDef.HardColumnName = "PlannerKindID" Then
                                                Continue For
                                            End If
                                        End If
                                    Case Ixdaza.CommonApi.FieldFormat.Number, Ixdaza.CommonApi.FieldFormat.PercentageBetween0And1
                                        If OldFields(ColDefName)(0) = colDef.DefaultValueNumericField Then Continue For
                                    Case Ixdaza.CommonApi.FieldFormat.Date
                                        If CDate(OldFields(ColDefName)(0)).Year <= 1900 Then Continue For
                                End Select
                            End If
                            ForCtrlWFromOtherDTB.Add(ColDefName, OldFields(ColDefName)(0))
                        Next

                        ' Writes the kept old values onto line linenr, the first row of the new
                        ' group.
                        estimate.WriteRowInfo(ForCtrlWFromOtherDTB, taskindex, linenr,
                                              False, True, True, False, False)
                    End If
                End If
            End If
            ' A failed CreateGroup undoes everything, including the deletion of the overwritten
            ' rows.
            If LastLineNr = -1 Then
                clUndo.RollBackTransaction()
                Return False
            End If
            clUndo.GeneralRowsInserted(taskindex, linenr, LastLineNr)
            OldNrOfRows += (LastLineNr - linenr + 1)
            AdaptStoredLastLineNr(OldNrOfRows)
            clUndo.CommitTransaction(Nothing)
        Catch ex As Exception
            clUndo.RollBackTransaction()
            MyError(ex, True)
            Return False
        End Try
        ' In update-sets mode the repaint, selection and recompute are left to the caller.
        If Not ForUpdateSets Then
            RepaintView(False)
            If ActualViewType = ViewType.Hat Then frmEstimate.RepaintTreeView4()
            ' If just one new set was created below the selected: don't select anymore
            For rw As Integer = wbView.ActiveCell.Row + 1 To LastRow
                Dim lnr As Integer = GetLineNr(rw)
                If lnr > LastLineNr OrElse lnr <= 1 Then
                    wbView.RangeSelection = wsheet.Cells(wbView.ActiveCell.Row, 0, rw - 1, Maxcol)
                    Exit For
                End If
            Next
            ' Warns only when a quantity changed on a line past the new group and the
            ' MergeQuantities option is set.
            If QuantityChanged AndAlso QuantityChangedLineNr > LastLineNr Then
                If estimate.EditingOptions.GetFlag(clEditingOptions.FL.MergeQuantities) Then MsgBox(My.Resources.Resources.YouHaveMergedTwoSets, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            End If
            frmEstimate.ComputeAllIfNeeded()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Inserts one new row per minute under the task of the row above the active cell, copying its
    ''' fields and text attributes. It returns False when the transaction fails.
    ''' </summary>
    Friend Function InsertDataToMinutes(MinutesImage As QDAPI.Estimate.ImportMinutesImage,
                                       MustImportArticles As Boolean,
                                       MustComputeCosts As Boolean) As Boolean
        Dim activeCell As SpreadsheetGear.IRange = wbView.ActiveCell
        ' Collapses the selection to the active cell before inserting.
        wbView.RangeSelection = activeCell
        Dim ParentTaskId As String = GetParentTaskId(activeCell.Row - 1)
        Dim Nr As Integer, position As Integer = 0
        Nr = GetLineNrAndPosition(activeCell.Row, position)
        If Nr < 0 Then
            Nr = GetLineNrAndPosition(activeCell.Row - 1, 0)
        Else
            Nr -= 1
        End If
        If MinutesImage.Minutes.Count > 0 Then
            Try
                clUndo.BeginTransaction(My.Resources.Resources.Undo_InsertArticles, GetPositionInfo, True)
                ' Blank rows are inserted first and then filled one by one at Nr + i + 1. Style
                ' flags are passed as 1 or 0.
                clUndo.InsertRowsIntoDetail(ParentTaskId, Nr, MinutesImage.Minutes.Count, QDAPI.Estimate.InsertRowMode.Insert)
                For i As Integer = 0 To MinutesImage.Minutes.Count - 1
                    With MinutesImage.Minutes(i)
                        clUndo.WriteRowInfo(.Fields, ParentTaskId, Nr + i + 1, False, False, False, False)
                        estimate.SetAttributesOnRow(ParentTaskId, Nr + i + 1, Nr + i + 1,
                                                If(.DescriptionFieldBold, 1, 0), If(.DescriptionFieldItalic, 1, 0),
                                                If(.DescriptionFieldUnderline, 1, 0), If(.DescriptionFieldStrikethrough, 1, 0))
                    End With
                Next
                Dim StartLineNr As Integer = Nr + 1
                Dim EndLineNr As Integer = Nr + MinutesImage.Minutes.Count
                ' UpdateMode adds up the bits to 2 + 4 + 8 + 16 = 30. An error here is only
                ' reported and does not roll back, so the inserted rows are still committed.
                If MustImportArticles Then
                    Try
                        Dim PrevFields As Dictionary(Of String, Object) = frmEstimate.MatchingEstimate.GetAllArticleFields
                        Dim UpdateMode As Integer = 2 'articles only
                        UpdateMode += 4  'motions
                        UpdateMode += 8  'work forces
                        UpdateMode += 16 ' mois d'études
                        frmEstimate.MatchingEstimate.UpdateRows(ParentTaskId,
                                                                StartLineNr, EndLineNr, PrevFields, UpdateMode,
                                                                Nothing, AddressOf ContinueUpdate)
                    Catch ex As Exception
                        MyError(ex, True)
                    End Try
                End If
                If MustComputeCosts Then
                    ' Costs are computed inside the transaction, before commit.
                    frmEstimate.MatchingEstimate.ComputeTask(ParentTaskId)
                End If
                clUndo.GeneralRowsInserted(ParentTaskId, StartLineNr, EndLineNr)
                AdaptStoredLastLineNr(MinutesImage.Minutes.Count)
                clUndo.CommitTransaction(Nothing)
                RepaintView(False)
                If ActualViewType = ViewType.Hat Then frmEstimate.RepaintTreeView4()
                ' Selects the new rows, starting at the active row and spanning one grid row per
                ' inserted minute.
                wbView.RangeSelection = wsheet.Cells(activeCell.Row, 0, activeCell.Row + MinutesImage.Minutes.Count - 1, Maxcol)
            Catch ex As Exception
                clUndo.RollBackTransaction()
                MyError(ex, True)
                Return False
            End Try
            Return True
        End If
    End Function

    ''' <summary>
    ''' Callback for UpdateRows. It ignores its arguments and returns True on every call.
    ''' </summary>
    Private Function ContinueUpdate(drow As DataRow, ErrorNumber As Integer, DbaseFullName As String,
                                   CurrentRow As Integer, LastRow As Boolean, IdentifyOn As Integer) As Boolean
        Return True
    End Function

End Class
End Namespace
