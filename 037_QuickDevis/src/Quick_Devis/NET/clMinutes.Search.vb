' Finds and replaces text in the minutes grid and also handles column width and font changes for
' it. SearchInit builds a SQL filter from the search options and materialises the matching minute
' lines into the temporary MinutesSearch table. Search reads the next match from that table in two
' passes and moves the selection to it. When the match lies in another task, Search opens that
' view first. ReplaceText rewrites the active cell through EndEdit, using the StoredSearchData and
' StoredSearchColumn fields that SearchInit and Search leave behind.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SQLite
Imports System.Drawing
Imports Ixdaza.EditorConnector
Imports QDAPI
Imports MelneRia
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.Windows.Forms

Namespace Quick_Devis.NET
Partial Public Class clMinutes
    Implements IEditColumns

#Region " ---------------   Private variables  "


#Region " Search  "


#End Region

#End Region

#Region "-------------- Set Column Width ---------------"

    ''' <summary>
    ''' Stores the widths of resized columns only when column-width mode is on or the caller forces
    ''' it. Column 0 is taken out of the changed range first. If nothing else remains, the method
    ''' exits before touching undo or ReinitFlag.
    ''' </summary>
    Private Sub ColumnsWidthStore(rangeChanged As IRange, Optional forced As Boolean = False)

        If ColumnWidthMode = True Or forced Then

            Try
                'Get only columns (not rows)
                Dim rng = rangeChanged.Subtract(rangeChanged.Worksheet.Cells(0, 0).EntireColumn)

                If rng Is Nothing Then Exit Sub

                ' The store runs inside an undo transaction so that a failure rolls back every
                ' width written so far instead of leaving some columns changed.
                clUndo.BeginTransaction()
                WbkViewColumns.ColumnsWidthStore(wbView, VarColsMinutes, AddressOf SetColDefinition, Estimate.View.None, rng, VarInfoOnPosition)
                clUndo.CommitTransaction()

            Catch ex As Exception
                clUndo.RollBackTransaction()
                MyError(ex)
            End Try
            ' ReinitFlag is raised whether the store succeeded or failed.
            ReinitFlag = True
        End If

    End Sub

#End Region

#Region " --------------- Change font & fontsize "



    ''' <summary>
    ''' Applies a new font name only if the user profile for tab "M" allows formatting. The name is
    ''' kept in the field and persisted in the estimate as text with a zero number, and then the
    ''' view is repainted.
    ''' </summary>
    Friend Sub FontNameChanged(Fontname As String)

        If Me.frmEstimate.clUserProfile.GetTabProfile("M").Formatting Then

            MinutesFontName = Fontname
            estimate.SetInformation("MinutesFontName", 0.0, Fontname)
            RepaintView()

        End If

    End Sub

    ''' <summary>
    ''' Same gate as FontNameChanged, but the size is persisted as the numeric value of the
    ''' information entry.
    ''' </summary>
    Friend Sub FontSizeChanged(Fontsize As Integer)

        If Me.frmEstimate.
                clUserProfile.GetTabProfile("M").Formatting Then

            MinutesFontSize = Fontsize
            estimate.SetInformation("MinutesFontSize", Fontsize, , True)
            RepaintView()
        End If

    End Sub

#End Region

