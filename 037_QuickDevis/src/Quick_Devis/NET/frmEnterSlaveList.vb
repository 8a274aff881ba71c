' Lets the user choose a list-box column of an estimate and make the current worksheet column a
' slave list of it. The constructor stores the estimate, parent sheet and active cell. Load builds
' the choice list from the column definitions and preselects the column whose ID sits in the
' active column's header. Picking an entry sets ColumnID and enables the buttons. Combinations
' opens a second dialog that fills ParentColumnInfo, and OK then calls WriteValues, which stamps
' the header rows, sets the column kind and writes those values into the column.
Imports System.Windows.Forms
Imports QDAPI.Estimate

Namespace Quick_Devis.NET
Public Class frmEnterSlaveList

    Dim Cell As SpreadsheetGear.IRange
    Dim estimate As QDAPI.Estimate
    Dim ParentSheet As SpreadsheetGear.IWorksheet
    ''' <summary>
    ''' Column definitions keyed by column ID, filled in Load. Every lookup of ColumnID or header
    ''' text goes through this map.
    ''' </summary>
    Dim varcols As Dictionary(Of String, QDAPI.ColumnDefiner)
    ''' <summary>
    ''' Maps shown name to column ID. It is sorted, so the combo box lists names alphabetically, and
    ''' a repeated shown name keeps only its first column.
    ''' </summary>
    Dim userfields As New SortedList(Of String, String)
    Dim ColumnID As String = ""
    Dim ColumnName As String = ""
    ''' <summary>
    ''' Row index to value, filled by the combinations dialog and written into the column by
    ''' WriteValues. It stays empty until that dialog is confirmed.
    ''' </summary>
    Dim ParentColumnInfo As New Dictionary(Of Integer, String)

    ''' <summary>
    ''' ActiveCell may be Nothing. Load then preselects nothing and leaves OK disabled.
    ''' </summary>
    Public Sub New(ByVal estimate As QDAPI.Estimate, ParentSheet As SpreadsheetGear.IWorksheet, ByVal ActiveCell As SpreadsheetGear.IRange)
        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        Me.estimate = estimate
        Me.ParentSheet = ParentSheet
        Me.Cell = ActiveCell

    End Sub

    Private Sub frmEnterSlaveList_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        varcols = estimate.GetColumnDefinitionMap(Estimate.View.All)

        Dim HeaderName As String = ""
        Dim ParentHeaderName As String = ""
        ' Marker cell IV2 decides which column ID is left out of the choices. For MATERIAL or
        ' WORKFORCE it is IV4 plus "_KindID", so IV4 "X" leaves out "X_KindID". For LIST BOX it is
        ' IV4 as is. For any other value it stays empty.
        Select Case ParentSheet.Cells("IV2").Text
            Case "MATERIAL", "WORKFORCE"
                ParentHeaderName = ParentSheet.Cells("IV4").Text & "_KindID"
            Case "LIST BOX"
                ParentHeaderName = ParentSheet.Cells("IV4").Text
        End Select

        For Each Cdef As QDAPI.ColumnDefiner In varcols.Values
            ' The three kind columns are always candidates; any other column needs a ListBox value
            ' of at least 2.
            Select Case Cdef.HardColumnName
                Case "MaterialKindID", "TimeKindID", "PlannerKindID"
                    'do nothing
                Case Else
                    If Cdef.ListBox < 2 Then
                        Continue For
                    End If
            End Select
            Dim name As String = Cdef.ShownName
            ' Leaves out the parent's own column and any column that already has a slave list.
            If Not userfields.ContainsKey(name) AndAlso Cdef.ColumnId <> ParentHeaderName AndAlso Not estimate.SlaveLists.ContainsKey(Cdef.ColumnId) Then
                userfields.Add(name, Cdef.ColumnId)
            End If
        Next

        ' Both buttons stay disabled unless the active column's header maps to a known column.
        btnOK.Enabled = False
        btnCombinations.Enabled = False

        If Not Cell Is Nothing Then
            ' Row index 6 of the active column holds its column ID. That column is added even if
            ' the filters above dropped it, so it can still be preselected.
            HeaderName = Cell.Worksheet.Cells(6, Cell.Column).Text
            If varcols.ContainsKey(HeaderName) Then
                Dim column As QDAPI.ColumnDefiner = varcols(HeaderName)
                Dim name As String = column.ShownName
                If Not userfields.ContainsKey(name) Then
                    userfields.Add(name, column.ColumnId)
                End If
                btnOK.Enabled = True
                btnCombinations.Enabled = True
            End If
        End If

        Me.cmbCostField.Items.AddRange((From key As String In userfields.Keys Select key).ToArray)
        ' Setting SelectedItem raises SelectedIndexChanged, which sets ColumnID. If the header is
        ' empty or unknown, nothing is preselected.
        If varcols.ContainsKey(HeaderName) Then
            Dim column As QDAPI.ColumnDefiner = varcols(HeaderName)
            Dim name As String = column.ShownName
            Me.cmbCostField.SelectedItem = name
        End If
    End Sub


    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' The selected item is a shown name, and userfields maps it back to a column ID.
        Dim n As String = cmbCostField.SelectedItem

        If n IsNot Nothing AndAlso userfields.ContainsKey(n) Then
            ColumnID = userfields(n)

            ' Passes NewColumn False, so existing rows of the column are not blanked first.
            WriteValues(Cell, False)

            If varcols.ContainsKey(ColumnID) Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
            Else
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            End If
            Close()
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub
    ''' <summary>
    ''' Does nothing when Cell is Nothing or ColumnID has no definition. Header rows use zero-based
    ''' indexes: 6 gets the ID, 4 and 3 the localized field and parent names, and 1 a formula.
    ''' </summary>
    Public Sub WriteValues(ByVal Cell As SpreadsheetGear.IRange, ByVal NewColumn As Boolean)
        If Not Cell Is Nothing Then
            Dim ws As SpreadsheetGear.IWorksheet = Cell.Worksheet
            Dim col As Integer = Cell.Column
            Dim CDef As QDAPI.ColumnDefiner
            If varcols.ContainsKey(ColumnID) Then
                CDef = varcols(ColumnID)
                ' Updates are batched and the sheet is unprotected. The Finally block re-protects
                ' the sheet and ends the batch even if a write throws.
                ws.WorkbookSet.BeginUpdate()
                ws.Unprotect("")
                Try
                    ws.Cells(6, col).Value = ColumnID
                    ws.Cells(4, col).Value = CDef.ShownFieldNameL
                    ws.Cells(3, col).Value = CDef.ParentNameL
                    ws.Cells(1, col).NumberFormat = "General"
                    ' Chr(n + 64) turns a one-based column number into one letter, so 3 gives C
                    ' and row 1 points at C16 on the control sheet. The next lines write the
                    ' slave-list label into that cell.
                    ws.Cells(1, col).Formula = "=" & MdlQDV_NET.CtlNames & "!" & Chr(CUInt(QDAPI.SlaveID_Column) + 64) & "16"
                    ws.Workbook.Worksheets(MdlQDV_NET.CtlNames).Unprotect("")
                    ws.Workbook.Worksheets(MdlQDV_NET.CtlNames).Cells(Chr(CUInt(QDAPI.SlaveID_Column) + 64) & "16").Value = My.Resources.OVHXLS_SlaveList
                    ws.Workbook.Worksheets(MdlQDV_NET.CtlNames).Protect("")
                    estimate.SetColumnKind(ws, col, QDAPI.Estimate.SortOfColumn.SlaveName)
                    ' For a new column, the whole column is set to General and rows 10 through 10
                    ' + row count are blanked before values are written.
                    If NewColumn Then
                        Dim nbrows As Integer = estimate.GetNbOfRows(ws)
                        ws.Cells(0, col).EntireColumn.NumberFormat = "General"
                        ws.Cells(10, col, 10 + nbrows, col).Value = ""
                    End If
                    ' The overwrite question is asked at most once, and the answer at the first
                    ' formula cell applies to all later ones. Cells without a formula are always
                    ' written.
                    Dim UserIsWarnedForFormula1 As Boolean = False
                    Dim UserAnsweredYesForFormula1 As Boolean = False
                    For Each Row As Integer In ParentColumnInfo.Keys
                        Dim Val As String = ParentColumnInfo.Item(Row)
                        If ws.Cells(Row, col).HasFormula Then
                            If Not UserIsWarnedForFormula1 Then
                                UserIsWarnedForFormula1 = True
                                Dim msgr As MsgBoxResult = MsgBox(My.Resources.OverwriteFormulas, MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.General_Question)
                                If msgr = MsgBoxResult.Yes Then
                                    UserAnsweredYesForFormula1 = True
                                End If
                            End If
                            If UserAnsweredYesForFormula1 Then
                                ws.Cells(Row, col).Value = Val
                            End If
                        Else
                            ws.Cells(Row, col).Value = Val
                        End If
                    Next
                Finally
                    ws.Protect("")
                    ws.WorkbookSet.EndUpdate()
                End Try
            End If
        End If
    End Sub

    Private Sub cmbCostField_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbCostField.SelectedIndexChanged
        Dim n As String = cmbCostField.SelectedItem
        If n IsNot Nothing AndAlso userfields.ContainsKey(n) Then
            ColumnID = userfields(n)
            If varcols.ContainsKey(ColumnID) Then
                btnOK.Enabled = True
                btnCombinations.Enabled = True
            Else
                btnOK.Enabled = False
                btnCombinations.Enabled = False
            End If
        Else
            btnOK.Enabled = False
            btnCombinations.Enabled = False
        End If
    End Sub

    Private Sub btnCombinations_Click(sender As Object, e As EventArgs) Handles btnCombinations.Click
        ' ColumnID is empty until a selection is made. A column with SetOfFields searches for that
        ' ID instead of its own.
        If ColumnID <> "" Then
            Dim ParentColID As String = ColumnID
            If varcols.ContainsKey(ColumnID) Then
                Dim column As QDAPI.ColumnDefiner = varcols(ColumnID)
                If column.SetOfFields <> "" Then
                    ParentColID = column.SetOfFields
                End If


                ' Only the first non-TEMPLATE sheet whose IV4 matches and whose IV5 is empty opens
                ' the dialog, and the loop then stops.
                For Each ws As SpreadsheetGear.IWorksheet In ParentSheet.Workbook.Worksheets
                    If ws.Cells("IV3").Text <> "TEMPLATE" Then
                        If ws.Cells("IV4").Text = ParentColID AndAlso ws.Cells("IV5").Text = "" Then

                            ' Column 0 is passed when there is no active cell. The current mapping
                            ' is handed in and replaced only on OK, so Cancel keeps the previous
                            ' one.
                            Dim frm As New frmSlaveListCombinations(ParentSheet, ws, If(Cell IsNot Nothing, Cell.Column, 0), estimate)
                            frm.ParentColumnInfo = ParentColumnInfo
                            Dim rslt As DialogResult = frm.ShowDialog()
                            If rslt = Windows.Forms.DialogResult.OK Then
                                ParentColumnInfo = frm.ParentColumnInfo
                            End If
                            frm.Dispose()

                            Exit For
                        End If
                    End If
                Next
            End If
        End If
    End Sub

End Class
End Namespace
