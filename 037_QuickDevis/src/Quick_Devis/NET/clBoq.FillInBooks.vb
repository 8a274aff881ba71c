' Rebuilds the bill of quantities in two linked worksheets from the BoQ table. The condensed sheet
' gets one row per record, the expanded sheet gets a two-row total block after each branch's
' content, and a tree view mirrors the hierarchy. FillInBooks either rebuilds everything (empty
' parent task) or refills only the records under one task: it inserts rows first, then writes
' records in table order while a per-level stack tracks the open branches. A second, bottom-up
' pass over the condensed rows places child sums on branch rows and formats them, after which user
' columns, progress, sharing and conditional formatting are refreshed. Workbook updates are
' suspended and the class is marked busy throughout, and both are restored in Finally blocks.
Imports LorsaTro.Common.Constantes
Imports GemBox.Spreadsheet
Imports MelneRia
Imports System.Data.SQLite
Imports System.ComponentModel
Imports Ixdaza.Macro

Imports QDV_Editor
Imports Ixdaza.DynamicCompilation
Imports Ixdaza.Macro.Wrappers
Imports LorsaTro.Data
Imports QDVAnalytics
Imports Elegant.Ui


Imports Dispatcher
Imports Elegant.Ui.ToggleButton
Imports QDVGroupManager
Imports GroupManagerBoQLib
Imports QDVArticleManager
Imports AddonCommon
Imports Qdv.Wrappers
Imports IxbeTec
Imports QDV_GUI



Imports QDVUserAPI
Imports Ixdaza.UserApi

Namespace Quick_Devis.NET
    Partial Public Class clBoq
        Implements ISpecialCommands
#Region " Methods "


#Region " Write "


