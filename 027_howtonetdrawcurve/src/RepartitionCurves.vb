' Runs a curve-library dialog that lists repartition curves, draws the selected one in a picture
' box, lets the user edit it, and writes it back to a spreadsheet row. Curves come from two
' workbooks: a system workbook and a user workbook, which is restored from a compressed blob in
' the estimate's environment and saved back to it. Selecting a list row makes ReadACurve decode
' that row into the shared point arrays, and the Paint handler draws those arrays. Saving first
' samples the drawn picture with ReadCurveToArray, then SaveTheCurve writes the points, type, line
' style and 550 sampled heights into the row. EditMode, ChangeMade and the active curve type are
' shared by all handlers and decide whether a click adds a point, opens an editor dialog or does
' nothing, while export and import move one row's columns 0 to 695 to and from a text file, one
' value per line.
Imports QDAPI.clReadCurves
Imports System.IO
Imports SpreadsheetGear.Formatting
Imports SpreadsheetGear.Shapes
Imports SpreadsheetGear.Drawing
Imports SpreadsheetGear

Public Class RepartitionCurves

    ''' <summary>
    ''' Pixel position of a relative-percent point, with the percentage the Paint handler prints
    ''' beside it.
    ''' </summary>
    Private Structure FontDisplay
        Dim x As Single
        Dim y As Single
        Dim Percent As Double
    End Structure

    ''' <summary>
    ''' Editing mode passed to frmEditPoints or used to choose the peaks dialog; EditMyCurve
    ''' branches on it.
    ''' </summary>
    Private Enum TypeOfEdit
        Points = 0
        Relative = 1
        Absolute = 2
        Peaks = 3
    End Enum

    Private Estimate As QDAPI.Estimate
    ''' <summary>
    ''' Peaks settings last applied by FillPositionOfGraphicPointsPeaks. The value -1 means none
    ''' yet, and Paint prints the period label only when the period is between 1 and 100.
    ''' </summary>
    Private currentPeriodForPeaks As Integer = -1
    Private currentUnitForPeaks As Ixdaza.CommonApi.PeakCurveUnit = Ixdaza.CommonApi.PeakCurveUnit.Monthly
    Private currentStartAfterPeriod As Boolean = False


    ''' <summary>
    ''' Up to 51 drawn points, with pixel x in column 0 and pixel y in column 1. A slot whose x and
    ''' y are both 0 counts as empty, and the drawing and removal loops treat only slots with both
    ''' coordinates positive as points.
    ''' </summary>
    Private PositionOfGraphicPoints(50, 1) As Integer
    ''' <summary>
    ''' Up to 51 numeric point definitions whose meaning depends on the curve type. Points curves
    ''' hold percent x and percent y, relative curves hold percent x and a fraction from 0 to 1, and
    ''' peaks curves keep period, unit code and start flag in column 0 of rows 0, 1 and 2. The fill
    ''' and save routines skip values outside 0 to 100, such as the -1 that ClearArrayOfPoints
    ''' writes.
    ''' </summary>
    Private DefinitionOfPoints(50, 1) As Double
    Private TypeOfCurveWhichIsActive As TypeOfRepartitionCurve = TypeOfRepartitionCurve.GraphicCurve
    ''' <summary>
    ''' Raised once a left click finds no free slot in PositionOfGraphicPoints; cleared when a point
    ''' is removed or the arrays are cleared.
    ''' </summary>
    Private CannotAddPoints As Boolean = False
    Private EditMode As Boolean = False
    ''' <summary>
    ''' Marks unsaved edits so that Cancel asks before discarding them; SetEditMode(False) resets
    ''' it.
    ''' </summary>
    Private ChangeMade As Boolean = False
    ''' <summary>
    ''' Stays False until Form1_Load finishes, so the list selection raised while the list is being
    ''' filled does not run ReadACurve early.
    ''' </summary>
    Private FormLoaded As Boolean = False
    ''' <summary>
    ''' Height of the drawn curve in each of the 550 pixel columns. ReadCurveToArray fills it and
    ''' SaveTheCurve writes it to columns 146 to 695.
    ''' </summary>
    Private ArrayData(549) As Integer
    Private LocalworkbookSet As SpreadsheetGear.IWorkbookSet = Nothing
    Private SystemWorkbook As SpreadsheetGear.IWorkbook = QDAPI.Common.WorkbookForSystemCurves
    Private CustomWorkbook As SpreadsheetGear.IWorkbook = QDAPI.Common.WorkbookForCustomCurves
    ''' <summary>
    ''' workbook1 always holds the system curves and workbook2 the user curves; only workbook2 is
    ''' persisted, through SaveUserWorkbook.
    ''' </summary>
    Private workbook1 As SpreadsheetGear.IWorkbook
    Private workbook2 As SpreadsheetGear.IWorkbook

    ''' <summary>
    ''' Results exchanged with the caller: Form1_Load preselects MnemonicOfSelectedCurve when it is
    ''' set, and SelectCurve_Click fills both fields before disposing the form.
    ''' </summary>
    Public MnemonicOfSelectedCurve As String = ""
    Public FullNameOfSelectedCurve As String = ""


    ''' <summary>
    ''' Picks the two curve workbooks. The user workbook comes from the blob stored under the same
    ''' environment key and arguments that SaveUserWorkbook writes, so curves saved earlier are
    ''' reloaded; the blob is inflated and opened in its own workbook set. When no blob exists, the
    ''' shared custom-curves workbook is used instead.
    ''' </summary>
    Public Sub New(ByVal Estimate As QDAPI.Estimate)
        InitializeComponent()
        workbook1 = Me.SystemWorkbook
        Me.Estimate = Estimate

        Dim localBlob As Byte() = Estimate.GetBlobFromEnviron("#RepartitionCurves#", -1, False)
        If localBlob IsNot Nothing Then
            Dim unCompressedBlob As Byte() = Estimate.MyAPI.InflateByteArray(localBlob)

            ' A separate workbook set keeps the restored user workbook apart from the sets that
            ' hold the shared workbooks.
            Dim workbookSet As SpreadsheetGear.IWorkbookSet = SpreadsheetGear.Factory.GetWorkbookSet()
            Me.workbook2 = workbookSet.Workbooks.OpenFromMemory(unCompressedBlob)
        Else
            Me.workbook2 = Me.CustomWorkbook
        End If
    End Sub

    ''' <summary>
    ''' Asks the curve reader to make sure curves are loaded as the form closes, after a save,
    ''' import or removal may have called SetMustReload.
    ''' </summary>
    Private Sub RepartitionCurves_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Me.Estimate.EsClReadCurves.EnsureRepartitionCurvesAreLoaded(Me.Estimate)
    End Sub

    ''' <summary>
    ''' Detaches the mouse handler that Form1_Load attaches by hand; PictureBox1_MouseDown has no
    ''' Handles clause, so this pair of statements is its only wiring.
    ''' </summary>
    Private Sub Form1_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave
        RemoveHandler PictureBox1.MouseDown, AddressOf PictureBox1_MouseDown
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Curves are made ready before the list is built from the workbooks.
        Me.Estimate.EsClReadCurves.EnsureRepartitionCurvesAreLoaded(Me.Estimate)

        AddHandler Me.PictureBox1.MouseDown, AddressOf PictureBox1_MouseDown
        Me.ListView1.View = System.Windows.Forms.View.Details
        Me.ListView1.GridLines = True
        Me.ListView1.FullRowSelect = True
        Me.ListView1.HideSelection = False
        Me.ListView1.MultiSelect = False

        ' Index 0 draws a smooth curve and index 1 straight segments; both Paint and SaveTheCurve
        ' read this index.
        Me.ComboBox1.Items.Clear()
        Me.ComboBox1.Items.Add("Curve")
        Me.ComboBox1.Items.Add("Lines")
        Me.ComboBox1.SelectedIndex = 0

        ' Initialize the ListView control.
        Me.ListView1.Columns.Add("Name", Me.ListView1.Width - 92)
        Me.ListView1.Columns.Add("Type", 70)
        ' The zero width hides the mnemonic column, yet ReadACurve, SaveACurve, removal and export
        ' all identify the selected curve by this sub-item.
        Me.ListView1.Columns.Add("Mnemonic", 0)
        Me.ListView1.HeaderStyle = ColumnHeaderStyle.Clickable

        ' Preselects the curve requested by the caller, or the system LINEAR curve by default;
        ' system mnemonics appear in the list with a leading backslash.
        If Me.MnemonicOfSelectedCurve <> "" Then
            FillListBoxForCurves(MnemonicOfSelectedCurve)
        Else
            FillListBoxForCurves("\LINEAR")
        End If

        ' Shows the read-only background before the first curve is drawn; SetEditMode swaps in
        ' PictureBox3's image while editing.
        PictureBox1.Image = PictureBox2.Image
        ReadACurve()
        SetEditMode(False)
        ' Set last, so that ListView1_SelectedIndexChanged ignores the selections made while
        ' loading.
        Me.FormLoaded = True
    End Sub

    ''' <summary>
    ''' Rebuilds the list from both workbooks and selects the row matching ActiveMnemonic. Curve
    ''' rows start at row 3 of each first sheet. System rows carry a backslash before the mnemonic
    ''' in the hidden column, while user rows keep the mnemonic as stored.
    ''' </summary>
    Private Sub FillListBoxForCurves(ByVal ActiveMnemonic As String)

        Dim lsCurvesMnemonic() As String = Nothing
        Dim lsCurvesFullName() As String = Nothing
        Dim lsCurveSystem() As String = Nothing

        Dim ws As SpreadsheetGear.IWorksheet = workbook1.Worksheets(0)
        Dim lineI As Integer

        'jump over the system curves already defined
        For lineI = 3 To 1000
            ' Scans rows from 3 until the first row whose column 0 is not text or is empty. Each
            ' known system mnemonic gets its display name from the localized resources, and
            ' unknown mnemonics keep whatever column 1 already holds.
            Dim curveMnemonic As String = ""
            If ws.Range(lineI, 0).ValueType = SpreadsheetGear.ValueType.Text Then
                curveMnemonic = ws.Range(lineI, 0).Value.ToString()
            Else
                Exit For
            End If
            If curveMnemonic = "" Then
                Exit For
            End If

            Select Case curveMnemonic
                Case "LINEAR"
                    ws.Range(lineI, 1).Value = My.Resources.LINEAR
                Case "LININCHALF"
                    ws.Range(lineI, 1).Value = My.Resources.LININCHALF
                Case "LININCAFTTHIRD"
                    ws.Range(lineI, 1).Value = My.Resources.LININCAFTTHIRD
                Case "LININCAFTTWOTHIRDS"
                    ws.Range(lineI, 1).Value = My.Resources.LININCAFTTWOTHIRDS
                Case "LININCAFTAQUATER"
                    ws.Range(lineI, 1).Value = My.Resources.LININCAFTAQUATER
                Case "LININCAFTTHREEQUATER"
                    ws.Range(lineI, 1).Value = My.Resources.LININCAFTTHREEQUATER
                Case "ALLATSTART"
                    ws.Range(lineI, 1).Value = My.Resources.ALLATSTART
                Case "ALLATEND"
                    ws.Range(lineI, 1).Value = My.Resources.ALLATEND
                Case "LININCREASING"
                    ws.Range(lineI, 1).Value = My.Resources.LININCREASING
                Case "LINDECREASING"
                    ws.Range(lineI, 1).Value = My.Resources.LINDECREASING
                Case "BATHTUB"
                    ws.Range(lineI, 1).Value = My.Resources.BATHTUB
                Case "LINAFTHALF"
                    ws.Range(lineI, 1).Value = My.Resources.LINAFTHALF
                Case "LINAFTTHIRD"
                    ws.Range(lineI, 1).Value = My.Resources.LINAFTTHIRD
                Case "LINAFTTWOTHIRDS"
                    ws.Range(lineI, 1).Value = My.Resources.LINAFTTWOTHIRDS
                Case "LINAFTAQUATER"
                    ws.Range(lineI, 1).Value = My.Resources.LINAFTAQUATER
                Case "LINAFTTHREEQUATER"
                    ws.Range(lineI, 1).Value = My.Resources.LINAFTTHREEQUATER
                Case "LINDECHALF"
                    ws.Range(lineI, 1).Value = My.Resources.LINDECHALF
                Case "LINDECAFTTHIRD"
                    ws.Range(lineI, 1).Value = My.Resources.LINDECAFTTHIRD
                Case "LINDECAFTTWOTHIRDS"
                    ws.Range(lineI, 1).Value = My.Resources.LINDECAFTTWOTHIRDS
                Case "LINDECAFTAQUATER"
                    ws.Range(lineI, 1).Value = My.Resources.LINDECAFTAQUATER
                Case "LINDECAFTTHREEQUATER"
                    ws.Range(lineI, 1).Value = My.Resources.LINDECAFTTHREEQUATER
                Case "LINBEFHALF"
                    ws.Range(lineI, 1).Value = My.Resources.LINBEFHALF
                Case "LINBEFTHIRD"
                    ws.Range(lineI, 1).Value = My.Resources.LINBEFTHIRD
                Case "LINBEFTWOTHIRDS"
                    ws.Range(lineI, 1).Value = My.Resources.LINBEFTWOTHIRDS
                Case "LINBEFAQUATER"
                    ws.Range(lineI, 1).Value = My.Resources.LINBEFAQUATER
                Case "LINBEFTHREEQUATER"
                    ws.Range(lineI, 1).Value = My.Resources.LINBEFTHREEQUATER
                Case "PARABOLIC"
                    ws.Range(lineI, 1).Value = My.Resources.PARABOLIC
                Case "QUADRATIC"
                    ws.Range(lineI, 1).Value = My.Resources.QUADRATIC
            End Select

        Next

        ' IValues gives raw cell access. A Nothing cell ends the list, while a non-text cell is
        ' skipped without ending it.
        Dim iCells As SpreadsheetGear.Advanced.Cells.IValues = CType(ws, SpreadsheetGear.Advanced.Cells.IValues)

        ' lLastLine is the last used index of the three parallel arrays, which grow by one slot
        ' per curve with ReDim Preserve.
        Dim lLastLine As Integer = -1
        For lineI = 3 To 999
            If Not IsNothing(iCells(lineI, 0)) Then
                If iCells(lineI, 0).Type = Advanced.Cells.ValueType.Text Then
                    lLastLine = lLastLine + 1
                    ReDim Preserve lsCurvesMnemonic(lLastLine)
                    lsCurvesMnemonic(lLastLine) = iCells(lineI, 0).Text
                    ReDim Preserve lsCurvesFullName(lLastLine)
                    lsCurvesFullName(lLastLine) = iCells(lineI, 1).Text
                    ReDim Preserve lsCurveSystem(lLastLine)
                    lsCurveSystem(lLastLine) = "SYSTEM"
                End If
            Else
                Exit For
            End If
        Next

        ' User curves are appended after the system ones in the same arrays, so the list shows
        ' system curves first.
        ws = workbook2.Worksheets(0)

        'identify curves which are owned by the user
        Dim iCells2 As SpreadsheetGear.Advanced.Cells.IValues = CType(ws, SpreadsheetGear.Advanced.Cells.IValues)
        For lineI = 3 To 999
            If Not IsNothing(iCells2(lineI, 0)) Then
                If iCells2(lineI, 0).Type = Advanced.Cells.ValueType.Text Then
                    lLastLine = lLastLine + 1
                    ReDim Preserve lsCurvesMnemonic(lLastLine)
                    lsCurvesMnemonic(lLastLine) = iCells2(lineI, 0).Text
                    ReDim Preserve lsCurvesFullName(lLastLine)
                    lsCurvesFullName(lLastLine) = iCells2(lineI, 1).Text
                    ReDim Preserve lsCurveSystem(lLastLine)
                    lsCurveSystem(lLastLine) = "OWNER"
                End If
            Else
                Exit For
            End If
        Next

        ListView1.Items.Clear()

        ' If no row matches, this unattached item is the one marked as selected, so no list row
        ' ends up selected.
        Dim itemToBeProessed As New ListViewItem
        For lineI = 0 To lsCurvesMnemonic.Length - 1
            Dim i As New ListViewItem
            i.Text = lsCurvesFullName(lineI)
            ' The Type sub-item, System or Owner, is what every later handler tests to choose the
            ' workbook.
            If lsCurveSystem(lineI) = "SYSTEM" Then
                i.SubItems.Add("System")
                i.SubItems.Add("\" + lsCurvesMnemonic(lineI))
                ' Matches whether the caller passes the mnemonic with or without the backslash;
                ' for example, both LINEAR and \LINEAR select the system LINEAR row.
                If "\" + lsCurvesMnemonic(lineI) = ActiveMnemonic Or "\" + lsCurvesMnemonic(lineI) = "\" + ActiveMnemonic Then
                    itemToBeProessed = i
                End If
            Else
                i.SubItems.Add("Owner")
                i.SubItems.Add(lsCurvesMnemonic(lineI))
                ' User mnemonics must match exactly, case included.
                If lsCurvesMnemonic(lineI) = ActiveMnemonic Then
                    itemToBeProessed = i
                End If
            End If
            ListView1.Items.Add(i)
        Next
        ' The selection raises ListView1_SelectedIndexChanged, which reloads the curve once
        ' FormLoaded is True.
        itemToBeProessed.Selected = True
        itemToBeProessed.EnsureVisible()
    End Sub

    ''' <summary>
    ''' Column that currently shows a sort marker. Its header text carries a two-character prefix,
    ''' which is stripped when another sort starts.
    ''' </summary>
    Private m_SortingColumn As ColumnHeader

    ''' <summary>
    ''' The sort state lives in the header text. A first click on a column shows "&gt; " and sorts
    ''' descending, a click on a column showing "&gt; " switches to "&lt; " and sorts ascending, and
    ''' a click on one showing "&lt; " returns to "&gt; " and descending. Only Ascending maps to an
    ''' ascending comparer; None maps to Descending.
    ''' </summary>
    Private Sub lvwBooks_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) Handles ListView1.ColumnClick
        ' Get the new sorting column.
        Dim new_sorting_column As ColumnHeader = Me.ListView1.Columns(e.Column)
        ' Figure out the new sorting order.
        Dim sort_order As System.Windows.Forms.SortOrder
        If Me.m_SortingColumn Is Nothing Then
            ' New column. Sort ascending.
            sort_order = System.Windows.Forms.SortOrder.None
        Else
            ' See if this is the same column.
            If new_sorting_column.Equals(Me.m_SortingColumn) Then
                ' Same column. Switch the sort order.
                If Me.m_SortingColumn.Text.StartsWith("> ") Then
                    sort_order = System.Windows.Forms.SortOrder.Ascending
                Else
                    sort_order = System.Windows.Forms.SortOrder.None
                End If
            Else
                ' New column. Sort ascending.
                sort_order = System.Windows.Forms.SortOrder.None
            End If
            ' Remove the old sort indicator.
            Me.m_SortingColumn.Text = m_SortingColumn.Text.Substring(2)
        End If

        ' Display the new sort order.
        Me.m_SortingColumn = new_sorting_column
        If sort_order = System.Windows.Forms.SortOrder.None Then
            Me.m_SortingColumn.Text = "> " & Me.m_SortingColumn.Text
        Else
            Me.m_SortingColumn.Text = "< " & Me.m_SortingColumn.Text
        End If

        ' Create a comparer.
        Me.ListView1.ListViewItemSorter = New ListViewComparer(e.Column, If(sort_order = System.Windows.Forms.SortOrder.Ascending, SpreadsheetGear.SortOrder.Ascending, SpreadsheetGear.SortOrder.Descending))

        ' Sort.
        Me.ListView1.Sort()
    End Sub

    ''' <summary>
    ''' Compares two list rows by the text of one column. Values that both parse as numbers are
    ''' compared by value, values that both parse as dates are compared by time, and anything else
    ''' is compared as strings. A row lacking that sub-item compares as an empty string, and
    ''' descending order just swaps the operands.
    ''' </summary>
    Public Class ListViewComparer
        Implements System.Collections.IComparer

        Private m_ColumnNumber As Integer
        Private m_SortOrder As SpreadsheetGear.SortOrder

        Public Sub New(ByVal column_number As Integer, ByVal sort_order As SpreadsheetGear.SortOrder)
            Me.m_ColumnNumber = column_number
            Me.m_SortOrder = sort_order
        End Sub

        ' Compare the items in the appropriate column
        ' for objects x and y.
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim item_x As System.Windows.Forms.ListViewItem = CType(x, System.Windows.Forms.ListViewItem)
            Dim item_y As System.Windows.Forms.ListViewItem = CType(y, System.Windows.Forms.ListViewItem)

            ' Get the sub-item values.
            Dim string_x As String
            ' Rows with fewer sub-items than the column number count as empty, so they sort
            ' together.
            If item_x.SubItems.Count <= Me.m_ColumnNumber Then
                string_x = ""
            Else
                string_x = item_x.SubItems(Me.m_ColumnNumber).Text
            End If

            Dim string_y As String
            If item_y.SubItems.Count <= Me.m_ColumnNumber Then
                string_y = ""
            Else
                string_y = item_y.SubItems(Me.m_ColumnNumber).Text
            End If

            ' Compare them.
            If Me.m_SortOrder = SpreadsheetGear.SortOrder.Ascending Then
                ' Both values must be numeric for a numeric comparison; for example, 9 sorts
                ' before 10 here, but after it when compared as text.
                If IsNumeric(string_x) And IsNumeric(string_y) Then
                    Return CDbl(string_x).CompareTo(CDbl(string_y))
                Else
                    If IsDate(string_x) And IsDate(string_y) Then
                        Return DateTime.Parse(string_x).CompareTo(DateTime.Parse(string_y))
                    Else
                        Return String.Compare(string_x, string_y)
                    End If
                End If
            Else
                If IsNumeric(string_x) And IsNumeric(string_y) Then
                    Return CDbl(string_y).CompareTo(CDbl(string_x))
                Else
                    If IsDate(string_x) And IsDate(string_y) Then
                        Return DateTime.Parse(string_y).CompareTo(DateTime.Parse(string_x))
                    Else
                        Return String.Compare(string_y, string_x)
                    End If
                End If
            End If
        End Function

    End Class

    ''' <summary>
    ''' Does nothing outside edit mode. For every type other than the free-hand graphic curve, a
    ''' left click reopens the matching editor dialog instead of placing a point. For the graphic
    ''' curve, a left click adds a point, a right click removes the nearest one, and a middle click
    ''' does nothing.
    ''' </summary>
    Private Sub PictureBox1_MouseDown(sender As Object, e As MouseEventArgs)

        If EditMode = False Then
            Exit Sub
        End If

        ' Non-graphic curves are defined by numbers, so only the left button reacts, by opening
        ' the editor; right and middle clicks are ignored. The editor's result only decides which
        ' Exit Sub is taken.
        If TypeOfCurveWhichIsActive <> TypeOfRepartitionCurve.GraphicCurve Then
            Select Case e.Button
                Case System.Windows.Forms.MouseButtons.Left
                    Select Case TypeOfCurveWhichIsActive
                        Case TypeOfRepartitionCurve.PointsCurve
                            If EditMyCurve(TypeOfEdit.Points) = False Then
                                Exit Sub
                            End If

                        Case TypeOfRepartitionCurve.RelativePercentCurve
                            If EditMyCurve(TypeOfEdit.Relative) = False Then
                                Exit Sub
                            End If

                        Case TypeOfRepartitionCurve.PeaksCurve
                            If EditMyCurve(TypeOfEdit.Peaks) = False Then
                                Exit Sub
                            End If

                            Exit Sub
                        Case Else
                            If EditMyCurve(TypeOfEdit.Absolute) = False Then
                                Exit Sub
                            End If

                    End Select
            End Select
            Exit Sub
        End If

        Select Case e.Button
            Case System.Windows.Forms.MouseButtons.Left
                ' At most 51 points are stored. The flag is raised only after a click fails to
                ' find a free slot, so that first overflowing click still draws a marker, which
                ' the following Refresh removes; only later clicks show the message.
                If CannotAddPoints = True Then
                    QDAPI.Common.MsgBox(My.Resources.TooManyPoints50allowed, MsgBoxStyle.Exclamation, My.Resources.TooManyPoints, 0)
                    Exit Sub
                End If
                ' The marker is drawn straight onto the window. It is transient, because the
                ' Refresh below repaints the box and RedrawAllPoints then draws every stored point
                ' again.
                Dim pointPen As Pen = New Pen(System.Drawing.Color.FromArgb(140, 10, 140))
                Dim g As Graphics = Graphics.FromHwnd(PictureBox1.Handle)
                Dim rect As Rectangle = New Rectangle(e.X - 3, e.Y - 3, 6, 6)
                g.DrawRectangle(pointPen, rect)
                g.Dispose()
                pointPen.Dispose()
                Dim found As Boolean = False
                ' The point goes into the first empty slot, so points keep click order rather than
                ' x order; Paint sorts them by x before drawing.
                For i As Integer = 0 To 50
                    If PositionOfGraphicPoints(i, 0) = 0 And PositionOfGraphicPoints(i, 1) = 0 Then
                        PositionOfGraphicPoints(i, 0) = e.X
                        PositionOfGraphicPoints(i, 1) = e.Y
                        found = True
                        Exit For
                    End If
                Next
                If found = False Then
                    CannotAddPoints = True
                End If
                PictureBox1.Refresh()

                'Refresh current points
                RedrawAllPoints()

                ChangeMade = True
            Case System.Windows.Forms.MouseButtons.Right

                ' Picks the stored point whose x and y are each within 3 pixels of the click and
                ' whose summed distance is smallest. For a click at (100, 50), a point at (101,
                ' 50) at distance 1 wins over one at (102, 51) at distance 3. The sum is at most
                ' 6, so the starting limit of 10 never rules out a candidate.
                Dim oldDistance As Integer = 0
                Dim minDistance As Integer = 10
                Dim ptFound As Integer = -1
                Dim shiftIndice As Integer = 0

                For i As Integer = 0 To 50
                    If PositionOfGraphicPoints(i, 0) > 0 And PositionOfGraphicPoints(i, 1) > 0 Then
                        If Math.Abs(PositionOfGraphicPoints(i, 0) - e.X) <= 3 Then
                            If Math.Abs(PositionOfGraphicPoints(i, 1) - e.Y) <= 3 Then
                                If Math.Abs(PositionOfGraphicPoints(i, 0) - e.X) + Math.Abs(PositionOfGraphicPoints(i, 1) - e.Y) < minDistance Then
                                    minDistance = Math.Abs(PositionOfGraphicPoints(i, 0) - e.X) + Math.Abs(PositionOfGraphicPoints(i, 1) - e.Y)
                                    ptFound = i
                                End If
                            End If
                        End If
                    End If
                Next
                ' A right click with no point close enough still repaints and sets ChangeMade.
                If ptFound > -1 Then
                    ' Overdraws the marker in white before the slot is freed.
                    Dim pointPen As Pen = New Pen(System.Drawing.Color.White)
                    Dim g As Graphics = Graphics.FromHwnd(PictureBox1.Handle)
                    Dim rect As Rectangle = New Rectangle(PositionOfGraphicPoints(ptFound, 0) - 3, PositionOfGraphicPoints(ptFound, 1) - 3, 6, 6)
                    g.DrawRectangle(pointPen, rect)
                    g.Dispose()
                    pointPen.Dispose()
                    PositionOfGraphicPoints(ptFound, 0) = 0
                    PositionOfGraphicPoints(ptFound, 1) = 0
                    ' Shifts every later slot down by one so that the used slots stay contiguous,
                    ' then empties the last slot. A slot is now free, so adding points is allowed
                    ' again.
                    For i1 As Integer = ptFound + 1 To 50
                        PositionOfGraphicPoints(i1 - 1, 0) = PositionOfGraphicPoints(i1, 0)
                        PositionOfGraphicPoints(i1 - 1, 1) = PositionOfGraphicPoints(i1, 1)
                    Next
                    PositionOfGraphicPoints(50, 0) = 0
                    PositionOfGraphicPoints(50, 1) = 0
                    CannotAddPoints = False
                End If

                PictureBox1.Refresh()

                'Refresh current points
                RedrawAllPoints()

                ChangeMade = True
            Case System.Windows.Forms.MouseButtons.Middle

        End Select

    End Sub

    ''' <summary>
    ''' Clearing points counts as a change only in edit mode, where Cancel then asks before
    ''' discarding it.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles ClearPoints.Click
        If EditMode = True Then
            ChangeMade = True
        End If

        ClearArrayOfPoints()

        PictureBox1.Refresh()
        RedrawAllPoints()

    End Sub

    ''' <summary>
    ''' Draws the curve type label, the peaks settings when they apply, and the curve built from
    ''' PositionOfGraphicPoints. Relative-percent curves are drawn as steps with shaded bands and
    ''' percent labels, while other types join the stored points directly. The blue line's colour is
    ''' what ReadCurveToArray looks for when it samples the picture, so changing it changes what
    ''' gets saved.
    ''' </summary>
    Private Sub PictureBox1_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint

        ' The percent labels below strip trailing zeros back to this separator.
        Dim Decimal_DecimalSymbol As String = CStr(QDAPI.Common.DecimalSeparator)
        Dim displayP() As Point = Nothing
        Dim displayR() As Rectangle = Nothing
        Dim ptToUse() As FontDisplay = Nothing

        Dim maxLn As Integer = 0
        Dim nbPoints As Integer = 0
        Dim typeOfCurve As String = ""

        Select Case TypeOfCurveWhichIsActive
            Case TypeOfRepartitionCurve.GraphicCurve
                typeOfCurve = "Graphic"
            Case TypeOfRepartitionCurve.MonthlyPercentRepartitionCurve
                typeOfCurve = "Monthly %"
            Case TypeOfRepartitionCurve.PointsCurve
                typeOfCurve = "Points"
            Case TypeOfRepartitionCurve.RelativePercentCurve
                typeOfCurve = "Relative %"
            Case TypeOfRepartitionCurve.PeaksCurve
                typeOfCurve = "Peaks"
        End Select


        Dim fontDisplayCurve As Font = New Font("Arial", 12, FontStyle.Bold)
        ' The type label sits in the top right area of the box; a type outside the five listed
        ' cases draws an empty label.
        Dim ptDisplay As New Point(450, 2)
        e.Graphics.DrawString(typeOfCurve, fontDisplayCurve, Brushes.Orange, ptDisplay)

        Dim fontDisplayPeriod As Font = New Font("Arial", 12, FontStyle.Bold)
        If TypeOfCurveWhichIsActive = TypeOfRepartitionCurve.PeaksCurve Then
            Dim ptDisplay1 As New Point(350, 55)
            e.Graphics.DrawString("Period:", fontDisplayCurve, Brushes.Orange, ptDisplay1)

            ' A period outside 1 to 100, including the initial -1, shows neither the period text
            ' nor the start text.
            Dim displayPeriod As String = Me.currentPeriodForPeaks.ToString + " "
            If currentPeriodForPeaks >= 1 AndAlso Not currentPeriodForPeaks > 100 Then
                Select Case currentUnitForPeaks
                    Case Ixdaza.CommonApi.PeakCurveUnit.Daily
                        displayPeriod += My.Resources.Day
                    Case Ixdaza.CommonApi.PeakCurveUnit.Weekly
                        displayPeriod += My.Resources.Week
                    Case Ixdaza.CommonApi.PeakCurveUnit.Monthly
                        displayPeriod += My.Resources.Month
                    Case Ixdaza.CommonApi.PeakCurveUnit.Quarterly
                        displayPeriod += My.Resources.Quarter
                    Case Ixdaza.CommonApi.PeakCurveUnit.Quadrimesters
                        displayPeriod += My.Resources.Quadrimester
                    Case Ixdaza.CommonApi.PeakCurveUnit.Semesterly
                        displayPeriod += My.Resources.Semester
                    Case Ixdaza.CommonApi.PeakCurveUnit.Yearly
                        displayPeriod += My.Resources.Year
                    Case Ixdaza.CommonApi.PeakCurveUnit.Decadal
                        displayPeriod += My.Resources.Decade
                End Select
                ' A plural s is appended for periods above 1, after the unit resource; a period of
                ' 1 stays singular.
                displayPeriod += If(currentPeriodForPeaks > 1, "s", "")
                Dim ptDisplay2 As New Point(350, 75)

                e.Graphics.DrawString(displayPeriod, fontDisplayPeriod, Brushes.DarkBlue, ptDisplay2)


                ' The start flag picks one of two fixed texts, drawn 20 pixels below the period.
                If Me.currentStartAfterPeriod = False Then
                    Dim ptDisplay3 As New Point(350, 95)
                    e.Graphics.DrawString("Starts at the begining", fontDisplayPeriod, Brushes.DarkBlue, ptDisplay3)
                Else
                    Dim ptDisplay3 As New Point(350, 95)
                    e.Graphics.DrawString("Starts after one period", fontDisplayPeriod, Brushes.DarkBlue, ptDisplay3)
                End If
            End If
        End If

        Select Case TypeOfCurveWhichIsActive
            Case TypeOfRepartitionCurve.RelativePercentCurve
                ' Builds a step outline: each point after the first is preceded by an extra point
                ' one pixel to its left, at the previous stored point's height. Points (100, 80)
                ' and then (200, 40) give (100, 80), (200, 40) and (199, 80), which the x sort
                ' turns into a flat run at 80 followed by a jump to 40.
                Dim yLast As Single = -1
                Dim xMax As Single = -1
                Dim yMax As Single = -1
                Dim pMax As Double = -1

                For i As Integer = 0 To 50
                    If PositionOfGraphicPoints(i, 0) > 0 And PositionOfGraphicPoints(i, 1) > 0 Then
                        If PositionOfGraphicPoints(i, 0) > xMax Then
                            xMax = PositionOfGraphicPoints(i, 0)
                            yMax = PositionOfGraphicPoints(i, 1)
                            ' Keeps the rightmost point and its percentage, so that the last level
                            ' can be carried to the right edge.
                            pMax = DefinitionOfPoints(i, 1) * 100
                        End If
                        ReDim Preserve displayP(nbPoints)
                        displayP(nbPoints) = New Point(PositionOfGraphicPoints(i, 0), PositionOfGraphicPoints(i, 1))
                        nbPoints = nbPoints + 1

                        ' Each real point also gets a label entry with its percentage; the
                        ' one-pixel helper points get none.
                        ReDim Preserve ptToUse(maxLn)
                        ptToUse(maxLn).x = PositionOfGraphicPoints(i, 0)
                        ptToUse(maxLn).y = PositionOfGraphicPoints(i, 1)
                        ptToUse(maxLn).Percent = DefinitionOfPoints(i, 1) * 100
                        maxLn = maxLn + 1

                        If yLast >= 0 Then
                            If PositionOfGraphicPoints(i, 0) - 1 >= 0 Then
                                ReDim Preserve displayP(nbPoints)
                                displayP(nbPoints) = New Point(PositionOfGraphicPoints(i, 0) - 1, yLast)
                                nbPoints = nbPoints + 1
                            End If
                        End If
                        yLast = PositionOfGraphicPoints(i, 1)
                    End If
                Next
                ' Extends the last level to x 550, the right edge, with a label that repeats the
                ' same percentage, unless the rightmost point already sits there.
                If xMax >= 0 And xMax <> 550 And yMax >= 0 Then
                    ReDim Preserve displayP(nbPoints)
                    displayP(nbPoints) = New Point(550, yMax)
                    nbPoints = nbPoints + 1

                    ReDim Preserve ptToUse(maxLn)
                    ptToUse(maxLn).x = 550
                    ptToUse(maxLn).y = yMax
                    ptToUse(maxLn).Percent = pMax
                    maxLn = maxLn + 1

                End If
            ' Every other type draws the stored points exactly as they are, with no added helper
            ' points.
            Case Else
                For i As Integer = 0 To 50
                    If PositionOfGraphicPoints(i, 0) > 0 And PositionOfGraphicPoints(i, 1) > 0 Then
                        ReDim Preserve displayP(nbPoints)
                        displayP(nbPoints) = New Point(PositionOfGraphicPoints(i, 0), PositionOfGraphicPoints(i, 1))
                        nbPoints = nbPoints + 1
                    End If
                Next
        End Select

        ' Fewer than two points draw no line, bands or markers at all.
        If nbPoints > 1 Then
            'arrange the point so the are displayed in ascending x
            For z As Integer = 0 To nbPoints - 1
                For t As Integer = 1 To nbPoints - 1
                    If displayP(t).X < displayP(t - 1).X Then
                        Dim ptIntermediate As Point = displayP(t)
                        displayP(t) = displayP(t - 1)
                        displayP(t - 1) = ptIntermediate
                    End If
                Next
            Next

            'display pallet of colors
            If TypeOfCurveWhichIsActive = TypeOfRepartitionCurve.RelativePercentCurve Then
                ' Each step between neighbouring x values gets a translucent band that runs from
                ' the step's level 141 pixels downward. The ten colours cycle starting at index 5,
                ' so the first band is light pink; entry 0 of displayR stays an empty rectangle.
                Dim mybrush As SolidBrush
                Dim shapeColor(12) As System.Drawing.Color
                shapeColor(0) = System.Drawing.Color.LightBlue
                shapeColor(1) = System.Drawing.Color.LightCoral
                shapeColor(2) = System.Drawing.Color.LightCyan
                shapeColor(3) = System.Drawing.Color.LightGray
                shapeColor(4) = System.Drawing.Color.LightGreen
                shapeColor(5) = System.Drawing.Color.LightPink
                shapeColor(6) = System.Drawing.Color.LightSeaGreen
                shapeColor(7) = System.Drawing.Color.LightSkyBlue
                shapeColor(8) = System.Drawing.Color.LightSlateGray
                shapeColor(9) = System.Drawing.Color.LightSteelBlue
                For i As Integer = 0 To 9
                    ' Alpha 75 keeps the bands see-through, so the background image shows under
                    ' them.
                    shapeColor(i) = System.Drawing.Color.FromArgb(75, shapeColor(i).R, shapeColor(i).G, shapeColor(i).B)
                Next
                Dim previousColorUsed As Integer = 5
                ReDim displayR(nbPoints - 1)
                For i As Integer = 1 To nbPoints - 1
                    ' Band i spans from the previous point's x to this point's x, at this point's
                    ' level; for points at x 100 and 199 it is 99 pixels wide.
                    Dim rectShape As Rectangle = New Rectangle(displayP(i - 1).X, displayP(i).Y, displayP(i).X - displayP(i - 1).X, 141)
                    mybrush = New SolidBrush(shapeColor(previousColorUsed))
                    previousColorUsed = previousColorUsed + 1
                    If previousColorUsed > 9 Then previousColorUsed = 0
                    e.Graphics.FillRectangle(mybrush, rectShape)
                    mybrush.Dispose()
                    displayR(i) = rectShape
                Next
            End If


            e.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias

            If TypeOfCurveWhichIsActive = TypeOfRepartitionCurve.RelativePercentCurve Then
                ' Create pen.
                Dim pnWhite As Pen = New Pen(System.Drawing.Color.FromArgb(255, 255, 255))
                pnWhite.Width = 0.0
                ' Thin white outlines separate neighbouring bands.
                e.Graphics.DrawRectangles(pnWhite, displayR)
                pnWhite.Dispose()
                ' Each label is the percentage with two decimals, trimmed: 12.50 becomes 12.5% and
                ' 12.00 becomes 12%. The backward scan stops at the first digit that is not 0 or
                ' at the separator, so 10.00 keeps its integer zero and reads 10%.
                For i As Integer = 0 To ptToUse.Length - 1
                    Dim displayfont As String = Format(ptToUse(i).Percent, "0.00")
                    Dim Lg As Integer = Len(displayfont)
                    For e1 As Integer = Lg To 1 Step -1
                        If Mid(displayfont, e1, 1) = "0" Then
                            Mid(displayfont, e1, 1) = " "
                            Continue For
                        End If
                        If Mid(displayfont, e1, 1) = Decimal_DecimalSymbol Then
                            Mid(displayfont, e1, 1) = " "
                            Exit For
                        End If
                        Exit For
                    Next e1
                    displayfont = displayfont.Trim + "%"

                    Dim fontDisplayPercent As Font = New Font("Arial", 8, FontStyle.Regular)
                    ' Labels at y 132 or lower on screen are placed 14 pixels above the point, so
                    ' they stay inside the box.
                    If ptToUse(i).y + 1 > 132 Then
                        e.Graphics.DrawString(displayfont, fontDisplayPercent, Brushes.Black, New Point(ptToUse(i).x + 1, ptToUse(i).y - 14))
                    Else
                        e.Graphics.DrawString(displayfont, fontDisplayPercent, Brushes.Black, New Point(ptToUse(i).x + 1, ptToUse(i).y + 1))
                    End If
                    fontDisplayPercent.Dispose()

                Next

            End If

            ' These exact colours matter: ReadCurveToArray treats pixels of (10, 10, 140) as the
            ' line and pixels of (140, 10, 140) as point markers.
            Dim pnBlue As Pen = New Pen(System.Drawing.Color.FromArgb(10, 10, 140))
            pnBlue.Width = 3.0
            Dim pnPink As Pen = New Pen(System.Drawing.Color.FromArgb(140, 10, 140))

            ' Index 0 gives a smooth spline through the sorted points and any other index gives
            ' straight segments; for graphic curves the choice is saved as CURVE or LINE.
            Select Case ComboBox1.SelectedIndex
                Case 0 'curb
                    e.Graphics.DrawCurve(pnBlue, displayP)
                Case Else 'joined lines
                    e.Graphics.DrawLines(pnBlue, displayP)
            End Select

            'Refresh current points
            If EditMode = True Then
                ' Markers are painted only in edit mode, which is why ReadCurveToArray turns edit
                ' mode off before sampling.
                For j As Integer = 0 To displayP.Length - 1
                    e.Graphics.FillRectangle(Brushes.White, displayP(j).X - 2, displayP(j).Y - 2, 4, 4)
                    e.Graphics.DrawRectangle(pnPink, displayP(j).X - 3, displayP(j).Y - 3, 6, 6)
                Next
            End If
            pnBlue.Dispose()
            pnPink.Dispose()
        End If
        ' The fonts are created on every paint, so they are disposed here on every path.
        fontDisplayCurve.Dispose()
        fontDisplayPeriod.Dispose()

    End Sub

    ''' <summary>
    ''' In edit mode only, draws each stored point's marker straight onto the window after a
    ''' Refresh. Nothing is kept, so the next repaint erases these markers unless this method runs
    ''' again.
    ''' </summary>
    Private Sub RedrawAllPoints()
        If EditMode = False Then
            Exit Sub
        End If

        For i As Integer = 0 To 50
            If PositionOfGraphicPoints(i, 0) > 0 And PositionOfGraphicPoints(i, 1) > 0 Then
                Dim pointPen As Pen = New Pen(System.Drawing.Color.FromArgb(140, 10, 140))
                Dim g As Graphics = Graphics.FromHwnd(PictureBox1.Handle)
                Dim rect As Rectangle = New Rectangle(PositionOfGraphicPoints(i, 0) - 3, PositionOfGraphicPoints(i, 1) - 3, 6, 6)
                g.DrawRectangle(pointPen, rect)
                g.Dispose()
                pointPen.Dispose()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Switching between curve and lines redraws at once and counts as a change while editing.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        If EditMode = True Then
            ChangeMade = True
        End If

        PictureBox1.Refresh()
        RedrawAllPoints()

    End Sub

    ''' <summary>
    ''' Turns whatever curve is currently drawn into 550 column heights. It repaints over the plain
    ''' background with edit mode off and renders the box to a bitmap. For each x from 0 to 549, it
    ''' takes the first line-coloured pixel from the top within rows 0 to 141.
    ''' </summary>
    Private Sub ReadCurveToArray()

        PictureBox1.Image = PictureBox2.Image

        ' Edit mode is saved and restored so that point markers are not painted into the sampled
        ' picture.
        Dim saveMode As Object = EditMode
        EditMode = False
        PictureBox1.Refresh()

        Dim width As Integer = PictureBox1.Width
        Dim height As Integer = PictureBox1.Height

        Dim bmp As Bitmap = New Bitmap(width, height)

        'clear previous results
        For i As Integer = 0 To 549
            ' -1 marks a column in which no curve pixel was found.
            ArrayData(i) = -1
        Next

        ' The bitmap has the picture box's own size, so the box must be at least 550 by 142 pixels
        ' for the scan below.
        PictureBox1.DrawToBitmap(bmp, New Rectangle(0, 0, width, height))
        Dim coul As System.Drawing.Color = bmp.GetPixel(0, 0)

        Dim yActual As Integer = 0
        Dim yLast As Integer = 0
        Dim position As Integer = 0
        For x As Integer = 0 To 549
            yActual = -1
            For y As Integer = 0 To 141
                coul = bmp.GetPixel(x, y)
                If coul = System.Drawing.Color.FromArgb(10, 10, 140) Then 'test if it is the color of the line
                    yActual = y
                    If yActual < 0 Then yActual = 0
                    If yActual > 141 Then yActual = 141
                    yLast = yActual
                    Exit For
                End If
                ' A marker pixel found before any line pixel counts as a point 3 pixels lower, at
                ' the marker's centre, clamped to 141.
                If coul = System.Drawing.Color.FromArgb(140, 10, 140) Then 'test if it is the color of the points but the blue line is not discovered
                    yActual = y + 3
                    If yActual < 0 Then yActual = 0
                    If yActual > 141 Then yActual = 141
                    yLast = yActual
                    Exit For
                End If
            Next y
            ' Each column's first hit, or -1, is stored in x order.
            ArrayData(position) = yActual
            position += 1
        Next x


        ' Gap filling runs twice. Right to left, each empty column takes the nearest found value
        ' to its right; left to right, columns still empty at the right end take the last value to
        ' their left. A picture with no line pixels at all ends with 0 everywhere.
        Dim lastFound As Integer = -1
        'correct cb when point found is in the first rectangle
        For x As Integer = 549 To 0 Step -1
            If ArrayData(x) > -1 Then
                lastFound = ArrayData(x)
            Else
                If lastFound > -1 Then
                    ArrayData(x) = lastFound
                End If
            End If
        Next x

        lastFound = 0
        For x As Integer = 0 To 549
            If ArrayData(x) > -1 Then
                lastFound = ArrayData(x)
            Else
                If lastFound > -1 Then
                    ArrayData(x) = lastFound
                End If
            End If
        Next x

        'Reverse the curve
        For x As Integer = 0 To 549
            ' Screen y grows downwards, so 141 - y turns it into a height: a line pixel at y 41 is
            ' stored as 100, and an empty picture gives 141 in every column.
            ArrayData(x) = 141 - ArrayData(x)
        Next x

        bmp.Dispose()
        EditMode = saveMode
    End Sub

    ''' <summary>
    ''' Saves over the selected row. The picture box is disabled so clicks cannot change the points
    ''' while it is sampled, the sampling has to run before SaveACurve writes the heights, and
    ''' SetMustReload tells the curve reader its data is stale.
    ''' </summary>
    Private Sub SaveCurve_Click(sender As Object, e As EventArgs) Handles SaveCurve.Click

        PictureBox1.Enabled = False

        ReadCurveToArray()

        SaveACurve()

        SetEditMode(False)
        PictureBox1.Enabled = True

        Me.Estimate.EsClReadCurves.SetMustReload()
    End Sub

    ''' <summary>
    ''' Non-graphic curves are always shown with straight segments, so the style selector is locked
    ''' to Lines for them.
    ''' </summary>
    Private Sub EditCurve_Click(sender As Object, e As EventArgs) Handles EditCurve.Click
        SetEditMode(True)
        If TypeOfCurveWhichIsActive <> TypeOfRepartitionCurve.GraphicCurve Then
            ComboBox1.SelectedIndex = 1
            ComboBox1.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Hands the user workbook and the current points to the SaveCurveAs dialog, which returns a
    ''' row, a mnemonic and a name. Rows 0 to 2 hold headers, so only rows from 3 on are written,
    ''' always into the user workbook, and the list is then rebuilt with the new curve selected.
    ''' </summary>
    Private Sub SaveCurveAs_Click(sender As Object, e As EventArgs) Handles SaveCurveAs.Click
        Dim FormSaveCurveAs As New SaveCurveAs
        FormSaveCurveAs.CallingWorkbook = Me.workbook2
        FormSaveCurveAs.StartPosition = FormStartPosition.CenterParent
        FormSaveCurveAs.PositionOfGraphicPoints = Me.PositionOfGraphicPoints
        FormSaveCurveAs.ValueComboLine = ComboBox1.SelectedIndex
        FormSaveCurveAs.ShowDialog(Me)
        If FormSaveCurveAs.FormValidated = True Then
            If FormSaveCurveAs.LineToSaveOn >= 3 Then

                PictureBox1.Enabled = False
                ReadCurveToArray()

                ' False as IsSystem means Save As always targets the user workbook, even when a
                ' system curve is being edited.
                SaveTheCurve(FormSaveCurveAs.LineToSaveOn, FormSaveCurveAs.Mnemonic, FormSaveCurveAs.FullName, False, TypeOfCurveWhichIsActive)

                FillListBoxForCurves(FormSaveCurveAs.Mnemonic)

                SetEditMode(False)
                PictureBox1.Enabled = True

                Me.Estimate.EsClReadCurves.SetMustReload()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Resets both point arrays to their empty markers: 0,0 for positions, which the drawing code
    ''' skips, and -1 for definitions, which falls outside the 0 to 100 range that every fill and
    ''' save routine requires.
    ''' </summary>
    Private Sub ClearArrayOfPoints()
        CannotAddPoints = False
        For i = 0 To 50
            PositionOfGraphicPoints(i, 0) = 0
            PositionOfGraphicPoints(i, 1) = 0
            DefinitionOfPoints(i, 0) = -1
            DefinitionOfPoints(i, 1) = -1
        Next

    End Sub

    ''' <summary>
    ''' Each selection reloads the curve and leaves edit mode, discarding unsaved point edits.
    ''' </summary>
    Private Sub ListView1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView1.SelectedIndexChanged
        If FormLoaded = False Then
            Exit Sub
        End If
        ReadACurve()
        SetEditMode(False)
    End Sub

    ''' <summary>
    ''' Finds the selected curve's row in its workbook, decodes it into the point arrays, the active
    ''' type and the line style, and then repaints. Column 0 holds the mnemonic, column 2 the line
    ''' style and column 4 the type name. Columns 36 to 145 hold value pairs whose meaning depends
    ''' on the type.
    ''' </summary>
    Private Sub ReadACurve()
        If Not Me.ListView1.SelectedIndices.Count > 0 Then Exit Sub

        Dim item As ListViewItem = ListView1.SelectedItems(0)

        Dim classicWorkbook As SpreadsheetGear.IWorkbook = Nothing
        ' The Type sub-item chooses the workbook: System rows live in workbook1, every other row
        ' in workbook2.
        If item.SubItems(1).Text = "System" Then
            classicWorkbook = workbook1
        Else
            classicWorkbook = workbook2
        End If

        Dim ws As SpreadsheetGear.IWorksheet = classicWorkbook.Worksheets(0)
        Dim iCells As SpreadsheetGear.Advanced.Cells.IValues = CType(ws, SpreadsheetGear.Advanced.Cells.IValues)

        ' Next free slot for graphic points, which are stored in pixel units.
        Dim firstPoint As Integer = 0
        Dim lineI As Integer
        ' Rows with an empty mnemonic cell are skipped. System rows are compared with the list
        ' mnemonic minus its leading backslash.
        For lineI = 3 To 999
            If IsNothing(iCells(lineI, 0)) Then
                Continue For
            ElseIf (item.SubItems(1).Text <> "System" And iCells(lineI, 0).Text = item.SubItems(2).Text) Or
                (item.SubItems(1).Text = "System" And iCells(lineI, 0).Text = Mid(item.SubItems(2).Text, 2)) Then

                ' Both arrays are emptied before decoding, so no point from the previous curve
                ' survives.
                ClearArrayOfPoints()

                'read the type of curve
                Dim curveType As String = ""
                ' The type is stored as the text of the enum name; an empty or unknown type falls
                ' through to the graphic case.
                If Not IsNothing(iCells(lineI, 4)) Then
                    curveType = iCells(lineI, 4).Text
                End If
                Select Case curveType
                    Case TypeOfRepartitionCurve.PointsCurve.ToString
                        Dim i As Integer = 0
                        ' There are 55 column pairs but only 51 slots, so reading stops once 51
                        ' in-range x values have been taken. A pair whose y is out of range still
                        ' uses up a slot, which keeps -1 and is ignored later.
                        For colI = 36 To 144 Step 2
                            If IsNothing(iCells(lineI, colI)) Then Continue For
                            If iCells(lineI, colI).Type <> Advanced.Cells.ValueType.Number Then Continue For
                            If iCells(lineI, colI).Number >= 0 And iCells(lineI, colI).Number <= 100 Then
                                If iCells(lineI, colI + 1).Number >= 0 And iCells(lineI, colI + 1).Number <= 100 Then
                                    DefinitionOfPoints(i, 0) = iCells(lineI, colI).Number
                                    DefinitionOfPoints(i, 1) = iCells(lineI, colI + 1).Number
                                End If
                                i += 1
                                If i > 50 Then Exit For
                            End If
                        Next
                        FillPositionOfGraphicPointsFromDefinitionOfPoints()
                        TypeOfCurveWhichIsActive = TypeOfRepartitionCurve.PointsCurve
                    Case TypeOfRepartitionCurve.RelativePercentCurve.ToString
                        Dim i As Integer = 0
                        For colI = 36 To 144 Step 2
                            If IsNothing(iCells(lineI, colI)) Then Continue For
                            If iCells(lineI, colI).Type <> Advanced.Cells.ValueType.Number Then Continue For
                            If iCells(lineI, colI).Number >= 0 And iCells(lineI, colI).Number <= 100 Then
                                If iCells(lineI, colI + 1).Number >= 0 And iCells(lineI, colI + 1).Number <= 100 Then
                                    DefinitionOfPoints(i, 0) = iCells(lineI, colI).Number
                                    ' Relative percentages are kept as fractions, so a stored 25
                                    ' becomes 0.25; SaveTheCurve multiplies by 100 again.
                                    DefinitionOfPoints(i, 1) = iCells(lineI, colI + 1).Number / 100
                                End If
                                i += 1
                                If i > 50 Then Exit For
                            End If
                        Next
                        FillPositionOfGraphicPointsFromDefinitionOfRelativePercent()
                        TypeOfCurveWhichIsActive = TypeOfRepartitionCurve.RelativePercentCurve
                    Case TypeOfRepartitionCurve.MonthlyPercentRepartitionCurve.ToString
                        TypeOfCurveWhichIsActive = TypeOfRepartitionCurve.MonthlyPercentRepartitionCurve
                    Case TypeOfRepartitionCurve.PeaksCurve.ToString
                        ' Defaults for missing or out-of-range cells: a period of 3 in monthly
                        ' units, starting at the beginning.
                        Dim Myperiod As Integer = 3
                        Dim MyUnit As Ixdaza.CommonApi.PeakCurveUnit = Ixdaza.CommonApi.PeakCurveUnit.Monthly
                        Dim MyStartAfterPeriod As Boolean = False
                        If Not IsNothing(iCells(lineI, 36)) Then
                            If iCells(lineI, 36).Type = Advanced.Cells.ValueType.Number Then
                                If iCells(lineI, 36).Number >= 1 And iCells(lineI, 36).Number <= 100 Then
                                    ' Assigning the cell's Double to an Integer rounds a
                                    ' fractional period to a whole number.
                                    Myperiod = iCells(lineI, 36).Number
                                Else
                                    Myperiod = 3
                                End If
                            End If
                        End If
                        If Not IsNothing(iCells(lineI, 38)) Then
                            If iCells(lineI, 38).Type = Advanced.Cells.ValueType.Number Then
                                If iCells(lineI, 38).Number >= 0 And iCells(lineI, 38).Number <= 7 Then
                                    ' Unit codes 0 to 7 map in order from daily to decadal;
                                    ' EditMyCurve uses the same mapping.
                                    Select Case iCells(lineI, 38).Number
                                        Case 0
                                            MyUnit = Ixdaza.CommonApi.PeakCurveUnit.Daily
                                        Case 1
                                            MyUnit = Ixdaza.CommonApi.PeakCurveUnit.Weekly
                                        Case 2
                                            MyUnit = Ixdaza.CommonApi.PeakCurveUnit.Monthly
                                        Case 3
                                            MyUnit = Ixdaza.CommonApi.PeakCurveUnit.Quarterly
                                        Case 4
                                            MyUnit = Ixdaza.CommonApi.PeakCurveUnit.Quadrimesters
                                        Case 5
                                            MyUnit = Ixdaza.CommonApi.PeakCurveUnit.Semesterly
                                        Case 6
                                            MyUnit = Ixdaza.CommonApi.PeakCurveUnit.Yearly
                                        Case 7
                                            MyUnit = Ixdaza.CommonApi.PeakCurveUnit.Decadal
                                        Case Else
                                            MyUnit = Ixdaza.CommonApi.PeakCurveUnit.Monthly
                                    End Select
                                Else
                                    MyUnit = Ixdaza.CommonApi.PeakCurveUnit.Monthly
                                End If
                            End If
                        End If

                        If Not IsNothing(iCells(lineI, 40)) Then
                            If iCells(lineI, 40).Type = Advanced.Cells.ValueType.Number Then
                                ' Any positive number in column 40 means the pattern starts after
                                ' one period.
                                If iCells(lineI, 40).Number > 0 Then
                                    MyStartAfterPeriod = True
                                End If
                            End If
                        End If

                        For i = 0 To 50
                            DefinitionOfPoints(i, 0) = 0
                            DefinitionOfPoints(i, 1) = 0
                        Next

                        ' The cells are copied back into rows 0 to 2 of column 0, so that
                        ' EditMyCurve and SaveTheCurve see the same period, unit code and start
                        ' flag. The period is the checked value, while the unit and flag are
                        ' copied as read.
                        DefinitionOfPoints(0, 0) = Myperiod
                        DefinitionOfPoints(1, 0) = iCells(lineI, 38).Number
                        DefinitionOfPoints(2, 0) = iCells(lineI, 40).Number
                        FillPositionOfGraphicPointsPeaks(Myperiod, MyUnit, MyStartAfterPeriod)
                        TypeOfCurveWhichIsActive = TypeOfRepartitionCurve.PeaksCurve
                    Case Else
                        ' Graphic curves store a pixel x from 1 to 550 and a height from 1 to 142,
                        ' flipped into screen y with 142 - value; a stored height of 100 is drawn
                        ' at y 42. The slot index advances after every pair whose two cells are
                        ' numbers.
                        For colI = 36 To 144 Step 2
                            If IsNothing(iCells(lineI, colI)) Then Continue For
                            If iCells(lineI, colI).Type <> Advanced.Cells.ValueType.Number Then Continue For

                            If iCells(lineI, colI).Number > 0 And iCells(lineI, colI).Number <= 550 Then
                                PositionOfGraphicPoints(firstPoint, 0) = iCells(lineI, colI).Number
                                If PositionOfGraphicPoints(firstPoint, 0) < 1 Then
                                    PositionOfGraphicPoints(firstPoint, 0) = 1
                                End If
                                If PositionOfGraphicPoints(firstPoint, 0) > 550 Then
                                    PositionOfGraphicPoints(firstPoint, 0) = 550
                                End If
                            End If

                            If IsNothing(iCells(lineI, colI + 1)) Then Continue For
                            If iCells(lineI, colI + 1).Type <> Advanced.Cells.ValueType.Number Then Continue For

                            If iCells(lineI, colI + 1).Number > 0 And iCells(lineI, colI + 1).Number <= 142 Then
                                PositionOfGraphicPoints(firstPoint, 1) = 142 - iCells(lineI, colI + 1).Number
                                If PositionOfGraphicPoints(firstPoint, 1) < 1 Then
                                    PositionOfGraphicPoints(firstPoint, 1) = 1
                                End If
                                If PositionOfGraphicPoints(firstPoint, 1) > 142 Then
                                    PositionOfGraphicPoints(firstPoint, 1) = 142
                                End If
                            End If

                            firstPoint += 1
                        Next
                        TypeOfCurveWhichIsActive = TypeOfRepartitionCurve.GraphicCurve
                End Select
                ' Only graphic curves keep a user-chosen line style from column 2; every other
                ' type is forced to straight lines with the selector locked.
                If TypeOfCurveWhichIsActive = TypeOfRepartitionCurve.GraphicCurve Then
                    If Not IsNothing(iCells(lineI, 2)) Then 'read type of line
                        If iCells(lineI, 2).Type <> Advanced.Cells.ValueType.Text Then Continue For
                        If iCells(lineI, 2).Text() = "LINE" Then
                            ComboBox1.SelectedIndex = 1
                        Else
                            ComboBox1.SelectedIndex = 0
                        End If
                    End If
                Else
                    ComboBox1.SelectedIndex = 1
                    ComboBox1.Enabled = False
                End If
                PictureBox1.Refresh()

                'Refresh current points
                RedrawAllPoints()

                Exit For
            End If
        Next
        ' The loop variable passes 999 only when no row matched, because a match leaves through
        ' Exit For.
        If lineI > 999 Then
            QDAPI.Common.MsgBox(My.Resources.PleaseSelectCurveToRead, MsgBoxStyle.Exclamation, My.Resources.NoSelection, 0)
        End If

    End Sub

    ''' <summary>
    ''' Finds the selected curve's row again by mnemonic and overwrites it in place. The empty name
    ''' arguments leave the mnemonic and full-name cells as they are.
    ''' </summary>
    Private Sub SaveACurve()
        If Not Me.ListView1.SelectedIndices.Count > 0 Then Exit Sub

        Dim item As ListViewItem = ListView1.SelectedItems(0)
        Dim classicWorkbook As SpreadsheetGear.IWorkbook = Nothing
        Dim System As Boolean = False
        If item.SubItems(1).Text = "System" Then
            classicWorkbook = workbook1
            System = True
        Else
            classicWorkbook = workbook2
            System = False
        End If

        Dim ws As SpreadsheetGear.IWorksheet = classicWorkbook.Worksheets(0)
        Dim iCells As SpreadsheetGear.Advanced.Cells.IValues = CType(ws, SpreadsheetGear.Advanced.Cells.IValues)

        For lineI = 3 To 999
            If IsNothing(iCells(lineI, 0)) Then
                Continue For
            ElseIf (System = False And iCells(lineI, 0).Text = item.SubItems(2).Text) Or (System = True And iCells(lineI, 0).Text = Mid(item.SubItems(2).Text, 2)) Then
                SaveTheCurve(lineI, "", "", System, TypeOfCurveWhichIsActive)
                Exit Sub
            End If
        Next
        ' Reached only when no row carries the selected mnemonic.
        QDAPI.Common.MsgBox(My.Resources.PleaseSelectCurveToSave, MsgBoxStyle.Exclamation, My.Resources.NoSelection, 0)
    End Sub

    ''' <summary>
    ''' Writes the current curve into one row. The point area, columns 36 to 145, is zeroed first
    ''' and then filled according to TypeOfCurve, and the heights from ReadCurveToArray go to
    ''' columns 146 to 695, so ReadCurveToArray must run first. Afterwards, only the user workbook
    ''' is saved to the estimate.
    ''' </summary>
    Private Sub SaveTheCurve(ByVal LineToSaveOn As Integer, ByVal Mnemonic As String, ByVal FullName As String, ByVal IsSystem As Boolean, ByVal TypeOfCurve As TypeOfRepartitionCurve)

        Dim classicWorkbook As SpreadsheetGear.IWorkbook = Nothing
        If IsSystem = True Then
            classicWorkbook = workbook1
        Else
            classicWorkbook = workbook2
        End If

        Dim ws As SpreadsheetGear.IWorksheet = classicWorkbook.Worksheets(0)
        Dim iCells As SpreadsheetGear.Advanced.Cells.IValues = CType(ws, SpreadsheetGear.Advanced.Cells.IValues)

        For i = 36 To 144 Step 2
            iCells.SetNumber(LineToSaveOn, i, 0)
            iCells.SetNumber(LineToSaveOn, i + 1, 0)
        Next

        ' Row 2 holds column captions, which are rewritten on every save.
        iCells.SetText(2, 4, "Type of Curve")

        Select Case TypeOfCurve
            Case TypeOfRepartitionCurve.PointsCurve
                iCells.SetText(LineToSaveOn, 4, TypeOfCurve.ToString)
                Dim j As Integer = 36
                ' j advances only for definitions whose x is in range, so the written pairs are
                ' packed together. A slot whose y is out of range keeps the zeros written above,
                ' and columns after the last pair get -1, which ReadACurve skips as out of range.
                For i = 0 To 50
                    If DefinitionOfPoints(i, 0) >= 0 And DefinitionOfPoints(i, 0) <= 100 Then
                        If DefinitionOfPoints(i, 1) >= 0 And DefinitionOfPoints(i, 1) <= 100 Then
                            iCells.SetNumber(LineToSaveOn, j, DefinitionOfPoints(i, 0))
                            iCells.SetNumber(LineToSaveOn, j + 1, DefinitionOfPoints(i, 1))
                        End If
                        j += 2
                    End If
                Next
                For i = j To 145
                    iCells.SetNumber(LineToSaveOn, i, -1)
                Next
            Case TypeOfRepartitionCurve.RelativePercentCurve
                iCells.SetText(LineToSaveOn, 4, TypeOfCurve.ToString)
                Dim j As Integer = 36
                For i = 0 To 50
                    If DefinitionOfPoints(i, 0) >= 0 And DefinitionOfPoints(i, 0) <= 100 Then
                        If DefinitionOfPoints(i, 1) >= 0 And DefinitionOfPoints(i, 1) <= 100 Then
                            iCells.SetNumber(LineToSaveOn, j, DefinitionOfPoints(i, 0))
                            ' Fractions are turned back into percentages, so 0.25 is written as
                            ' 25.
                            iCells.SetNumber(LineToSaveOn, j + 1, DefinitionOfPoints(i, 1) * 100)
                        End If
                        j += 2
                    End If
                Next
                For i = j To 145
                    iCells.SetNumber(LineToSaveOn, i, -1)
                Next
            Case TypeOfRepartitionCurve.MonthlyPercentRepartitionCurve
                iCells.SetText(LineToSaveOn, 4, TypeOfCurve.ToString)
            Case TypeOfRepartitionCurve.PeaksCurve
                iCells.SetText(LineToSaveOn, 4, TypeOfCurve.ToString)
                ' For a peaks curve only rows 0 to 2 carry data, so columns 36, 38 and 40 receive
                ' the period, unit code and start flag that ReadACurve reads back. The slots
                ' ReadACurve or EditMyCurve set to 0 fill the pairs up to column 137, and -1 fills
                ' the rest.
                Dim j As Integer = 36
                For i = 0 To 50
                    If DefinitionOfPoints(i, 0) >= 0 And DefinitionOfPoints(i, 0) <= 100 Then
                        If DefinitionOfPoints(i, 1) >= 0 And DefinitionOfPoints(i, 1) <= 100 Then
                            iCells.SetNumber(LineToSaveOn, j, DefinitionOfPoints(i, 0))
                            iCells.SetNumber(LineToSaveOn, j + 1, DefinitionOfPoints(i, 1) * 100)
                        End If
                        j += 2
                    End If
                Next
                For i = j To 145
                    iCells.SetNumber(LineToSaveOn, i, -1)
                Next
            Case Else
                iCells.SetText(LineToSaveOn, 4, TypeOfCurve.ToString)
                ' Graphic and monthly curves save pixel points: x is clamped to 1 to 550, and y is
                ' clamped to 1 to 142 and then flipped, so a point at screen y 42 is stored as
                ' 100, the inverse of ReadACurve.
                Dim pointToDisplay As Integer = 0
                Dim maxLn As Integer = 0
                For i As Integer = 0 To 50
                    If PositionOfGraphicPoints(i, 0) > 0 Or PositionOfGraphicPoints(i, 1) > 0 Then
                        Dim pointDisplay As Integer = 0
                        pointDisplay = PositionOfGraphicPoints(i, 0)
                        If pointDisplay < 1 Then pointDisplay = 1
                        If pointDisplay > 550 Then pointDisplay = 550
                        iCells.SetNumber(LineToSaveOn, 36 + (maxLn * 2), pointDisplay)
                        pointDisplay = PositionOfGraphicPoints(i, 1)
                        If pointDisplay < 1 Then pointDisplay = 1
                        If pointDisplay > 142 Then pointDisplay = 142
                        iCells.SetNumber(LineToSaveOn, 36 + (maxLn * 2) + 1, 142 - pointDisplay)
                        maxLn += 1
                        ' At most 51 points are written, which fills columns 36 to 137.
                        If maxLn > 50 Then Exit For
                    End If
                Next
        End Select

        ' Column 2 records the line style; only graphic curves can be saved as CURVE.
        If TypeOfCurve = TypeOfRepartitionCurve.GraphicCurve Then
            If ComboBox1.SelectedIndex = 0 Then
                iCells.SetText(LineToSaveOn, 2, "CURVE")
            Else
                iCells.SetText(LineToSaveOn, 2, "LINE")
            End If
        Else
            iCells.SetText(LineToSaveOn, 2, "LINE")
        End If

        ' Mnemonics are stored trimmed and upper-cased.
        If Mnemonic <> "" Then iCells.SetText(LineToSaveOn, 0, Trim(UCase(Mnemonic)))
        If FullName <> "" Then iCells.SetText(LineToSaveOn, 1, Trim(FullName))

        ' Only user rows are marked OWNER in column 3; system rows keep whatever that cell holds.
        If IsSystem = True Then
        Else
            iCells.SetText(LineToSaveOn, 3, "OWNER")
        End If
        iCells.SetText(2, 3, "System/Owner?")

        ' The 550 sampled heights, clamped to 0 to 141, fill columns 146 to 695 in x order.
        For col As Integer = 146 To 695
            Dim pointDisplay As Integer = 0
            pointDisplay = ArrayData(col - 146)
            If pointDisplay < 0 Then pointDisplay = 0
            If pointDisplay > 141 Then pointDisplay = 141
            iCells.SetNumber(LineToSaveOn, col, pointDisplay)
        Next

        ' Repaints so that the saved curve is shown, with markers only if edit mode is still on.
        PictureBox1.Refresh()

        'Refresh current points
        RedrawAllPoints()

        ' Only the user workbook is written back to the estimate here; no save step follows for
        ' the system workbook.
        If IsSystem = False Then
            SaveUserWorkbook()
        End If


    End Sub

    ''' <summary>
    ''' Serializes the user workbook as xlsx, compresses it and stores it under the environment key
    ''' the constructor reads, so the next opening of the form sees the changes.
    ''' </summary>
    Private Sub SaveUserWorkbook()

        Dim UncompressedBlob As Byte() = Me.workbook2.SaveToMemory(SpreadsheetGear.FileFormat.Xlsx)
        Dim compressedBlob As Byte() = Me.Estimate.MyAPI.CompressByteArray(UncompressedBlob, "MyName")
        Me.Estimate.SaveBlobToEnviron("#RepartitionCurves#", compressedBlob, -1, False)
    End Sub

    ''' <summary>
    ''' In edit mode, Cancel discards edits by reloading the selected curve; when changes were made,
    ''' it first asks for confirmation, with Cancel as the default button. Outside edit mode, Cancel
    ''' closes the form.
    ''' </summary>
    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Dim bOK As Boolean = False
        If EditMode = True Then
            'verify the changes did not change anything
            If ChangeMade = True Then
                Dim rResult As MsgBoxResult = QDAPI.Common.MsgBox(My.Resources.CurveDefWasChanged, MsgBoxStyle.Question Or MsgBoxStyle.OkCancel _
                                                            Or MsgBoxStyle.DefaultButton2, My.Resources.DontSaveChanges, MsgBoxResult.Cancel)
                If rResult <> MsgBoxResult.Ok Then Exit Sub
            End If
            ' The plain background is restored before ReadACurve repaints the stored curve.
            PictureBox1.Image = PictureBox2.Image
            ListView1.Enabled = True
            ReadACurve()
            SetEditMode(False)
        Else
            Me.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Switches the buttons between browsing and editing. While editing, the list and
    ''' curve-management buttons are locked and the edit background is shown, and in-place saving is
    ''' refused for system curves, which can only be saved under a new name. Leaving edit mode
    ''' restores the browsing buttons, with create, edit and remove gated on the user's curve
    ''' permission, and clears ChangeMade.
    ''' </summary>
    Private Sub SetEditMode(ByVal Edit As Boolean)

        If Edit = True Then
            SaveCurve.Enabled = True
            If Me.ListView1.SelectedIndices.Count > 0 Then
                Dim item As ListViewItem = ListView1.SelectedItems(0)
                If item.SubItems(1).Text = "System" Then
                    SaveCurve.Enabled = False
                End If
            End If

            ListView1.Enabled = False
            RemoveCurve.Enabled = False
            SelectCurve.Enabled = False
            NewCurve.Enabled = False
            SaveCurveAs.Enabled = True
            ' Peaks curves have no hand-placed points, so clearing is disabled for them.
            If TypeOfCurveWhichIsActive <> TypeOfRepartitionCurve.PeaksCurve Then
                ClearPoints.Enabled = True
            Else
                ClearPoints.Enabled = False
            End If
            ComboBox1.Enabled() = True
            EditCurve.Enabled = False

            PictureBox1.Image = PictureBox3.Image
            ButtonExportCurve.Enabled = False
            ButtonImportCurve.Enabled = False

            ' EditMode is set last, after the controls and background are in place.
            EditMode = True
        Else
            ' Removal is first gated by the profile permission and then refused for system curves;
            ' export likewise applies only to user curves.
            RemoveCurve.Enabled = Estimate.UserProfile.Curves
            If Me.ListView1.SelectedIndices.Count > 0 Then
                Dim item As ListViewItem = ListView1.SelectedItems(0)
                If item.SubItems(1).Text = "System" Then
                    RemoveCurve.Enabled = False
                    ButtonExportCurve.Enabled = False
                Else
                    ButtonExportCurve.Enabled = True
                End If
                ButtonImportCurve.Enabled = True
            End If
            ListView1.Enabled = True
            SelectCurve.Enabled = True
            NewCurve.Enabled = Estimate.UserProfile.Curves
            SaveCurve.Enabled = False

            SaveCurveAs.Enabled = False

            ClearPoints.Enabled = False
            ComboBox1.Enabled() = False
            EditCurve.Enabled = Estimate.UserProfile.Curves

            PictureBox1.Image = PictureBox2.Image
            EditMode = False
            ChangeMade = False
        End If

    End Sub

    ''' <summary>
    ''' Asks for the type of the new curve, preselecting the current type: list index 0 is points, 1
    ''' relative percent, 3 peaks and 2 everything else. The point arrays are cleared and edit mode
    ''' entered. In-place save stays off because the new curve has no row yet, so it can only be
    ''' saved with Save As.
    ''' </summary>
    Private Sub NewCurve_Click(sender As Object, e As EventArgs) Handles NewCurve.Click
        Dim FormTypeOfCurve As New TypeOfCurve
        Select Case TypeOfCurveWhichIsActive
            Case TypeOfRepartitionCurve.PointsCurve
                FormTypeOfCurve.ListBox1.SelectedIndex = 0
            Case TypeOfRepartitionCurve.RelativePercentCurve
                FormTypeOfCurve.ListBox1.SelectedIndex = 1
            Case TypeOfRepartitionCurve.PeaksCurve
                FormTypeOfCurve.ListBox1.SelectedIndex = 3
            Case Else
                FormTypeOfCurve.ListBox1.SelectedIndex = 2
        End Select
        FormTypeOfCurve.ShowDialog(Me)
        If FormTypeOfCurve.Canceled = True Then
            Exit Sub
        End If
        FormTypeOfCurve.Dispose()

        ClearArrayOfPoints()
        PictureBox1.Refresh()

        'Refresh current points
        RedrawAllPoints()

        SetEditMode(True)
        SaveCurve.Enabled = False
        ' Numeric types open their editor at once. If it returns False, as on cancel or no change,
        ' the previously selected curve is reloaded and edit mode left. A graphic curve just gives
        ' the picture box focus for clicking points.
        Select Case FormTypeOfCurve.SelectedTypeOfCurve
            Case TypeOfRepartitionCurve.PointsCurve
                TypeOfCurveWhichIsActive = TypeOfRepartitionCurve.PointsCurve
                ComboBox1.SelectedIndex = 1
                ComboBox1.Enabled = False
                If EditMyCurve(TypeOfEdit.Points) = False Then
                    PictureBox1.Image = PictureBox2.Image
                    ListView1.Enabled = True

                    ReadACurve()
                    SetEditMode(False)
                End If
            Case TypeOfRepartitionCurve.RelativePercentCurve
                TypeOfCurveWhichIsActive = TypeOfRepartitionCurve.RelativePercentCurve
                ComboBox1.SelectedIndex = 1
                ComboBox1.Enabled = False
                If EditMyCurve(TypeOfEdit.Relative) = False Then
                    PictureBox1.Image = PictureBox2.Image
                    ListView1.Enabled = True

                    ReadACurve()
                    SetEditMode(False)
                End If
            Case TypeOfRepartitionCurve.MonthlyPercentRepartitionCurve
                TypeOfCurveWhichIsActive = TypeOfRepartitionCurve.MonthlyPercentRepartitionCurve
                ComboBox1.SelectedIndex = 1
                ComboBox1.Enabled = False
                If EditMyCurve(TypeOfEdit.Absolute) = False Then
                    PictureBox1.Image = PictureBox2.Image
                    ListView1.Enabled = True
                    ReadACurve()
                    SetEditMode(False)
                End If
            Case TypeOfRepartitionCurve.PeaksCurve
                TypeOfCurveWhichIsActive = TypeOfRepartitionCurve.PeaksCurve
                ComboBox1.SelectedIndex = 1
                ComboBox1.Enabled = False
                If EditMyCurve(TypeOfEdit.Peaks) = False Then
                    PictureBox1.Image = PictureBox2.Image
                    ListView1.Enabled = True
                    ReadACurve()
                    SetEditMode(False)
                End If
            Case Else
                TypeOfCurveWhichIsActive = TypeOfRepartitionCurve.GraphicCurve
                PictureBox1.Focus()
        End Select

    End Sub

    ''' <summary>
    ''' Returns the chosen curve to the caller through the public fields. The mnemonic is
    ''' upper-cased and, for system curves, keeps its leading backslash.
    ''' </summary>
    Private Sub SelectCurve_Click(sender As Object, e As EventArgs) Handles SelectCurve.Click

        If Not Me.ListView1.SelectedIndices.Count > 0 Then Exit Sub

        Dim item As ListViewItem = ListView1.SelectedItems(0)

        Me.MnemonicOfSelectedCurve = Trim(UCase(item.SubItems(2).Text))
        Me.FullNameOfSelectedCurve = Trim(item.Text)

        Me.Dispose()
    End Sub

    ''' <summary>
    ''' After confirmation, deletes the row whose mnemonic equals the hidden list column, shifting
    ''' later rows up. It then saves the user workbook and reselects the system LINEAR curve.
    ''' </summary>
    Private Sub RemoveCurve_Click(sender As Object, e As EventArgs) Handles RemoveCurve.Click

        If Not Me.ListView1.SelectedIndices.Count > 0 Then Exit Sub

        Dim item As ListViewItem = ListView1.SelectedItems(0)

        Dim ReturnValue As MsgBoxResult = QDAPI.Common.MsgBox(String.Format(My.Resources.CurveAboutTobeRemoved, item.SubItems(0).Text), MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel, My.Resources.RemoveCurve, MsgBoxResult.Ok)

        If ReturnValue <> MsgBoxResult.Ok Then
            Exit Sub
        End If

        Dim classicWorkbook As SpreadsheetGear.IWorkbook = Nothing

        If item.SubItems(1).Text = "System" Then
            classicWorkbook = workbook1
        Else
            classicWorkbook = workbook2
        End If

        Dim ws As SpreadsheetGear.IWorksheet = classicWorkbook.Worksheets(0)
        Dim iCells As SpreadsheetGear.Advanced.Cells.IValues = CType(ws, SpreadsheetGear.Advanced.Cells.IValues)

        Dim lLastLine As Integer = 0
        For lineI = 3 To 999
            If IsNothing(iCells(lineI, 0)) Then
                Continue For
            ElseIf iCells(lineI, 0).Text = item.SubItems(2).Text Then
                ' Deleting the entire row moves every later curve up by one row, so row numbers of
                ' later curves change.
                ws.Range(lineI, 0).EntireRow.Delete()
                SaveUserWorkbook()
                Exit For
            End If
        Next

        ' The list is rebuilt from the workbooks, so the removed curve disappears from it.
        FillListBoxForCurves("\LINEAR")

        Me.Estimate.EsClReadCurves.SetMustReload()
    End Sub

    Private Sub PictureBox2_Click(sender As Object, e As EventArgs) Handles PictureBox2.Click

    End Sub

    ''' <summary>
    ''' Opens the editor matching the active type; graphic curves have no editor and show an
    ''' informational message instead.
    ''' </summary>
    Private Sub ButtonEditPoints_Click(sender As Object, e As EventArgs)
        Select Case TypeOfCurveWhichIsActive
            Case TypeOfRepartitionCurve.PointsCurve
                EditMyCurve(TypeOfEdit.Points)
            Case TypeOfRepartitionCurve.RelativePercentCurve
                EditMyCurve(TypeOfEdit.Relative)
            Case TypeOfRepartitionCurve.MonthlyPercentRepartitionCurve
                EditMyCurve(TypeOfEdit.Absolute)
            Case TypeOfRepartitionCurve.PeaksCurve
                EditMyCurve(TypeOfEdit.Peaks)
            Case Else
                QDAPI.Common.MsgBox(My.Resources.EditCurve, MsgBoxStyle.Information, "", 0)
                PictureBox1.Focus()
        End Select
    End Sub

    ''' <summary>
    ''' Opens the editor for one curve type and, when something really changed, stores the result in
    ''' DefinitionOfPoints, rebuilds the pixel points and repaints. Returns True when the curve was
    ''' set or changed, and False when the dialog was cancelled or nothing changed; NewCurve_Click
    ''' uses False to revert.
    ''' </summary>
    Private Function EditMyCurve(TypeOfEdit As TypeOfEdit) As Boolean

        Dim tmpOldDefinitionOfPoints(50, 1) As Double

        ' Peaks: the current period, unit code and start flag are decoded from rows 0 to 2 of
        ' DefinitionOfPoints and handed to frmPeaksCurve. When either the period or the unit is
        ' out of range, the defaults of 3 months are used.
        If TypeOfEdit = TypeOfEdit.Peaks Then
            Dim period As Integer = 3
            Dim unit As Ixdaza.CommonApi.PeakCurveUnit = Ixdaza.CommonApi.PeakCurveUnit.Monthly
            If DefinitionOfPoints(0, 0) >= 1 And DefinitionOfPoints(0, 0) <= 100 Then
                If DefinitionOfPoints(1, 0) >= 0 And DefinitionOfPoints(1, 0) <= 7 Then
                    period = DefinitionOfPoints(0, 0)
                    Select Case DefinitionOfPoints(1, 0)
                        Case 0
                            unit = Ixdaza.CommonApi.PeakCurveUnit.Daily
                        Case 1
                            unit = Ixdaza.CommonApi.PeakCurveUnit.Weekly
                        Case 2
                            unit = Ixdaza.CommonApi.PeakCurveUnit.Monthly
                        Case 3
                            unit = Ixdaza.CommonApi.PeakCurveUnit.Quarterly
                        Case 4
                            unit = Ixdaza.CommonApi.PeakCurveUnit.Quadrimesters
                        Case 5
                            unit = Ixdaza.CommonApi.PeakCurveUnit.Semesterly
                        Case 6
                            unit = Ixdaza.CommonApi.PeakCurveUnit.Yearly
                        Case 7
                            unit = Ixdaza.CommonApi.PeakCurveUnit.Decadal
                    End Select
                End If
            End If

            Dim startAfterPeriod As Boolean = False
            If DefinitionOfPoints(2, 0) > 0 Then
                startAfterPeriod = True
            End If
            Dim editForm As New frmPeaksCurve(period, unit, startAfterPeriod)
            editForm.ShowDialog()
            Dim selectedPeriod As Integer = editForm.selectedPeriod
            Dim selectedStartAfterPeriod As Boolean = editForm.selectedStartAfterPeriod
            Dim selectedCurveUnit As Ixdaza.CommonApi.PeakCurveUnit = editForm.selectedPeriodUnit

            If Not IsNothing(editForm) Then
                editForm.Dispose()
                ' A period or unit of -1 from the dialog means it was closed without a choice.
                If selectedPeriod = -1 OrElse selectedCurveUnit = -1 Then
                    Return False
                Else
                    ClearArrayOfPoints()
                    For i = 0 To 50
                        DefinitionOfPoints(i, 0) = 0
                        DefinitionOfPoints(i, 1) = 0
                    Next
                    ' The choice is encoded back the way ReadACurve and SaveTheCurve expect: the
                    ' period, the unit code, and 1 or 0 for starting after a period.
                    DefinitionOfPoints(0, 0) = selectedPeriod
                    DefinitionOfPoints(1, 0) = selectedCurveUnit
                    DefinitionOfPoints(2, 0) = If(selectedStartAfterPeriod = True, 1, 0)
                End If
            Else
                Return False
            End If

            FillPositionOfGraphicPointsPeaks(selectedPeriod, selectedCurveUnit, selectedStartAfterPeriod)
            PictureBox1.Refresh()
            'Refresh current points
            RedrawAllPoints()
            TypeOfCurveWhichIsActive = TypeOfRepartitionCurve.PeaksCurve
            ComboBox1.SelectedIndex = 1
            ComboBox1.Enabled = False
            Return True
        End If

        ' Only valid definitions are copied, packed to the front of a -1-filled array, so the
        ' editor receives a clean list and the returned array can be compared slot by slot.
        If TypeOfEdit = TypeOfEdit.Points Or TypeOfEdit = TypeOfEdit.Relative Then
            For i As Integer = 0 To 50
                tmpOldDefinitionOfPoints(i, 0) = -1
                tmpOldDefinitionOfPoints(i, 1) = -1
            Next
            Dim tmpPosition As Integer = 0
            For i As Integer = 0 To 50
                If DefinitionOfPoints(i, 0) >= 0 And DefinitionOfPoints(i, 0) <= 100 Then
                    If DefinitionOfPoints(i, 1) >= 0 And DefinitionOfPoints(i, 1) <= 100 Then
                        tmpOldDefinitionOfPoints(tmpPosition, 0) = DefinitionOfPoints(i, 0)
                        tmpOldDefinitionOfPoints(tmpPosition, 1) = DefinitionOfPoints(i, 1)
                        tmpPosition += 1
                        If tmpPosition > 50 Then Exit For
                    End If
                End If
            Next
        End If

        ' For monthly curves the array passed in is still all zeros, and the returned values are
        ' not used.
        Dim editForm1 As New frmEditPoints(tmpOldDefinitionOfPoints, TypeOfEdit)
        editForm1.ShowDialog(Me)
        If Not IsNothing(editForm1) Then
            If editForm1.Canceled = False Then
                If TypeOfEdit = TypeOfEdit.Points Then
                    Dim tmpNewDefinitionOfPoints(,) As Double = editForm1.MyReturnedValues
                    editForm1.Dispose()
                    Dim bChangeMade As Boolean = False
                    For i As Integer = 0 To 50
                        ' Any differing slot counts as a change; an identical return gives False,
                        ' so the caller treats it like a cancel.
                        If tmpNewDefinitionOfPoints(i, 0) <> tmpOldDefinitionOfPoints(i, 0) Or tmpNewDefinitionOfPoints(i, 1) <> tmpOldDefinitionOfPoints(i, 1) Then
                            bChangeMade = True
                            Exit For
                        End If
                    Next
                    If bChangeMade = True Then
                        ChangeMade = True
                        ClearArrayOfPoints()
                        Dim tmpPosition As Integer = 0
                        For i As Integer = 0 To 50
                            ' Returned rows with either coordinate outside 0 to 100 are dropped,
                            ' and the rest are packed to the front.
                            If tmpNewDefinitionOfPoints(i, 0) >= 0 And tmpNewDefinitionOfPoints(i, 0) <= 100 And tmpNewDefinitionOfPoints(i, 1) >= 0 And tmpNewDefinitionOfPoints(i, 1) <= 100 Then
                                DefinitionOfPoints(tmpPosition, 0) = tmpNewDefinitionOfPoints(i, 0)
                                DefinitionOfPoints(tmpPosition, 1) = tmpNewDefinitionOfPoints(i, 1)
                                tmpPosition += 1
                                If tmpPosition > 50 Then Exit For
                            End If
                        Next
                        FillPositionOfGraphicPointsFromDefinitionOfPoints()
                        PictureBox1.Refresh()
                        'Refresh current points
                        RedrawAllPoints()
                        TypeOfCurveWhichIsActive = TypeOfRepartitionCurve.PointsCurve
                        ComboBox1.SelectedIndex = 1
                        ComboBox1.Enabled = False
                    Else
                        Return False
                    End If
                    Return True
                ElseIf TypeOfEdit = TypeOfEdit.Relative Then
                    Dim tmpNewDefinitionOfPoints(,) As Double = editForm1.MyReturnedValues
                    editForm1.Dispose()
                    Dim bChangeMade As Boolean = False
                    For i As Integer = 0 To 50
                        If tmpNewDefinitionOfPoints(i, 0) <> tmpOldDefinitionOfPoints(i, 0) Or tmpNewDefinitionOfPoints(i, 1) <> tmpOldDefinitionOfPoints(i, 1) Then
                            bChangeMade = True
                            Exit For
                        End If
                    Next
                    If bChangeMade = True Then
                        ChangeMade = True
                        ClearArrayOfPoints()
                        Dim tmpPosition As Integer = 0
                        For i As Integer = 0 To 50
                            If tmpNewDefinitionOfPoints(i, 0) >= 0 And tmpNewDefinitionOfPoints(i, 0) <= 100 And tmpNewDefinitionOfPoints(i, 1) >= 0 And tmpNewDefinitionOfPoints(i, 1) <= 100 Then
                                DefinitionOfPoints(tmpPosition, 0) = tmpNewDefinitionOfPoints(i, 0)
                                DefinitionOfPoints(tmpPosition, 1) = tmpNewDefinitionOfPoints(i, 1)
                                tmpPosition += 1
                                If tmpPosition > 50 Then Exit For
                            End If
                        Next

                        ' Relative values are converted by their own routine, which treats y as a
                        ' fraction.
                        FillPositionOfGraphicPointsFromDefinitionOfRelativePercent()
                        TypeOfCurveWhichIsActive = TypeOfRepartitionCurve.RelativePercentCurve
                        PictureBox1.Refresh()
                        'Refresh current points
                        RedrawAllPoints()
                        ComboBox1.SelectedIndex = 1
                        ComboBox1.Enabled = False
                    Else
                        Return False
                    End If
                    Return True
                ElseIf TypeOfEdit = TypeOfEdit.Absolute Then
                    ' Monthly curves only switch type and lock straight lines; no points are
                    ' stored.
                    TypeOfCurveWhichIsActive = TypeOfRepartitionCurve.MonthlyPercentRepartitionCurve
                    ComboBox1.SelectedIndex = 1
                    ComboBox1.Enabled = False
                    Return True
                ElseIf TypeOfEdit = TypeOfEdit.Peaks Then
                Else
                    editForm1.Dispose()
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Maps percent points to pixels. x times 5.5 gives 0 to 550, and y is scaled by the factor and
    ''' flipped against 141, so (20, 50) becomes x 110 and y 141 - 70 = 71. Results are clamped to 1
    ''' to 550 and 1 to 141, so no valid point lands on the 0 that marks an empty slot.
    ''' </summary>
    Private Sub FillPositionOfGraphicPointsFromDefinitionOfPoints()

        Dim tmpPosition As Integer = 0
        Dim tmpY As Double
        Dim tmpX As Double

        For i As Integer = 0 To 50
            If DefinitionOfPoints(i, 0) >= 0 And DefinitionOfPoints(i, 0) <= 100 And DefinitionOfPoints(i, 1) >= 0 And DefinitionOfPoints(i, 1) <= 100 Then
                tmpY = 141 - Math.Round(DefinitionOfPoints(i, 1) * 1.396039603960396)
                If tmpY > 141 Then
                    tmpY = 141
                ElseIf tmpY < 1 Then
                    tmpY = 1
                End If
                tmpX = Math.Round(DefinitionOfPoints(i, 0) * 5.5)
                If tmpX > 550 Then
                    tmpX = 550
                ElseIf tmpX < 1 Then
                    tmpX = 1
                End If
                PositionOfGraphicPoints(tmpPosition, 0) = tmpX
                PositionOfGraphicPoints(tmpPosition, 1) = tmpY
                tmpPosition += 1
                If tmpPosition > 50 Then Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Lays out a fixed pulse pattern and records the settings for the Paint label; the period and
    ''' unit only affect the label, not the positions.
    ''' </summary>
    Private Sub FillPositionOfGraphicPointsPeaks(periodOFPeaks As Integer, unitOfPeaks As Ixdaza.CommonApi.PeakCurveUnit, selectedStartAfterPeriod As Boolean)

        Me.currentPeriodForPeaks = periodOFPeaks
        Me.currentUnitForPeaks = unitOfPeaks
        Me.currentStartAfterPeriod = selectedStartAfterPeriod

        Dim tmpPosition As Integer = 0
        Dim tmpY As Double

        ' Starting after one period leaves out the first pulse and puts a low point at x 2 in its
        ' place.
        If selectedStartAfterPeriod = True Then
            tmpPosition = 6
            PositionOfGraphicPoints(0, 0) = 2
            PositionOfGraphicPoints(0, 1) = 138
        End If
        ' i takes 0, 6, 12, 18 and 24, or 6 to 24 when starting late. Each pass writes a pulse
        ' that rises from the bottom level 138 to 35 and is 10 pixels wide at the top, starting at
        ' x = i * 13: 0, 78, 156, 234 and 312. Slots i+4 and i+5 stay empty, and with i = 0 the
        ' first point has x 0, so the drawing loops skip it.
        For i As Integer = tmpPosition To 28 Step 6
            PositionOfGraphicPoints(i, 0) = i * 13
            PositionOfGraphicPoints(i, 1) = 138
            PositionOfGraphicPoints(i + 1, 0) = i * 13 + 1
            PositionOfGraphicPoints(i + 1, 1) = 35
            PositionOfGraphicPoints(i + 2, 0) = i * 13 + 10
            PositionOfGraphicPoints(i + 2, 1) = 35
            PositionOfGraphicPoints(i + 3, 0) = i * 13 + 10 + 1
            PositionOfGraphicPoints(i + 3, 1) = 138
        Next

        ' Slot 40 closes the pattern at the bottom level near the right edge.
        PositionOfGraphicPoints(40, 0) = 549
        PositionOfGraphicPoints(40, 1) = 138

    End Sub

    ''' <summary>
    ''' Same mapping as for points curves, but y is a fraction multiplied by 100 first, so (40,
    ''' 0.25) becomes x 220 and y 141 - 35 = 106. Only the first 25 slots are read.
    ''' </summary>
    Private Sub FillPositionOfGraphicPointsFromDefinitionOfRelativePercent()

        Dim tmpPosition As Integer = 0
        Dim tmpY As Double
        Dim tmpX As Double

        For i As Integer = 0 To 24
            If DefinitionOfPoints(i, 0) >= 0 And DefinitionOfPoints(i, 0) <= 100 And DefinitionOfPoints(i, 1) >= 0 And DefinitionOfPoints(i, 1) <= 100 Then
                tmpY = 141 - Math.Round(DefinitionOfPoints(i, 1) * 100 * 1.396039603960396)
                If tmpY > 141 Then
                    tmpY = 141
                ElseIf tmpY < 1 Then
                    tmpY = 1
                End If
                tmpX = Math.Round(DefinitionOfPoints(i, 0) * 5.5)
                If tmpX > 550 Then
                    tmpX = 550
                ElseIf tmpX < 1 Then
                    tmpX = 1
                End If
                PositionOfGraphicPoints(tmpPosition, 0) = tmpX
                PositionOfGraphicPoints(tmpPosition, 1) = tmpY
                tmpPosition += 1
                If tmpPosition > 50 Then Exit For
            End If
        Next

    End Sub


    ''' <summary>
    ''' Writes the selected user curve to a text file: the mnemonic on the first line, then the
    ''' cells of columns 0 to 695, one per line, with empty cells as empty lines. System curves are
    ''' not exported.
    ''' </summary>
    Private Sub ButtonExportCurve_Click(sender As Object, e As EventArgs) Handles ButtonExportCurve.Click

        If Not Me.ListView1.SelectedIndices.Count > 0 Then Exit Sub

        Dim item As ListViewItem = ListView1.SelectedItems(0)

        Dim NameToExport As String = item.SubItems(2).Text.Trim()
        Dim PatternToSearch As String = item.SubItems(2).Text.ToLower().Trim()


        Dim classicWorkbook As SpreadsheetGear.IWorkbook = Nothing

        If item.SubItems(1).Text = "System" Then
            Exit Sub
        Else
            classicWorkbook = workbook2
        End If

        Dim ws As SpreadsheetGear.IWorksheet = classicWorkbook.Worksheets(0)

        ' The row is found by a case-insensitive, trimmed match on column 0, searching rows 3 up
        ' to the used range's row count.
        For lineI As Integer = 3 To ws.UsedRange.RowCount - 1
            If ws.Cells(lineI, 0).Text.ToLower().Trim() = PatternToSearch Then

                Dim mySaveFileDialog As New System.Windows.Forms.SaveFileDialog()
                mySaveFileDialog.Filter = My.Resources.QDVCurvesFilter
                mySaveFileDialog.FilterIndex = 1
                mySaveFileDialog.RestoreDirectory = False
                mySaveFileDialog.Title = My.Resources.SelectFileForCurve
                mySaveFileDialog.CheckPathExists = True

                ' The suggested file name is the mnemonic with the .qdvcurve extension, the same
                ' layout ButtonImportCurve_Click reads.
                mySaveFileDialog.FileName = NameToExport & ".qdvcurve"

                Dim mySaveReturnValue As DialogResult = mySaveFileDialog.ShowDialog()
                If mySaveReturnValue = DialogResult.OK Then

                    Dim sw As StreamWriter = Nothing
                    ' If an exception interrupts writing, the Finally block closes the writer
                    ' again, and any error from that Close is swallowed by the empty Catch.
                    Try

                        sw = New StreamWriter(mySaveFileDialog.FileName)
                        sw.WriteLine(NameToExport)
                        ' Exactly 696 value lines follow the name line, which is the count the
                        ' import loop reads back.
                        For colI As Integer = 0 To 695
                            If Not IsNothing(ws.Cells(lineI, colI)) Then
                                If Not IsNothing(ws.Cells(lineI, colI).Value) Then
                                    sw.WriteLine((ws.Cells(lineI, colI).Value).ToString().Trim())
                                Else
                                    sw.WriteLine("")
                                End If
                            Else
                                sw.WriteLine("")
                            End If
                        Next

                        sw.Close()

                        QDAPI.Common.MsgBox(String.Format(My.Resources.TheCurveHasBeenRecorded, NameToExport, mySaveFileDialog.FileName), MsgBoxStyle.Information, "", 0)
                    Catch Ex As Exception
                        QDAPI.Common.MsgBox(String.Format(My.Resources.CannotRecordCurve, NameToExport) + vbCrLf + vbCrLf + Ex.Message, MsgBoxStyle.Exclamation, "", 0)
                    Finally
                        If Not IsNothing(sw) Then
                            Try
                                sw.Close()

                            Catch
                            End Try
                        End If
                    End Try
                End If
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Reads a file in the export format into the user workbook: the name on the first line, then
    ''' 696 values for columns 0 to 695, with numeric text stored as numbers. If the name already
    ''' exists, the user can replace it, import under a new name, or cancel; otherwise the curve is
    ''' appended as a new row.
    ''' </summary>
    Private Sub ButtonImportCurve_Click(sender As Object, e As EventArgs) Handles ButtonImportCurve.Click

        Dim myOpenFileDialog As New System.Windows.Forms.OpenFileDialog()
        myOpenFileDialog.Title = My.Resources.PleaseSelectFile
        myOpenFileDialog.Filter = My.Resources.QDVCurvesFilter
        myOpenFileDialog.FilterIndex = 1
        myOpenFileDialog.RestoreDirectory = False
        myOpenFileDialog.CheckPathExists = True

        If myOpenFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Dim sr As StreamReader = Nothing
            Try
                sr = New StreamReader(myOpenFileDialog.FileName)

                ' The file's first line is the curve name, compared case-insensitively with column
                ' 0.
                Dim name As String = sr.ReadLine().Trim()
                Dim PatternToSearch As String = name.ToLower().Trim()

                Dim ws As SpreadsheetGear.IWorksheet = workbook2.Worksheets(0)

                Dim found As Boolean = False
                For lineI As Integer = 3 To ws.UsedRange.RowCount - 1
                    If ws.Cells(lineI, 0).Text.ToLower().Trim() = PatternToSearch Then
                        'already exists: override ?
                        found = True
                        Dim rApprove As MsgBoxResult = QDAPI.Common.MsgBox(String.Format(My.Resources.CurveExistsReplace, name, vbNewLine), MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question,
                                       My.Resources.ReplaceExistingDef, 0)

                        ' Yes overwrites the existing row in place with the file's values.
                        If rApprove = MsgBoxResult.Yes Then
                            'Replace
                            Dim colI As Integer
                            For colI = 0 To 695
                                Dim value As String = sr.ReadLine()
                                ' Numeric lines are stored as numbers through CDbl; other lines
                                ' are stored as text.
                                If IsNumeric(value) Then
                                    ws.Cells(lineI, colI).Value = CDbl(value)
                                Else
                                    ws.Cells(lineI, colI).Value = value
                                End If
                            Next

                            sr.Close()

                            SaveUserWorkbook()

                            FillListBoxForCurves(name)

                            Me.Estimate.EsClReadCurves.SetMustReload()

                            Exit Sub
                        ElseIf rApprove = MsgBoxResult.Cancel Then
                            sr.Close()
                            Exit Sub
                        Else
                            ' No keeps both curves: suffixes _1, _2 and so on, up to 1000, are
                            ' tried until the lower-cased name is unused, so MYCURVE becomes
                            ' MYCURVE_1 if that is free. The curve is then appended under that
                            ' name as both mnemonic and full name.
                            Dim listOfCurves As New List(Of String)
                            For lineI1 As Integer = 3 To ws.UsedRange.RowCount - 1
                                If listOfCurves.Contains(ws.Cells(lineI1, 0).Text.ToLower().Trim()) Then Continue For
                                listOfCurves.Add(ws.Cells(lineI1, 0).Text.ToLower().Trim())
                            Next
                            For iMyFolderTrials As Integer = 1 To 1000
                                Dim mySystemName As String = name + "_" + iMyFolderTrials.ToString()
                                If listOfCurves.Contains(mySystemName.ToLower()) Then
                                    Continue For
                                End If
                                ' The new row index equals the used range's row count, placing the
                                ' curve after the existing rows.
                                Dim newLine As Object = ws.UsedRange.RowCount
                                For colI As Integer = 0 To 695
                                    Dim value As String = sr.ReadLine()
                                    If IsNumeric(value) Then
                                        ws.Cells(newLine, colI).Value = CDbl(value)
                                    Else
                                        ws.Cells(newLine, colI).Value = value
                                    End If
                                Next
                                ws.Cells(newLine, 0).Value = mySystemName
                                ws.Cells(newLine, 1).Value = mySystemName

                                sr.Close()

                                SaveUserWorkbook()

                                FillListBoxForCurves(mySystemName)

                                Me.Estimate.EsClReadCurves.SetMustReload()

                                Exit Sub
                            Next iMyFolderTrials
                            sr.Close()
                            Exit Sub
                        End If
                    End If
                Next

                If Not found Then
                    ' With no clash, the row is appended with the file's values, including its own
                    ' mnemonic and name in columns 0 and 1.
                    Dim newLine As Object = ws.UsedRange.RowCount
                    For colI As Integer = 0 To 695
                        Dim value As String = sr.ReadLine()
                        If IsNumeric(value) Then
                            ws.Cells(newLine, colI).Value = CDbl(value)
                        Else
                            ws.Cells(newLine, colI).Value = value
                        End If
                    Next

                    sr.Close()

                    ' Each import path saves the user workbook, marks curves for reload and
                    ' rebuilds the list with the imported curve selected.
                    SaveUserWorkbook()
                    Me.Estimate.EsClReadCurves.SetMustReload()

                    FillListBoxForCurves(name)
                    Exit Sub
                End If
            Catch Ex As Exception
                ' Any read or workbook error is reported with the file name and the exception
                ' message.
                QDAPI.Common.MsgBox(String.Format(My.Resources.CannotReadCurve, myOpenFileDialog.FileName) + vbCrLf + vbCrLf + Ex.Message, MsgBoxStyle.Exclamation, "", 0)
            Finally
                If Not IsNothing(sr) Then
                    Try
                        sr.Close()
                    Catch
                    End Try
                End If
            End Try
        End If
    End Sub


End Class
