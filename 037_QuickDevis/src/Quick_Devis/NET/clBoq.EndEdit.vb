' Finishes an in-cell edit of the bill-of-quantities grid. It works on either the condensed sheet
' (tab 0) or the expanded sheet (tab 1). It reads the row's context, forced mode and old value,
' then routes the edit to one of several branches: a direct formula write, an owner or GUID
' change, a free-column write, or a task field chosen by the condensed column number. Changes to
' task data go through estimate.WriteTaskInfo, where a TaskMask picks the fields that are written,
' or through clUndo transactions. The ByRef Entry is often rewritten, for example quoted as text
' or replaced by the row's original formula, and the ByRef Cancel rejects the edit. When the
' method runs to its end, it pushes an undo record, recalculates dirty rows and ends the batched
' view update in Finally.
Imports System.CodeDom
Imports System.Collections.Generic
Imports System.Data.Common
Imports System.Data.SQLite
Imports System.Diagnostics.Eventing.Reader
Imports System.IO
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Threading
Imports GemBox.Spreadsheet
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Imports Ixdaza.UserApi
Imports LorsaTro.ManagementBridge
Imports LorsaTro.WorkbookView
Imports LorsaTroAPI
Imports MelneRia
Imports LorsaTroGroupManager
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells


Namespace Quick_Devis.NET
    Partial Public Class clBoq
        Implements ISpecialCommands

        ''' <summary>
        ''' Complete Entry
        ''' </summary>
        ''' <param name="Row"></param>
        ''' <param name="Column"></param>
        ''' <param name="Entry"></param>
        ''' <param name="Cancel"></param>
        ''' <param name="DoNotAlterUndoRedoStack">In case an undo-transaction is already started</param>
        ''' <param name="UndoText">In case an undo-transaction is already started</param>
        ''' <param name="PosInfoMinutes"></param>
        ''' <param name="RemoveAtAllBranches"></param>
        ''' <param name="AvoidTransactionForQuantity"></param>
        Public Sub EndEditBOQ(ByVal Row As Integer, ByVal Column As Integer, ByRef Entry As String, ByRef Cancel As Boolean,
                              Optional ByVal DoNotAlterUndoRedoStack As Boolean = False, Optional ByVal UndoText As String = "", Optional PosInfoMinutes As clUndoBase2.PositionInfo = Nothing, Optional ByVal RemoveAtAllBranches As Boolean = False, Optional ByVal AvoidTransactionForQuantity As Boolean = False)
            ' lngForcedMode holds the row's current forced mode as read from the sheet; the
            ' forced-line branches compare it with 2 and 1 to decide whether an empty entry is
            ' dropped. ColumnCondensed maps the edited column onto the condensed numbering, so one
            ' Select Case further down serves both tabs; it keeps its initial 0 whenever no
            ' mapping is assigned.
            Dim lngForcedMode As Integer
            Dim ColumnCondensed As Integer

            ' Restarts the class-level stopwatch at the start of every edit; nothing in this
            ' method reads it afterwards.
            stopWatch = Stopwatch.StartNew

            ' Logs an event that carries the current Cancel value. The same call recurs at several
            ' checkpoints below, so a trace shows how far the method got and whether the edit had
            ' already been cancelled at each point.
            Dispatcher.Logger.LogEventToAzure("zezzegeg " & Cancel, Nothing, Nothing)
            ' Screen updates are batched while the edit is processed, except when the API runs in
            ' the SpringProjectCls usage. The Finally block at the end tests the identical
            ' condition, so each BeginUpdate is paired with one EndUpdate, including on every Exit
            ' Sub path inside the Try.
            If QDAPI.Common.UsageOfAPI <> QDAPI.Common.Usage.SpringProjectCls Then
                wbView.BeginUpdate()
            End If

            Try

                ' DirectWBSGoals is raised only for the PERCENT_TO_ALLOCATE_TO_WBS free field. It
                ' triggers a RecalcAllOrWriteRowsOnly call after that field's undo transaction has
                ' been closed.
                Dim DirectWBSGoals As Boolean = False
                ' bMustReturnDirtyRows is set after quantity or forced-value data has been written
                ' to the estimate. It drives the recalculation of the affected task or linked
                ' tasks near the end of the method.
                Dim bMustReturnDirtyRows As Boolean = False
                ' TaskInfo carries the new values, and TaskMask flags which of its fields
                ' WriteTaskInfo must take. The two are linked a few lines below, so every branch
                ' only has to set the value together with its own mask flag.
                Dim TaskInfo As New QDAPI.Estimate.TaskInfo
                Dim TaskMask As New QDAPI.Estimate.TaskMask
                ' Task identifiers are read from column 0 of the expanded sheet or column 220 of
                ' the condensed sheet. A value that is not exactly 24 characters long marks a
                ' sub-line, which belongs to the nearest 24-character row above it.
                Dim GUID As String = ""
                Dim i As Integer = 0
                ' FirstRow is a row on the other sheet from the one being edited. On tab 0 it is
                ' the expanded row taken from condensed column 226 minus one. On tab 1 it is the
                ' condensed row taken from expanded column 5 minus one. For example, a stored 58
                ' gives FirstRow 57.
                Dim FirstRow As Integer = 0
                ' Despite its name, bIsCondensed is set True on the expanded tab (1) and False on
                ' the condensed tab (0). Every "rewrite in detailed" step below relies on that
                ' inversion to pick the sheet it mirrors into.
                Dim bIsCondensed As Boolean = False
                ' FirstQdetailFormula keeps the formula of the edited column on the task row.
                ' After the typed value has been stored in the estimate and mirrored to the other
                ' sheet, Entry is replaced by this formula, so the cell goes back to its formula
                ' instead of holding the typed text.
                Dim FirstQdetailFormula As String = ""
                ' bWriteInfo2File is True when the edited row carries its own 24-character
                ' identifier, or always on the condensed tab. Only then are task-level fields
                ' (label, unit, prices, forced values, coefficients) written; sub-lines mostly
                ' update their task's memo bytes.
                Dim bWriteInfo2File As Boolean = False

                Dim UpperRowToRecalc As Integer = 0
                Dim LowerRowToRecalc As Integer = 0
                Dim wipeUndoRedoStack As Boolean = False

                ' dictChildRows is filled by GetLinkedTasks for forced-value edits. Its keys are
                ' task identifiers that each receive the forced write, and its values plus one are
                ' the condensed rows that get the new entry.
                Dim dictChildRows As New Dictionary(Of String, Integer)

                ' CellContext classifies the edited row. The owner, GUID and checkbox branches
                ' accept the same eleven contexts (KbSn, SnFw, CTVw, KbS4, SbTl, BoRw, SbFw, ITtb,
                ' ItTk, QtFw, SbVw), while other branches accept narrower sets.
                Dim CellContext As QDAPI.Common.Context = QDAPI.Common.Context.Unknown

                ' bTransactionStarted records that one of the special branches (direct cell,
                ' owner, GUID or free column) has taken the edit. Only while it stays False does
                ' the task-field Select Case further down run.
                Dim bTransactionStarted As Boolean
                ' EditOwnerInfo carries the old and new value, the selected cell, range and tab,
                ' and the UndoEdit/RedoEdit delegates. It is handed to clUndo at the end, so
                ' undoing or redoing this edit replays it through those two methods.
                Dim EditOwnerInfo As EditInfo

                ' bDirect is set only when GetContext reports a header on a tab other than 0. Such
                ' cells skip the context and column mapping and are written straight as a formula.
                Dim bDirect As Boolean = False

                'collect positioninfo
                Dim lngActiveTabIndex As Integer
                Dim lngPaneIndex As Integer

                ' On the condensed tab the forced mode is read from column 229 of CondensedValues,
                ' with a missing value counting as 0, and the column number is already condensed.
                ' On other tabs the pane context is checked first, and only non-header rows read
                ' the mode and map the column.
                If wbView.ActiveTabIndex = 0 Then
                    lngForcedMode = CInt(If(CondensedValues(Row, 229) Is Nothing, 0, CondensedValues(Row, 229).Number))
                    ColumnCondensed = Column
                    CellContext = GetContext2(CondensedWorksheet.Cells(Row, 0), False, False)
                Else
                    Dim bCheckFlag As Boolean = False
                    lngPaneIndex = 0
                    If GetContext(bCheckFlag, lngPaneIndex, True, False, Nothing) <> QDAPI.Common.Context.Header Then
                        ' A non-numeric value in expanded column 9 counts as forced mode 0.
                        lngForcedMode = CInt(If(IsNumeric(ExpandedWorksheet.Cells(Row, 9).Value), ExpandedWorksheet.Cells(Row, 9).Value, 0))
                        ' CondensedRefs translates expanded columns to condensed ones. An expanded
                        ' column without an entry leaves ColumnCondensed at 0.
                        If CondensedRefs.ContainsKey(Column) Then
                            ColumnCondensed = CondensedRefs(Column)
                        End If
                        CellContext = GetContext2(ExpandedWorksheet.Cells(Row, 0), False, True)
                    Else
                        ' A header row skips both the mode lookup and the context lookup, so
                        ' CellContext stays Unknown and the edit is handled by the direct formula
                        ' branch.
                        bDirect = True
                    End If
                End If

                Dispatcher.Logger.LogEventToAzure("zeg " & Cancel, Nothing, Nothing)

                'check if entry is allowed
                '==========================
                If Entry <> "" AndAlso Row > 11 Then
                    ' Only non-empty entries on rows below row 11 are validated, so clearing a
                    ' cell or editing rows 0 to 11 never reaches ValidationCheck. A False result
                    ' cancels the edit before anything is written or recorded.
                    Dim CheckValuesOK As Boolean = ValidationCheck(Column, Entry)
                    If CheckValuesOK = False Then
                        Cancel = True
                        Exit Sub
                    End If
                End If


                'Old Value
                Dim OldValue As String = ""
                ' The old value becomes EditOwnerInfo.Undodata. Direct cells and rows 10–11 of the
                ' expanded tab keep the formula, so an undo restores the formula and not its
                ' result.
                If wbView.ActiveWorksheet.Cells(Row, Column).Text IsNot Nothing Then
                    If bDirect OrElse
                       (wbView.ActiveTabIndex = 1 And (Row = 10 Or Row = 11)) Then
                        OldValue = wbView.ActiveWorksheet.Cells(Row, Column).Formula
                    ElseIf ColumnCondensed = 6 OrElse ColumnCondensed = 7 OrElse ColumnCondensed = 8 Then
                        If Not (CellContext = QDAPI.Common.Context.KbSn OrElse CellContext = QDAPI.Common.Context.KbS4 OrElse
                           CellContext = QDAPI.Common.Context.BoRw OrElse CellContext = QDAPI.Common.Context.ITtb OrElse
                           CellContext = QDAPI.Common.Context.ItTk) Then
                            MsgBox(My.Resources.Resources.NotAllowedToEditForcePricesForSharedRow, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, 0)
                            Cancel = True
                            Exit Sub
                        End If

                        ' When the row's forced mode is 0, the recorded old value is empty. An
                        ' undo then clears the forced column instead of writing back whatever
                        ' number the cell was showing.
                        If (wbView.ActiveTabIndex = 0 AndAlso (CondensedValues(Row, 229) Is Nothing OrElse CondensedValues(Row, 229).Number = 0)) _
                           OrElse (wbView.ActiveTabIndex = 1 AndAlso DetailedValues(Row, 9) IsNot Nothing AndAlso DetailedValues(Row, 9).Number = 0) Then
                            OldValue = ""
                        ElseIf wbView.ActiveWorksheet.Cells(Row, Column).Value IsNot Nothing Then
                            OldValue = wbView.ActiveWorksheet.Cells(Row, Column).Value.ToString
                        End If
                    Else
                        ' On the condensed tab, or in expanded columns whose row 0 reads
                        ' "Condensed", the cell value is recorded. In other expanded columns the
                        ' formula is kept, so undo can put a formula back.
                        If wbView.ActiveTabIndex = 0 OrElse (wbView.ActiveTabIndex = 1 AndAlso DetailedValues(0, Column).Text = "Condensed") Then
                            If wbView.ActiveWorksheet.Cells(Row, Column).Value IsNot Nothing Then
                                OldValue = wbView.ActiveWorksheet.Cells(Row, Column).Value.ToString
                            End If
                        Else
                            OldValue = wbView.ActiveWorksheet.Cells(Row, Column).Formula
                        End If
                    End If
                End If

                ' ReturnNone clears every mask flag first, so a write in any branch below changes
                ' only the fields that branch flags. The GUID branch repeats this reset before it
                ' sets its single flag.
                TaskInfo.UseTaskMask = True
                TaskInfo.TaskMaskObject = TaskMask
                TaskMask.ReturnNone()

                'collect edit info
                EditOwnerInfo = New EditInfo()
                With EditOwnerInfo
                    .UndoFunction = AddressOf UndoEdit
                    .RedoFunction = AddressOf RedoEdit
                    .AlsoAction = True
                    .SelectedCell = wbView.ActiveWorksheet.Cells(Row, Column)
                    .SelectedRange = wbView.RangeSelection
                    .SelectedTab = frmEstimate.TabControl1.SelectedIndex
                    .Undodata = OldValue
                    .Redodata = Entry
                    .PosInfoMinutes = PosInfoMinutes
                End With

                ' A caller that already runs an undo transaction may pass its own text. Otherwise
                ' the text is built from the Undo_Entry resource with the new entry, and it is
                ' used only by the generic undo record at the end.
                If UndoText = "" Then
                    UndoText = String.Format(My.Resources.Resources.Undo_Entry, Entry)
                End If


                'compose list of optional parameters and booleans
                'to avoid writing of BoQ After edit

                bTransactionStarted = False

                Dispatcher.Logger.LogEventToAzure("aze " & Cancel, Nothing, Nothing)

                'SHARED CELLS

                'direct cell selection by say macro
                If bDirect OrElse
                    (wbView.ActiveTabIndex = 1 And (Row = 10 Or Row = 11)) Then
                    ' Direct cells (headers and rows 10–11 of the expanded tab) get Entry written
                    ' straight as a formula. Protection is lifted for the write and restored in
                    ' Finally, even when the assignment throws and the edit is cancelled.
                    bTransactionStarted = True
                    Try
                        frmEstimate.UnprotectBOQ() 'free some memory
                        wbView.ActiveWorksheet.Cells(Row, Column).Formula = Entry

                        ' A #NAME? result whose upper-cased formula contains GLV_, SYS_, PMP_ or
                        ' MGT_ only triggers an information message. The formula stays in the cell
                        ' and the edit is not cancelled.
                        If wbView.ActiveWorksheet.Cells(Row, Column).ValueType = SpreadsheetGear.ValueType.Error AndAlso
                            wbView.ActiveWorksheet.Cells(Row, Column).Value = SpreadsheetGear.ValueError.Name Then
                            Dim Formula As String = wbView.ActiveWorksheet.Cells(Row, Column).Formula.ToUpper
                            If Formula.Contains("GLV_") OrElse Formula.Contains("SYS_") OrElse Formula.Contains("PMP_") OrElse Formula.Contains("MGT_") Then
                                MsgBox(My.Resources.Resources.BoQ_Msg_GlobalVariableInFormula, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Information, 0)
                            End If
                        End If

                        ' For a row 10–11 edit on the expanded tab whose column has a condensed
                        ' counterpart, ConformCondensedHeaderToExpandedHeader brings the condensed
                        ' header in line. Header cells reached through bDirect skip this step.
                        If Not bDirect Then
                            If CondensedRefs.ContainsKey(Column) Then
                                ConformCondensedHeaderToExpandedHeader()
                            End If
                        End If

                    Catch ex As Exception
                        ' Any exception from the formula assignment, including one raised inside
                        ' the #NAME? check, is reported as an invalid formula and cancels the
                        ' edit.
                        MsgBox(My.Resources.Resources.InvalidFormula, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, 0)
                        Cancel = True
                        Exit Sub
                    Finally
                        frmEstimate.ProtectBOQ() 'free some memory
                    End Try

                    ' LINE ASSOCIATED TO EXISTING WBS in Workbook
                    '============================================
                ElseIf Column = ColumnOwner Then
                    ' An owner edit with an empty entry is taken as the current estimate.UserPath,
                    ' so clearing the cell assigns the current user rather than removing the
                    ' owner.
                    bTransactionStarted = True
                    'Owner Change
                    '============
                    If Entry = "" Then
                        Entry = estimate.UserPath
                    End If

                    If CellContext = QDAPI.Common.Context.KbSn OrElse
                        CellContext = QDAPI.Common.Context.SnFw OrElse
                        CellContext = QDAPI.Common.Context.CTVw OrElse
                        CellContext = QDAPI.Common.Context.KbS4 OrElse
                        CellContext = QDAPI.Common.Context.SbTl OrElse
                        CellContext = QDAPI.Common.Context.BoRw OrElse
                        CellContext = QDAPI.Common.Context.SbFw OrElse
                        CellContext = QDAPI.Common.Context.ITtb OrElse
                        CellContext = QDAPI.Common.Context.ItTk OrElse
                        CellContext = QDAPI.Common.Context.QtFw OrElse
                        CellContext = QDAPI.Common.Context.SbVw Then

                        ' The owner change is keyed by the identifier in expanded column 0 of the
                        ' edited row, even on the condensed tab, because the eleven-context check
                        ' has already limited which rows get here.
                        GUID = ExpandedWorksheet.Cells(Row, 0).Value

                        ' Edit Owner at all children at once or stepwise
                        Dim chm As QDAPI.Estimate.ChildOptions = QDAPI.Estimate.ChildOptions.AllChildrenCurrentBranch

                        ' RemoveAtAllBranches forces the change onto all children of all branches.
                        ' Otherwise GetChildMode decides the scope from the default
                        ' AllChildrenCurrentBranch, and a False result cancels without opening a
                        ' transaction.
                        If RemoveAtAllBranches Then
                            chm = QDAPI.Estimate.ChildOptions.AllChildrenAllBranches
                        ElseIf Not GetChildMode(Entry, Row, Column, chm) Then
                            Cancel = True
                            Exit Sub
                        End If

                        ' When the caller already controls the undo stack, a nameless transaction
                        ' without position info is opened. Otherwise the EditOwner text and the
                        ' current position are recorded, so this change is undone as one step.
                        If DoNotAlterUndoRedoStack Then
                            clUndo.BeginTransaction("", Nothing, False)
                        Else
                            clUndo.BeginTransaction(My.Resources.Resources.EditOwner, GetPositionInfo(), False)
                        End If

                        ' After the commit, AdaptOwnerAndGuidInExpanded refreshes the expanded
                        ' sheet. The method then exits, so the generic undo record, the
                        ' recalculation and ComputeAllIfNeeded at the end are skipped. Any
                        ' exception rolls back, is reported through MyError and cancels the edit.
                        Try
                            clUndo.EditOwner(Trim(Entry), GUID, chm)
                            clUndo.CommitTransaction(Nothing)

                            estimate.AdaptOwnerAndGuidInExpanded("")
                            Exit Sub

                        Catch ex As Exception
                            clUndo.RollBackTransaction()
                            MyError(ex, True)
                            Cancel = True
                            Exit Sub
                        End Try

                    Else
                        MsgBox(My.Resources.Resources.NotAllowedToChangeOwner, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, 0)
                        Cancel = True
                        Exit Sub
                    End If

                ElseIf Column = ColumnGuid Then
                    'Guid Change
                    '===========
                    bTransactionStarted = True

                    If CellContext = QDAPI.Common.Context.KbSn OrElse
                        CellContext = QDAPI.Common.Context.SnFw OrElse
                        CellContext = QDAPI.Common.Context.CTVw OrElse
                        CellContext = QDAPI.Common.Context.KbS4 OrElse
                        CellContext = QDAPI.Common.Context.SbTl OrElse
                        CellContext = QDAPI.Common.Context.BoRw OrElse
                        CellContext = QDAPI.Common.Context.SbFw OrElse
                        CellContext = QDAPI.Common.Context.ITtb OrElse
                        CellContext = QDAPI.Common.Context.ItTk OrElse
                        CellContext = QDAPI.Common.Context.QtFw OrElse
                        CellContext = QDAPI.Common.Context.SbVw Then

                        ' The existing identifier is read before the change and still addresses
                        ' the task in WriteTaskInfo. The new value comes from the trimmed entry.
                        GUID = ExpandedWorksheet.Cells(Row, 0).Value

                        'Change Guid (only for the WBS task)
                        TaskInfo.UseTaskMask = True
                        TaskInfo.TaskMaskObject = TaskMask
                        TaskMask.ReturnNone()
                        TaskMask.Guid = True
                        TaskInfo.Guid = Trim(Entry)


                        If DoNotAlterUndoRedoStack Then
                            clUndo.BeginTransaction("", Nothing, False)
                        Else
                            clUndo.BeginTransaction(My.Resources.Resources.EditGuid, GetPositionInfo(), False)
                        End If

                        ' The write, the row refresh and the commit run as one unit. Any exception
                        ' rolls back and is reported as a GUID that must be unique, which is the
                        ' only message this branch gives for a failure.
                        Try
                            clUndo.WriteTaskInfo(TaskInfo, GUID, False, False, False)
                            WriteRowToWorkbook(GUID, False, False, False)
                            clUndo.CommitTransaction(Nothing)
                            estimate.AdaptOwnerAndGuidInExpanded(GUID)
                            Exit Sub

                        Catch ex As Exception
                            clUndo.RollBackTransaction()
                            MsgBox(My.Resources.Resources.TheGuidMustBeUnique, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, 0)
                            Cancel = True
                            Exit Sub
                        End Try

                    Else
                        MsgBox(My.Resources.Resources.NotAllowedToChangeGuid, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, 0)
                        Cancel = True
                        Exit Sub
                    End If

                ElseIf GetContextOfCol(Column, False) = QDAPI.Common.Context.FreeCols Then
                    ' LINE ASSOCIATED TO EXISTING WBS in Workbook
                    '===================================
                    bTransactionStarted = True
                    'Free Code Columns
                    '=================
                    Dim freename As String = ""
                    ' Row 7 of the expanded sheet holds the free column's header text.
                    ' GetSpecialColumnType classifies the column from it and returns its name in
                    ' freename. Input columns write into the task memo, ordinary columns (None)
                    ' continue further down, and any other type makes no write in this branch.
                    Dim tp As frmSpecialColumn.SpecialColumnType = frmSpecialColumn.GetSpecialColumnType(ExpandedWorksheet.Cells(7, Column).Text, freename)
                    If tp = frmSpecialColumn.SpecialColumnType.InputColumn OrElse tp = frmSpecialColumn.SpecialColumnType.InputColumnMass Then
                        Select Case CellContext
                            ' Shared contexts continue only while AllInParentEnabled is on. They
                            ' then jump into the KbSn/KbS4/ItTk case, so both groups share one
                            ' body.
                            Case QDAPI.Common.Context.CTVw, QDAPI.Common.Context.SbTl, QDAPI.Common.Context.BoRw, QDAPI.Common.Context.SbFw, QDAPI.Common.Context.ITtb, QDAPI.Common.Context.SbVw
                                'Subconsultant free columns and a shared row
                                If frmEstimate.AllInParentEnabled = False Then
                                    MsgBox(My.Resources.Resources.EditingNotAllowedForRow, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, 0)
                                    Cancel = True
                                    Exit Sub
                                Else
                                    GoTo ProcessFreeColumnAndWBSTasks
                                End If
                            Case QDAPI.Common.Context.KbSn, QDAPI.Common.Context.KbS4, QDAPI.Common.Context.ItTk
