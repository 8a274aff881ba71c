' Keeps a bounded, circular undo/redo history for a spreadsheet form by grouping SpreadsheetGear
' commands into named transactions, stored in a sorted list keyed by sequence numbers 2 to 99.
' ExecuteExcelCommand runs a command through a CommandManager and, inside a
' BeginTransaction/CommitTransaction pair, records one undo and one redo ExcelCommandData for it.
' Committing stores the transaction at RedoLevel, discards redo entries beyond it and trims the
' history to ten. Undo and Redo walk the sequence numbers backward or forward to a chosen level,
' replay each transaction's actions through PerformActions and MyPerformaction, then move
' RedoLevel and call the position callbacks. Each change refreshes the MDI parent's undo/redo
' menus when this form is active, and any mismatch or failure resets the whole history through
' InitUndoStack.
Imports SpreadsheetGear
Imports SpreadsheetGear.Commands
Imports SpreadsheetGear.Windows.Forms

Public Class clUndoBase2

    ''' <summary>
    ''' Position state saved with a transaction; Undo and Redo pass it back to UndoFunction or
    ''' RedoFunction so the caller can restore tab, selection and scroll.
    ''' </summary>
    Public Class PositionInfo
        Public UndoFunction As UndoRedoFunction
        Public RedoFunction As UndoRedoFunction
        ''' <summary>
        ''' When True, the callback also runs for transactions passed over on the way to a chosen
        ''' level in a multi-level Undo or Redo; the target level's callback runs regardless.
        ''' </summary>
        Public AlsoAction As Boolean = False
        Public SelectedTab As Integer
        Public SelectedRange As IRange
        Public SelectedCell As IRange
        Public ScrollRow As Integer
        Public ScrollCol As Integer
    End Class

    ''' <summary>
    ''' One transaction: its menu name, position info and the ordered actions to replay in each
    ''' direction.
    ''' </summary>
    Public Class UndoRedoInfo
        Public Name As String
        Public GlobalUndoRedo As Boolean
        Public PositionInfo As PositionInfo
        ''' <summary>
        ''' As filled by ExecuteExcelCommand, each key is the number of actions already in the list,
        ''' so keys run 0, 1, 2 in the order added and PerformActions reads them by index.
        ''' </summary>
        Public UndoActions As SortedList(Of Integer, Object)  ' Integer = seqnr of the action in the global undo-stack
        Public RedoActions As SortedList(Of Integer, Object)
    End Class

    ''' <summary>
    ''' The two ribbon commands are attached to every menu button built by UndoAdaptRibbon, whose
    ''' Tag holds the sequence number to undo or redo to.
    ''' </summary>
    Public Sub New(Connectedform As Form, ConnectedWorkbookView As WorkbookView, Estimate As QDAPI.Estimate _
  , undoCommand As Elegant.Ui.Command, redoCommand As Elegant.Ui.Command)
        Me.ConnectedForm = Connectedform
        Me.ConnectedWorkbookView = ConnectedWorkbookView
        Me.DbaseObject = Estimate
        _undoCommand = undoCommand
        _redoCommand = redoCommand
    End Sub

    ''' <summary>
    ''' True only between a named outermost BeginTransaction and its final commit or rollback; while
    ''' True, ExecuteExcelCommand adds its actions to CurrentTransaction instead of opening its own.
    ''' </summary>
    Protected Busy As Boolean = False
    ''' <summary>
    ''' Sequence numbers run from 2 to 99 and wrap back to 2; both counters start at 2 and
    ''' InitUndoStack resets them there.
    ''' </summary>
    Private TransactionCount As Integer = 2
    ''' <summary>
    ''' Slot where the next commit is stored and where the first redoable transaction lives; the
    ''' slot just below it (99 when it is 2) holds the latest undoable one.
    ''' </summary>
    Private RedoLevel As Integer = 2

    ''' <summary>
    ''' Only the outermost begin and the matching final commit or rollback touch the database and
    ''' the stack; inner calls just count.
    ''' </summary>
    Private NestedTransactionDepth As Integer = 0   ' Number of nested begin/commit or rollback

    ''' <summary>
    ''' Never cleared after commit or rollback, so it keeps pointing at the last transaction started
    ''' with a name.
    ''' </summary>
    Public CurrentTransaction As UndoRedoInfo   ' Active action

    ''' <summary>
    ''' A contiguous run of keys below RedoLevel is the undo history and a run from RedoLevel upward
    ''' is the redo history, wrapping from 99 to 2.
    ''' </summary>
    Private stack As New SortedList(Of Integer, UndoRedoInfo)

    Public ReadOnly Property EntriesInStack As Integer
        Get
            Return stack.Count
        End Get
    End Property

    Private ConnectedForm As Form = Nothing
    Private ConnectedWorkbookView As WorkbookView = Nothing

    Public ReadOnly Property TransactionBusy As Boolean
        Get
            Return Busy
        End Get
    End Property

    Private _DbaseObject As QDAPI.Estimate = Nothing


    Public Property DbaseObject As QDAPI.Estimate
        Get
            Return _DbaseObject
        End Get
        Set(ByVal value As QDAPI.Estimate)
            _DbaseObject = value
        End Set
    End Property



    ''' <summary>
    ''' An inner call only raises the depth. The outermost call opens a database transaction and,
    ''' when Name is not empty, creates CurrentTransaction and sets Busy; with an empty name nothing
    ''' is recorded and the later commit only commits the database.
    ''' </summary>
    Public Sub BeginTransaction(Optional ByVal Name As String = "", Optional PositionInfo As PositionInfo = Nothing, Optional GlobalUndoRedo As Boolean = False)
        If NestedTransactionDepth > 0 Then
            NestedTransactionDepth += 1
            Exit Sub
        End If
        If DbaseObject IsNot Nothing Then DbaseObject.BeginTransaction("clundoBase2: " & Name, False)
        ' Start inner tansaction when begin transaction is not yet started
        NestedTransactionDepth = 1
        If Name <> "" Then
            Busy = True
            CurrentTransaction = New UndoRedoInfo
            CurrentTransaction.Name = Name
            CurrentTransaction.PositionInfo = PositionInfo
            CurrentTransaction.RedoActions = New SortedList(Of Integer, Object)
            CurrentTransaction.UndoActions = New SortedList(Of Integer, Object)
            CurrentTransaction.GlobalUndoRedo = GlobalUndoRedo
        End If
    End Sub

    ''' <summary>
    ''' posinfo is used only when BeginTransaction received no PositionInfo.
    ''' </summary>
    Public Sub CommitTransaction(Optional posinfo As PositionInfo = Nothing)
        If NestedTransactionDepth > 0 Then
            NestedTransactionDepth -= 1
        End If
        ' Only commit transaction when end-transcation is reached.
        If NestedTransactionDepth = 0 Then
            If Busy Then
                ' Set PositionInfo when not set in begin and available in the input-parameter
                If CurrentTransaction.PositionInfo Is Nothing Then CurrentTransaction.PositionInfo = posinfo
                ' Committing after an undo drops the redo branch: starting at RedoLevel, each
                ' consecutive key is removed until a gap, wrapping from 99 to 2.
                Dim newseq As Integer = RedoLevel

                ' Clear all transactions starting from the new transaction
                While stack.ContainsKey(newseq)
                    stack.Remove(newseq)
                    newseq += 1
                    If newseq >= 100 Then newseq = 2
                End While
                ' TransactionCount is set to the slot just filled, so the trim below can find the
                ' oldest entry from it.
                TransactionCount = RedoLevel
                stack.Add(RedoLevel, CurrentTransaction)
                Busy = False
                NestedTransactionDepth = 0 ' Reset after end of commit/rollback
                ' Don't keep more than 10 levels of undo
                If stack.Count > 10 Then
                    ' Oldest key is TransactionCount minus Count plus one, wrapped by adding 98.
                    ' Example: TransactionCount 3 with 11 entries gives -7, then 91; keys 91 to 99
                    ' plus 2 and 3 are the eleven, and the single removal deletes 91.
                    Dim seq As Integer = TransactionCount - stack.Count + 1
                    If seq < 2 Then seq += 98
                    ' Count minus 10 removals, moving forward with wrap, leave exactly ten
                    ' transactions.
                    For counter = 0 To stack.Count - 10 - 1
                        stack.Remove(seq)
                        seq += 1
                        If seq >= 100 Then seq = 2
                    Next
                End If
                ' The next free slot becomes RedoLevel, so nothing is redoable right after a
                ' commit.
                TransactionCount += 1
                If TransactionCount >= 100 Then TransactionCount = 2
                RedoLevel = TransactionCount
                RefreshRibbon()
            End If
            ' Runs whenever the depth reaches zero, even when no named transaction was recorded.
            If DbaseObject IsNot Nothing Then DbaseObject.CommitTransaction(False, False)
        End If
    End Sub

    ''' <summary>
    ''' At the outermost level the recorded CurrentTransaction is dropped by clearing Busy, so it
    ''' never reaches the stack.
    ''' </summary>
    Public Sub RollBackTransaction()
        If NestedTransactionDepth > 0 Then
            NestedTransactionDepth -= 1
        End If
        ' Only commit transaction when end-transcation is reached.
        If NestedTransactionDepth = 0 Then
            Busy = False
            If DbaseObject IsNot Nothing Then DbaseObject.RollbackTransaction(False)
        End If
    End Sub

    ''' <summary>
    ''' Ids for the current transaction's next action: slot times 100 plus the action count, with 50
    ''' added for undo. Example: RedoLevel 5 with two undo actions and one redo action gives 552 and
    ''' 501. Needs CurrentTransaction to be set.
    ''' </summary>
    Public Function GetUndoBufferId() As Integer
        Return 50 + (RedoLevel * 100) + GetUndoActionId()
    End Function

    Public Function GetUndoActionId() As Integer
        Return CurrentTransaction.UndoActions.Count
    End Function

    Public Function GetRedoBufferId() As Integer
        Return (RedoLevel * 100) + GetRedoActionId()
    End Function

    Public Function GetRedoActionId() As Integer
        Return CurrentTransaction.RedoActions.Count
    End Function

    ''' <summary>
    ''' While a transaction is open this is the slot the commit will store it in.
    ''' </summary>
    Public Function GetBoqBufferId() As Integer
        Return RedoLevel
    End Function

    ''' <summary>
    ''' Undoes transactions from the latest one back down to transactionLevel, which is expected to
    ''' lie in the undo run.
    ''' </summary>
    Public Overridable Sub Undo(ByVal transactionLevel As Integer)

        Try
            ' Latest undoable slot, wrapping 2 down to 99.
            Dim seq = RedoLevel - 1
            If seq < 2 Then seq = 99
            If Not stack.ContainsKey(seq) Then
                QDAPI.Common.MsgBox(My.Resources.Undo_Msg_UndoNotPossible, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                InitUndoStack()
            Else
                Dim undoCompleted As Boolean = False
                ' Each transaction's undo actions run newest first; the loop stops at the target
                ' or at a gap in the keys.
                While stack.ContainsKey(seq)
                    PerformActions(stack.Item(seq).UndoActions, True)
                    If seq = transactionLevel Then
                        undoCompleted = True
                        Exit While
                    Else

                        ' Transactions passed over on the way get their position callback only
                        ' when AlsoAction is set.
                        Dim ur As UndoRedoInfo = stack(seq)
                        ' Als er een PositionInfo is PositieInfo uitvoeren.
                        If ur.PositionInfo IsNot Nothing AndAlso ur.PositionInfo.UndoFunction IsNot Nothing AndAlso ur.PositionInfo.AlsoAction Then
                            ur.PositionInfo.UndoFunction.Invoke(ur.PositionInfo) ' Positie-information
                        End If

                        seq -= 1

                        If seq < 2 Then seq = 99
                    End If
                End While
                ' Reached when the walk hit a gap before the target, or an action cleared the
                ' stack, so the history is reset.
                If Not undoCompleted Then
                    QDAPI.Common.MsgBox(My.Resources.Undo_Msg_UndoNotCompleted, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                    InitUndoStack()
                End If
                ' After a completed walk seq is the target, which now becomes the first redoable
                ' slot; after a reset the key is gone and this is skipped.
                If stack.ContainsKey(seq) Then
                    ' Er zijn geen commites tijdens de undo (aktie niet afgemaakt) 
                    RedoLevel = seq
                    RefreshRibbon()
                    Dim ur As UndoRedoInfo = stack(seq)

                    ' The target's callback runs without checking AlsoAction, so the view ends on
                    ' the earliest undone change.
                    If ur.PositionInfo IsNot Nothing AndAlso ur.PositionInfo.UndoFunction IsNot Nothing Then
                        ur.PositionInfo.UndoFunction.Invoke(ur.PositionInfo)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception leaves the history in an unknown state, so it is reset after the
            ' warning.
            QDAPI.Common.MsgBox(My.Resources.Undo_Msg_UndoNotPossible, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
            InitUndoStack()
        End Try

    End Sub

    ''' <summary>
    ''' Single-step undo of the latest transaction; does nothing when there is none.
    ''' </summary>
    Public Overridable Sub Undo()
        Dim seq As Integer = RedoLevel - 1

        If seq < 2 Then seq = 99
        If stack.ContainsKey(seq) Then
            Undo(seq)
        End If
    End Sub

    ''' <summary>
    ''' Redoes transactions from RedoLevel forward up to and including transactionLevel.
    ''' </summary>
    Public Overridable Sub Redo(ByVal transactionLevel As Integer)
        Try
            Dim seq = RedoLevel
            If Not stack.ContainsKey(seq) Then
                QDAPI.Common.MsgBox(My.Resources.Undo_Msg_RedoNotPossible, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.General_Warning, CType(0, MsgBoxResult))
                InitUndoStack()
            Else
                ' Actions of each transaction run in recorded order; a missing key before the
                ' target means the run ended early, so the history is reset and the loop left.
                Do
                    If stack.ContainsKey(seq) Then
                        PerformActions(stack.Item(seq).RedoActions, False)
                        If seq = transactionLevel Then
                            Exit Do
                        Else
                            Dim ur As UndoRedoInfo = stack(seq)
                            ' Als er een PositieInfo is, deze uitvoeren.
                            If ur.PositionInfo IsNot Nothing AndAlso ur.PositionInfo.RedoFunction IsNot Nothing AndAlso ur.PositionInfo.AlsoAction Then
                                ur.PositionInfo.RedoFunction.Invoke(ur.PositionInfo) ' Positie-information
                            End If


                            seq += 1

                            If seq >= 100 Then seq = 2
                        End If
                    Else
                        QDAPI.Common.MsgBox(My.Resources.Undo_Msg_RedoNotCompleted, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                        InitUndoStack()
                        Exit Do
                    End If
                Loop

                If stack.ContainsKey(seq) Then
                    ' RedoLevel moves one past the target, wrapping 99 to 2, so the target becomes
                    ' the latest undoable transaction.
                    RedoLevel = seq + 1
                    If RedoLevel >= 100 Then RedoLevel = 2
                    RefreshRibbon()
                    Dim ur As UndoRedoInfo = stack(seq)  'Gooi volgendte undo-level naar achter
                    If ur.PositionInfo IsNot Nothing AndAlso ur.PositionInfo.RedoFunction IsNot Nothing Then
                        ur.PositionInfo.RedoFunction.Invoke(ur.PositionInfo) ' Positie-information
                    End If
                End If
            End If
        Catch ex As Exception
            QDAPI.Common.MsgBox(My.Resources.Undo_Msg_RedoNotPossible, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.General_Warning, CType(0, MsgBoxResult))
            InitUndoStack()

        End Try

    End Sub

    ''' <summary>
    ''' Single-step redo of the transaction at RedoLevel, if any.
    ''' </summary>
    Public Overridable Sub Redo()
        If stack.ContainsKey(RedoLevel) Then
            Redo(RedoLevel)
        End If
    End Sub

    ''' <summary>
    ''' Clears the history and counters and flushes every registered command manager so their own
    ''' undo lists match the empty history; a failing manager is skipped so the rest are still
    ''' cleared.
    ''' </summary>
    Public Sub InitUndoStack()

        stack.Clear()

        TransactionCount = 2
        RedoLevel = 2


        NestedTransactionDepth = 0
        Busy = False

        'Commandmanagers flushen
        For Each commandmanager In commandManagers
            Try
                commandmanager.ClearCommands()
            Catch ex As Exception
            End Try
        Next
        RefreshRibbon()
    End Sub

    ''' <summary>
    ''' Hook for descendants: returning True means the action was handled; the base returns False so
    ''' every action falls through to MyPerformaction.
    ''' </summary>
    Protected Overridable Function PerformAction(ByVal obj As Object) As Boolean
        Return False
    End Function

    Protected Overridable Sub BeforeUndoRedo(ByVal data As Object)
        ' Let descendants do stuff before undo/redo and remove things like filters or sorts before undo/redo
    End Sub

    ''' <summary>
    ''' Selects the command's worksheet and range again so the user sees where the change happened.
    ''' </summary>
    Protected Overridable Sub AfterUndoRedo(ByVal data As Object)
        ' Let descendants restore stuff after undo/redo, like filters or sorts
        If TypeOf data Is clUndoBase2.ExcelCommandData Then
            Dim ecd As clUndoBase2.ExcelCommandData = data
            If ecd.WbView IsNot Nothing Then
                ecd.Range.Worksheet.Select()
                ecd.WbView.RangeSelection = ecd.Range
            End If

        End If
    End Sub


    ''' <summary>
    ''' Snapshot of one executed SpreadsheetGear command: the manager that owns it, its id, the view
    ''' and range it touched, and whether it is replayed as redo or undo.
    ''' </summary>
    Class ExcelCommandData
        Friend Sub New(command As SpreadsheetGear.Commands.CommandRange, commandManager As CommandManager, wbView As MyWorkbookView, isRedo As Boolean)
            ' MyPerformaction compares this CommandID with the end of the manager's undo or redo
            ' display text.
            Dim cmd As I_MyCommandRange = TryCast(command, I_MyCommandRange)
            _CommandID = cmd.CommandID
            _CommandType = command.GetType
            _CommandManager = commandManager
            _WbView = wbView

            _IsRedo = isRedo

            _Range = command.Range
        End Sub

        Private _CommandID As String
        Public ReadOnly Property CommandID As String
            Get
                Return _CommandID
            End Get
        End Property

        Private _CommandType As Type
        Public ReadOnly Property CommandType As Type
            Get
                Return _CommandType
            End Get
        End Property


        Private _CommandManager As CommandManager
        Friend ReadOnly Property CommandManager As CommandManager
            Get
                Return _CommandManager
            End Get
        End Property

        Private _WbView As MyWorkbookView
        Friend ReadOnly Property WbView As MyWorkbookView
            Get
                Return _WbView
            End Get
        End Property

        Private _IsRedo As Boolean
        Friend ReadOnly Property IsRedo As Boolean
            Get
                Return _IsRedo
            End Get
        End Property

        Private _Range As IRange
        Public ReadOnly Property Range As IRange
            Get
                Return _Range
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Actions are read by position, not key; undo walks from last to first so later changes are
    ''' reversed before earlier ones. Example: three actions run 0, 1, 2 on redo and 2, 1, 0 on
    ''' undo.
    ''' </summary>
    Friend Sub PerformActions(actions As SortedList(Of Integer, Object), undo As Boolean)
        Dim seqFrom As Integer = 0
        Dim seqTo As Integer = actions.Count - 1
        Dim seqStep As Integer = 1
        If undo Then
            seqFrom = actions.Count - 1
            seqTo = 0
            seqStep = -1
        End If
        Dim action As Object
        For seq As Integer = seqFrom To seqTo Step seqStep
            action = actions.Values(seq)
            If Not PerformAction(action) Then MyPerformaction(action)
        Next
    End Sub

    Delegate Sub UndoRedoFunction(Posinfo As PositionInfo)
    Private _undoCommand As Elegant.Ui.Command
    Private _redoCommand As Elegant.Ui.Command


    ''' <summary>
    ''' Builds one button per transaction for the undo and redo menus, nearest first, each tagged
    ''' with its sequence number so choosing a deeper item undoes or redoes through to that level.
    ''' </summary>
    Friend Sub UndoAdaptRibbon(stack As SortedList(Of Integer, UndoRedoInfo), TransactionCount As Integer, RedoLevel As Integer)
        Dim undoinfos As New List(Of Elegant.Ui.Button)
        Dim redoinfos As New List(Of Elegant.Ui.Button)
        ' Undo- and redo buttongroup info
        Dim seq As Integer = RedoLevel
        ' Walks backward from the slot below RedoLevel, wrapping 2 to 99, until a gap.
        Do
            seq -= 1
            If seq < 2 Then seq = 99
            If stack.ContainsKey(seq) Then
                Dim txt As String = stack.Item(seq).Name
                Dim btn As New Elegant.Ui.Button With {
                  .Text = txt,
                  .Tag = seq,
                  .Command = _undoCommand,
                  .Enabled = True
                }
                undoinfos.Add(btn)
            End If
        Loop Until Not stack.ContainsKey(seq)


        ' Redo buttons start at RedoLevel and walk forward with wrap until a gap.
        seq = RedoLevel
        While stack.ContainsKey(seq)
            Dim txt As String = stack.Item(seq).Name
            Dim btn As New Elegant.Ui.Button With {
              .Text = txt,
              .Tag = seq,
              .Command = _redoCommand,
              .Enabled = True
            }
            redoinfos.Add(btn)
            seq += 1
            If seq >= 100 Then seq = 2
        End While


        ' Menus are filled only when the MDI parent implements IMyWWMainform.
        Dim ump = TryCast(ConnectedForm.MdiParent, LorsaTro.Common.IMyWWMainform)
        If ump IsNot Nothing Then

            ' Undo/Redo postion info
            If ump IsNot Nothing Then

                ump.FillUndoMenu(undoinfos)
                ump.FillRedoMenu(redoinfos)

            End If
        End If

    End Sub

    ''' <summary>
    ''' The menus belong to the MDI parent, so only the active child form updates them; a form
    ''' without an MDI parent never does.
    ''' </summary>
    Public Sub RefreshRibbon()

        If ConnectedForm.MdiParent IsNot Nothing Then
            If ConnectedForm.MdiParent.ActiveMdiChild Is ConnectedForm Then
                UndoAdaptRibbon(stack, TransactionCount, RedoLevel)
            End If
        End If
    End Sub

    Public Sub FlushUndoRedoStack()

        ' flush undo/redo stack
        InitUndoStack()

    End Sub

    ''' <summary>
    ''' Replays one ExcelCommandData through its own command manager. The manager's next undo or
    ''' redo text must end with the recorded CommandID, which checks both histories are in step; on
    ''' a mismatch, a False result or an exception, a warning is shown and both the manager and this
    ''' history are cleared.
    ''' </summary>
    Private Sub MyPerformaction(ByVal obj As Object)

        If TypeOf obj Is clUndoBase2.ExcelCommandData Then
            Dim ecd As clUndoBase2.ExcelCommandData = obj
            If ecd.IsRedo Then
                ' Cammandmanager's redostack controle
                If ecd.CommandManager.RedoDisplayText.EndsWith(ecd.CommandID) Then

                    ' BeforeUndoRedo and AfterUndoRedo bracket the manager call; AfterUndoRedo
                    ' still runs when the call failed.
                    BeforeUndoRedo(ecd)

                    ' Wrapped the next statement in a try/catch
                    ' because excel/pivot table combination will throw an error
                    ' when used as argument for the redo
                    Try
                        ' Da's wel plezant, maar de commandmanager is blijkbaar volledig naast de juiste stack gegaan, dus....
                        If Not (ecd.CommandManager.Redo()) Then
                            QDAPI.Common.MsgBox(My.Resources.Undo_Msg_RedoNotPossible, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                            ' Dan maar alles clearen en vanaf nu goed commande-managers gaan gebruiken.
                            ecd.CommandManager.ClearCommands()
                            InitUndoStack()
                        End If
                    Catch ex As Exception
                        QDAPI.Common.MsgBox(My.Resources.Undo_Msg_RedoNotPossible, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                        ' Dan maar alles clearen en vanaf nu goed commande-managers gaan gebruiken.
                        ecd.CommandManager.ClearCommands()
                        InitUndoStack()
                    End Try

                    AfterUndoRedo(ecd)
                Else

                    QDAPI.Common.MsgBox(My.Resources.Undo_Msg_RedoNotPossible, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                    ' Dan maar alles clearen en vanaf nu goed commande-managers gaan gebruiken.
                    ecd.CommandManager.ClearCommands()
                    InitUndoStack()
                End If
            Else

                ' Cammandmanager's undostack controle
                If ecd.CommandManager.UndoDisplayText.EndsWith(ecd.CommandID) Then
                    BeforeUndoRedo(ecd)
                    ' Da's wel plezant, maar de commandmanager is blijkbaar volledig naast de juiste stack gegaan, dus....
                    Try
                        If Not (ecd.CommandManager.Undo()) Then
                            QDAPI.Common.MsgBox(My.Resources.Undo_Msg_UndoNotPossible, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                            ' Dan maar alles clearen en vanaf nu goed commande-managers gaan gebruiken.
                            ecd.CommandManager.ClearCommands()
                            InitUndoStack()
                        End If
                    Catch ex As Exception

                        ' Da's wel plezant, maar de commandmanager is blijkbaar volledig naast de juiste stack gegaan, dus....
                        QDAPI.Common.MsgBox(My.Resources.Undo_Msg_UndoNotPossible, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                        ' Dan maar alles clearen en vanaf nu goed commande-managers gaan gebruiken.
                        ecd.CommandManager.ClearCommands()
                        InitUndoStack()
                    End Try

                    AfterUndoRedo(ecd)
                Else

                    QDAPI.Common.MsgBox(My.Resources.Undo_Msg_UndoNotPossible, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                    ' Dan maar alles clearen en vanaf nu goed commande-managers gaan gebruiken.
                    ecd.CommandManager.ClearCommands()
                    InitUndoStack()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs cmd through CommandManager and returns False, recording nothing, when it does not
    ''' execute. On success, a command with undo support is recorded as a redo and an undo
    ''' ExcelCommandData, either into an open named transaction or into one opened and committed
    ''' here under the command's undo text.
    ''' </summary>
    Public Function ExecuteExcelCommand(CommandManager As CommandManager, cmd As SpreadsheetGear.Commands.CommandRange) As Boolean
        Dim cr As I_MyCommandRange = cmd

        Dim action_initiated As Boolean = False
        If CommandManager.Execute(cmd) Then
            ' Command is executed so we can start an undo-transaction
            If (Not Busy And cmd.UndoSupport = CommandUndoSupport.Yes) Then
                ' action_initiated marks a transaction owned by this call, so only this call
                ' commits or rolls it back.
                BeginTransaction(cr.UndoText, Nothing, False)
                action_initiated = True
            End If
            Try
                Select Case cmd.UndoSupport

                    Case CommandUndoSupport.Yes

                        If Busy Then
                            Dim ec As New ExcelCommandData(cmd, CommandManager, ConnectedWorkbookView, True)
                            ' Both entries wrap the same command and each list gets it at its next
                            ' index, keeping the two lists' keys in step.
                            CurrentTransaction.RedoActions.Add(GetRedoActionId, ec)

                            Dim ec2 As New ExcelCommandData(cmd, CommandManager, ConnectedWorkbookView, False)
                            CurrentTransaction.UndoActions.Add(GetUndoActionId, ec2)
                        End If
                    ' A command without undo support makes earlier recorded steps unreplayable, so
                    ' the whole history and all managers are reset.
                    Case CommandUndoSupport.No
                        ' Dit is de gevaarlijkste fouten

                        InitUndoStack()

                    Case CommandUndoSupport.NotAffected
                        ' Doen we niets mee
                End Select

            Catch ex As Exception
                ' als er geen geldige cmd.undosupport is dan iedereen afslachten!
                ' Dit is de gevaarlijkste fouten

                If action_initiated Then
                    ' Only a transaction opened by this call is rolled back before the exception
                    ' is rethrown.
                    RollBackTransaction()
                End If
                Throw ex
            End Try
            If action_initiated Then ' Do this only if this transaction was initiated by this proc
                CommitTransaction(Nothing)
            End If
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Managers registered here are flushed by InitUndoStack; null and duplicate entries are
    ''' ignored.
    ''' </summary>
    Private commandManagers As List(Of CommandManager) = New List(Of CommandManager)
    Public Sub AddCommandManager(commandManager As CommandManager)
        If commandManager IsNot Nothing Then
            ' Add to list only if not already present
            If Not commandManagers.Contains(commandManager) Then
                commandManagers.Add(commandManager)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removing a null or unregistered manager does nothing.
    ''' </summary>
    Public Sub RemoveCommandManager(commandManager As CommandManager)
        If commandManager IsNot Nothing Then
            ' Remove from list only if present
            If commandManagers.Contains(commandManager) Then
                commandManagers.Remove(commandManager)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing before any named transaction has started; after that, even after commit, it
    ''' returns the last started transaction's position info.
    ''' </summary>
    Public Function GetPositionInfoOfCurrentTransaction() As PositionInfo
        If CurrentTransaction IsNot Nothing Then
            Return CurrentTransaction.PositionInfo
        End If

        Return Nothing
    End Function

End Class
