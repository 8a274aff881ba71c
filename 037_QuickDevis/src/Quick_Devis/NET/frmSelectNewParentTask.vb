' Lets the user pick one of the child tasks linked to a given parent task in the estimate's
' current progress statement, and returns the chosen task's hex index in SelectedTask. The Load
' handler queries the BoQ table and fills Labels, which maps each displayed text back to its hex
' index. OK reads the selected text back through Labels, so the caller should read SelectedTask
' only after a DialogResult of OK.
Imports System.Windows.Forms
Imports System.Data.SQLite

Namespace Quick_Devis.NET
Public Class frmSelectNewParentTask

    Dim ParentTask As String
    Dim estimate As QDAPI.Estimate
    Dim clboq As clBoq
    ''' <summary>
    ''' Maps display text to BoQHexIndex; keys are kept unique so the list box text alone identifies
    ''' the task.
    ''' </summary>
    Dim Labels As New Dictionary(Of String, String)
    Public SelectedTask As String = ""

    Public Sub New(ByVal ParentTask As String, ByVal frmestimate As frmEstimate)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez les initialisations après l'appel InitializeComponent().
        Me.ParentTask = ParentTask
        estimate = frmestimate.MatchingEstimate
        clboq = frmestimate.clBoq

    End Sub

    Private Sub frmSelectLinkedTask_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Children are rows whose BoQLinkedToParent equals the parent, minus any row linked to its
        ' own index, ordered as they appear on screen.
        Dim sqlReq As New SQLiteCommand("Select BoQHexIndex, BoQLabel, BoQDataMemo From BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BoQLinkedToParent = @ParentTask AND BoQHexIndex <> BoQLinkedToParent Order By BoQPOsOnScreen", estimate.EstimateConnection)
        sqlReq.Parameters.AddWithValue("@ParentTask", ParentTask)

        Dim adapt As New SQLiteDataAdapter(sqlReq)
        Dim dataT As New DataTable

        adapt.Fill(dataT)
        adapt.Dispose()
        sqlReq.Dispose()

        Dim TaskLabels As New Dictionary(Of String, String)

        Dim Indext As Integer = 1

        For Each DR As DataRow In dataT.Rows
            Dim index As String = DR("BoQHexIndex").ToString
            Dim Label As String = DR("BoQLabel").ToString

            Dim desig As String = ""

            ' A null memo leaves desig empty, giving a label such as "A1 - "; otherwise the text
            ' comes from the description of the first task buffer.
            Dim Bytes() As Byte = If(IsDBNull(DR("BoQDataMemo")), Nothing, DR("BoQDataMemo"))
            If Bytes IsNot Nothing Then
                desig = QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(QDAPI.BlobManager.GetBoqTaskImage(Bytes).BoQTaskBuffer(0).Description, "")
            End If

            Dim LabelForUI As String = Label & " - " & desig

            ' Indext counts every row, not only duplicates, so if rows 1 and 3 share a label the
            ' third one is shown as "label (3)".
            If Not Labels.ContainsKey(LabelForUI) Then
                Labels.Add(LabelForUI, index)
            Else
                Labels.Add(LabelForUI & " (" & Indext & ")", index)
            End If

            Indext = Indext + 1

        Next

        ' With zero or one child there is nothing to choose, so the dialog cancels itself during
        ' Load.
        If Labels.Count > 1 Then

            Dim keys(Labels.Count - 1) As String
            Labels.Keys.CopyTo(keys, 0)

            ListBox1.Items.AddRange(keys)
            ListBox1.SelectedIndex = 0

        Else

            Me.DialogResult = DialogResult.Cancel
            Me.Close()

        End If

        btnOK.Select()

    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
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
