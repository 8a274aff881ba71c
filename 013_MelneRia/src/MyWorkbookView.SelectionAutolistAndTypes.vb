' Converts between cell text and list mnemonics for structured-list columns, shows count, average
' and sum of the visible filled cells in a selection, evaluates formulas for labels, and drives
' the typing autolist. The autolist path runs from MyAutolistTimer_Tick, which stores the active
' column in autolistSearchColumn and starts AutolistBackground1 with the typed text. DoWork
' queries the databases chosen by FastAccessPosition on the worker thread, and RunWorkerCompleted
' hands the resulting dictionary to CreateMyAutoListBox or disposes the open list. StructuredList
' and AutoFillList are keyed by column number and read by all of these paths. The nested types
' declare the settings, event parameters, delegates and list helpers that the rest of the view
' uses.
Imports QDAPI
Imports Microsoft.VisualBasic.PowerPacks
Imports LorsaTro.Common


Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms

Partial Public Class MyWorkbookView
    Inherits WorkbookView

    '
    '***************************************** AutoFill List ********************************************
    '

    Private Function GetMnemonicFromCell(ByVal Cell As IRange) As String
        ' Reads back the mnemonic written by SetTextInCell, using the column's ShowWhat shape to
        ' know where it sits in the text. Returns "" when the column has no structured list, the
        ' cell is empty, or the expected pattern is not found.
        If Not StructuredList Is Nothing AndAlso StructuredList.ContainsKey(Cell.Column) Then
            Dim cellText As String = Cell.Text
            If cellText <> "" Then
                Select Case StructuredList(Cell.Column).ShowWhat
                    Case StructuredListBox.DataShapeInList.MnemonicsOnly
                        ' In the mnemonic-only shape the whole displayed text is the mnemonic.
                        Return cellText
                    Case StructuredListBox.DataShapeInList.MnemonicsAndNames
                        Dim spacePosition As Integer = cellText.IndexOf(" ")
                        ' Requiring a position above 0 rejects text with no space (-1) and text
                        ' that starts with a space (0); both fall through to the final "".
                        ' Example: "W1  [Wall]" has its first space at 3, giving "W1".
                        If spacePosition > 0 Then
                            Return cellText.Substring(0, spacePosition)
                        End If
                    Case StructuredListBox.DataShapeInList.NamesOnly, StructuredListBox.DataShapeInList.NamesAndMnemonics
                        ' Adding 1 makes a missing "[" give 0, which the test below rejects.
                        ' Example: "Wall  [W1]" has "[" at 6 and "]" at 9, so start is 7 and the
                        ' substring of length 2 is "W1".
                        Dim startPosition As Integer = cellText.IndexOf("[") + 1
                        Dim endPosition As Integer = cellText.IndexOf("]")
                        ' The first "[" and the first "]" are used, so "]" must come after "["
                        ' with at least one character between them, or "" is returned.
                        If startPosition > 0 And endPosition > startPosition Then
                            Return cellText.Substring(startPosition, endPosition - startPosition)
                        End If
                End Select
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Builds the displayed text in the inverse format of GetMnemonicFromCell and passes it to
    ''' MyEndEdit subscribers through params.entry; the cell is not written here. Does nothing when
    ''' the active column has no structured list.
    ''' </summary>
    Friend Sub SetTextInCell(ByVal Mnemonic As String, ByVal Name As String)
        If Not StructuredList Is Nothing AndAlso StructuredList.ContainsKey(ActiveCell.Column) Then
            Dim newText As String = ""
            ' An empty mnemonic clears the entry whatever the shape, and Name is ignored.
            If Mnemonic = "" Then
                newText = ""
            Else
                ' A ShowWhat value outside the four handled cases leaves newText as "".
                Select Case StructuredList(ActiveCell.Column).ShowWhat
                    Case StructuredListBox.DataShapeInList.MnemonicsOnly
                        newText = Mnemonic
                    Case StructuredListBox.DataShapeInList.MnemonicsAndNames
                        ' Example: Mnemonic "W1", Name "Wall" gives "W1  [Wall]".
                        ' GetMnemonicFromCell cuts at the first space, so it reads "W1" back only
                        ' if the mnemonic contains no space.
                        newText = Mnemonic & "  [" & Name & "]"
                    Case StructuredListBox.DataShapeInList.NamesOnly, StructuredListBox.DataShapeInList.NamesAndMnemonics
                        ' Example: "Wall  [W1]". Reading it back takes the text after the first
                        ' "[", so a "[" inside Name would change what is recovered.
                        newText = Name & "  [" & Mnemonic & "]"
                End Select
            End If
            ' myEventParams is a class, so a handler that sets cancel changes the same object
            ' tested below.
            Dim params As New myEventParams
            params.entry = newText
            RaiseEvent MyEndEdit(Me, params)
            ' A subscriber can set cancel to keep the cursor where it is after the entry.
            If Not params.cancel Then
                HandleMovingcursor()
            End If
        End If
    End Sub

    '***************************************** Selection Sums , Averages, Counts ********************************************
    '
    Private Sub MyWorkbookView_RangeSelectionChanged(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.RangeSelectionChangedEventArgs) Handles Me.RangeSelectionChanged


        ' Without the main form there are no status labels to fill.
        If Mainform Is Nothing Then Exit Sub

        Try
            ' Intersecting with UsedRange shrinks whole-row or whole-column selections to cells
            ' that can hold data; a selection entirely outside it yields Nothing, which the next
            ' test handles.
            Dim newSelection As IRange = e.RangeSelection.Intersect(e.RangeSelection.Worksheet.UsedRange)
            ' Totals are computed only for 2 to 999 cells; a single cell, an empty intersection or
            ' a larger selection (for example 1000 cells) goes to the Else branch and clears the
            ' three labels.
            If AllowSums AndAlso Not newSelection Is Nothing AndAlso newSelection.CellCount > 1 AndAlso newSelection.CellCount < 1000 Then

                Dim mySum As Double = 0
                Dim myCount As Integer = 0
                Dim myNumericCount As Integer = 0

                For Each simpleCell As IRange In newSelection.Cells
                    ' Empty cells and cells in hidden rows or columns are skipped. Text cells add
                    ' to the count but not to sum or average.
                    If Not simpleCell.Value Is Nothing AndAlso Not simpleCell.EntireRow.Hidden AndAlso Not simpleCell.EntireColumn.Hidden Then
                        myCount += 1
                        If simpleCell.ValueType = SpreadsheetGear.ValueType.Number Then
                            myNumericCount += 1
                            mySum += simpleCell.Value
                        End If
                    End If
                Next

                ' Worked example: visible cells 2, 4, "x" and one empty cell give count 3, numeric
                ' count 2, sum 6 and average 6 / 2 = 3.
                Mainform.SelectionCount = If(myCount > 0, My.Resources.Resources.LabelCount & " " & myCount.ToString, "")
                ' Checking myNumericCount avoids dividing by zero when the selection holds only
                ' text.
                Mainform.SelectionAvg = If(myNumericCount > 0, My.Resources.Resources.LabelAverage & " " & (mySum / myNumericCount).ToString, "")
                Mainform.SelectionSum = If(myNumericCount > 0, My.Resources.Resources.LabelSum & " " & mySum.ToString, "")
            Else
                Mainform.SelectionAvg = ""
                Mainform.SelectionCount = ""
                Mainform.SelectionSum = ""
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Shows labelText followed by the evaluated result, or blanks the label when Evaluate reports
    ''' failure.
    ''' </summary>
    Private Sub DisplayFunctionValue(formula As String, lbl As Elegant.Ui.Label, ByVal labelText As String)
        Dim result As Object = Nothing
        If Evaluate(formula, result) Then
            lbl.Text = labelText & result.ToString()
        Else
            lbl.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Evaluates the formula against the active worksheet so cell references resolve on it. Returns
    ''' False when the result is Nothing or a SpreadsheetGear error value such as a division error;
    ''' result still holds that value on return.
    ''' </summary>
    Private Function Evaluate(formula As String, ByRef result As Object) As Boolean
        Dim ws As IWorksheet = Nothing
        If Not Me.ActiveWorksheet Is Nothing Then
            ws = Me.ActiveWorksheet
        Else
            ' With no active worksheet, each call creates a new workbook in the current culture
            ' and uses its first sheet, so references evaluate against empty cells.
            Dim wb = Factory.GetWorkbook(Globalization.CultureInfo.CurrentCulture)
            ws = wb.Worksheets(0)
        End If

        result = ws.EvaluateValue(formula)
        If result Is Nothing OrElse TypeOf result Is SpreadsheetGear.ValueError Then
            Return False
        End If
        Return True
    End Function
    Protected Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)
        ' Exceptions thrown by the base painting are caught and discarded, so a failed paint does
        ' not propagate out of OnPaint.
        Try
            MyBase.OnPaint(e)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' BottomView is raised first and this view's own BringToFront runs last, so where both share a
    ''' container this view ends on top, with focus given by Select.
    ''' </summary>
    Public Sub SelectAndBringToFront()
        If Not BottomView Is Nothing Then BottomView.BringToFront()
        Me.Select()
        BringToFront()
    End Sub

    '***************************************** AutoList functions ********************************************

    Delegate Sub StartAutoFillTimer_Delegate()

    ''' <summary>
    ''' Written on the UI thread just before the worker starts, so DoWork reads a fixed column even
    ''' if ActiveCell moves while the search runs.
    ''' </summary>
    Private autolistSearchColumn As Integer

    ''' <summary>
    ''' Runs after typing pauses in edit mode, for columns with an AutoFillList entry and an open
    ''' edit box. Empty text closes the list and cancels any search; otherwise one background search
    ''' starts with the current text.
    ''' </summary>
    Private Sub MyAutolistTimer_Tick(sender As Object, e As EventArgs) Handles MyAutolistTimer.Tick

        ' Disabling first makes each Tick one-shot; the timer is re-armed only below when a search
        ' is still busy.
        MyAutolistTimer.Enabled = False

        If EditMode Then
            If Not AutoFillList Is Nothing AndAlso AutoFillList.ContainsKey(ActiveCell.Column) AndAlso Not myText Is Nothing Then
                If myText.Text = "" Then
                    If Not myAutoList Is Nothing Then
                        ' The handler is detached before disposal so this view no longer listens
                        ' to the list box being torn down.
                        RemoveHandler myAutoList.SelectedIndexChanged, AddressOf AutoListSelectedIndexChanged
                        myAutoList.Dispose()
                        myPanel.Dispose()
                        myAutoList = Nothing
                    End If
                    If Not AutolistBackground1 Is Nothing Then
                        If AutolistBackground1.IsBusy Then
                            ' CancelAsync only sets CancellationPending; DoWork tests it after its
                            ' queries, so the search finishes but its result is marked cancelled
                            ' and the completion handler closes the list.
                            AutolistBackground1.CancelAsync()
                        End If
                    End If
                Else
                    If AutolistBackground1 Is Nothing Then
                        ' Created on first use; WorkerSupportsCancellation must be True, because
                        ' CancelAsync throws on a worker that does not allow cancellation.
                        AutolistBackground1 = New ComponentModel.BackgroundWorker
                        AutolistBackground1.WorkerReportsProgress = True
                        AutolistBackground1.WorkerSupportsCancellation = True
                    End If
                    If AutolistBackground1.IsBusy Then
                        ' A search already running is not interrupted; the timer is restarted so
                        ' the newer text is searched on a later Tick.
                        MyAutolistTimer.Start()
                    Else
                        autolistSearchColumn = ActiveCell.Column
                        ' The text is passed as the argument, so DoWork works on this string
                        ' instead of reading the edit control from the worker thread.
                        AutolistBackground1.RunWorkerAsync(myText.Text)
                    End If
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Runs on the worker thread and leaves a Dictionary(Of String, String) of matches, or Nothing,
    ''' in e.Result. FastAccessPosition selects the mode: 999 merges every database plus the
    ''' estimate database, 1000 and 1001 query only the estimate database, and any other value
    ''' indexes one database. If the column has no AutoFillList entry, e.Result is left unset.
    ''' </summary>
    Private Sub AutolistBackground1_DoWork(ByVal sender As Object, ByVal e As ComponentModel.DoWorkEventArgs) Handles AutolistBackground1.DoWork


        If Not AutoFillList Is Nothing AndAlso AutoFillList.ContainsKey(autolistSearchColumn) Then
            Dim myAutoFillListInfo = AutoFillList(autolistSearchColumn)

            ' FastOpenDbases goes in ByRef, so the delegate can assign it; the Nothing test on the
            ' next line therefore sees the value after the call.
            Dim databases As QDVDatabase() = myAutoFillListInfo.Autofilldatabases(myAutoFillListInfo.Field1, FastOpenDbases, FastAccessPosition)

            If Not IsNothing(FastOpenDbases) Then
                ' Searching goes ahead when there is at least one database or when the estimate
                ' has its own database.
                If (Not databases Is Nothing AndAlso databases.Count > 0) OrElse estimate.DatabaseOfEstimate Then
                    If FastAccessPosition = 999 Then
                        Dim newDic = New Dictionary(Of String, String)
                        ' newSince maps a running source number to that source's matches; the
                        ' number becomes the tag appended to each key.
                        Dim newSince = New Dictionary(Of Integer, Dictionary(Of String, String))
                        Dim mycount As Integer = 0
                        Dim EstimatePosition As Integer = -1
                        If Not databases Is Nothing AndAlso databases.Count > 0 Then
                            For Each Database As QDVDatabase In databases

                                If Not IsNothing(Database) Then

                                    Dim resultDic As Dictionary(Of String, String) = Database.GetMatchingReferences(myAutoFillListInfo.Field1, e.Argument.ToString, myAutoFillListInfo.Field2, myAutoFillListInfo.Limit)
                                    newSince.Add(mycount, resultDic)
                                    ' mycount advances only for non-Nothing databases, so tags are
                                    ' consecutive. Example: databases {A, Nothing, C} give A tag
                                    ' [0] and C tag [1].
                                    mycount += 1
                                End If
                            Next
                        End If

                        If estimate.DatabaseOfEstimate Then
                            Dim resultdic As Dictionary(Of String, String) = estimate.GetReferencesFromDbOfEstimate(myAutoFillListInfo.Field1, e.Argument.ToString, myAutoFillListInfo.Field2, myAutoFillListInfo.Limit)
                            ' Estimate matches are added only when there are some, and their
                            ' number is remembered so they are tagged "[B]" instead of a digit.
                            If Not IsNothing(resultdic) AndAlso resultdic.Count > 0 Then
                                newSince.Add(mycount, resultdic)
                                EstimatePosition = mycount
                            End If
                        End If

                        For Each newdico7 As KeyValuePair(Of Integer, Dictionary(Of String, String)) In newSince

                            Dim tampon7 As String = ""
                            If newdico7.Key = EstimatePosition Then
                                tampon7 = "[B]"
                            Else
                                tampon7 = "[" & newdico7.Key.ToString & "]"
                            End If

                            For Each myentry As KeyValuePair(Of String, String) In newdico7.Value
                                ' Example: reference "W1" from the first database becomes "W1
                                ' [0]". Each source contributes unique keys and every tag differs
                                ' between sources, so Add never sees the same combined key twice.
                                newDic.Add(myentry.Key & " " & tampon7, myentry.Value)
                            Next
                        Next

                        ' No matches from any source gives Nothing, which makes the completion
                        ' handler close the list.
                        If newDic.Count = 0 Then
                            e.Result = Nothing
                            Exit Sub
                        End If

                        ' Entries are ordered by the tagged key with the default string
                        ' comparison, so the same reference from different sources appears side by
                        ' side.
                        Dim newSortedList = From entry In newDic Order By entry.Key
                        ' The sorted sequence is copied into a new Dictionary in that order, the
                        ' type the completion handler receives.
                        Dim resultsTable = newSortedList.ToDictionary(Function(pair) pair.Key, Function(pair) pair.Value)

                        e.Result = resultsTable

                    ElseIf FastAccessPosition = 1000 Then 'Réference de l'Estimate Databade
                        If estimate.DatabaseOfEstimate Then
                            ' Estimate-database results are returned as they come, without source
                            ' tags or sorting.
                            Dim resultsDic As Dictionary(Of String, String) = estimate.GetReferencesFromDbOfEstimate(myAutoFillListInfo.Field1, e.Argument.ToString, myAutoFillListInfo.Field2, myAutoFillListInfo.Limit)
                            e.Result = resultsDic
                        Else
                            e.Result = Nothing
                        End If
                    ElseIf FastAccessPosition = 1001 Then 'Réference Interne de l'Estimate Databade
                        If estimate.DatabaseOfEstimate Then
                            Dim resultsDic As Dictionary(Of String, String) = estimate.GetReferencesToInternalFromDbOfEstimate(myAutoFillListInfo.Field1, e.Argument.ToString, myAutoFillListInfo.Field2, myAutoFillListInfo.Limit)
                            e.Result = resultsDic
                        Else
                            e.Result = Nothing
                        End If
                    Else
                        If Not databases Is Nothing AndAlso databases.Count > 0 Then

                            ' FastAccessPosition is used directly as the index into the returned
                            ' array; that database's results are returned untagged.
                            Dim NextDbToSearchInOpenDb As QDVDatabase = databases(FastAccessPosition)

                            If Not IsNothing(NextDbToSearchInOpenDb) Then

                                Dim resultsDic As Dictionary(Of String, String) = NextDbToSearchInOpenDb.GetMatchingReferences(myAutoFillListInfo.Field1, e.Argument.ToString, myAutoFillListInfo.Field2, myAutoFillListInfo.Limit)
                                e.Result = resultsDic
                            Else
                                e.Result = Nothing
                            End If
                        Else
                            e.Result = Nothing
                        End If
                    End If
                Else
                    e.Result = Nothing
                End If
            End If
        End If

        ' Marking the run cancelled makes RunWorkerCompleted see Cancelled, so a result computed
        ' after CancelAsync is not shown.
        If CType(sender, ComponentModel.BackgroundWorker).CancellationPending Then
            e.Cancel = True
        End If

    End Sub

    ''' <summary>
    ''' Shows the list only for a completed, error-free, non-Nothing result while the edit box still
    ''' exists; every other outcome disposes an open list. Not e.Cancelled and e.Error come first,
    ''' and AndAlso stops before e.Result, which throws when the run was cancelled or failed.
    ''' </summary>
    Private Sub AutolistBackground1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles AutolistBackground1.RunWorkerCompleted

        If Not e.Cancelled AndAlso e.Error Is Nothing AndAlso Not e.Result Is Nothing AndAlso Not myText Is Nothing Then
            ' The callback lookup uses the current ActiveCell.Column, not autolistSearchColumn.
            If Not AutoFillList Is Nothing AndAlso AutoFillList.ContainsKey(ActiveCell.Column) Then
                Dim myAutoFillListInfo = AutoFillList(ActiveCell.Column)
                If Not myAutoFillListInfo.StartAutoFillTimer Is Nothing Then
                    myAutoFillListInfo.StartAutoFillTimer()
                End If
            End If

            CreateMyAutoListBox(e.Result)

        Else
            If Not myAutoList Is Nothing Then
                RemoveHandler myAutoList.SelectedIndexChanged, AddressOf AutoListSelectedIndexChanged
                myAutoList.Dispose()
                myPanel.Dispose()
                myAutoList = Nothing
            End If
        End If

    End Sub

    ''' <summary>
    ''' List takes one item from a ListBox; MultiselectList expects a CheckedListBox and joins the
    ''' checked items with ValuesDelimiter.
    ''' </summary>
    Public Enum ValidationListKind
        List
        MultiselectList
    End Enum

    Public Class ValidationListInfo
        Public Property ValidValues As List(Of String)
        Public Property ListKind As ValidationListKind
        ''' <summary>
        ''' With the default "" the checked values are joined with nothing between them, and
        ''' String.Split given only an empty separator splits on white space instead.
        ''' </summary>
        Public Property ValuesDelimiter As String = ""
    End Class

    ''' <summary>
    ''' Pairs a validation list box with its settings and records the selection loaded from the
    ''' cell, so a caller can tell whether the user changed it. SelectItemsAccordingText must run
    ''' before OriginalSelectionDiffersFromCurrent for multi-select lists, since it is the only
    ''' place that assigns OriginalCheckedIndices.
    ''' </summary>
    Private Class ValidationListBoxInfo
        Public Property ListBox As System.Windows.Forms.ListBox
        Public Property ValidationInfo As ValidationListInfo
        Private OriginalSelectedIndex As Integer = -1
        Private OriginalCheckedIndices As IList(Of Integer)

        Public Function GetTextFromSelectedItems() As String
            Dim result As String = ""

            Select Case ValidationInfo.ListKind
                Case ValidationListKind.List
                    result = ListBox.SelectedItem
                Case ValidationListKind.MultiselectList
                    Dim lbx As System.Windows.Forms.CheckedListBox = TryCast(ListBox, System.Windows.Forms.CheckedListBox)
                    If Not lbx Is Nothing Then
                        ' Checked items are visited in list order; empty strings are skipped, and
                        ' the delimiter goes only between kept values. Example: checked "A", "",
                        ' "B" with ";" gives "A;B".
                        For i As Integer = 0 To lbx.CheckedItems.Count - 1
                            Dim selected As String = lbx.CheckedItems(i).ToString
                            If selected <> "" Then
                                If result <> "" Then
                                    result = result & ValidationInfo.ValuesDelimiter
                                End If
                                result = result & selected
                            End If
                        Next
                    End If
            End Select
            Return result
        End Function

        Public Sub SelectItemsAccordingText(ByVal text As String)
            Select Case ValidationInfo.ListKind
                Case ValidationListKind.List
                    ' FindListItem returns -1 for no match, which clears the selection.
                    ListBox.SelectedIndex = FindListItem(text)
                Case ValidationListKind.MultiselectList
                    Dim lbx As System.Windows.Forms.CheckedListBox = TryCast(ListBox, System.Windows.Forms.CheckedListBox)
                    If Not lbx Is Nothing Then
                        ' Reset all items
                        For i As Integer = 0 To lbx.Items.Count - 1
                            ' Everything is unchecked first so that only the values found in the
                            ' text end up checked.
                            lbx.SetItemCheckState(i, System.Windows.Forms.CheckState.Unchecked)
                        Next
                        ' Check items exist in text
                        Dim seps() As String = {ValidationInfo.ValuesDelimiter}
                        ' StringSplitOptions.None keeps empty pieces; they match only an empty
                        ' list item or are ignored.
                        Dim values() As String = text.Split(seps, StringSplitOptions.None)
                        For Each value As String In values
                            Dim index As Integer = FindListItem(value)
                            If index <> -1 Then
                                lbx.SetItemCheckState(index, System.Windows.Forms.CheckState.Checked)
                            End If
                        Next
                        ' Save the original state now
                        OriginalCheckedIndices = New List(Of Integer)
                        ' CheckedIndices is copied into a separate list so that later checking by
                        ' the user does not change the stored original.
                        For Each index As Integer In lbx.CheckedIndices
                            OriginalCheckedIndices.Add(index)
                        Next
                    End If
            End Select

            OriginalSelectedIndex = ListBox.SelectedIndex
        End Sub

        Private Function FindListItem(ByVal text As String) As Integer
            ' Find the item that exactly equals the search text
            If ListBox.Items.Contains(text) Then
                ' An exact item match wins over the numeric fallback below, so an item whose text
                ' is a number is found by its text.
                Return ListBox.Items.IndexOf(text)
            End If
            ' Otherwise, find the item which is at the index that the
            ' search text is showing, in case duplicated values are
            ' present in the list box.
            If IsNumeric(text) Then
                ' Treats the number as a 1-based position. Example: "3" gives CInt(2.500001) = 3,
                ' minus 1 is index 2; "2.7" gives CInt(2.200001) = 2, index 1; "0" gives index -1
                ' and is rejected by the range test.
                Dim val As Integer = CInt(CDbl(text) - 0.499999) - 1
                If val >= 0 AndAlso val < ListBox.Items.Count Then
                    Return val
                End If
            End If
            Return -1
        End Function

        Public Function OriginalSelectionDiffersFromCurrent() As Boolean
            Select Case ValidationInfo.ListKind
                Case ValidationListKind.List
                    ' Clearing the selection (-1) never counts as a change; only a different
                    ' selected index does.
                    Return ListBox.SelectedIndex <> -1 AndAlso Not (OriginalSelectedIndex = ListBox.SelectedIndex)
                Case ValidationListKind.MultiselectList
                    Dim lbx As System.Windows.Forms.CheckedListBox = TryCast(ListBox, System.Windows.Forms.CheckedListBox)
                    If Not lbx Is Nothing Then
                        ' CheckedIndices and the saved copy are both in ascending index order, so
                        ' a count check followed by a position-by-position comparison detects any
                        ' difference.
                        If OriginalCheckedIndices.Count <> lbx.CheckedIndices.Count Then
                            Return True
                        End If
                        For i As Integer = 0 To OriginalCheckedIndices.Count - 1
                            If OriginalCheckedIndices(i) <> lbx.CheckedIndices(i) Then
                                Return True
                            End If
                        Next
                    End If
            End Select
            Return False
        End Function
    End Class

    Public Class ViewBehavior
        '
        '**************************** Définition de la cellule Active "OwnEdit" *****************************
        '
        Public OwnEdit As Boolean = False       'If True, impse a driving of the activecell display when change 
        '                                          ' ( -> WorkbookView_KeyUp), used in building structure
        '
        '
        '**************************** Définition du comportement GLOBAL de la vue *****************************
        '
        Public AllowFormulasInNativeMode As Boolean = True
        Public NoDoubleClick As Boolean = False
        '
        '********** Comportement par défaut de la souris **********
        '
        Public OwnMouseWheel As Boolean = False
        '
        '**************************** Redéfinition des shortcuts clavier ************************************
        '
        Public OwnArrowHandling As Boolean = False
        '
        '**************************************** Définition des Drag&Drop **********************************
        '
        Public OnDropableDestination As DropableDestination = Nothing
        Public OnDragableObject As DragableObject = Nothing
        Public GetDragObject As DragObject = Nothing
        '
        '*************************************** Définition des cases à cocher **************************************************************
        '
        Public ShowCheckBox As Boolean = False
        Public OnLinkableObject As LinkableObject = Nothing
        '
        '*************************************** Global Definitions ***************************************************
        '
        Public SelectEntireRows As Boolean = False
        Public MinRowForSelectedEntireRows As Integer = 0
        Public MinRowForScrollUp As Integer = 0
        Public MaxrowForSelectedEntireRows As Integer = -1
        Public DragCursor As System.Windows.Forms.Cursor = System.Windows.Forms.Cursors.Hand
        '
        '*********************************************************************************************************************
        '
        Public SingleColumnWidthForDropDown As Boolean = False
        Public ShowValueInEditControl As Boolean = False
        Public DragSelectedRange As Boolean = False
        '
        '*********************************************************************************************************************
        '
        Public AllowEditingInLockedCells As Boolean = False
        Public AllowEditing As Boolean = True
        Public ConvertDateEntriesToOADate As Boolean = False
        Public MoveCursorDown As Boolean = False
        Public MoveCursorRight As Boolean = False
        '
        '*********************************************************************************************************************
        '
        Public AllowFormatPainting As Boolean = False ' cette variable seule permet de gérer obligatoirement les variables "TempRange" et "TempImage"
    End Class

    ''' <summary>
    ''' Shared by the view's custom events; handlers answer by setting handled, cancel or entry on
    ''' this object, which the raising code then reads.
    ''' </summary>
    Public Class myEventParams
        Public handled As Boolean = False
        Public range As IRange = Nothing
        Public deltarows As Integer = 0
        Public keyeventargs As System.Windows.Forms.KeyEventArgs = Nothing
        Public cancel As Boolean = False
        Public entry As String = ""
        ''' <summary>
        ''' Unlike entry, which starts as "", AutoListValue has no initializer and starts as
        ''' Nothing.
        ''' </summary>
        Public AutoListValue As String
    End Class

    Public Delegate Sub AfterMouseUpDelegate()

    '
    '************************************ Définition du comportement des autolists *************************
    '
    Public Structure AutoFillListInfo
        ''' <summary>
        ''' Called in DoWork with Field1, the FastOpenDbases list and FastAccessPosition to obtain
        ''' the databases to search.
        ''' </summary>
        Public Autofilldatabases As GetAutoFillDatabases
        ''' <summary>
        ''' Called by RunWorkerCompleted before the list box is built, and only when it is not
        ''' Nothing.
        ''' </summary>
        Public StartAutoFillTimer As StartAutoFillTimer_Delegate
        Public TableName As String
        Public Field1 As String
        Public Field2 As String
        ''' <summary>
        ''' Passed unchanged to every reference query as its limit.
        ''' </summary>
        Public Limit As Integer
    End Structure

    Public Delegate Function DragObject() As System.Windows.Forms.DataObject
    Public Delegate Function DragableObject(ByVal SelectedRange As IRange, ByVal Mousedown As Boolean) As Boolean

    ''' <summary>
    ''' Members written as another member share its value, so InCell, SelectedCell and InRange equal
    ''' Cell (5), and comparisons cannot tell them apart.
    ''' </summary>
    Public Enum DropPosition
        Above = 0
        Below = 1
        HorizontalMiddle = 2
        Left = 3
        Right = 4
        Cell = 5
        ' The names the estimate windows (part 037) use for the same places.
        InCell = Cell
        SelectedCell = Cell
        InRange = Cell
        BeforeRow = Above
        InBottom = Below
    End Enum

    ''' <summary>
    ''' PositionToDrop is ByRef, so the callback reports back where the drop should go.
    ''' </summary>
    Public Delegate Function DropableDestination(ByVal data As System.Windows.Forms.IDataObject, ByVal selection As IRange, ByRef PositionToDrop As DropPosition) As Boolean
    ''' <summary>
    ''' FastAccessPosition 999, 1000 and 1001 select the modes handled in
    ''' AutolistBackground1_DoWork; other values index into the returned array.
    ''' </summary>
    Public Delegate Function GetAutoFillDatabases(ByVal fieldName As String, ByRef FastOpenDbases As List(Of String), ByVal FastAccessPosition As Integer) As QDVDatabase()
    Public Delegate Function LinkableObject(ByVal selection As IRange) As Boolean

    ''' <summary>
    ''' Handlers that receive myEventParams reply through its fields on the same object.
    ''' </summary>
    Public Delegate Sub MyArrowHandlingEventHandler(ByVal sender As MyWorkbookView, ByVal e As myEventParams)
    Public Delegate Sub MyBeginEditWithTextBoxEventHandler(ByVal sender As MyWorkbookView, ByVal e As myEventParams)
    Public Delegate Sub MyCheckBoxCheckedEventHandler(ByVal sender As MyWorkbookView)
    Public Delegate Sub MyCheckBoxUnCheckedEventHandler(ByVal sender As MyWorkbookView)
    Public Delegate Sub MyDeleteEventHandler(ByVal sender As MyWorkbookView, ByVal e As myEventParams)
    Public Delegate Sub MyDoubleClickEventHandler(ByVal sender As MyWorkbookView, ByVal e As myEventParams)
    Public Delegate Sub MyDragDropCompletedEventHandler(ByVal sender As MyWorkbookView, ByVal e As System.Windows.Forms.DragDropEffects)
    Public Delegate Sub MyDragDropEventHandler(ByVal sender As MyWorkbookView, ByVal data As System.Windows.Forms.IDataObject, ByVal range As IRange, ByRef completed As Boolean)
    Public Delegate Sub MyEditEnabledChangedEventHandler(ByVal sender As MyWorkbookView)
    Public Delegate Sub MyEndEditEventHandler(ByVal sender As MyWorkbookView, ByVal e As myEventParams)
    Public Delegate Sub MyEntireRowSelectedEventHandler(ByVal sender As MyWorkbookView)
    Public Delegate Sub MyKeyPressEventHandler(ByVal sender As MyWorkbookView, ByVal e As System.Windows.Forms.KeyPressEventArgs)
    Public Delegate Sub MyMouseWheelEventHandler(ByVal sender As MyWorkbookView, ByVal e As myEventParams)
    Public Delegate Sub MySearchNextEventHandler(ByVal sender As MyWorkbookView, ByVal e As myEventParams)
    Public Delegate Sub MyShowLevelChangedEventHandler(ByVal sender As MyWorkbookView, ByVal level As Integer)
    Public Delegate Sub MyZoomChangedEventHandler(ByVal sender As MyWorkbookView)

    Public Structure StructuredListInfo
        Public OverheadSheet As IWorksheet
        ''' <summary>
        ''' Decides the text layout used by both SetTextInCell and GetMnemonicFromCell, so changing
        ''' it for a column changes how existing cell text is parsed.
        ''' </summary>
        Public ShowWhat As StructuredListBox.DataShapeInList
        Public AllowedChildValues As Dictionary(Of String, String)
        Public ParentColumn As Integer
        Public ParentColumnID As String
        Public ChildColumnID As String
    End Structure

End Class
