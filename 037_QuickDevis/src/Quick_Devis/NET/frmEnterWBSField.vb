' Dialog in which the user picks one breakdown column of the estimate's WBS workbook and, where it
' applies, a progress version; the caller reads the public fields afterwards. The constructor
' stores the usage, fills the progress list for that usage and then builds the field list. The
' field list is rebuilt on every progress change. It scans the header rows of the second WBS
' worksheet and, for a report on the active version, first collects the references already used in
' the report sheet so those columns can be left out.
Namespace Quick_Devis.NET
Public Class frmEnterWBSField

    Public Enum _Usage
        ForReport
        ForOverhead
        ForExpandedWBS
    End Enum
    ''' <summary>
    ''' Results for the caller, set only when OK passes validation: the chosen column index or
    ''' negative pseudo-field code, and the progress level.
    ''' </summary>
    Public BreakdownField As Integer = 0
    Public ProgressLevel As Integer = 0

    Private estimate As QDAPI.Estimate
    ''' <summary>
    ''' Maps each label shown in the field list to its column index, or to a negative code for the
    ''' overhead-only pseudo-fields.
    ''' </summary>
    Private BreakdownFields As New Dictionary(Of String, Integer)
    Private Usage As _Usage = _Usage.ForReport
    ''' <summary>
    ''' Numeric references read from row 1 of the report sheet; BoQ columns with one of these
    ''' references are left out of the list.
    ''' </summary>
    Private References As New List(Of Integer)
    Private ReportSheet As SpreadsheetGear.IWorksheet
    Public Sub New(estimate As QDAPI.Estimate, Usage As _Usage, Optional ByVal ReportSheet As SpreadsheetGear.IWorksheet = Nothing)
        Me.Usage = Usage
        Me.ReportSheet = ReportSheet
        InitializeComponent()
        Me.estimate = estimate
        MyLoad()
    End Sub

    Private Sub MyLoad()
        Select Case Usage
            Case _Usage.ForOverhead
                ' No progress versions are offered for overhead, so the list stays empty and OK
                ' later turns the missing selection into level 0.
                Me.cmbProgress.Enabled = False

            Case _Usage.ForReport
                Me.cmbProgress.Items.Add(My.Resources.Resources.ActiveVersion)
                Me.cmbProgress.Items.Add(My.Resources.Resources.BoQXLS_Estimate)
                ' Older versions are offered as the strings "-1" through "-20", which OK converts
                ' back to integers.
                For i = -1 To -20 Step -1
                    Me.cmbProgress.Items.Add(i.ToString)
                Next
                ' Setting the selection raises SelectedIndexChanged, which already rebuilds the
                ' field list once before MyLoad rebuilds it again.
                Me.cmbProgress.SelectedItem = Me.cmbProgress.Items(0)

            Case _Usage.ForExpandedWBS
                Me.cmbProgress.Items.Add(My.Resources.Resources.BoQXLS_Estimate)
                For i = -1 To -20 Step -1
                    Me.cmbProgress.Items.Add(i.ToString)
                Next
                Me.cmbProgress.SelectedItem = Me.cmbProgress.Items(0)
        End Select
        AdaptBreakdownFields()
    End Sub

    Private Sub AdaptBreakdownFields()
        ' The previous choice is kept so that it can be selected again if it still appears after
        ' the rebuild.
        Dim NewSelectedItem As String = CStr(Me.cmbBreakdownField.SelectedItem)
        Me.cmbBreakdownField.Items.Clear()
        Me.References.Clear()
        Me.BreakdownFields.Clear()

        ' Report-sheet columns are read only when a report on the active version is being built.
        ' The scan stops at the first column whose row-0 header is blank.
        If Usage = _Usage.ForReport AndAlso ReportSheet IsNot Nothing AndAlso Me.cmbProgress.SelectedItem = My.Resources.Resources.ActiveVersion Then
            For i = 26 To 255
                If ReportSheet.Cells(0, i).Text = "" Then
                    'Ici si il n'y a pas de ref BoQ par exemple
                    Exit For
                Else
                    If ReportSheet.Cells(1, i).ValueType = SpreadsheetGear.ValueType.Number Then
                        Dim j = CInt(ReportSheet.Cells(1, i).Value)
                        If Not References.Contains(j) Then
                            References.Add(j)
                        End If
                    End If
                End If
            Next
        End If

        Dim BoQ As SpreadsheetGear.IWorksheet = Nothing

        ' Index 1 is the second worksheet of the WBS workbook.
        BoQ = estimate.GetWBSWorkbook().Worksheets(1)
        Select Case Usage
            Case _Usage.ForOverhead
                ' These pseudo-fields have no column, so they get negative codes that cannot clash
                ' with real column indexes.
                Me.BreakdownFields.Add("Free field", -1)
                Me.BreakdownFields.Add("IsMinute", -2)
                Me.BreakdownFields.Add("IsOption", -3)
                Me.BreakdownFields.Add("Level", -4)
                Me.BreakdownFields.Add("HexIndex", -5)
        End Select


        ' Condensed columns whose row-1 value is above this limit are dropped: 8 in the Classic
        ' and IDIQ quantitative modes, 16 otherwise.
        Dim LabelLine As Integer
        Select Case estimate.IdiqMode
            Case QDAPI.Estimate.IdiqModeKind.Classic, QDAPI.Estimate.IdiqModeKind.IDIQ_Quantitative

                LabelLine = 8
            Case Else
                LabelLine = 16
        End Select


        For i = 26 To 255
            If BoQ.Cells(0, i).Text = "" Then
                'Ici si il n'y a pas de ref BoQ par exemple
                Exit For
            Else
                ' The label is the merged text of row 10, plus the row-11 text when present, e.g.
                ' "Lot/Sub". The column reference is then appended, so labels of different columns
                ' stay distinct keys.
                Dim FieldLabel As String = BoQ.Cells(10, i).MergeArea(0, 0).Text
                If BoQ.Cells(11, i).Text <> "" Then
                    FieldLabel = FieldLabel & "/" & BoQ.Cells(11, i).Text
                End If

                If FieldLabel <> "" Then
                    If BoQ.Cells(0, i).Text <> "Condensed" OrElse Not (BoQ.Cells(1, i).Value > LabelLine) Then
                        Dim j = CInt(BoQ.Cells(1, i).Value)
                        If Not References.Contains(j) Then
                            ' Columns whose header starts with "Expanded" are offered only for
                            ' overhead.
                            If Usage = _Usage.ForOverhead OrElse Not BoQ.Cells(0, i).Text.StartsWith("Expanded") Then
                                FieldLabel = FieldLabel & " (Col: " & QDAPI.Common.GetColumnAsLetters(i) & ")"
                                Me.BreakdownFields.Add(FieldLabel, i)
                            End If
                        End If
                    End If
                End If
            End If
        Next
        Me.cmbBreakdownField.Items.AddRange(Me.BreakdownFields.Keys.ToArray)
        ' The blank entry acts as "nothing selected" and is the fallback selection.
        Me.cmbBreakdownField.Items.Add("")
        If NewSelectedItem IsNot Nothing AndAlso Me.cmbBreakdownField.Items.Contains(NewSelectedItem) Then
            Me.cmbBreakdownField.SelectedItem = NewSelectedItem
        Else
            Me.cmbBreakdownField.SelectedItem = ""
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' OK stays open with a warning when nothing is chosen or when the label is no longer in
        ' the dictionary.
        If Me.cmbBreakdownField.SelectedItem <> "" Then
            Dim s As String = CStr(cmbBreakdownField.SelectedItem)
            If BreakdownFields.ContainsKey(s) AndAlso s <> "" Then
                BreakdownField = BreakdownFields(s)
            Else
                MdlCommonQDV.MsgBox(My.Resources.Resources.CannotCloseDialogWithInvalidReferences, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                Exit Sub
            End If
        Else
            MdlCommonQDV.MsgBox(My.Resources.Resources.Overhead_Msg_BreakdownFieldMustBeSelected, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
            Exit Sub
        End If

        ' The Active version maps to 0 and the estimate maps to 1. Any other entry is one of the
        ' "-n" strings, e.g. "-3" gives -3. With an empty list the selection is Nothing, and
        ' CInt(Nothing) gives 0.
        Select Case Me.cmbProgress.SelectedItem
            Case My.Resources.Resources.ActiveVersion
                ProgressLevel = 0
            Case My.Resources.Resources.BoQXLS_Estimate
                ProgressLevel = 1
            Case Else
                ProgressLevel = CInt(Me.cmbProgress.SelectedItem)
        End Select
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cmbProgress_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbProgress.SelectedIndexChanged
        ' Changing the version can change which report references are excluded, so the field list
        ' is rebuilt.
        AdaptBreakdownFields()
    End Sub
End Class
End Namespace
