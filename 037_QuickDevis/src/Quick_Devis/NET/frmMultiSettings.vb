' Manages the parts of a multi-part report through the estimate form's clMultiReports object: it
' lists the parts, adds, removes, reorders and renames them, and makes the selected part's report
' the estimate's active report. Each edit goes to clMultiReports first. RefreshList then rebuilds
' the list from GetSortedParts and reselects the active report, so rows are never edited in place.
' Each row's second subitem holds the part Guid, which every handler reads to find its part. The
' shared-settings check boxes only write back after Load has finished, which the Loaded flag
' tracks.
Namespace Quick_Devis.NET
Public Class frmMultiSettings
    Private MultiReport As clMultiReports
    ''' <summary>
    ''' Stays False while Load copies stored settings into the check boxes, so the CheckedChanged
    ''' events raised then neither write back nor resynchronise.
    ''' </summary>
    Private Loaded As Boolean = False
    Private Sub frmMultiSettings_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Clears the owner's reference to this dialog so it no longer points at a closed form.
        frmestimate.frmMultiSettings = Nothing
    End Sub

    Private Sub frmMultiSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' RefreshList may create a first part when none exist.
        Call RefreshList()
        chkOrientation.Checked = MultiReport.MultiReportSettings.CommonSettings.Orientation
        chkHeaders.Checked = MultiReport.MultiReportSettings.CommonSettings.HeadersAndFooters
        chkMargins.Checked = MultiReport.MultiReportSettings.CommonSettings.Margins
        chkCentering.Checked = MultiReport.MultiReportSettings.CommonSettings.Centering
        chkBlackWhite.Checked = MultiReport.MultiReportSettings.CommonSettings.BlackWhite
        chkLanguage.Checked = MultiReport.MultiReportSettings.CommonSettings.Language
        ' Set last so that the CheckedChanged events fired by the assignments above are ignored.
        Loaded = True
    End Sub
    Public Sub New(ByVal frmestimate As Quick_Devis.NET.frmEstimate)
        Me.frmestimate = frmestimate
        ' Shares the owner's clMultiReports instance, so every change made here acts on the
        ' estimate's own object.
        MultiReport = frmestimate.clMultiReports
        ' Cet appel est exige par le concepteur.
        InitializeComponent()
        ListView1.View = View.Details
        ListView1.LabelEdit = False
        ListView1.AllowColumnReorder = False
        ListView1.CheckBoxes = False
        ListView1.FullRowSelect = True
        ListView1.GridLines = False
        ListView1.Sorting = SortOrder.None
        ListView1.MultiSelect = False
        ListView1.HeaderStyle = ColumnHeaderStyle.None
        ListView1.HideSelection = False
        ' The single visible column, holding the part name, is sized to fill the list.
        ListView1.Columns(0).Width = ListView1.Width
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Clears and rebuilds every row in the order of GetSortedParts, with the name, Guid and
    ''' position of each part, then reselects the active report's row.
    ''' </summary>
    Friend Sub RefreshList()
        Dim NewItem As ListViewItem
        ListView1.Items.Clear()
        ' Guarantees at least one row; removing the last part is followed here by a new part being
        ' added.
        If MultiReport.NrParts = 0 Then
            MultiReport.AddPart()
        End If
        Dim Parts As Generic.SortedList(Of Integer, clMultiReports.PartInfo) = MultiReport.GetSortedParts
        For Each PartInfo As clMultiReports.PartInfo In Parts.Values
            NewItem = New ListViewItem(PartInfo.Name)
            ' Subitem 1 is the Guid that the selection, button and rename handlers use to address
            ' the part.
            NewItem.SubItems.Add(PartInfo.Guid)
            NewItem.SubItems.Add(CStr(PartInfo.Position))
            ListView1.Items.Add(NewItem)
        Next
        Call SelectActiveReport()

    End Sub
    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        MultiReport.AddPart()
        Call RefreshList()
    End Sub
    ''' <summary>
    ''' Selects the first row whose part report is the very same object (Is compares references) as
    ''' the estimate's clReports, and focuses the list; if none matches, nothing is selected.
    ''' </summary>
    Friend Sub SelectActiveReport()
        For Each LvItem As ListViewItem In ListView1.Items
            Dim PartGuid As String = LvItem.SubItems(1).Text
            If MultiReport.Reports.ContainsKey(PartGuid) AndAlso _
                MultiReport.Reports.Item(PartGuid).Report Is frmestimate.clReports Then
                ' Selecting raises ItemSelectionChanged, which sets that same report active again.
                LvItem.Selected = True
                ListView1.Select()
                Return
            End If
        Next
    End Sub
    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        ' MultiSelect is off, so the count is 0 or 1; with no selection the button does nothing.
        If ListView1.SelectedItems.Count = 1 Then
            Dim PartGuid As String = ListView1.SelectedItems(0).SubItems(1).Text
            MultiReport.RemovePart(PartGuid)
            Call RefreshList()
        End If
    End Sub
    Private Sub btnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUp.Click
        If ListView1.SelectedItems.Count = 1 Then
            Dim PartGuid As String = ListView1.SelectedItems(0).SubItems(1).Text
            MultiReport.MoveUp(PartGuid)
            Call RefreshList()
        End If
    End Sub
    Private Sub btnDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDown.Click
        If ListView1.SelectedItems.Count = 1 Then
            Dim PartGuid As String = ListView1.SelectedItems(0).SubItems(1).Text
            MultiReport.MoveDown(PartGuid)
            Call RefreshList()
        End If
    End Sub
    Private Sub btnLoadStandard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadStandard.Click
        ' The load and save buttons call the active report's command handlers with Nothing
        ' arguments, so they act on whichever part is currently selected.
        frmestimate.clReports.ReportLoadStandard_Executed(Nothing, Nothing)
    End Sub
    Private Sub btnLoadRecent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadRecent.Click
        frmestimate.clReports.ReportLoadRecent_Executed(Nothing, Nothing)
    End Sub
    Private Sub btnLoadDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadDefault.Click
        frmestimate.clReports.LoadDefaultReport(False)
    End Sub
    Private Sub btnLoadBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadBrowse.Click
        frmestimate.clReports.ReportLoad_Executed(Nothing, Nothing)
    End Sub
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        frmestimate.clReports.ReportSave_Executed(Nothing, Nothing)
    End Sub
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
    Private Sub ListView1_ItemSelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles ListView1.ItemSelectionChanged
        ' Also fires when a row is deselected; the count check skips that half of a selection
        ' change.
        If ListView1.SelectedItems.Count = 1 Then
            Dim LvItem As ListViewItem = ListView1.SelectedItems(0)
            Dim PartGuid As String = LvItem.SubItems(1).Text
            Dim Report As clReports = MultiReport.Reports(PartGuid).Report
            frmestimate.SetReportAsActiveReport(Report)
            ' Copies the part name into the rename box.
            TextBox1.Text = LvItem.SubItems(0).Text
        End If
    End Sub

    Private Sub chkOrientation_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkOrientation.CheckedChanged
        If Loaded = True Then
            ' Unchecking only stores the flag; checking also pushes the common settings to the
            ' parts with a repagination.
            MultiReport.MultiReportSettings.CommonSettings.Orientation = chkOrientation.Checked
            If chkOrientation.Checked = True Then
                MultiReport.SynchronizeCommonSettings("", clMultiReports.ActionWhenChanged.Repaginate)
            End If
        End If
    End Sub

    Private Sub chkHeaders_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkHeaders.CheckedChanged
        If Loaded = True Then
            MultiReport.MultiReportSettings.CommonSettings.HeadersAndFooters = chkHeaders.Checked
            If chkHeaders.Checked = True Then
                MultiReport.SynchronizeCommonSettings("", clMultiReports.ActionWhenChanged.Repaginate)
            End If
        End If
    End Sub

    Private Sub chkMargins_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMargins.CheckedChanged
        If Loaded = True Then
            MultiReport.MultiReportSettings.CommonSettings.Margins = chkMargins.Checked
            If chkMargins.Checked = True Then
                MultiReport.SynchronizeCommonSettings("", clMultiReports.ActionWhenChanged.Repaginate)
            End If
        End If
    End Sub

    Private Sub chkCentering_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkCentering.CheckedChanged
        If Loaded = True Then
            MultiReport.MultiReportSettings.CommonSettings.Centering = chkCentering.Checked
            If chkCentering.Checked = True Then
                MultiReport.SynchronizeCommonSettings("", clMultiReports.ActionWhenChanged.Repaginate)
            End If
        End If
    End Sub

    Private Sub chkBlackWhite_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkBlackWhite.CheckedChanged
        If Loaded = True Then
            MultiReport.MultiReportSettings.CommonSettings.BlackWhite = chkBlackWhite.Checked
            If chkBlackWhite.Checked = True Then
                MultiReport.SynchronizeCommonSettings("", clMultiReports.ActionWhenChanged.Repaginate)
            End If
        End If
    End Sub

    Private Sub chkLanguage_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkLanguage.CheckedChanged
        If Loaded = True Then
            MultiReport.MultiReportSettings.CommonSettings.Language = chkLanguage.Checked
            If chkLanguage.Checked = True Then
                ' Unlike the layout options, the language option asks for a Refill rather than a
                ' Repaginate.
                MultiReport.SynchronizeCommonSettings("", clMultiReports.ActionWhenChanged.Refill)
            End If
        End If
    End Sub

    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        ' Enter commits the name through the LostFocus handler, the seven forbidden characters are
        ' refused with a beep, and printable characters are refused once the text reaches 30
        ' characters.
        Select Case e.KeyChar
            Case ControlChars.Cr
                Call TextBox1_LostFocus(sender, Nothing)
                e.Handled = True
            Case "/"c, "\"c, ":"c, "*"c, "?"c, "["c, "]"c
                Beep()
                e.Handled = True
            Case Else
                ' Control characters such as Backspace always pass, so the name can still be
                ' shortened at the limit.
                If Not Char.IsControl(e.KeyChar) Then
                    ' Counts the whole text, so typing over a selection is also refused at 30
                    ' characters.
                    If TextBox1.Text.Length >= 30 Then
                        Beep()
                        e.Handled = True
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Filters the text again because pasted text is not checked by KeyPress; for example "Part:1
    ''' [draft]" becomes "Part1 draft".
    ''' </summary>
    Private Sub TextBox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.LostFocus
        If ListView1.SelectedItems.Count = 1 Then
            Dim PartGuid As String = ListView1.SelectedItems(0).SubItems(1).Text
            Dim NewName As String = TextBox1.Text
            For Each RefusedChar As Char In "/\:*?[]"
                NewName = NewName.Replace(RefusedChar, "")
            Next
            ' Cuts the text to 30 characters before trimming, so the stored name can end up
            ' shorter than 30.
            If NewName.Length > 30 Then NewName = NewName.Substring(0, 30)
            MultiReport.ChangePartName(PartGuid, NewName.Trim)
            ' Rebuilding the list reselects the active row, which writes the stored name back into
            ' TextBox1.
            Call RefreshList()
        End If
    End Sub

End Class
End Namespace
