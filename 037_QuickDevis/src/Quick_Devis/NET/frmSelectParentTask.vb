' Asks the user which of two given tasks in the estimate's current progress statement should be
' the parent, preselecting a default, and returns the chosen hex index in SelectedTask. The
' constructor keeps both candidate indexes and the default and takes the estimate from the calling
' frmEstimate. The Load handler fetches the rows, labels each as "label - description" and keeps
' in Labels the mapping from display text back to hex index. OK converts the selected text through
' Labels and closes with OK; Cancel, or finding fewer than two rows, closes with Cancel.
Imports System.Windows.Forms
Imports System.Data.SQLite

Namespace Quick_Devis.NET
Public Class frmSelectParentTask

    Dim Task1 As String
    Dim Task2 As String
    ''' <summary>
    ''' Hex index of the row to preselect; a value matching neither task leaves the list without a
    ''' selection.
    ''' </summary>
    Dim Defaulttask As String
    Dim estimate As QDAPI.Estimate
    Dim clboq As clBoq
    Dim Labels As New Dictionary(Of String, String)
    Public SelectedTask As String = ""

    Public Sub New(ByVal Task1 As String, ByVal Task2 As String, ByVal DefaultTask As String, ByVal frmestimate As frmEstimate)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez les initialisations après l'appel InitializeComponent().
        Me.Task1 = Task1
        Me.Task2 = Task2
        Me.Defaulttask = DefaultTask
        estimate = frmestimate.MatchingEstimate
        clboq = frmestimate.clBoq

    End Sub

    Private Sub frmSelectLinkedTask_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Only the rows of Task1 and Task2 are fetched, listed in their on-screen order.
        Dim sqlReq As New SQLiteCommand("Select BoQHexIndex, BoQLabel, BoQDataMemo From BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BoQHexIndex IN (@Task1, @Task2) Order By BoQPOsOnScreen", estimate.EstimateConnection)
        sqlReq.Parameters.AddWithValue("@Task1", Task1)
        sqlReq.Parameters.AddWithValue("@Task2", Task2)

        Dim adapt As New SQLiteDataAdapter(sqlReq)
        Dim dataT As New DataTable

        adapt.Fill(dataT)
        adapt.Dispose()
        sqlReq.Dispose()

        Dim TaskLabels As New Dictionary(Of String, String)

        Dim Indext As Integer = 1
        Dim DefaultTaskLabel As String = ""

        For Each DR As DataRow In dataT.Rows
            Dim index As String = DR("BoQHexIndex").ToString
            Dim Label As String = DR("BoQLabel").ToString
            Dim desig As String = ""

            Dim Bytes() As Byte = If(IsDBNull(DR("BoQDataMemo")), Nothing, DR("BoQDataMemo"))
            If Bytes IsNot Nothing Then
                desig = QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(QDAPI.BlobManager.GetBoqTaskImage(Bytes).BoQTaskBuffer(0).Description, "")
            End If

            Dim LabelForUI As String = Label & " - " & desig

            If Not Labels.ContainsKey(LabelForUI) Then
                Labels.Add(LabelForUI, index)
                ' The default's label is recorded exactly as it is added, including any suffix, so
                ' selecting by text later finds it.
                If index = Defaulttask Then DefaultTaskLabel = LabelForUI
            Else
                ' Indext is the row's position, so two identical labels are shown as "X" and "X
                ' (2)".
                Labels.Add(LabelForUI & " (" & Indext & ")", index)
                If index = Defaulttask Then DefaultTaskLabel = LabelForUI & " (" & Indext & ")"
            End If

            Indext = Indext + 1

        Next

        ' Fewer than two rows leaves no choice to offer, for example when one of the tasks is not
        ' in this progress statement.
        If Labels.Count > 1 Then

            Dim keys(Labels.Count - 1) As String
            Labels.Keys.CopyTo(keys, 0)

            ListBox1.Items.AddRange(keys)

            If DefaultTaskLabel <> "" Then
                ListBox1.SelectedItem = DefaultTaskLabel
            End If

        Else

            Me.DialogResult = DialogResult.Cancel
            Me.Close()

        End If

        btnOK.Select()

    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' Without a default, nothing may be selected; OK then does nothing and the dialog stays
        ' open.
        If ListBox1.SelectedItem Is Nothing Then Exit Sub
        SelectedTask = Labels(ListBox1.SelectedItem)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
End Class
End Namespace
