' Turns a value typed into, or pasted onto, a cell of the nomenclature grid into field updates for
' the estimate rows behind that grid line. EndEdit closes an in-place edit: it normalizes the
' text, evaluates formulas in the SpreadsheetGear view, and validates against the column
' definition found through VarInfoOnPosition and VarColsNomen. It then writes the result through
' clUndo inside one undo transaction, to one row or to each row the grid line references.
' HandleFormulaComment keeps a per-column formula record in the row's free text field in step with
' the edit. PasteCell handles a single clipboard value, applying delete defaults, FitInField and
' ValidationCheck before handing a field dictionary to PasteCell2.
#Region " Imports "

Imports SpreadsheetGear.WinForms
Imports SpreadsheetGear.Data
Imports SpreadsheetGear
Imports System.Collections.Generic


Imports PrintProperties
Imports MelneRia
Imports Ixdaza.CommonApi
Imports System
Imports System.Threading

#End Region 'imports

Namespace Quick_Devis.NET
Partial Public Class clNomen
    Implements IEditColumns

    ''' <summary>
    ''' Maps a screen column index to its VarInfo. The VarInfo's ColumnID is the key into
    ''' VarColsNomen, so both EndEdit and PasteCell resolve the edited column's definition through
    ''' this list.
    ''' </summary>
    Private VarInfoOnPosition As SortedList(Of Integer, MelneRia.VarInfo)


    ''' <summary>
    ''' Gantt task IDs that a typed TaskInGantt value must match; the mapped value becomes the Key
    ''' of the GanttImg built in EndEdit.
    ''' </summary>
    Private GanttTaskIDs As Dictionary(Of String, String)

#Region "cell editor"

    '************************************************************************
    'MAY'21

    Friend Function EndEdit(ByRef Text As String, Optional ComeFromWBSVariablesFormulaEditor As Boolean = False) As Boolean
        'to close the cell in the grid - (from cellvalidating)
        If Text.StartsWith("+") Then
            ' A leading "+" is turned into "=", so "+2*3" becomes "=2*3" and is handled as a
            ' formula below. Text is ByRef, so the caller also sees every later rewrite of it.
            Text = "=" & Text 'Btwn grossInputs always precede formulas with for end user to not use a + in the beginning of formula...
        End If
        stopWatch = System.Diagnostics.Stopwatch.StartNew()

        ' Row and column are captured before any change, so the same row is later written,
        ' refreshed and passed to UpdateSheet even though the active cell's value is rewritten in
        ' between.
        Dim RowIdx As Integer = wbView.ActiveCell.Row
        Dim ColIdx As Integer = wbView.ActiveCell.Column
        Dim NewStartPeriodValue As Integer = 0
        'MAY'21 - if it's the start period that has changed, the new value must be returned and incremented
        'as the returned value will in due time become the screen value and tables cannot be updated on the fly
        'due to IGrid limitiations
        '***********************************************

        Dim ColumnDefinerFromScreen = VarColsNomen(VarInfoOnPosition(ColIdx).ColumnID)
        'REM'20 - not sure what the code below should protect - as growthpercent is not a hardcolumn, it cannot be 
        'manually entered (it's always navigated to from Quantity). As a matter of fact the case below seems to 
        'invert the navigation in the screen and automatize the navigation from quantity to Quantity in Minutes
        '----------------------------------------------------------------------------------------------
        If ColumnDefinerFromScreen.ColumnId = "QuantityInMinutes" Then
            ' An edit in QuantityInMinutes is treated as an edit of the Quantity column, so
            ' Quantity's formats and rules apply from here on.
            ColumnDefinerFromScreen = VarColsNomen("Quantity")
        End If
        'To avoid further processing if wrong input is given by user
        If Text <> "" Then
            ' ValidationCheck also returns the start period through NewStartPeriodValue. A failed
            ' check aborts the edit for every column except StartPeriod, which jumps past the
            ' increment and continues with the text as typed.
            If Not ValidationCheck(ColIdx, Text, NewStartPeriodValue) Then
                If ColumnDefinerFromScreen.HardColumnName = "StartPeriod" Then GoTo SkipReturnFalse
                Return False
            End If
        End If
        ' Reached after a passing check or with empty text. For StartPeriod the text is replaced
        ' by the returned value plus one: a returned 4 gives "5". With empty text ValidationCheck
        ' is not called, NewStartPeriodValue stays 0, and the text becomes "1".
        If ColumnDefinerFromScreen.HardColumnName = "StartPeriod" Then Text = (NewStartPeriodValue + 1).ToString
SkipReturnFalse:

        Dim taskinfo As String = ""
        Dim curLineNumber As Integer = 0
        Dim returnstring As String = ""

        ' Re-entrancy guard. While another edit is Busy, the call does nothing and still reports
        ' success.
        If State = ClassState.Idle Then

            ' BeginUpdate, UnprotectBOQ and the Busy state are all undone in the Finally block,
            ' which runs on every early Return False inside the Try as well.
            wbView.BeginUpdate()

            'MAY'21 - protect is deprotected locally and then get reprotected in
            'the finally segment
            '**********************************************************************

            Me.frmEstimate.UnprotectBOQ()
            State = ClassState.Busy

            ' Every Return False in this Try happens before clUndo.BeginTransaction, so none of
            ' them leaves an undo transaction open. They do skip UpdateSheet and AdaptRibbon after
            ' the block.
            Try
                '---------------------------
                Dim ColumnName As String = If(VarColsNomen("Quantity").ReplacementColumnId IsNot Nothing AndAlso
                        VarColsNomen("Quantity").ReplacementColumnId <> "",
                        VarColsNomen("Quantity").ReplacementColumnId, "Quantity")
                ' Quantity may be replaced by another column id; when ReplacementColumnId is empty
                ' or Nothing, ColumnName is plain "Quantity". It is the column that refuses
                ' formulas when formula-on-quantity handling is on.
                Dim Value As Object = Text
                Dim Formula = ""
                Dim ColumnId = ColumnDefinerFromScreen.ColumnId '.HardColumnName

                'MAY'21 - switched locations from estimate to bskview pointer
                '------------------------------------------------------------
                'This code here is referring to Cells (values) and not to the 
                'screen's formula and this is very important... and also the values
                'stored in Cells are also important as the information is already coming
                'from a normalized screen - the key benefit of this - is that if a 
                'formula is encoded (just a well as a value), the data contained in cells
                'if of textual value, automatically makes sure that the cells' values are tied
                'to the text as they have to match. 


                'MAY'21 - adaptation for Formula in Quantity
                '***************************************************
                Dim Handle As Boolean = False

                If estimate.mustHandleFormulaOnQuantity Then Handle = True

                ' The cell value is saved before any formula is written into the cell, so a
                ' rejected formula can restore it and hand it back through Text.
                Dim PrevValuebeforeFormulaWasApplied = wbView.ActiveCell.Value


                ' A formula is evaluated here only when the column's NumberFormat is not text
                ' ("@"), or when it is FORMULA_FOR_QUANTITY under formula handling. A formula
                ' typed into ColumnName under formula handling is excluded and falls to the
                ' refusal branch below.
                If (Text.StartsWith("=")) _
                    = True And (ColumnDefinerFromScreen.NumberFormat <> "@" Or (Handle = True AndAlso ColumnId = "FORMULA_FOR_QUANTITY")) _
                    AndAlso (Handle = False OrElse ColumnId <> ColumnName) Then

                    ' Formula keeps the text returned by ReferencesToValues for the typed formula
                    ' and the active sheet. This is the text later stored per column by
                    ' HandleFormulaComment, not the computed result.
                    Formula = MelneRia.Utility.ReferencesToValues(Text, wbView.ActiveSheet, True, True)
                    Try
                        Dim formulaResult As String

                        ' For FORMULA_FOR_QUANTITY the formula is stored, not evaluated. It is
                        ' trimmed and stripped of its "=", then AdaptComaAndSeparatorInFormula is
                        ' given the local decimal and list separators along with "." and ",", and
                        ' the result becomes the cell value, Value and Text.
                        If Handle = True AndAlso ColumnId = "FORMULA_FOR_QUANTITY" Then
                            Formula = Formula.Trim()
                            If Formula.StartsWith("=") Then
                                Formula = Formula.Substring(1)
                            End If

                            formulaResult = QDAPI.CommonFunctions.AdaptComaAndSeparatorInFormula(Formula, QDAPI.Common.DecimalSeparator, QDAPI.Common.ListSeparator, ".", ",")

                            wbView.ActiveCell.Value = formulaResult
                            Value = formulaResult

                            '*************************
                            '20210826
                            '*************************

                            Text = formulaResult
                        Else
                            ' Any other column lets the spreadsheet evaluate the formula. Only a
                            ' numeric result is accepted: "=2*3" leaves 6 in the cell and Text
                            ' "6", while a text or error result restores the previous value and
                            ' cancels the edit.
                            wbView.ActiveCell.Formula = Text
                            If wbView.ActiveCell.ValueType <> SpreadsheetGear.ValueType.Number Then
                                MsgBox(My.Resources.Resources.InvalidFormula, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                                wbView.ActiveCell.Value = PrevValuebeforeFormulaWasApplied
                                Text = Convert.ToString(PrevValuebeforeFormulaWasApplied)
                                Return False
                            End If
                            Value = wbView.ActiveCell.Value
                            Text = Value.ToString
                        End If
                    Catch ex As Exception
                        ' An exception while resolving or evaluating the formula is handled like
                        ' an invalid formula: previous value restored, edit cancelled.
                        MsgBox(My.Resources.Resources.InvalidFormula, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        wbView.ActiveCell.Value = PrevValuebeforeFormulaWasApplied
                        Text = Convert.ToString(PrevValuebeforeFormulaWasApplied)
                        Return False
                    End Try

                ElseIf Handle = True AndAlso
                    Text.StartsWith("=") = True AndAlso
                    ColumnId = ColumnName Then
                    '20210810
                    '*****************************************************

                    MsgBox(String.Format(My.Resources.Resources.CannotInsertFormulasWhenFormulaForQuantityColumn, vbCrLf),
                           MsgBoxStyle.Exclamation, "")

                    ' Under formula handling the quantity column itself cannot take a formula; the
                    ' old value is put back and the edit is refused.
                    wbView.ActiveCell.Value = PrevValuebeforeFormulaWasApplied
                    Text = Convert.ToString(PrevValuebeforeFormulaWasApplied)

                    Return False

                ElseIf Handle = True AndAlso
                    ColumnId = "FORMULA_FOR_QUANTITY" AndAlso ComeFromWBSVariablesFormulaEditor = False Then
                    'In case of manually typed formula in Formula for Quantity without going through editor.
                    '20210825
                    '************************************************

                    Dim correctFormula As String = QDAPI.CommonFunctions.AdaptComaAndSeparatorInFormula(Text, QDAPI.Common.DecimalSeparator, QDAPI.Common.ListSeparator, ".", ",")
                    ' A formula typed straight into FORMULA_FOR_QUANTITY without a leading "="
                    ' still gets its separators adapted. Text coming from the WBS variables
                    ' formula editor is taken as is.
                    Value = correctFormula
                    Text = correctFormula

                End If

                ' The column-level value check runs on the final Value, whether it was typed,
                ' evaluated or adapted above.
                If Not WbkViewUtility.CheckColumnValue(ColumnDefinerFromScreen, Value, False) Then
                    Return False
                End If

                ' fields maps column ids to new values and is what WriteRowInfo receives. Date
                ' columns get a DateTime from CDate, numeric columns must pass IsNumeric, and
                ' other formats pass Value through unchanged.
                Dim fields As New Dictionary(Of String, Object)

                If ColumnDefinerFromScreen.FieldFormat = FieldFormat.Date Then
                    Try
                        fields.Add(ColumnDefinerFromScreen.ColumnId, CDate(Value))
                    Catch ex As Exception
                        MsgBox(My.Resources.Resources.EnteredValueIsNotValidDate, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Return False
                    End Try
                Else
                    If ColumnDefinerFromScreen.FieldFormat = FieldFormat.Integer Or ColumnDefinerFromScreen.FieldFormat = FieldFormat.Decimal Then
                        If Not IsNumeric(Value) Then
                            MsgBox(String.Format(My.Resources.Resources.Minutes_Msg_MustBeNumeric, ColumnDefinerFromScreen.ShownName), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                            Return False
                        End If
                        fields.Add(ColumnDefinerFromScreen.ColumnId, Value)
                    Else
                        fields.Add(ColumnDefinerFromScreen.ColumnId, Value)
                    End If
                End If
                ' When the column has a forced-field companion, that field is set to 1 alongside
                ' the edited value. PasteCell sets it to 0 when an empty numeric value is pasted.
                Dim ForcedField = estimate.GetTakeForcedField(ColumnDefinerFromScreen)
                If ForcedField <> "" Then
                    fields.Add(ForcedField, 1)
                End If

                ' For TaskInGantt the string in fields is replaced by a GanttImage. Empty text
                ' leaves GImage as Nothing, which clears the cell.
                If ColumnDefinerFromScreen.ColumnId = "TaskInGantt" Then

                    Dim GImage As QDAPI.GanttImage = Nothing
                    Dim ganttTaskId = Value.ToString
                    If ganttTaskId <> "" Then
                        ' The "multiple" label delegates to HandleGanttCell; a Nothing result
                        ' cancels the edit.
                        If ganttTaskId = My.Resources.Resources.Gantt_Multiple Then
                            GImage = HandleGanttCell()
                            If GImage Is Nothing Then Return False
                        Else
                            GImage = New QDAPI.GanttImage
                            Dim newImg As New QDAPI.GanttImage.GanttImg
                            'controle de l'existence de la tâche
                            If GanttTaskIDs.ContainsKey(Value.ToString) Then
                                'si la tâche existe, mise à jour des données du membre ganttimg
                                newImg.TaskID = Value.ToString
                                ' A single known task becomes one GanttImg carrying the task ID,
                                ' its mapped key and Percent 100. An unknown task ID cancels the
                                ' edit with a message.
                                newImg.Key = GanttTaskIDs(Value.ToString)
                                newImg.[Percent] = 100
                                GImage.Tasks.Add(newImg)
                            Else
                                'si la tâche n'existe pas, le message suivant s'affiche
                                MsgBox(My.Resources.Resources.Gantt_TaskMustMatch, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                                Return False
                            End If
                        End If
                    End If

                    ' Item assignment overwrites the value added for this column above, so no
                    ' duplicate-key error arises.
                    fields.Item(ColumnDefinerFromScreen.ColumnId) = GImage
                End If

                ' Gross inputs mode is reset on write unless the batch import flag is set.
                Dim resetgrossinputsmode As Boolean = Not estimate.CalculationFlags.GetFlag(QDAPI.clCalculationFlags.FL.batchimportmode)
                Call HandleRefreshButton(fields, RowIdx, RowIdx)

                ' The undo entry is labelled with the new value. Everything written from here to
                ' CommitTransaction forms one undo step and is rolled back together if an
                ' exception occurs.
                Me.clUndo.BeginTransaction(String.Format(My.Resources.Resources.Undo_Entry, Value.ToString), GetPositionInfo(), False)

                ' Cells in columns 1000, 1001, 1002, 1005 and 1006 of the row decide how the edit
                ' reaches the estimate. When column 1005 holds 2 and the column is not
                ' hosting-oriented, the fixed taskinfo string is used.
                If Cells(RowIdx, 1005).Number = 2 AndAlso Not ColumnDefinerFromScreen.IsHostingOriented Then 'case texts
                    taskinfo = "YYYYYYYYYYYYYYYYYYYYYYYY"
                    ' A value of 1 in column 1000 means a single reference. Only then is the
                    ' formula record updated through HandleFormulaComment, with the line number
                    ' taken from column 1006.
                    If Cells(RowIdx, 1000).Number = 1 Then
                        curLineNumber = Cells(RowIdx, 1006).Number
                        HandleFormulaComment(taskinfo, curLineNumber, Formula, ColumnDefinerFromScreen.ColumnId, fields)
                        returnstring = Me.clUndo.WriteRowInfo(fields, taskinfo, curLineNumber, resetgrossinputsmode, False, NeedsRefresh, True)
                    Else
                        ' With several references, each distinct BaseLineNumber is written once;
                        ' LineNumberList skips repeats. RemoveFormula is then applied to the whole
                        ' reference list for this column instead of recording a formula.
                        Dim lst = taskreferences(RowIdx).Values.ToArray
                        Dim LineNumberList As New List(Of Integer)
                        For Each l In lst
                            If Not LineNumberList.Contains(l.BaseLineNumber) Then
                                returnstring = Me.clUndo.WriteRowInfo(fields, taskinfo, l.BaseLineNumber, resetgrossinputsmode, False, NeedsRefresh, True)
                                LineNumberList.Add(l.BaseLineNumber)
                            End If
                        Next

                        Call QDAPI.Comments.RemoveFormula(lst, estimate, ColumnDefinerFromScreen.ColumnId)
                    End If
                Else
                    If Cells(RowIdx, 1000).Number = 1 Then  'single reference
                        ' Single reference: task index comes from the text of column 1001 and line
                        ' number from column 1002. HandleFormulaComment must run before
                        ' WriteRowInfo so the updated comment travels in the same fields
                        ' dictionary.
                        taskinfo = Cells(RowIdx, 1001).Text
                        curLineNumber = Cells(RowIdx, 1002).Number
                        HandleFormulaComment(taskinfo, curLineNumber, Formula, ColumnDefinerFromScreen.ColumnId, fields)
                        returnstring = Me.clUndo.WriteRowInfo(fields, taskinfo, curLineNumber, resetgrossinputsmode, False, NeedsRefresh, True)
                    Else
                        Dim lst = taskreferences(RowIdx).Values.ToArray
                        ' Each reference is written separately by its own task index and line
                        ' number when the cell shows "~", when the column is not a differentiator
                        ' for articles, or when it is hosting-oriented. Otherwise one
                        ' WriteRowInfoMultiple call handles the whole list.
                        If wbView.ActiveCell.Text = "~" Or Not ColumnDefinerFromScreen.DifferentiatorForArticles Or ColumnDefinerFromScreen.IsHostingOriented Then
                            For Each l In lst
                                returnstring = Me.clUndo.WriteRowInfo(fields, l.Taskindex, l.Linenumber, resetgrossinputsmode, False, NeedsRefresh, True)
                            Next
                        Else
                            returnstring = Me.clUndo.WriteRowInfoMultiple(fields, lst, resetgrossinputsmode, NeedsRefresh, True)
                        End If

                        Call QDAPI.Comments.RemoveFormula(lst, estimate, ColumnDefinerFromScreen.ColumnId)
                    End If
                End If
                Me.clUndo.CommitTransaction(Nothing)

                ' A non-empty string returned by the writes is shown through the minutes form as a
                ' missed-items message.
                If returnstring <> "" Then
                    Me.frmEstimate.clMinutes.ShowMissedMessage(returnstring)
                End If

            Catch ex As Exception
                ' Any unexpected failure undoes the partial writes and is reported. The method
                ' still continues past the Try and returns True.
                Me.clUndo.RollBackTransaction()
                MyError(ex, True)

            Finally

                State = ClassState.Idle
                Me.frmEstimate.ProtectBOQ()
                wbView.EndUpdate()

            End Try

            ' The edited row is refreshed from the estimate after protection and screen updating
            ' are restored.
            Call UpdateSheet(RowIdx)

            ' RePaintNeeded is cleared before RepaintView is called, so the warning and full
            ' repaint happen once per request.
            If RePaintNeeded Then
                MsgBox(My.Resources.Resources.Nomen_Msg_NomenclaturesWillBeRepainted, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                RePaintNeeded = False
                RepaintView(False, True, False)
            End If
            AdaptRibbon()
            Return True
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Keeps the row's serialized comments in step with a cell edit. A non-empty Formula is added
    ''' for the column; an empty one removes any formula stored for it. The serialized result is
    ''' added to fields only when the comments changed, so fields must not already hold
    ''' "NewFreeTextField".
    ''' </summary>
    Private Sub HandleFormulaComment(Taskindex As String, Linenumber As Integer, Formula As String, Columnid As String, fields As Dictionary(Of String, Object))
        'MAY'21
        '========================
        Dim cfields As New Dictionary(Of String, Object)
        ' GetRowInfo fills this entry with the row's current free text field.
        cfields.Add("NewFreeTextField", Nothing)
        Dim ndata As New QDAPI.Comments
        If Formula <> "" Then
            estimate.GetRowInfo(Taskindex,
                                Linenumber,
                                QDAPI.Estimate.GetRowInfoMode.GetFreeTextField,
                                cfields,
                                False,
                                0, True, True, Nothing, True)
            ' When the row has no stored comments, ndata stays a new Comments object and only the
            ' new formula is added to it.
            If cfields("NewFreeTextField") <> "" Then ndata = QDAPI.Comments.DeSerialize(cfields("NewFreeTextField"))
            ndata.AddFormula(Columnid, Formula)

        Else
            'REM'21 - checks for formulas to idendify what needs to be removed
            '------------------------------------------------------------------
            estimate.GetRowInfo(Taskindex,
                                Linenumber,
                                QDAPI.Estimate.GetRowInfoMode.GetFreeTextField,
                                cfields,
                                False,
                                0, True, True, Nothing, True)
            ' With no formula and no stored comments there is nothing to remove, and IsChanged
            ' stays false, so fields is left untouched.
            If cfields("NewFreeTextField") <> "" Then
                ndata = QDAPI.Comments.DeSerialize(cfields("NewFreeTextField"))
                ndata.RemoveFormula(Columnid)
            End If

        End If
        If ndata.IsChanged Then fields.Add("NewFreeTextField", ndata.Serialize)

    End Sub

    'For a single cell (first of a range or alone) 
    Friend Sub PasteCell(dataobject As System.Windows.Forms.IDataObject, transaction As String, Optional delete As Boolean = False)
        Dim value As String
        Dim returnstring As String = ""

        Try 'before checking:

            ' Set only when exactly one column is selected and that column maps to a Date column;
            ' with several columns it stays False.
            Dim numberFormat As Boolean = False
            If wbView.RangeSelection.ColumnCount = 1 Then 'to avoid histograms
                Dim colIdx = wbView.RangeSelection.Column
                numberFormat = VarInfoOnPosition.ContainsKey(colIdx) AndAlso VarColsNomen(VarInfoOnPosition(colIdx).ColumnID).FieldFormat = FieldFormat.Date
            End If

            Dim result As LorsaTro.Common.ClipBoardData = MyWbkViewUtility.EvaluateClipBoardText(dataobject, 0, 0, True, numberFormat)  'checks alls
            ' When the caller gave no data object, the clipboard's one is fetched so the Gantt
            ' check at the end can look for a GanttImage format.
            If dataobject Is Nothing Then dataobject = Clipboard.GetDataObject
            ' Only a single value can be pasted here; a clipboard with any other shape, 2 by 1 for
            ' example, is refused.
            If (result.NbRows <> 1) Or (result.NbCols <> 1) Then
                MsgBox(My.Resources.Resources.General_Msg_NoValidInfoInClipboard, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Exit Sub
            End If
            value = result.Values(0, 0)
            Dim rangeKind = RangeType(Nothing)

            ' Any other kind of range ends the paste without a message.
            If rangeKind = TypeOfRange.CellInNomenclatures Or rangeKind = TypeOfRange.CellsForCopyDown Then

                ' A mixed locked state (LockedDefined false) is refused just like a fully locked
                ' selection.
                If Not wbView.RangeSelection.LockedDefined OrElse wbView.RangeSelection.Locked = True Then ' all range is locked
                    MsgBox(My.Resources.Resources.Minutes_Msg_CannotDeleteOrPasteLockedCells, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                    Exit Sub
                Else

                    Dim ColumnDefinerFromScreen = VarColsNomen(VarInfoOnPosition(wbView.RangeSelection.Column).ColumnID)
                    If ColumnDefinerFromScreen.ColumnId = "QuantityInMinutes" Then
                        ColumnDefinerFromScreen = VarColsNomen("Quantity")
                    End If

                    ' A column whose AllowEntry is 0 refuses pastes and deletes.
                    If ColumnDefinerFromScreen.AllowEntry = 0 Then
                        MsgBox(My.Resources.Resources.Minutes_Msg_CannotDeleteOrPasteLockedCells, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Exit Sub
                    End If

                    Dim fields As New Dictionary(Of String, Object)
                    Dim fromdefaultvalue = False
                    Select Case ColumnDefinerFromScreen.FieldFormat
                        Case FieldFormat.Decimal, FieldFormat.Integer
                            ' An empty numeric value becomes "0". On delete it becomes the column
                            ' default instead, when ShowDefaultValue is 0 or the EmptyColumn bit
                            ' is set in AllowEntryDef. In both cases the forced field is reset to
                            ' 0.
                            If value = "" Then

                                If delete Then
                                    If ColumnDefinerFromScreen.ShowDefaultValue = 0 OrElse (ColumnDefinerFromScreen.AllowEntryDef And EntryCondition.EmptyColumn) <> 0 Then
                                        value = ColumnDefinerFromScreen.DefaultValue
                                    Else
                                        value = "0"
                                    End If
                                Else
                                    value = "0"
                                End If

                                Dim ForcedField = estimate.GetTakeForcedField(ColumnDefinerFromScreen)
                                If ForcedField <> "" Then
                                    fields.Add(ForcedField, 0)
                                End If

                            Else
                                ' A non-empty numeric value must be numeric and sets the forced
                                ' field to 1, as EndEdit does.
                                If Not IsNumeric(value) Then
                                    MsgBox(String.Format(My.Resources.Resources.Minutes_Msg_MustBeNumeric, ColumnDefinerFromScreen.ShownName), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                                    Exit Sub
                                End If

                                Dim ForcedField = estimate.GetTakeForcedField(ColumnDefinerFromScreen)
                                If ForcedField <> "" Then
                                    fields.Add(ForcedField, 1)
                                End If


                            End If

                        Case FieldFormat.Text
                            ' An empty text value stays empty for the three kind columns. For
                            ' other text columns a delete may substitute DefaultValueTextField
                            ' under the same condition as numbers. fromdefaultvalue is set for
                            ' every empty text value so ValidationCheck is skipped later.
                            If value = "" Then
                                Select Case ColumnDefinerFromScreen.HardColumnName
                                    Case "MaterialKindID", "TimeKindID", "PlannerKindID"
                                        'does not change
                                    Case Else
                                        If delete Then
                                            If ColumnDefinerFromScreen.ShowDefaultValue = 0 OrElse (ColumnDefinerFromScreen.AllowEntryDef And EntryCondition.EmptyColumn) <> 0 Then
                                                value = ColumnDefinerFromScreen.DefaultValueTextField
                                            End If
                                        End If
                                End Select
                                fromdefaultvalue = True 'stop check
                            End If
                    End Select


                    Dim MessageInfo As New QDAPI.Common.MessageInfo

                    If value <> "" Then

                        ' FitInField adapts the value to its field, using HardColumnName except
                        ' for QUANTITY_FACTOR, which is looked up by ColumnId. Problems come back
                        ' through returnstring and MessageInfo.MessageIdx.
                        value = QDAPI.Common.FitInField(value, If(ColumnDefinerFromScreen.ColumnId = "QUANTITY_FACTOR", ColumnDefinerFromScreen.ColumnId, ColumnDefinerFromScreen.HardColumnName), returnstring, MessageInfo)

                        If returnstring <> "" Then
                            Select Case MessageInfo.MessageIdx
                                Case QDAPI.Common.MessageIndex.InvalidEntry
                                    MsgBox(returnstring, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                                    Exit Sub
                                Case QDAPI.Common.MessageIndex.MustBeNumeric
                                    'dealt with above has to be
                                    MsgBox(String.Format(My.Resources.Resources.Minutes_Msg_MustBeNumeric, ColumnDefinerFromScreen.ShownName), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                                    Exit Sub
                                ' Truncation only warns; the truncated value is still pasted,
                                ' while every other message cancels the paste.
                                Case QDAPI.Common.MessageIndex.IsTruncated
                                    MsgBox(String.Format(My.Resources.Resources.Minutes_IsTruncated, ColumnDefinerFromScreen.ShownName, MessageInfo.param1), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                                Case QDAPI.Common.MessageIndex.MustFixedLenght
                                    MsgBox(String.Format(My.Resources.Resources.Minutes_Msg_MustBeFixedLength, ColumnDefinerFromScreen.ShownName, CInt(MessageInfo.param1)), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                                    Exit Sub
                                Case QDAPI.Common.MessageIndex.MustRange
                                    MsgBox(String.Format(My.Resources.Resources.Minutes_Msg_MustBeInRange, ColumnDefinerFromScreen.ShownName, MessageInfo.param1, MessageInfo.param2), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                                    Exit Sub
                                Case QDAPI.Common.MessageIndex.InvalidFileName
                                    MsgBox(My.Resources.Resources.InvalidFileName, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                                    Exit Sub
                                Case Else
                                    MsgBox(returnstring, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                                    Exit Sub
                            End Select
                        End If
                    End If

                    ' StartPeriod skips ValidationCheck here, and the start period it would return
                    ' is dropped. Unlike EndEdit, the pasted StartPeriod value is passed on
                    ' without being incremented.
                    If value <> "" AndAlso ColumnDefinerFromScreen.HardColumnName <> "StartPeriod" AndAlso Not fromdefaultvalue Then
                        Dim dummy As Integer = 0
                        If Not ValidationCheck(wbView.RangeSelection.Column, value, dummy) Then
                            Exit Sub
                        End If
                    End If


                    'from TO doc
                    If ColumnDefinerFromScreen.ColumnId = "TaskInGantt" Then 'to make sure that invalid mix

                        ' An empty paste clears the Gantt cell. Otherwise only a GanttImage
                        ' carried in the data object is accepted; plain text ends the paste
                        ' silently.
                        If value = "" Then
                            fields.Add(ColumnDefinerFromScreen.ColumnId, Nothing)
                        Else
                            If (dataobject IsNot Nothing AndAlso dataobject.GetDataPresent("GanttImage")) Then
                                Dim img As QDAPI.GanttImage = DirectCast(dataobject.GetData("GanttImage"), clClipBoardGanttImage).Value
                                fields.Add(ColumnDefinerFromScreen.ColumnId, img)
                            Else
                                Exit Sub 'cannot paste nothing or any text in gantt cell
                            End If
                        End If

                    Else

                        ' An empty date is stored as the string form of 1 January 1900, so the
                        ' column always holds something that reads as a date.
                        If ColumnDefinerFromScreen.FieldFormat = FieldFormat.Date And value = "" Then '21OCT20 - default date so the date is always read as a date
                            value = New Date(1900, 01, 01).ToString
                            fields.Add(ColumnDefinerFromScreen.ColumnId, value)
                        Else
                            fields.Add(ColumnDefinerFromScreen.ColumnId, value)
                        End If
                    End If

                    ' PasteCell2 writes the fields for the selected cell, named by transaction,
                    ' and is told whether the column is a differentiator and hosting-oriented, the
                    ' same two flags EndEdit uses to pick a write path.
                    PasteCell2(fields, transaction, ColumnDefinerFromScreen.ColumnId, ColumnDefinerFromScreen.DifferentiatorForArticles,
                               ColumnDefinerFromScreen.IsHostingOriented)
                End If
            End If

        Catch ex As Exception
            ' A failure anywhere in the paste triggers an undo rollback and an error report.
            Me.clUndo.RollBackTransaction()
            MyError(ex, True)

        End Try

    End Sub

#End Region 'cell editor

End Class

End Namespace
