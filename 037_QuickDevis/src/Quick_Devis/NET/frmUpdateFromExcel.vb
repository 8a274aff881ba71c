' Reads a workbook exported from the nomenclatures and writes the columns the user picks back into
' them. SelectFile must run before the form is shown: it opens the file, lets ReadWorkbook fill
' Values and the checklist, and only then sets the file label. ReadWorkbook keeps, for each
' non-empty reference, the cell text of every column that clNomen reports as updatable. ColumnIDs
' holds the same IDs in the same order as the checklist items, so a checked index maps straight
' back to its column ID. OK narrows Values to the checked columns, passes them to
' clNomen.UpdateFromExcel and reports the count it returns.
Imports SpreadsheetGear

Namespace Quick_Devis.NET
''' <summary>
''' Updates the nomenclatures from a workbook exported from them (and edited under Excel): its
''' hidden first row holds the column IDs, the rows are matched by their reference, and the
''' columns the user ticks are written into the matching rows (clNomen.UpdateFromExcel).
''' </summary>
Public Class frmUpdateFromExcel
    Inherits System.Windows.Forms.Form

    Private ReadOnly frmEstimate As frmEstimate
    ''' <summary>By reference, the values of the workbook (by column ID).</summary>
    Private ReadOnly Values As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)
    ''' <summary>The column IDs of the list, in its order.</summary>
    Private ReadOnly ColumnIDs As New List(Of String)

    Private lblFile As New Label
    Private lblColumns As New Label
    Private WithEvents lstColumns As New CheckedListBox
    Private WithEvents btnOK As New Button
    Private WithEvents btnCancel As New Button

    Public Sub New(frmEstimate As frmEstimate)
        Me.frmEstimate = frmEstimate
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        lblFile.SetBounds(12, 10, 360, 20)
        lblFile.AutoEllipsis = True
        lblColumns.SetBounds(12, 34, 360, 20)
        lstColumns.SetBounds(12, 56, 360, 246)
        lstColumns.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        lstColumns.CheckOnClick = True
        lstColumns.IntegralHeight = False
        btnOK.SetBounds(196, 312, 85, 27)
        btnOK.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        btnCancel.SetBounds(287, 312, 85, 27)
        btnCancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        btnCancel.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange({lblFile, lblColumns, lstColumns, btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.ClientSize = New Size(384, 351)
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Name = "frmUpdateFromExcel"
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Asks the workbook and reads it. False when no file was chosen or it is no export of the
    ''' nomenclatures (the user is told), so the dialog is not shown.
    ''' </summary>
    Public Function SelectFile() As Boolean
        Dim FileName As String
        Using dlg As New OpenFileDialog
            dlg.Filter = My.Resources.Resources.ExcelFiles
            dlg.Title = My.Resources.Resources.UpdateFromExcel_Caption
            If dlg.ShowDialog(frmEstimate) <> DialogResult.OK Then Return False
            FileName = dlg.FileName
        End Using
        Try
            ' Any failure while opening or reading lands in the Catch below and is shown with its
            ' message. The Finally still closes the workbook when the early Return False is taken.
            Dim Workbook As IWorkbook = SpreadsheetGear.Factory.GetWorkbook(FileName, Globalization.CultureInfo.CurrentCulture)
            Try
                If Not ReadWorkbook(Workbook.Worksheets(0)) Then
                    MsgBox(My.Resources.Resources.UpdateFromExcel_NoReferenceColumn, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                    Return False
                End If
            Finally
                Workbook.Close()
            End Try
        Catch ex As Exception
            MsgBox(My.Resources.Resources.WrongExcelFile & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Return False
        End Try
        ' The label is set only after a successful read.
        lblFile.Text = IO.Path.GetFileName(FileName)
        Return True
    End Function

    ''' <summary>Reads the values by reference, and lists the columns of the sheet the nomenclatures have.</summary>
    Private Function ReadWorkbook(Sheet As IWorksheet) As Boolean
        Dim Used As IRange = Sheet.UsedRange
        ' Example: a used range starting at row 0 with 25 rows gives LastRow 24. Columns are
        ' scanned from 0, and blank leading IDs are skipped.
        Dim LastRow As Integer = Used.Row + Used.RowCount - 1
        Dim LastColumn As Integer = Used.Column + Used.ColumnCount - 1
        ' The export puts the column IDs in its hidden first row.
        Dim IDs As New Dictionary(Of Integer, String)
        Dim ReferenceColumn As Integer = -1
        For Column As Integer = 0 To LastColumn
            Dim ID As String = Sheet.Cells(0, Column).Text.Trim
            If ID = "" Then Continue For
            ' IDs is keyed by column index, so repeated IDs in different columns all stay. If
            ' several columns say "Reference", the rightmost one wins.
            If ID = "Reference" Then ReferenceColumn = Column Else IDs(Column) = ID
        Next
        If ReferenceColumn < 0 Then Return False

        Dim Updatable As Dictionary(Of String, String) = frmEstimate.clNomen.GetColumnsForUpdateFromExcel()
        ' Below the IDs come the titles of the columns, then the rows.
        For Row As Integer = 1 To LastRow
            Dim Reference As String = Sheet.Cells(Row, ReferenceColumn).Text.Trim
            If Reference = "" Then Continue For
            Dim RowValues As Dictionary(Of String, String) = Nothing
            ' Values compares references case-insensitively, so rows whose references differ only
            ' in case merge into one entry. Later rows overwrite the same column IDs.
            If Not Values.TryGetValue(Reference, RowValues) Then
                RowValues = New Dictionary(Of String, String)
                Values.Add(Reference, RowValues)
            End If
            For Each Column As KeyValuePair(Of Integer, String) In IDs
                If Not Updatable.ContainsKey(Column.Value) Then Continue For
                ' The displayed text is stored rather than the raw value.
                RowValues(Column.Value) = Sheet.Cells(Row, Column.Key).Text
            Next
        Next

        lstColumns.Items.Clear()
        ColumnIDs.Clear()
        For Each Column As KeyValuePair(Of Integer, String) In IDs
            ' The Contains check adds a repeated ID only once, which keeps list indices aligned
            ' with ColumnIDs.
            If Updatable.ContainsKey(Column.Value) AndAlso Not ColumnIDs.Contains(Column.Value) Then
                ColumnIDs.Add(Column.Value)
                lstColumns.Items.Add(Updatable(Column.Value), False)
            End If
        Next
        Return True
    End Function

    Private Sub frmUpdateFromExcel_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = My.Resources.Resources.UpdateFromExcel_Caption
        lblColumns.Text = My.Resources.Resources.UpdateFromExcel_ColumnsToUpdate
        btnOK.Text = My.Resources.Resources.General_OK
        btnCancel.Text = My.Resources.Resources.General_Cancel
        ' Every item is added unchecked, so OK stays off until ItemCheck counts a first check.
        btnOK.Enabled = False
    End Sub

    Private Sub lstColumns_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles lstColumns.ItemCheck
        ' The item being changed is not yet counted in CheckedIndices.
        Dim Count As Integer = lstColumns.CheckedIndices.Count + If(e.NewValue = CheckState.Checked, 1, -1)
        ' Example: with two items checked, unchecking one gives 2 - 1 = 1, so OK stays enabled.
        btnOK.Enabled = Count > 0
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim Chosen As New List(Of String)
        For Each Index As Integer In lstColumns.CheckedIndices
            Chosen.Add(ColumnIDs(Index))
        Next
        If Chosen.Count = 0 Then Exit Sub
        Dim ToWrite As New Dictionary(Of String, Dictionary(Of String, String))
        For Each Reference As KeyValuePair(Of String, Dictionary(Of String, String)) In Values
            Dim Fields As New Dictionary(Of String, String)
            For Each ColumnID As String In Chosen
                If Reference.Value.ContainsKey(ColumnID) Then Fields.Add(ColumnID, Reference.Value(ColumnID))
            Next
            ' A reference that has none of the chosen columns is left out of the update.
            If Fields.Count > 0 Then ToWrite.Add(Reference.Key, Fields)
        Next
        Dim Updated As Integer
        Me.Cursor = Cursors.WaitCursor
        Try
            ' The cursor is restored even if the update throws. The exception still propagates,
            ' and no message is shown.
            Updated = frmEstimate.clNomen.UpdateFromExcel(ToWrite)
        Finally
            Me.Cursor = Cursors.Default
        End Try
        MsgBox(String.Format(My.Resources.Resources.UpdateFromExcel_CellsUpdated, Updated), MsgBoxStyle.Information, My.Resources.Resources.General_Information)
        ' Closing with OK lets the caller tell an applied update from Cancel.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
End Class
End Namespace
