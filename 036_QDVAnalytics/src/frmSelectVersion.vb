''' <summary>
''' A dialog that lists the versions of a QDAPI estimate and lets the user pick one row, or several
''' rows once checkboxes are switched on. The list is filled on the first timer tick after Load.
''' SelectIt reads the chosen rows, fills the two public fields and closes the form. The caller
''' reads _MultipleSelectedVersions and _SelectedAsText after the form closes. Button2 closes the
''' form without calling SelectIt, so on a fresh form both fields keep their initial empty values.
''' </summary>
Public Class frmSelectVersion
    Private _Estimate As QDAPI.Estimate
    ''' <summary>
    ''' Holds the version IDs parsed from column 0 of the chosen rows. SelectIt clears it before
    ''' checking the selection, so a failed attempt also leaves it empty.
    ''' </summary>
    Public _MultipleSelectedVersions As New List(Of Integer)
    Public _SelectedAsText As String = "" 'Will return something like 'votre 3 itération'

    ''' <summary>
    ''' AllowCheckBoxes only shows or hides the toggle. The ListView's checkbox mode changes only in
    ''' CheckBoxAllowMultiple_CheckedChanged.
    ''' </summary>
    Public Sub New(Estimate As QDAPI.Estimate, AllowCheckBoxes As Boolean)
        InitializeComponent()
        _Estimate = Estimate

        If AllowCheckBoxes Then
            Me.CheckBoxAllowMultiple.Visible = True
        Else
            Me.CheckBoxAllowMultiple.Visible = False
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        SelectIt()
    End Sub

    ''' <summary>
    ''' The branch depends on whether the ListView shows checkboxes. Column 0 holds the ID, column 1
    ''' the letter and column 2 the type text written by Timer1_Tick. On success the form closes; on
    ''' an empty selection the form stays open.
    ''' </summary>
    Private Sub SelectIt()
        _MultipleSelectedVersions.Clear()
        If ListViewMyReports.CheckBoxes Then
            If ListViewMyReports.CheckedItems.Count > 0 Then
                Dim temp As String = ""
                For Each it As ListViewItem In ListViewMyReports.CheckedItems
                    Dim ver As Integer = CInt(it.Text)
                    _MultipleSelectedVersions.Add(ver)
                    ' Letters are gathered with "|" as a separator, then split and sorted, so the
                    ' order of checking does not matter. For example, checking C and then A gives
                    ' "C|A", which becomes "A+C".
                    If temp = "" Then temp = it.SubItems(1).Text Else temp = temp & "|" & it.SubItems(1).Text
                Next
                Dim bufArr As String() = Split(temp, "|")
                Array.Sort(bufArr)
                temp = ""
                For i As Integer = 0 To bufArr.Length - 1
                    If temp = "" Then temp = bufArr(i) Else temp = temp & "+" & bufArr(i)
                Next
                If ListViewMyReports.CheckedItems.Count > 1 Then
                    _SelectedAsText = String.Format(My.Resources.Versions, temp)
                Else
                    ' With exactly one checked row, the type text is compared with the same
                    ' resource strings used when filling the list. If none matches,
                    ' _SelectedAsText keeps its earlier value.
                    Dim vType As String = ListViewMyReports.CheckedItems.Item(0).SubItems(2).Text
                    Select Case vType
                        Case My.Resources.Estimate
                            _SelectedAsText = String.Format(My.Resources.EstimateAndID, ListViewMyReports.CheckedItems.Item(0).SubItems(1).Text)
                        Case My.Resources.Progress
                            _SelectedAsText = String.Format(My.Resources.ProgressAndID, ListViewMyReports.CheckedItems.Item(0).SubItems(1).Text)
                        Case My.Resources.Version
                            _SelectedAsText = String.Format(My.Resources.VersionID, ListViewMyReports.CheckedItems.Item(0).SubItems(1).Text)
                        Case My.Resources.Unknown
                            _SelectedAsText = My.Resources.CurrentActiveVersion
                    End Select
                End If
            Else
                MsgBox(My.Resources.MustCheckSomeVersions, MsgBoxStyle.Exclamation, My.Resources.MustCheckVersions)
                Return
            End If
        Else
            If ListViewMyReports.SelectedItems.Count > 0 Then
                Dim ver As Integer = CInt(ListViewMyReports.SelectedItems.Item(0).Text)
                _MultipleSelectedVersions.Add(ver)
                ' ID 0 maps straight to the current active version text, whatever the type column
                ' says.
                If ver = 0 Then
                    _SelectedAsText = My.Resources.CurrentActiveVersion
                Else
                    Dim vType As String = ListViewMyReports.SelectedItems.Item(0).SubItems(2).Text
                    Select Case vType
                        Case My.Resources.Estimate
                            _SelectedAsText = String.Format(My.Resources.EstimateAndID, ListViewMyReports.SelectedItems.Item(0).SubItems(1).Text)
                        Case My.Resources.Progress
                            _SelectedAsText = String.Format(My.Resources.ProgressAndID, ListViewMyReports.SelectedItems.Item(0).SubItems(1).Text)
                        Case My.Resources.Version
                            _SelectedAsText = String.Format(My.Resources.VersionID, ListViewMyReports.SelectedItems.Item(0).SubItems(1).Text)
                        Case My.Resources.Unknown
                            _SelectedAsText = My.Resources.CurrentActiveVersion
                    End Select
                End If
            Else
                Beep()
                Return
            End If
        End If
        Me.Close()
    End Sub

    Private Sub frmSelectVersion_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Filling is deferred to Timer1 so that GetFullVersionsInfo runs only after Load has
        ' returned.
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Disabling the timer first makes the tick body run only once.
        Timer1.Enabled = False

        'Populate estimate
        Dim VersionsInfo As Dictionary(Of Integer, QDAPI.Estimate.VersionInfo) = _Estimate.GetFullVersionsInfo

        ListViewMyReports.Items.Clear()
        For Each VersionInfo As QDAPI.Estimate.VersionInfo In VersionsInfo.Values
            Dim currentItem As ListViewItem = Nothing

            ' The order of the sub-items must match the indices that SelectIt reads. If
            ' VersionType matches none of the four cases, no type column is added, and the opening
            ' comment lands in column 2.
            currentItem = ListViewMyReports.Items.Add(VersionInfo.ID.ToString)
            currentItem.SubItems.Add(VersionInfo.Letter.ToString)
            Select Case VersionInfo.VersionType
                Case QDAPI.Estimate.TypeOfVersion.Estimate
                    currentItem.SubItems.Add(My.Resources.Estimate)
                Case QDAPI.Estimate.TypeOfVersion.Progress
                    currentItem.SubItems.Add(My.Resources.Progress)
                Case QDAPI.Estimate.TypeOfVersion.Version
                    currentItem.SubItems.Add(My.Resources.Version)
                Case QDAPI.Estimate.TypeOfVersion.Unknown
                    currentItem.SubItems.Add(My.Resources.Unknown)
            End Select
            currentItem.SubItems.Add(VersionInfo.OpeningComment)
            currentItem.SubItems.Add(VersionInfo.ClosingComment)

        Next

        ' Preselecting the first row gives single-select mode a default choice.
        If ListViewMyReports.Items.Count > 0 Then
            ListViewMyReports.SelectedItems.Clear()
            ListViewMyReports.Items(0).Selected = True
        End If
        ListViewMyReports.Focus()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Double-click confirms the choice only in single-select mode. In checkbox mode the user must
    ''' use Button1.
    ''' </summary>
    Private Sub ListViewMyReports_DoubleClick(sender As Object, e As EventArgs) Handles ListViewMyReports.DoubleClick
        If ListViewMyReports.CheckBoxes = False Then
            If ListViewMyReports.SelectedItems.Count > 0 Then
                SelectIt()
            Else
                Beep()
            End If
        End If
    End Sub

    ''' <summary>
    ''' This toggle decides which branch SelectIt takes.
    ''' </summary>
    Private Sub CheckBoxAllowMultiple_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxAllowMultiple.CheckedChanged
        If Me.CheckBoxAllowMultiple.Checked Then
            Me.ListViewMyReports.CheckBoxes = True
        Else
            Me.ListViewMyReports.CheckBoxes = False
        End If
    End Sub
End Class
