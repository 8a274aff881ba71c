' Implements editing commands on minute rows of an estimate: copying a selected row or set into
' the estimate's own database, grouping and ungrouping rows, and raising set depth. Each command
' first validates the selection with CheckSelection. It then widens it with ExpandSelection and
' makes its change inside a clUndo transaction. WriteRowInfoBegin snapshots the rows before the
' change, and the transaction is committed on success or rolled back on failure. The view is
' repainted afterwards. Set depths are read straight from the SQLite Minutes table, filtered by
' the current progress statement and task index. GetLastAffectedLineInSet works out how far below
' the selection a depth change reaches, so the undo snapshot covers those rows as well.
Imports Quick_Devis.NET.NET_DLL
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear
Imports System.Data.SQLite
Imports Microsoft.Office.Interop
Imports System.Security.Cryptography
Imports SpreadsheetGear.Tools

Namespace Quick_Devis.NET
Partial Public Class clMinutes
    Implements MelneRia.IEditColumns

    ''' <summary>
    ''' Stores the selected row, or the selected set with its subsets, as a new article in the
    ''' estimate's database under a short name the user chooses. It then reselects the stored block
    ''' in the sheet.
    ''' </summary>
    Friend Sub MoveSelectionToDatabaseOfEstimate()
        Dim TaskIndex = ""
        Dim LineNumber, Nrlines As Integer
        ' CheckSelection fills TaskIndex, LineNumber and Nrlines by reference, and ExpandSelection
        ' may widen them before any row is read.
        If CheckSelection(TaskIndex, LineNumber, Nrlines) = TypeOfSelection.Wrong Then
            MsgBox(My.Resources.Minutes_Msg_SelectedLinesMustBeMinutes, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.WrongSelection)
            Exit Sub
        End If
        ExpandSelection(TaskIndex, LineNumber, Nrlines)

        ' The key is added before the call so that the indexer reads below always find it. Only
        ' the value that GetRowInfo leaves there is used.
        Dim DicCarac As New Dictionary(Of String, Object)
        DicCarac.Add("ReferenceToInternalArticle", "")
        estimate.GetRowInfo(TaskIndex, LineNumber, QDAPI.Estimate.GetRowInfoMode.CompleteWithSubCarac, DicCarac)


        ' Both Nothing and a non-empty reference refuse the move, so only a first row whose
        ' reference is an empty string can be stored.
        If Not IsNothing(DicCarac("ReferenceToInternalArticle")) Then
            If DicCarac("ReferenceToInternalArticle") <> "" Then
                MsgBox(My.Resources.FirstRowComesFromTheBaseYet, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.WrongSelection)
                Exit Sub
            End If
        Else
            MsgBox(My.Resources.FirstRowComesFromTheBaseYet, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.WrongSelection)
            Exit Sub
        End If
        Dim SubsetClosingtLine As Integer = 0
        ' A selection of several lines must start on a set header, with a first-line depth above
        ' zero and a second line exactly one level deeper. Depths 1 then 2 pass, while 1 then 1,
        ' or 0 then 1, are refused.
        If Nrlines <> 1 Then
            Dim DicSetDepth As New Dictionary(Of String, Object)
            DicSetDepth.Add("SetDepth", Nothing)
            estimate.GetRowInfo(TaskIndex, LineNumber, QDAPI.Estimate.GetRowInfoMode.CompleteWithSubCarac, DicSetDepth)
            Dim DepthFirstLine As Integer = DicSetDepth("SetDepth")
            estimate.GetRowInfo(TaskIndex, LineNumber + 1, QDAPI.Estimate.GetRowInfoMode.CompleteWithSubCarac, DicSetDepth)
            Dim DepthSecondLine As Integer = DicSetDepth("SetDepth")
            If DepthFirstLine <> DepthSecondLine - 1 OrElse DepthFirstLine <= 0 Then
                MsgBox(My.Resources.NeedSingleLineOrConsistentSet, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.WrongSelection)
                Exit Sub
            End If
            'Get starttask ID

            Dim LastSelectedLine As Object = LineNumber + Nrlines - 1
            ' The set is located from the row ID of the last selected line, and GetCurrentSetInfo
            ' reports its first, last and closing lines through the ByRef arguments.
            Dim startTaskID As Long = estimate.GetRowID(TaskIndex, LastSelectedLine)
            Dim firstSetRowNumber, lastSetRowNumber, SetClosingLine As Integer

            firstSetRowNumber = 0 : lastSetRowNumber = 0 : SetClosingLine = 0
            Dim rate As Double : rate = 1
            Dim redirectiontaskid As String : redirectiontaskid = ""
            Dim ListOfSubsets As New List(Of String)()
            Dim SpecialInfo As New QDAPI.Estimate.SpecialinfoOnSetForTooltip
            If estimate.GetCurrentSetInfo(startTaskID, firstSetRowNumber, lastSetRowNumber, SetClosingLine, rate,
                                          False, redirectiontaskid, ListOfSubsets, SpecialInfo) Then
                ' The move goes on only when the reported closing line is not below the first
                ' selected line. The depth at that closing line then gives SubsetClosingtLine,
                ' which is handed to MoveToDatabaseOfEstimate.
                If SetClosingLine <= LineNumber Then
                    estimate.GetRowInfo(TaskIndex, SetClosingLine, QDAPI.Estimate.GetRowInfoMode.CompleteWithSubCarac, DicSetDepth)
                    Dim LastLineSetdepth As Integer = DicSetDepth("SetDepth")
                    SubsetClosingtLine = estimate.GetLastLineOfSet(LastLineSetdepth, TaskIndex, SetClosingLine)
                Else
                    MsgBox(My.Resources.NeedSingleLineOrConsistentSet, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.WrongSelection)
                    Exit Sub
                End If
            Else
                MsgBox(My.Resources.NeedSingleLineOrConsistentSet, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.WrongSelection)
                Exit Sub
            End If

        End If

        Dim ShortName As String

        ' An empty answer, which includes pressing Cancel, ends the command without changes.
        ShortName = InputBox(My.Resources.GiveAShortName, My.Resources.ShortNameInDb)
        If ShortName = "" Then Exit Sub

        ' The user is asked again until the name is not yet in the base or the prompt is
        ' cancelled. A duplicate name is therefore never passed on.
        Do While CheckIfArticleExistsInBase(ShortName)
            MsgBox(String.Format(My.Resources.TheNameInDbAlreadyExist, ShortName, vbCrLf), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.NameAlreadyExistsInBase)
            Dim ShortName2 As String = InputBox(My.Resources.GiveAShortName, My.Resources.ShortNameInDb)
            If ShortName2 = "" Then
                Exit Sub
            Else
                ShortName = ShortName2
            End If
        Loop

        ' Only a positive result proceeds. Zero or a negative value ends the command without a
        ' message from this method.
        Dim DbToMoveTo As Integer = frmEstimate.MatchingEstimate.ensureCanMoveToDbOfEstimate(TaskIndex)

        If DbToMoveTo > 0 Then

            clUndo.BeginTransaction(My.Resources.MoveToDatabaseOfEstimate, GetPositionInfo(), True)

            Dim HasReussi As Boolean = False

            Try
                ' The rows are snapshotted before the move. A False result from the move rolls
                ' back and exits before any repaint or reselection.
                clUndo.WriteRowInfoBegin(TaskIndex, LineNumber, Nrlines)
                If Not clUndo.MoveToDatabaseOfEstimate(TaskIndex, DbToMoveTo, ShortName, LineNumber, Nrlines, False, SubsetClosingtLine) Then
                    clUndo.RollBackTransaction()
                    Exit Sub
                End If
                clUndo.CommitTransaction()
                HasReussi = True
            Catch ex As Exception
                ' Any exception undoes the transaction and shows the exception text under the
                ' fixed heading. The view is not repainted in that case.
                clUndo.RollBackTransaction()
                MsgBox(My.Resources.CannotMoveRowsToBase & vbCrLf & vbCrLf & ex.Message)
            End Try

            If HasReussi Then
                ' The task is recomputed with the fixed flag string before the views are
                ' repainted, so the repaint shows the new totals.
                estimate.ComputeTask("YYYYYYYYYYYYYYYYYYYYYYYY", False)
                wbView.RangeSelection = wbView.ActiveCell.EntireRow
                If Not estimate.DbaseTree Is Nothing Then frmEstimate.RepaintTreeView3()
                RepaintView()
                If ActualViewType = ViewType.Hat Then frmEstimate.RepaintTreeView4()

                ' The stored block is found again in the sheet by scanning from row 3 for column
                ' 1001 holding the task index and column 1002 holding the first line number. Rows
                ' directly below whose column 1002 holds 100000 count as part of that block, so
                ' the selection covers them too.
                Dim LastRow As Integer = wbView.ActiveWorksheet.UsedRange.RowCount - 1
                For FirstLine As Integer = 3 To LastRow
                    If wbView.ActiveWorksheet.Cells(FirstLine, 1001).Text = TaskIndex AndAlso wbView.ActiveWorksheet.Cells(FirstLine, 1002).Value = LineNumber Then

                        Dim LastOfSet As Integer = FirstLine
                        For ix As Integer = FirstLine + 1 To wbView.ActiveWorksheet.UsedRange.RowCount - 1
                            If wbView.ActiveWorksheet.Cells(ix, 1002).Value <> 100000 Then
                                Exit For
                            End If
                            LastOfSet = ix
                        Next

                        wbView.RangeSelection = wbView.ActiveWorksheet.Range(FirstLine, 0, LastOfSet, 0).EntireRow
                        Exit For
                    End If
                Next

            End If

        End If


    End Sub

    ''' <summary>
    ''' Marks the selected minute rows as a group through clUndo.SetStatusOfGroup with False, as one
    ''' undoable step. This is refused in the database view and on rows partly taken from the base.
    ''' </summary>
    Friend Sub GroupRows()
        Dim TaskIndex As String = ""
        If ActualViewType = ViewType.Database Then
            MsgBox(My.Resources.Minutes_Msg_NoGroupingInBase, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            Exit Sub
        End If
        Dim LineNumber, Nrlines As Integer
        Dim Selectiontype = CheckSelection(TaskIndex, LineNumber, Nrlines)
        If Selectiontype = TypeOfSelection.FromBasePartial Then
            MsgBox(My.Resources.Minutes_Msg_NotAllowedOnRowsFromBase, (MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly), My.Resources.WrongSelection)
            Exit Sub
        ElseIf Selectiontype = TypeOfSelection.Wrong Then
            MsgBox(My.Resources.Minutes_Msg_SelectedLinesMustBeMinutes, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.WrongSelection)
            Exit Sub
        End If
        ExpandSelection(TaskIndex, LineNumber, Nrlines)
        ' WriteRowInfoBegin and WriteRowInfoEnd bracket the status change with the same row range,
        ' so undo can restore the rows exactly.
        clUndo.BeginTransaction(My.Resources.ContextMenu_GroupRows, GetPositionInfo(), True)
        Try
            clUndo.WriteRowInfoBegin(TaskIndex, LineNumber, Nrlines, False, False)
            clUndo.SetStatusOfGroup(TaskIndex, LineNumber, LineNumber + Nrlines - 1, False)
            clUndo.WriteRowInfoEnd(TaskIndex, LineNumber, Nrlines)
            clUndo.CommitTransaction()
        Catch ex As Exception
            ' Any exception is rolled back and reported, and the view is repainted either way.
            clUndo.RollBackTransaction()
            MyError(ex)
        End Try

        ' The repaint runs after both commit and rollback, so the sheet always reflects the data
        ' after the attempt.
        RepaintView()
        If ActualViewType = ViewType.Hat Then frmEstimate.RepaintTreeView4()

    End Sub

    ''' <summary>
    ''' Mirrors GroupRows but passes True to SetStatusOfGroup. Unlike GroupRows it has no
    ''' database-view check.
    ''' </summary>
    Friend Sub UngroupRows()
        Dim TaskIndex As String = ""
        Dim LineNumber, Nrlines As Integer
        Dim SelectionType As TypeOfSelection = CheckSelection(TaskIndex, LineNumber, Nrlines)
        If SelectionType = TypeOfSelection.FromBasePartial Then
            MsgBox(My.Resources.Minutes_Msg_NotAllowedOnRowsFromBase, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.General_Warning)
            Exit Sub
        ElseIf SelectionType = TypeOfSelection.Wrong Then
            MsgBox(My.Resources.Minutes_Msg_SelectedLinesMustBeMinutes, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.General_Warning)
            Exit Sub
        End If
        ExpandSelection(TaskIndex, LineNumber, Nrlines)
        clUndo.BeginTransaction(My.Resources.ContextMenu_UngroupRows, GetPositionInfo(), True)
        Try
            clUndo.WriteRowInfoBegin(TaskIndex, LineNumber, Nrlines, False, False)
            clUndo.SetStatusOfGroup(TaskIndex, LineNumber, LineNumber + Nrlines - 1, True)
            clUndo.WriteRowInfoEnd(TaskIndex, LineNumber, Nrlines)
            clUndo.CommitTransaction()
        Catch ex As Exception
            clUndo.RollBackTransaction()
            MyError(ex)
        End Try

        RepaintView()
        If ActualViewType = ViewType.Hat Then frmEstimate.RepaintTreeView4()

    End Sub


    ''' <summary>
    ''' Pushes the selected rows one set level deeper. When no selected row is deeper than 1, the
    ''' selection becomes a new set one level below its first line. Otherwise the existing depths
    ''' are shifted by ChangeSetDepth.
    ''' </summary>
    Friend Sub IncreaseDepth()
        Dim TaskIndex = ""
        Dim LineNumber, Nrlines As Integer

        Select Case CheckSelection(TaskIndex, LineNumber, Nrlines)
            Case TypeOfSelection.FromBasePartial
                MsgBox(My.Resources.Minutes_Msg_NotAllowedOnRowsFromBase, (MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly), My.Resources.General_Warning)
                Exit Sub
            Case TypeOfSelection.Wrong
                MsgBox(My.Resources.Minutes_Msg_SelectedLinesMustBeMinutes, (MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly), My.Resources.General_Warning)
                Exit Sub
        End Select

        ExpandSelection(TaskIndex, LineNumber, Nrlines)

        'If setdepth > 1 then do not ask for RAZ Qty
        Dim askRAZQuantity As Boolean = False
        ' One query returns both the highest set depth and the highest quantity per unit over the
        ' selected line range.
        Dim Cmd As New SQLiteCommand("Select MAX(SetDepth) as MaxDepth, MAX(QuantityPerUnit) as MaxQty from Minutes where ProgressStatementItBelongs = @ProgressStatement AND TaskIndex = @TaskIndex and LineNumber >= @FirstLine and LineNumber <= @LastLine", estimate.EstimateConnection)
        Cmd.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
        Cmd.Parameters.AddWithValue("@TaskIndex", TaskIndex)
        Cmd.Parameters.AddWithValue("@FirstLine", LineNumber)
        Cmd.Parameters.AddWithValue("@LastLine", LineNumber + Nrlines - 1)
        Dim dr As SQLiteDataReader = Cmd.ExecuteReader
        dr.Read()

        Dim selectionMaxDepth As Integer = dr("MaxDepth")
        Dim selectionMaxQty As Double = dr("MaxQty")
        dr.Close()

        Dim setDepthOfFirstLine As Integer = 0
        If selectionMaxDepth <= 1 Then
            'get setdepth of first line
            Cmd.CommandText = "Select SetDepth from Minutes where ProgressStatementItBelongs = @ProgressStatement AND TaskIndex = @TaskIndex and LineNumber = @FirstLine"
            Cmd.Parameters.Clear()
            Cmd.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
            Cmd.Parameters.AddWithValue("@TaskIndex", TaskIndex)
            Cmd.Parameters.AddWithValue("@FirstLine", LineNumber)

            ' When the first line has no stored depth, setDepthOfFirstLine stays 0 and the new set
            ' is created at depth 1.
            Dim result As Object = Cmd.ExecuteScalar()

            If Not result Is Nothing AndAlso Not IsDBNull(result) Then
                setDepthOfFirstLine = result
            End If

            ' The user is asked about resetting quantities only when some selected row has a
            ' non-zero quantity. If all quantities are zero, the reset flag is set without asking.
            If selectionMaxQty <> 0 Then
                If MsgBox(String.Format(My.Resources.Minutes_Msg_AdjustQtyPerUnit, My.Resources.Field_QuantityPerUnit, My.Resources.Field_Quantity), (CType(MsgBoxStyle.YesNo + MsgBoxStyle.Question, MsgBoxStyle)), My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                    askRAZQuantity = True
                End If
            Else
                askRAZQuantity = True 'Quantity is yet zero! no need to ask it is already zero....
            End If

        End If
        Cmd.Dispose()

        ' The sheet is unprotected for the edit, and the Finally block protects it again whatever
        ' the outcome.
        frmEstimate.UnprotectBOQ()
        clUndo.BeginTransaction(My.Resources.ContextMenu_IncreaseDepth, GetPositionInfo(), True)
        Try
            Dim LastAffectedLine As Integer = LineNumber + Nrlines - 1
            LastAffectedLine = Math.Max(LastAffectedLine, GetLastAffectedLineInSet(CheckMode.Increase, TaskIndex, LineNumber, Nrlines))
            clUndo.WriteRowInfoBegin(TaskIndex, LineNumber, LastAffectedLine - LineNumber + 1, False, False)
            If selectionMaxDepth <= 1 Then
                clUndo.SetStatusOfSet(TaskIndex, LineNumber, LineNumber + Nrlines - 1, setDepthOfFirstLine + 1, askRAZQuantity)
            Else
                clUndo.ChangeSetDepth(TaskIndex, LineNumber, LineNumber + Nrlines - 1, True)
            End If


            clUndo.WriteRowInfoEnd(TaskIndex, LineNumber, Nrlines)
            clUndo.CommitTransaction()
            ' After commit, each selected sheet row is refreshed from the data. Sheet rows whose
            ' line number is 0 or below, or equals 100000, are skipped.
            For RowNumber As Integer = wbView.RangeSelection.Row To wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1
                Dim Line As Integer = GetLineNr(RowNumber)
                If Not Line <= 0 And Not Line = 100000 Then AdaptChangedRow(TaskIndex, Line, RowNumber)
            Next
            Adaptstructure()
        Catch ex As QDAPI.QDAPIException
            clUndo.RollBackTransaction()


            If ex.ContainsErrorNumber(30178) Then
                'Maximum set depth reached. Cannot increase set depth.
                MsgBox(My.Resources.CannotIncreaseSetDepthBecauseMaxReached, (MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly), My.Resources.General_Warning)
            Else
                MyError(ex)
            End If
        Catch ex As Exception
            clUndo.RollBackTransaction()
            MyError(ex)
        Finally
            frmEstimate.ProtectBOQ()
        End Try

        RepaintView()
    End Sub

    ''' <summary>
    ''' Returns the last line number that a depth change, removal or paste starting at FirstLine
    ''' carries along below the selection, or 0 when nothing follows. It walks the rows above to
    ''' find the reference depth, then scans downward while the depths keep continuing the set.
    ''' </summary>
    Private Function GetLastAffectedLineInSet(ByVal CheckMode As CheckMode, ByVal taskindex As String, ByVal FirstLine As Integer, ByVal Nrlines As Integer) As Integer
        Dim LastCheckedLine As Integer
        Dim SearchFirstLine As Integer
        Dim SearchLastLine As Integer
        Dim Position2Change As Integer
        Dim ModifySearchRange As Integer
        Dim AvoidFirstLineStart As Integer = 0
        Dim AvoidFirstLineEnd As Integer = 0

        ' Each mode picks the line range read in the first pass, the depth values that stop that
        ' pass, and the shift applied to the depths found.
        Select Case CheckMode
            Case clMinutes.CheckMode.Decrease
                SearchFirstLine = 1
                SearchLastLine = 2
                Position2Change = FirstLine
                LastCheckedLine = FirstLine + Nrlines - 1
                ModifySearchRange = -1 'If invoke commando with lastline = 2 then search from line 1 to 3
            Case clMinutes.CheckMode.Increase
                SearchFirstLine = -1
                SearchLastLine = 0
                Position2Change = FirstLine
                LastCheckedLine = FirstLine + Nrlines - 1
                ModifySearchRange = 1
            Case clMinutes.CheckMode.RemoveRows
                SearchFirstLine = 0
                SearchLastLine = 1
                Position2Change = 0
                LastCheckedLine = FirstLine - 1
                ModifySearchRange = 0
                AvoidFirstLineStart = FirstLine
                AvoidFirstLineEnd = FirstLine + Nrlines - 1
            Case clMinutes.CheckMode.PasteRows
                ' For a paste with more than one column selected, the range ends Nrlines past
                ' FirstLine; otherwise it is FirstLine alone.
                If wbView.RangeSelection.ColumnCount > 1 Then
                    LastCheckedLine = FirstLine + Nrlines
                Else
                    LastCheckedLine = FirstLine
                End If
                Position2Change = LastCheckedLine
            Case clMinutes.CheckMode.AdaptSetDepth
                Position2Change = 0
                LastCheckedLine = FirstLine + Nrlines
            Case clMinutes.CheckMode.NoAction
                Position2Change = 0
                LastCheckedLine = FirstLine
        End Select

        Dim FirstRecord As Boolean = True
        Dim SetDepth As String = ""

        'If row is removed then it is possible that the first line in the selection is part 
        'of the last set directly before selection, the check should start above selection in this case
        Dim Cmd As New SQLiteCommand("Select LineNumber, SetDepth, ReferenceToInternalArticle from Minutes " _
                                                   & "where ProgressStatementItBelongs = @ProgressStatement AND TaskIndex" _
                                                   & " = @TaskIndex and LineNumber >= @FirstLine and LineNumber <= " _
                                                   & "@LastLine ORDER BY LineNumber DESC", estimate.EstimateConnection)
        ' Rows come back with the highest line first, and column 0 is LineNumber, 1 is SetDepth
        ' and 2 is ReferenceToInternalArticle.
        Cmd.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
        Cmd.Parameters.AddWithValue("@TaskIndex", taskindex)
        Cmd.Parameters.AddWithValue("@FirstLine", Position2Change)
        Cmd.Parameters.AddWithValue("@LastLine", LastCheckedLine)
        Dim DtrSubs As SQLiteDataReader = Cmd.ExecuteReader()
        Dim FirstCheckLine, LastCheckLine, DepthOfFirstRecord As Integer

        While DtrSubs.Read()
            If FirstRecord Then
                ' FirstCheckLine, LastCheckLine and DepthOfFirstRecord hold set depths, not line
                ' numbers, and SetDepth holds the reference text of the highest line. Paste, adapt
                ' and no-action modes stop after this first row.
                FirstCheckLine = DtrSubs(1)
                SetDepth = DtrSubs(2).ToString
                LastCheckLine = FirstCheckLine
                DepthOfFirstRecord = LastCheckLine
                FirstRecord = False
                'Only continue while loop if setlines of selection
                'Otherwise loop is only entered in case of DeleteRows
                If Not (CheckMode = clMinutes.CheckMode.PasteRows Or CheckMode = clMinutes.CheckMode.AdaptSetDepth Or CheckMode = clMinutes.CheckMode.NoAction) Then
                Else
                    Exit While
                End If
            End If
            Dim NewSetDepthCheckLine As Integer = DtrSubs(1)
            ' The upward walk stops when a row's depth is more than one below the row under it, or
            ' equals SearchFirstLine. FirstCheckLine keeps the smallest depth seen, and the walk
            ' also stops once that equals SearchLastLine, which is 0 for Increase.
            If NewSetDepthCheckLine < LastCheckLine - 1 Or NewSetDepthCheckLine = SearchFirstLine Then Exit While
            If NewSetDepthCheckLine < FirstCheckLine Then
                Dim newSetDepthoOfNewSetDepthCheckLine As Integer = DtrSubs(0)
                FirstCheckLine = NewSetDepthCheckLine
                If FirstCheckLine = SearchLastLine Then Exit While
            End If
            LastCheckLine = NewSetDepthCheckLine
        End While
        DtrSubs.Close()


        'Constants for this function ONLY :
        Const MaxLines As Integer = 20 'Maximale lengte eerste tabel voor set structuur

        ' The array is indexed by depth and records whether the row last accepted at that depth
        ' carries an article reference. It is grown by 20 whenever a depth exceeds its bound.
        Dim blnHatStijgtMee(MaxLines) As Boolean
        Dim TotalLines As Integer
        Dim CurrentTotalLines As Integer = LastCheckedLine
        Dim CurrentSetDepth As Integer = FirstCheckLine
        Dim CurrentLine As Integer = DepthOfFirstRecord

        ' For Increase, both the smallest depth and the depth of the highest row are raised by
        ' one, and for Decrease they are lowered by one, never below zero.
        Select Case CheckMode
            Case clMinutes.CheckMode.Decrease, clMinutes.CheckMode.Increase, clMinutes.CheckMode.RemoveRows
                CurrentSetDepth = Math.Max(0, CurrentSetDepth + ModifySearchRange)
                CurrentLine = Math.Max(0, CurrentLine + ModifySearchRange)
            Case clMinutes.CheckMode.PasteRows, clMinutes.CheckMode.AdaptSetDepth
                CurrentSetDepth = 1
                ' For paste and adapt, a highest row at depth 1 or less means no set continues, so
                ' 0 is returned.
                If CurrentLine <= 1 Then
                    TotalLines = 0
                    Return TotalLines
                End If
        End Select
        If UBound(blnHatStijgtMee) < CurrentSetDepth Then ReDim Preserve blnHatStijgtMee(CurrentSetDepth + 20)
        blnHatStijgtMee(CurrentSetDepth) = If(SetDepth = "", 0, 1)
        ' A reference depth of 0 ends the search, and the result is simply the last line of the
        ' checked range.
        If CurrentSetDepth = 0 Then
            TotalLines = CurrentTotalLines
            Return TotalLines
        End If


        ' The second pass reads every line after the checked range in ascending order.
        Cmd.CommandText = "Select LineNumber, SetDepth, ReferenceToInternalArticle from Minutes where ProgressStatementItBelongs = @ProgressStatement AND TaskIndex = @TaskIndex and LineNumber > @FirstLine ORDER BY LineNumber"
        Cmd.Parameters.Clear()
        Cmd.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
        Cmd.Parameters.AddWithValue("@TaskIndex", taskindex)
        Cmd.Parameters.AddWithValue("@FirstLine", CurrentTotalLines)
        DtrSubs = Cmd.ExecuteReader()
        If DtrSubs.HasRows Then
            While DtrSubs.Read()
                Dim k As Integer = DtrSubs(0)
                Dim j As Integer = DtrSubs(1)
                Dim l As Boolean = If(DtrSubs(2).ToString = "", 0, 1)
                ' Lines inside the avoid range are skipped without ending the scan. Only
                ' RemoveRows sets a non-zero range.
                If k >= AvoidFirstLineStart And k <= AvoidFirstLineEnd Then
                Else
                    ' The scan ends at a row no deeper than the reference depth, or more than one
                    ' level deeper than the previous accepted row. It also ends when the level
                    ' above carries a reference and the row is not a 100000 line, or when such a
                    ' row steps deeper.
                    If j <= CurrentSetDepth OrElse j > CurrentLine + 1 OrElse (blnHatStijgtMee(j - 1) AndAlso k <> 100000) OrElse (j > CurrentLine And blnHatStijgtMee(j - 1)) Then Exit While
                    CurrentTotalLines = k
                    CurrentLine = j
                    If UBound(blnHatStijgtMee) < CurrentLine Then ReDim Preserve blnHatStijgtMee(CurrentLine + 20)
                    blnHatStijgtMee(CurrentLine) = l
                End If
            End While
            DtrSubs.Close()
            TotalLines = CurrentTotalLines
        Else
            DtrSubs.Close()
            ' With no lines after the range, a paste returns its own last checked line, and every
            ' other mode returns 0.
            If CheckMode = clMinutes.CheckMode.PasteRows Then
                TotalLines = CurrentTotalLines
            Else
                TotalLines = 0
            End If
        End If

        Return TotalLines
    End Function

End Class
End Namespace