ProcessFreeColumnAndWBSTasks:
                                ' A locked cell leaves the Select without any write or cancel.
                                ' Entry goes back unchanged and the undo record at the end is
                                ' still pushed.
                                If wbView.ActiveWorksheet.Cells(Row, Column).Locked = True Then
                                    Exit Select
                                End If
                                ' LINE ASSOCIATED TO EXISTING WBS in Workbook
                                '===================================
                                GUID = ExpandedWorksheet.Cells(Row, 0).Value
                                LowerRowToRecalc = Row
                                UpperRowToRecalc = Row
                                bWriteInfo2File = True

                                ' For a sub-line, the search walks up to row 12 for the nearest
                                ' 24-character identifier and makes that row the upper bound,
                                ' while the lower bound stays on the edited row. bWriteInfo2File
                                ' is cleared, so the tree text is not touched.
                                If Len(GUID) <> 24 Then
                                    bWriteInfo2File = False

                                    For i = Row To 12 Step -1
                                        GUID = ExpandedWorksheet.Cells(i, 0).Value
                                        If Len(GUID) = 24 Then
                                            UpperRowToRecalc = i
                                            Exit For
                                        End If

                                    Next
                                End If

                                'Write a value to a free code column
                                Dim BytesOfDescription As Byte() = GetBytes2Write2BoqMemo(UpperRowToRecalc, LowerRowToRecalc, Column, Trim(Entry), "", "")

                                ' The free-column text is stored as memo bytes covering rows Upper
                                ' to Lower, and only the DataMemo field is flagged for the write.
                                TaskMask.DataMemo = True
                                TaskInfo.DataMemo = BytesOfDescription

                                estimate.WriteTaskInfo(TaskInfo, GUID)

                                If bWriteInfo2File Then
                                    ' The tree label changes only when this free column is the one
                                    ' GetColWithDescriptionForTree reports. The tree text is the
                                    ' item text, optionally followed by the entry in brackets; any
                                    ' leading apostrophe is dropped first so it does not show in
                                    ' the tree.
                                    If GetColWithDescriptionForTree(True) = Column Then
                                        Dim strDescr As String = DetailedValues(LowerRowToRecalc, ColumnItem).Text
                                        Dim strAdd As String = Entry
                                        If strAdd.StartsWith("'") Then
                                            strAdd = strAdd.Substring(1)
                                        End If
                                        Dim strDescrWithFreeColumnText As String = strDescr & " - " & strAdd
                                        If frmEstimate.ShowDescriptionTree Then
                                            strDescr = strDescr & "-[" & strAdd & "]"
                                            ' Truncation keeps the bracket closed. For example, a
                                            ' 130-character label becomes its first 100 characters
                                            ' plus "...]", 104 in all. The variant joined with " -
                                            ' " is passed uncut.
                                            If strDescr.Length > 104 Then
                                                strDescr = strDescr.Substring(0, 100) & "...]"
                                            End If
                                        End If
                                        frmEstimate.WriteTextToTree(GUID, strDescr, strDescrWithFreeColumnText)
                                    End If
                                End If

                                ' The leading apostrophe makes the returned Entry land in the cell
                                ' as text, so numbers or "=" typed into an input column are not
                                ' parsed.
                                If Not Entry.StartsWith("'") Then
                                    Entry = "'" & Entry
                                End If
                            ' Contexts outside the two accepted groups may not edit input columns
                            ' at all.
                            Case Else
                                MsgBox(My.Resources.Resources.EditingNotAllowedForRow, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, 0)
                                Cancel = True
                                Exit Sub
                        End Select

                    ElseIf tp = frmSpecialColumn.SpecialColumnType.None Then
                        ' For ordinary free columns, a row 8 text containing "C" marks a checkbox
                        ' column, which refuses formulas. A row 2 value of "x" marks a column that
                        ' accepts only formulas, so a plain value is refused there.
                        If Entry.StartsWith("=") Then
                            If ExpandedWorksheet.Cells(8, Column).Text.Contains("C") Then
                                MsgBox(My.Resources.Resources.BoQ_Msg_NoFormulaAllowed, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, 0)
                                Cancel = True
                                Exit Sub
                            End If
                        Else
                            If ExpandedWorksheet.Cells(2, Column).Text = "x" Then
                                MsgBox(My.Resources.Resources.OnlyFormulaCanBeEntered, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, 0)
                                Cancel = True
                                Exit Sub

                            ElseIf Not frmEstimate.EditEnabled AndAlso ExpandedWorksheet.Cells(2, Column).Text = "x" Then
                                MsgBox(My.Resources.Resources.BoQ_Msg_FormulaEditMode, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, 0)
                                Cancel = True
                                Exit Sub
                            End If

                            ' Only unlocked cells are written; a locked cell cancels silently
                            ' further down.
                            If Not wbView.ActiveWorksheet.Cells(Row, Column).Locked Then
                                ' Checkbox columns are written through clUndo.EditFreeField inside
                                ' their own transaction, so they can be applied to child tasks by
                                ' the chosen ChildOptions scope.
                                If ExpandedWorksheet.Cells(8, Column).Text.Contains("C") Then
                                    'a checkbox

                                    If CellContext = QDAPI.Common.Context.KbSn OrElse
                                        CellContext = QDAPI.Common.Context.SnFw OrElse
                                        CellContext = QDAPI.Common.Context.CTVw OrElse
                                        CellContext = QDAPI.Common.Context.KbS4 OrElse
                                        CellContext = QDAPI.Common.Context.SbTl OrElse
                                        CellContext = QDAPI.Common.Context.BoRw OrElse
                                        CellContext = QDAPI.Common.Context.SbFw OrElse
                                        CellContext = QDAPI.Common.Context.ITtb OrElse
                                        CellContext = QDAPI.Common.Context.ItTk OrElse
                                        CellContext = QDAPI.Common.Context.QtFw OrElse
                                        CellContext = QDAPI.Common.Context.SbVw Then

                                        GUID = ExpandedWorksheet.Cells(Row, 0).Value

                                        Dim freecolname As String = ExpandedWorksheet.Cells(7, Column).Text

                                        ' Edit Owner at all children at once or stepwise
                                        Dim chm As QDAPI.Estimate.ChildOptions = QDAPI.Estimate.ChildOptions.AllChildrenCurrentBranch


                                        ' The scope is chosen in order. RemoveAtAllBranches wins.
                                        ' Next, a MinutesFields entry with bit 4 set in
                                        ' AllowEntryDef gives BottomMinutesOnly without asking.
                                        ' Otherwise GetChildMode decides, and False cancels. For
                                        ' example, AllowEntryDef 6 gives 6 And 4 = 4, which is
                                        ' BottomMinutesOnly, while 3 gives 0.
                                        If RemoveAtAllBranches Then
                                            chm = QDAPI.Estimate.ChildOptions.AllChildrenAllBranches
                                        ElseIf MinutesFields.ContainsKey(freecolname) AndAlso
                                            (MinutesFields(freecolname).AllowEntryDef And 4) = 4 Then
                                            chm = QDAPI.Estimate.ChildOptions.BottomMinutesOnly
                                        ElseIf Not GetChildMode(Entry, Row, Column, chm) Then
                                            Cancel = True
                                            Exit Sub
                                        End If

                                        If DoNotAlterUndoRedoStack Then
                                            clUndo.BeginTransaction("", Nothing, False)
                                        Else
                                            ' A caller-supplied PosInfoMinutes takes precedence
                                            ' over the current position as the transaction's
                                            ' position info.
                                            If PosInfoMinutes IsNot Nothing Then
                                                clUndo.BeginTransaction(String.Format(My.Resources.Resources.EditColumnX, freecolname), PosInfoMinutes, False)
                                            Else
                                                clUndo.BeginTransaction(String.Format(My.Resources.Resources.EditColumnX, freecolname), GetPositionInfo(), False)
                                            End If

                                        End If


                                        Try
                                            ' Gantt -analyse
                                            If freecolname = "TaskInGantt" Then
                                                If GanttTaskInfo2.ContainsKey(Entry) Then
                                                    If GanttTaskInfo2(Entry).IsGroup Then
                                                        If CellContext = QDAPI.Common.Context.KbS4 OrElse
                                                            CellContext = QDAPI.Common.Context.SbTl OrElse
                                                            CellContext = QDAPI.Common.Context.BoRw OrElse
                                                            CellContext = QDAPI.Common.Context.SbFw OrElse
                                                            CellContext = QDAPI.Common.Context.ITtb Then
                                                            'task summary, tasks with subconsultant data with only packages
                                                            MsgBox(My.Resources.Resources.NotAllowedToAssignGanttGroupToWBSTask, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, 0)
                                                            ' The transaction opened above must be rolled back
                                                            ' on every refusal here, or it would stay open with
                                                            ' no commit.
                                                            clUndo.RollBackTransaction()
                                                            Cancel = True
                                                            Exit Sub
                                                        Else
                                                            'Gantt-tasks must be entered as separate cc-lines
                                                            chm = QDAPI.Estimate.ChildOptions.BottomMinutesOnly
                                                        End If
                                                    End If
                                                    freecolname = "KeyInGantt"
                                                    Entry = GanttTaskInfo2(Entry).KeyInGantt

                                                ElseIf Entry = "" Then
                                                    freecolname = "KeyInGantt"
                                                Else
                                                    clUndo.RollBackTransaction()
                                                    Cancel = True
                                                    Exit Sub
                                                End If
                                            ElseIf freecolname = "PERCENT_TO_ALLOCATE_TO_WBS" Then
                                                ' DirectWBSGoals defers a recalculation of this task
                                                ' until after the transaction has been closed.
                                                If estimate.mustAllocateWBSColumnToWBSSellingPrices Then
                                                    'avoid an infinite loop
                                                    DirectWBSGoals = True
                                                End If
                                            End If


                                            'complete update (first argument is the old value)
                                            If Not clUndo.EditFreeField(Trim(Entry), freecolname, GUID, chm, True) Then
                                                clUndo.RollBackTransaction()
                                                Cancel = True
                                                If estimate.UserPath <> "" AndAlso estimate.Transparency Then
                                                    frmEstimate.DelayedMessage(My.Resources.Resources.NotAllowedBecauseOfParentRights)
                                                End If
                                                Exit Sub
                                            End If


                                            clUndo.CommitTransaction(Nothing)

                                            ' After the commit, a KeyInGantt change refreshes the
                                            ' Gantt data in the WBS and reselects the task in the
                                            ' Gantt form if it is open. Any other field refreshes
                                            ' its WBS column in the expanded sheet.
                                            If freecolname = "KeyInGantt" Then
                                                ' For the Gantt-analysis
                                                frmEstimate.EstimateCalc.AdaptAllGanttInfoInWBS()
                                                If frmEstimate.frmGantt IsNot Nothing Then
                                                    frmEstimate.frmGantt.SelectTask()
                                                End If
                                            Else
                                                AdaptWBSColumnInExpanded("", Column, freecolname)
                                            End If

                                            ' Entry is reloaded from the expanded cell after the
                                            ' refresh, so the caller gets the text the sheet now
                                            ' holds rather than what was typed.
                                            Entry = ExpandedWorksheet.Cells(Row, Column).Text
                                            AdaptValues("") 'there is code to find the correct row

                                            'Management of evaluated quantity for the preparation of the gantt plan-resources screen
                                            If estimate.mustHandleEvaluatedQuantity AndAlso
                                                Column = ColumnQuantityForEvaluation AndAlso
                                                ColumnQuantityForEvaluation > -1 Then
                                                ' To flag recalculating of minutes and coefficients
                                                estimate.resetBufferForWBSVariables()

                                                ' To make sure all minutes and coefficients are recalculated
                                                estimate.FlagAllRowsAsDirty(GUID)

                                                estimate.lastwBVVariablesQueriedForMinutesBottom = ""
                                                estimate.lastQEvalGotForMinutesBottom = 0.0
                                            End If


                                        Catch ex As Exception
                                            ' An exception rolls back and cancels, but execution
                                            ' still reaches the DirectWBSGoals check below before
                                            ' exiting.
                                            clUndo.RollBackTransaction()
                                            MyError(ex, True)
                                            Cancel = True
                                        End Try

                                        If DirectWBSGoals Then
                                            RecalcAllOrWriteRowsOnly(GUID)
                                        End If
                                        ' Checkbox edits always leave here. They record their own
                                        ' transaction, so the generic undo record at the end is
                                        ' never added for them.
                                        Exit Sub

                                    Else
                                        MsgBox(My.Resources.Resources.NotAllowedToChangeOwner, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, 0)
                                        Cancel = True
                                        Exit Sub
                                    End If

                                Else

                                    ' A plain free-column value goes into the active cell and into
                                    ' the estimate under the column name read from row 7. The WBS
                                    ' column is refreshed only when row 2 is empty, meaning the
                                    ' column is not formula-only.
                                    wbView.ActiveWorksheet.Cells(Row, Column).Value = Entry
                                    estimate.WriteFreeColumnValue(ExpandedWorksheet.Cells(Row, 0).Value, DetailedValues(7, Column).Text, Entry)

                                    If ExpandedWorksheet.Cells(2, Column).Text = "" Then
                                        AdaptWBSColumnInExpanded(ExpandedWorksheet.Cells(Row, 0).Value, Column, DetailedValues(7, Column).Text)
                                    End If


                                    Dim cont As Boolean = False
                                    Dim lastGUID As String = ""

                                    ' Finish edit by calculating or not
                                    'use return quantity columns instead of quantity
                                    If ColumnReturnQtyProgress <> -1 AndAlso ColumnQty <> -1 AndAlso estimate.IsProgressStatement AndAlso ExpandedWorksheet.Cells(Row, ColumnReturnQtyProgress).HasFormula AndAlso
                                        IsNumeric(ExpandedWorksheet.Cells(Row, ColumnReturnQtyProgress).Value) AndAlso
                                          ExpandedWorksheet.Cells(Row, ColumnQty).Value <> ExpandedWorksheet.Cells(Row, ColumnReturnQtyProgress).Value Then
                                        ' over write
                                        SetNAinSellingPrices()
                                        cont = True
                                    ElseIf ColumnReturnQtyEstimate <> -1 AndAlso ColumnQty <> -1 AndAlso Not estimate.IsProgressStatement AndAlso ExpandedWorksheet.Cells(Row, ColumnReturnQtyEstimate).HasFormula AndAlso
                                        IsNumeric(ExpandedWorksheet.Cells(Row, ColumnReturnQtyEstimate).Value) AndAlso
                                          ExpandedWorksheet.Cells(Row, ColumnQty).Value <> ExpandedWorksheet.Cells(Row, ColumnReturnQtyEstimate).Value Then
                                        ' over write
                                        SetNAinSellingPrices()
                                        cont = True
                                    End If


                                    If cont Then
                                        lastGUID = ""
                                        ' The walk goes up to row 0 for the first 24-character
                                        ' identifier. That task is then flagged for recalculation
                                        ' through flagTaskToBeCalclulatedOnRowZero.
                                        For iRow As Integer = Row To 0 Step -1
                                            If ExpandedWorksheet.Cells(iRow, 0).Text <> "" AndAlso ExpandedWorksheet.Cells(iRow, 0).Text.Length = 24 Then
                                                lastGUID = ExpandedWorksheet.Cells(iRow, 0).Text
                                                Exit For
                                            End If
                                        Next

                                        If lastGUID <> "" Then
                                            estimate.flagTaskToBeCalclulatedOnRowZero(lastGUID)
                                        End If
                                    End If
                                End If

                            Else
                                'locked wbs value
                                Cancel = True
                                Exit Sub
                            End If
                        End If
                    End If
                End If

                'tasks
                Dispatcher.Logger.LogEventToAzure("zeggtt " & Cancel, Nothing, Nothing)
                ' The task-field section runs only when none of the special branches above took
                ' the edit.
                If bTransactionStarted = False Then

                    lngActiveTabIndex = wbView.ActiveTabIndex
                    Select Case lngActiveTabIndex
                        Case 0
                            ' A condensed cell has been double clicked
                            bIsCondensed = False
                            bWriteInfo2File = True
                            ' On the condensed tab, the task identifier comes from column 220, and
                            ' column 226 holds the matching expanded row plus one. Every condensed
                            ' row is treated as a task row here, so bWriteInfo2File is always
                            ' True. FirstQdetailFormula is captured only for the description
                            ' column.
                            GUID = CondensedWorksheet.Cells(Row, 220).Value

                            'there is no free column for condensed worksheet

                            'analyse pos-info
                            If ColumnCondensed = 1 Then
                                '==> rewrite in detailed
                                FirstRow = CondensedWorksheet.Cells(Row, 226).Value - 1
                                FirstQdetailFormula = CondensedWorksheet.Cells(Row, ColumnCondensed).Formula
                            End If
                            LowerRowToRecalc = CondensedWorksheet.Cells(Row, 226).Value - 1
                            UpperRowToRecalc = CondensedWorksheet.Cells(Row, 226).Value - 1

                        Case 1
                            ' DETAILed
                            bIsCondensed = True

                            ' On the expanded tab, a row with its own identifier is the task row
                            ' itself. A sub-line walks up to row 12 for its task row, takes the
                            ' condensed row from that row's column 5 minus one, and keeps that
                            ' row's formula in the edited column.
                            GUID = ExpandedWorksheet.Cells(Row, 0).Value
                            LowerRowToRecalc = Row
                            UpperRowToRecalc = Row
                            If Len(GUID) <> 24 Then
                                For i = Row To 12 Step -1
                                    GUID = ExpandedWorksheet.Cells(i, 0).Value
                                    If Len(GUID) = 24 Then
                                        FirstRow = ExpandedWorksheet.Cells(i, 5).Value - 1
                                        FirstQdetailFormula = ExpandedWorksheet.Cells(i, Column).Formula
                                        UpperRowToRecalc = i
                                        Exit For
                                    End If
                                Next
                            Else
                                'shared line
                                bWriteInfo2File = True
                                FirstRow = ExpandedWorksheet.Cells(Row, 5).Value - 1
                                FirstQdetailFormula = ExpandedWorksheet.Cells(Row, Column).Formula
                            End If

                        Case Else
                            ' Tabs other than 0 and 1 only beep. Cancel keeps whatever value the
                            ' caller passed.
                            Beep()
                            Exit Sub

                    End Select

                    ' If no 24-character identifier was found, the edit is cancelled. This happens
                    ' for a sub-line with no task row down to row 12, or for a condensed row with
                    ' an empty or different-length column 220.
                    If Len(GUID) <> 24 Then
                        Beep()
                        Cancel = True
                        Exit Sub
                    End If

                    ' Task, description and unit (columns 0–2) accept KbSn, KbS4 and ItTk rows.
                    ' The six shared contexts are accepted only while AllInParentEnabled is on,
                    ' and every other context is refused.
                    If ColumnCondensed >= 0 AndAlso ColumnCondensed <= 2 Then
                        Select Case CellContext
                            Case QDAPI.Common.Context.KbSn, QDAPI.Common.Context.KbS4, QDAPI.Common.Context.ItTk
                                'wbs rows, estimate, master formula
                                'do nothing

                            Case QDAPI.Common.Context.CTVw, QDAPI.Common.Context.SbTl, QDAPI.Common.Context.BoRw, QDAPI.Common.Context.SbFw, QDAPI.Common.Context.ITtb, QDAPI.Common.Context.SbVw
                                ' condensed subconsultant preparation
                                ' **********************************
                                If frmEstimate.AllInParentEnabled = False Then
                                    MsgBox(My.Resources.Resources.EditingNotAllowedForRow, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, 0)
                                    Cancel = True
                                    Exit Sub
                                End If

                            Case Else
                                MsgBox(My.Resources.Resources.EditingNotAllowedForRow, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, 0)
                                Cancel = True
                                Exit Sub
                        End Select
                    End If

                    Select Case ColumnCondensed

                        Case 0
                            ' TASK
                            ' ****

                            If bWriteInfo2File AndAlso estimate.AutoNumbering Then
                                ' With auto-numbering on, task-row labels cannot be typed.
                                ' Sub-line labels are still stored in the memo because they take
                                ' the bIsCondensed path.
                                MsgBox(My.Resources.Resources.BoQ_Msg_AutonumberingIsSet, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Error, 0)
                                Cancel = True
                                Exit Sub
                            ElseIf bWriteInfo2File Then
                                TaskMask.Label = True
                                TaskInfo.Label = Trim(Entry)
                                ' The label is written first. GetDescriptionForTree then builds
                                ' the tree text from the description column on the lower row,
                                ' using the trimmed label as its starting value, and the tree node
                                ' is updated by GUID.
                                estimate.WriteTaskInfo(TaskInfo, GUID)
                                Dim ColDesc As Integer = GetColWithDescriptionForTree(True)
                                Dim strDescr As String = Trim(Entry)
                                Dim strDescrWithFreeColumnText As String = ""
                                GetDescriptionForTree(False, LowerRowToRecalc, ColDesc, strDescr, strDescr, strDescrWithFreeColumnText)
                                frmEstimate.WriteTextToTree(GUID, strDescr, strDescrWithFreeColumnText)
                            ElseIf bIsCondensed Then
                                'writing to file happens only in expanded view
                                Dim BytesOfDescription As Byte() = GetBytes2Write2BoqMemo(UpperRowToRecalc, LowerRowToRecalc, ColumnItem, Trim(Entry), "", "")
                                TaskMask.DataMemo = True
                                TaskInfo.DataMemo = BytesOfDescription
                                estimate.WriteTaskInfo(TaskInfo, GUID)
                            End If

                            ' On an expanded task row, the label is mirrored into condensed column
                            ' 0 as quoted text and the cell keeps its formula. In every other case
                            ' Entry is quoted, so the label stays text.
                            If bIsCondensed AndAlso bWriteInfo2File Then
                                '== > rewrite in detailed
                                CondensedWorksheet.Cells(FirstRow, 0).Value = "'" & Trim(Entry)
                                Entry = FirstQdetailFormula

                            Else
                                ' do not transfer to qdetail
                                Entry = "'" & Entry
                            End If


                        Case 1
                            ' DESCRIPTION
                            ' ***********

                            Dim stradapted As String = Entry
                            ' A leading apostrophe is stripped before the description goes into
                            ' the memo and the tree, so the quote used to force text in the cell
                            ' is not stored.
                            If stradapted.StartsWith("'") Then
                                stradapted = stradapted.Substring(1)
                            End If
                            TaskMask.DataMemo = True
                            TaskMask.Description = True
                            ' Both DataMemo and Description are flagged. The memo bytes cover rows
                            ' Upper to Lower in the description column, and TaskInfo.Description
                            ' is passed in as the last argument.
                            TaskInfo.DataMemo = GetBytes2Write2BoqMemo(UpperRowToRecalc, LowerRowToRecalc, ColumnDesc, stradapted, "", TaskInfo.Description)

                            estimate.WriteTaskInfo(TaskInfo, GUID)
                            ' The tree is updated only for task rows, and only when the
                            ' description column is the tree's chosen column. It uses the same
                            ' 104-character cap as the free-column case.
                            If bWriteInfo2File AndAlso GetColWithDescriptionForTree(True) = ColumnDesc Then
                                Dim strDescr As String = DetailedValues(LowerRowToRecalc, ColumnItem).Text
                                Dim strDescrWithFreeColumnText As String = strDescr & " - " & stradapted
                                If frmEstimate.ShowDescriptionTree Then
                                    strDescr = strDescr & "-[" & stradapted & "]"
                                    If strDescr.Length > 104 Then
                                        strDescr = strDescr.Substring(0, 100) & "...]"
                                    End If
                                End If
                                frmEstimate.WriteTextToTree(GUID, strDescr, strDescrWithFreeColumnText)
                            End If


                            ' remove tab space
                            If bIsCondensed Then
                                ' On the expanded tab the entry stays in the cell as quoted text,
                                ' and the row height of the linked condensed row is refit.
                                If Not Entry.StartsWith("'") Then
                                    Entry = "'" & Entry
                                End If

                                ' turning autoHeight on
                                AutofitRowHeightInCondensed(CondensedWorksheet.Cells(FirstRow, 0).EntireRow)

                            ElseIf Not bIsCondensed And bWriteInfo2File Then
                                ' On the condensed tab the quoted description is copied into the
                                ' linked expanded row. Entry then becomes the formula captured
                                ' from the condensed cell, so that cell keeps its formula, and the
                                ' selected rows are refit.
                                If Not Entry.StartsWith("'") Then
                                    Entry = "'" & Entry
                                End If

                                ExpandedWorksheet.Cells(FirstRow, ColumnDesc).Value = Entry
                                Entry = FirstQdetailFormula
                                'turning autoHeight on
                                AutofitRowHeightInCondensed(wbView.RangeSelection)
                            End If


                        Case 2
                            ' UNIT
                            ' ****

                            If bWriteInfo2File Then
                                ' The Unit field is written only for task rows. The memo bytes are
                                ' written for sub-lines as well, since each line keeps its own
                                ' unit inside its task's memo.
                                TaskMask.Unit = True
                                TaskInfo.Unit = Trim(Entry)
                            End If

                            'rows with minutes
                            Dim BytesOfDescription As Byte() = GetBytes2Write2BoqMemo(UpperRowToRecalc, LowerRowToRecalc, ColumnUnit, Trim(Entry), "", "")
                            TaskMask.DataMemo = True
                            TaskInfo.DataMemo = BytesOfDescription
                            estimate.WriteTaskInfo(TaskInfo, GUID)


                            ' An expanded task row mirrors the unit into the condensed row as text
                            ' and keeps its formula. Everything else is returned quoted, so units
                            ' like "1" stay text.
                            If bIsCondensed AndAlso bWriteInfo2File Then
                                '== > rewrite in detailed
                                CondensedWorksheet.Cells(FirstRow, ColumnCondensed).Value = "'" & Trim(Entry)
                                Entry = FirstQdetailFormula

                            Else
                                Entry = "'" & Entry
                            End If

                        Case 3
                            ' QUANTITY
                            ' ********

                            Select Case CellContext
                                ' Quantity on shared rows needs QuantityEnabled. When it is on,
                                ' the edit joins the KbSn/KbS4/ItTk body through the label.
                                Case QDAPI.Common.Context.CTVw, QDAPI.Common.Context.SbTl, QDAPI.Common.Context.BoRw,
                                     QDAPI.Common.Context.SbFw, QDAPI.Common.Context.ITtb, QDAPI.Common.Context.SbVw
                                    'subconsultant free columns and a shared row; positionline in wbs
                                    If frmEstimate.QuantityEnabled = False Then
                                        MsgBox(My.Resources.Resources.NotAllowedToEditQuantityForSharedRows, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, 0)
                                        Cancel = True
                                        Exit Sub
                                    Else
                                        GoTo ProcessEditQuantity
                                    End If

                                Case QDAPI.Common.Context.KbSn, QDAPI.Common.Context.KbS4, QDAPI.Common.Context.ItTk

