' Lists the tasks that share the current task's parent in the current progress statement, and
' moves the estimate's grid to whichever one the user picks. The constructor keeps the task index
' and takes the estimate and BoQ handler from the owning form. Load fills Labels with unique
' display titles mapped to hex indexes and preselects the current task. Picking a list item looks
' up that task's screen position and calls NavigateToTaskAndRow. The parent button reselects the
' row whose hex index equals its own linked-parent value.
Imports System.Data.SQLite
Namespace Quick_Devis.NET
Public Class frmSelectLinkedTask

    Dim TaskIndex As String = ""
    Dim estimate As QDAPI.Estimate
    Dim clboq As clBoq
    ''' <summary>
    ''' Maps each display title to its BoQ hex index, so a list selection can be turned back into a
    ''' task.
    ''' </summary>
    Dim Labels As New Dictionary(Of String, String)
    Dim Parent As String = ""
    Dim SelectedTask As String = ""

    Public Sub New(ByVal TaskIndex As String, frmestimate As frmEstimate)
        MyBase.New()
        Me.TaskIndex = TaskIndex
        estimate = frmestimate.MatchingEstimate
        clboq = frmestimate.clBoq

        'This method is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub frmSelectLinkedTask_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim ParentTask As String = estimate.GetParentTask(TaskIndex)

        ' Every returned row has BoQLinkedToParent equal to ParentTask, so the row whose hex index
        ' matches it is the parent itself.
        Dim Command As New SQLiteCommand("Select BoQLinkedToParent, BoQHexIndex, BoQLabel, BoQDataMemo From BoQ Where ProgressStatementItBelongs = @ProgressStatement AND BoQLinkedToParent = @ParentTask", estimate.EstimateConnection)
        Command.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
        Command.Parameters.AddWithValue("@ParentTask", ParentTask)
        Dim da As New SQLiteDataAdapter(Command)
        Dim dt As New DataTable
        da.Fill(dt)

        Dim index As Integer = 1

        Dim SelectTrouve As String = ""

        For Each Tuple As DataRow In dt.Rows
            Dim _BoqLinkedToParent As String = Tuple("BoQLinkedToParent").ToString
            Dim _BoqHexIndex As String = Tuple("BoQHexIndex").ToString
            Dim _BoQLabel As String = Tuple("BoQLabel").ToString
            Dim _Description As String = ""
            Dim _BoQDataMemo As Byte()
            ' A null memo leaves the description empty, so the title ends in " - ".
            If Not IsDBNull(Tuple("BoQDataMemo")) Then _BoQDataMemo = Tuple("BoQDataMemo") Else _BoQDataMemo = Nothing

            If _BoQDataMemo IsNot Nothing Then
                _Description = QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(QDAPI.BlobManager.GetBoqTaskImage(_BoQDataMemo).BoQTaskBuffer(0).Description, "")
            End If

            Dim Title As String = _BoQLabel & " - " & _Description

            ' Titles must be unique keys, so a repeated title gets the row counter appended: if
            ' rows 1 and 3 are both "A - x", row 3 is listed as "A - x (3)".
            If Not Labels.ContainsKey(Title) Then
                Labels.Add(Title, _BoqHexIndex)
                If _BoqHexIndex = TaskIndex Then
                    SelectTrouve = Title
                End If
                If _BoqHexIndex = _BoqLinkedToParent Then
                    Parent = Title
                End If
            Else
                Labels.Add(Title & " (" & index & ")", _BoqHexIndex)
                If _BoqHexIndex = TaskIndex Then
                    SelectTrouve = Title & " (" & index & ")"
                End If
                If _BoqHexIndex = _BoqLinkedToParent Then
                    Parent = Title & " (" & index & ")"
                End If
            End If
            index = index + 1
        Next

        ' With one entry or none there is nothing to choose between, so the form closes during
        ' Load.
        If Labels.Count > 1 Then
            Dim LabelsList(Labels.Count - 1) As String
            Labels.Keys.CopyTo(LabelsList, 0)
            ListBox1.Items.AddRange(LabelsList)
            If SelectTrouve <> "" Then
                ' Setting SelectedItem raises SelectedIndexChanged, so the preselected task is
                ' also navigated to at once.
                ListBox1.SelectedItem = SelectTrouve
            End If
        Else
            Me.Close()
        End If

    End Sub

    Private Sub btnReach_Click(sender As Object, e As EventArgs) Handles btnSelectParent.Click
        ListBox1.SelectedItem = Parent
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBox1.SelectedIndexChanged
        If ListBox1.SelectedItem Is Nothing Then Exit Sub
        ' The selected text is always a key of Labels because the list was filled from its keys.
        SelectedTask = Labels(ListBox1.SelectedItem)
        If SelectedTask <> "" Then
            ' The stored screen position plus one is passed as the row to NavigateToTaskAndRow; a
            ' missing or null result skips navigation.
            Using PosCommand As New SQLiteCommand("Select BOQPosOnScreen + 1 from BoQ Where ProgressStatementItBelongs = @ProgressStatement AND BoQHexIndex = @SelectedTask", estimate.EstimateConnection)
                PosCommand.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
                PosCommand.Parameters.AddWithValue("@SelectedTask", SelectedTask)
                Dim index As Object = PosCommand.ExecuteScalar()
                If index IsNot Nothing AndAlso Not IsDBNull(index) Then
                    clboq.NavigateToTaskAndRow(SelectedTask, CInt(index), -1, False, False)
                End If
            End Using
        End If
    End Sub

End Class
End Namespace
