' Handles the set structure of minute rows and their link to the article base: lowering set depth,
' breaking base links, drawing bracket lines for set nesting, building the column-definition map
' with hidden system positions, and jumping to a row flagged in FreeField. Queries run on the
' estimate's SQLite connection and are limited to the current progress statement. DecreaseDepth
' records its edits in a clUndo transaction and then redraws brackets through Adaptstructure.
' DisconnectFromBase uses an estimate transaction and clears the undo stack.
' SetSystemPositionOfField keeps a static list between calls, and GetColumnDefinitionMap resets
' that list with its first call.
Imports System.Data.SQLite
Imports Spreadsheetgear
Imports SpreadsheetGear.Advanced.Cells
Imports Spreadsheetgear.Shapes
Imports MelneRia

Namespace Quick_Devis.NET
Partial Public Class clMinutes
    Implements MelneRia.IEditColumns

    ''' <summary>
    ''' Lowers the set depth of the selected minute rows by one. Rows already at depth 1 leave the
    ''' set instead, and the user may choose to reset their quantity per unit. Rows partly taken
    ''' from the base, and selections that are not minutes, are refused with a warning before
    ''' anything changes.
    ''' </summary>
    Friend Sub DecreaseDepth()
        Dim LineNr As Integer
        Dim Selcount As Integer
        Dim ResetQtyPerUnit As Boolean = False

        Dim TaskID As String = ""
        Dim LogEstimate As Boolean = False
        Dim LastRowToModify As Integer = 0
        Select Case CheckSelection(TaskID, LineNr, Selcount, LogEstimate, LastRowToModify)
            Case TypeOfSelection.FromBasePartial
                MsgBox(My.Resources.Resources.Minutes_Msg_NotAllowedOnRowsFromBase, MsgBoxStyle.Exclamation + MsgBoxStyle.DefaultButton1, My.Resources.Resources.General_Warning)
                Return
            Case TypeOfSelection.Wrong
                MsgBox(My.Resources.Resources.Minutes_Msg_SelectedLinesMustBeMinutes, MsgBoxStyle.Exclamation + MsgBoxStyle.DefaultButton1, My.Resources.Resources.General_Warning)
                Return
        End Select

        ' Widens LineNr/Selcount so the selection covers whole sets; the query and the undo steps
        ' below use the widened range.
        ExpandSelection(TaskID, LineNr, Selcount, Nothing)


        Dim OldMinLevel As Integer = 0
        ' Reads the deepest SetDepth and the largest QuantityPerUnit over the widened range of the
        ' task. Despite its name, OldMinLevel stores that maximum depth.
        Dim Comm As New SQLiteCommand(String.Format("Select MAX(SetDepth) as MaxDepth, MAX(QuantityPerUnit) as MaxQty from Minutes where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND TaskIndex = @TaskIndex and LineNumber >= {0} and LineNumber <= {1}", LineNr, LineNr + Selcount - 1), estimate.EstimateConnection)
        Comm.Parameters.AddWithValue("@TaskIndex", TaskID)
        Dim rdr As SQLiteDataReader = Comm.ExecuteReader
        rdr.Read()
        OldMinLevel = CInt(rdr("MaxDepth"))
        ' The reset question is asked only when the deepest row is at level 1, which means the
        ' whole range leaves its set, and some row still has a nonzero quantity per unit.
        If OldMinLevel = 1 AndAlso rdr("MaxQty") <> 0 Then
            If MsgBox(String.Format(My.Resources.Resources.Minutes_Msg_ResetQtyPerUnit, My.Resources.Resources.Field_QuantityPerUnit), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                ResetQtyPerUnit = True
            End If
        End If
        rdr.Close()
        Comm.Dispose()

        ' The sheet is unprotected for the row updates; the Finally block below protects it again,
        ' whether or not the updates fail.
        frmEstimate.UnprotectBOQ()
        clUndo.BeginTransaction(My.Resources.Resources.ContextMenu_DecreaseDepth, GetPositionInfo(), True)
        Try
            Dim LastLineAffected As Integer = LineNr + Selcount - 1
            ' Decreasing depth can affect rows below the selection that belong to the same set.
            ' The undo snapshot therefore covers up to whichever ends later: the selection or the
            ' last line GetLastAffectedLineInSet reports.
            LastLineAffected = Math.Max(LastLineAffected, GetLastAffectedLineInSet(CheckMode.Decrease, TaskID, LineNr, Selcount))
            clUndo.WriteRowInfoBegin(TaskID, LineNr, LastLineAffected - LineNr + 1, False, False)
            ' At depth 1 the rows are taken out of the set (status 0) rather than given depth 0;
            ' otherwise each row's depth is changed, with False selecting a decrease.
            If OldMinLevel = 1 Then
                clUndo.SetStatusOfSet(TaskID, LineNr, LineNr + Selcount - 1, 0, ResetQtyPerUnit)
            Else
                clUndo.ChangeSetDepth(TaskID, LineNr, LineNr + Selcount - 1, False)
            End If
            clUndo.WriteRowInfoEnd(TaskID, LineNr, Selcount)
            clUndo.CommitTransaction(Nothing)

            ' After commit, each on-screen row of the current selection is refreshed from the
            ' database. Rows whose line number is 0 or less, or exactly 100000, are skipped.
            Dim iScreen As Integer = wbView.RangeSelection.Row
            LastRowToModify = wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1
            For RowScreenIndex As Integer = iScreen To LastRowToModify
                Dim RowNr As Integer = GetLineNr(RowScreenIndex)
                If RowNr > 0 And Not RowNr = 100000 Then
                    AdaptChangedRow(TaskID, RowNr, RowScreenIndex, False)
                End If
            Next

            ' Redraws the depth bracket lines, because nesting has changed.
            Adaptstructure()
        Catch ex As Exception
            ' Any failure in the undo steps or in the screen refresh undoes the whole transaction.
            clUndo.RollBackTransaction()
        Finally
            frmEstimate.ProtectBOQ()
        End Try
        RepaintView(False)

    End Sub

    ''' <summary>
    ''' Removes the article-base reference from minute rows: from the whole estimate, from the
    ''' selection, or from one fixed task index when recording a set. Returns True only when rows
    ''' were found and the loop and commit both ran without error. Breaking the link cannot be
    ''' undone, so the undo stack is cleared.
    ''' </summary>
    Friend Function DisconnectFromBase(CompleteEstimate As Boolean, FromMacros As Boolean, WithMessages As Boolean, Optional ForRecordingOfSet As Boolean = False) As Boolean
        Dim SelCount As Integer
        Dim ResetQtyPerUnit As Boolean = False
        Dim CurLine As Integer
        Dim CriteriaForDeleting As String
        Dim SelectedTaskID As String = Nothing
        ' The complete-estimate filter excludes one fixed task index. The recording filter
        ' restricts the query to another fixed task index.
        If CompleteEstimate Then
            CriteriaForDeleting = "AND TaskIndex <> 'YYYYYYYYYYYYYYYYYYYYYYYY'"
        Else
            If ForRecordingOfSet Then
                CriteriaForDeleting = "AND TaskIndex = 'AAAAAAAAAAAAAAAAAAAAAAAA'"
            Else
                Dim TaskID As String = ""
                Const LogEstimate As Boolean = False

                Dim LastRowToModify As Integer = 0

                Select Case CheckSelection(TaskID, CurLine, SelCount, LogEstimate, LastRowToModify)
                    Case TypeOfSelection.FromBasePartial
                        If WithMessages Then
                            MsgBox(My.Resources.Resources.Minutes_Msg_NotAllowedOnRowsFromBase, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning)
                        End If
                        Return False

                    Case TypeOfSelection.Wrong
                        If WithMessages Then
                            MsgBox(My.Resources.Resources.Minutes_Msg_SelectedLinesMustBeMinutes, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning)
                        End If
                        Return False

                    Case Else
                        ExpandSelection(TaskID, CurLine, SelCount, Nothing)

                End Select
                CriteriaForDeleting = "AND TaskIndex = @TaskIndex AND LineNumber >= " & CurLine & " AND LineNumber < " & CurLine + SelCount
                SelectedTaskID = TaskID
            End If

        End If

        ' Only rows with a nonempty base reference are fetched. They are sorted by task, then by
        ' line number descending, so each task is processed from its last line upward.
        Dim Comm As New SQLiteCommand("Select TaskIndex, LineNumber, ReferenceToInternalArticle From Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND ReferenceToInternalArticle <> '' " &
        CriteriaForDeleting & " ORDER BY TaskIndex, LineNumber Desc", estimate.EstimateConnection)
        If SelectedTaskID IsNot Nothing Then
            Comm.Parameters.AddWithValue("@TaskIndex", SelectedTaskID)
        End If
        'Select to get lines to erase
        Dim Selector As New SQLiteDataAdapter(Comm)
        Dim rows2 As New DataTable
        Selector.Fill(rows2)
        Dim frmProgress As frmProgress = Nothing
        Dim ProgressIsShown As Boolean = False

        Try


            'If connected rows have been found, 
            If rows2.Rows.Count > 0 Then
                ' A progress window appears only for more than three rows, outside set recording,
                ' and when the program is not run through the API or the macros add-on.
                If rows2.Rows.Count > 3 AndAlso Not ForRecordingOfSet AndAlso (Not QDAPI.Common.UsageOfAPI = QDAPI.Common.Usage.API And Not QDAPI.Common.UsageOfAPI = QDAPI.Common.Usage.Macros_Add_On) Then
                    frmProgress = New frmProgress
                    frmProgress.LabelMain.Text = My.Resources.DisconnectingFromDbOfEstimate
                    frmProgress.LabelSecond.Text = My.Resources.Initializing
                    frmProgress.ProgressBar.Value = 1
                    frmProgress.Show(frmEstimate)
                    ProgressIsShown = True
                End If
                'Ask the user if he wants or not to break the connection
                If Not ForRecordingOfSet Then
                    ' Without messages the link is broken with no confirmation. Declining returns
                    ' False, and the Finally block still disposes any progress window.
                    If Not WithMessages OrElse MsgBox(My.Resources.Resources.NoUndoForBreakingTheLink, MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                        clUndo.InitUndoStack()
                    Else
                        Return False
                    End If
                End If
                Dim CounterStr As String = "/" & rows2.Rows.Count.ToString
                If ProgressIsShown Then
                    ' The bar runs from 1 to count + 2 and each row sets it to its index + 2. With
                    ' 5 rows the maximum is 7, and the last row sets the value to 7.
                    frmProgress.ProgressBar.Maximum = rows2.Rows.Count + 2
                End If
                Dim iProgress As Integer = 0
                Try
                    'disconnect the base values for the row
                    estimate.BeginTransaction("DisconnectFromBase", False)
                    For Each row As DataRow In rows2.Rows
                        Dim RowRefToBase As String = CStr(row("ReferenceToInternalArticle"))
                        If ProgressIsShown Then
                            iProgress += 1
                            frmProgress.LabelSecond.Text = String.Format(My.Resources.ProcessionRowInDbOfEstimate, iProgress.ToString & CounterStr, RowRefToBase)
                            frmProgress.ProgressBar.Value = iProgress + 2
                            frmProgress.ProgressBar.Refresh()
                            frmProgress.LabelSecond.Refresh()
                            frmProgress.Refresh()
                        End If
                        ' A row whose article is missing from the base is skipped. During set
                        ' recording, one such row rolls back every link broken so far and the
                        ' method returns False.
                        If CheckIfArticleExistsInBase(RowRefToBase) Then
                            BreakTheLinkToBase(CStr(row("TaskIndex")), CInt(row("LineNumber")), False)
                        Else
                            If ForRecordingOfSet Then
                                estimate.RollbackTransaction(False)
                                Return False
                            End If
                        End If
                    Next

                    estimate.CommitTransaction(False, False)
                Catch ex As Exception
                    ' Any exception during the loop or commit rolls back every break made in this
                    ' call.
                    estimate.RollbackTransaction(False)
                    Return False
                End Try

                ' Screen, tree and ribbon are refreshed only for interactive use; calls from
                ' macros and set recording leave the view untouched.
                If Not FromMacros AndAlso Not ForRecordingOfSet Then
                    RepaintView(False)
                    If ActualViewType = ViewType.Hat Then
                        Me.frmEstimate.RepaintTreeView4()
                    End If

                    AdaptRibbon()
                End If
                If WithMessages Then
                    ' The number reported is the count of rows found, including any skipped
                    ' because their article was missing.
                    MsgBox(String.Format(My.Resources.Resources.XRowsHaveBeenDisconnected, rows2.Rows.Count), MsgBoxStyle.Information + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Information)
                End If
            Else
                If WithMessages Then
                    MsgBox(My.Resources.Resources.NoRowsToDisconnect, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, My.Resources.Resources.General_Information)
                End If
                Return False
            End If
            Return True
        Finally
            ' Runs on every exit path, including the early Return False branches inside the Try.
            If ProgressIsShown Then
                frmProgress.Dispose()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Rebuilds the line shapes that show set nesting in the SetDepth column. Each row with a depth
    ''' gets a horizontal stub, and each row deeper than the first level of its bracket gets a
    ''' vertical line up to the last row one level shallower.
    ''' </summary>
    Private Sub Adaptstructure()
        Dim MaxDepth As Integer = estimate.MaxDepth

        ' Old bracket shapes are found by their shared name "SetDepth" and deleted, so each run
        ' starts from an empty drawing.
        For Each oShape As SpreadsheetGear.Shapes.IShape In wsheet.Shapes
            If oShape.Name = "SetDepth" Then
                oShape.Delete()
            End If
        Next


        Dim windowInfo As IWorksheetWindowInfo = wsheet.WindowInfo
        Dim Brackets As System.Collections.Generic.SortedList(Of Integer, Integer) = New System.Collections.Generic.SortedList(Of Integer, Integer)
        Dim ResultColumn As Integer = VarColsMinutes("SetDepth").PositionOfField
        ' Indexed by depth, each entry tells whether the last row seen at that depth counts as a
        ' compensation line. It starts with 21 entries and grows on demand.
        Dim idic() As Boolean = {False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False}
        ' If the SetDepth column is not on screen (position 0), nothing is drawn.
        If Not ResultColumn = 0 Then
            Dim xStart As Double = windowInfo.ColumnToPoints(CDbl(ResultColumn))
            Dim xEnd As Double = windowInfo.ColumnToPoints(CDbl(ResultColumn + 1))
            Dim previousdepth As Integer = 0
            Dim MinLevel As Integer = 0
            Dim openbracket As Boolean = False
            For row As Integer = 0 To LastRow
                Dim depth As Integer = 0
                If wsheet.Cells(row, ResultColumn).ValueType = SpreadsheetGear.ValueType.Number Then
                    depth = CInt(wsheet.Cells(row, ResultColumn).Value)
                End If
                If depth > 0 Then
                    ' Depths above the estimate's MaxDepth are drawn one step beyond it and
                    ' coloured dark red.
                    If depth > MaxDepth Then
                        depth = MaxDepth + 1
                    End If
                    Dim yStartSourceSystem As Double = windowInfo.RowToPoints(row)
                    Dim yEndSourceSystem As Double = windowInfo.RowToPoints(row + 1)
                    ' The column width is split into MaxDepth + 4 steps. With MaxDepth 2 and a
                    ' 60-point column, depth 1 starts 10 points in, and every stub ends at 4/6 of
                    ' the width, 40 points in.
                    Dim xright As Double = xStart + (xEnd - xStart) * depth / (MaxDepth + 4)
                    Dim xstartBehind As Double = xStart + (xEnd - xStart) * (MaxDepth + 2) / (MaxDepth + 4)
                    ' The line sits at the middle of the row, but never more than 6 points below
                    ' its top, so tall rows keep it near the top.
                    Dim ytop As Double = Math.Min((yStartSourceSystem + yEndSourceSystem) / 2, yStartSourceSystem + 6)
                    Dim oShape As IShape = wsheet.Shapes.AddLine(xright, ytop, xstartBehind, ytop)
                    oShape.Name = "SetDepth"
                    If depth > MaxDepth Then
                        oShape.Line.ForeColor.RGB = SpreadsheetGear.Drawing.Color.FromArgb(Colors.DarkRed.ToArgb)
                    End If
                    ' The current bracket group is closed and started over when any of these
                    ' holds: depth jumps more than one level, depth falls back to or below the
                    ' group's top level, the parent level ended on a compensation line (unless
                    ' this row's line number is 100000), or the task differs from the previous
                    ' row's.
                    If depth > previousdepth + 1 OrElse depth <= MinLevel OrElse (idic(depth - 1) AndAlso wsheet.Cells(row, ColLineNr).Value <> 100000) OrElse Not GetTaskId(row) = GetTaskId(row - 1) Then
                        openbracket = False
                        Brackets.Clear()
                        previousdepth = 0
                    End If
                    ' A new group treats the current depth as its top level (MinLevel). Setting
                    ' previousdepth to one less keeps the jump test consistent for this row.
                    If Not openbracket Then
                        openbracket = True
                        previousdepth = depth - 1
                        MinLevel = depth
                    End If

                    If openbracket Then
                        Dim isCompensationLine As Boolean = False
                        ' Only in a database-of-estimate, rows that carry a base reference or line
                        ' number 100000 are flagged as compensation lines.
                        If estimate.DatabaseOfEstimate AndAlso (wsheet.Cells(row, ColReferenceToBase).Text <> "" Or GetLineNr(row) = 100000) Then isCompensationLine = True
                        If UBound(idic) < depth Then ReDim Preserve idic(depth + 20)
                        idic(depth) = isCompensationLine
                        ' Brackets keeps, for each depth, the latest row at that depth; deeper
                        ' rows connect to it.
                        If Not Brackets.ContainsKey(depth) Then
                            Brackets.Add(depth, row)
                        Else
                            Brackets(depth) = row
                        End If
                        ' Only rows deeper than the group's top level get a vertical connector. It
                        ' runs from this row's stub up to the stub of the last row one level
                        ' shallower.
                        If depth > MinLevel Then
                            yStartSourceSystem = windowInfo.RowToPoints(Brackets(depth - 1))
                            yEndSourceSystem = windowInfo.RowToPoints(Brackets(depth - 1) + 1)
                            Dim yVertical As Double = Math.Min((yStartSourceSystem + yEndSourceSystem) / 2, yStartSourceSystem + 6)
                            oShape = wsheet.Shapes.AddLine(xright, ytop, xright, yVertical)
                            oShape.Name = "SetDepth"
                            If depth > MaxDepth Then
                                oShape.Line.ForeColor.RGB = SpreadsheetGear.Drawing.Color.FromArgb(Colors.DarkRed.ToArgb)
                            End If
                        End If

                    End If
                Else
                    ' A row without a positive depth ends any open group, so the next row with a
                    ' depth starts a new one.
                    openbracket = False
                    Brackets.Clear()
                End If
                previousdepth = depth
            Next
        End If

    End Sub

    ''' <summary>
    ''' Gives a column a hidden system position, but only the first time that column is named since
    ''' the last reset. Later calls for the same ID in one build are ignored. An ID missing from
    ''' varcols raises KeyNotFoundException at the indexer.
    ''' </summary>
    Private Sub SetSystemPositionOfField(varcols As Dictionary(Of String, QDAPI.ColumnDefiner), ColumnID As String, position As Integer)
        ' Static, so the list survives between calls. A call for "TaskIndex" clears it, and
        ' GetColumnDefinitionMap makes that call first, so each map build starts empty.
        Static br As New List(Of String)
        If ColumnID = "TaskIndex" Then
            br.Clear()
        End If
        If Not br.Contains(ColumnID) Then
            br.Add(ColumnID)
            Dim column As QDAPI.ColumnDefiner = varcols(ColumnID)
            column.SystemPositionOfField = position
            ' The edited definer is stored back into the dictionary under the same key.
            varcols(ColumnID) = column
        End If

    End Sub


    ''' <summary>
    ''' Builds the minute-production column map and gives hidden system positions to the columns the
    ''' view needs without showing them. It also sets QuantityRep to the column that stands in for
    ''' Quantity.
    ''' </summary>
    Public Function GetColumnDefinitionMap() As Dictionary(Of String, QDAPI.ColumnDefiner) Implements MelneRia.IEditColumns.GetColumnDefinitionMap
        Dim varcols As Dictionary(Of String, QDAPI.ColumnDefiner) = frmEstimate.MatchingEstimate.GetColumnDefinitionMap(QDAPI.Estimate.View.MinuteProduction, True, "")
        ' Fixed system positions 1001 to 1010 go to the key and structure columns. Because
        ' TaskIndex comes first, it also resets the static list in SetSystemPositionOfField.
        SetSystemPositionOfField(varcols, "TaskIndex", 1001)
        SetSystemPositionOfField(varcols, "LineNumber", 1002)
        SetSystemPositionOfField(varcols, "ReferenceToInternalArticle", 1003)
        SetSystemPositionOfField(varcols, "IsGroupHeader", 1004)
        SetSystemPositionOfField(varcols, "DatabasePath", 1005)
        SetSystemPositionOfField(varcols, "DatabaseSource", 1006)
        SetSystemPositionOfField(varcols, "SetDepth", 1007)
        SetSystemPositionOfField(varcols, "RowID", 1008)
        SetSystemPositionOfField(varcols, "EmbeddedExcel", 1009)
        SetSystemPositionOfField(varcols, "EmbeddedWord", 1010)



        ' Numbering from 1011 upward covers fields named by "VALUE_" workbook names in the bottom
        ' view that are not visible. With VALUE_Weight and Weight at position 0, Weight gets 1011
        ' and the next free number is 1012.
        Dim iPos As Integer = 1011
        If Not wbViewBottom Is Nothing Then
            For Each AName As SpreadsheetGear.IName In wbViewBottom.ActiveWorkbook.Names
                Dim Naam As String = AName.Name
                If Naam.StartsWith("VALUE_") Then
                    Dim Key As Object = Naam.Replace("VALUE_", "")
                    Select Case Key
                        ' The two quantity names are left out, so they never get a number here.
                        Case "QuantityInMinutes", "QuantityInOptions"

                        Case Else
                            If varcols.ContainsKey(CStr(Key)) Then
                                If varcols(CStr(Key)).PositionOfField <= 0 Then
                                    SetSystemPositionOfField(varcols, CStr(Key), iPos)
                                    iPos += 1
                                End If
                            End If

                    End Select
                End If
            Next
        End If


        ' Gathers the fields used by the conditional formats of visible columns, plus the parent
        ' columns of slave lists, so they get hidden positions below when they have neither a
        ' visible nor a system position.
        Dim Dictio As New List(Of String)
        'First collect all the fields (by their exact name) in the formulas
        For Each kvp As QDAPI.ColumnDefiner In varcols.Values
            If Not kvp.ConditionalFormat = "" AndAlso kvp.PositionOfField > 0 Then
                Dim MatchingFields As List(Of String) = estimate.GetReferencedFields(kvp, kvp.ConditionalFormat, True)
                For Each Varnaam As String In MatchingFields
                    If Not Dictio.Contains(Varnaam) Then
                        Dictio.Add(Varnaam)
                    End If
                Next

            End If
        Next
        For Each ParentColumnID As String In estimate.SlaveLists.Keys

            Dim Info As QDAPI.Estimate.ParentListInfo
            Info = estimate.SlaveLists(ParentColumnID)

            If Not Dictio.Contains(Info.ParentColumnID) Then
                Dictio.Add(Info.ParentColumnID)
            End If

        Next
        For Each VarName As String In Dictio
            If varcols.ContainsKey(VarName) Then
                Dim kvp As QDAPI.ColumnDefiner = varcols(VarName)
                If kvp.PositionOfField <= 0 AndAlso kvp.SystemPositionOfField <= 0 Then
                    SetSystemPositionOfField(varcols, VarName, iPos)
                    iPos += 1
                End If
            End If

        Next

        ' Positions 2001 to 2004 are fixed. A column already numbered earlier in this build keeps
        ' its first number, because the static list ignores repeats.
        SetSystemPositionOfField(varcols, "FreeField", 2001)
        SetSystemPositionOfField(varcols, "TakeForcedSellingPrice", 2002)
        SetSystemPositionOfField(varcols, "SetVisibility", 2003)
        SetSystemPositionOfField(varcols, "NewFreeTextField", 2004)

        ' When no replacement column is set for Quantity, Quantity stands for itself. This indexer
        ' throws if the map has no "Quantity" entry.
        If varcols.Item("Quantity").ReplacementColumnId IsNot Nothing AndAlso Not varcols.Item("Quantity").ReplacementColumnId = "" Then
            QuantityRep = varcols.Item("Quantity").ReplacementColumnId
        Else
            QuantityRep = "Quantity"
        End If
        Return varcols
    End Function


    ''' <summary>
    ''' Moves the view to a minute row flagged with 'X' at position 12 of FreeField. It picks the
    ''' first such row after the active cell in screen order and wraps to the first row when none
    ''' comes later.
    ''' </summary>
    Friend Sub ReachTargetValue()
        Dim SelTable As DataTable
        Dim FirstRow As DataRow = Nothing

        ' Joins each flagged minute to its BoQ item for its on-screen position. Rows come back in
        ' screen order: BoQ position, then line number.
        Dim comm As New SQLiteCommand("Select m.TaskIndex, m.LineNumber, m.RowID, b.BoQPosOnScreen from Minutes m Inner Join BoQ b on m.taskindex = b.BoQHexIndex Where m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND substr(Freefield,12,1) = 'X' Order By b.BOQPosOnScreen, m.Linenumber", estimate.EstimateConnection)
        Dim Selector As New SQLiteDataAdapter(comm)

        SelTable = New DataTable
        Selector.Fill(SelTable)
        Select Case SelTable.Rows.Count
            Case 0
                MsgBox(My.Resources.Resources.NoCompensationRowDefined, MsgBoxStyle.Information, My.Resources.Resources.General_Information)
                Return
            Case 1
                FirstRow = SelTable.Rows(0)
            Case Else
                ' With several candidates, the active cell's task and line number place the cursor
                ' in screen order. The same command is reused to look up that task's BoQ position.
                Dim Taskid As String = GetTaskId(wbView.ActiveCell.Row)
                Dim Nr As Integer = GetLineNr(wbView.ActiveCell.Row)
                comm.CommandText = "Select BoQPosOnScreen from BoQ where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BoQHexIndex = @BoQHexIndex"
                comm.Parameters.AddWithValue("@BoQHexIndex", Taskid)
                Dim BoQPosOnScreen As Integer = CInt(comm.ExecuteScalar)
                Dim FirstToChoose As Boolean = False
                ' Takes the first candidate at a later BoQ position, or at the same position with
                ' a higher line number. With candidates (3,5) and (7,2) and the cursor at (3,8),
                ' it picks (7,2).
                For Each FirstRow In SelTable.Rows
                    If FirstRow("BoQPosOnScreen") > BoQPosOnScreen Then
                        FirstToChoose = True
                        Exit For
                    ElseIf FirstRow("BoqPosOnScreen") = BoQPosOnScreen And FirstRow("LineNumber") > Nr Then
                        FirstToChoose = True
                        Exit For
                    End If
                Next
                ' No candidate lies after the cursor, so the search wraps to the first one.
                If Not FirstToChoose Then
                    FirstRow = SelTable.Rows(0)
                End If
        End Select

        ' The navigation history is cleared and replaced by one environment that points at the
        ' chosen row by task, line number and RowID.
        frmEstimate.CurrentEnvironment = New frmEstimate.MyEnvironment
        frmEstimate.EnvironmentStack.Clear()
        frmEstimate.EnvironmentStack.Push(frmEstimate.CurrentEnvironment)
        ' The cursor lands in the first description column when one is shown, and otherwise in
        ' "Description".
        frmEstimate.CurrentEnvironment.HardColumn = If(FirstDescCol > 0, VarInfoOnPosition(FirstDescCol).ColumnID, "Description")
        frmEstimate.CurrentEnvironment.taskindex = FirstRow.Item("TaskIndex").ToString
        frmEstimate.CurrentEnvironment.linenumber = CInt(FirstRow.Item("LineNumber"))
        frmEstimate.CurrentEnvironment.RowID = CLng(FirstRow.Item("RowID"))
        frmEstimate.clMinutes.OpenView(frmEstimate.CurrentEnvironment.taskindex, True)
    End Sub


#Region "VariousFields"


#End Region

End Class

End Namespace
