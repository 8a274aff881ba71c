' Lets the user view and edit the settings of one BoQ worksheet column, all of which are stored as
' text in the column's header rows. The constructor records which mode the dialog runs in (WBS,
' reports, display-only) and which row holds the shown name. The Load handler reshapes the layout
' for that mode and reads the header cells into the controls. btnOK_Click validates the identifier
' and writes the controls back into the same cells. Rows read and written: 0 column kind, 1
' numeric id, 2 formula marker, 3 totals mode, 6 hide/return/cumulate letters, 7 identifier, 8
' lock letters, 9 show/edit letters, 10 or 11 shown name.
Imports SpreadsheetGear

Namespace Quick_Devis.NET
Public Class frmBoQUserColumns
    ''' <summary>
    ''' Any cell of the column being edited; only its Column and Worksheet are used to reach the
    ''' header rows, plus its Row in the constructor.
    ''' </summary>
    Private Cell As IRange
    Private estimate As QDAPI.Estimate
    Dim ForWBS As Boolean = False
    Dim ForReports As Boolean = False
    Dim NativeColumn As Boolean = False
    Dim DisplayOnly As Boolean = False
    ''' <summary>
    ''' Header row that holds the shown name; only set, and only used, in WBS mode, so it stays 0
    ''' otherwise.
    ''' </summary>
    Private RowForName As Integer = 0

    ''' <summary>
    ''' The mode flags must be stored before Load runs, since Load reads them to decide the layout
    ''' and which rows to read.
    ''' </summary>
    Sub New(frmestimate As frmEstimate, ActiveCell As IRange, ForWBS As Boolean, ForReports As Boolean, DisplayOnly As Boolean)
        ' This call is required by the designer.
        InitializeComponent()
        Me.frmestimate = frmestimate
        estimate = frmestimate.MatchingEstimate
        ' Add any initialization after the InitializeComponent() call.
        Me.Cell = ActiveCell
        Me.ForWBS = ForWBS
        Me.ForReports = ForReports
        Me.DisplayOnly = DisplayOnly
        If ForWBS Then
            ' Clicking on row 11 edits the name in row 11; any other row edits row 10 and relabels
            ' the name and identifier captions.
            If Me.Cell.Row <> 11 Then
                RowForName = 10
                lblShownName.Text = My.Resources.Fieldmanager_ColumnSubTitle
                lblNrUniqueIdentifier.Text = My.Resources.Fieldmanager_ColumnIdentifier
            ElseIf Me.Cell.Row = 11 Then
                RowForName = 11
            End If
        End If
    End Sub

    Private Sub frmBoQUserColumns_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Plain BoQ mode has no show/edit group to use, so the dialog is shrunk and that group
        ' disabled.
        If ForWBS = False And ForReports = False Then
            Panel1.Height = 186
            Me.Height = 249
            grpShowEditValues.Enabled = False
        End If
        ' Reports mode hides the name, number id and return-quantity controls and moves the
        ' identifier and cumulate boxes up into the freed space.
        If ForReports = True Then
            chkShared.Visible = False
            LblEditValues.Text = My.Resources.ShowValuesIn
            txtColumnID.ReadOnly = False
            txtColumnID.Top = txtShownName.Top
            txtNumberID.Visible = False
            lblNrUniqueIdentifier.Visible = False
            txtShownName.Visible = False
            btnInfo.Visible = False
            LneUnique.Visible = False
            lblShownName.Visible = False
            LblUniqueIdentifier.Top = lblShownName.Top
            chkReturnQtyProgress.Visible = False
            ChkReturnQtyEstimates.Visible = False
            chkCumulate.Location = ChkReturnQtyEstimates.Location
            Me.Height = 360
        End If
        If ForWBS = True Then
            txtColumnID.ReadOnly = False
            ' When the estimate has a non-empty UserPath, the WBS column settings are shown but
            ' cannot be changed.
            If estimate.UserPath <> "" Then
                grpShowEditValues.Enabled = False
                grpTotals.Enabled = False
                chkFormula.Enabled = False
                txtShownName.Enabled = False
                txtColumnID.Enabled = False
                txtNumberID.Enabled = False
            End If
            chkFormulaOnBranches.Visible = False
            chkFormulaOnExtraRows.Visible = False
            chkFormatting.Visible = False
            chkCumulate.Visible = False
        End If
        Dim ws As IWorksheet = Cell.Worksheet
        'Retrieve values from the current selected column
        NativeColumn = ws.Cells(0, Cell.Column).Formula = "Condensed"
        ' Setting chkFormula here fires chkFormula_CheckedChanged, which may overwrite the
        ' branch/minute/total boxes; row 9 is read after this step so the stored flags win.
        chkFormula.Checked = ws.Cells(2, Cell.Column).Text <> ""
        ' Row 3 holds pipe-separated tokens, e.g. "Formula|Branches|Formatting" checks rbFormula
        ' plus the branch and formatting boxes; unknown or empty tokens are ignored.
        Dim ss As String() = ws.Cells(3, Cell.Column).Text.Split("|"c)
        For Each s In ss
            Select Case s
                Case "Nothing"
                    rbNothing.Checked = True
                Case "Sum"
                    rbSum.Checked = True
                Case "Formula"
                    rbFormula.Checked = True
                Case "Branches"
                    chkFormulaOnBranches.Checked = True
                Case "ExtraRows"
                    chkFormulaOnExtraRows.Checked = True
                Case "Formatting"
                    chkFormatting.Checked = True
            End Select
        Next
        If ForWBS Then txtShownName.Text = ws.Cells(Me.RowForName, Cell.Column).Formula
        txtColumnID.Text = ws.Cells(7, Cell.Column).Text
        ' Non-numeric text leaves the number box unchanged; a numeric value is shown as a whole
        ' number.
        If IsNumeric(ws.Cells(1, Cell.Column).Text) Then txtNumberID.Text = CInt(ws.Cells(1, Cell.Column).Text).ToString()
        ' These internal WBS identifiers can only be shown, not edited, and can never be unshared;
        ' btnOK_Click also writes their row-9 flags in lowercase.
        Select Case txtColumnID.Text
            Case "WBS_InternalQuantity", "WBS_InternalQuantityOptions", "WBS_IsOption", "WBS_Level", "WBS_HexIndex", "WBS_IsAMinute", "WBS_ByTotal"
                LblEditValues.Text = lblShowValues.Text
                chkShared.Enabled = False
        End Select

        ' Flags are compared in upper case so the lowercase letters written for non-computable
        ' columns read back the same, e.g. "bmt" checks all three boxes.
        chkBranches.Checked = ws.Cells(9, Cell.Column).Text.ToUpper.Contains("B")
        chkMinutes.Checked = ws.Cells(9, Cell.Column).Text.ToUpper.Contains("M")
        chkTotals.Checked = ws.Cells(9, Cell.Column).Text.ToUpper.Contains("T")
        ' Shared is the default: the box is checked unless an "S" or "s" is present.
        chkShared.Checked = Not ws.Cells(9, Cell.Column).Text.ToUpper.Contains("S")
        'If the column is native or locked (at the BoQ level), the values cannot be modified
        If ws.Cells(8, Cell.Column).Text.Contains("C") OrElse Not txtColumnID.Enabled OrElse txtColumnID.Text.StartsWith("_") OrElse txtColumnID.Text.StartsWith("Description".ToUpper & "_") OrElse txtColumnID.Text.StartsWith("Unit".ToUpper & "_") Then
            txtColumnID.ReadOnly = True
            txtColumnID.Enabled = True
            txtNumberID.ReadOnly = True
            txtNumberID.Enabled = True
            rbFormula.Enabled = False
            rbNothing.Enabled = False
            rbSum.Enabled = False
            chkFormula.Enabled = False
            chkFormulaOnBranches.Enabled = False
            chkFormulaOnExtraRows.Enabled = False
            chkFormatting.Enabled = False
        End If
        ' Description and unit columns get fixed show/edit settings: descriptions on branches and
        ' minutes, units on minutes and totals.
        If txtColumnID.Text.StartsWith("Description".ToUpper & "_") Then
            grpShowEditValues.Enabled = False
            chkBranches.Checked = True
            chkMinutes.Checked = True
            chkTotals.Checked = False
        ElseIf txtColumnID.Text.StartsWith("Unit".ToUpper & "_") Then
            grpShowEditValues.Enabled = False
            chkBranches.Checked = False
            chkMinutes.Checked = True
            chkTotals.Checked = True
        End If
        'Ids => Cannot be computed anyway and cannot contain volumes
        Select Case txtColumnID.Text
            ' For these identifier columns, an empty row 9 defaults to showing on branches and
            ' minutes.
            Case "_Owner", "_MergeId", "_SourceFile", "_MergingDate"
                chkMinutes.Enabled = False
                If ws.Cells(9, Cell.Column).Text = "" Then
                    chkMinutes.Checked = True
                    chkBranches.Checked = True
                End If
            Case "_Document", "_Workbook"
                If ws.Cells(9, Cell.Column).Text = "" Then
                    chkMinutes.Checked = True
                    chkBranches.Checked = True
                End If
                chkShared.Checked = True
                chkShared.Enabled = False
            Case "TaskInGantt", "Gantt_Duration", "Gantt_StartDate", "Gantt_EndDate"
                chkShared.Checked = False
                chkShared.Enabled = False
        End Select

        ' Row 6 holds single letters: E and P hide the column in estimate or progress, Q and Z
        ' mark the return-quantity column, C marks cumulation in reports.
        If ForWBS Then
            If ws.Cells(6, Cell.Column).Text.Contains("E") Then chkHideInEstimate.Checked = True
            If ws.Cells(6, Cell.Column).Text.Contains("P") Then chkHideInProgress.Checked = True
            If ws.Cells(6, Cell.Column).Text.Contains("Q") Then chkReturnQtyProgress.Checked = True
            If ws.Cells(6, Cell.Column).Text.Contains("Z") Then ChkReturnQtyEstimates.Checked = True
        End If
        If ForReports Then If ws.Cells(6, Cell.Column).Text.Contains("C") Then chkCumulate.Checked = True
        ' Native columns lose the column, show and totals sections and the dialog is shrunk to
        ' fit.
        If NativeColumn Then
            LblColumn.Visible = False
            LneColumn.Visible = False
            LblShow.Visible = False
            LneShow.Visible = False
            LblEditValues.Enabled = False
            LblOntotalRows.Visible = False
            grpShowEditValues.Enabled = False
            grpTotals.Visible = False
            Panel1.Height = 177
            Me.Height = 237
        End If
        ' Display-only mode is applied last so it overrides any enabling done by the earlier
        ' steps.
        If DisplayOnly = True Then
            grpShowEditValues.Enabled = False
            grpTotals.Enabled = False
            txtColumnID.ReadOnly = True
            txtNumberID.ReadOnly = True
            txtShownName.ReadOnly = True
            chkFormula.Enabled = False
            chkReturnQtyProgress.Enabled = False
            ChkReturnQtyEstimates.Enabled = False
            chkHideInEstimate.Enabled = False
            chkHideInProgress.Enabled = False
            chkCumulate.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Validates the identifier, then writes every header row back from the controls and closes
    ''' with OK; any failed check shows a message and returns without writing anything.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim flags As String
        Dim c As String
        Dim isComputable As Boolean

        ' The identifier is only validated when the user could actually edit it.
        If txtColumnID.Enabled AndAlso txtColumnID.Visible AndAlso txtColumnID.ReadOnly = False Then
            If txtColumnID.Text = "" And ForReports = False Then
                MsgBox(My.Resources.ColumnIdentifierCannotBeEmpty, vbExclamation, My.Resources.General_Warning)
                Exit Sub
            End If
            ' IsAlphanumeric returns 1 for characters that are not allowed, 2 for a leading digit,
            ' and 0 when the text is acceptable.
            Select Case (QDAPI.Common.IsAlphanumeric(txtColumnID.Text))
                Case 1
                    MsgBox(My.Resources.Fieldmanager_Msg_MnemonicNotAlphaNumeric, vbCritical, My.Resources.General_Error)
                    txtColumnID.Focus()
                    txtColumnID.SelectAll()
                    Exit Sub
                Case 2
                    MsgBox(My.Resources.Fieldmanager_Msg_MnemonicStartsWithNumber, vbCritical, My.Resources.General_Error)
                    txtColumnID.Focus()
                    txtColumnID.SelectAll()
                    Exit Sub
                Case Else '0
                    Dim results As New List(Of String) 'If user columns exist, they MUST be unique
                    ' Collects the identifiers of the other "User" columns from column 26 on,
                    ' stopping at the first column whose row 0 is empty; the comparison is
                    ' case-insensitive.
                    For i = 26 To 255 'Max number of columns
                        If i <> Cell.Column AndAlso Cell.Worksheet.Cells(0, i).Text = "User" Then results.Add(Cell.Worksheet.Cells(7, i).Text.ToLower)
                        If Cell.Worksheet.Cells(0, i).Text = "" Then Exit For
                    Next
                    If results.Contains(txtColumnID.Text.ToLower) And ForReports = False Then
                        MsgBox(My.Resources.ColumnIdentifierMustBeUnique, vbExclamation, My.Resources.General_Warning)
                        Exit Sub
                    End If
                    ' An identifier that already names a BoQ column definition is refused, unless
                    ' it is this column's current identifier.
                    If estimate.GetColumnDefinitionMap(QDAPI.Estimate.View.BoQ, False, "").ContainsKey(txtColumnID.Text) AndAlso Cell.Worksheet.Cells(7, Cell.Column).Value <> txtColumnID.Text Then
                        MsgBox(String.Format(My.Resources.ColumnIDNotValid, txtColumnID.Text), vbExclamation, My.Resources.General_Warning)
                        Exit Sub
                    End If
            End Select

        End If
        Cell.Worksheet.Cells(2, Cell.Column).Value = If(chkFormula.Checked, "x", "")
        ' Turning the formula off also clears the column's row-4 content.
        If chkFormula.Checked = False Then Cell.Worksheet.Cells(4, Cell.Column).Value = ""
        ' Builds the row-3 string read back in Load: one totals mode, then sub-options, e.g.
        ' Formula plus branches gives "Formula|Branches".
        c = ""
        If rbNothing.Checked Then
            c = "Nothing"
        ElseIf rbSum.Checked Then
            c = "Sum"
        ElseIf rbFormula.Checked Then
            c = "Formula"
            If chkFormulaOnBranches.Checked Then c += "|Branches"
            If chkFormulaOnExtraRows.Checked Then c += "|ExtraRows"
        End If
        ' Formatting is appended even when no mode is selected, giving "|Formatting"; Load's split
        ' still finds the token.
        If chkFormatting.Checked Then c += "|Formatting"
        Cell.Worksheet.Cells(3, Cell.Column).Value = c

        flags = ""
        ' Non-computable columns (internal WBS identifiers, or an "E" in row 8) store their
        ' show/edit letters in lowercase.
        Select Case txtColumnID.Text
            Case "WBS_InternalQuantity", "WBS_InternalQuantityOptions", "WBS_IsOption", "WBS_Level", "WBS_HexIndex", "WBS_IsAMinute", "WBS_ByTotal"
                isComputable = False
            Case Else
                isComputable = Not Cell.Worksheet.Cells(8, Cell.Column).Text.Contains("E")
        End Select

        ' Example: branches and totals checked, shared unchecked gives "BTS" for a computable
        ' column and "bts" otherwise.
        If isComputable Then
            If chkBranches.Checked Then flags += "B"
            If chkMinutes.Checked Then flags += "M"
            If chkTotals.Checked Then flags += "T"
            If Not chkShared.Checked Then flags += "S"
        Else
            If chkBranches.Checked Then flags += "b"
            If chkMinutes.Checked Then flags += "m"
            If chkTotals.Checked Then flags += "t"
            If Not chkShared.Checked Then flags += "s"
        End If
        Cell.Worksheet.Cells(9, Cell.Column).Value = flags

        ' Assigning the name as a formula can throw when the text is not a valid formula; the rest
        ' of the save still runs.
        Try
            If ForWBS Then Cell.Worksheet.Cells(RowForName, Cell.Column).Formula = txtShownName.Text
        Catch ex As Exception
            MsgBox(My.Resources.FormulaInShownFieldNotAdapted, vbExclamation, My.Resources.General_Warning)
        End Try

        ' The estimate is told about the rename before row 7 is overwritten, because the old
        ' identifier is read from that cell.
        If txtColumnID.Enabled AndAlso txtColumnID.Visible AndAlso Cell.Worksheet.Cells(7, Cell.Column).Value <> txtColumnID.Text Then
            estimate.ChangeFreeWbsColumnID(Cell.Worksheet.Cells(7, Cell.Column).Value, txtColumnID.Text)
            Cell.Worksheet.Cells(7, Cell.Column).Value = txtColumnID.Text
        End If
        ' Each row-6 letter is added only if absent and removed only if present, so other letters
        ' in the cell are kept.
        If ForWBS Then
            If chkHideInEstimate.Checked = True AndAlso Cell.Worksheet.Cells(6, Cell.Column).Text.Contains("E") = False Then
                Cell.Worksheet.Cells(6, Cell.Column).Value = Cell.Worksheet.Cells(6, Cell.Column).Text & "E"
            End If
            If chkHideInEstimate.Checked = False AndAlso Cell.Worksheet.Cells(6, Cell.Column).Text.Contains("E") Then
                Cell.Worksheet.Cells(6, Cell.Column).Value = Cell.Worksheet.Cells(6, Cell.Column).Text.Replace("E", "")
            End If
            If chkHideInProgress.Checked = True AndAlso Cell.Worksheet.Cells(6, Cell.Column).Text.Contains("P") = False Then
                Cell.Worksheet.Cells(6, Cell.Column).Value = Cell.Worksheet.Cells(6, Cell.Column).Text & "P"
            End If
            If chkHideInProgress.Checked = False AndAlso Cell.Worksheet.Cells(6, Cell.Column).Text.Contains("P") Then
                Cell.Worksheet.Cells(6, Cell.Column).Value = Cell.Worksheet.Cells(6, Cell.Column).Text.Replace("P", "")
            End If
            ' Only one column may carry Q: clBoq.ColumnReturnQtyProgress records which, with -1
            ' meaning none, so the previous holder loses its Q first.
            If chkReturnQtyProgress.Checked = True AndAlso Cell.Worksheet.Cells(6, Cell.Column).Text.Contains("Q") = False Then
                If frmestimate.clBoq.ColumnReturnQtyProgress <> -1 Then
                    'Temporarily remove flag from other columns
                    Cell.Worksheet.Cells(6, frmestimate.clBoq.ColumnReturnQtyProgress).Value = Cell.Worksheet.Cells(6, frmestimate.clBoq.ColumnReturnQtyProgress).Text.Replace("Q", "")
                End If
                'Add flag for the current column
                Cell.Worksheet.Cells(6, Cell.Column).Value = Cell.Worksheet.Cells(6, Cell.Column).Text & "Q"
                frmestimate.clBoq.ColumnReturnQtyProgress = Cell.Column
            End If
            ' Clearing Q resets the tracker only when it pointed at this column.
            If chkReturnQtyProgress.Checked = False AndAlso Cell.Worksheet.Cells(6, Cell.Column).Text.Contains("Q") Then
                Cell.Worksheet.Cells(6, Cell.Column).Value = Cell.Worksheet.Cells(6, Cell.Column).Text.Replace("Q", "")
                If frmestimate.clBoq.ColumnReturnQtyProgress = Cell.Column Then frmestimate.clBoq.ColumnReturnQtyProgress = -1
            End If
            ' Z follows the same single-holder rule through clBoq.ColumnReturnQtyEstimate.
            If ChkReturnQtyEstimates.Checked = True AndAlso Cell.Worksheet.Cells(6, Cell.Column).Text.Contains("Z") = False Then
                If frmestimate.clBoq.ColumnReturnQtyEstimate <> -1 Then
                    'Temporarily remove flag from other columns
                    Cell.Worksheet.Cells(6, frmestimate.clBoq.ColumnReturnQtyEstimate).Value = Cell.Worksheet.Cells(6, frmestimate.clBoq.ColumnReturnQtyEstimate).Text.Replace("Z", "")
                End If
                'Add flag for the current column
                Cell.Worksheet.Cells(6, Cell.Column).Value = Cell.Worksheet.Cells(6, Cell.Column).Text & "Z"
                frmestimate.clBoq.ColumnReturnQtyEstimate = Cell.Column
            End If
            If ChkReturnQtyEstimates.Checked = False AndAlso Cell.Worksheet.Cells(6, Cell.Column).Text.Contains("Z") Then
                Cell.Worksheet.Cells(6, Cell.Column).Value = Cell.Worksheet.Cells(6, Cell.Column).Text.Replace("Z", "")
                If frmestimate.clBoq.ColumnReturnQtyEstimate = Cell.Column Then frmestimate.clBoq.ColumnReturnQtyEstimate = -1
            End If
        End If
        ' Cumulation is stored as a "C" in row 6, and only in reports mode.
        If ForReports Then
            If chkCumulate.Checked = True AndAlso Cell.Worksheet.Cells(6, Cell.Column).Text.Contains("C") = False Then
                Cell.Worksheet.Cells(6, Cell.Column).Value = Cell.Worksheet.Cells(6, Cell.Column).Text & "C"
            End If
            If chkCumulate.Checked = False AndAlso Cell.Worksheet.Cells(6, Cell.Column).Text.Contains("C") Then
                Cell.Worksheet.Cells(6, Cell.Column).Value = Cell.Worksheet.Cells(6, Cell.Column).Text.Replace("C", "")
            End If
        End If
        ' Callers can test DialogResult to know whether the header rows were changed.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closes without touching the worksheet.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Also handles changes to both return-quantity boxes, but its logic depends only on the
    ''' formula box: a formula column hides the show/edit group and defaults to minutes only, and
    ''' return quantity is only possible for a formula column.
    ''' </summary>
    Private Sub chkFormula_CheckedChanged(sender As Object, e As EventArgs) Handles chkFormula.CheckedChanged, chkReturnQtyProgress.CheckedChanged, ChkReturnQtyEstimates.CheckedChanged
        grpShowEditValues.Enabled = Not chkFormula.Checked
        chkReturnQtyProgress.Enabled = chkFormula.Checked
        ChkReturnQtyEstimates.Enabled = chkFormula.Checked
        If chkFormula.Checked Then
            chkBranches.Checked = False
            chkMinutes.Checked = True
            chkTotals.Checked = False
        Else
            chkReturnQtyProgress.Checked = False
            ChkReturnQtyEstimates.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Branch and extra-row options only apply to the Formula totals mode and are cleared when
    ''' another mode is chosen.
    ''' </summary>
    Private Sub rbFormula_CheckedChanged(sender As Object, e As EventArgs) Handles rbFormula.CheckedChanged
        chkFormulaOnBranches.Enabled = rbFormula.Checked
        chkFormulaOnExtraRows.Enabled = rbFormula.Checked
        If Not rbFormula.Checked Then
            chkFormulaOnBranches.Checked = False
            chkFormulaOnExtraRows.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Shows the help label to the left of the button and above it while the pointer hovers.
    ''' </summary>
    Private Sub BtnInfo_MouseHover(sender As Object, e As EventArgs) Handles btnInfo.MouseHover
        Dim loc_Lbl As New Point
        loc_Lbl.X = btnInfo.Location.X - lblText.Width - 3
        loc_Lbl.Y = btnInfo.Location.Y - btnInfo.Height - 30
        lblText.Location = loc_Lbl
        lblText.Visible = True
    End Sub
    Private Sub BtnInfo_MouseLeave(sender As Object, e As EventArgs) Handles btnInfo.MouseLeave
        lblText.Visible = False
    End Sub

    ''' <summary>
    ''' Shows the second help label to the left of its button, just below it.
    ''' </summary>
    Private Sub BtnInfo1_MouseHover(sender As Object, e As EventArgs) Handles btnInfo1.MouseHover
        Dim loc_Lbl As New Point
        loc_Lbl.X = btnInfo1.Location.X - lblText1.Width - 3
        loc_Lbl.Y = btnInfo1.Location.Y + btnInfo1.Height - 3
        lblText1.Location = loc_Lbl
        lblText1.Visible = True
    End Sub
    Private Sub BtnInfo1_MouseLeave(sender As Object, e As EventArgs) Handles btnInfo1.MouseLeave
        lblText1.Visible = False
    End Sub
End Class
End Namespace
