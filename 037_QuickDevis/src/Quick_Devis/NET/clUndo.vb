' Records undo and redo entries for edits made to an estimate, and replays them later. Each
' editing method first snapshots the state it is about to change: detail-row buffers, BoQ branch
' buffers, task info, database rows or cell text. It then stores one small private data object
' that describes how to redo the edit and another that describes how to reverse it, both in
' CurrentTransaction, and most methods then perform the edit through the estimate object.
' PerformAction is the single replay point: it receives one stored object at a time and dispatches
' on its type to the matching estimate, clBoq or form call. Undo entries are laid out so that,
' replayed from last to first, a saved copy is pasted back before the rows it displaced are
' deleted. Initialize must run after construction, and BeforeUndoRedo and AfterUndoRedo unprotect
' and reprotect sheets around every replayed entry.
Imports QDAPI
Imports QDAPI.Common
Imports QDAPI.Estimate
Imports QDAPI.EstimatesList
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports System.Text
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports QDAPI.ArticleDatabase
Imports MelneRia
Imports System.Data.SQLite

Namespace Quick_Devis.NET
''' <summary>
''' Inherits CurrentTransaction, Busy, the GetUndo/GetRedo id and buffer helpers and the undo/redo
''' menu wiring from clUndoBase2. This class adds the mapping from each editing action to its stored
''' undo and redo objects, and the PerformAction dispatcher that replays them.
''' </summary>
Public Class clUndo
    Inherits clUndoBase2
#Region "Private data used in class"
    ''' <summary>
    ''' Owning estimate form. It is used for the tree views, BOQ and report protection, the missing
    ''' kinds/currencies list, Gantt refresh and recalculation after replays.
    ''' </summary>
    Friend frmEstimate As frmEstimate
    ''' <summary>
    ''' Assigned in Initialize, not in the constructor, so it stays Nothing until Initialize has
    ''' run.
    ''' </summary>
    Private estimate As QDAPI.Estimate
    ''' <summary>
    ''' Also assigned only in Initialize. It serves BoQ worksheet operations such as row insertion,
    ''' column moves, background colors and workbook row rewrites.
    ''' </summary>
    Private clBoq As clBoq
#End Region
#Region "Numbering of actions needing full undo/redo"
    ''' <summary>
    ''' Incremented once per AdaptNegotiation call. The temp table name there is built from a GUID,
    ''' not from this counter.
    ''' </summary>
    Friend NegotiationCnt As Integer = 0
    ''' <summary>
    ''' Suffix for the next efficiency temp table. Because AdaptEfficiency increments it after each
    ''' call, successive calls create Efficiency0, Efficiency1 and so on.
    ''' </summary>
    Friend EfficiencyCnt As Integer = 0
#End Region

#Region "Private Classes used to store information to undo or to redo actions"
    ''' <summary>
    ''' Replay deletes numberofrows rows of task taskindex, starting at startingrow. When
    ''' mustRepaintDbTree is set, the third tree view is repainted afterwards, but only if a
    ''' DbaseTree is currently loaded.
    ''' </summary>
    Private Class DeleteRowsFromDetailData
        Public taskindex As String
        Public numberofrows As Integer
        Public startingrow As Integer
        Public mustRepaintDbTree As Boolean
    End Class
    ''' <summary>
    ''' Replays estimate.InsertRowsIntoDetail with exactly these arguments, including the insert
    ''' mode and row type.
    ''' </summary>
    Private Class InsertRowsIntoDetailData
        Public taskindex As String
        Public rowtoinsertafter As Integer
        Public numberofrows As Integer
        Public InsertRowMode As InsertRowMode
        Public RowType As QDAPI.Common.RowType
    End Class
    ''' <summary>
    ''' Arguments of an UpdateRows call, kept for redo. The ContinueUpdate callback of the live call
    ''' is not stored, so replay passes Nothing in its place.
    ''' </summary>
    Private Class UpdateRowsData
        Public Task As String
        Public FromRow As Integer
        Public ToRow As Integer
        Public Fields As Dictionary(Of String, Object)
        Public IdentifyOn As Integer
        Public ExcludeDb() As String
        Public ExtraPath As Integer
        Public ExtraName As String
    End Class
    ''' <summary>
    ''' Redo data for InsertReference. LineNrs holds its own list built at recording time, so later
    ''' changes to the caller's list do not alter the entry.
    ''' </summary>
    Private Class InsertReferenceData
        Public Task As String
        Public LineNrs As List(Of Integer)
        Public Fields As Dictionary(Of String, Object)
        Public DbaseInfo As QDVDatabaseInfo
    End Class
    ''' <summary>
    ''' Task index that was passed to CreateNewTask. Replay locates the tree node with this index
    ''' and asks the form to create a task from it.
    ''' </summary>
    Private Class CreateNewTaskData
        Public TaskIndex As String
    End Class
    ''' <summary>
    ''' Same as CreateNewTaskData, but replay calls the form's CreateNewSubTask on the located node.
    ''' </summary>
    Private Class CreateNewSubTaskData
        Public TaskIndex As String
    End Class
    ''' <summary>
    ''' Task index whose tree node is found on replay and removed through the form's
    ''' DeleteTheTaskOrBranch.
    ''' </summary>
    Private Class DeleteTaskData
        Public TaskIndex As String
    End Class
    ''' <summary>
    ''' Replay calls ChangeLinks(Old, New). The undo entry built by ChangeLinks holds the same two
    ''' indexes swapped.
    ''' </summary>
    Private Class ChangeLinksData
        Public OldParentTaskindex As String
        Public NewParentTaskindex As String
    End Class
    ''' <summary>
    ''' Replay pastes BoQ buffer bufferId at the tree node of TaskIndex. NextLevel becomes the first
    ''' PasteAbranch argument, and PasteFromBufferToBoq fills it from pasteassubtask.
    ''' </summary>
    Private Class PasteToBoQData
        Public TaskIndex As String
        Public bufferId As Integer
        Public UseUndoRedoBuffer As Boolean
        Public NextLevel As Boolean
        Public Full As Boolean
        Public MovedTaskOrBranch As String
        Public dontShowMissingList As Boolean
    End Class
    ''' <summary>
    ''' Redo data for RenumberBoq. Replay runs it inside an estimate transaction named clUndo1.
    ''' </summary>
    Private Class RenumberBoqData
        Public StartingTaskindex As String
        Public NumberingRulesArray As NumberingRules
        Public StartingText As String
    End Class
    ''' <summary>
    ''' Redo data for EditOwner. ChildMode is passed through unchanged to PerformEditOwner.
    ''' </summary>
    Private Class EditOwnerData
        Public StartingTaskindex As String
        Public Owner As String
        Public ChildMode As ChildOptions
    End Class
    ''' <summary>
    ''' Redo data for EditFreeField. Replay calls PerformEditFreeField with these values and then
    ''' refreshes the Gantt or the WBS column.
    ''' </summary>
    Private Class EditFreeFieldData
        Public StartingTaskindex As String
        Public ColumnID As String
        Public Value As String
        Public ChildMode As ChildOptions
        Public AdaptParentTasks As Boolean
    End Class
    ''' <summary>
    ''' Undo data for RenumberBoq: the label of each BoQ row in screen order from the starting row.
    ''' Replay feeds it to RenumberBoqWithData.
    ''' </summary>
    Private Class RestoreOldNumbersData
        Public StartingTaskindex As String
        Public ArrayWithLabels() As String
    End Class
    ''' <summary>
    ''' Undo data for EditOwner: the RowID, owner, hex index and minute flag of the starting task,
    ''' its descendants and its ancestors, as they were before the edit.
    ''' </summary>
    Private Class RestoreOldOwnersData
        Public StartingTaskindex As String
        Public Owners As DataTable
    End Class
    ''' <summary>
    ''' Undo data for EditFreeField: the snapshot rows read before the edit. Replay restores them
    ''' through RestoreOldFreeFields for ColumnID.
    ''' </summary>
    Private Class RestoreOldFreeFieldData
        Public StartingTaskindex As String
        Public ColumnID As String
        Public Values As DataTable
    End Class
    ''' <summary>
    ''' The same type serves both directions. DocumentImage holds the document bytes for redo and
    ''' Nothing for undo, while task, selection and row are identical in both.
    ''' </summary>
    Private Class InsertDocumentInBOQBuilder
        Public taskindex As String
        Public selection As IRange
        Public DocumentImage As Byte()
        Public Row As Integer
    End Class
    ''' <summary>
    ''' Replay writes taskinfo back first, but only when taskindex is non-empty and taskinfo is set,
    ''' and then inserts a BoQ row at selection.
    ''' </summary>
    Private Class InsertRowInBoqData
        Public selection As IRange
        Public taskindex As String
        Public taskinfo As QDAPI.Estimate.TaskInfo
    End Class
    ''' <summary>
    ''' Replay passes both ranges to clBoq.DeleteRows. DeleteRowInBoq stores the same range in both
    ''' fields.
    ''' </summary>
    Private Class DeleteRowInBoqData
        Public selectionBefore As IRange
        Public selectionAfter As IRange
    End Class
    ''' <summary>
    ''' Size written to frmEstimate.FreeAreaSize and to the estimate information key FreeAreaSize on
    ''' replay.
    ''' </summary>
    Private Class SetFreeAreaSizeData
        Public Size As Integer
    End Class
    ''' <summary>
    ''' Replay applies Color to Range through clBoq.BackgroundColor. The redo entry holds the new
    ''' color, the undo entry the old one.
    ''' </summary>
    Private Class SetBackGroundColorWBSData
        Public Range As IRange
        Public Color As System.Drawing.Color
    End Class
    ''' <summary>
    ''' Redo data for AdaptNegotiation. Replay repeats the call with the same filter and Negotiation
    ''' value.
    ''' </summary>
    Private Class AdaptNegotiationData
        Public SetOfField As String
        Public ByColumnID As String
        Public ColumnIDValue As String
        Public Negotiation As Double
    End Class
    ''' <summary>
    ''' Undo data for AdaptNegotiation. Table names the temp table that holds each affected
    ''' DataMinutesMT RowID with its CoefficientMT from before the change.
    ''' </summary>
    Private Class AdaptNegotiationUndoData
        Public SetOfField As String
        Public ByColumnID As String
        Public ColumnIDValue As String
        Public Table As String
    End Class
    ''' <summary>
    ''' Redo data for AdaptEfficiency, replayed with the same filter and Efficiency value.
    ''' </summary>
    Private Class AdaptEfficiencyData
        Public SetOfField As String
        Public ByColumnID As String
        Public ColumnIDValue As String
        Public Efficiency As Double
    End Class
    ''' <summary>
    ''' Undo data for AdaptEfficiency. Table names the temp table that holds each affected
    ''' DataMinutesWF RowID with its prior CoefficientWF.
    ''' </summary>
    Private Class AdaptEfficiencyUndoData
        Public SetOfField As String
        Public ByColumnID As String
        Public ColumnIDValue As String
        Public Table As String
    End Class
    Private Class SetDefaultCurrencyData
    End Class
    Private Class DeleteWorkforceKindData
    End Class
    Private Class WriteWorkforceKindData
    End Class
    Private Class DeleteMaterialKindData
    End Class
    Private Class WriteMaterialKindData
    End Class
    Private Class DeleteCurrencyData
    End Class
    Private Class WriteCurrencyData
    End Class
    Private Class SetSetDepthData
    End Class
    ''' <summary>
    ''' Redo data for SetStatusOfGroup. StartingRow and EndingRow are both inclusive line numbers of
    ''' the task.
    ''' </summary>
    Private Class SetStatusOfGroupData
        Public TaskIndex As String
        Public StartingRow As Integer
        Public EndingRow As Integer
        Public Reset As Boolean
    End Class
    ''' <summary>
    ''' Redo data for SetStatusOfSet. Replay passes HeaderDepth and SetQuantitiesPerUnits through
    ''' unchanged.
    ''' </summary>
    Private Class SetStatusOfSetData
        Public TaskIndex As String
        Public StartingRow As Integer
        Public EndingRow As Integer
        Public HeaderDepth As Integer
        Public SetQuantitiesPerUnits As Boolean
    End Class
    ''' <summary>
    ''' Redo data for ChangeSetDepth. Increase picks the direction of the depth change on replay.
    ''' </summary>
    Private Class ChangeSetDepthData
        Public TaskIndex As String
        Public StartingRow As Integer
        Public EndingRow As Integer
        Public Increase As Boolean
    End Class
    ''' <summary>
    ''' Arguments for replaying MoveRowsFromMinuteToDatabaseOfEstimate. startingRowInDB is the
    ''' firstAvailableLineInBase used in the first run, so redo targets the same line again.
    ''' </summary>
    Private Class MoveToDBOfEstimate
        Public sourceTaskIndex As String
        Public moveEntireMinute As Boolean
        Public firstRowInSource As Integer
        Public nrRowsInSource As Integer
        Public startingRowInDB As Integer
        Public articleName As String
        Public lastRowToFlagWrong As Integer
    End Class
    ''' <summary>
    ''' Cell-text undo shape: the range plus the text to put back, which is the displayed Text
    ''' captured before the change.
    ''' </summary>
    Private Class UnitOfTheListData
        Public selection As IRange
        Public text As String
    End Class
    ''' <summary>
    ''' Same shape as UnitOfTheListData. Replay adapts the time per unit instead of the basic units.
    ''' </summary>
    Private Class TimeUnitData
        Public selection As IRange
        Public text As String
    End Class
    ''' <summary>
    ''' Here text holds a cell formula rather than its displayed text, so undo restores the formula
    ''' itself.
    ''' </summary>
    Private Class ExcelEditFactorData
        Public selection As IRange
        Public text As String
    End Class
    ''' <summary>
    ''' Left chooses clBoq.ColumnsLeft on replay; otherwise clBoq.ColumnsRight runs on Range.
    ''' </summary>
    Private Class ColumnsMoveData
        Public Range As IRange
        Public Left As Boolean
    End Class
    ''' <summary>
    ''' Replayed through estimate.WriteRowInfo with MustRepaint forced to False. ForUpdate is False
    ''' in every undo entry built by HandleUndoForWriteRowInfo.
    ''' </summary>
    Private Class WriteRowInfoData
        Public fields As Dictionary(Of String, Object)
        Public taskindex As String
        Public row As Integer
        Public immediateupdate As Boolean
        Public ForUpdate As Boolean
        Public AdaptUniqueFields As Boolean
    End Class
    ''' <summary>
    ''' Replay writes the single fields dictionary to every task reference in TaskList in one
    ''' WriteRowInfoMultiple call.
    ''' </summary>
    Private Class WriteRowInfoDataMultiple
        Public fields As Dictionary(Of String, Object)
        Public TaskList() As TaskReference
        Public immediateupdate As Boolean
        Public AdaptUniqueFields As Boolean
    End Class
    ''' <summary>
    ''' Replay writes taskinfoobject to taskindex, then either recalculates or rewrites the workbook
    ''' row, and optionally moves options in the expanded view.
    ''' </summary>
    Private Class WriteTaskInfoData
        Public taskinfoobject As TaskInfo
        Public taskindex As String
        Public AlsoMoveOption As Boolean
        Public RecalcNeeded As Boolean
        Public OnlyFormatting As Boolean
    End Class
    ''' <summary>
    ''' Replay pastes buffer bufferid at startingrow of taskindex. dontShowMissingList suppresses
    ''' the missing kinds/currencies dialog afterwards, and mustRepaintDbTree triggers a third-tree
    ''' repaint.
    ''' </summary>
    Private Class PasteFromBufferToDetailData
        Public taskindex As String
        Public startingrow As Integer
        Public bufferid As Integer
        Public UseUndoRedoBuffer As Boolean
        Public Full As Boolean
        Public UniqueHandling As QDAPI.Estimate.UniqueFieldHandling
        Public mustRepaintDbTree As Boolean
        Public dontShowMissingList As Boolean
    End Class
    ''' <summary>
    ''' Arguments for clBoq.FillColumnWithValues, including the two value snapshots keyed by string
    ''' and the index lists to skip or to treat as text quantities.
    ''' </summary>
    Private Class InfoForCopyColum
        Public targetField As WbsField
        Public positionOfTargetcolInExtended As Integer
        Public targetText As String
        Public targetDoesntSupportTexts As Boolean
        Public valuesInTargetColumn As Dictionary(Of String, ImageOfDataBOQFreeCols)
        Public valuesInSourceColumn As Dictionary(Of String, ImageOfDataBOQFreeCols)
        Public doNotHandleTheseHexIndexes As List(Of String)
        Public listOfIndexHavingTextValueInQuantityColumn As List(Of String)
    End Class