#Region "----------- Base Search -------------------"

    ''' <summary>
    ''' Builds the MinutesSearch temp table that Search walks through. Every match must belong to
    ''' the current progress statement and have LineNumber &gt; 0. Without OptionInWholeEstimate,
    ''' the match must also be in the current task's screen position. In whole-estimate mode,
    ''' database view keeps only the 'YYYY…' task index and other views exclude it. The opened "("
    ''' is closed by the search-specific condition below.
    ''' </summary>
    Friend Sub SearchInit(sdata As SearchData)

        Dim UsedColumnsInSearch As New Dictionary(Of String, Integer)
        Dim PosInEstimate, PosOfBoqItem As String
        Dim cmd As SQLiteCommand
        Dim Selection_Where_Sql As String = ""

        PosOfBoqItem = ActualTaskIndex
        GetLineNr(wsheet.WindowInfo.RangeSelection.Row)

        Dim tinfo As New Estimate.TaskInfo
        estimate.GetTaskInfo(PosOfBoqItem, tinfo)
        PosInEstimate = tinfo.PosOnScreen

        Dim SearchedColumn As String = sdata.ColumnID
        Dim SearchedText As String = sdata.Text
        StoredSearchData = sdata
        ' Reset to 0 here and set to a real field position only when a known column is searched.
        ' Search treats 0 as "initialisation needed".
        StoredSearchColumn = 0

        If Not sdata.OptionInWholeEstimate Then
            Selection_Where_Sql = "Where b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                " AND LineNumber > 0 AND BOQPosOnScreen = " & PosInEstimate & " and ("
        Else
            If ActualViewType = ViewType.Database Then
                Selection_Where_Sql = "Where b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                    " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                    " AND TaskIndex = 'YYYYYYYYYYYYYYYYYYYYYYYY' AND LineNumber > 0 AND ("
            Else
                Selection_Where_Sql = "Where b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                    " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                    " AND TaskIndex <> 'YYYYYYYYYYYYYYYYYYYYYYYY' AND LineNumber > 0 AND ("
            End If
        End If

        ' A search text equal to one of the localised colour names filters on the ninth character
        ' of FreeField instead of on a column. For example, the purple entry matches rows where
        ' that character is 'V'.
        Select Case sdata.Text

            Case My.Resources.Resources.Minutes_Color_Red

                Selection_Where_Sql &= "substr(m.Freefield,9,1) = 'R')"

            Case My.Resources.Resources.Minutes_Color_Purple

                Selection_Where_Sql &= "substr(m.Freefield,9,1) = 'V')"

            Case My.Resources.Resources.Minutes_Color_Yellow

                Selection_Where_Sql &= "substr(m.Freefield,9,1) = 'Y')"

            Case My.Resources.Resources.Minutes_Color_Green

                Selection_Where_Sql &= "substr(m.Freefield,9,1) = 'G')"

            Case My.Resources.Resources.Minutes_Color_Orange

                Selection_Where_Sql &= "substr(m.Freefield,9,1) = 'O')"

            Case My.Resources.Resources.Minutes_Color_Blue

                Selection_Where_Sql &= "substr(m.Freefield,9,1) = 'B')"

            Case My.Resources.Resources.Minutes_Color_Pink

                Selection_Where_Sql &= "substr(m.Freefield,9,1) = 'P')"

            Case Else

                ' An unknown column appends a condition of 0, so the WHERE is always false and the
                ' temp table ends up empty.
                If Not VarColsMinutes.ContainsKey(sdata.ColumnID) Then
                    Selection_Where_Sql &= "0)"
                    Exit Select
                End If

                Dim coldef As ColumnDefiner = VarColsMinutes(sdata.ColumnID)
                StoredSearchColumn = coldef.PositionOfField

                ' The estimate may map a virtual column and value to a real column and value. The
                ' mapped pair is used only when exactly one entry comes back.
                Dim ht As New Dictionary(Of String, Object)
                ht.Add(sdata.ColumnID, sdata.Text)
                estimate.AdaptVirtualFields(ht, "")
                If ht.Count = 1 Then

                    SearchedColumn = ht.Keys(0)
                    SearchedText = ht.Values(0)

                End If

                Select Case coldef.FieldFormat

                    Case Ixdaza.CommonApi.FieldFormat.Numeric, Ixdaza.CommonApi.FieldFormat.Date

                        ' A numeric text like "12.5" becomes an SQL number literal. Anything else
                        ' is quoted with embedded apostrophes doubled, so "O'Neil" becomes
                        ' 'O''Neil'.
                        If IsNumeric(SearchedText) Then

                            SearchedText = Common.Float2SQLString(CDbl(SearchedText))

                        Else

                            SearchedText = "'" & SearchedText.Replace("'", "''") & "'"

                        End If

                        Selection_Where_Sql &= "m." & SearchedColumn & " = " & SearchedText

                    Case Ixdaza.CommonApi.FieldFormat.Text

                                SearchedText = SearchedText.Replace("'", "''")
                                ' Whole-word or empty searches compare for equality, and COLLATE
                                ' NOCASE makes them case-insensitive unless OptionMatch is set.
                                ' Partial searches use GLOB, which is case-sensitive with *
                                ' wildcards, when OptionMatch is set, and LIKE otherwise.
                                If sdata.OptionWholeWord OrElse SearchedText = "" Then
                                    If sdata.OptionMatch Then
                                        Selection_Where_Sql &= "m." & SearchedColumn & " = '" & SearchedText & "'"
                                    Else
                                        Selection_Where_Sql &= "m." & SearchedColumn & " = '" & SearchedText & "' COLLATE NOCASE"
                                    End If
                                Else
                                    Dim SearchMode As String
                                    If sdata.OptionMatch Then
                                        SearchMode = "GLOB '*" & SearchedText & "*'"
                                    Else
                                        SearchMode = "LIKE '%" & SearchedText & "%'"
                                    End If

                                    Selection_Where_Sql &= "m." & SearchedColumn & " " & SearchMode
                                End If

                End Select

                Selection_Where_Sql &= ")"

        End Select


        ' CreateMinutesView builds MinutesViewSearch with only the searched column plus FreeField,
        ' which the colour filters read.
        If SearchedColumn <> "" Then UsedColumnsInSearch.Add(SearchedColumn, 0)
        UsedColumnsInSearch.Add("FreeField", 0)

        estimate.CreateMinutesView(0, UsedColumnsInSearch, "MinutesViewSearch", 2, 60, False, Nothing, Nothing, 0, False, "", "", False, False, "", False)

        'Create table in Estimate file
        cmd = New SQLiteCommand("Drop Table If Exists MinutesSearch", estimate.EstimateConnection)
        cmd.ExecuteNonQuery()

        If sdata.ColumnID <> "" Then

            ' BoQPosOnScreen -2 is stored as -3 and -1 as -4. Search applies the same mapping to
            ' the current position so that its "> position" comparison and its ordering use the
            ' same numbers. OldText keeps the matched value of the searched column.
            cmd.CommandText = "Create Temp Table MinutesSearch AS " &
                          "Select TaskIndex, LineNumber, " &
                          "CASE WHEN BoQPosOnScreen = -2 THEN -3 ELSE " &
                          "CASE WHEN BoQPosOnScreen = -1 THEN -4 ELSE " &
                          "BoQPosOnScreen END END AS BoQPosOnScreen, " &
                          "m.RowID as IDInMinutes, " &
                          "m." & SearchedColumn & " AS OldText " &
                          "FROM MinutesViewSearch m INNER JOIN BoQ b ON m.TaskIndex = b.BOQHexIndex " & Selection_Where_Sql
        Else

            cmd.CommandText = "Create Temp Table MinutesSearch AS " &
                          "Select TaskIndex, LineNumber, " &
                          "CASE WHEN BoQPosOnScreen = -2 THEN -3 ELSE " &
                          "CASE WHEN BoQPosOnScreen = -1 THEN -4 ELSE BoQPosOnScreen END END AS BoQPosOnScreen, " &
                          "m.RowID as IDInMinutes " &
                          "FROM MinutesViewSearch m INNER JOIN BoQ b ON m.TaskIndex = b.BOQHexIndex " & Selection_Where_Sql
        End If

        cmd.ExecuteNonQuery()

    End Sub

    ''' <summary>
    ''' Returns the column ID for the active cell's column, or "" when that column has no position
    ''' info.
    ''' </summary>
    Friend Function GetCurrentColumnID() As String

        If VarInfoOnPosition.ContainsKey(wbView.ActiveCell.Column) Then

            GetCurrentColumnID = VarInfoOnPosition(wbView.ActiveCell.Column).ColumnID

        Else
            GetCurrentColumnID = ""

        End If

    End Function

    ''' <summary>
    ''' Moves the selection to the next match after the current line. Pass 1 looks after the current
    ''' line, either within the task or also at later screen positions in whole-estimate mode. Pass
    ''' 2 wraps around to the start of the task or of the whole table. Each pass takes the first row
    ''' ordered by BOQPosOnScreen and LineNumber.
    ''' </summary>
    Friend Sub Search(sdata As SearchData, Optional reinit As Boolean = True, Optional replace As Boolean = False, Optional MoveToColumnID As String = "")

        StoredSearchData = sdata

        Dim C As SQLiteDataReader = Nothing
        Dim Selection_Where_Sql As String = ""
        Dim ActualTaskIndex As String
        Dim PosInEstimate As String

        Try

            ActualTaskIndex = Me.ActualTaskIndex
            Dim actualLine As Integer = GetLineNr(wsheet.WindowInfo.RangeSelection.Row)

            Dim tinfo As New Estimate.TaskInfo
            estimate.GetTaskInfo(ActualTaskIndex, tinfo)
            PosInEstimate = tinfo.PosOnScreen

            ' Remaps the special screen positions the same way SearchInit does. For example, a
            ' current position of -1 becomes -4, so only rows stored with a higher value count as
            ' "later".
            If PosInEstimate = -1 Then PosInEstimate = CStr(-4)
            If PosInEstimate = -2 Then PosInEstimate = CStr(-3)

            ' Removing the just-replaced line from MinutesSearch stops the next search from
            ' landing on the same line again.
            If replace Then
                'Delete the line from the table Minutes Search
                Dim lcmd As New SQLiteCommand("Delete From MinutesSearch where TaskIndex = '" & ActualTaskIndex & "' AND Linenumber = " & actualLine, estimate.EstimateConnection)
                lcmd.ExecuteNonQuery()
            End If

            ' The temp table is rebuilt on request, or when no column position was stored, as
            ' after an initialisation with a colour or unknown column.
            If reinit Or StoredSearchColumn = 0 Then

                SearchInit(sdata)

            End If

            Dim buclesearch As Integer
            For buclesearch = 1 To 2

                If Not sdata.OptionInWholeEstimate Then

                    If buclesearch = 1 Then

                        Selection_Where_Sql = "Where TaskIndex = '" & ActualTaskIndex & "' and Linenumber > " & actualLine
                    Else
                        Selection_Where_Sql = "Where TaskIndex = '" & ActualTaskIndex & "' "

                    End If

                Else
                    If buclesearch = 1 Then

                        Selection_Where_Sql = "Where ((TaskIndex = '" & ActualTaskIndex & "' and Linenumber > " & actualLine & ") " &
                                                  "or (BOQPosOnScreen > " & PosInEstimate & "))"
                    Else
                        Selection_Where_Sql = ""

                    End If

                End If

                Dim onCommand = "SELECT TaskIndex,LineNumber FROM MinutesSearch " &
                                Selection_Where_Sql &
                                " order by BOQPosOnScreen, LineNumber"

                C = estimate.GetReader(onCommand)

                If Not C.HasRows Then

                    C.Close()

                Else

                    C.Read()
                    Dim NewLineNumber = C.GetInt32(C.GetOrdinal("LineNumber"))
                    Dim NewTaskIndex = C.GetString(C.GetOrdinal("TaskIndex"))

                    C.Close()

                    Dim Row As Integer
                    ' Grid data starts at row 2. The match is first looked for on the currently
                    ' displayed sheet before any view is switched.
                    For Row = 2 To LastRow

                        If GetTaskId(Row) = NewTaskIndex AndAlso GetLineNr(Row) = NewLineNumber Then

                            ' An explicit MoveToColumnID wins over the searched column. If neither
                            ' gives a position above 0, the whole row from column 0 to Maxcol is
                            ' selected.
                            Dim ExactColumn As Integer = GetPositionOfColumnToSeek(MoveToColumnID)
                            If ExactColumn = -1 Then

                                ExactColumn = StoredSearchColumn

                            End If

                            If ExactColumn > 0 Then

                                wsheet.WindowInfo.RangeSelection = wsheet.Cells(Row, ExactColumn)

                            Else
                                wsheet.WindowInfo.RangeSelection = wsheet.Cells(Row, 0, Row, Maxcol)

                            End If

                            Exit For


                        End If

                    Next Row

                    If Row <= LastRow Then

                        ' The search stops on the current screen only if a target column was
                        ' given, the search text is bracketed, or the selected cell's text equals
                        ' the search text ignoring case. Otherwise the task's view is reopened so
                        ' that the match is displayed.
                        If MoveToColumnID <> "" OrElse
                            (sdata.Text.StartsWith("[") AndAlso sdata.Text.EndsWith("]")) OrElse
                            wsheet.WindowInfo.ActiveCell.Text.ToLower = sdata.Text.ToLower Then

                            Exit For

                        End If

                    End If

                    Invalidated = True

                    ' The task index decides which view shows the line. 'YYYY…' goes to the
                    ' database display of that line, 'ZZZZ…' opens the Hat view, and any other
                    ' index opens that task.
                    Select Case NewTaskIndex

                        Case "YYYYYYYYYYYYYYYYYYYYYYYY"

                            Me.frmEstimate.ShowLineInDbase(NewLineNumber)

                        Case "ZZZZZZZZZZZZZZZZZZZZZZZZ"

                            OpenView(ViewType.Hat)

                        Case Else

                            OpenView(NewTaskIndex)

                    End Select

                    'Search on the new screen
                    For Row = 2 To LastRow

                        If GetTaskId(Row) = NewTaskIndex AndAlso GetLineNr(Row) = NewLineNumber Then

                            Dim ExactColumn As Integer = GetPositionOfColumnToSeek(MoveToColumnID)
                            If ExactColumn = -1 Then

                                ExactColumn = StoredSearchColumn

                            End If

                            If ExactColumn > 0 Then

                                wsheet.WindowInfo.RangeSelection = wsheet.Cells(Row, ExactColumn)

                            Else
                                wsheet.WindowInfo.RangeSelection = wsheet.Cells(Row, 0, Row, Maxcol)

                            End If

                            Exit For

                        End If

                    Next Row


                    ' The pass loop ends as soon as the row is found on the reopened screen. If it
                    ' is not found, the second pass runs.
                    If Row <= LastRow Then Exit For

                End If

            Next buclesearch

            ' A For loop that runs without Exit For leaves its counter at 3, so a value above 2
            ' means neither pass found a row.
            If buclesearch > 2 Then

                If sdata.OptionInWholeEstimate Then

                    MsgBox(String.Format(My.Resources.Resources.Minutes_Msg_CannotBeFoundInEstimate, sdata.Text),
                            MsgBoxStyle.Exclamation, My.Resources.Resources.General_Information)
                Else

                    MsgBox(String.Format(My.Resources.Resources.Minutes_Msg_CannotBeFoundInTask, sdata.Text),
                            MsgBoxStyle.Exclamation, My.Resources.Resources.General_Information)

                End If

            End If

        Catch ex As Exception

            ' The reader may still be open if the failure happened between GetReader and Close.
            If (C IsNot Nothing) AndAlso Not C.IsClosed Then C.Close()
            MyError(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Selects the first grid row from row 2 whose line number matches, preferring the Description
    ''' column and falling back to the whole row. If no row matches, the selection is left
    ''' unchanged.
    ''' </summary>
    Public Sub SelectLineNr(ByVal Linenumber As Integer)

        For cont As Integer = 2 To LastRow
            If GetLineNr(
                    cont
                         ) = Linenumber Then

                Dim ColumnPosition = GetPositionOfColumnToSeek("Description")
                If ColumnPosition > 0 Then

                    wsheet.WindowInfo.RangeSelection = wsheet.Cells(
                        cont,
                        ColumnPosition)

                Else
                    wsheet.WindowInfo.RangeSelection = wsheet.Cells(
                        cont,
                        0,
                        cont,
                        CInt(Maxcol))

                End If

                Exit For

            End If

        Next

    End Sub

    ''' <summary>
    ''' Case-insensitive lookup of a column ID among the minutes columns. Returns -1 for an empty ID
    ''' or for an ID with no match, and Search then falls back to StoredSearchColumn.
    ''' </summary>
    Private Function GetPositionOfColumnToSeek(ColumnToMoveTo As String) As Integer

        If ColumnToMoveTo = "" Then Return -1

        Dim ColumnPosition = -1

        If ColumnToMoveTo <> "" Then

            For Each coldef In VarColsMinutes.Values

                If coldef.ColumnId.ToUpper = ColumnToMoveTo.ToUpper Then

                    ColumnPosition = coldef.PositionOfField
                    Exit For

                End If

            Next coldef
        End If

        Return ColumnPosition

    End Function

    ''' <summary>
    ''' Replaces text in the active cell for the column of the last search, returning False when
    ''' that column is unknown. ReplaceBusy is set only for the duration of each EndEdit call.
    ''' </summary>
    Public Function ReplaceText(oldtext As String, newtext As String) As Boolean

        ReplaceText = False

        If Not VarColsMinutes.ContainsKey(StoredSearchData.ColumnID) Then Exit Function

        Select Case VarColsMinutes(StoredSearchData.ColumnID).FieldFormat

            Case Ixdaza.CommonApi.FieldFormat.Numeric, Ixdaza.CommonApi.FieldFormat.Date
                'Not predefined value
                ReplaceBusy = True
                ' Numeric and date cells are not partly replaced. The whole new text is written.
                EndEdit(newtext, ReplaceText, Nothing, Nothing, False)
                ReplaceBusy = False

            Case Ixdaza.CommonApi.FieldFormat.Text

                ' The space string is 100 characters long. A cell showing a name, 100 spaces and
                ' then "[" is collapsed to two spaces before "[" ahead of the replacement. For
                ' example, "Steel" followed by 100 spaces and "[MT1]" becomes "Steel  [MT1]".
                Dim space = " ".PadRight(100)
                Dim TextCell As String = Me.wbView.ActiveCell.Text.Replace(space & "[", "  [")

                Dim TextUpdated = MyReplace(TextCell, oldtext, newtext)

                ' EndEdit runs only when the replacement actually changed the text. Otherwise
                ' ReplaceText stays False.
                If TextUpdated <> TextCell Then
                    ReplaceBusy = True
                    EndEdit(TextUpdated, ReplaceText, Nothing, Nothing, False)
                    ReplaceBusy = False
                End If

        End Select

    End Function

    ''' <summary>
    ''' When both the cell text and the find text are empty, the replacement is returned as is, so
    ''' an empty cell can be filled.
    ''' </summary>
    Private Function MyReplace(ByVal expression As String, ByVal find As String, ByVal replacement As String) As String

        If expression = "" AndAlso find = "" Then
            MyReplace = replacement
        Else
            'Replace is case sensitive
            If StoredSearchData.OptionMatch Then
                MyReplace = expression.Replace(find, replacement)
            Else
                ' The Visual Basic Replace call starts at position 1, uses count -1 to replace
                ' every occurrence, and compares as text, which ignores case.
                MyReplace = Replace(expression, find, replacement, 1, -1, CompareMethod.Text)
            End If

        End If

    End Function

    ''' <summary>
    ''' Turns displayed list-box text into the value to store. HardColumnName always receives
    ''' coldef.HardColumnName first. It is remapped to MaterialKindID or TimeKindID only when
    ''' ListBox is not 3, 4 or 5, because those cases return earlier.
    ''' </summary>
    Private Function AdaptVirtualFields(ByVal coldef As ColumnDefiner, ByVal TextFromCell As String, Optional ByRef HardColumnName As String = "") As String

        'Virtual field list box (Article Type & Kind)
        HardColumnName = coldef.HardColumnName
        ' ListBox 3 keeps the text before the first space, so "MT01 Steel" gives "MT01". A text
        ' with no space, or one starting with a space, is returned unchanged.
        If coldef.ListBox = 3 Then
            Dim TextToUse As String = TextFromCell
            If TextToUse <> "" Then
                Dim p0 As Integer = TextToUse.IndexOf(" ")
                If p0 > 0 Then
                    TextToUse = TextToUse.Substring(0, p0)
                    Return TextToUse
                End If
            End If
            Return TextFromCell

            'Virtual field List box (Group & Name)
        ElseIf coldef.ListBox = 4 Or coldef.ListBox = 5 Then

            Dim TextToUse As String = TextFromCell
            If TextToUse <> "" Then
                ' ListBox 4 or 5 keeps the part between the first "[" and the first "]", so "Steel
                ' [MT01]" gives "MT01". The text is returned unchanged if the brackets are
                ' missing, empty or out of order.
                Dim p1 As Integer = TextToUse.IndexOf("[") + 1
                Dim p2 As Integer = TextToUse.IndexOf("]")
                If p1 > 0 And p2 > p1 Then
                    TextToUse = TextToUse.Substring(p1, p2 - p1)
                    Return TextToUse
                End If
            End If
            Return TextFromCell

        End If

        Select Case coldef.HardColumnName

            Case "KindAndNameMT", "NameAndKindMT", "FullNameMT"
                'Raw Material
                HardColumnName = "MaterialKindID"

            Case "KindAndNameWF", "NameAndKindWF", "FullNameWF"
                'Work Force
                HardColumnName = "TimeKindID"

        End Select

        Select Case coldef.HardColumnName

            Case "KindAndNameMT", "KindAndNameWF"

                Dim TextToUse As String = TextFromCell
                If TextToUse <> "" Then
                    Dim p0 As Integer = TextToUse.IndexOf(" ")
                    ' Unlike the ListBox 3 case, a leading space (index 0) is also cut here, which
                    ' yields an empty string.
                    If p0 >= 0 Then TextToUse = TextToUse.Substring(0, p0)
                End If
                Return TextToUse

            Case "NameAndKindMT", "NameAndKindWF", "FullNameMT", "FullNameWF"

                Dim TextToUse As String = TextFromCell
                If TextToUse <> "" Then
                    Dim p1 As Integer = TextToUse.IndexOf("[") + 1
                    Dim p2 As Integer = TextToUse.IndexOf("]")
                    If p1 > 0 And p2 > p1 Then
                        TextToUse = TextToUse.Substring(p1, p2 - p1)
                    End If
                End If
                Return TextToUse

            Case Else

        End Select

        ' Columns that match none of the cases above keep the cell text as is.
        Return TextFromCell

    End Function

#End Region

End Class
End Namespace
