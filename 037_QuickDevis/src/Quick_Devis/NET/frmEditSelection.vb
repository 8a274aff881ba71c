' Opens a two-column grid dialog for editing a set of estimate-minutes fields together. Column 0
' holds locked labels and column 1 holds the values. The caller passes a sorted list of EditInfo
' entries keyed by minutes column index, and the load handler writes one row per entry while
' RowToCol records which key each row belongs to. Every committed edit goes through EndEdit, which
' validates, converts and writes the result back into the same EditInfo objects the caller handed
' in. The Changed flag marks which entries were edited. AdaptValidationList swaps in the dropdown
' lists for whichever row is selected.
Imports SpreadsheetGear
Imports MelneRia.MyWorkbookView
Imports SpreadsheetGear.Windows.Forms
Imports MelneRia
Imports LorsaTro.Common.CommonUtility
Imports System.Windows.Forms
Imports Ixdaza.CommonApi
Imports QDAPI

Namespace Quick_Devis.NET
Public Class frmEditSelection
    ''' <summary>
    ''' The only worksheet of the embedded view; row n describes the field whose Values key is
    ''' RowToCol(n).
    ''' </summary>
    Private wsheet As IWorksheet
    Private wValues As SpreadsheetGear.Advanced.Cells.IValues

    ''' <summary>
    ''' One field being edited. Defined=False is shown as a blank beige cell; Changed is set only
    ''' after EndEdit accepts a value; Formula receives the ReferencesToValues result of a formula
    ''' entry, or "" otherwise.
    ''' </summary>
    Class EditInfo
        Public ColumnID As String
        Public Position As Integer
        Public Changed As Boolean
        Public Defined As Boolean
        Public Value As Object
        Public Formula As String
    End Class

    Private minutesData As clMinutes

    ''' <summary>
    ''' The caller's own list object, so every Value, Formula and Changed written here is visible to
    ''' the caller after the dialog closes.
    ''' </summary>
    Private Values As SortedList(Of Integer, EditInfo)

    ''' <summary>
    ''' Stays False until loading finishes, so selection changes made while the grid is being filled
    ''' do not re-route the selection or swap the lists.
    ''' </summary>
    Private Initialized As Boolean = False

    ''' <summary>
    ''' Lists taken from the minutes view and keyed by minutes column index; the two lists below
    ''' hold a single entry under key 1, the value column of this sheet.
    ''' </summary>
    Private ValidationListMinutes As SortedList(Of Integer, List(Of String))
    Private ValidationList As New SortedList(Of Integer, List(Of String))
    Private StructuredListMinutes As New SortedList(Of Integer, StructuredListInfo)
    Private StructuredList As New SortedList(Of Integer, StructuredListInfo)
    ''' <summary>
    ''' Maps a sheet row to its key in Values; every lookup from the active cell goes through here.
    ''' </summary>
    Private RowToCol As New Dictionary(Of Integer, Integer)

    ''' <summary>
    ''' Last result of the Gantt assignment dialog, used to seed that dialog the next time it opens.
    ''' </summary>
    Private GanttImage As New QDAPI.GanttImage
    Private WBSImage As New QDAPI.WBSImage

    ''' <summary>
    ''' -1 means the field is not part of this edit; the same-time-change check runs only when both
    ''' are present.
    ''' </summary>
    Private QuantityCol As Integer = -1
    Private QuantityPerUnitCol As Integer = -1
    ''' <summary>
    ''' The estimate and minutes references are stored before InitializeComponent runs; afterwards
    ''' the view is switched to its own editing, labels are locked and the value column is left
    ''' unlocked.
    ''' </summary>
    Sub New(ByVal estimateForm As frmEstimate, ByVal Values As SortedList(Of Integer, EditInfo))

        ' Cet appel est requis par le concepteur.
        Me.frmestimate = estimateForm
        Me.minutesData = estimateForm.clMinutes
        Me.Values = Values
        InitializeComponent()

        wbView.BackgroundCalculation = False

        wbView.ContextMenuStrip = Nothing

        Dim Behavior As ViewBehavior = wbView.GetBehavior
        Behavior.OwnEdit = True
        Behavior.SingleColumnWidthForDropDown = True

        wbView.SetBehavior(Behavior)
        wbView.IsEditSelectionWorkbook = True

        wsheet = wbView.ActiveWorksheet
        wValues = wsheet

        wsheet.Cells(0, 0).EntireColumn.Locked = True
        wsheet.Cells(0, 1).EntireColumn.Locked = False

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
    End Sub

    ''' <summary>
    ''' Rows follow Values' key order, so the fields appear sorted by minutes column index.
    ''' </summary>
    Private Sub frmEditSelection_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            Dim rowcount As Integer = 0
            Dim match As New Dictionary(Of String, String(,))
            For Each col As Integer In Values.Keys
                Dim Entry As EditInfo = Values(col)
                Dim Def As ColumnDefiner = minutesData.VarColsMinutes(Entry.ColumnID)
                Dim sName As String = Def.ShownName()
                ' CTable fields get a suffix of cells (Position,0) and (Position,1) joined by "/";
                ' the text table is built once per ColumnId in match and shared by entries that
                ' differ only in Position.
                If Def.FromWhichTable = FromWhichTableEnum.CTable Then
                    If Not match.ContainsKey(Def.ColumnId) Then
                        Dim stInfo As QDAPI.Estimate.SetOfFieldInfo = frmestimate.MatchingEstimate.GetSetOfFieldInfo(Def.SetOfFields)
                        match.Add(Def.ColumnId, QDAPI.SetPlannerCols.GetTextValuesForRow(stInfo, QDAPI.Common.EShowInHeader.ColID_PosID))
                    End If
                    sName &= " " & match(Def.ColumnId)(Entry.Position, 0) & "/" & match(Def.ColumnId)(Entry.Position, 1)
                End If
                wsheet.Cells(rowcount, 0).Value = sName
                wsheet.Cells(rowcount, 1).NumberFormat = clGlobalization.FormatNumberToGlobal(Def.FieldFormat, Def.NumberFormat)
                ' An undefined entry shows empty, loses conditional formatting and turns beige;
                ' the beige is cleared once an edit on that row is accepted.
                If Entry.Defined Then
                    wsheet.Cells(rowcount, 1).Value = Entry.Value
                Else
                    wsheet.Cells(rowcount, 1).Value = ""
                    wsheet.Cells(rowcount, 1).FormatConditions.Delete()
                    wsheet.Cells(rowcount, 1).Interior.Color = Colors.Beige
                End If
                RowToCol.Add(rowcount, col)
                ' Records the Values keys of quantity-per-unit and of the minutes' quantity column
                ' so the end-edit handlers can refuse changing both.
                If Def.ColumnId = "QuantityPerUnit" Then
                    QuantityPerUnitCol = col
                ElseIf Def.ColumnId = minutesData.QuantityRep Then
                    QuantityCol = col
                End If
                rowcount += 1
            Next
            wsheet.Cells(0, 0).EntireColumn.AutoFit()

            Dim w As Double
            Dim h As Double

            ' w and h receive the pixel position of the cell just past the last row and column,
            ' i.e. the size of the content; the form grows by the gap plus 3 pixels. Example:
            ' h=200 with a view 150 high makes the form 53 pixels taller.
            wbView.RangeToLocation(rowcount, 2, w, h)
            Me.Height = Me.Height + (h - wbView.Height + 3)
            Me.Width = Me.Width + (w - wbView.Width + 3)
            Dim hIn As Integer = Me.Height
            Me.Bounds = ConstrainToScreen(Me.Bounds)
            ' If clamping to the screen cut the height, the rows no longer fit, so a vertical
            ' scrollbar is shown, the form widens by 17 pixels for it and is clamped again.
            If Me.Height <> hIn Then
                wbView.ActiveWorkbookWindowInfo.DisplayVerticalScrollBar = True
                Me.Width += 17
                Me.Bounds = ConstrainToScreen(Me.Bounds)
            End If

            ' Panes are frozen while column 2 is selected, then the selection moves to the first
            ' value cell where editing begins.
            wbView.RangeSelection = wsheet.Cells(0, 2)
            wsheet.WindowInfo.FreezePanes = True
            wbView.RangeSelection = wsheet.Cells(0, 1)
            ' Limits the displayed area to the filled rows and the two columns.
            wbView.DisplayReference = wsheet.Cells(0, 0, rowcount - 1, 1).Address

            ' Loads the minutes lists and applies the ones for row 0, the cell just selected.
            ValidationListMinutes = MyWorkbookView.ConvertToPlainValidationLists(frmestimate.wbViewMinutes.ValidationList)
            StructuredListMinutes = frmestimate.wbViewMinutes.StructuredList
            AdaptValidationList()

            Initialized = True
        Catch ex As Exception
            ' On failure Initialized stays False, so later selection changes neither re-route nor
            ' update the lists.
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Delete commits an empty entry through the normal end-edit path, so clearing gets the same
    ''' checks and default handling as typing.
    ''' </summary>
    Private Sub wbView_MyDelete(sender As MyWorkbookView, e As myEventParams) Handles wbView.MyDelete
        e.entry = ""
        wbView_MyEndEdit(sender, e)
    End Sub

    ''' <summary>
    ''' VB's And binds tighter than Or, so the test reads (quantity changed and editing
    ''' quantity-per-unit) or (quantity-per-unit changed and editing quantity); both keys exist
    ''' whenever neither is -1.
    ''' </summary>
    Private Sub wbView_MyEndEdit(sender As MyWorkbookView, e As myEventParams) Handles wbView.MyEndEdit
        Dim ColIdx As Integer = RowToCol(wbView.ActiveCell.Row)
        If QuantityCol <> -1 And QuantityPerUnitCol <> -1 Then
            If Values(QuantityCol).Changed And ColIdx = QuantityPerUnitCol _
                Or Values(QuantityPerUnitCol).Changed And ColIdx = QuantityCol Then
                Dim cRepName As String = minutesData.VarColsMinutes(minutesData.QuantityRep).ShownFieldNameL()
                Dim cpuName As String = minutesData.VarColsMinutes("QuantityPerUnit").ShownFieldNameL()
                MsgBox(String.Format(My.Resources.Resources.CannotChangeAtSameTime, cRepName, cpuName), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                e.cancel = True
                Exit Sub
            End If
        End If
        ' The edit is cancelled when EndEdit rejects it; an accepted edit removes the undefined
        ' beige.
        e.cancel = Not EndEdit(e.entry)
        If Not e.cancel Then
            wbView.ActiveCell.Interior.Color = Colors.Transparent
        End If
    End Sub

    ''' <summary>
    ''' Same rule and commit as the MyEndEdit handler, for the view's standard end-edit event.
    ''' </summary>
    Private Sub wbView_CellEndEdit(sender As Object, e As CellEndEditEventArgs) Handles wbView.CellEndEdit
        Dim ColIdx As Integer = RowToCol(wbView.ActiveCell.Row)
        If QuantityCol <> -1 And QuantityPerUnitCol <> -1 Then
            If Values(QuantityCol).Changed And ColIdx = QuantityPerUnitCol _
                Or Values(QuantityPerUnitCol).Changed And ColIdx = QuantityCol Then
                Dim cRepName As String = minutesData.VarColsMinutes(minutesData.QuantityRep).ShownFieldNameL()
                Dim cpuName As String = minutesData.VarColsMinutes("QuantityPerUnit").ShownFieldNameL()
                MsgBox(String.Format(My.Resources.Resources.CannotChangeAtSameTime, cRepName, cpuName), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                e.Cancel = True
                Exit Sub
            End If
        End If
        e.Cancel = Not EndEdit(e.Entry)
        If Not e.Cancel Then
            wbView.ActiveCell.Interior.Color = Colors.Transparent
        End If
    End Sub

    ''' <summary>
    ''' Text is ByRef so the caller's entry receives the normalised text. A leading "+" becomes a
    ''' formula, "+2*3" turning into "=+2*3". Returns False, after any message, when the value must
    ''' be refused.
    ''' </summary>
    Friend Function EndEdit(ByRef Text As String) As Boolean
        If Text.StartsWith("+") Then
            Text = "=" & Text
        End If
        Dim RowIdx As Integer = wbView.ActiveCell.Row
        Dim ColIdx As Integer = RowToCol(RowIdx)
        Dim Def As ColumnDefiner = minutesData.VarColsMinutes(Values(ColIdx).ColumnID)
        Dim iDefault As Integer = 0
        ' A failed check rejects the entry except for StartPeriod, whose text is always replaced
        ' by iDefault+1; e.g. iDefault=2 gives "3", and an empty entry gives "1" because the check
        ' is skipped.
        If Text <> "" Then
            If Not minutesData.ValidationCheck(ColIdx, Text, iDefault) Then
                If Def.HardColumnName <> "StartPeriod" Then
                    Return False
                End If
            End If
        End If
        If Def.HardColumnName = "StartPeriod" Then
            Text = CType(iDefault + 1, String)
        End If

        Dim dError As String = ""
        Dim oValue As Object = Text
        Dim sFormula As String = ""
        ' A formula is tried in the active cell unless the field is text-formatted; a non-numeric
        ' result or an exception restores the old cell value and text and rejects.
        If Text.StartsWith("=") And Def.NumberFormat <> "@" Then
            Dim OldValue As Object = wbView.ActiveCell.Value
            sFormula = MelneRia.Utility.ReferencesToValues(Text, wbView.ActiveSheet, False, False)
            Try
                wbView.ActiveCell.Formula = Text
                If wbView.ActiveCell.ValueType <> SpreadsheetGear.ValueType.Number Then
                    MsgBox(My.Resources.Resources.InvalidFormula, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                    wbView.ActiveCell.Value = OldValue
                    Text = If(OldValue Is Nothing, "", OldValue.ToString)
                    Return False
                End If
                ' From here the calculated value, not the formula text, is what gets fitted and
                ' stored.
                oValue = wbView.ActiveCell.Value
                Text = oValue.ToString
            Catch ex As Exception
                MsgBox(My.Resources.Resources.InvalidFormula, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                wbView.ActiveCell.Value = OldValue
                Text = If(OldValue Is Nothing, "", OldValue.ToString)
                Return False
            End Try
        End If
        Dim MessageInfo As New QDAPI.Common.MessageInfo
        ' Non-empty values are fitted by hard column name, except QUANTITY_FACTOR which is fitted
        ' by its ColumnId. Of the message kinds, Truncated only warns and keeps the fitted value;
        ' every other one rejects.
        If oValue.ToString <> "" Then
            oValue = QDAPI.Common.FitInField(oValue, If(Def.ColumnId = "QUANTITY_FACTOR", Def.ColumnId, Def.HardColumnName), dError, MessageInfo)
            If dError <> "" Then
                Select Case MessageInfo.MessageIdx
                    Case QDAPI.Common.MessageIndex.TextTruncated
                        MsgBox(dError, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Return False
                    Case QDAPI.Common.MessageIndex.MustBeNumeric
                        MsgBox(String.Format(My.Resources.Resources.Minutes_Msg_MustBeNumeric, Def.ShownName()), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Return False
                    Case QDAPI.Common.MessageIndex.MustBeFixedLength
                        MsgBox(String.Format(My.Resources.Resources.Minutes_Msg_MustBeFixedLength, Def.ShownName(), CInt(MessageInfo.param1)), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Return False
                    Case QDAPI.Common.MessageIndex.MustBeInRange
                        MsgBox(String.Format(My.Resources.Resources.Minutes_Msg_MustBeInRange, Def.ShownName(), MessageInfo.param1, MessageInfo.param2), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Return False
                    Case QDAPI.Common.MessageIndex.Truncated
                        MsgBox(String.Format(My.Resources.Resources.Minutes_IsTruncated, Def.ShownName(), MessageInfo.param1), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                    Case QDAPI.Common.MessageIndex.MustBeFileName
                        MsgBox(My.Resources.Resources.InvalidFileName, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Return False
                    Case Else
                        MsgBox(dError, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Return False
                End Select
            End If
        Else
            ' An empty entry becomes the default for flags and signals, and a fixed Julian-day
            ' date for time intervals, which the display step below turns back into a blank cell.
            Select Case Def.FieldFormat
                Case FieldFormat.Flag, FieldFormat.Signal
                    oValue = Def.DefaultValue.ToString
                Case FieldFormat.TimeInterval
                    oValue = QDAPI.Common.DateTimeFromJulianDay(2415020.5, 0).ToString
            End Select
        End If

        ' Gantt cells store a GanttImage. Blank gives an empty one, the "multiple" text opens the
        ' assignment dialog, and any other text must be a known task ID, giving one task at 100
        ' percent.
        If Def.ColumnId = "TaskInGantt" Then
            Dim GanttInfo As QDAPI.GanttImage
            Select Case oValue.ToString
                Case ""
                    GanttInfo = New QDAPI.GanttImage
                Case My.Resources.Resources.Gantt_Multiple
                    GanttInfo = HandleGanttCell()
                    If GanttInfo Is Nothing Then Return False
                Case Else
                    GanttInfo = New QDAPI.GanttImage
                    Dim Task As QDAPI.GanttImage.GanttImg = New QDAPI.GanttImage.GanttImg
                    If minutesData.GanttTaskIDs.ContainsKey(oValue.ToString) Then
                        Task.TaskID = oValue.ToString
                        Task.Key = minutesData.GanttTaskIDs(oValue.ToString)
                        Task.Percent = 100
                        GanttInfo.Tasks.Add(Task)
                    Else
                        MsgBox(My.Resources.Resources.Gantt_TaskMustMatch, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Return False
                    End If
            End Select
            ' The Formula of a Gantt entry is left untouched.
            Values(ColIdx).Value = GanttInfo
            Values(ColIdx).Changed = True
            wbView.ActiveCell.Value = oValue.ToString
        Else
            Select Case Def.FieldFormat
                Case FieldFormat.Flag, FieldFormat.Signal
                    ' A flag equal to its default is displayed blank; for
                    ' ForcedSellingPricePerUnit columns that happens only when the typed text
                    ' itself was empty.
                    If Def.DefaultValue = oValue And (Not Def.HardColumnName.StartsWith("ForcedSellingPricePerUnit") Or Text = "") Then
                        wbView.ActiveCell.Value = ""
                    Else
                        wbView.ActiveCell.Value = oValue.ToString
                    End If

                ' The fixed empty date displays blank; other dates are stored as OLE Automation
                ' numbers, and a value that cannot convert to Date is rejected.
                Case FieldFormat.TimeInterval
                    Try
                        Dim dat As Date = CType(oValue, Date)
                        If oValue = QDAPI.Common.DateTimeFromJulianDay(2415020.5, 0).ToString Then
                            wbView.ActiveCell.Value = ""
                        Else
                            wbView.ActiveCell.Value = dat.ToOADate
                        End If
                    Catch ex As Exception
                        MsgBox(My.Resources.Resources.EnteredValueIsNotValidDate, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Return False
                    End Try
                Case Else
                    wbView.ActiveCell.Value = oValue
            End Select

            ' The stored value is the converted one, e.g. the default for an empty flag or the
            ' fixed date string for an empty time interval.
            Values(ColIdx).Value = oValue
            Values(ColIdx).Formula = sFormula
            Values(ColIdx).Changed = True
        End If
        Return True

    End Function

    ''' <summary>
    ''' The dialog starts from the previous GanttImage; on anything but OK that previous image is
    ''' returned unchanged.
    ''' </summary>
    Private Function HandleGanttCell() As QDAPI.GanttImage
        Dim frmGanttAssign As New frmGanttAssign(Me.frmestimate)
        frmGanttAssign.GanttImage = GanttImage
        If frmGanttAssign.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            GanttImage = frmGanttAssign.GanttImage
        End If
        frmGanttAssign.Dispose()
        Return GanttImage
    End Function

    ''' <summary>
    ''' Forces a single selected cell in the value column of the same row, then loads that row's
    ''' lists.
    ''' </summary>
    Private Sub wbView_RangeSelectionChanged(sender As Object, e As RangeSelectionChangedEventArgs) Handles wbView.RangeSelectionChanged
        If Initialized Then
            If wbView.RangeSelection.Column <> 1 Or wbView.RangeSelection.AreaCount > 1 Or wbView.RangeSelection.CellCount > 1 Then
                wbView.RangeSelection = wsheet.Cells(wbView.RangeSelection.Row, 1)
            End If
            AdaptValidationList()
        End If
    End Sub

    ''' <summary>
    ''' Re-keys the minutes lists of the selected field under key 1 so they apply to this sheet's
    ''' value column; fields without lists get Nothing.
    ''' </summary>
    Private Sub AdaptValidationList()
        Dim colIdx As Integer = RowToCol(wbView.RangeSelection.Row)
        If ValidationListMinutes IsNot Nothing AndAlso ValidationListMinutes.ContainsKey(colIdx) Then
            ValidationList.Clear()
            ValidationList.Add(1, ValidationListMinutes(colIdx))
            wbView.ValidationList = MyWorkbookView.ConvertToValidationListInfos(ValidationList)
        Else
            wbView.ValidationList = Nothing
        End If
        If StructuredListMinutes IsNot Nothing AndAlso StructuredListMinutes.ContainsKey(colIdx) Then
            StructuredList.Clear()
            StructuredList.Add(1, StructuredListMinutes(colIdx))
            wbView.StructuredList = StructuredList
        Else
            wbView.StructuredList = Nothing
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Committing the pending in-cell edit first sends the last typed value through the end-edit
    ''' handlers before the dialog returns OK.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        wbView.EndEdit()
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private KeysDecimal As Boolean = False
    ''' <summary>
    ''' When the decimal separator is a comma, the keypad decimal key is reported as a comma key;
    ''' KeysDecimal makes the matching KeyUp and KeyPress translate too, so "." arrives as ",".
    ''' </summary>
    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        If e.KeyCode = Keys.Decimal And CStr(QDAPI.Common.DecimalSeparator) = "," Then
            Dim newE As New KeyEventArgs(Keys.Oemcomma)
            KeysDecimal = True
            MyBase.OnKeyDown(newE)
        Else
            KeysDecimal = False
            MyBase.OnKeyDown(e)
        End If
    End Sub

    Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
        If e.KeyCode = Keys.Decimal And KeysDecimal Then
            Dim newE As New KeyEventArgs(Keys.Oemcomma)
            MyBase.OnKeyUp(newE)
        Else
            MyBase.OnKeyUp(e)
        End If
    End Sub

    Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
        If e.KeyChar = "." And KeysDecimal Then
            e.KeyChar = ","
        End If
        MyBase.OnKeyPress(e)
    End Sub

    ''' <summary>
    ''' Opens the edit topic of the minutes-filling help and marks the request handled.
    ''' </summary>
    Private Sub frmEditSelection_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested
        MelneRia.clHelp.GetHelp(Me, "Fill_Minutes", "edit")
        hlpevent.Handled = True
    End Sub

End Class
End Namespace