ProcessEditQuantity:

                                    ' The decimal separator is normalised. With separator "." an
                                    ' entry "1,5" becomes "1.5", and with "," the reverse happens.
                                    ' The swap happens only when the swapped text is numeric, so
                                    ' "1,234.5" is left as it is.
                                    If Not IsNumeric(Entry) Then
                                        If QDAPI.Common.DecimalSeparator = "." Then
                                            If IsNumeric(Entry.Replace(",", ".")) Then
                                                Entry = Entry.Replace(",", ".")
                                            End If
                                        ElseIf QDAPI.Common.DecimalSeparator = "," Then
                                            If IsNumeric(Entry.Replace(".", ",")) Then
                                                Entry = Entry.Replace(".", ",")
                                            End If
                                        End If
                                    End If


                                    ' origValue starts as the typed text. For a formula it becomes
                                    ' the computed cell value, and refFormulaInStringForm receives
                                    ' the text Utility.ReferencesToValues returns for it. Both go
                                    ' into the memo.
                                    Dim origValue As Object = Entry
                                    Dim refFormulaInStringForm As String = ""

                                    If bWriteInfo2File Then

                                        If Entry.StartsWith("=") Then

                                            ' A formula is first tried in the cell. If the
                                            ' assignment throws, the result is an error value, or
                                            ' the text names GLV_, SYS_, PMP_ or MGT_, the
                                            ' previous formula is written back and the edit is
                                            ' cancelled.
                                            Dim lastformula As Object = wbView.ActiveWorksheet.Cells(Row, Column).Formula
                                            'Direct assignment of a formula to quantity

                                            Try
                                                wbView.ActiveWorksheet.Cells(Row, Column).Formula = Entry
                                            Catch ex As Exception
                                                MsgBox(My.Resources.Resources.InvalidFormula, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, 0)
                                                wbView.ActiveWorksheet.Cells(Row, Column).Formula = lastformula
                                                Cancel = True
                                                Exit Sub
                                            End Try

                                            If wbView.ActiveWorksheet.Cells(Row, Column).ValueType = SpreadsheetGear.ValueType.Error OrElse Entry.Contains("GLV_") OrElse Entry.Contains("SYS_") OrElse Entry.Contains("PMP_") OrElse Entry.Contains("MGT_") Then
                                                MsgBox(My.Resources.Resources.InvalidFormula, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, 0)
                                                wbView.ActiveWorksheet.Cells(Row, Column).Formula = lastformula
                                                Cancel = True
                                                Exit Sub
                                            Else

                                                'translate formula
                                                origValue = wbView.ActiveWorksheet.Cells(Row, Column).Value
                                                refFormulaInStringForm = Utility.ReferencesToValues(Entry, wbView.ActiveSheet, False, False)
                                                If Not bIsCondensed Then
                                                    'to avoid creating an infinite loop and negative qty in estimate
                                                    wbView.ActiveWorksheet.Cells(Row, Column).Value = origValue
                                                    Entry = origValue.ToString
                                                End If
                                            End If
                                        End If

                                        ' On the expanded tab the quantity is mirrored into the
                                        ' condensed row as a number or as quoted text, and Entry
                                        ' becomes the row's formula. On the condensed tab a
                                        ' non-numeric entry is quoted so it stays text.
                                        If bIsCondensed Then
                                            If IsNumeric(origValue) Then
                                                CondensedWorksheet.Cells(FirstRow, ColumnCondensed).Value = origValue
                                            Else
                                                CondensedWorksheet.Cells(FirstRow, ColumnCondensed).Value = "'" & origValue.ToString
                                            End If
                                            Entry = FirstQdetailFormula
                                        ElseIf Not IsNumeric(Entry) Then
                                            Entry = "'" & Entry
                                        End If

                                        ' A numeric quantity is stored as is. Anything else stores
                                        ' quantity 0 with ByTotal off. Both write the memo, and
                                        ' both warn when column 3 of the lower row equals 1 and
                                        ' the quantity ends up 0.
                                        If IsNumeric(origValue) Then
                                            TaskInfo.Quantity = origValue
                                            TaskMask.Quantity = True
                                            Dim BytesOfDescription As Byte() = GetBytes2Write2BoqMemo(UpperRowToRecalc, LowerRowToRecalc, ColumnQty, origValue, refFormulaInStringForm, "")
                                            TaskMask.DataMemo = True
                                            TaskInfo.DataMemo = BytesOfDescription
                                            If ExpandedWorksheet.Cells(LowerRowToRecalc, 3).Value = 1 AndAlso
                                                TaskInfo.Quantity = 0 Then
                                                MsgBox(String.Format(My.Resources.Resources.QuantityShouldNotBe0, vbNewLine), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
                                            End If
                                        Else                            'not a numeric value or a formula
                                            Dim BytesOfDescription As Byte() = GetBytes2Write2BoqMemo(UpperRowToRecalc, LowerRowToRecalc, ColumnQty, origValue, refFormulaInStringForm, "")
                                            TaskMask.DataMemo = True
                                            TaskInfo.DataMemo = BytesOfDescription
                                            TaskInfo.Quantity = 0
                                            TaskMask.Quantity = True
                                            TaskInfo.ByTotal = False
                                            If ExpandedWorksheet.Cells(LowerRowToRecalc, 3).Value = 1 Then
                                                MsgBox(String.Format(My.Resources.Resources.QuantityShouldNotBe0, vbNewLine), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
                                            End If
                                        End If

                                        ' AvoidTransactionForQuantity lets a caller that already
                                        ' holds an estimate transaction write directly. Otherwise
                                        ' the write runs in its own transaction. A failure is
                                        ' rolled back and reported but does not cancel the edit.
                                        If AvoidTransactionForQuantity Then
                                            estimate.WriteTaskInfo(TaskInfo, GUID)
                                        Else
                                            estimate.BeginTransaction("clBoq1", False)
                                            Try
                                                estimate.WriteTaskInfo(TaskInfo, GUID)
                                                estimate.CommitTransaction(False, False)
                                            Catch ex As Exception
                                                estimate.RollbackTransaction(False)
                                                MyError(ex, True)
                                            End Try
                                        End If
                                        bMustReturnDirtyRows = True
                                    ElseIf bIsCondensed Then
                                        Dim BytesOfDescription As Byte() = GetBytes2Write2BoqMemo(UpperRowToRecalc, LowerRowToRecalc, ColumnQty, origValue, refFormulaInStringForm, "")
                                        TaskMask.DataMemo = True
                                        TaskInfo.DataMemo = BytesOfDescription
                                        estimate.WriteTaskInfo(TaskInfo, GUID)
                                        Entry = "'" & Entry
                                    End If

                                Case Else
                                    'shared row at different line
                                    MsgBox(My.Resources.Resources.NotAllowedToEditQuantityForThisRow, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, 0)
                                    Cancel = True
                                    Exit Sub
                            End Select

                        Case 4
                            ' PRICE PER UNIT
                            ' **************

                            TaskMask.PricePerUnit = True
                            Try
                                ' An empty entry means 0. Otherwise CDbl parses the trimmed text
                                ' with the current culture, and a parse failure cancels with a
                                ' message.
                                TaskInfo.PricePerUnit = If(Entry = "", 0, CDbl(Trim(Entry)))
                            Catch ex As Exception
                                MsgBox(My.Resources.Resources.BoQ_Msg_InvalidPricePerUnit, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Error, 0)
                                Cancel = True
                                Exit Sub
                            End Try

                            ' Only task rows write the price. An expanded task row mirrors the
                            ' number into the condensed row and keeps its formula, while an
                            ' expanded sub-line is refused because the cell must stay blank.
                            If bWriteInfo2File Then
                                estimate.WriteTaskInfo(TaskInfo, GUID)
                            End If
                            If bIsCondensed AndAlso bWriteInfo2File Then
                                '== > rewrite in detailed
                                CondensedWorksheet.Cells(FirstRow, ColumnCondensed).Value = TaskInfo.PricePerUnit
                                Entry = FirstQdetailFormula
                            ElseIf bIsCondensed Then
                                MsgBox(My.Resources.Resources.BoQ_Msg_ThisCellMustRemainBlank, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Error, 0)
                                Cancel = True
                                Exit Sub
                            End If

                        Case 5
                            ' TOTAL PRICE
                            ' ***********

                            TaskMask.TotalPrice = True
                            Try
                                ' Total price follows the same rules as price per unit: empty
                                ' means 0, the value is parsed with CDbl, and it is written only
                                ' for task rows.
                                TaskInfo.TotalPrice = If(Entry = "", 0, CDbl(Trim(Entry)))
                            Catch ex As Exception
                                MsgBox(My.Resources.Resources.BoQ_Msg_InvalidTotalPrice, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Error, 0)
                                Cancel = True
                                Exit Sub
                            End Try

                            If bWriteInfo2File Then
                                estimate.WriteTaskInfo(TaskInfo, GUID)
                            End If
                            If bIsCondensed AndAlso bWriteInfo2File Then
                                '== > rewrite in detailed
                                CondensedWorksheet.Cells(FirstRow, ColumnCondensed).Value = TaskInfo.TotalPrice
                                Entry = FirstQdetailFormula
                            ElseIf bIsCondensed Then
                                MsgBox(My.Resources.Resources.BoQ_Msg_ThisCellMustRemainBlank, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Error, 0)
                                Cancel = True
                                Exit Sub
                            End If

                        Case 6
                            ' Forced LINES (coefficient or price)
                            ' ***********

                            If estimate.IdiqMode <> QDAPI.Estimate.IdiqModeKind.NoneIdiqMode Then
                                MsgBox(My.Resources.Resources.NotAllowedWhenCoCActivated, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, 0)
                                Cancel = True
                                Exit Sub
                            End If

                            ' On KbSn and ItTk rows, HandleForcedEntryInBranch processes the entry
                            ' for the branch, using the condensed row on the expanded tab. Cancel
                            ' is then set, so no further handling happens here.
                            If CellContext = QDAPI.Common.Context.KbSn OrElse
                                CellContext = QDAPI.Common.Context.ItTk Then
                                If bIsCondensed Then
                                    HandleForcedEntryInBranch(Entry, ColumnCondensed, FirstRow)
                                Else
                                    HandleForcedEntryInBranch(Entry, ColumnCondensed, Row)
                                End If
                                Cancel = True
                                Exit Sub
                            End If


                            ' Clearing the column while forced mode is 2 is simply dropped.
                            If Entry = "" And lngForcedMode = 2 Then
                                'to start with blank line
                                'cancel entry
                                Cancel = True
                                Exit Sub
                            End If
                            ' old value
                            If Entry = "" Then
                                TaskMask.ForcedMode = True
                                TaskInfo.ForcedMode = QDAPI.Estimate.ForcedModeKind.DontForceAValue
                            ElseIf IsNumeric(Entry) Then
                                ' Entries from −400 to 95 are taken as a percentage and turned
                                ' into a coefficient of 100/(100−x). For example, 20 gives 1.25,
                                ' −400 gives 0.2 and 95 gives 20. Keeping the limit below 100
                                ' avoids a division by zero.
                                If CDbl(Entry) >= -400 And CDbl(Entry) <= 95 Then
                                    TaskMask.ForcedMode = True
                                    TaskMask.ForcedCoeff = True
                                    TaskInfo.ForcedMode = QDAPI.Estimate.ForcedModeKind.ForcedCoefficient
                                    TaskInfo.ForcedCoeff = 100 / (100 - CDbl(Entry))
                                Else
                                    ' don't accept it!!!
                                    Cancel = True
                                    Exit Sub
                                End If
                            Else
                                ' don't accept it!!!
                                Cancel = True
                                Exit Sub
                            End If
                            ' GetLinkedTasks returns the tasks linked to this line. When there are
                            ' any, each of them receives the forced write instead of the single
                            ' GUID.
                            dictChildRows = GetLinkedTasks(FirstRow, Row, bIsCondensed)

                            'avoid writing first column for shared row to file (only rewrite for condensed version)
                            If bWriteInfo2File Then
                                ' A separate mask first resets ForcedMode to DontForceAValue, and
                                ' then the new forced values are written. The reset is skipped for
                                ' an empty entry because TaskInfo itself already carries that
                                ' reset.
                                Dim tInfo As New QDAPI.Estimate.TaskInfo
                                Dim tMask As New QDAPI.Estimate.TaskMask
                                tInfo.TaskMaskObject = tMask
                                tInfo.UseTaskMask = True
                                tMask.ForcedMode = True
                                tInfo.ForcedMode = QDAPI.Estimate.ForcedModeKind.DontForceAValue
                                If dictChildRows.Count = 0 Then
                                    If Entry <> "" Then estimate.WriteTaskInfo(tInfo, GUID)
                                    estimate.WriteTaskInfo(TaskInfo, GUID)
                                Else
                                    For Each kvp As String In dictChildRows.Keys
                                        If Entry <> "" Then estimate.WriteTaskInfo(tInfo, kvp)
                                        estimate.WriteTaskInfo(TaskInfo, kvp)
                                    Next

                                End If
                                bMustReturnDirtyRows = True
                            End If
                            If bIsCondensed AndAlso bWriteInfo2File Then
                                If dictChildRows.Count = 0 Then
                                    ' Without linked tasks, the value goes into FirstRow of the
                                    ' condensed sheet. With linked tasks, each stored row plus one
                                    ' gets it. Entry then becomes the formula, so the expanded
                                    ' cell keeps it.
                                    CondensedWorksheet.Cells(FirstRow, ColumnCondensed).Value = Entry
                                Else
                                    For Each iLine As Integer In dictChildRows.Values
                                        CondensedWorksheet.Cells(iLine + 1, ColumnCondensed).Value = Entry
                                    Next
                                End If

                                Entry = FirstQdetailFormula
                            ElseIf bIsCondensed Then
                                MsgBox(My.Resources.Resources.BoQ_Msg_ThisCellMustRemainBlank, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Error, 0)
                                Cancel = True
                                Exit Sub
                            Else
                                ' On the condensed tab, the linked condensed rows are updated
                                ' directly and Cancel is returned True, even though the estimate
                                ' has already been written.
                                If dictChildRows.Count > 0 Then
                                    For Each iLine As Integer In dictChildRows.Values
                                        CondensedWorksheet.Cells(iLine + 1, ColumnCondensed).Value = Entry
                                    Next
                                End If

                                Cancel = True
                            End If

                        Case 7, 8
                            ' BY PRICE
                            ' ********

                            If estimate.IdiqMode <> QDAPI.Estimate.IdiqModeKind.NoneIdiqMode Then
                                MsgBox(My.Resources.Resources.NotAllowedWhenCoCActivated, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, 0)
                                Cancel = True
                                Exit Sub
                            End If

                            If CellContext = QDAPI.Common.Context.KbSn OrElse
                                CellContext = QDAPI.Common.Context.ItTk Then
                                If bIsCondensed Then
                                    HandleForcedEntryInBranch(Entry, ColumnCondensed, FirstRow)
                                Else
                                    HandleForcedEntryInBranch(Entry, ColumnCondensed, Row)
                                End If
                                Cancel = True
                                Exit Sub
                            End If

                            ' old value for  fixed price
                            If Entry = "" And lngForcedMode = 1 Then
                                'first line by price....cancel entry
                                Cancel = True
                                Exit Sub
                            End If

                            If Entry = "" Then
                                TaskMask.ForcedMode = True
                                TaskInfo.ForcedMode = QDAPI.Estimate.ForcedModeKind.DontForceAValue
                            ElseIf IsNumeric(Entry) Then
                                TaskMask.ForcedMode = True
                                TaskMask.ForcedPrice = True
                                TaskInfo.ForcedMode = QDAPI.Estimate.ForcedModeKind.ForcedPrice
                                TaskInfo.ForcedPrice = CDbl(Entry)
                            Else
                                ' don't accept it!!!
                                Cancel = True
                                Exit Sub
                            End If
                            dictChildRows = GetLinkedTasks(FirstRow, Row, bIsCondensed) 'dictionary Childrows like: fistrow of condensed, row of mix and lastrow ex: 58,(53,55)

                            'avoid writing first column for shared row to file 

                            If bWriteInfo2File Then
                                Dim tInfo As New QDAPI.Estimate.TaskInfo
                                Dim tMask As New QDAPI.Estimate.TaskMask
                                tInfo.TaskMaskObject = tMask
                                tInfo.UseTaskMask = True
                                tMask.ForcedMode = True
                                tInfo.ForcedMode = QDAPI.Estimate.ForcedModeKind.DontForceAValue
                                If dictChildRows.Count = 0 Then
                                    If Entry <> "" Then estimate.WriteTaskInfo(tInfo, GUID)
                                    estimate.WriteTaskInfo(TaskInfo, GUID)
                                Else
                                    For Each kvp As String In dictChildRows.Keys
                                        If Entry <> "" Then estimate.WriteTaskInfo(tInfo, kvp)
                                        estimate.WriteTaskInfo(TaskInfo, kvp)
                                    Next
                                End If
                                bMustReturnDirtyRows = True
                            End If
                            If bIsCondensed AndAlso bWriteInfo2File Then
                                If dictChildRows.Count = 0 Then
                                    CondensedWorksheet.Cells(FirstRow, ColumnCondensed).Value = Entry
                                Else
                                    For Each iLine As Integer In dictChildRows.Values
                                        CondensedWorksheet.Cells(iLine + 1, ColumnCondensed).Value = Entry
                                    Next
                                End If

                                Entry = FirstQdetailFormula
                            ElseIf bIsCondensed Then
                                MsgBox(My.Resources.Resources.BoQ_Msg_ThisCellMustRemainBlank, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Error, 0)
                                Cancel = True
                                Exit Sub
                            Else
                                If dictChildRows.Count > 0 Then
                                    For Each iLine As Integer In dictChildRows.Values
                                        CondensedWorksheet.Cells(iLine + 1, ColumnCondensed).Value = Entry
                                    Next
                                End If

                                Cancel = True
                            End If

                        Case 9 To 13
                            ' COEFFICIENTS
                            ' ************

                            If bWriteInfo2File Then

                                ' Coefficients are written only for task rows, and a non-numeric
                                ' entry is refused.
                                If Not IsNumeric(Entry) Then
                                    MsgBox(My.Resources.Resources.CoefficientsMustBeNumeric, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, 0)
                                    Cancel = True
                                    Exit Sub
                                Else
                                    If estimate.IdiqMode = QDAPI.Estimate.IdiqModeKind.CoCIdiqMode Then

                                        ' In CoC IDIQ mode, the factor is applied to the whole
                                        ' estimate and values are refreshed. Only Entry is
                                        ' rewritten to the formula on the expanded tab.
                                        estimate.AdaptFactorsForWholeEstimate(ColumnCondensed, Entry)
                                        AdaptValues("")

                                        If bIsCondensed Then
                                            Entry = FirstQdetailFormula
                                        End If

                                    Else
                                        TaskMask.CoCValues = True

                                        'read current condition values (has been recalculated above)
                                        If Not bIsCondensed Then
                                            FirstRow = Row
                                        End If
                                        ' All five coefficient fields are written together. The
                                        ' current values are read from condensed columns 9–13 of
                                        ' the linked row (the edited row on tab 0), and only the
                                        ' edited column is replaced. For example, typing 1.2 in
                                        ' column 11 changes only CoCValue02.
                                        TaskInfo.CoCValue00 = CDbl(CondensedWorksheet.Cells(FirstRow, 9).Value)
                                        TaskInfo.CoCValue01 = CDbl(CondensedWorksheet.Cells(FirstRow, 10).Value)
                                        TaskInfo.CoCValue02 = CDbl(CondensedWorksheet.Cells(FirstRow, 11).Value)
                                        TaskInfo.CoCValue03 = CDbl(CondensedWorksheet.Cells(FirstRow, 12).Value)
                                        TaskInfo.CoCValue04 = CDbl(CondensedWorksheet.Cells(FirstRow, 13).Value)

                                        Select Case ColumnCondensed
                                            Case 9
                                                TaskInfo.CoCValue00 = CDbl(Entry)
                                            Case 10
                                                TaskInfo.CoCValue01 = CDbl(Entry)
                                            Case 11
                                                TaskInfo.CoCValue02 = CDbl(Entry)
                                            Case 12
                                                TaskInfo.CoCValue03 = CDbl(Entry)
                                            Case 13
                                                TaskInfo.CoCValue04 = CDbl(Entry)
                                        End Select

                                        estimate.WriteTaskInfo(TaskInfo, GUID)

                                        If bIsCondensed Then
                                            CondensedWorksheet.Cells(FirstRow, ColumnCondensed).Value = CDbl(Entry)
                                            Entry = FirstQdetailFormula
                                        End If
                                    End If
                                End If

                            Else
                                ' Sub-lines cannot carry coefficients, so the edit is cancelled
                                ' without a message.
                                Cancel = True
                                Exit Sub
                            End If


                    End Select

                End If
                ' LINE NOT Associated to a subconsultant task
                Dispatcher.Logger.LogEventToAzure("TTYYRE " & Cancel, Nothing, Nothing)

                ' Write undo-redo stack position
                If Not DoNotAlterUndoRedoStack Then
                    ' An empty transaction is opened and committed with EditOwnerInfo passed in
                    ' the place of position info. This leaves one undo entry that restores the old
                    ' value through UndoEdit and reapplies the new one through RedoEdit. Callers
                    ' that manage the stack themselves skip it.
                    clUndo.BeginTransaction(UndoText, EditOwnerInfo, False)
                    clUndo.CommitTransaction(Nothing)
                End If


                If wipeUndoRedoStack Then
                    clUndo.InitUndoStack()
                End If


                ' Directly recalculate all cells above if the line has been broken up
                If bMustReturnDirtyRows Then
                    ' When linked tasks were written, all of their identifiers are recalculated
                    ' together. Otherwise only the edited task is recalculated, and the ribbon is
                    ' refreshed afterwards.
                    If dictChildRows.Count > 0 Then
                        Dim lstGuid As New List(Of String)
                        For Each kvp As String In dictChildRows.Keys
                            lstGuid.Add(kvp)
                        Next
                        RecalcAllOrWriteRowsOnly(lstGuid, False)
                    Else
                        RecalcAllOrWriteRowsOnly(GUID)
                    End If
                    Call AdaptRibbon()

                End If


            Finally
                ' This block runs on every exit from the Try, including each Exit Sub, and uses
                ' the same condition as the BeginUpdate call.
                If QDAPI.Common.UsageOfAPI <> QDAPI.Common.Usage.SpringProjectCls Then
                    wbView.EndUpdate()
                End If
            End Try


            ' ComputeAllIfNeeded is reached only when the Try finishes without an Exit Sub, and
            ' only for callers that let this method manage the undo stack.
            If DoNotAlterUndoRedoStack = False Then
                Call frmEstimate.ComputeAllIfNeeded()
            End If

        End Sub

    End Class
End Namespace
