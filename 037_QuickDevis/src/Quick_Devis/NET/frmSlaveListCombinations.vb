
' Shows a checkbox-style grid for picking which slave categories go with each parent row, and
' writes the choices back as comma-separated lists. The form's Load handler builds the grid, with
' slave categories across the top and parent rows down the side. Each cell starts ticked when that
' row's existing list names the category. Cell edits are turned into "x" toggles, and selection
' handlers keep the header row and column out of bulk changes. OK turns every grid row back into a
' list in ParentColumnInfo, keyed by parent-sheet row, which the caller reads after the dialog
' closes.
Namespace Quick_Devis.NET
Public Class frmSlaveListCombinations
    Private ParentSheet As SpreadsheetGear.IWorksheet
    Private SlaveSheet As SpreadsheetGear.IWorksheet
    Private ParentColumn As Integer
    Private estimate As QDAPI.Estimate
    Private wsheet As SpreadsheetGear.IWorksheet
    Private values As SpreadsheetGear.Advanced.Cells.IValues
    ''' <summary>
    ''' Maps each distinct slave category text to its grid column, starting at column 1 in the order
    ''' first met on the slave sheet.
    ''' </summary>
    Private SlaveCols As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' Maps each grid row to the parent-sheet row it shows, so OK can key its results by sheet row.
    ''' </summary>
    Private ParentRows As New Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Stays False until Load finishes, so the selection handler does not rewrite selections while
    ''' the grid is being filled.
    ''' </summary>
    Private Initialized As Boolean = False
    ''' <summary>
    ''' Both input and output. If filled before Load, it replaces reading ParentColumn and needs an
    ''' entry for every listed parent row, or Item throws. After OK it holds one list per listed
    ''' row.
    ''' </summary>
    Public ParentColumnInfo As New Dictionary(Of Integer, String)

    Public Sub New(ByVal ParentSheet As SpreadsheetGear.IWorksheet, SlaveSheet As SpreadsheetGear.IWorksheet, ByVal ParentColumn As Integer, ByVal estimate As QDAPI.Estimate)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.ParentSheet = ParentSheet
        Me.SlaveSheet = SlaveSheet
        Me.ParentColumn = ParentColumn
        Me.estimate = estimate

        'Set properties for WorkbookView/Workbook         
        wbView.BackgroundCalculation = False 'Set to True to perform calculations in a background thread 
        wbView.ContextMenuStrip = Nothing 'Assign your own

        'assign workbook and worksheet objsects
        wsheet = wbView.ActiveWorksheet
        values = CType(wsheet, SpreadsheetGear.Advanced.Cells.IValues)
    End Sub

    Private Sub frmSlaveListCombinations_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim nbOfRows As Integer
        Dim i As Integer
        Dim nr As Integer
        Dim Row As Integer
        Dim Level As String

        nbOfRows = estimate.GetNbOfRows(SlaveSheet)
        i = 1
        ' Slave data is read from row 12 up to 10 + nbOfRows. Blank, header and repeated levels
        ' add no column.
        For nr = 12 To 11 + nbOfRows - 1
            Level = SlaveSheet.Cells(nr, 0).Text
            If Not estimate.RowIsAHeaderRow(SlaveSheet, nr) AndAlso Level <> "" AndAlso Not SlaveCols.ContainsKey(Level) Then
                values.SetText(0, i, Level)
                SlaveCols.Add(Level, i)
                i = i + 1
            End If
        Next
        nbOfRows = estimate.GetNbOfRows(ParentSheet)
        Row = 1
        Dim ParentColumnInfoItem As String
        ' Parent rows run from 11. Row 11 is kept even when its column 0 is empty, while other
        ' empty rows and header rows are skipped.
        For nr = 11 To 11 + nbOfRows - 1
            If Not estimate.RowIsAHeaderRow(ParentSheet, nr) AndAlso Not (Me.ParentSheet.Cells(nr, 0).Text = "" And nr <> 11) Then
                values.SetText(Row, 0, Me.ParentSheet.Cells(nr, 0).Text)
                ParentRows.Add(Row, nr)
                ParentColumnInfoItem = ""
                If ParentColumnInfo.Count > 0 Then
                    ParentColumnInfoItem = ParentColumnInfo.Item(nr)
                ElseIf ParentColumn > 0 Then
                    ParentColumnInfoItem = Me.ParentSheet.Cells(nr, ParentColumn).Text
                End If
                If ParentColumnInfoItem <> "" Then
                    ' Entries are matched exactly, with no trimming, so "A, B" yields " B", which
                    ' matches no column. Names that are not slave categories are silently dropped.
                    Dim slaveCategories As List(Of String) = ParentColumnInfoItem.Split(","c).ToList
                    For Each SlaveCategory As String In slaveCategories
                        If SlaveCols.ContainsKey(SlaveCategory) Then
                            values.SetText(Row, SlaveCols.Item(SlaveCategory), "x")
                        End If
                    Next

                End If
                Row = Row + 1
            End If
        Next
        With wsheet.UsedRange
            .Cells.HorizontalAlignment = SpreadsheetGear.HAlign.Center
            .EntireColumn.AutoFit()
            ' Everything is unlocked first, then the header row and column are locked again below.
            ' After Protect, only the tick cells can be edited.
            .Cells.Locked = False
        End With
        With wsheet.Cells(0, 0)
            .EntireRow.Interior.Color = SpreadsheetGear.Colors.LightGray
            .EntireRow.Locked = True
            .EntireColumn.Interior.Color = SpreadsheetGear.Colors.LightGray
            .EntireColumn.HorizontalAlignment = SpreadsheetGear.HAlign.Left
            .EntireColumn.Locked = True
        End With
        wsheet.Protect("")
        wbView.DisplayReference = wsheet.UsedRange.Address
        Initialized = True
    End Sub


    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim ParentRow As Integer
        Dim ParentRowNumber As Integer
        Dim Combinations As String
        Dim Column As Integer
        ParentColumnInfo.Clear()


        ' Each list follows SlaveCols order, not the order in the original text. For example, with
        ' columns A=1 and B=2, a row loaded from "B,A" comes back as "A,B". A row with no ticks
        ' gets an empty string, not a missing key.
        For Each ParentRow In ParentRows.Keys
            ParentRowNumber = ParentRows.Item(ParentRow)
            Combinations = ""
            For Each SlaveCategory As String In SlaveCols.Keys
                Column = SlaveCols.Item(SlaveCategory)
                If wsheet.Cells(ParentRow, Column).Text = "x" Then
                    If Combinations <> "" Then
                        Combinations = Combinations & ","
                    End If
                    Combinations = Combinations & SlaveCategory
                End If
            Next
            ParentColumnInfo.Add(ParentRowNumber, Combinations)
        Next
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnClearAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClearAll.Click
        Dim range As SpreadsheetGear.IRange

        'get current selection
        range = Me.wbView.RangeSelection.Subtract(wsheet.Cells(0, 0).EntireRow).Subtract(wsheet.Cells(0, 0).EntireColumn)
        If range Is Nothing Then Exit Sub
        If Not (range.LockedDefined) Then Exit Sub
        If Not range.Locked Then
            range.Value = ""
        End If


    End Sub

    Private Sub btnSetAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSetAll.Click
        Dim range As SpreadsheetGear.IRange

        'get current selection
        range = Me.wbView.RangeSelection.Subtract(wsheet.Cells(0, 0).EntireRow).Subtract(wsheet.Cells(0, 0).EntireColumn)
        If range Is Nothing Then Exit Sub
        If Not (range.LockedDefined) Then Exit Sub
        If Not range.Locked Then
            range.Value = "x"
        End If
    End Sub
    Private Sub wbView_RangeSelectionChanged(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.RangeSelectionChangedEventArgs) Handles wbView.RangeSelectionChanged


        If Not Me.Initialized Then Exit Sub
        Dim AllowedRange As SpreadsheetGear.IRange

        AllowedRange = wsheet.UsedRange

        ' Clicking the corner cell selects the whole grid. Clicking a header cell selects only
        ' that column's or row's used cells, which gives Set All and Clear All a whole category or
        ' parent row to work on.
        If Me.wbView.RangeSelection.Row = 0 AndAlso Me.wbView.RangeSelection.Column = 0 Then
            Me.wbView.RangeSelection = AllowedRange
            Exit Sub
        End If
        If Me.wbView.RangeSelection.Row = 0 Then
            AllowedRange = AllowedRange.Intersect(Me.wbView.RangeSelection.EntireColumn)
            Me.wbView.RangeSelection = AllowedRange
            Exit Sub
        End If
        If Me.wbView.RangeSelection.Column = 0 Then
            AllowedRange = AllowedRange.Intersect(Me.wbView.RangeSelection.EntireRow)
            Me.wbView.RangeSelection = AllowedRange
        End If
    End Sub

    Private Sub wbView_CellBeginEdit(sender As Object, e As SpreadsheetGear.Windows.Forms.CellBeginEditEventArgs) Handles wbView.CellBeginEdit
        ' Every edit is cancelled. On an unlocked cell it flips between "x" and empty instead, so
        ' no free text can reach the OK handler.
        If Me.wbView.ActiveCell.Locked Then
            e.Cancel = True
            Exit Sub
        End If
        If Me.wbView.ActiveCell.Text = "x" Then
            Me.wbView.ActiveCell.Value = ""
        Else
            Me.wbView.ActiveCell.Value = "x"
        End If
        e.Cancel = True
    End Sub

    Private Sub btnInfo1_MouseHover(sender As Object, e As EventArgs) Handles btnInfo1.MouseHover
        Dim pnt As Point

        ' Puts the help label to the left of the button, 3 pixels clear of it and 16 pixels lower.
        pnt.X = btnInfo1.Location.X - Me.lblText1.Width - 3
        pnt.Y = btnInfo1.Location.Y + 16
        Me.lblText1.Location = pnt
        Me.lblText1.Visible = True

    End Sub

    Private Sub btnInfo1_MouseLeave(sender As Object, e As EventArgs) Handles btnInfo1.MouseLeave
        Me.lblText1.Visible = False
    End Sub
End Class
End Namespace
