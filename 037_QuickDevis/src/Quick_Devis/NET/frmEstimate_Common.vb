' Creates new tasks in the estimate's bill of quantities from either a hex task index or a tree
' node. The index overloads resolve the node with GetNodeWithItsTaskIndex and pass it to the node
' overloads. CreateNewTask then checks the selection and the license task limit, unprotects the
' BoQ, and creates the task inside an undo transaction. It then updates the BoQ sheet and tree
' view, restores protection in a Finally block and recomputes. Any refusal, unresolved index or
' failure yields an empty string instead of a task index.
Imports System.Diagnostics
Imports LorsaTro.Common
Imports System.Math
Imports MelneRia
Imports PdfLibrary.Common
Imports SpreadsheetGear.Windows.Forms
Imports System.Deployment.Application
Imports System.Data.SQLite

Namespace Quick_Devis.NET
Partial Public Class frmEstimate
#Region "Common Legacy Code"

#Region "Create New (Sub)Task"

    ''' <summary>
    ''' Returns True, after warning the user, when inserting NrRowsToInsert rows would pass the task
    ''' cap for the licence. The cap is 256 for Lite and 1024 for Std. The check is skipped for
    ''' licence versions at or above QDV7Version and for licences that match neither cap.
    ''' </summary>
    Private Function CheckTaskLimitReached(NrRowsToInsert As Integer) As Boolean
        If MyAPI.Mainform.Version < LicenseVersion.QDV7Versions.QDV7Version Then
            ' The highest BoQPosOnScreen within the current progress statement stands for the
            ' number of tasks already present.
            Dim TasksCommand As New SQLiteCommand("Select Max(BoQPosOnScreen) From BoQ Where ProgressStatementItBelongs = @ProgressStatement", _
                                                  MatchingEstimate.EstimateConnection)
            TasksCommand.Parameters.AddWithValue("@ProgressStatement", MatchingEstimate.ProgressStatement)
            Dim TasksInBOQ = CInt(TasksCommand.ExecuteScalar)

            ' The cap shrinks by NrRowsToInsert minus one. With 1 row, a Lite licence is blocked
            ' once the maximum reaches 256. With 3 rows, it is blocked from 254.
            If TasksInBOQ >= 256 - (NrRowsToInsert - 1) AndAlso MyAPI.Mainform.Version = LicenseVersion.QDV7Versions.QDV7Lite Then
                ' Task Limit reached
                MsgBox(My.Resources.Resources.TasksLimitedTo256, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Return True

            ElseIf TasksInBOQ >= 1024 - (NrRowsToInsert - 1) AndAlso MyAPI.Mainform.Version = LicenseVersion.QDV7Versions.QDV7Std Then
                ' Task Limit reached
                MsgBox(My.Resources.Resources.TasksLimitedTo1024, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Uses the selected tree node when HexIndex is empty. Otherwise it finds the node with that
    ''' task index and returns "" if none is found.
    ''' </summary>
    Public Function CreateNewTask(ByVal HexIndex As String) As String Implements QDAPI.IMacrosFrmEstimate.CreateNewTask
        If HexIndex = "" Then
            Return CreateNewTask() ' CurrentNode := nothing
        Else
            Dim FoundNode As Boolean
            Dim ParentNode = GetNodeWithItsTaskIndex(TreeView1.Nodes(0), HexIndex, FoundNode)
            If ParentNode IsNot Nothing Then
                Return CreateNewTask(ParentNode)
            End If
        End If

        Return ""
    End Function

    Public Function CreateNewTask( _
                                        Optional CurrentNode As TreeNode = Nothing, _
                                        Optional DoNotAlterUndoRedoStack As Boolean = False) As String

        stopWatch = Stopwatch.StartNew()

        ' If no node is passed, the selected node is used. The root cannot be used, and having no
        ' selection also ends with a warning and "".
        If CurrentNode Is Nothing Then
            If TreeView1.SelectedNode IsNot Nothing Then
                CurrentNode = TreeView1.SelectedNode
                If CurrentNode Is TreeView1.Nodes(0) Then
                    ' Can not create task at root - please first create at least one task in BoQ
                    MsgBox(My.Resources.Resources.Estimate_Msg_CannotCreateAtRoot, _
                           MsgBoxStyle.Exclamation + MsgBoxStyle.ApplicationModal, _
                           My.Resources.Resources.General_Warning)
                    Return ""
                End If
            Else
                ' Select a task first
                MsgBox(My.Resources.Resources.Estimate_Msg_SelectATaskFirst, _
                       MsgBoxStyle.Exclamation + MsgBoxStyle.ApplicationModal, _
                       My.Resources.Resources.General_Warning)
                Return ""
            End If
        End If

        If CheckTaskLimitReached(1) Then Return ""

        Dim ParentNode As TreeNode = CurrentNode.Parent
        Dim InsertToLevel = 0
        If ParentNode Is Nothing Then ParentNode = TreeView1.Nodes(0)
        ' The level comes from the last five characters of the tag, parsed as an integer, plus 2.
        ' A parent tag ending "00001" gives InsertToLevel 3, and the root node stands in when the
        ' current node has no parent.
        InsertToLevel = CInt(Microsoft.VisualBasic.Right(CStr(ParentNode.Tag), 5)) + 2
        ' The first 24 characters of the current node's tag are the task index passed to the undo
        ' layer as the insertion point.
        Dim ParentTaskIndex As String = Microsoft.VisualBasic.Left(CStr(CurrentNode.Tag), 24)
        Dim CurrentNodeText As String = CurrentNode.Text
        Dim InsertFromLevel As Integer = CInt(Microsoft.VisualBasic.Right(CStr(CurrentNode.Tag), 5)) + 2
        Dim strNewTaskIndex As String = ""

        ' FromTaskManagement stays True and the tree stays disabled while the task is built. The
        ' Finally block clears the flag and re-protects the BoQ.
        Me.FromTaskManagement = True
        TreeView1.Enabled = False

        UnprotectBOQ()

        Try
            ' With DoNotAlterUndoRedoStack, the transaction starts with an empty description
            ' instead of one naming the current task.
            If DoNotAlterUndoRedoStack Then
                Me.clUndo.BeginTransaction("")
            Else
                Me.clUndo.BeginTransaction(String.Format(My.Resources.Resources.Undo_CreateNewTask, CurrentNodeText))
            End If

            Dim ErrorOccured As Boolean = False
            Try
                strNewTaskIndex = Me.clUndo.CreateNewTask(ParentTaskIndex)
            Catch ex As QDAPI.QDAPIException
                Me.clUndo.RollBackTransaction()
                ErrorOccured = True
                ' A QDAPIException carrying error number 30206 is rolled back without showing a
                ' message. Every other failure is reported and rolled back.
                If Not ex.ContainsErrorNumber(30206) Then
                    MyError(ex)
                End If
            Catch ex As Exception
                MyError(ex)
                ErrorOccured = True
                Me.clUndo.RollBackTransaction()
            End Try

            If Not ErrorOccured Then
                ' Only after the commit are the BoQ sheet, the expanded options and the tree view
                ' updated to show the new task. The new task is then selected in the tree.
                Me.clUndo.CommitTransaction()

                Me.clBoq.NewTaskCreated(InsertFromLevel, _
                                        InsertToLevel, _
                                        ParentTaskIndex, _
                                        strNewTaskIndex)

                clBoq.MoveOptionsInExpanded(strNewTaskIndex)

                AdaptTreeView()
                RepaintTreeViewAndSelectTask(strNewTaskIndex, MatchingEstimate.AutoNumbering, Nothing)

                ' Focus returns to the BoQ sheet only when WhereAmI reports "A" or "B".
                Select Case WhereAmI(False, False)

                    Case "A", "B" 'BoQ
                        Me.wbViewBoQ.Focus()

                End Select

            Else
                strNewTaskIndex = ""

            End If

        Catch ex As Exception
            MyError(ex)

        Finally

            ProtectBOQ()

            FromTaskManagement = False

            AdaptTreeView()
        End Try


        ' Runs after the Finally block, so a recompute is attempted whether or not creation
        ' succeeded.
        ComputeAllIfNeeded()

        Return strNewTaskIndex

    End Function

    ''' <summary>
    ''' Same resolution as the index overload of CreateNewTask: an empty HexIndex means the node
    ''' overload uses its own default, and an index that matches no node returns "".
    ''' </summary>
    Public Function CreateNewSubTask(ByVal HexIndex As String) As String Implements QDAPI.IMacrosFrmEstimate.CreateNewSubTask
        If HexIndex = "" Then
            Return CreateNewSubTask() ' CurrentNode := nothing
        Else
            Dim FoundNode As Boolean
            Dim ParentNode As TreeNode = GetNodeWithItsTaskIndex(TreeView1.Nodes(0), HexIndex, FoundNode)
            If ParentNode IsNot Nothing Then
                Return CreateNewSubTask(ParentNode)
            End If
        End If
        Return ""
    End Function

#End Region

#End Region

    
End Class
End Namespace