#Region " Create "
        ''' <summary>
        ''' With ParentTaskPassed empty, the whole book is rebuilt starting at condensed row 2.
        ''' Otherwise only records whose hex index starts with the task's significant part are
        ''' rewritten, from FirstRowInCondensed and FirstRowInExpanded, with RowsToInsertInExpanded
        ''' rows opened in the expanded sheet first. AvoidCreatingFirstRowInCondensed changes how
        ''' condensed rows are inserted in that partial mode, and FormatRows makes it format leaf
        ''' rows too. Anomalies are collected and shown in one message at the end rather than
        ''' stopping the fill.
        ''' </summary>
        Friend Sub FillInBooks(Optional ByVal ParentTaskPassed As String = "", Optional ByVal FirstRowInCondensed As Integer = 2, Optional ByVal FirstRowInExpanded As Integer = 13, Optional ByVal RowsToInsertInExpanded As Integer = 10, Optional ByVal AvoidCreatingFirstRowInCondensed As Boolean = False, Optional ByVal FormatRows As Boolean = False)
            Try
                ' Paired with EndUpdate in the outer Finally, so screen updates resume even when
                ' an exception escapes.
                wbView.BeginUpdate()

                ' Calculation stays automatic while rows are filled and in the outer Finally,
                ' whatever it was on entry.
                wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Automatic

                ' Column tables, headers and font images are reloaded only for a full rebuild; a
                ' partial refill works with the ones already loaded.
                If ParentTaskPassed = "" Then
                    FillColumnTables()
                    FillColumnHeaders()
                    GetFontsImage()
                End If

                ' *** S1 ****
                Dim CurrentRow As Integer
                ' Latest tree node per level, indexes 0 to 8: a new node at level L is added under
                ' NodeBoQ(L - 1), so levels must stay within 0 to 8.
                Dim NodeBoQ(8) As TreeNode
                Dim CurrentLevel As Integer
                Dim LastRowInExpanded As Integer
                Dim ArrayLevels() As PushOnBoQ
                ' Stack of open branches, one slot per level 0 to 8: each slot holds the branch's
                ' condensed row, data memo, owner and merge id, read back when that branch's total
                ' block is written.
                ReDim ArrayLevels(8)
                Dim ErrorEncountered As Boolean = False
                ' End of the inserted, still empty band in the expanded sheet; writing must stay
                ' at least 5 rows above it, and InsertMoreRowsInExpanded moves it down when
                ' writing gets close.
                Dim P_LastRowInExpanded As Integer
                Dim ErrDescription As String = ""
                Dim TotalCount As Integer = 0
                Dim LastCol As Integer
                Dim MaxOfCondensedBoQ As Integer
                Dim CurrentLevelFor1stRecord As Integer

                ' A partial refill starts from an empty tree, and nodes are re-added only when
                ' ParentTaskPassed is empty, so the tree stays empty in that mode.
                If ParentTaskPassed <> "" Then
                    frmEstimate.TreeView1.BeginUpdate()
                    frmEstimate.TreeView1.Nodes.Clear()
                End If

                Dim wasBackgroundCalculation As Boolean

                ' Background calculation is remembered and turned off only for a full rebuild; the
                ' Finally restores it along with the sheet protection.
                If ParentTaskPassed = "" Then
                    wasBackgroundCalculation = wbView.BackgroundCalculation
                    wbView.BackgroundCalculation = False
                    frmEstimate.UnprotectBOQ()
                End If

                Try
                    ' Set state to busy in order to avoid changes to be taken into account when done by code
                    State = ClassState.Busy

                    ' Hide all zeros
                    CondensedWorksheet.WindowInfo.DisplayZeros = False
                    ExpandedWorksheet.WindowInfo.DisplayZeros = False

                    ' Rows 1 to 10 and columns A to Z of the expanded sheet hold headers and
                    ' internal data. The code below reads column tags from row index 7 and flags
                    ' from rows 0, 2, 8 and 9, and only columns from index 26 (after Z) onward are
                    ' looped over as visible columns.
                    ExpandedWorksheet.Cells("1:10").EntireRow.Hidden = True
                    ExpandedWorksheet.Cells("A:Z").EntireColumn.Hidden = True

                    Dim curData As DataTable
                    Dim Record As DataRow
                    Dim BranchToStartWith As Integer = 0

                    ' Open Recordset
                    If ParentTaskPassed = "" Then
                        ' Full rebuild: the position check further down expects these rows to
                        ' carry BOQPosOnScreen values 1, 2, 3 and so on in row order.
                        curData = OpenRecordset("WHERE BOQPosOnScreen >= 0")
                        TotalCount = curData.Rows.Count
                        BranchToStartWith = 0
                    Else
                        ' The branch's level minus one becomes the level of its first record. The
                        ' LIKE pattern selects records whose BOQHexIndex starts with the task's
                        ' significant part, with single quotes doubled so the prefix stays one SQL
                        ' literal.
                        BranchToStartWith = QDAPI.Common.SignificantLevel(ParentTaskPassed) - 1
                        curData = OpenRecordset("WHERE `BOQHexIndex` LIKE '" & QDAPI.Common.SignificantPart(ParentTaskPassed).Replace("'", "''") & "%'")
                        TotalCount = curData.Rows.Count
                    End If

                    ' An empty result makes this throw; the exception lands in the outer Catch of
                    ' this block and is reported as an anomaly.
                    Record = curData.Rows(0)

                    ' CurrentPosOnScreenForCreateParentLink numbers the tree keys and tags, while
                    ' CurrentPosOnScreen counts the position each record is expected to have.
                    Dim CurrentPosOnScreenForCreateParentLink As Integer = 0
                    Dim PosOnScreen As Integer = 0
                    Dim CurrentHexIndex As String = ""
                    Dim CurrentPosOnScreen As Integer = 0
                    Dim OldLevel As Integer = 0
                    Dim i As Integer = 0

                    Try
                        If ParentTaskPassed = "" Then

                            ' Insert appropriate rows
                            If TotalCount > 1 Then
                                ' The template already has a row for the first record, so
                                ' TotalCount - 1 rows are added: with 5 records, rows 4:7 are
                                ' inserted.
                                CondensedWorksheet.[Range]("4:" & Format(4 + TotalCount - 2, "0")).EntireRow.Insert()
                            End If

                            Dim FontsWereDefined As Boolean = FontsDefined

                            ' Opens a large empty buffer in the expanded sheet; whatever stays
                            ' unused is deleted once all records are written.
                            ExpandedWorksheet.Range("14:65530").EntireRow.Insert()
                            P_LastRowInExpanded = 65530

                        Else
                            ' Counts the on-screen records of the whole BoQ, not only of the
                            ' branch; the count decides below whether the extra condensed rows are
                            ' inserted.
                            MaxOfCondensedBoQ = CountRecordsInBOQ("WHERE BOQPosOnScreen >= 0")

                            Dim ActualMax As Integer = CInt(CondensedValues(2, 228).Number)

                            ' Insert appropriate rows
                            If Not AvoidCreatingFirstRowInCondensed Then
                                ' Opens TotalCount rows right after the first condensed row: with
                                ' FirstRowInCondensed 2 and 3 records, rows 3:5.
                                CondensedWorksheet.[Range](Format(FirstRowInCondensed + 1, "0") & ":" & Format(FirstRowInCondensed + TotalCount, "0")).EntireRow.Insert()
                            Else
                                ' Finds the first row from 2 whose column 220 cell is missing or
                                ' shorter than 24 characters and inserts a single row just after
                                ' it. The remaining TotalCount - 2 rows are inserted after
                                ' FirstRowInCondensed + 1 only when the whole BoQ holds more than
                                ' 2 records.
                                Dim Limit As Integer = 0
                                Dim idex As Integer = 0
                                For Limit = 2 To 65536
                                    If IsNothing(CondensedValues(Limit, 220)) Then
                                        idex = Limit + 1
                                        Exit For
                                    Else
                                        If Len(CondensedValues(Limit, 220).Text) < 24 Then
                                            idex = Limit + 1
                                            Exit For
                                        End If
                                    End If
                                Next

                                CondensedWorksheet.[Range](Format(idex, "0") & ":" & Format(idex, "0")).EntireRow.Insert()

                                If MaxOfCondensedBoQ > 2 Then
                                    CondensedWorksheet.[Range](Format(FirstRowInCondensed + 2, "0") & ":" & Format(FirstRowInCondensed + TotalCount - 1, "0")).EntireRow.Insert()
                                End If

                            End If


                            Dim RowsToInst As Integer = RowsToInsertInExpanded

                            ' Inserts RowsToInst + 1 rows after the first expanded row: with 13
                            ' and 10, rows 14:24, and 24 becomes the buffer end.
                            ExpandedWorksheet.Range(Format(FirstRowInExpanded + 1, "0") & ":" & Format(FirstRowInExpanded + 1 + RowsToInst, "0")).EntireRow.Insert()
                            wbView.ActiveWorkbookSet.Calculate()

                            P_LastRowInExpanded = FirstRowInExpanded + 1 + RowsToInst

                            ' When the inserted band has no top border, its inside vertical lines
                            ' are removed and its top and inside horizontal borders are drawn
                            ' continuous.
                            If ExpandedWorksheet.Range("A" & Format(FirstRowInExpanded + 1, "0") & ":" & QDAPI.Common.GetColumnAsLetters(MaxCol) & Format(FirstRowInExpanded + 1 + RowsToInst, "0")).Borders(SpreadsheetGear.BordersIndex.EdgeTop).LineStyle = SpreadsheetGear.LineStyle.None Then
                                ExpandedWorksheet.Range("A" & Format(FirstRowInExpanded + 1, "0") & ":" & QDAPI.Common.GetColumnAsLetters(MaxCol) & Format(FirstRowInExpanded + 1 + RowsToInst, "0")).Borders(SpreadsheetGear.BordersIndex.InsideVertical).LineStyle = SpreadsheetGear.LineStyle.None
                                ExpandedWorksheet.Range("A" & Format(FirstRowInExpanded + 1, "0") & ":" & QDAPI.Common.GetColumnAsLetters(MaxCol) & Format(FirstRowInExpanded + 1 + RowsToInst, "0")).Borders(SpreadsheetGear.BordersIndex.EdgeTop).LineStyle = SpreadsheetGear.LineStyle.Continuous
                                ExpandedWorksheet.Range("A" & Format(FirstRowInExpanded + 1, "0") & ":" & QDAPI.Common.GetColumnAsLetters(MaxCol) & Format(FirstRowInExpanded + 1 + RowsToInst, "0")).Borders(SpreadsheetGear.BordersIndex.InsideHorizontal).LineStyle = SpreadsheetGear.LineStyle.Continuous
                            End If

                            ResetRangeInWbs(FirstRowInCondensed, FirstRowInCondensed + TotalCount - 1, FirstRowInExpanded, FirstRowInExpanded + RowsToInst)

                        End If
                    Catch ex As Exception
                        ' Insertion errors are only recorded; the records are still written and
                        ' the message appears at the end.
                        ErrorEncountered = True
                        ErrDescription = ex.Message & vbCrLf & ex.StackTrace
                    End Try
                    ' *** E1 ***

                    LastRowInExpanded = FirstRowInExpanded

                    Dim BoqTree = frmEstimate.TreeView1

                    BoqTree.Nodes.Clear()

                    ' Loop through ranges starting 1 row below 1st row
                    CurrentRow = 2

                    ' Keep track of current hex index
                    CurrentHexIndex = Trim(CStr(Record("BOQHexIndex")))

                    If ParentTaskPassed = "" Then
                        ' The root node's key is K plus a five-digit counter, K00000 here and
                        ' K00001 for the next record, and its tag appends the same counter to the
                        ' hex index. Image indexes 2 and 3 mark a node without children until a
                        ' child is added under it.
                        NodeBoQ(0) = BoqTree.Nodes.Add("K" & Format(CurrentPosOnScreenForCreateParentLink, "00000"), NotNull(Record("BOQLabel")))

                        NodeBoQ(0).Tag = CurrentHexIndex & Format(CurrentPosOnScreenForCreateParentLink, "00000")
                        NodeBoQ(0).ImageIndex = 2
                        NodeBoQ(0).SelectedImageIndex = 3
                    End If

                    CurrentPosOnScreenForCreateParentLink += 1

                    ' Set current position on screen
                    PosOnScreen = CInt(Record("BOQPosOnScreen"))

                    ' Increment current position #
                    CurrentPosOnScreen += 1

                    If ParentTaskPassed = "" Then
                        ' The first record must sit at position 1; a mismatch only records an
                        ' anomaly, and filling goes on.
                        If PosOnScreen <> CurrentPosOnScreen Then
                            ErrorEncountered = True
                            ErrDescription = My.Resources.Resources.BoQ_Msg_PosOnScreen
                        End If
                    End If

                    ' Insert more rows in Expanded if needed
                    If FirstRowInExpanded > P_LastRowInExpanded - 5 Then
                        ' Grows the buffer by 10 rows if the first expanded row is within 5 rows
                        ' of its end, as can happen in a partial refill with few rows opened.
                        P_LastRowInExpanded = InsertMoreRowsInExpanded(P_LastRowInExpanded, 10)
                    End If

                    ' The first record goes to the first condensed row at the branch's level, with
                    ' 65536 passed as the buffer end; later records get P_LastRowInExpanded
                    ' instead.
                    WriteRowToWorkbook(FirstRowInCondensed, Record, BranchToStartWith, LastRowInExpanded, 65536, -1, False)

                    ' Goto next row in table
                    CurrentRow += 1

                    ' Save to reference, the database row for this index & record level
                    CurrentLevel = 0

                    If ParentTaskPassed = "" Then
                        CurrentLevel = 0
                        ' A full rebuild keeps the root at level 0 with row 0. A partial refill
                        ' stores the branch at its own level with FirstRowInCondensed, so the
                        ' branch's total points at that row.
                        ArrayLevels(CurrentLevel).Row = 0
                    Else
                        CurrentLevel = QDAPI.Common.SignificantLevel(ParentTaskPassed) - 1
                        ArrayLevels(CurrentLevel).Row = FirstRowInCondensed
                    End If

                    ' DBNull memos become Nothing, so the total-writing code receives Nothing
                    ' rather than DBNull.
                    ArrayLevels(CurrentLevel).DataMemo = If(Not IsDBNull(Record("BOQDataMemo")), Record("BOQDataMemo"), Nothing)
                    ArrayLevels(CurrentLevel).Owner = CStr(Record("BOQTheTaskOwner"))
                    ArrayLevels(CurrentLevel).MergeId = CStr(Record("BOQGuid"))

                    QDAPI.clGuiWrapper.MainWaitingBar.StartProcess(My.Resources.Resources.RefillWBSRow & 1 & "/" & curData.Rows.Count, curData.Rows.Count, False, False)

                    ' Loop thru matching rows
                    For BoqMaxRange As Integer = 1 To curData.Rows.Count - 1

                        ' The progress text is refreshed only when BoqMaxRange - 1 is a multiple
                        ' of 100, that is for records 1, 101, 201 and so on.
                        If (BoqMaxRange - 1) Mod 100 = 0 Then QDAPI.clGuiWrapper.MainWaitingBar.UpdateProgress(My.Resources.Resources.RefillWBSRow & BoqMaxRange - 1 & "/" & curData.Rows.Count, BoqMaxRange - 1)

                        Record = curData.Rows(BoqMaxRange)

                        Try

                            ' GetLevel reads the level from the record's first field.
                            CurrentLevel = GetLevel(CStr(Record.Item(0)))
                            ' A shallower record closes every open branch from OldLevel - 1 down
                            ' to its own level, and each closed branch gets a two-row total block
                            ' in the expanded sheet. The previous record itself, at OldLevel, gets
                            ' none. Example: going from level 3 to level 1 writes totals for
                            ' ArrayLevels(2) and then ArrayLevels(1).
                            If CurrentLevel < OldLevel Then
                                For i = OldLevel - 1 To CurrentLevel Step -1
                                    For Each prop As Integer In CondensedRefs.Keys
                                        ' No Hidden cells (to be improved: should use a list of mandatory cells)
                                        Dim value As Integer = CondensedRefs(prop)

                                        ' Only condensed header columns are linked, and column 0
                                        ' is wrapped in Trim. The A1 reference uses Row + 1
                                        ' because SetFormula indexes are zero-based: a stored row
                                        ' 4 gives $5.
                                        If CondensedHeaderCols.Contains(value) Then
                                            If value = 0 Then
                                                DetailedValues.SetFormula(LastRowInExpanded, prop, "=Trim(Condensed_BOQ!$" & QDAPI.Common.GetColumnAsLetters(value) & "$" & Format(ArrayLevels(i).Row + 1, "0") & ")")
                                            Else
                                                DetailedValues.SetFormula(LastRowInExpanded, prop, "=Condensed_BOQ!$" & QDAPI.Common.GetColumnAsLetters(value) & "$" & Format(ArrayLevels(i).Row + 1, "0"))
                                                ' Column 3 also carries the condensed cell's comment
                                                ' over, or clears any comment already in the total
                                                ' row.
                                                If value = 3 Then
                                                    Dim cm As SpreadsheetGear.IComment = CondensedWorksheet.Cells(ArrayLevels(i).Row, value).Comment
                                                    If cm Is Nothing Then
                                                        ExpandedWorksheet.Cells(LastRowInExpanded, prop).ClearComments()
                                                    Else
                                                        ExpandedWorksheet.Cells(LastRowInExpanded, prop).AddComment(cm.ToString())
                                                    End If

                                                End If

                                            End If
                                        End If
                                    Next

                                    WriteUnitLanguageInTotal(LastRowInExpanded, ArrayLevels(i).DataMemo)
                                    ' Owner and merge id are copied only into columns tagged
                                    ' _Owner or _MergeId in row 7 whose row 9 flag contains T.
                                    For LastCol = 26 To MaxCol
                                        Select Case ExpandedWorksheet.Cells(7, LastCol).Text
                                            Case "_Owner"
                                                If ExpandedWorksheet.Cells(9, LastCol).Text.ToUpper.Contains("T") Then ExpandedWorksheet.Cells(LastRowInExpanded, LastCol).Value = ArrayLevels(i).Owner
                                            Case "_MergeId"
                                                If ExpandedWorksheet.Cells(9, LastCol).Text.ToUpper.Contains("T") Then ExpandedWorksheet.Cells(LastRowInExpanded, LastCol).Value = ArrayLevels(i).MergeId

                                        End Select
                                    Next

                                    ' Lookup description in Condensed sheet
                                    Dim Formula As String = "=" & Chr(34) & My.Resources.Resources.BoQ_TotalChapter & " " & Chr(34) & " & Trim(Condensed_BOQ!$A$" & Format(ArrayLevels(i).Row + 1, "0") & ")"
                                    ' The total row's description is the localized total-chapter
                                    ' label followed by the trimmed condensed description, kept as
                                    ' a formula so a renamed branch also renames its total.
                                    DetailedValues.SetFormula(LastRowInExpanded, ColumnDesc, Formula)

                                    ' Each description language column gets the same label in that
                                    ' column's culture; a language name that CultureInfo rejects
                                    ' falls back to en-US.
                                    For Each ColKey As Integer In ColumnDescLanguages.Keys

                                        Dim LanguageOfCol As String = ""
                                        ' GetSpecialColumnType parses the row 7 tag and returns
                                        ' the column's language through LanguageOfCol.
                                        Dim SpColType As MelneRia.frmSpecialColumn.SpecialColumnType = MelneRia.frmSpecialColumn.GetSpecialColumnType(ExpandedWorksheet.Cells(7, ColKey).Text, LanguageOfCol)

                                        If SpColType = MelneRia.frmSpecialColumn.SpecialColumnType.Language Then

                                            Dim ci As System.Globalization.CultureInfo
                                            Try
                                                ci = New System.Globalization.CultureInfo(LanguageOfCol)
                                            Catch ex As Exception
                                                ci = New System.Globalization.CultureInfo("en-US")
                                            End Try
                                            Dim TotalChapterLabel As String
                                            TotalChapterLabel = My.Resources.Resources.ResourceManager.GetString("BoQ_TotalChapter", ci)
                                            Formula = "=" & Chr(34) & TotalChapterLabel & " " & Chr(34) & " & Trim(Condensed_BOQ!$A$" & Format(ArrayLevels(i).Row + 1, "0") & ")"
                                            DetailedValues.SetFormula(LastRowInExpanded, ColKey, Formula)

                                        End If
                                    Next

                                    ' Quantity, unit, columns linked to condensed columns 6 or 7,
                                    ' unit language columns and the owner column (when present)
                                    ' are left editable on the total row.
                                    ExpandedWorksheet.Cells(LastRowInExpanded, ColumnQty).Locked = False
                                    ExpandedWorksheet.Cells(LastRowInExpanded, ColumnUnit).Locked = False

                                    For Each Key As Integer In CondensedRefs.Keys
                                        If CondensedRefs(Key) = 6 OrElse CondensedRefs(Key) = 7 Then
                                            ExpandedWorksheet.Cells(LastRowInExpanded, Key).Locked = False
                                        End If

                                    Next

                                    For Each ColKey As Integer In ColumnUnitLanguages.Keys
                                        ExpandedWorksheet.Cells(LastRowInExpanded, ColKey).Locked = False
                                    Next


                                    If ColumnOwner <> -1 Then ExpandedWorksheet.Cells(LastRowInExpanded, ColumnOwner).Locked = False

                                    ' Column 6 (G) of both total rows holds =Row(), so each cell
                                    ' shows its own one-based row number even after rows move.
                                    DetailedValues.SetFormula(LastRowInExpanded, 6, "=Row()")
                                    DetailedValues.SetFormula(LastRowInExpanded + 1, 6, "=Row()")

                                    ' Column 228 of the branch's condensed row points at the first
                                    ' total row's G cell, so it holds that total's one-based row
                                    ' number; the formatting pass later subtracts 1 to get the
                                    ' zero-based row back.
                                    CondensedValues.SetFormula(ArrayLevels(i).Row, 228, "=Expanded_BOQ!G" & Format(LastRowInExpanded + 1, "0"))


                                    ' Each total block takes two rows.
                                    LastRowInExpanded = LastRowInExpanded + 2
                                Next

                            End If

                            OldLevel = CurrentLevel

                            CurrentHexIndex = Trim(CStr(Record.Item("BOQHexIndex")))

                            If ParentTaskPassed = "" Then
                                ' The new node hangs under the latest node one level up, which
                                ' then switches to images 0 and 1; this needs CurrentLevel to be
                                ' at least 1.
                                NodeBoQ(CurrentLevel) = NodeBoQ(CurrentLevel - 1).Nodes.Add("K" & Format(CurrentPosOnScreenForCreateParentLink, "00000"), NotNull(Record("BOQLabel")))
                                NodeBoQ(CurrentLevel - 1).ImageIndex = 0
                                NodeBoQ(CurrentLevel - 1).SelectedImageIndex = 1
                                NodeBoQ(CurrentLevel).ImageIndex = 2
                                NodeBoQ(CurrentLevel).SelectedImageIndex = 3
                                NodeBoQ(CurrentLevel).Tag = CurrentHexIndex & Format(CurrentPosOnScreenForCreateParentLink, "00000")
                            End If

                            CurrentPosOnScreenForCreateParentLink += 1
                            PosOnScreen = CInt(Record.Item("BOQPosOnScreen"))

                            ' The condensed row is PosOnScreen + 1, the same row
                            ' WriteRowToWorkbook uses below, so a record at position 1 sits at row
                            ' 2.
                            ArrayLevels(CurrentLevel).Row = PosOnScreen + 1

                            ArrayLevels(CurrentLevel).DataMemo = If(Not IsDBNull(Record.Item("BOQDataMemo")), Record.Item("BOQDataMemo"), Nothing)
                            ArrayLevels(CurrentLevel).Owner = CStr(Record.Item("BOQTheTaskOwner"))
                            ArrayLevels(CurrentLevel).MergeId = CStr(Record.Item("BOQGuid"))


                            ' Positions must run consecutively: after record n the next must be at
                            ' n + 1, otherwise an anomaly is recorded.
                            CurrentPosOnScreen += 1

                            If ParentTaskPassed = "" Then
                                If PosOnScreen <> CurrentPosOnScreen Then
                                    ErrorEncountered = True
                                    ErrDescription = My.Resources.Resources.BoQ_Msg_PosOnScreen
                                End If
                            End If

                            ' Insert more rows in Expanded if needed
                            If LastRowInExpanded > P_LastRowInExpanded - 5 Then

                                ' Inside the loop the buffer grows by 100 rows whenever writing
                                ' comes within 5 rows of its end.
                                P_LastRowInExpanded = InsertMoreRowsInExpanded(P_LastRowInExpanded, 100)

                            End If

                            ' Write current row to workbook
                            WriteRowToWorkbook(PosOnScreen + 1, Record, CurrentLevel, LastRowInExpanded, P_LastRowInExpanded, -1, False)

                            ' Goto next row in table
                            CurrentRow += 1

                        Catch ex As Exception
                            ' A failing record is reported and the loop moves on to the next one.
                            MyError(ex, True)
                        End Try

                    Next
                    QDAPI.clGuiWrapper.MainWaitingBar.StopProcess()

                    If ParentTaskPassed = "" Then

                        ' TreeviewActionsBusy is raised only while the tree is expanded.
                        frmEstimate.TreeviewActionsBusy = True
                        BoqTree.Nodes(0).ExpandAll()
                        frmEstimate.TreeviewActionsBusy = False

                    End If

                    BoqTree = Nothing

                    wbView.ActiveWorkbookSet.Calculate()
                    ' After the last record, branches still open are closed from the deepest down
                    ' to r. In a full rebuild r is 1, so the root gets no total block; in a
                    ' partial refill r is BranchToStartWith, so the refilled branch gets its own.
                    ' Example: a last record at level 4 in a full rebuild closes levels 3, 2 and
                    ' 1.
                    Dim last_level As Integer = OldLevel - 1

                    Dim r As Integer = CInt(IIf(ParentTaskPassed = "", BranchToStartWith + 1, BranchToStartWith))

                    For i = last_level To r Step -1
                        ' Level 0 never gets a total here, even when r is 0.
                        If i < 1 Then Exit For

                        ' The same 5-row margin as in the record loop is checked before each
                        ' block.
                        If P_LastRowInExpanded - LastRowInExpanded < 5 Then
                            P_LastRowInExpanded = InsertMoreRowsInExpanded(P_LastRowInExpanded, 100)
                        End If

                        ' Same block as in the record loop, except that column 3 comments are not
                        ' copied here.
                        For Each prop As Integer In CondensedRefs.Keys
                            ' No Hidden cells (to be improved: should use a list of mandatory cells)
                            Dim value As Integer = CondensedRefs(prop)
                            If CondensedHeaderCols.Contains(value) Then
                                If value = 0 Then
                                    DetailedValues.SetFormula(LastRowInExpanded, prop, "=Trim(Condensed_BOQ!$" & QDAPI.Common.GetColumnAsLetters(value) & "$" & Format(ArrayLevels(i).Row + 1, "0") & ")")
                                Else
                                    DetailedValues.SetFormula(LastRowInExpanded, prop, "=Condensed_BOQ!$" & QDAPI.Common.GetColumnAsLetters(value) & "$" & Format(ArrayLevels(i).Row + 1, "0"))

                                End If


                            End If
                        Next


                        ' Write Data memo to unit language column
                        WriteUnitLanguageInTotal(LastRowInExpanded, ArrayLevels(i).DataMemo)

                        For LastCol = 26 To MaxCol
                            Select Case ExpandedWorksheet.Cells(7, LastCol).Text
                                Case "_Owner"
                                    If ExpandedWorksheet.Cells(9, LastCol).Text.ToUpper.Contains("T") Then ExpandedWorksheet.Cells(LastRowInExpanded, LastCol).Value = ArrayLevels(i).Owner
                                Case "_MergeId"
                                    If ExpandedWorksheet.Cells(9, LastCol).Text.ToUpper.Contains("T") Then ExpandedWorksheet.Cells(LastRowInExpanded, LastCol).Value = ArrayLevels(i).MergeId

                            End Select
                        Next

                        ' Lookup description in Condensed sheet
                        Dim Formula As String = "=" & Chr(34) & My.Resources.Resources.BoQ_TotalChapter & " " & Chr(34) & " & Trim(Condensed_BOQ!$A$" & Format(ArrayLevels(i).Row + 1, "0") & ")"
                        DetailedValues.SetFormula(LastRowInExpanded, ColumnDesc, Formula)

                        For Each ColKey As Integer In ColumnDescLanguages.Keys

                            Dim LanguageOfCol As String = ""
                            Dim SpColType As MelneRia.frmSpecialColumn.SpecialColumnType = MelneRia.frmSpecialColumn.GetSpecialColumnType(ExpandedWorksheet.Cells(7, ColKey).Text, LanguageOfCol)

                            If SpColType = MelneRia.frmSpecialColumn.SpecialColumnType.Language Then

                                Dim ci As System.Globalization.CultureInfo
                                Try
                                    ci = New System.Globalization.CultureInfo(LanguageOfCol)
                                Catch ex As Exception
                                    ci = New System.Globalization.CultureInfo("en-US")
                                End Try
                                Dim TotalChapterLabel As String
                                TotalChapterLabel = My.Resources.Resources.ResourceManager.GetString("BoQ_TotalChapter", ci)
                                Formula = "=" & Chr(34) & TotalChapterLabel & " " & Chr(34) & " & Trim(Condensed_BOQ!$A$" & Format(ArrayLevels(i).Row + 1, "0") & ")"
                                DetailedValues.SetFormula(LastRowInExpanded, ColKey, Formula)

                            End If
                        Next

                        ExpandedWorksheet.Cells(LastRowInExpanded, ColumnQty).Locked = False
                        ExpandedWorksheet.Cells(LastRowInExpanded, ColumnUnit).Locked = False

                        For Each Key As Integer In CondensedRefs.Keys
                            If CondensedRefs(Key) = 6 OrElse CondensedRefs(Key) = 7 Then
                                ExpandedWorksheet.Cells(LastRowInExpanded, Key).Locked = False
                            End If

                        Next

                        For Each ColKey As Integer In ColumnUnitLanguages.Keys
                            ExpandedWorksheet.Cells(LastRowInExpanded, ColKey).Locked = False
                        Next

                        If ColumnOwner <> -1 Then ExpandedWorksheet.Cells(LastRowInExpanded, ColumnOwner).Locked = False

                        DetailedValues.SetFormula(LastRowInExpanded, 6, "=Row()")
                        DetailedValues.SetFormula(LastRowInExpanded + 1, 6, "=Row()")

                        ' Same link from the branch's condensed column 228 to its total row as in
                        ' the record loop.
                        CondensedValues.SetFormula(ArrayLevels(i).Row, 228, "=Expanded_BOQ!G" & Format(LastRowInExpanded + 1, "0"))

                        LastRowInExpanded = LastRowInExpanded + 2
                    Next

                    ' Remove the remaining empty rows
                    If ParentTaskPassed = "" Then
                        ' A1 row LastRowInExpanded is the last block's spare row: it goes too, since the
                        ' template's own blank row follows the buffer.
                        ExpandedWorksheet.Range(Format(LastRowInExpanded, "0") & ":" & Format(Math.Max(P_LastRowInExpanded, 65530), "0")).EntireRow.Delete()
                    Else

                        ' A partial refill keeps row LastRowInExpanded, deletes the rest of its
                        ' opened band, then sets row heights over the refilled range.
                        ExpandedWorksheet.Range(Format(LastRowInExpanded + 1, "0") & ":" & Format(P_LastRowInExpanded, "0")).EntireRow.Delete()

                        SetRowHeight(FirstRowInExpanded, LastRowInExpanded)
                    End If
                    wbView.ActiveWorkbookSet.Calculate()

                    ' Per level, holds the last condensed row of the run of deeper rows below the
                    ' branch being processed, filled while walking bottom-up; every slot starts at
                    ' TotalCount + 1.
                    Dim SumOfChildRowsInExpanded() As Integer
                    ReDim SumOfChildRowsInExpanded(8)
                    Dim DiffRow As Integer = 0
                    Dim PreviousLevel As Integer = 0

                    ' Condensed row 2, the root, is bold on columns 0 to 27.
                    CellsImageCondensed(2, 0, 2, 27).Font.Bold = True

                    Dim FontsDefinedForFormat As Boolean = FontsDefined

                    For CurrentLevelFor1stRecord = 0 To 8
                        SumOfChildRowsInExpanded(CurrentLevelFor1stRecord) = TotalCount + 1
                    Next

                    QDAPI.clGuiWrapper.MainWaitingBar.StartProcess(My.Resources.Resources.FormattingOfWBSRow & 1 & "/" & TotalCount, TotalCount, False, False)

                    ' Walks the condensed rows bottom-up: from TotalCount + 1 to 2 in a full
                    ' rebuild, from FirstRowInCondensed + TotalCount - 1 to FirstRowInCondensed in
                    ' a partial refill.
                    For CurrentRow = CInt(IIf(ParentTaskPassed = "", TotalCount + 1, FirstRowInCondensed + TotalCount - 1)) To CInt(IIf(ParentTaskPassed = "", 2, FirstRowInCondensed)) Step -1

                        If ParentTaskPassed = "" Then
                            If CurrentRow Mod 100 = 0 Then QDAPI.clGuiWrapper.MainWaitingBar.UpdateProgress(My.Resources.Resources.FormattingOfWBSRow & TotalCount - CurrentRow & "/" & TotalCount, TotalCount - CurrentRow)
                        Else
                            If CurrentRow Mod 100 = 0 Then QDAPI.clGuiWrapper.MainWaitingBar.UpdateProgress(My.Resources.Resources.FormattingOfWBSRow & FirstRowInCondensed + TotalCount - CurrentRow & "/" & TotalCount, FirstRowInCondensed + TotalCount - CurrentRow)

                        End If


                        ' Column 220 holds the text that GetLevel reads the level from.
                        CurrentLevel = GetLevel(CondensedValues(CurrentRow, 220).Text)

                        ' Going up, a deeper row starts a new child run, and this row is the run's
                        ' last row for each level it opens. Trace rows 2 (L0), 3 (L1), 4 (L2), 5
                        ' (L2), 6 (L1): row 6 sets slot 1 to 6 and row 5 sets slot 2 to 5. Branch
                        ' row 3 then sums rows 4 to 5, and root row 2 sums rows 3 to 6.
                        If CurrentLevel > PreviousLevel Then

                            For ChildLevel As Integer = PreviousLevel + 1 To CurrentLevel
                                SumOfChildRowsInExpanded(ChildLevel) = CurrentRow
                            Next

                        End If

                        PreviousLevel = CurrentLevel

                        ' Column 226 stores the record's expanded row as a one-based number; minus
                        ' 1 gives the zero-based row used below.
                        DiffRow = CInt(CondensedValues(CurrentRow, 226).Number - 1)

                        ' A 0 in column 221 marks a branch; any other value is formatted as a leaf
                        ' in the Else part.
                        If CondensedValues(CurrentRow, 221).Number = 0 Then
                            ' Branch row: place the sum of its children
                            PlaceASumIfFormulaInBOQ(CurrentRow, CurrentRow + 1, SumOfChildRowsInExpanded(CurrentLevel + 1), CondensedValues)

                            ' Branches are bold on columns 0 to 27, and columns 0 to 3, 6 and 7
                            ' stay editable.
                            CellsImageCondensed(CurrentRow, 0, CurrentRow, 27).Font.Bold = True
                            CellsImageCondensed(CurrentRow, 0, CurrentRow, 3).Cells.Locked = False

                            CellsImageCondensed(CurrentRow, 7).Cells.Locked = False

                            CellsImageCondensed(CurrentRow, 6).Cells.Locked = False


                            For LastCol = 26 To MaxCol

                                ' On the branch's expanded row, contributor and general columns
                                ' are cleared unless they are description language columns.
                                ' Manpower columns survive only when their row 7 tag starts with
                                ' an underscore. Equipment columns are always cleared. General
                                ' columns are cleared only when their condensed link is not in
                                ' CondensedKeepColsOnBranch.
                                If Not ColumnDescLanguages.ContainsKey(LastCol) Then
                                    Select Case GetContextOfCol(LastCol, False)
                                        Case QDAPI.Common.Context.ContributorManpower
                                            If Not DetailedValues(7, LastCol) Is Nothing AndAlso DetailedValues(7, LastCol).Text.StartsWith("_") Then

                                            Else
                                                DetailedValues.Clear(DiffRow, LastCol)
                                            End If

                                        Case QDAPI.Common.Context.ContributorEquipment
                                            DetailedValues.Clear(DiffRow, LastCol)
                                        Case QDAPI.Common.Context.GeneralNotDataRowRelated
                                            If CondensedRefs.ContainsKey(LastCol) Then
                                                Dim LastCdnsedContext As Integer
                                                LastCdnsedContext = CondensedRefs.Item(LastCol)
                                                If Not CondensedKeepColsOnBranch.Contains(LastCdnsedContext) Then DetailedValues.Clear(DiffRow, LastCol)
                                            End If

                                    End Select
                                End If

                            Next

                            ' Item, description and owner stay editable on the branch row.
                            CellsImageDetailed(DiffRow, ColumnItem).Cells.Locked = False
                            CellsImageDetailed(DiffRow, ColumnDesc).Cells.Locked = False

                            If ColumnOwner <> -1 Then CellsImageDetailed(DiffRow, ColumnOwner).Cells.Locked = False

                            If Not FontsDefined Then
                                For LastCol = 26 To MaxCol
                                    Select Case GetContextOfCol(LastCol, False)
                                        Case QDAPI.Common.Context.GeneralNotDataRowRelated
                                            Dim lcCol As Integer = LastCol
                                            If LastCol <> ColumnDesc Then
                                            End If
                                        Case QDAPI.Common.Context.ContributorEquipment, QDAPI.Common.Context.ContributorManpower
                                    End Select
                                Next
                            Else
                                ' Each branch's total row is found from column 228 minus 1. The
                                ' total that condensed row 2 points to gets style argument 14, and
                                ' every other branch total gets 12.
                                Dim TargetColors As Integer = CInt(CondensedValues(2, 228).Number - 1)
                                Dim CurrentRowInCondensed As Integer = CInt(CondensedValues(CurrentRow, 228).Number - 1)
                                If CurrentRowInCondensed = TargetColors Then
                                    FormatRow(CurrentRowInCondensed, CurrentRowInCondensed, 14, True, False, False, True)
                                Else
                                    FormatRow(CurrentRowInCondensed, CurrentRowInCondensed, 12, True, False, False, True)

                                End If
                            End If


                            ' Format subtotals
                        Else


                            ' Leaf rows get FormatAsMinute. In a partial refill with FormatRows
                            ' they are also formatted, with 8 in minute mode or their level + 1
                            ' otherwise.
                            FormatAsMinute(CurrentRow, DiffRow)

                            If ParentTaskPassed <> "" Then
                                If FormatRows Then
                                    FormatRow(DiffRow, DiffRow, If(frmEstimate.BoQFontsMinuteMode, 8, PreviousLevel + 1), True, False, False, True)

                                End If
                            End If
                        End If

                    Next
                    QDAPI.clGuiWrapper.MainWaitingBar.StopProcess()

                    If ParentTaskPassed <> "" Then
                        ' A partial refill then rewrites the parent task's own row, after its
                        ' content is in place.
                        WriteRowToWorkbook(ParentTaskPassed, False, False, False)
                    End If


                    wbView.ActiveWorkbookSet.Calculate()
                    WriteFreeColumnValues(ParentTaskPassed)

                    ' Adapt the user columns in expanded sheet
                    For LastCol = 26 To MaxCol
                        ' A user column is adapted only when row 0 says User, row 2 is empty, row
                        ' 8 contains C and its row 7 tag is not reserved. Reserved tags are empty,
                        ' _Owner, _MergeId, _MergingDate, _MergingVersion, or a tag starting with
                        ' DESCRIPTION_ or UNIT_, and that prefix comparison is case sensitive on
                        ' the upper-case prefixes.
                        If ExpandedWorksheet.Cells(0, LastCol).Text = "User" And ExpandedWorksheet.Cells(2, LastCol).Text = "" And ExpandedWorksheet.Cells(8, LastCol).Text.Contains("C") Then
                            Dim ColTag As String = ExpandedWorksheet.Cells(7, LastCol).Text
                            If ColTag <> "_Owner" And ColTag <> "_MergeId" And ColTag <> "_MergingDate" And ColTag <> "_MergingVersion" And ColTag <> "" And Not ColTag.StartsWith("Description".ToUpper() & "_") And Not ColTag.StartsWith("Unit".ToUpper() & "_") Then
                                AdaptWBSColumnInExpanded("", LastCol, ColTag)
                            End If
                        End If
                    Next

                    ' Quickly unlock if user column
                    For LastCol = 26 To MaxCol
                        ' Every user column then has its editable fields unlocked, whether it was
                        ' adapted or not.
                        If ExpandedWorksheet.Cells(0, LastCol).Text = "User" Then
                            UnlockEditableFieldsForColumn(LastCol)
                        End If
                    Next

                    Call AdaptProgressInExpanded()

                    wbView.ActiveWorkbookSet.Calculate()
                    InitAfterSharing()

                    ApplyConditionalFormatting(Nothing)

                Catch ex As Exception
                    ' Any error from the fill becomes part of the anomaly message and is not
                    ' rethrown.
                    ErrorEncountered = True
                    ErrDescription = ex.Message & vbCrLf & ex.StackTrace
                Finally
                    ' The class goes back to Idle in every case; protection and background
                    ' calculation are restored only when a full rebuild changed them.
                    State = ClassState.Idle
                    If ParentTaskPassed = "" Then
                        frmEstimate.ProtectBOQ()
                        wbView.BackgroundCalculation = wasBackgroundCalculation
                    End If

                End Try

                frmEstimate.TreeView1.HideSelection = False
                frmEstimate.TreeView1.EndUpdate()
                ' All anomalies go into one critical message, including position mismatches,
                ' insertion errors and the caught exception; only the last description set is
                ' kept.
                If ErrorEncountered Then
                    MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.BoQ_Msg_Anomaly, vbCrLf & vbCrLf, vbCrLf & vbCrLf & ErrDescription), MsgBoxStyle.Critical, My.Resources.Resources.General_Error, CType(0, MsgBoxResult))
                End If

            Catch ex As Exception
                ' Exceptions from outside the inner handler, such as from the first setup calls,
                ' go to MyError.
                MyError(ex, True)
            Finally
                ' EndUpdate and the final calculation run even when an error escaped; calculation
                ' is then automatic again, so the rows show what is typed into them.
                wbView.EndUpdate()
                wbView.ActiveWorkbookSet.Calculate()

                wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Automatic
            End Try

            ' Condensed row heights are autofitted only after a full rebuild, outside the Try,
            ' once screen updates have resumed.
            If ParentTaskPassed = "" Then AutofitRowHeightInCondensed(Nothing)
        End Sub
#End Region


#End Region

#End Region

    End Class
End Namespace