#End Region
#Region "Those subs are intended to have a conversion map about what method to call when an action is undone or redone"
    'These subs are made to have a conversion map about what method to call when an action is undone or redone

    Friend Sub New(ByVal frmEstimate As frmEstimate)
        ' The base receives the form, Nothing, the form's estimate and the ribbon undo and redo
        ' menu commands. estimate and clBoq remain unset here.
        MyBase.New(frmEstimate, Nothing, frmEstimate.MatchingEstimate,
               Elegant.Ui.ApplicationCommands.UndoMenu, Elegant.Ui.ApplicationCommands.RedoMenu)
        Me.frmEstimate = frmEstimate
    End Sub
    ''' <summary>
    ''' Must be called once the form's MatchingEstimate and clBoq exist. Every method here that
    ''' touches estimate or clBoq depends on it having run.
    ''' </summary>
    Friend Sub Initialize()
        estimate = frmEstimate.MatchingEstimate
        clBoq = frmEstimate.clBoq
    End Sub
    ''' <summary>
    ''' Called before a block of detail rows is rewritten. It snapshots rows startingrow to
    ''' startingrow+numberofrows-1 into the undo buffer and records the undo pair. WriteRowInfoEnd
    ''' adds the matching redo pair after the rewrite. It records without checking Busy.
    ''' </summary>
    Friend Sub WriteRowInfoBegin(ByVal taskindex As String, ByVal startingrow As Integer, ByVal numberofrows As Integer, _
                                 Optional ByVal dontShowMissingList As Boolean = False, Optional ByVal forPushToDbOfEstimate As Boolean = False)
        Dim address As New DeleteRowsFromDetailData
        address.taskindex = taskindex
        ' Undo replays last entry first. The saved rows are pasted at startingrow, which pushes
        ' the rewritten rows down by numberofrows, and this delete then removes them. Example:
        ' startingrow 5 with 3 rows; the paste fills 5-7, the rewritten rows move to 8-10, and the
        ' delete starts at 8.
        address.startingrow = startingrow + numberofrows
        ' With forPushToDbOfEstimate set, undo deletes a single row at that offset instead of
        ' numberofrows rows.
        If forPushToDbOfEstimate Then
            address.numberofrows = 1
        Else
            address.numberofrows = numberofrows
        End If
        address.mustRepaintDbTree = False
        CurrentTransaction.UndoActions.Add(GetUndoActionId, address)
        ' The snapshot must be taken before the caller changes the rows. The paste entry below
        ' relies on GetUndoBufferId still returning the buffer this copy just filled.
        estimate.CopyToBufferFromDetail(taskindex, startingrow, numberofrows, GetUndoBufferId, True)
        Dim address2 As New PasteFromBufferToDetailData
        address2.taskindex = taskindex
        address2.startingrow = startingrow
        address2.bufferid = GetUndoBufferId()
        address2.UseUndoRedoBuffer = True
        address2.Full = True
        address2.dontShowMissingList = dontShowMissingList
        ' Restores with CurrentUniqueFields. DeleteRowsFromDetail and the set/group status methods
        ' use InitialUniqueFields instead.
        address2.UniqueHandling = QDAPI.Estimate.UniqueFieldHandling.CurrentUniqueFields
        address2.mustRepaintDbTree = False
        CurrentTransaction.UndoActions.Add(GetUndoActionId, address2)
    End Sub
    ''' <summary>
    ''' Records only the undo entry of a column copy. CopyFromColumnToColumn adds the redo entry of
    ''' the same type after a successful fill.
    ''' </summary>
    Friend Sub WriteInfoForCopyToColumn(ByVal targetField As WbsField, ByVal positionOfTargetcolInExtended As Integer, _
                                        ByVal targetText As String, ByVal targetDoesntSupportTexts As Boolean, _
                                 ByVal valuesInTargetColumn As Dictionary(Of String, ImageOfDataBOQFreeCols), _
                                 ByVal valuesInSourceColumn As Dictionary(Of String, ImageOfDataBOQFreeCols), _
                                 ByVal doNotHandleTheseHexIndexes As List(Of String), _
                                 ByVal listOfIndexHavingTextValueInQuantityColumn As List(Of String))
        Dim address As New InfoForCopyColum
        address.targetField = targetField
        address.positionOfTargetcolInExtended = positionOfTargetcolInExtended
        address.targetText = targetText
        address.targetDoesntSupportTexts = targetDoesntSupportTexts
        ' The two dictionaries are stored crosswise. On replay, FillColumnWithValues receives the
        ' former source values in the target-values position and the former target values in the
        ' source position.
        address.valuesInTargetColumn = valuesInSourceColumn
        address.valuesInSourceColumn = valuesInTargetColumn
        address.doNotHandleTheseHexIndexes = doNotHandleTheseHexIndexes
        address.listOfIndexHavingTextValueInQuantityColumn = listOfIndexHavingTextValueInQuantityColumn
        CurrentTransaction.UndoActions.Add(GetUndoActionId, address)
    End Sub
    ''' <summary>
    ''' Counterpart of WriteRowInfoBegin, called after the rewrite with the same task, start and
    ''' count. It copies the rewritten rows to the redo buffer and records paste-then-delete, which
    ''' redo runs in the order added.
    ''' </summary>
    Friend Sub WriteRowInfoEnd(ByVal taskindex As String, ByVal startingrow As Integer, ByVal numberofrows As Integer)

        estimate.CopyToBufferFromDetail(taskindex, startingrow, numberofrows, GetRedoBufferId, True)
        Dim address2 As New PasteFromBufferToDetailData
        address2.taskindex = taskindex
        address2.startingrow = startingrow
        address2.bufferid = GetRedoBufferId()
        address2.UseUndoRedoBuffer = True
        address2.Full = True
        address2.UniqueHandling = QDAPI.Estimate.UniqueFieldHandling.CurrentUniqueFields
        address2.mustRepaintDbTree = False
        CurrentTransaction.RedoActions.Add(GetRedoActionId, address2)

        Dim address As New DeleteRowsFromDetailData
        address.taskindex = taskindex
        ' Same offset rule as WriteRowInfoBegin: the pasted copy occupies startingrow onward, so
        ' the stale rows, now shifted, begin numberofrows further down.
        address.startingrow = startingrow + numberofrows
        address.numberofrows = numberofrows
        address.mustRepaintDbTree = False
        CurrentTransaction.RedoActions.Add(GetRedoActionId, address)
    End Sub
    ''' <summary>
    ''' Builds the redo/undo pair for one WriteRowInfo call. Redo rewrites the requested fields, and
    ''' undo writes back the values those same fields hold now. It must therefore run before the
    ''' estimate write in WriteRowInfo.
    ''' </summary>
    Private Sub HandleUndoForWriteRowInfo(ByVal fields As Dictionary(Of String, Object), ByVal taskindex As String, ByVal row As Integer, ByVal immediateupdate As Boolean,
                                          ByVal ForUpdate As Boolean, ByVal AdaptUniqueFields As Boolean)
        ' fieldsContent starts as a copy of the requested field set. GetRowInfo then fills it with
        ' the row's stored values, captured before the write happens.
        Dim fieldsContent As New Dictionary(Of String, Object)(fields)
        estimate.GetRowInfo(taskindex, row, QDAPI.Estimate.GetRowInfoMode.AllFields, fieldsContent, , , True, True, KindAndNames.NumbersAndKeys, True)
        Dim data2Redo2 As New WriteRowInfoData
        ' The redo entry keeps the caller's dictionary object itself rather than a copy.
        data2Redo2.fields = fields
        data2Redo2.taskindex = taskindex
        data2Redo2.row = row
        data2Redo2.immediateupdate = immediateupdate
        data2Redo2.ForUpdate = ForUpdate
        data2Redo2.AdaptUniqueFields = AdaptUniqueFields
        CurrentTransaction.RedoActions.Add(GetRedoActionId(), data2Redo2)
        Dim data2Redo3 As New WriteRowInfoData
        data2Redo3.fields = fieldsContent
        data2Redo3.taskindex = taskindex
        data2Redo3.row = row
        data2Redo3.immediateupdate = immediateupdate
        ' The undo entry always writes with ForUpdate False, whatever the original call passed.
        data2Redo3.ForUpdate = False
        data2Redo3.AdaptUniqueFields = AdaptUniqueFields
        CurrentTransaction.UndoActions.Add(GetUndoActionId(), data2Redo3)
    End Sub
    ''' <summary>
    ''' For each slave list, reads the row's value for the parent column (after virtual fields are
    ''' adapted). When that parent value allows exactly one child value, meaning the allowed string
    ''' has no comma, the method adds that value for the slave column unless the caller already set
    ''' it. Example: a parent value mapped to 'A' adds the slave as 'A'; one mapped to 'A,B' adds
    ''' nothing.
    ''' </summary>
    Private Sub AddUniqueSlaveFields(ByRef fields As Dictionary(Of String, Object))
        ' é 101911 Begin
        Dim rowForSelectedUniqueSlaves As New Dictionary(Of String, Object)(fields)
        ' Virtual fields are adapted on a copy, so they help the lookup without being added to the
        ' fields that get written.
        estimate.AdaptVirtualFields(rowForSelectedUniqueSlaves)
        ' é 101911 End
        For Each slave As String In estimate.SlaveLists.Keys '040615
            ' é 101911 Begin No need of a condition with slave being unique because if it is not unique, it is then empty to start with
            Dim parentAndSelectedSlaveInfos As ParentListInfo = estimate.SlaveLists(slave)
            ' é 101911 Begin First argument changed: not estimate.parentRowInfo but rowForSelectedUniqueSlaves
            If rowForSelectedUniqueSlaves.ContainsKey(parentAndSelectedSlaveInfos.ParentColumnID) Then
                ' Parent values absent from AllowedChildValues add nothing for that slave.
                If parentAndSelectedSlaveInfos.AllowedChildValues.ContainsKey(rowForSelectedUniqueSlaves(parentAndSelectedSlaveInfos.ParentColumnID)) Then
                    If Not parentAndSelectedSlaveInfos.AllowedChildValues(rowForSelectedUniqueSlaves(parentAndSelectedSlaveInfos.ParentColumnID)).Contains(",") Then
                        If Not fields.ContainsKey(slave) Then
                            fields.Add(slave, parentAndSelectedSlaveInfos.AllowedChildValues(rowForSelectedUniqueSlaves(parentAndSelectedSlaveInfos.ParentColumnID)))
                        End If
                    End If
                End If
                ' é 101911 End
            End If
        Next
    End Sub
    ''' <summary>
    ''' Writes fields to one detail row and, when Busy, records undo/redo entries first. The
    ''' caller's dictionary is extended in place with slave and formula keys. Returns the last
    ''' estimate write result, or an empty string when no field was written.
    ''' </summary>
    Friend Function WriteRowInfo(ByRef fields As Dictionary(Of String, Object), ByVal taskindex As String, ByVal row As Integer,
                      ByVal immediateupdate As Boolean, Optional ByVal ForUpdate As Boolean = False, Optional ByRef MustRepaint As Boolean = False, _
                      Optional ByVal AdaptUniqueFields As Boolean = False) As String ' 190616
        Dim res As String
        AddUniqueSlaveFields(fields)
        ' When the estimate handles quantity formulas and any quantity field is being written, a
        ' FORMULA_FOR_QUANTITY entry with the literal '{FORUNDO}' is added. That key then takes
        ' part in the prior-values snapshot and the write.
        If estimate.mustHandleFormulaOnQuantity AndAlso
            (fields.ContainsKey(estimate.getQuantityRep) Or
             fields.ContainsKey("QuantityPerUnit") Or
             fields.ContainsKey("EVALUATED_QUANTITY")) Then
            If Not fields.ContainsKey("FORMULA_FOR_QUANTITY") Then
                fields.Add("FORMULA_FOR_QUANTITY", "{FORUNDO}")
            End If
        End If
        Dim fieldsFromMultipleIndex As New Dictionary(Of String, Object)
        Dim fieldsFromUniqueIndex As New Dictionary(Of String, Object)
        Dim rowFromMultipleIndex As Integer = 0
        ' Splitting between rows only happens when this editing flag is on and the caller is not
        ' writing ReferenceToInternalArticle itself.
        If estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.UniqueFieldsBasedOnReferenceToInternalArticle) _
            And (Not fields.ContainsKey("ReferenceToInternalArticle")) Then
            ' ProgressStatement and row are concatenated into the SQL as numbers. The task index
            ' is bound as a parameter.
            Dim cmdReference As New SQLiteCommand("Select ReferenceToInternalArticle From Minutes Where ProgressStatementItBelongs = " _
                                               & estimate.ProgressStatement & " AND TaskIndex = @TaskIndex AND LineNumber = " & row, estimate.EstimateConnection)
            cmdReference.Parameters.AddWithValue("@TaskIndex", taskindex)
            Dim o As Object = cmdReference.ExecuteScalar
            ' A missing, null or empty reference leaves rowFromMultipleIndex at 0, so every field
            ' stays on this row.
            If Not o Is Nothing AndAlso Not IsDBNull(o) AndAlso (Not o.ToString = "") Then
                ' Looks for the line with the same InternalArticleName under the all-Y task index
                ' in the same progress statement. ExecuteScalar takes the first column of the
                ' first result row.
                cmdReference.CommandText = "Select LineNumber From Minutes Where ProgressStatementItBelongs = " _
                                            & estimate.ProgressStatement & " AND TaskIndex = 'YYYYYYYYYYYYYYYYYYYYYYYY' " _
                                            & "AND InternalArticleName = @ArticleName"
                cmdReference.Parameters.Clear()
                cmdReference.Parameters.AddWithValue("@ArticleName", o.ToString)
                o = cmdReference.ExecuteScalar
                If (Not o Is Nothing) AndAlso (Not IsDBNull(o)) Then
                    ' The returned value is converted implicitly to an Integer line number.
                    rowFromMultipleIndex = o
                End If
            End If
            ' Any non-zero line number counts as True here. A value of 0 means no article row was
            ' found.
            If rowFromMultipleIndex Then
                For Each field In fields.Keys
                    ' Fields whose column definition is IsHostingOrientedAll stay with this row.
                    ' Every other field is redirected to the article row and sets MustRepaint to
                    ' True.
                    If estimate.GetColumnDefinition(field).IsHostingOrientedAll Then
                        fieldsFromUniqueIndex.Add(field, fields(field))
                    Else
                        fieldsFromMultipleIndex.Add(field, fields(field))
                        MustRepaint = True
                    End If
                Next
            Else
                ' An article reference exists but no matching line was found, so all fields go to
                ' this row.
                fieldsFromUniqueIndex = New Dictionary(Of String, Object)(fields)
            End If
        Else
            ' Option off or the reference being written directly: all fields go to this row.
            fieldsFromUniqueIndex = New Dictionary(Of String, Object)(fields)
        End If
        ' Respect the order of function calls: for redo, first write info in table. For undo do it in reverse order
        If Busy Then '170814
            ' In a GlobalUndoRedo transaction the pair for this row is skipped, but the pair for
            ' the redirected article row is still recorded.
            If Not CurrentTransaction.GlobalUndoRedo Then
                If fieldsFromUniqueIndex.Count Then HandleUndoForWriteRowInfo(fieldsFromUniqueIndex, taskindex, row, immediateupdate, ForUpdate, AdaptUniqueFields)
            End If
            If fieldsFromMultipleIndex.Count Then
                ' Entries for the article row never adapt unique fields; they pass
                ' AdaptUniqueFields as False.
                HandleUndoForWriteRowInfo(fieldsFromMultipleIndex, "YYYYYYYYYYYYYYYYYYYYYYYY", rowFromMultipleIndex, immediateupdate, ForUpdate, False)
            End If
        End If

        res = ""
        ' Both writes share the same ByRef MustRepaint. When both run, res holds the second
        ' write's result.
        If fieldsFromUniqueIndex.Count Then res = estimate.WriteRowInfo(fieldsFromUniqueIndex, taskindex, row, immediateupdate, True, True, False, ForUpdate, MustRepaint, AdaptUniqueFields) '180616
        If fieldsFromMultipleIndex.Count Then res = estimate.WriteRowInfo(fieldsFromMultipleIndex, "YYYYYYYYYYYYYYYYYYYYYYYY", rowFromMultipleIndex, immediateupdate, True, True, False, ForUpdate, MustRepaint) '180616

        ' For the all-Z task index, a changed Description is also pushed to the fourth tree view
        ' for this row.
        If taskindex = "ZZZZZZZZZZZZZZZZZZZZZZZZ" AndAlso fields.ContainsKey("Description") Then
            frmEstimate.AdaptDescriptionInTreeView4(fields("Description"), row)
        End If
        Return res
    End Function
    ''' <summary>
    ''' Writes one field set to several rows at once. Prior values are read only from the first
    ''' TaskReference, and the undo entry writes those values to every reference in the list; redo
    ''' repeats the multi-row write. Entries are recorded only when Busy.
    ''' </summary>
    Friend Function WriteRowInfoMultiple(ByRef fields As Dictionary(Of String, Object), ByVal Tasklist() As TaskReference,
                                         ByVal immediateupdate As Boolean, Optional ByRef MustRepaint As Boolean = False, Optional ByVal AdaptUniqueFields As Boolean = False) As String ' 190616
        Dim res As String
        Dim taskindex As String = Tasklist(0).Taskindex
        Dim row As String = Tasklist(0).Linenumber
        AddUniqueSlaveFields(fields)
        ' Respect the order of function calls: for redo, first write info in table. For undo do it in reverse order
        If Busy Then '170814
            Dim fieldsContent As New Dictionary(Of String, Object)(fields)
            ' The snapshot uses the first reference's task index and line number only.
            estimate.GetRowInfo(taskindex, row, QDAPI.Estimate.GetRowInfoMode.AllFields, fieldsContent, , , True, True, KindAndNames.NumbersAndKeys, True)
            Dim data2Redo2 As New WriteRowInfoDataMultiple
            data2Redo2.fields = fields
            data2Redo2.TaskList = Tasklist
            data2Redo2.immediateupdate = immediateupdate
            data2Redo2.AdaptUniqueFields = AdaptUniqueFields
            CurrentTransaction.RedoActions.Add(GetRedoActionId(), data2Redo2)
            Dim data2Redo3 As New WriteRowInfoDataMultiple
            data2Redo3.fields = fieldsContent
            data2Redo3.TaskList = Tasklist
            data2Redo3.immediateupdate = immediateupdate
            data2Redo3.AdaptUniqueFields = AdaptUniqueFields
            CurrentTransaction.UndoActions.Add(GetUndoActionId(), data2Redo3)
        End If

        ' The estimate write happens after both entries are recorded, so the snapshot holds the
        ' values from before the write.
        res = estimate.WriteRowInfoMultiple(fields, Tasklist, immediateupdate, MustRepaint, AdaptUniqueFields) '200116
        Return res

    End Function
    ''' <summary>
    ''' Records without checking Busy. actualti takes the caller's mask settings, so GetTaskInfo
    ''' reads the current values under the same mask. That snapshot becomes the undo entry and the
    ''' caller's object the redo entry, both carrying the same flags.
    ''' </summary>
    Friend Sub WriteTaskInfo(ByRef taskinfoobject As TaskInfo, ByVal taskindex As String,
                     Optional ByVal AlsoMoveOption As Boolean = False, Optional ByVal RecalcNeeded As Boolean = False, _
                              Optional ByVal OnlyFormatting As Boolean = False)

        ' Respect the order of function calls: for redo, first write info in table. For undo do it in reverse order
        Dim actualti As New TaskInfo
        actualti.UseTaskMask = taskinfoobject.UseTaskMask
        actualti.TaskMaskObject = taskinfoobject.TaskMaskObject
        estimate.GetTaskInfo(taskindex, actualti)
        Dim redoData As New WriteTaskInfoData
        redoData.taskinfoobject = taskinfoobject
        redoData.taskindex = taskindex
        redoData.AlsoMoveOption = AlsoMoveOption
        redoData.RecalcNeeded = RecalcNeeded
        redoData.OnlyFormatting = OnlyFormatting
        CurrentTransaction.RedoActions.Add(GetRedoActionId, redoData)
        Dim undoData As New WriteTaskInfoData
        undoData.taskinfoobject = actualti
        undoData.taskindex = taskindex
        undoData.AlsoMoveOption = AlsoMoveOption
        undoData.RecalcNeeded = RecalcNeeded
        undoData.OnlyFormatting = OnlyFormatting
        CurrentTransaction.UndoActions.Add(GetUndoActionId(), undoData)

        ' Only the estimate is written here. Replay of either entry also recalculates or rewrites
        ' the workbook row, and moves options when AlsoMoveOption is set.
        estimate.WriteTaskInfo(taskinfoobject, taskindex)
    End Sub
    ''' <summary>
    ''' Recorded only when Busy and not in a GlobalUndoRedo transaction. Undo deletes the inserted
    ''' block: inserting 2 rows after row 4 creates rows 5-6, so the undo delete starts at
    ''' rowtoinsertafter + 1 = 5 with a count of 2. The estimate insert runs in every case.
    ''' </summary>
    Friend Sub InsertRowsIntoDetail(ByVal taskindex As String, ByVal rowtoinsertafter As Integer, ByVal numberofrows As Integer,
                                ByVal InsertRowMode As QDAPI.Estimate.InsertRowMode,
                                Optional ByVal RowType As QDAPI.Common.RowType = QDAPI.Common.RowType.MinutesN)
        If Busy AndAlso Not CurrentTransaction.GlobalUndoRedo Then
            Dim address As New InsertRowsIntoDetailData
            address.taskindex = taskindex
            address.rowtoinsertafter = rowtoinsertafter
            address.numberofrows = numberofrows
            address.InsertRowMode = InsertRowMode
            address.RowType = RowType
            CurrentTransaction.RedoActions.Add(GetRedoActionId, address)
            Dim address2 As New DeleteRowsFromDetailData
            address2.taskindex = taskindex
            address2.startingrow = rowtoinsertafter + 1
            address2.numberofrows = numberofrows
            address2.mustRepaintDbTree = False
            CurrentTransaction.UndoActions.Add(GetUndoActionId, address2)
        End If
        estimate.InsertRowsIntoDetail(taskindex, rowtoinsertafter, numberofrows, InsertRowMode, RowType)
    End Sub
    ''' <summary>
    ''' Copies the rows to the undo buffer before deleting them. Undo pastes them back at
    ''' startingrow with InitialUniqueFields, and redo deletes the same range again. It records
    ''' without checking Busy, and Recalc only affects the live delete; replay always recalculates.
    ''' </summary>
    Friend Sub DeleteRowsFromDetail(ByVal taskindex As String, ByVal startingrow As Integer, ByVal numberofrows As Integer,
                                Optional ByVal Recalc As Boolean = True)
        estimate.CopyToBufferFromDetail(taskindex, startingrow, numberofrows, GetUndoBufferId, True)
        Dim address As New DeleteRowsFromDetailData
        address.taskindex = taskindex
        address.startingrow = startingrow
        address.numberofrows = numberofrows
        address.mustRepaintDbTree = False
        CurrentTransaction.RedoActions.Add(GetRedoActionId, address)
        Dim address2 As New PasteFromBufferToDetailData
        address2.taskindex = taskindex
        address2.startingrow = startingrow
        address2.bufferid = GetUndoBufferId()
        address2.UseUndoRedoBuffer = True
        address2.Full = True
        address2.UniqueHandling = QDAPI.Estimate.UniqueFieldHandling.InitialUniqueFields '180616'004
        address2.mustRepaintDbTree = False
        CurrentTransaction.UndoActions.Add(GetUndoActionId, address2)

        estimate.DeleteRowsFromDetail(taskindex, startingrow, numberofrows, Recalc)
    End Sub
    ''' <summary>
    ''' Pastes a buffer into a task with AllUniqueFields and shows the missing kinds/currencies
    ''' list, then records entries from the actual outcome. NrRowsPasted, set by the estimate, sizes
    ''' both the redo snapshot and the undo delete. When missing references were also added under
    ''' the all-Y task index, a second paste/delete pair covers those rows.
    ''' </summary>
    Friend Function PasteFromBufferToDetail(ByVal taskindex As String, ByVal startingrow As Integer, ByVal bufferid As Integer,
                          ByVal UseUndoRedoBuffer As Boolean, ByVal Full As Boolean, _
                                            ByRef NrRowsPasted As Integer, ByVal alsoPasteMissingReferencesToDatabase As Boolean) As String ' 190616
        Dim res As String
        Dim startingRowInDBase As Integer = 0
        Dim NrRowsInBase As Integer = 0
        res = estimate.PasteFromBufferToDetail(taskindex, startingrow, bufferid, UseUndoRedoBuffer, Full, UniqueFieldHandling.AllUniqueFields, NrRowsPasted, _
                                               True, True, alsoPasteMissingReferencesToDatabase, startingRowInDBase, NrRowsInBase)
        Dim missinglist As Dictionary(Of String, List(Of String)) _
            = estimate.CheckKindIDsAndCurrencies(True, taskindex, CheckKinds.All, Nothing) '180512
        frmEstimate.EstimateCalc.ShowMissingList(missinglist, estimate) ' 180512
        ' The redo snapshot is taken from the rows as they are after the paste, so redo reproduces
        ' the pasted result rather than the original buffer.
        estimate.CopyToBufferFromDetail(taskindex, startingrow, NrRowsPasted, GetRedoBufferId, True)
        Dim address2 As New PasteFromBufferToDetailData
        address2.taskindex = taskindex
        address2.startingrow = startingrow
        address2.bufferid = GetRedoBufferId()
        address2.UseUndoRedoBuffer = True
        address2.Full = Full
        address2.UniqueHandling = QDAPI.Estimate.UniqueFieldHandling.AllUniqueFields
        address2.mustRepaintDbTree = False
        ' Extra rows exist when DatabaseOfEstimate is set, adding missing references was
        ' requested, and both startingRowInDBase and NrRowsInBase came back positive. In that case
        ' both redo pastes run with the missing list suppressed.
        If estimate.DatabaseOfEstimate AndAlso alsoPasteMissingReferencesToDatabase AndAlso startingRowInDBase > 0 AndAlso NrRowsInBase > 0 Then
            address2.dontShowMissingList = True
        Else
            address2.dontShowMissingList = False
        End If
        CurrentTransaction.RedoActions.Add(GetRedoActionId, address2)
        If estimate.DatabaseOfEstimate AndAlso alsoPasteMissingReferencesToDatabase AndAlso startingRowInDBase > 0 AndAlso NrRowsInBase > 0 Then
            estimate.CopyToBufferFromDetail("YYYYYYYYYYYYYYYYYYYYYYYY", startingRowInDBase, NrRowsInBase, GetRedoBufferId, True)
            Dim address3 As New PasteFromBufferToDetailData
            address3.taskindex = "YYYYYYYYYYYYYYYYYYYYYYYY"
            address3.startingrow = startingRowInDBase
            address3.bufferid = GetRedoBufferId()
            address3.UseUndoRedoBuffer = True
            address3.Full = Full
            address3.UniqueHandling = QDAPI.Estimate.UniqueFieldHandling.AllUniqueFields
            address3.mustRepaintDbTree = True
            address3.dontShowMissingList = True
            CurrentTransaction.RedoActions.Add(GetRedoActionId, address3)
        End If
        ' Read backwards on undo, the extra rows under the all-Y index are deleted first, then the
        ' NrRowsPasted rows at startingrow.
        Dim address As New DeleteRowsFromDetailData
        address.taskindex = taskindex
        address.startingrow = startingrow
        address.numberofrows = NrRowsPasted
        address.mustRepaintDbTree = False
        CurrentTransaction.UndoActions.Add(GetUndoActionId, address)
        If estimate.DatabaseOfEstimate AndAlso alsoPasteMissingReferencesToDatabase AndAlso startingRowInDBase > 0 AndAlso NrRowsInBase > 0 Then
            Dim address4 As New DeleteRowsFromDetailData
            address4.taskindex = "YYYYYYYYYYYYYYYYYYYYYYYY"
            address4.startingrow = startingRowInDBase
            address4.numberofrows = NrRowsInBase
            address4.mustRepaintDbTree = True
            CurrentTransaction.UndoActions.Add(GetUndoActionId, address4)
            ' When the estimate flags its tree for adaptation, the third tree view is repainted if
            ' WhereAmI returns 'D'; otherwise DbaseTree is cleared.
            If estimate.MustAdaptDbaseTree Then
                Dim whatOption As String = frmEstimate.WhereAmI(False, True)
                If whatOption = "D" Then
                    frmEstimate.RepaintTreeView3()
                Else
                    estimate.DbaseTree = Nothing '120206
                End If
            End If
        End If
        Return res
    End Function
    Friend Sub InsertArticles(ByVal ArticlesImageObject As QDAPI.ArticleDatabase.ArticlesImage, ByVal Task As String, ByVal Row As Integer,
                                            ByVal Fields As Dictionary(Of String, Object),
                                    ByVal Supplier As String, ByVal KeepDepth As Boolean, ByVal depth As Integer,
                                        Optional ByRef FieldsFirstRow As Dictionary(Of String, Object) = Nothing)
        'Not Undoable for the moment
        estimate.InsertArticles(ArticlesImageObject, Task, Row, Fields, Supplier, KeepDepth, depth, FieldsFirstRow)
        ' No entries are added to CurrentTransaction here; only the missing kinds/currencies list
        ' for the task is refreshed after the insert.
        Dim missinglist As Dictionary(Of String, List(Of String)) _
                = estimate.CheckKindIDsAndCurrencies(True, Task, CheckKinds.All, Nothing) '180512

        frmEstimate.EstimateCalc.ShowMissingList(missinglist, estimate) ' 180512
    End Sub
    ''' <summary>
    ''' Called after rows StartingRow to EndingRow (inclusive) were inserted by other code, for
    ''' example 4 to 6, which is 3 rows. It synchronizes unique fields, snapshots the rows for redo
    ''' and records an undo delete of the same block. It records without checking Busy.
    ''' </summary>
    Friend Sub GeneralRowsInserted(ByVal TaskIndex As String, ByVal StartingRow As Integer, ByVal EndingRow As Integer)
        ' Unique fields are synchronized before the snapshot, so redo pastes the synchronized
        ' values.
        estimate.SynchronizeUniqueFields(TaskIndex, StartingRow, EndingRow, QDAPI.Estimate.ESynchroMode.SynchroAfterDelete)
        estimate.CopyToBufferFromDetail(TaskIndex, StartingRow, EndingRow - StartingRow + 1, GetRedoBufferId, True)
        Dim address2 As New PasteFromBufferToDetailData
        address2.taskindex = TaskIndex
        address2.startingrow = StartingRow
        address2.bufferid = GetRedoBufferId()
        address2.UseUndoRedoBuffer = True
        address2.Full = True
        address2.UniqueHandling = QDAPI.Estimate.UniqueFieldHandling.AllUniqueFields
        address2.mustRepaintDbTree = False
        CurrentTransaction.RedoActions.Add(GetRedoActionId, address2)

        Dim address As New DeleteRowsFromDetailData
        address.taskindex = TaskIndex
        address.startingrow = StartingRow
        address.numberofrows = EndingRow - StartingRow + 1
        address.mustRepaintDbTree = False
        CurrentTransaction.UndoActions.Add(GetUndoActionId, address)
    End Sub
    Friend Sub UpdateRows(ByVal Task As String, ByVal FromRow As Integer, ByVal ToRow As Integer, ByVal Fields As Dictionary(Of String, Object),
                        Optional ByVal IdentifyOn As Integer = 0, Optional ByVal ExcludeDb() As String = Nothing,
                        Optional ByVal ContinueUpdate As QDAPI.Estimate.ContinueUpdate = Nothing, Optional ByVal ExtraPath As Integer = 0,
                        Optional ByVal ExtraName As String = "") ' 150616
        ' FromRow 0 means the whole task. The range becomes 1 to MAX(LineNumber) of that task, and
        ' a task with no rows returns before anything is recorded or updated.
        If FromRow = 0 Then
            Dim previous As New SQLiteCommand("Select Max(LineNumber) from Minutes Where ProgressStatementItBelongs = " _
                                                     & estimate.ProgressStatement & " AND TaskIndex = @TaskIndex", estimate.EstimateConnection)
            previous.Parameters.AddWithValue("@TaskIndex", Task)
            Dim maxLine As Object = previous.ExecuteScalar
            ' A null MAX, which means no rows, maps to 0.
            Dim TotalRows As Integer = If(maxLine Is Nothing OrElse IsDBNull(maxLine), 0, CInt(maxLine))
            If TotalRows < 1 Then Exit Sub '120310
            FromRow = 1
            ToRow = TotalRows
        End If

        Dim addressA As New UpdateRowsData
        addressA.Task = Task
        addressA.FromRow = FromRow
        addressA.ToRow = ToRow
        addressA.Fields = Fields
        addressA.IdentifyOn = IdentifyOn
        addressA.ExcludeDb = ExcludeDb
        addressA.ExtraPath = ExtraPath
        addressA.ExtraName = ExtraName
        ' Records without checking Busy.
        CurrentTransaction.RedoActions.Add(GetRedoActionId, addressA)

        ' Undo, replayed backwards, pastes the saved rows at FromRow and then deletes the updated
        ' rows they pushed down. Example: FromRow 3 and ToRow 5; the saved rows land on 3-5, the
        ' updated rows shift to 6-8, and the delete starts at ToRow + 1 = 6 for 3 rows.
        Dim address As New DeleteRowsFromDetailData
        address.taskindex = Task
        address.startingrow = ToRow + 1
        address.numberofrows = ToRow - FromRow + 1
        address.mustRepaintDbTree = False
        CurrentTransaction.UndoActions.Add(GetUndoActionId, address)

        ' The snapshot is taken before estimate.UpdateRows runs below, so it holds the values as
        ' they were before the update.
        estimate.CopyToBufferFromDetail(Task, FromRow, ToRow - FromRow + 1, GetUndoBufferId, True)
        Dim address2 As New PasteFromBufferToDetailData
        address2.taskindex = Task
        address2.startingrow = FromRow
        address2.bufferid = GetUndoBufferId()
        address2.UseUndoRedoBuffer = True
        address2.Full = True
        address2.UniqueHandling = QDAPI.Estimate.UniqueFieldHandling.CurrentUniqueFields
        address2.mustRepaintDbTree = False
        CurrentTransaction.UndoActions.Add(GetUndoActionId, address2)

        ' ContinueUpdate is used only for this live call.
        estimate.UpdateRows(Task, FromRow, ToRow, Fields, IdentifyOn, ExcludeDb, ContinueUpdate, ExtraPath, ExtraName, Nothing)
        Dim missinglist As Dictionary(Of String, List(Of String)) _
            = estimate.CheckKindIDsAndCurrencies(True, Task, CheckKinds.All, Nothing) '180512
        frmEstimate.EstimateCalc.ShowMissingList(missinglist, estimate) ' 180512
    End Sub
    ''' <summary>
    ''' Only when Busy: the affected range is the span from the smallest to the largest of LineNrs,
    ''' including unlisted lines in between. That span is snapshotted, and undo pastes it back
    ''' before deleting the shifted block. Example: LineNrs {7, 4, 9} saves rows 4-9 (6 rows) and
    ''' deletes from row 10. The reference is inserted whether or not Busy is set.
    ''' </summary>
    Friend Function InsertReference(ByVal Task As String, ByVal LineNrs As List(Of Integer), ByVal Fields As Dictionary(Of String, Object),
                                    ByVal DbaseInfo As QDVDatabaseInfo, Optional ByRef DbaseInfoLocal As QDVDatabaseInfo = Nothing,
                                     Optional ByRef Reference As String = "") As Boolean
        If Busy Then
            Dim address As New InsertReferenceData
            address.Task = Task
            address.LineNrs = New List(Of Integer)(LineNrs)
            address.Fields = Fields
            address.DbaseInfo = DbaseInfo
            CurrentTransaction.RedoActions.Add(GetRedoActionId, address)

            ' 100000 is the starting bound for the minimum search and 0 for the maximum; each
            ' listed line narrows them.
            Dim startingRow As Integer = 100000
            Dim EndingRow As Integer = 0
            For Each no As Integer In LineNrs
                If no < startingRow Then
                    startingRow = no
                End If
                If no > EndingRow Then
                    EndingRow = no
                End If
            Next
            Dim ad As New DeleteRowsFromDetailData
            ad.taskindex = Task
            ad.startingrow = EndingRow + 1
            ad.numberofrows = EndingRow - startingRow + 1
            ad.mustRepaintDbTree = False
            CurrentTransaction.UndoActions.Add(GetUndoActionId, ad)
            estimate.CopyToBufferFromDetail(Task, startingRow, EndingRow - startingRow + 1, GetUndoBufferId, True)

            Dim address2 As New PasteFromBufferToDetailData
            address2.taskindex = Task
            address2.startingrow = startingRow
            address2.bufferid = GetUndoBufferId()
            address2.UseUndoRedoBuffer = True
            address2.Full = True
            address2.UniqueHandling = QDAPI.Estimate.UniqueFieldHandling.CurrentUniqueFields
            address2.mustRepaintDbTree = False
            CurrentTransaction.UndoActions.Add(GetUndoActionId, address2)
        End If

        ' Assigning to the function name sets the return value, and the missing-list refresh below
        ' still runs afterwards.
        InsertReference = estimate.InsertReference(Task, LineNrs, Fields, DbaseInfo, DbaseInfoLocal, Reference)
        Dim missinglist As Dictionary(Of String, List(Of String)) _
            = estimate.CheckKindIDsAndCurrencies(True, Task, CheckKinds.All, Nothing) '180512
        frmEstimate.EstimateCalc.ShowMissingList(missinglist, estimate) ' 180512

    End Function
    ''' <summary>
    ''' The estimate creates the task first so the new index is known. Undo deletes that returned
    ''' index, while redo repeats the creation from the same TaskIndex argument.
    ''' </summary>
    Public Function CreateNewTask(ByVal TaskIndex As String) As String
        Dim result As String = estimate.CreateNewTask(TaskIndex)
        If Busy Then
            Dim data2Redo As New CreateNewTaskData
            data2Redo.TaskIndex = TaskIndex
            CurrentTransaction.RedoActions.Add(GetRedoActionId, data2Redo)
            Dim dataToUndo As New DeleteTaskData
            dataToUndo.TaskIndex = result
            CurrentTransaction.UndoActions.Add(GetUndoActionId, dataToUndo)
        End If
        Return result
    End Function
    ''' <summary>
    ''' Same scheme as CreateNewTask for a sub-task: undo deletes the returned index, and redo calls
    ''' the form's CreateNewSubTask on the original node.
    ''' </summary>
    Public Function CreateNewSubTask(ByVal TaskIndex As String) As String
        Dim result As String = estimate.CreateNewSubTask(TaskIndex)
        If Busy Then
            Dim data2Redo As New CreateNewSubTaskData
            data2Redo.TaskIndex = TaskIndex
            CurrentTransaction.RedoActions.Add(GetRedoActionId, data2Redo)
            Dim dataToUndo As New DeleteTaskData
            dataToUndo.TaskIndex = result
            CurrentTransaction.UndoActions.Add(GetUndoActionId, dataToUndo)
        End If
        Return result
    End Function
    ''' <summary>
    ''' When Busy, the branch is copied into a fresh BoQ buffer before deletion, and an undo paste
    ''' is recorded at the form's best pasting node. It pastes one level down when that node is the
    ''' deleted node's parent or the deleted node is last in its branch. Redo deletes the task
    ''' again.
    ''' </summary>
    Public Sub DeleteTask(ByVal NodeToBeDeleted As TreeNode)
        ' The first 24 characters of the node Tag are the task index.
        Dim TaskIndex As String = Left(NodeToBeDeleted.Tag, 24)
        If Busy Then
            Dim bufid As Integer = GetBoqBufferId()
            QDAPI.Estimate.CopyToBufferFromBoq(TaskIndex, bufid, True, estimate)
            Dim data2Redo As New DeleteTaskData
            data2Redo.TaskIndex = TaskIndex
            CurrentTransaction.RedoActions.Add(GetRedoActionId, data2Redo)
            Dim dataToUndo As New PasteToBoQData
            dataToUndo.TaskIndex = TaskIndex
            Dim NextLevel As Boolean = False
            Dim bestpasteNode As TreeNode = frmEstimate.GetBestPastingNode(NodeToBeDeleted)
            ' Reference comparison: the best node is the deleted node's own parent.
            If bestpasteNode Is NodeToBeDeleted.Parent Then
                NextLevel = True
            End If
            If IsNothing(bestpasteNode) Then 'In principle, no, if it occurs, there is a bug to solve
            End If
            ' The paste target recorded for undo is the best node's task index, not the deleted
            ' task's own index.
            Dim taskindex2 As String = Left(bestpasteNode.Tag, 24)
            Dim linenr As Integer = CInt(Right(bestpasteNode.Tag, 5)) + 2
            If frmEstimate.LastInBranch(NodeToBeDeleted) Or NextLevel Then
                dataToUndo.NextLevel = True
            Else
                dataToUndo.NextLevel = False
            End If
            dataToUndo.TaskIndex = taskindex2
            dataToUndo.bufferId = bufid
            dataToUndo.UseUndoRedoBuffer = True
            dataToUndo.Full = True
            dataToUndo.MovedTaskOrBranch = ""
            dataToUndo.dontShowMissingList = False
            CurrentTransaction.UndoActions.Add(GetUndoActionId, dataToUndo)
        End If
        ' The second argument is True only when no entries are being recorded.
        estimate.DeleteTask(TaskIndex, Not Busy)
    End Sub
    ''' <summary>
    ''' Applies the relink at once and records without checking Busy. Undo relinks in the opposite
    ''' direction by swapping the two indexes.
    ''' </summary>
    Public Sub ChangeLinks(OldParentTaskIndex As String, NewParentTaskIndex As String)
        estimate.ChangeLinks(OldParentTaskIndex, NewParentTaskIndex)
        Dim data2Redo As New ChangeLinksData
        data2Redo.OldParentTaskindex = OldParentTaskIndex
        data2Redo.NewParentTaskindex = NewParentTaskIndex
        CurrentTransaction.RedoActions.Add(GetRedoActionId, data2Redo)
        Dim dataToUndo As New ChangeLinksData
        dataToUndo.OldParentTaskindex = NewParentTaskIndex
        dataToUndo.NewParentTaskindex = OldParentTaskIndex
        CurrentTransaction.UndoActions.Add(GetUndoActionId, dataToUndo)
    End Sub
    ''' <summary>
    ''' Pastes a branch into the BoQ and shows the missing list unless it is suppressed. When Busy,
    ''' it snapshots the pasted branch, starting at IDofFirstNodePasted (set by the paste), into a
    ''' new BoQ buffer for redo. Undo deletes that branch by its ID, and when rows were also added
    ''' under the all-Y index, those rows are deleted first.
    ''' </summary>
    Friend Function PasteFromBufferToBoq(ByVal taskindex As String, ByVal pasteassubtask As Boolean,
                         ByVal bufferid As Integer, ByVal UseUndoRedoBuffer As Boolean,
                         ByRef IDofFirstNodePasted As String, ByVal full As Boolean,
                         ByVal MovedTaskOrBranch As String, ByVal KeepLinks As Boolean, ByVal dontShowMissingList As Boolean) As String
        Dim res As String
        Dim startingRowInDBase As Integer = 0
        Dim NrRowsInBase As Integer = 0
        res = estimate.PasteFromBufferToBoq(taskindex, pasteassubtask, bufferid, UseUndoRedoBuffer, IDofFirstNodePasted, full,
                                             MovedTaskOrBranch, KeepLinks, estimate.DatabaseOfEstimate, startingRowInDBase, NrRowsInBase)
        Dim missinglist As Dictionary(Of String, List(Of String)) _
            = estimate.CheckKindIDsAndCurrencies(True, taskindex, CheckKinds.All, Nothing) '180512
        If Not dontShowMissingList Then
            frmEstimate.EstimateCalc.ShowMissingList(missinglist, estimate) ' 180512
        End If
        If Busy Then
            Dim bufid As Integer = GetBoqBufferId()
            ' The snapshot is taken after the paste, from the first pasted node, so redo pastes
            ' exactly the branch that was created.
            QDAPI.Estimate.CopyToBufferFromBoq(IDofFirstNodePasted, bufid, True, estimate)
            Dim data2Redo As New PasteToBoQData
            data2Redo.TaskIndex = taskindex
            data2Redo.bufferId = bufid
            data2Redo.UseUndoRedoBuffer = True
            data2Redo.NextLevel = pasteassubtask
            data2Redo.Full = full
            data2Redo.MovedTaskOrBranch = MovedTaskOrBranch
            ' Extra rows under the all-Y index exist only when DatabaseOfEstimate is set and both
            ' returned counters are positive. Both redo pastes then suppress the missing list.
            If estimate.DatabaseOfEstimate AndAlso startingRowInDBase > 0 AndAlso NrRowsInBase > 0 Then
                data2Redo.dontShowMissingList = True
            Else
                data2Redo.dontShowMissingList = False
            End If
            CurrentTransaction.RedoActions.Add(GetRedoActionId, data2Redo)
            If estimate.DatabaseOfEstimate AndAlso startingRowInDBase > 0 AndAlso NrRowsInBase > 0 Then
                estimate.CopyToBufferFromDetail("YYYYYYYYYYYYYYYYYYYYYYYY", startingRowInDBase, NrRowsInBase, GetRedoBufferId, True)
                Dim address3 As New PasteFromBufferToDetailData
                address3.taskindex = "YYYYYYYYYYYYYYYYYYYYYYYY"
                address3.startingrow = startingRowInDBase
                address3.bufferid = GetRedoBufferId()
                address3.UseUndoRedoBuffer = True
                address3.Full = full
                address3.UniqueHandling = QDAPI.Estimate.UniqueFieldHandling.AllUniqueFields
                address3.mustRepaintDbTree = True
                address3.dontShowMissingList = True
                CurrentTransaction.RedoActions.Add(GetRedoActionId, address3)
            End If
            Dim dataToUndo As New DeleteTaskData
            ' Undo deletes the newly pasted branch by the ID the paste returned, not by the target
            ' taskindex.
            dataToUndo.TaskIndex = IDofFirstNodePasted
            CurrentTransaction.UndoActions.Add(GetUndoActionId, dataToUndo)
            If estimate.DatabaseOfEstimate AndAlso startingRowInDBase > 0 AndAlso NrRowsInBase > 0 Then
                Dim address2 As New DeleteRowsFromDetailData
                address2.taskindex = "YYYYYYYYYYYYYYYYYYYYYYYY"
                address2.startingrow = startingRowInDBase
                address2.numberofrows = NrRowsInBase
                address2.mustRepaintDbTree = True
                CurrentTransaction.UndoActions.Add(GetUndoActionId, address2)
                If estimate.MustAdaptDbaseTree Then
                    Dim whatOption As String = frmEstimate.WhereAmI(False, True)
                    If whatOption = "D" Then
                        frmEstimate.RepaintTreeView3()
                    Else
                        estimate.DbaseTree = Nothing '120206
                    End If
                End If
            End If
        End If
        Return res
    End Function
    ''' <summary>
    ''' Snapshots the affected BOQ rows before calling PerformEditFreeField. Redo (the edit
    ''' arguments) and undo (the snapshot) are recorded only when the edit reports success and Busy
    ''' is set. Returns the estimate's success flag.
    ''' </summary>
    Friend Function EditFreeField(ByVal Value As String, ByVal ColumnID As String, ByVal StartingTaskIndex As String,
                        ByVal ChildMode As QDAPI.Estimate.ChildOptions, ByVal AdaptParentTasks As Boolean) As Boolean
        Dim significantpart = QDAPI.Common.SignificantPart(StartingTaskIndex)
        Dim indexTocheck As String = significantpart
        Dim ssHexIndexes As String = ""
        Dim hexIndexes As New List(Of String)
        ' Collects every ancestor index by dropping three characters per level and padding the
        ' result to 24 characters with '0'. Example: significant part '001002003' gives ancestors
        ' '001002' and '001', bound as @HexIndex0 and @HexIndex1. A three-character index yields
        ' none, and the IN clause is then omitted.
        While indexTocheck.Length >= 6
            indexTocheck = indexTocheck.Substring(0, indexTocheck.Length - 3)
            Dim strHexIndex As String = "@HexIndex" & hexIndexes.Count
            hexIndexes.Add(indexTocheck.PadRight(24, "0"))
            ssHexIndexes = ssHexIndexes & strHexIndex & ","
        End While
        ssHexIndexes = ssHexIndexes.TrimEnd(",")
        ' The query covers the task and its descendants through the prefix LIKE, plus its
        ' ancestors, because the edit can also adapt parent tasks.
        Dim clauseForHexIndexes As String = If(ssHexIndexes <> "", " OR BOQHexIndex IN(" & ssHexIndexes & ") ", "")
        Dim freevalues As New DataTable
        ' KeyInGantt lives in BOQ columns themselves. Any other ColumnID is read from
        ' DataBoQFreeCols through a left join, so BOQ rows without a stored value still appear,
        ' with null values.
        If ColumnID = "KeyInGantt" Then
            Dim cmdFreevalues As New SQLiteCommand("Select RowID, BoQKeyInGantt, BoQGanttMode, BOQIsAMinute, BoQHexIndex From BOQ Where ProgressStatementItBelongs = " _
                                                & estimate.ProgressStatement & " AND (BOQHexIndex Like @SignificantPart" _
                                                & clauseForHexIndexes & ")", estimate.EstimateConnection)
            cmdFreevalues.Parameters.AddWithValue("@SignificantPart", significantpart & "%")
            For hexPos As Integer = 0 To hexIndexes.Count - 1
                cmdFreevalues.Parameters.AddWithValue("@HexIndex" & hexPos, hexIndexes(hexPos))
            Next
            Dim da As New SQLiteDataAdapter(cmdFreevalues)
            da.Fill(freevalues)
        Else
            Dim cmdFreevalues As New SQLiteCommand("Select b.RowID, NumericValues, TextValue, BOQHexIndex, BOQIsAMinute" _
                                                & " From BOQ b Left Join DataBoQFreeCols d ON b.RowID = d.IDInBoQ AND ColumnID = @ColumnID" _
                                                & " Where ProgressStatementItBelongs = " _
                                                & estimate.ProgressStatement & " AND (BOQHexIndex Like @SignificantPart" _
                                                & clauseForHexIndexes & ")", estimate.EstimateConnection)
            cmdFreevalues.Parameters.AddWithValue("@ColumnID", ColumnID)
            cmdFreevalues.Parameters.AddWithValue("@SignificantPart", significantpart & "%")
            For hexPos As Integer = 0 To hexIndexes.Count - 1
                cmdFreevalues.Parameters.AddWithValue("@HexIndex" & hexPos, hexIndexes(hexPos))
            Next
            Dim da As New SQLiteDataAdapter(cmdFreevalues)
            da.Fill(freevalues)
        End If

        ' On failure nothing is recorded and False is returned, even though the snapshot was
        ' already read.
        If estimate.PerformEditFreeField(Value, ColumnID, StartingTaskIndex, ChildMode, AdaptParentTasks) = False Then
            Return False
        Else
            If Busy Then
                Dim address As New EditFreeFieldData
                address.StartingTaskindex = StartingTaskIndex
                address.Value = Value
                address.ColumnID = ColumnID
                address.ChildMode = ChildMode
                address.AdaptParentTasks = AdaptParentTasks
                CurrentTransaction.RedoActions.Add(GetRedoActionId, address)
                Dim previous As New RestoreOldFreeFieldData
                previous.StartingTaskindex = StartingTaskIndex
                previous.ColumnID = ColumnID
                previous.Values = freevalues
                CurrentTransaction.UndoActions.Add(GetUndoActionId, previous)
            End If
            Return True
        End If
    End Function
    ''' <summary>
    ''' Takes the same task, descendant and ancestor snapshot as EditFreeField, but of
    ''' BOQTheTaskOwner. The owner edit always runs, and entries are recorded only when Busy.
    ''' </summary>
    Friend Sub EditOwner(Owner As String, StartingTaskIndex As String, ChildMode As QDAPI.Estimate.ChildOptions)
        Dim significantpart = QDAPI.Common.SignificantPart(StartingTaskIndex)
        Dim indexTocheck As String = significantpart
        Dim ssHexIndexes As String = ""
        Dim hexIndexes As New List(Of String)
        While indexTocheck.Length >= 6
            indexTocheck = indexTocheck.Substring(0, indexTocheck.Length - 3)
            Dim strHexIndex As String = "@HexIndex" & hexIndexes.Count
            hexIndexes.Add(indexTocheck.PadRight(24, "0"))
            ssHexIndexes = ssHexIndexes & strHexIndex & ","
        End While
        ssHexIndexes = ssHexIndexes.TrimEnd(",")
        Dim clauseForHexIndexes As String = If(ssHexIndexes <> "", " OR BOQHexIndex IN(" & ssHexIndexes & ") ", "")

        Dim cmd = New SQLiteCommand("Select RowID, BOQTheTaskOwner, BOQHexIndex, BOQIsAMinute" _
                                                & " From BOQ Where ProgressStatementItBelongs = " _
                                                & estimate.ProgressStatement & " AND (BOQHexIndex Like @SignificantPart" _
                                                & clauseForHexIndexes & ")", estimate.EstimateConnection)
        cmd.Parameters.AddWithValue("@SignificantPart", significantpart & "%")
        For hexPos As Integer = 0 To hexIndexes.Count - 1
            cmd.Parameters.AddWithValue("@HexIndex" & hexPos, hexIndexes(hexPos))
        Next
        Dim da As New SQLiteDataAdapter(cmd)
        Dim oldOwners As New DataTable
        da.Fill(oldOwners)
        estimate.PerformEditOwner(Owner, StartingTaskIndex, ChildMode)
        If Busy Then
            Dim address As New EditOwnerData
            address.StartingTaskindex = StartingTaskIndex
            address.Owner = Owner
            address.ChildMode = ChildMode
            CurrentTransaction.RedoActions.Add(GetRedoActionId, address)
            Dim previous As New RestoreOldOwnersData
            previous.StartingTaskindex = StartingTaskIndex
            previous.Owners = oldOwners
            CurrentTransaction.UndoActions.Add(GetUndoActionId, previous)
        End If

    End Sub
    ''' <summary>
    ''' Renumbers first. Then, when Busy, it records the renumber arguments for redo and, for undo,
    ''' a label array read from column 0 of the first worksheet of the BoQ view.
    ''' </summary>
    Friend Sub RenumberBoq(ByVal NumberingRulesArray As NumberingRules, Optional ByVal StartingText As String = "",
                           Optional ByVal StartingTaskIndex As String = "", Optional ByVal startingrow As Integer = 0)
        estimate.RenumberBoq(NumberingRulesArray, StartingText, StartingTaskIndex)
        If Busy Then
            Dim address As New RenumberBoqData
            address.NumberingRulesArray = NumberingRulesArray
            address.StartingText = StartingText
            address.StartingTaskindex = StartingTaskIndex
            CurrentTransaction.RedoActions.Add(GetRedoActionId, address)
            Dim previous As New RestoreOldNumbersData
            previous.StartingTaskindex = StartingTaskIndex
            Dim mywsboq As IValues = frmEstimate.wbViewBoQ.ActiveWorkbook.Worksheets(0)
            Dim NbreofRows As Integer = 0
            Dim rowStartsAt As Integer = 0
            ' A startingrow below 2 means the whole BoQ: all records, read from sheet row 2.
            ' Otherwise only records under StartingTaskIndex with BoQPosOnScreen > 0 are read,
            ' from startingrow down. Example: startingrow 10 with 4 such records reads rows 10-13
            ' into ArrayWithLabels(0 to 3).
            If startingrow < 2 Then
                NbreofRows = estimate.GetRecordCountInBoQ()
                rowStartsAt = 2
            Else
                NbreofRows = clBoq.CountRecordsInBOQ("WHERE `BOQHexIndex` LIKE '" & QDAPI.Common.SignificantPart(StartingTaskIndex) & "%' AND BoQPosOnScreen > 0")
                rowStartsAt = startingrow
            End If
            ' A count of 0 gives an empty array, and the loop below does not run.
            Dim ArrayWithLabels(NbreofRows - 1) As String
            Dim i As Integer = 0
            Dim strbuilder As New StringBuilder()
            For i = rowStartsAt To rowStartsAt + NbreofRows - 1
                ' The builder is reused; setting Length to 0 clears it before each cell's text is
                ' appended.
                strbuilder.Length = 0
                mywsboq(i, 0).GetText(strbuilder)
                ' Leading spaces are dropped from each label before it is stored.
                ArrayWithLabels(i - rowStartsAt) = strbuilder.ToString().TrimStart()
            Next
            previous.ArrayWithLabels = ArrayWithLabels
            CurrentTransaction.UndoActions.Add(GetUndoActionId, previous)
        End If
    End Sub
    ''' <summary>
    ''' Records entries only and inserts nothing itself. Redo calls InsertWordDocumentToRow with the
    ''' bytes; undo calls it for the same task, selection and row with no image.
    ''' </summary>
    Friend Sub InsertDocumentInBoq(ByVal TaskIndex As String, ByVal ImageFileName() As Byte, ByVal SelectionBefore As IRange, ByVal TheRow As Integer)
        If Busy Then '170814
            'Both have an undo and a redo macro
            Dim dataToRedo As New InsertDocumentInBOQBuilder
            dataToRedo.selection = SelectionBefore
            dataToRedo.taskindex = TaskIndex
            dataToRedo.DocumentImage = ImageFileName
            dataToRedo.Row = TheRow
            CurrentTransaction.RedoActions.Add(GetRedoActionId, dataToRedo)
            Dim previous As New InsertDocumentInBOQBuilder
            previous.selection = SelectionBefore
            previous.taskindex = TaskIndex
            previous.DocumentImage = Nothing
            previous.Row = TheRow
            CurrentTransaction.UndoActions.Add(GetUndoActionId, previous)
        End If
    End Sub
    ''' <summary>
    ''' Records entries only. Redo inserts a row at SelectionBefore, and undo deletes using
    ''' SelectionBefore and SelectionAfter.
    ''' </summary>
    Friend Sub InsertRowInBoq(ByVal SelectionBefore As IRange, ByVal SelectionAfter As IRange)
        If Busy Then
            'Both have an undo and a redo macro
            Dim dataToRedo As New InsertRowInBoqData
            dataToRedo.selection = SelectionBefore
            CurrentTransaction.RedoActions.Add(GetRedoActionId, dataToRedo)
            Dim previous As New DeleteRowInBoqData
            previous.selectionBefore = SelectionBefore
            previous.selectionAfter = SelectionAfter
            CurrentTransaction.UndoActions.Add(GetUndoActionId, previous)
        End If
    End Sub
    ''' <summary>
    ''' Records entries only. When a task index is given, just the task's DataMemo is read, because
    ''' the mask returns nothing else, so undo can write it back before reinserting the row. With an
    ''' empty index the TaskInfo stays blank and undo skips the write.
    ''' </summary>
    Friend Sub DeleteRowInBoq(ByVal Selection As IRange, ByVal taskindex As String)
        If Busy Then
            'Both have an undo and a redo macro
            Dim taskinfo As New TaskInfo
            Dim taskmask As New TaskMask
            If taskindex <> "" Then ' 160112
                taskmask.ReturnNone()
                taskmask.DataMemo = True
                taskinfo.TaskMaskObject = taskmask
                taskinfo.UseTaskMask = True
                estimate.GetTaskInfo(taskindex, taskinfo)
            End If
            Dim dataToRedo As New DeleteRowInBoqData
            dataToRedo.selectionBefore = Selection
            dataToRedo.selectionAfter = Selection
            CurrentTransaction.RedoActions.Add(GetRedoActionId, dataToRedo)
            Dim previous As New InsertRowInBoqData
            previous.selection = Selection
            previous.taskindex = taskindex
            previous.taskinfo = taskinfo
            CurrentTransaction.UndoActions.Add(GetUndoActionId, previous)
        End If
    End Sub
    ''' <summary>
    ''' Records the new size and the form's current size without checking Busy, then applies the new
    ''' size to the form and the estimate and refreshes the display reference.
    ''' </summary>
    Public Sub SetFreeAreaSize(ByVal NewSize As Integer)
        Dim address As New SetFreeAreaSizeData
        address.Size = NewSize
        CurrentTransaction.RedoActions.Add(GetRedoActionId, address)
        Dim address2 As New SetFreeAreaSizeData
        address2.Size = frmEstimate.FreeAreaSize
        CurrentTransaction.UndoActions.Add(GetUndoActionId, address2)
        frmEstimate.FreeAreaSize = NewSize
        estimate.SetInformation("FreeAreaSize", NewSize)
        clBoq.AdaptDisplayReference()
    End Sub
    ''' <summary>
    ''' Records entries only and changes no color itself. Replay applies the stored color to Range
    ''' through clBoq.BackgroundColor.
    ''' </summary>
    Public Sub SetBackGroundColorWBS(ByVal Range As IRange, ByVal OldColor As System.Drawing.Color, ByVal NewColor As System.Drawing.Color)
        Dim address As New SetBackGroundColorWBSData
        address.Range = Range
        address.Color = NewColor
        CurrentTransaction.RedoActions.Add(GetRedoActionId, address)
        Dim address2 As New SetBackGroundColorWBSData
        address2.Range = Range
        address2.Color = OldColor
        CurrentTransaction.UndoActions.Add(GetUndoActionId, address2)
    End Sub
    ''' <summary>
    ''' Saves the current CoefficientMT of every matching DataMinutesMT row into a new SQLite temp
    ''' table, then applies the negotiation. Redo repeats the call; undo resets the coefficient to 1
    ''' and then copies each saved coefficient back by RowID. Records without checking Busy.
    ''' </summary>
    Public Sub AdaptNegotiation(ByVal SetOfField As String, ByVal ByColumnID As String, ByVal ColumnIDValue As String, ByVal Negotiation As Double)
        ' A GUID with its hyphens removed makes the table name unique and keeps it a plain
        ' identifier.
        Dim tableName As String = "Negotiation" & Guid.NewGuid.ToString.Replace("-", "")

        ' ByColumnID is inserted as a column name because SQL parameters can only carry values,
        ' not identifiers. The progress statement is formatted with no decimals.
        Dim cmd As New SQLiteCommand("Create Temp Table " & tableName & " AS SELECT d.RowID as RowID, CoefficientMT FROM Minutes m INNER JOIN DataMinutesMT d ON m.RowID = d.IDInMinutes " _
                                     & "WHERE ProgressStatementItBelongs = " & Format(estimate.ProgressStatement, "0") & " AND SetOfFields = @SetOfField AND " _
                                   & ByColumnID & " = @ColumnIDValue", estimate.EstimateConnection)
        cmd.Parameters.AddWithValue("@SetOfField", SetOfField)
        cmd.Parameters.AddWithValue("@ColumnIDValue", ColumnIDValue)
        ' The snapshot must be created before estimate.AdaptNegotiation changes the coefficients.
        cmd.ExecuteNonQuery()
        estimate.AdaptNegotiation(SetOfField, ByColumnID, ColumnIDValue, Negotiation)
        Dim address As New AdaptNegotiationData
        address.SetOfField = SetOfField
        address.ByColumnID = ByColumnID
        address.ColumnIDValue = ColumnIDValue
        address.Negotiation = Negotiation
        CurrentTransaction.RedoActions.Add(GetRedoActionId, address)
        Dim address2 As New AdaptNegotiationUndoData
        address2.SetOfField = SetOfField
        address2.ByColumnID = ByColumnID
        address2.ColumnIDValue = ColumnIDValue
        address2.Table = tableName
        CurrentTransaction.UndoActions.Add(GetUndoActionId, address2)
        NegotiationCnt += 1
    End Sub
    ''' <summary>
    ''' Same scheme as AdaptNegotiation, for CoefficientWF in DataMinutesWF: snapshot into a temp
    ''' table, apply, then record redo and undo without checking Busy.
    ''' </summary>
    Public Sub AdaptEfficiency(ByVal SetOfField As String, ByVal ByColumnID As String, ByVal ColumnIDValue As String, ByVal Efficiency As Double)
        ' The name uses the counter, which is incremented at the end, so each call creates a new
        ' table.
        Dim tableName As String = "Efficiency" & EfficiencyCnt

        Dim cmd As New SQLiteCommand("Create Temp Table " & tableName & " AS SELECT d.RowID as RowID, CoefficientWF FROM Minutes m INNER JOIN DataMinutesWF d ON m.RowID = d.IDInMinutes " _
                                     & "WHERE ProgressStatementItBelongs = " & Format(estimate.ProgressStatement, "0") & " AND SetOfFields = @SetOfField AND " _
                                   & ByColumnID & " = @ColumnIDValue", estimate.EstimateConnection)
        cmd.Parameters.AddWithValue("@SetOfField", SetOfField)
        cmd.Parameters.AddWithValue("@ColumnIDValue", ColumnIDValue)
        cmd.ExecuteNonQuery()

        estimate.AdaptEfficiency(SetOfField, ByColumnID, ColumnIDValue, Efficiency)
        Dim address As New AdaptEfficiencyData
        address.SetOfField = SetOfField
        address.ByColumnID = ByColumnID
        address.ColumnIDValue = ColumnIDValue
        address.Efficiency = Efficiency
        CurrentTransaction.RedoActions.Add(GetRedoActionId, address)
        Dim address2 As New AdaptEfficiencyUndoData
        address2.SetOfField = SetOfField
        address2.ByColumnID = ByColumnID
        address2.ColumnIDValue = ColumnIDValue
        address2.Table = tableName
        CurrentTransaction.UndoActions.Add(GetUndoActionId, address2)
        EfficiencyCnt += 1
    End Sub

    ''' <summary>
    ''' Only when Busy and not in a GlobalUndoRedo transaction: snapshots rows StartingRow to
    ''' EndingRow inclusive, for example rows 2-5, which is 4 rows. It records redo (repeat the
    ''' call) and undo (paste the snapshot at StartingRow with InitialUniqueFields). The estimate
    ''' call runs either way.
    ''' </summary>
    Public Sub SetStatusOfGroup(ByVal TaskIndex As String, ByVal StartingRow As Integer, ByVal EndingRow As Integer, ByVal Reset As Boolean)
        If Busy AndAlso Not CurrentTransaction.GlobalUndoRedo Then
            Dim address As New SetStatusOfGroupData
            address.TaskIndex = TaskIndex
            address.StartingRow = StartingRow
            address.EndingRow = EndingRow
            address.Reset = Reset
            CurrentTransaction.RedoActions.Add(GetRedoActionId(), address)
            estimate.CopyToBufferFromDetail(TaskIndex, StartingRow, EndingRow - StartingRow + 1, GetUndoBufferId, True)
            Dim address2 As New PasteFromBufferToDetailData
            address2.taskindex = TaskIndex
            address2.startingrow = StartingRow
            address2.bufferid = GetUndoBufferId()
            address2.UseUndoRedoBuffer = True
            address2.Full = True
            address2.UniqueHandling = QDAPI.Estimate.UniqueFieldHandling.InitialUniqueFields
            address2.mustRepaintDbTree = False
            CurrentTransaction.UndoActions.Add(GetUndoActionId, address2)
        End If
        estimate.SetStatusOfGroup(TaskIndex, StartingRow, EndingRow, Reset)
    End Sub
    ''' <summary>
    ''' Same recording scheme as SetStatusOfGroup, with HeaderDepth and SetQuantitiesPerUnits stored
    ''' for redo.
    ''' </summary>
    Public Sub SetStatusOfSet(ByVal TaskIndex As String, ByVal StartingRow As Integer, ByVal EndingRow As Integer, ByVal HeaderDepth As Integer, Optional ByVal SetQuantitiesPerUnits As Boolean = False)
        If Busy AndAlso Not CurrentTransaction.GlobalUndoRedo Then
            Dim address As New SetStatusOfSetData
            address.TaskIndex = TaskIndex
            address.StartingRow = StartingRow
            address.EndingRow = EndingRow
            address.HeaderDepth = HeaderDepth
            address.SetQuantitiesPerUnits = SetQuantitiesPerUnits
            CurrentTransaction.RedoActions.Add(GetRedoActionId(), address)
            estimate.CopyToBufferFromDetail(TaskIndex, StartingRow, EndingRow - StartingRow + 1, GetUndoBufferId, True)
            Dim address2 As New PasteFromBufferToDetailData
            address2.taskindex = TaskIndex
            address2.startingrow = StartingRow
            address2.bufferid = GetUndoBufferId()
            address2.UseUndoRedoBuffer = True
            address2.Full = True
            address2.UniqueHandling = QDAPI.Estimate.UniqueFieldHandling.InitialUniqueFields
            address2.mustRepaintDbTree = False
            CurrentTransaction.UndoActions.Add(GetUndoActionId, address2)
        End If
        estimate.SetStatusOfSet(TaskIndex, StartingRow, EndingRow, HeaderDepth, SetQuantitiesPerUnits)
    End Sub

    ''' <summary>
    ''' Moves the rows and records entries only when the estimate reports success. Undo deletes
    ''' nrRowsInSource + 1 rows under the all-Y index from firstAvailableLineInBase (3 source rows
    ''' give 4 deleted rows) and repaints the tree. Redo replays the move to the same starting line.
    ''' </summary>
    Public Function MoveToDatabaseOfEstimate(ByVal TaskIndex As String, ByVal firstAvailableLineInBase As Integer, ByVal articleName As String, ByVal firstRowInSource As Integer,
                                       ByVal nrRowsInSource As Integer, ByVal moveEntireMinute As Boolean, ByVal lastRowToFlagWrong As Integer) As Boolean
        Dim res As Boolean
        res = frmEstimate.MatchingEstimate.MoveRowsFromMinuteToDatabaseOfEstimate(TaskIndex, articleName, firstAvailableLineInBase, moveEntireMinute, firstRowInSource, nrRowsInSource, lastRowToFlagWrong)
        If res Then
            Dim ad As New DeleteRowsFromDetailData
            ad.taskindex = "YYYYYYYYYYYYYYYYYYYYYYYY"
            ad.startingrow = firstAvailableLineInBase
            ad.numberofrows = nrRowsInSource + 1
            ad.mustRepaintDbTree = True
            CurrentTransaction.UndoActions.Add(GetUndoActionId, ad)
            Dim ad2 As New MoveToDBOfEstimate
            ad2.sourceTaskIndex = TaskIndex
            ad2.moveEntireMinute = moveEntireMinute
            ad2.firstRowInSource = firstRowInSource
            ad2.nrRowsInSource = nrRowsInSource
            ad2.startingRowInDB = firstAvailableLineInBase
            ad2.articleName = articleName
            ad2.lastRowToFlagWrong = lastRowToFlagWrong
            CurrentTransaction.RedoActions.Add(GetRedoActionId, ad2)
            ' The third tree view is repainted only when the estimate asks for it.
            If estimate.MustAdaptDbaseTree Then
                frmEstimate.RepaintTreeView3()
            End If
        End If
        Return res
    End Function
    ''' <summary>
    ''' Fills the target column and, on success, shows a confirmation and records only the redo
    ''' entry. The undo entry of the same type is added by WriteInfoForCopyToColumn. Returns the
    ''' fill result.
    ''' </summary>
    Public Function CopyFromColumnToColumn(ByVal targetField As WbsField, ByVal positionOfTargetcolInExtended As Integer, _
                                           ByVal targetText As String, ByVal targetDoesntSupportTexts As Boolean, _
                                 ByVal valuesInTargetColumn As Dictionary(Of String, ImageOfDataBOQFreeCols), _
                                 ByVal valuesInSourceColumn As Dictionary(Of String, ImageOfDataBOQFreeCols), _
                                 ByVal doNotHandleTheseHexIndexes As List(Of String), _
                                 ByVal listOfIndexHavingTextValueInQuantityColumn As List(Of String)) As Boolean
        Dim res As Boolean = frmEstimate.clBoq.FillColumnWithValues(targetField, positionOfTargetcolInExtended, targetText, targetDoesntSupportTexts, valuesInTargetColumn,
                valuesInSourceColumn, doNotHandleTheseHexIndexes, listOfIndexHavingTextValueInQuantityColumn)
        ' The message uses targetText as its placeholder and appears only when the fill succeeded.
        If res Then MsgBox(String.Format(My.Resources.Resources.ColumnHasBeenCopied, targetText), MsgBoxStyle.Information, My.Resources.Resources.ImportSucceded)
        If res Then
            Dim info As New InfoForCopyColum
            info.targetField = targetField
            info.positionOfTargetcolInExtended = positionOfTargetcolInExtended
            info.targetText = targetText
            info.targetDoesntSupportTexts = targetDoesntSupportTexts
            info.valuesInTargetColumn = valuesInTargetColumn
            info.valuesInSourceColumn = valuesInSourceColumn
            info.doNotHandleTheseHexIndexes = doNotHandleTheseHexIndexes
            info.listOfIndexHavingTextValueInQuantityColumn = listOfIndexHavingTextValueInQuantityColumn
            CurrentTransaction.RedoActions.Add(GetRedoActionId, info)
        End If
        Return res
    End Function

    ''' <summary>
    ''' Same recording scheme as SetStatusOfGroup; Increase is stored so redo changes the depth in
    ''' the same direction.
    ''' </summary>
    Public Sub ChangeSetDepth(ByVal TaskIndex As String, ByVal StartingRow As Integer, ByVal EndingRow As Integer, ByVal Increase As Boolean)
        If Busy AndAlso Not CurrentTransaction.GlobalUndoRedo Then
            Dim address As New ChangeSetDepthData
            address.TaskIndex = TaskIndex
            address.StartingRow = StartingRow
            address.EndingRow = EndingRow
            address.Increase = Increase
            CurrentTransaction.RedoActions.Add(GetRedoActionId(), address)
            estimate.CopyToBufferFromDetail(TaskIndex, StartingRow, EndingRow - StartingRow + 1, GetUndoBufferId, True)
            Dim address2 As New PasteFromBufferToDetailData
            address2.taskindex = TaskIndex
            address2.startingrow = StartingRow
            address2.bufferid = GetUndoBufferId()
            address2.UseUndoRedoBuffer = True
            address2.Full = True
            address2.UniqueHandling = QDAPI.Estimate.UniqueFieldHandling.InitialUniqueFields
            address2.mustRepaintDbTree = False
            CurrentTransaction.UndoActions.Add(GetUndoActionId, address2)
        End If
        estimate.ChangeSetDepth(TaskIndex, StartingRow, EndingRow, Increase)
    End Sub
    ''' <summary>
    ''' When Busy, the undo entry keeps the cell's displayed Text from before the change and the
    ''' redo entry the new text. The value is set whether or not Busy is set.
    ''' </summary>
    Friend Sub UnitOfTheList(ByVal selection As IRange, ByVal text As String)
        If Busy Then
            Dim dataToRedo As New UnitOfTheListData
            dataToRedo.selection = selection
            dataToRedo.text = text
            CurrentTransaction.RedoActions.Add(GetRedoActionId, dataToRedo)
            Dim previous As New UnitOfTheListData
            previous.selection = selection
            ' Captured before the assignment below overwrites the cell.
            previous.text = selection.Text
            CurrentTransaction.UndoActions.Add(GetUndoActionId, previous)
        End If
        selection.Value = text
    End Sub
    ''' <summary>
    ''' Same scheme as UnitOfTheList. Replay adapts the time per unit through clOverhead instead of
    ''' the basic units.
    ''' </summary>
    Friend Sub TimeUnit(ByVal selection As IRange, ByVal text As String)
        If Busy Then
            Dim dataToRedo As New TimeUnitData
            dataToRedo.selection = selection
            dataToRedo.text = text
            CurrentTransaction.RedoActions.Add(GetRedoActionId, dataToRedo)
            Dim previous As New TimeUnitData
            previous.selection = selection
            previous.text = selection.Text
            CurrentTransaction.UndoActions.Add(GetUndoActionId, previous)
        End If
        selection.Value = text
    End Sub
    ''' <summary>
    ''' Uses Formula rather than Text, so undo restores the formula and not its computed result.
    ''' </summary>
    Friend Sub ExcelEditFactor(ByVal selection As IRange, ByVal text As String)
        If Busy Then
            Dim dataToRedo As New ExcelEditFactorData
            dataToRedo.selection = selection
            dataToRedo.text = text
            CurrentTransaction.RedoActions.Add(GetRedoActionId, dataToRedo)
            Dim previous As New ExcelEditFactorData
            previous.selection = selection
            previous.text = selection.Formula
            CurrentTransaction.UndoActions.Add(GetUndoActionId, previous)
        End If
        selection.Formula = text
    End Sub
    ''' <summary>
    ''' Records entries only. Redo moves OriginalRange left, and undo moves NewRange, where the
    ''' columns ended up, back to the right.
    ''' </summary>
    Public Sub ColumnsLeft(ByVal OriginalRange As IRange, ByVal NewRange As IRange)
        If Busy Then
            Dim dataToRedo As New ColumnsMoveData
            dataToRedo.Range = OriginalRange
            dataToRedo.Left = True
            CurrentTransaction.RedoActions.Add(GetRedoActionId, dataToRedo)
            Dim previous As New ColumnsMoveData
            previous.Range = NewRange
            previous.Left = False
            CurrentTransaction.UndoActions.Add(GetUndoActionId, previous)
        End If
    End Sub
    ''' <summary>
    ''' Mirror of ColumnsLeft: redo moves OriginalRange right, and undo moves NewRange left.
    ''' </summary>
    Public Sub ColumnsRight(ByVal OriginalRange As IRange, ByVal NewRange As IRange)
        If Busy Then
            Dim dataToRedo As New ColumnsMoveData
            dataToRedo.Range = OriginalRange
            dataToRedo.Left = False
            CurrentTransaction.RedoActions.Add(GetRedoActionId, dataToRedo)
            Dim previous As New ColumnsMoveData
            previous.Range = NewRange
            previous.Left = True
            CurrentTransaction.UndoActions.Add(GetUndoActionId, previous)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Replays one stored entry by testing its type in turn and calling the matching estimate,
    ''' clBoq or form method. Returns True when the type was handled and False for any other object.
    ''' </summary>
    Protected Overrides Function PerformAction(ByVal obj As Object) As Boolean

        If (TypeOf obj Is clUndo.WriteRowInfoData) Then
            Dim infoToRewrite As WriteRowInfoData = obj
            ' MustRepaint is passed as False, and ForUpdate and AdaptUniqueFields come from the
            ' entry.
            estimate.WriteRowInfo(infoToRewrite.fields, infoToRewrite.taskindex, infoToRewrite.row, infoToRewrite.immediateupdate, True, True, False, infoToRewrite.ForUpdate,
                              False, infoToRewrite.AdaptUniqueFields) '060616 '180616
            Return True
        ElseIf TypeOf obj Is clUndo.WriteRowInfoDataMultiple Then
            Dim infoToRewrite As WriteRowInfoDataMultiple = obj
            ' A single call writes the stored fields to every TaskReference in the list.
            estimate.WriteRowInfoMultiple(infoToRewrite.fields, infoToRewrite.TaskList, infoToRewrite.immediateupdate, False, infoToRewrite.AdaptUniqueFields) ' 180616
            Return True
        ElseIf (TypeOf obj Is clUndo.PasteFromBufferToDetailData) Then
            With DirectCast(obj, PasteFromBufferToDetailData)
                Dim startingRowInDBase As Integer = 0
                Dim NrRowsInBase As Integer = 0
                Dim NrRowsPasted As Integer = 0
                ' Replay passes False for adding missing references, so rows under the all-Y index
                ' are restored only by their own separate entry.
                estimate.PasteFromBufferToDetail(.taskindex, .startingrow, .bufferid, .UseUndoRedoBuffer, .Full,
                                                 UniqueFieldHandling.CurrentUniqueFields, NrRowsPasted, True, True, False, startingRowInDBase, NrRowsInBase)
                ' The tree is repainted only when one is currently loaded.
                If .mustRepaintDbTree Then
                    If Not estimate.DbaseTree Is Nothing Then
                        frmEstimate.RepaintTreeView3()
                    End If
                End If
                Dim missinglist As Dictionary(Of String, List(Of String)) _
                                = estimate.CheckKindIDsAndCurrencies(True, DirectCast(obj, PasteFromBufferToDetailData).taskindex, CheckKinds.All, Nothing) '180512
                ' The missing list is shown unless the entry suppressed it.
                If obj.dontShowMissingList = False Then
                    frmEstimate.EstimateCalc.ShowMissingList(missinglist, estimate)
                End If
                Return True
            End With
        ElseIf (TypeOf obj Is clUndo.InfoForCopyColum) Then
            With DirectCast(obj, InfoForCopyColum)
                ' Argument order matches the live call, so crosswise storage from
                ' WriteInfoForCopyToColumn decides which values end up in the column.
                frmEstimate.clBoq.FillColumnWithValues(.targetField, .positionOfTargetcolInExtended, .targetText, .targetDoesntSupportTexts,
                                                       .valuesInTargetColumn, .valuesInSourceColumn,
                            .doNotHandleTheseHexIndexes, .listOfIndexHavingTextValueInQuantityColumn)

                Return True
            End With
        ElseIf (TypeOf obj Is clUndo.DeleteRowsFromDetailData) Then
            With DirectCast(obj, DeleteRowsFromDetailData)
                ' Replayed deletes always recalculate.
                estimate.DeleteRowsFromDetail(.taskindex, .startingrow, .numberofrows, True)
                If .mustRepaintDbTree Then
                    If Not estimate.DbaseTree Is Nothing Then
                        frmEstimate.RepaintTreeView3()
                    End If
                End If
                Return True
            End With
        ElseIf (TypeOf obj Is clUndo.InsertRowsIntoDetailData) Then
            Dim infoToRewrite As InsertRowsIntoDetailData = obj
            estimate.InsertRowsIntoDetail(infoToRewrite.taskindex, infoToRewrite.rowtoinsertafter, infoToRewrite.numberofrows,
                                            infoToRewrite.InsertRowMode, infoToRewrite.RowType)
            Return True
        ElseIf (TypeOf obj Is clUndo.UpdateRowsData) Then
            With DirectCast(obj, UpdateRowsData)
                ' Exceptions from the replayed update are caught and ignored, so the missing-list
                ' check still runs and the entry reports True.
                Try '200117
                    estimate.UpdateRows(.Task, .FromRow, .ToRow, .Fields, .IdentifyOn, .ExcludeDb, Nothing, .ExtraPath, .ExtraName, Nothing)
                Catch
                End Try
                Dim missinglist As Dictionary(Of String, List(Of String)) _
                                   = estimate.CheckKindIDsAndCurrencies(True, DirectCast(obj, UpdateRowsData).Task, CheckKinds.All, Nothing) '180512
                frmEstimate.EstimateCalc.ShowMissingList(missinglist, estimate) ' 180512
                Return True
            End With

        ElseIf (TypeOf obj Is clUndo.InsertReferenceData) Then
            With DirectCast(obj, InsertReferenceData)
                ' Same handling as UpdateRows: failures are ignored, and the missing list is
                ' refreshed for the task afterwards.
                Try '200117
                    estimate.InsertReference(.Task, .LineNrs, .Fields, .DbaseInfo, Nothing)
                Catch
                End Try
                Dim missinglist As Dictionary(Of String, List(Of String)) _
                        = estimate.CheckKindIDsAndCurrencies(True, DirectCast(obj, InsertReferenceData).Task, CheckKinds.All, Nothing) '180512
                frmEstimate.EstimateCalc.ShowMissingList(missinglist, estimate) ' 180512
                Return True
            End With
        ElseIf (TypeOf obj Is clUndo.CreateNewTaskData) Then
            Dim data2Redo As CreateNewTaskData = obj
            Dim nodeInTree As TreeNode = Nothing
            Dim found As Boolean = False
            Try
                ' The search starts at the root node Nodes(0). A lookup exception is reported
                ' through MyError; if no node is found, nothing is created, but the entry still
                ' reports True.
                nodeInTree = frmEstimate.GetNodeWithItsTaskIndex(frmEstimate.TreeView1.Nodes(0), data2Redo.TaskIndex, found)
            Catch ex As Exception
                MyError(ex, True)
            End Try
            If found Then
                frmEstimate.CreateNewTask(nodeInTree, True)
            End If
            Return True
        ElseIf (TypeOf obj Is clUndo.CreateNewSubTaskData) Then
            Dim data2Redo As CreateNewSubTaskData = obj
            Dim nodeInTree As TreeNode = Nothing
            Dim found As Boolean = False
            Try
                ' Same lookup as for CreateNewTaskData, followed by a sub-task creation on the
                ' node that was found.
                nodeInTree = frmEstimate.GetNodeWithItsTaskIndex(frmEstimate.TreeView1.Nodes(0), data2Redo.TaskIndex, found)
            Catch ex As Exception
                MyError(ex, True)
            End Try
            If found Then
                frmEstimate.CreateNewSubTask(nodeInTree, True)
            End If
            Return True
        ElseIf (TypeOf obj Is clUndo.DeleteTaskData) Then
            Dim dataToUndo As DeleteTaskData = obj
            Dim nodeInTree As TreeNode = Nothing
            Dim found As Boolean = False
            Try
                ' Locates the stored index in the tree. Undo of a creation or paste deletes the
                ' node that was created.
                nodeInTree = frmEstimate.GetNodeWithItsTaskIndex(frmEstimate.TreeView1.Nodes(0), dataToUndo.TaskIndex, found)
            Catch ex As Exception
                MyError(ex, True)
            End Try
            If found Then
                frmEstimate.DeleteTheTaskOrBranch(nodeInTree, True, "DELETE")
            End If
            Return True
        ElseIf (TypeOf obj Is clUndo.ChangeLinksData) Then
            With DirectCast(obj, ChangeLinksData)
                estimate.ChangeLinks(.OldParentTaskindex, .NewParentTaskindex)
                Return True
            End With
        ElseIf (TypeOf obj Is clUndo.PasteToBoQData) Then
            Dim dataToUndo1 As PasteToBoQData = obj
            Dim nodeInTree As TreeNode = Nothing
            Dim found As Boolean = False
            Try
                ' The node found is the paste target. Buffer id, level, Full, moved-branch text
                ' and missing-list flag all come from the entry.
                nodeInTree = frmEstimate.GetNodeWithItsTaskIndex(frmEstimate.TreeView1.Nodes(0), dataToUndo1.TaskIndex, found)
            Catch ex As Exception
                MyError(ex, True)
            End Try
            If found Then
                frmEstimate.PasteAbranch(dataToUndo1.NextLevel, nodeInTree, True, dataToUndo1.UseUndoRedoBuffer, dataToUndo1.bufferId, True,
                         dataToUndo1.Full, dataToUndo1.MovedTaskOrBranch, False, dataToUndo1.dontShowMissingList)
            End If
            Return True
        ElseIf (TypeOf obj Is clUndo.RenumberBoqData) Then
            Dim info As RenumberBoqData = obj
            ' Renumbering runs inside an estimate transaction, and afterwards the tree is
            ' repainted with the starting task selected.
            estimate.BeginTransaction("clUndo1", False)
            estimate.RenumberBoq(info.NumberingRulesArray, info.StartingText, info.StartingTaskindex)
            estimate.CommitTransaction() '080512
            frmEstimate.RepaintTreeViewAndSelectTask(info.StartingTaskindex, frmEstimate.MatchingEstimate.AutoNumbering) '080512
            Return True
        ElseIf (TypeOf obj Is clUndo.RestoreOldNumbersData) Then
            Dim info As RestoreOldNumbersData = obj
            estimate.BeginTransaction("clUndo2", False)
            ' The saved labels are reapplied from the starting task on, inside their own
            ' transaction.
            estimate.RenumberBoqWithData(info.ArrayWithLabels, info.StartingTaskindex)
            estimate.CommitTransaction() '080512
            frmEstimate.RepaintTreeViewAndSelectTask(info.StartingTaskindex, frmEstimate.MatchingEstimate.AutoNumbering) '080512
            Return True
        ElseIf (TypeOf obj Is clUndo.EditOwnerData) Then
            Dim info As EditOwnerData = obj
            estimate.PerformEditOwner(info.Owner, info.StartingTaskindex, info.ChildMode)
            estimate.AdaptOwnerAndGuidInExpanded()
            Return True
        ElseIf (TypeOf obj Is clUndo.RestoreOldOwnersData) Then
            Dim info As RestoreOldOwnersData = obj
            Dim val As DataTable = info.Owners
            estimate.RestoreOldOwners(val)
            ' A snapshot of more than one row, which includes descendants or ancestors, refreshes
            ' the whole expanded view; a single row refreshes only the starting task.
            If val.Rows.Count > 1 Then
                estimate.AdaptOwnerAndGuidInExpanded()
            Else
                estimate.AdaptOwnerAndGuidInExpanded(info.StartingTaskindex)
            End If
            Return True
        ElseIf (TypeOf obj Is clUndo.EditFreeFieldData) Then
            Dim info As EditFreeFieldData = obj
            estimate.PerformEditFreeField(info.Value, info.ColumnID, info.StartingTaskindex, info.ChildMode, info.AdaptParentTasks)
            ' KeyInGantt changes refresh the Gantt information in the WBS and, when the Gantt form
            ' is open, its selection. Other columns refresh that column across the expanded view.
            If info.ColumnID = "KeyInGantt" Then
                frmEstimate.EstimateCalc.AdaptAllGanttInfoInWBS()
                If Not frmEstimate.frmGantt Is Nothing Then
                    frmEstimate.frmGantt.SelectTask()
                End If
            Else
                frmEstimate.clBoq.AdaptWBSColumnInExpanded("", info.ColumnID)
            End If
            Return True
        ElseIf (TypeOf obj Is clUndo.RestoreOldFreeFieldData) Then
            Dim info As RestoreOldFreeFieldData = obj
            Dim val As DataTable = info.Values
            estimate.RestoreOldFreeFields(val, info.ColumnID)
            If info.ColumnID = "KeyInGantt" Then
                frmEstimate.EstimateCalc.AdaptAllGanttInfoInWBS()
                If Not frmEstimate.frmGantt Is Nothing Then
                    frmEstimate.frmGantt.SelectTask()
                End If
            Else
                ' Same one-row versus many-rows rule as for owners: several rows refresh the whole
                ' column, one row only the starting task.
                If val.Rows.Count > 1 Then
                    frmEstimate.clBoq.AdaptWBSColumnInExpanded("", info.ColumnID)
                Else
                    frmEstimate.clBoq.AdaptWBSColumnInExpanded(info.StartingTaskindex, info.ColumnID)
                End If
            End If
            Return True
        ElseIf (TypeOf obj Is clUndo.InsertRowInBoqData) Then
            Dim info As InsertRowInBoqData = obj
            ' Task info is written before the row is inserted, and InsertRow also receives the
            ' TaskInfo object.
            If Not info.taskindex = "" AndAlso Not info.taskinfo Is Nothing Then
                estimate.WriteTaskInfo(info.taskinfo, info.taskindex)
            End If
            clBoq.InsertRow(info.selection, True, info.taskinfo)
            Return True
        ElseIf (TypeOf obj Is clUndo.DeleteRowInBoqData) Then
            With DirectCast(obj, DeleteRowInBoqData)
                clBoq.DeleteRows(.selectionBefore, .selectionAfter, True)
                Return True
            End With
        ElseIf (TypeOf obj Is clUndo.SetFreeAreaSizeData) Then
            With DirectCast(obj, SetFreeAreaSizeData)
                ' Only the form value and the estimate information are set on replay.
                frmEstimate.FreeAreaSize = .Size
                estimate.SetInformation("FreeAreaSize", .Size)
                Return True
            End With
        End If
        ' Checked outside the ElseIf chain above and reached only when no earlier branch returned.
        If TypeOf obj Is SetBackGroundColorWBSData Then
            Dim info As SetBackGroundColorWBSData = obj
            clBoq.BackgroundColor(info.Color, info.Range)
            Return True
        End If

        If TypeOf obj Is WriteTaskInfoData Then
            With DirectCast(obj, WriteTaskInfoData)
                ' Respect the order of function calls: for redo, first write info in table. For undo do it in reverse order
                estimate.WriteTaskInfo(.taskinfoobject, .taskindex)
                ' Either the whole task is recalculated through clBoq or only its workbook row is
                ' rewritten, passing the mask's Description setting.
                If .RecalcNeeded Then
                    clBoq.RecalcAllOrWriteRowsOnly(.taskindex)
                End If
                If Not .RecalcNeeded Then
                    clBoq.WriteRowToWorkbook(.taskindex, .OnlyFormatting, , .taskinfoobject.TaskMaskObject.Description)
                End If
                ' Options are moved with the BOQ unprotected, and Finally reprotects it even if
                ' the move throws.
                If .AlsoMoveOption Then
                    frmEstimate.UnprotectBOQ()
                    Try
                        clBoq.MoveOptionsInExpanded(.taskindex)
                    Finally
                        frmEstimate.ProtectBOQ()
                    End Try
                End If
                ' The ribbon is refreshed only after a recalculation or an option move.
                If .RecalcNeeded OrElse .AlsoMoveOption Then
                    clBoq.AdaptRibbon()
                End If
                Return True
            End With
        ElseIf (TypeOf obj Is clUndo.AdaptEfficiencyData) Then
            With DirectCast(obj, AdaptEfficiencyData)
                estimate.AdaptEfficiency(.SetOfField, .ByColumnID, .ColumnIDValue, .Efficiency)
                Return True
            End With
        ElseIf (TypeOf obj Is clUndo.AdaptNegotiationData) Then
            With DirectCast(obj, AdaptNegotiationData)
                estimate.AdaptNegotiation(.SetOfField, .ByColumnID, .ColumnIDValue, .Negotiation)
                Return True
            End With
        ElseIf (TypeOf obj Is clUndo.AdaptEfficiencyUndoData) Then
            With DirectCast(obj, AdaptEfficiencyUndoData)
                ' Resets the coefficient to 1 first, then gives each saved RowID its old
                ' CoefficientWF back inside one estimate transaction.
                estimate.AdaptEfficiency(.SetOfField, .ByColumnID, .ColumnIDValue, 1)
                ' SQLite temp tables exist only on the connection that created them, so this read
                ' relies on EstimateConnection still being the connection AdaptEfficiency used.
                Dim cmdRows As New SQLiteCommand("Select RowID, CoefficientWF From " & .Table, estimate.EstimateConnection)
                Dim dr As SQLiteDataReader = cmdRows.ExecuteReader
                Dim cmdUpdate As New SQLiteCommand("Update DataMinutesWF Set CoefficientWF = @CoefficientWF Where RowID = @RowID", estimate.EstimateConnection)
                ' Parameters are created once and only their values change per row.
                AddParameter2Cmd(cmdUpdate, "@CoefficientWF", DbType.Double, 8)
                AddParameter2Cmd(cmdUpdate, "@RowID", DbType.Int64, 8)
                estimate.BeginTransaction("clUndo3", False)
                While dr.Read
                    cmdUpdate.Parameters("@CoefficientWF").Value = dr.Item("CoefficientWF")
                    cmdUpdate.Parameters("@RowID").Value = dr.Item("RowID")
                    cmdUpdate.ExecuteNonQuery()
                End While
                estimate.CommitTransaction() '080512
                dr.Close()
                Return True
            End With

        ElseIf (TypeOf obj Is clUndo.AdaptNegotiationUndoData) Then
            With DirectCast(obj, AdaptNegotiationUndoData)
                ' Same restore as for efficiency, applied to CoefficientMT in DataMinutesMT from
                ' the negotiation temp table.
                estimate.AdaptNegotiation(.SetOfField, .ByColumnID, .ColumnIDValue, 1)
                Dim cmdRows As New SQLiteCommand("Select RowID, CoefficientMT From " & .Table, estimate.EstimateConnection)
                Dim dr As SQLiteDataReader = cmdRows.ExecuteReader
                Dim cmdUpdate As New SQLiteCommand("Update DataMinutesMT Set CoefficientMT = @CoefficientMT Where RowID = @RowID", estimate.EstimateConnection)
                AddParameter2Cmd(cmdUpdate, "@CoefficientMT", DbType.Double, 8)
                AddParameter2Cmd(cmdUpdate, "@RowID", DbType.Int64, 8)
                estimate.BeginTransaction("clUndo4", False)
                While dr.Read
                    cmdUpdate.Parameters("@CoefficientMT").Value = dr.Item("CoefficientMT")
                    cmdUpdate.Parameters("@RowID").Value = dr.Item("RowID")
                    cmdUpdate.ExecuteNonQuery()
                End While
                estimate.CommitTransaction() '080512
                dr.Close()
                Return True
            End With
        ElseIf (TypeOf obj Is clUndo.SetStatusOfGroupData) Then
            With DirectCast(obj, SetStatusOfGroupData)
                ' Replays with the stored arguments. The undo side of this action is a
                ' PasteFromBufferToDetailData entry.
                estimate.SetStatusOfGroup(.TaskIndex, .StartingRow, .EndingRow, .Reset)
                Return True
            End With
        ElseIf (TypeOf obj Is clUndo.SetStatusOfSetData) Then
            With DirectCast(obj, SetStatusOfSetData)
                estimate.SetStatusOfSet(.TaskIndex, .StartingRow, .EndingRow, .HeaderDepth, .SetQuantitiesPerUnits)
                Return True
            End With
        ElseIf (TypeOf obj Is clUndo.ChangeSetDepthData) Then
            With DirectCast(obj, ChangeSetDepthData)
                estimate.ChangeSetDepth(.TaskIndex, .StartingRow, .EndingRow, .Increase)
                Return True
            End With
        ElseIf (TypeOf obj Is clUndo.MoveToDBOfEstimate) Then
            With DirectCast(obj, MoveToDBOfEstimate)
                ' Replays the move to the line chosen in the first run, startingRowInDB.
                estimate.MoveRowsFromMinuteToDatabaseOfEstimate(.sourceTaskIndex, .articleName, .startingRowInDB, .moveEntireMinute, .firstRowInSource, .nrRowsInSource, .lastRowToFlagWrong)
                If estimate.MustAdaptDbaseTree Then
                    frmEstimate.RepaintTreeView3()
                End If
                Return True
            End With
        ElseIf (TypeOf obj Is clUndo.UnitOfTheListData) Then
            Dim info As UnitOfTheListData = obj
            Dim range As IRange = info.selection
            ' The sheet's protection state is remembered, the sheet is unprotected for the write,
            ' and it is protected again only if it was protected before.
            Dim ssWasProtected As Boolean = range.Worksheet.ProtectContents
            range.Worksheet.Unprotect("")
            ' The text before the change is passed with the new text to AdaptAllBasicUnits on the
            ' same worksheet.
            Dim prevUofList As String = range.Text
            range.Value = info.text
            frmEstimate.clOverhead.AdaptAllBasicUnits(range.Worksheet, prevUofList, info.text)
            If ssWasProtected Then range.Worksheet.Protect("")
            Return True
        ElseIf (TypeOf obj Is clUndo.TimeUnitData) Then
            Dim info As TimeUnitData = obj
            Dim range As IRange = info.selection
            Dim ssWasProtected As Boolean = range.Worksheet.ProtectContents
            range.Worksheet.Unprotect("")
            ' The previous time unit is read before the cell is overwritten and passed with the
            ' new one to AdaptTimePerUnit.
            Dim prevTimeUnit As String = range.Text
            range.Value = info.text
            frmEstimate.clOverhead.AdaptTimePerUnit(range, prevTimeUnit, info.text)
            If ssWasProtected Then range.Worksheet.Protect("")
            Return True
        ElseIf (TypeOf obj Is clUndo.ExcelEditFactorData) Then
            Dim info As ExcelEditFactorData = obj
            Dim range As IRange = info.selection
            Dim ssWasProtected As Boolean = range.Worksheet.ProtectContents
            range.Worksheet.Unprotect("")
            range.Formula = info.text
            ' Factors are reassigned only for the edited row; the first and last rows passed are
            ' both range.Row.
            frmEstimate.clOverhead.AssignFactors(range.Worksheet, True, range.Row, range.Row)
            If ssWasProtected Then range.Worksheet.Protect("")
            Return True
        ElseIf (TypeOf obj Is clUndo.ColumnsMoveData) Then
            Dim info As ColumnsMoveData = obj
            ' Left was set per direction when recorded, so undo moves the columns back the other
            ' way.
            If info.Left Then
                clBoq.ColumnsLeft(info.Range, True)
            Else
                clBoq.ColumnsRight(info.Range, True)
            End If
            Return True
        ElseIf (TypeOf obj Is clUndo.InsertDocumentInBOQBuilder) Then
            Dim BOQBuilder As InsertDocumentInBOQBuilder = obj
            ' A Nothing DocumentImage, as stored in the undo entry, is passed through to
            ' InsertWordDocumentToRow unchanged.
            clBoq.InsertWordDocumentToRow(BOQBuilder.taskindex, BOQBuilder.DocumentImage, BOQBuilder.selection, BOQBuilder.Row)
            Return True
        Else
            ' Unrecognized entries return False.
            Return False
        End If
    End Function
    ''' <summary>
    ''' Runs before each replayed entry and unprotects the BOQ and the reports. For spreadsheet
    ''' command entries, it stores the worksheet's protection in ProtectContents for AfterUndoRedo
    ''' and unprotects the worksheet.
    ''' </summary>
    Protected Overrides Sub BeforeUndoRedo(ByVal data As Object)
        'Determine if BOQ can be undone or identify in some cases the precise part that must be undone
        frmEstimate.UnprotectBOQ()
        frmEstimate.clReports.Unprotect()

        If TypeOf data Is clUndoBase2.ExcelCommandData Then

            Dim excelData As clUndoBase2.ExcelCommandData = CType(data, clUndoBase2.ExcelCommandData)
            ProtectContents = excelData.Range.Worksheet.ProtectContents
            If ProtectContents Then
                excelData.Range.Worksheet.Unprotect("")
            End If

            ' On the second worksheet (Index 1) of the workbook named WBS, the header is unmerged
            ' unless the range is in the ValuesInBoQ context.
            If excelData.Range.Worksheet.Workbook.Name = "WBS" AndAlso excelData.Range.Worksheet.Index = 1 _
                    AndAlso (clBoq.GetContext2(excelData.Range, False) <> Context.ValuesInBoQ) Then   '150825
                clBoq.UnMergeHeader()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Reprotects the BOQ and the reports and restores the stored worksheet protection. After a
    ''' MyFormatcellsSpecial command on the WBS second sheet, it saves formatting for each column of
    ''' the range, then hands over to the base.
    ''' </summary>
    Protected Overrides Sub AfterUndoRedo(ByVal data As Object)
        frmEstimate.ProtectBOQ()
        frmEstimate.clReports.Protect()
        If TypeOf data Is clUndoBase2.ExcelCommandData Then
            Dim excelData As clUndoBase2.ExcelCommandData = CType(data, clUndoBase2.ExcelCommandData)
            ' ProtectContents is the value BeforeUndoRedo stored for this entry.
            If ProtectContents Then
                excelData.Range.Worksheet.Protect("")
            End If
            ' IsAssignableFrom is True when CommandType is MyFormatcellsSpecial or a type it
            ' derives from.
            If excelData.Range.Worksheet.Workbook.Name = "WBS" AndAlso excelData.Range.Worksheet.Index = 1 AndAlso excelData.CommandType.IsAssignableFrom(GetType(MyFormatcellsSpecial)) Then
                Dim TheColumn As Integer

                ' Covers every column of the range. Example: a range starting at column 3 and
                ' spanning 2 columns saves columns 3 and 4.
                For TheColumn = excelData.Range.Column To excelData.Range.Column + excelData.Range.ColumnCount - 1
                    clBoq.SaveColumnFormatting(TheColumn)
                Next
            End If
        End If
        ' The base AfterUndoRedo runs last, after protection and formatting are settled.
        MyBase.AfterUndoRedo(data)
    End Sub

    ''' <summary>
    ''' Cell edit mode is left in every workbook before the base undo runs.
    ''' </summary>
    Public Overrides Sub Undo()
        frmEstimate.LeaveEditModeForAllWorkbooks()
        MyBase.Undo()
    End Sub

    ''' <summary>
    ''' Same as Undo: edit mode is left in all workbooks before the base redo.
    ''' </summary>
    Public Overrides Sub Redo()
        frmEstimate.LeaveEditModeForAllWorkbooks()
        MyBase.Redo()
    End Sub

    ''' <summary>
    ''' After undoing to a transaction level, recomputes when WhereAmI reports 'A', 'B' or 'M'; for
    ''' other values no recomputation is triggered here.
    ''' </summary>
    Public Overrides Sub Undo(ByVal transactionLevel As Integer)
        frmEstimate.LeaveEditModeForAllWorkbooks()
        ' é 140711 Begin
        MyBase.Undo(transactionLevel)
        ' é 140711 End
        Dim whereAmI As String = frmEstimate.WhereAmI(False, False)
        If whereAmI = "A" OrElse whereAmI = "B" OrElse whereAmI = "M" Then '170814
            frmEstimate.ComputeAllIfNeeded()
        End If
    End Sub


    ''' <summary>
    ''' Mirror of the level Undo: leaves edit mode, redoes to the level, then recomputes for 'A',
    ''' 'B' or 'M'.
    ''' </summary>
    Public Overrides Sub Redo(ByVal transactionLevel As Integer)

        frmEstimate.LeaveEditModeForAllWorkbooks()
        ' é 140711 Begin
        MyBase.Redo(transactionLevel)
        ' é 140711 End
        Dim whereAmI As String = frmEstimate.WhereAmI(False, False)
        If whereAmI = "A" OrElse whereAmI = "B" OrElse whereAmI = "M" Then '170814
            frmEstimate.ComputeAllIfNeeded()
        End If
    End Sub

End Class
End Namespace
