' Commits a value typed into the active cell of the minutes sheet to the estimate, and returns
' False when the edit is refused. The value is first normalised and validated. The row is then
' resolved to a task ID, a line number and a line ID. Task cells are handed to
' clBoq.SimulateEditing. Line cells are turned into a NewValues dictionary of column IDs to
' values, which AdaptRow applies inside one of three undo transactions: a set-depth change, a
' take-forced change on a grouped row, or an ordinary edit that may also insert an article from a
' fast-open database. The shared State flag blocks re-entry while a commit runs, and the Finally
' block always puts the flag, sheet protection and view updating back. A repaint and
' ComputeAllIfNeeded follow whenever more than the edited row may have changed.
Imports System.Data.SQLite
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports System.Threading.Tasks
Imports System.IO
Imports Ixdaza.CommonApi
Imports LorsaTro.ManagementBridge


Namespace Quick_Devis.NET
Partial Public Class clMinutes : Implements MelneRia.IEditColumns

    ''' <summary>
    ''' Text is passed ByRef so the caller sees the normalised, converted or restored value.
    ''' MultipleRowsAdapted reports whether a full repaint was triggered. autoListValue is the entry
    ''' picked from an auto-complete list, if any, and is used only by the database-reference logic.
    ''' Returns True when the edit was applied, or when the class was not idle.
    ''' </summary>
    Friend Function EndEdit(ByRef Text As String, Optional ByRef MultipleRowsAdapted As Boolean = False, Optional ByVal autoListValue As String = Nothing, _
                            Optional ByVal localVars As Dictionary(Of String, QDAPI.Estimate.WBSVarInfo) = Nothing, Optional ByVal ComeFromWBSVariablesFormulaEditor As Boolean = False) As Boolean

        ' A leading "+" is turned into a formula, so "+2*3" becomes "=+2*3" and goes through the
        ' formula handling below.
        If Text.StartsWith("+") Then
            Text = "=" & Text
        End If
        Dim Result As Boolean

        Dim Row As Integer = wbView.ActiveCell.Row
        Dim Col As Integer = wbView.ActiveCell.Column

        ' The column definer is found through the sheet column's position info, so it reflects the
        ' estimate column behind the active cell rather than the sheet column index.
        Dim ColumnDefiner As QDAPI.ColumnDefiner = VarColsMinutes.Item(VarInfoOnPosition.Item(Col).ColumnID)

        Dim DataEnteredCorrectly As Integer

        ' A failed validation aborts the edit for every column except StartPeriod, which keeps the
        ' Text it was given. Empty text skips validation entirely.
        If Text <> "" AndAlso ValidationCheck(Col, Text, DataEnteredCorrectly) = False Then
            If ColumnDefiner.HardColumnName = "StartPeriod" Then
            Else
                Return False
            End If
        Else
            ' On success (or empty text), StartPeriod stores the validated index plus one, so an
            ' index of 3 becomes "4". Empty text leaves DataEnteredCorrectly at 0 and yields "1".
            If ColumnDefiner.HardColumnName = "StartPeriod" Then
                Text = CStr(DataEnteredCorrectly + 1)
            End If
        End If

        Dim TaskID As String = ""
        Dim LineNum As String = ""
        Dim LineID As Integer = 0
        Dim TextResult As String = ""
        Dim WbOrTradeInserted As Boolean = False

        ' Only an idle instance processes the edit; a busy one returns True without touching
        ' anything.
        If State = ClassState.Idle Then
            wbView.BeginUpdate()

            Me.frmEstimate.UnprotectBOQ()

            ' Busy is set before the Try, so every Return inside it still passes through the
            ' Finally block that resets State, re-protects the BOQ and ends the view update.
            State = ClassState.Busy

            Try
                ' Fills TaskID, LineNum and LineID for the row, and may already set
                ' WbOrTradeInserted.
                Dim DoContinue As Boolean = GetTaskAndLineToEditFromRow(Row, ColumnDefiner.ColumnId, TaskID, LineNum, LineID, WbOrTradeInserted)

                If DoContinue = False Then
                    Return False
                End If

                ' LineNum must be exactly 24 characters long; any other length, including an empty
                ' one left by the lookup, beeps and aborts.
                If Len(LineNum) <> 24 Then
                    Beep()

                    Return False

                End If

                ' A LineID of 0, or of -2 and below, addresses the task row itself; -1 and
                ' positive IDs take the line branch.
                If LineID = 0 Or LineID <= -2 Then
                    ' Cell related to task

                    If Col = ColQuantity Then
                        ' In the quantity column of a task row, the edit is redirected to the
                        ' "Quantity" definer regardless of what the position info gave.
                        ColumnDefiner = VarColsMinutes.Item("Quantity")
                    End If

                    If LineID <= -2 Then
                        ' Negative IDs encode a line: -2 becomes 1 and -3 becomes 2.
                        LineID = -LineID - 1
                    End If

                    Dim PosInfo As PositionInfoMinutes = GetPositionInfo()

                    ' SimulateEditing decides whether the task-level edit is accepted; only then
                    ' is the typed text written back into the cell.
                    If Me.frmEstimate.clBoq.SimulateEditing(TaskID, LineID, ColumnDefiner.ColumnId, Text, PosInfo) = True Then
                        If ColumnDefiner.ColumnId = "Description" And Not Text.StartsWith("'") Then
                            ' Otherwise cell is set to numeric format and (for instance) reference is not taken into account
                            wbView.ActiveCell.Value = "'" & Text
                        Else
                            wbView.ActiveCell.Value = Text
                        End If

                        ' State is reset before ComputeAllIfNeeded runs; the Finally block resets
                        ' it once more on the way out.
                        State = ClassState.Idle
                        Me.frmEstimate.ComputeAllIfNeeded()

                        ' 01/12/06
                        RepaintView(False)

                        Return True

                    Else
                        Return False
                    End If

                Else
                    ' Cell related to line

                    Dim kind As String = ColumnDefiner.ColumnId
                    Dim ValueToFillIn As Object = Text
                    Dim SpecialFormula As String = ""

                    ' Kept so that any rejected formula or Gantt entry can restore the cell to
                    ' what it showed before the edit.
                    Dim PreviousValue As Object = wbView.ActiveCell.Value

                    ' Formulas are handled when the column is not text-formatted ("@"), or when it
                    ' is the formula-for-quantity column, which may be text but still takes
                    ' formulas.
                    If Text.StartsWith("=") And (ColumnDefiner.NumberFormat <> "@" Or (estimate.mustHandleFormulaOnQuantity AndAlso kind = "FORMULA_FOR_QUANTITY")) Then

                        ' Formulas not allowed in text cells
                        If estimate.mustHandleFormulaOnQuantity = False OrElse kind <> QuantityRep Then

                            ' SpecialFormula holds the formula with its cell references replaced
                            ' by values. A non-empty SpecialFormula later decides that a formula
                            ' is stored in the line's comments.
                            SpecialFormula = MelneRia.Utility.ReferencesToValues(Text, wbView.ActiveSheet, True, True)

                            Try

                                ' For the formula-for-quantity column the formula is stored as
                                ' text: trimmed, stripped of its "=", and rewritten from the local
                                ' decimal and list separators to "." and ",". For example "=2,5;3"
                                ' becomes "2.5,3" when the locale uses "," and ";".
                                If estimate.mustHandleFormulaOnQuantity AndAlso kind = "FORMULA_FOR_QUANTITY" Then

                                    SpecialFormula = SpecialFormula.Trim
                                    If SpecialFormula.StartsWith("=") Then SpecialFormula = SpecialFormula.Substring(1)

                                    Dim amendedFormulaOnQuantity As String = QDAPI.CommonFunctions.AdaptComaAndSeparatorInFormula(SpecialFormula, QDAPI.Common.DecimalSeparator, QDAPI.Common.ListSeparator, ".", ",")
                                    wbView.ActiveCell.Value = amendedFormulaOnQuantity
                                    ValueToFillIn = amendedFormulaOnQuantity
                                    Text = amendedFormulaOnQuantity
                                Else
                                    ' Any other formula is evaluated by the worksheet itself, and
                                    ' only its result is stored as the value.
                                    wbView.ActiveCell.Formula = Text
                                    ' A non-numeric result, such as an error or text, is refused
                                    ' and the cell and Text are restored to their previous
                                    ' content.
                                    If wbView.ActiveCell.ValueType <> SpreadsheetGear.ValueType.Number Then
                                        MsgBox(My.Resources.Resources.InvalidFormula, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                                        wbView.ActiveCell.Value = PreviousValue
                                        Text = Convert.ToString(PreviousValue)
                                        Return False
                                    Else
                                        ValueToFillIn = wbView.ActiveCell.Value
                                        Text = ValueToFillIn.ToString
                                    End If
                                End If

                            Catch ex As Exception
                                ' An exception from conversion or evaluation is handled the same
                                ' way as a non-numeric result: the previous value is restored and
                                ' the edit is refused.
                                MsgBox(My.Resources.Resources.InvalidFormula, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                                wbView.ActiveCell.Value = PreviousValue
                                Text = Convert.ToString(PreviousValue)
                                Return False

                            End Try

                        End If
                    End If

                    ' When quantities are driven by the formula column, formulas typed directly
                    ' into the quantity column are refused.
                    If estimate.mustHandleFormulaOnQuantity AndAlso Text.StartsWith("=") AndAlso kind = QuantityRep Then
                        MsgBox(String.Format(My.Resources.Resources.CannotInsertFormulasWhenFormulaForQuantityColumn, vbCrLf), MsgBoxStyle.Exclamation, "", Nothing)
                        wbView.ActiveCell.Value = PreviousValue
                        Text = Convert.ToString(PreviousValue)
                        Return False
                    End If

                    ' Text coming from the WBS variables formula editor, or a formula already
                    ' converted above, is passed on without separator conversion.
                    If estimate.mustHandleFormulaOnQuantity AndAlso kind = "FORMULA_FOR_QUANTITY" AndAlso Not ComeFromWBSVariablesFormulaEditor AndAlso SpecialFormula = "" Then
                        Dim amendedFormulaOnQuantity As String = QDAPI.CommonFunctions.AdaptComaAndSeparatorInFormula(Text, QDAPI.Common.DecimalSeparator, QDAPI.Common.ListSeparator, ".", ",")
                        ValueToFillIn = amendedFormulaOnQuantity
                        Text = amendedFormulaOnQuantity
                    End If

                    ' The column definer gets the final say on the value; a refusal aborts before
                    ' any undo transaction is opened.
                    If MelneRia.WbkViewUtility.CheckColumnValue(ColumnDefiner, ValueToFillIn, False) = False Then
                        Return False
                    End If

                    ' NewValues maps column IDs to the values that AdaptRow will write. Further
                    ' entries below add resets and flags next to the edited column.
                    Dim NewValues As New Dictionary(Of String, Object)

                    If estimate.mustHandleFormulaOnQuantity = False OrElse (kind <> QuantityRep AndAlso kind <> "FORMULA_FOR_QUANTITY") Then
                        ' The NewFreeTextField placeholder receives the serialized comment object
                        ' of the row, in which formulas are kept per column.
                        NewValues.Add("NewFreeTextField", Nothing) ' extra dimension
                        Dim CommentsXt As New QDAPI.Comments

                        ' 02/11/06 Groepstaak_Locatie (beetje kort door de bocht)
                        If VarInfoOnPosition.Item(Col).Position > 0 Then
                            ' Columns repeated per position get a "|position" suffix, so position
                            ' 3 of a column is stored under "ColumnId|3".
                            kind = kind & "|" & CStr(VarInfoOnPosition.Item(Col).Position)
                        End If

                        ' A formula that was entered is added to the row's stored formulas under
                        ' kind.
                        If SpecialFormula <> "" Then
                            estimate.GetRowInfo(LineNum, LineID, QDAPI.Estimate.GetRowInfoMode.AllCustomColums Or QDAPI.Estimate.GetRowInfoMode.Formulas, NewValues, False, 0, True, True, Nothing, True)
                            If NewValues.Item("NewFreeTextField") <> "" Then
                                CommentsXt = QDAPI.Comments.DeSerialize(NewValues.Item("NewFreeTextField"))
                            End If
                            CommentsXt.AddFormula(kind, SpecialFormula)
                        Else
                            ' A plain value typed over a cell that carries a comment removes any
                            ' stored formula for that column.
                            If wbView.ActiveCell.Comment IsNot Nothing Then
                                estimate.GetRowInfo(LineNum, LineID, QDAPI.Estimate.GetRowInfoMode.AllCustomColums Or QDAPI.Estimate.GetRowInfoMode.Formulas, NewValues, False, 0, True, True, Nothing, True)
                                If NewValues.Item("NewFreeTextField") <> "" Then
                                    CommentsXt = QDAPI.Comments.DeSerialize(NewValues.Item("NewFreeTextField"))
                                    CommentsXt.RemoveFormula(kind)
                                End If
                            End If
                        End If
                        ' The serialized comments are written only when they changed; otherwise
                        ' the placeholder is removed, so AdaptRow does not receive that key at
                        ' all.
                        If CommentsXt.IsChanged Then
                            NewValues.Item("NewFreeTextField") = CommentsXt.Serialize
                        Else
                            NewValues.Remove("NewFreeTextField")
                        End If
                    End If

                    Dim NewValuesMinuteText As New Dictionary(Of String, Object)
                    Dim NewValuesNumeric As New Dictionary(Of String, Object)

                    ' To invalidate current art.
                    If ColumnDefiner.ColumnId = "ReferenceToInternalArticle" Then

                        ' Changing the internal article reference resets every enterable field,
                        ' plus DatabasePath, DatabaseSource and the take-forced flag, to its
                        ' default. Quantity-related columns, depth, group header, the reference
                        ' itself and hosting-oriented columns are excluded. Dates reset to 1 Jan
                        ' 1900, and TaskInGantt is cleared through the numeric set.
                        For Each ColDef As QDAPI.ColumnDefiner In VarColsMinutes.Values
                            If ColDef.ColumnId = "SetVisibility" Then
                                If estimate.DisplayOptions.GetFlag(QDAPI.clDisplayOptions.FL.VisibilityVisible) Then
                                    NewValues.Add("SetVisibility", 1)
                                End If
                            ElseIf ColDef.AllowEntry = 1 OrElse ColDef.ColumnId = "DatabasePath" OrElse ColDef.ColumnId = "DatabaseSource" OrElse estimate.IsTakeForcedField(ColDef) Then
                                If QuantityReps.Contains(ColDef.ColumnId) = False Then
                                    Select Case ColDef.ColumnId
                                        Case QuantityRep, "QuantityPerUnit", "SetDepth", "IsGroupHeader", "ReferenceToInternalArticle", "QuantityInMinutes"

                                        Case Else
                                            If Not ColDef.IsHostingOriented Then
                                                If ColDef.FieldFormat = Ixdaza.CommonApi.FieldFormat.Date_ Then
                                                    NewValues.Add(ColDef.ColumnId, New Date(1900, 1, 1))
                                                ElseIf ColDef.ColumnId = "TaskInGantt" Then
                                                    NewValuesNumeric.Add(ColDef.ColumnId, Nothing)
                                                Else
                                                    NewValues.Add(ColDef.ColumnId, ColDef.DefaultValue)
                                                End If
                                            End If
                                    End Select
                                End If
                            End If
                        Next

                        ' An "x" in the Excel column marks an embedded workbook, which is cleared
                        ' along with the article fields.
                        If wsheet.Cells.Item(Row, ColExcel).Text = "x" Then
                            NewValuesMinuteText.Add("EmbeddedExcel", Nothing)
                        End If

                    End If


                    ' A date that CDate cannot parse is refused with a message, before anything is
                    ' written.
                    If ColumnDefiner.FieldFormat = Ixdaza.CommonApi.FieldFormat.Date_ Then
                        Try
                            NewValues.Add(ColumnDefiner.ColumnId, CDate(ValueToFillIn))
                        Catch ex As Exception
                            MsgBox(My.Resources.Resources.EnteredValueIsNotValidDate, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)

                            Return False
                        End Try

                    ElseIf ColumnDefiner.FieldFormat = Ixdaza.CommonApi.FieldFormat.Int Or ColumnDefiner.FieldFormat = Ixdaza.CommonApi.FieldFormat.Numeric Then
                        If Not IsNumeric(ValueToFillIn) Then
                            MsgBox(String.Format(My.Resources.Resources.Minutes_Msg_MustBeNumeric, ColumnDefiner.ShownName("")), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                            Return False
                        End If

                        ' Price-valuation columns are stored per period, as a dictionary keyed by
                        ' the column's position and holding the value.
                        If ColumnDefiner.FromWhichTable = QDAPI.FromWhichTableEnum.PriceValuation Then

                            Dim ListPeriods As New Dictionary(Of Integer, Object)
                            ListPeriods.Add(VarInfoOnPosition.Item(Col).Position, ValueToFillIn)

                            NewValues.Add(ColumnDefiner.ColumnId, ListPeriods)
                        Else
                            ' With bit 16 of AllowEntryDef set, a value equal to the default is
                            ' nudged so that it is kept as entered. 0 becomes 0.000000001, and a
                            ' default of 5 becomes 5.000000005.
                            If (ColumnDefiner.AllowEntryDef And 16) <> 0 AndAlso ValueToFillIn = ColumnDefiner.DefaultValueNumericField Then
                                ' Make sure the value is not considered default when the value was really entered

                                If ValueToFillIn = 0 Then
                                    ValueToFillIn = 0.000000001
                                Else
                                    ValueToFillIn = ValueToFillIn * 1.000000001
                                End If

                                NewValues.Add(ColumnDefiner.ColumnId, ValueToFillIn)
                            Else
                                NewValues.Add(ColumnDefiner.ColumnId, ValueToFillIn)
                            End If
                        End If

                    Else
                        NewValues.Add(ColumnDefiner.ColumnId, ValueToFillIn)

                    End If

                    ' clarification 20/05/04:
                    ' This variable conMonitors whether input affects more than one record.
                    ' This is only true if you change a so-called Takeforced-field and if you are within
                    ' a companion.
                    Dim TakeForcedFieldEntered As String = ""
                    ' GetTakeForcedField gives the companion field of the column, which is set to
                    ' 1 to force a recompute. If the column has no companion but is itself
                    ' take-forced, it becomes the field to recompute.
                    Dim ToRecompute As String = estimate.GetTakeForcedField(ColumnDefiner)

                    If ToRecompute <> "" Then
                        NewValues.Add(ToRecompute, 1)
                        TakeForcedFieldEntered = ColumnDefiner.ColumnId   ' 12/05/04 (actually inserted in estimates with only variantes.) 
                    Else
                        If estimate.IsTakeForcedField(ColumnDefiner) Then
                            ToRecompute = ColumnDefiner.ColumnId
                        End If
                    End If
                    ' Text in the Gantt column is turned into a GanttImage. Empty text stores
                    ' Nothing and so clears the link. The "multiple" label opens HandleGanttCell.
                    ' Any other text must be a known Gantt task ID, which is linked at 100
                    ' percent.
                    If ColumnDefiner.ColumnId = "TaskInGantt" Then

                        Dim img As QDAPI.GanttImage = Nothing
                        Dim key = ValueToFillIn.ToString

                        If key <> "" Then
                            If key = My.Resources.Resources.Gantt_Multiple Then
                                img = HandleGanttCell()
                                If img Is Nothing Then
                                    Return False
                                End If
                            Else
                                img = New QDAPI.GanttImage
                                Dim t As New QDAPI.GanttImage.GanttImg
                                If GanttTaskIDs.ContainsKey(ValueToFillIn.ToString) Then
                                    t.TaskID = ValueToFillIn.ToString
                                    t.Key = GanttTaskIDs(ValueToFillIn.ToString)
                                    t.Percent = 100
                                    img.Tasks.Add(t) ' add task
                                Else
                                    MsgBox(My.Resources.Resources.Gantt_TaskMustMatch, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)

                                    Return False
                                End If
                            End If
                        End If
                        ' The image replaces whatever value was added for TaskInGantt earlier.
                        NewValues.Item(ColumnDefiner.ColumnId) = img
                    End If


                    ' A depth change can restructure the whole set. The undo snapshot therefore
                    ' spans from LineID to the last line of the set: LineID 4 with a last line of
                    ' 7 records 4 rows.
                    If NewValues.ContainsKey("SetDepth") Then
                        Dim LastAffectedLine As Integer = LineID

                        ' Also include all lines in set
                        LastAffectedLine = Math.Max(LastAffectedLine, GetLastAffectedLineInSet(CheckMode.AdaptSetDepth, LineNum, LineID, 1))

                        ' Changing depth may involve much change in selected set, so let's undo everything selected
                        clUndo.BeginTransaction(String.Format(My.Resources.Resources.Undo_Entry, ValueToFillIn.ToString), GetPositionInfo, True)
                        clUndo.WriteRowInfoBegin(LineNum, LineID, LastAffectedLine - LineID + 1, False, False)

                        TextResult = AdaptRow(NewValues, LineNum, LineID, Row, WbOrTradeInserted)
                        clUndo.WriteRowInfoEnd(LineNum, LineID, LastAffectedLine - LineID + 1)
                        clUndo.CommitTransaction(Nothing)
                        ' Set to True so the whole view is repainted after the depth change.
                        WbOrTradeInserted = True

                    Else

                        ' A take-forced edit on a grouped row that is not a reference copy (empty
                        ' ColReferenceToBase) spreads over the whole group. The undo snapshot
                        ' therefore runs from LineID to the group's last line.
                        If ToRecompute <> "" AndAlso CBool(wsheet.Cells.Item(Row, ColIsGrouped).Value = 1) AndAlso wsheet.Cells(Row, ColReferenceToBase).Text = "" Then

                            Dim GroupLastLine As Integer = GetLastLineOfGroup(LineNum, LineID)

                            clUndo.BeginTransaction(String.Format(My.Resources.Resources.Undo_Entry, ValueToFillIn.ToString), GetPositionInfo, True)
                            clUndo.WriteRowInfoBegin(LineNum, LineID, GroupLastLine - LineID + 1, False, False)
                            TextResult = AdaptRow(NewValues, LineNum, LineID, Row, WbOrTradeInserted)
                            ' True only when the value stored under the recompute field equals 1.
                            ' That is always the case when a companion field was added above; it
                            ' also happens when the edited field is itself take-forced and the
                            ' entered value is 1.
                            Dim ToRecalculate As Boolean = CBool(NewValues.Item(ToRecompute) = 1)
                            If HandleForcedPricesInGroup(TakeForcedFieldEntered, ToRecompute, ToRecalculate, LineNum, LineID, Row) Then
                                WbOrTradeInserted = True
                            End If

                            ' The extra minute-text and numeric values are recorded inside the
                            ' same transaction, so that one undo step reverts them together with
                            ' the row change.
                            If NewValuesMinuteText.Count > 0 Then
                                clUndo.WriteRowInfo(NewValuesMinuteText, LineNum, LineID, False, False, False, False)
                            End If

                            If NewValuesNumeric.Count > 0 Then
                                clUndo.WriteRowInfo(NewValuesNumeric, LineNum, LineID, False, False, False, False)
                            End If

                            clUndo.WriteRowInfoEnd(LineNum, LineID, GroupLastLine - LineID + 1)
                            clUndo.CommitTransaction(Nothing)
                        Else

                            ' Ordinary single-row edit, with an undo transaction that is not
                            ' flagged as multi-row.
                            clUndo.BeginTransaction(String.Format(My.Resources.Resources.Undo_Entry, ValueToFillIn.ToString), GetPositionInfo, False)

                            Dim LocalEditingOptions As QDAPI.clEditingOptions = estimate.EditingOptions

                            ' A database reference can be filled in only when no replace is
                            ' running, the edit touches exactly one field, and at least one
                            ' fast-open database exists.
                            Dim ToFillInDatabaseReference As Object = (Not ReplaceBusy AndAlso NewValues.Count = 1 AndAlso Me.frmEstimate.FastOpenDbases.Count >= 1)

                            Dim ChangedFromDescToPriceList As Boolean

                            ' A description chosen from the auto-complete list (columns
                            ' "Description" or "DESCRIPTION_...") is turned into a reference entry
                            ' when the editing options ask for the price to be filled in. The
                            ' single key is swapped for "Reference" holding the list value.
                            If ToFillInDatabaseReference AndAlso Not autoListValue Is Nothing AndAlso (NewValues.Keys(0) = "Description" OrElse NewValues.Keys(0).StartsWith("Description".ToUpperInvariant & "_")) AndAlso _
                               LocalEditingOptions.GetFlag(QDAPI.clEditingOptions.FL.FillInPriceAtInsertAndModifyRecord) Then
                                ' Entry via dbase reference

                                NewValues.Remove(NewValues.Keys(0))
                                NewValues.Add("Reference", autoListValue)

                                ChangedFromDescToPriceList = True
                            End If

                            Dim CyclicReferencesInDbase As Boolean = False

                            ' Database insertion happens only for a non-empty single "Reference"
                            ' entry, and only when either reference option flag is set or the
                            ' description was just swapped above.
                            If ToFillInDatabaseReference AndAlso NewValues.Keys(0) = "Reference" AndAlso NewValues("Reference") <> "" AndAlso
                                (LocalEditingOptions.GetFlag(QDAPI.clEditingOptions.FL.InsertReferenceForDescriptionAlways) OrElse _
                                 LocalEditingOptions.GetFlag(QDAPI.clEditingOptions.FL.InsertReferenceForDescriptionNever) OrElse _
                                 ChangedFromDescToPriceList) Then

                                ' Db entry

                                ' First check if the task is the base of a link
                                Dim qdvUserAPI As QDAPI.QDVSettingsCommon = estimate.MyAPI.CommonSettings

                                ' Databases are addressed by position in this list. The list mixes
                                ' in the user's favourites when there are any, and
                                ' FastAccessPosition is the default position.
                                Dim List As List(Of String) = Me.frmEstimate.FastOpenDbases
                                If qdvUserAPI.UserFavoriteDatabases.Count > 0 Then
                                    List = MelneRia.FavoritesUtility.GetMixedPreferentialList(List, qdvUserAPI.UserFavoriteDatabases)
                                End If
                                Dim Index As Integer = qdvUserAPI.FastAccessPosition

                                Dim RefWasInserted As Boolean = False
                                Dim ChangeToFlagForNewStyleDbase As Boolean = False


                                ' A trailing "[...]" names the database position. For "ABC [2]",
                                ' FirstParenth is 5 and SecondParenth is 6, so Index becomes 2 and
                                ' the stored reference becomes "ABC", dropping the space and the
                                ' bracket.
                                If Text.EndsWith("]") Then


                                    Dim FirstParenth As Integer = CInt(ValueToFillIn.IndexOf("[") + 1)
                                    Dim SecondParenth As Integer = CInt(ValueToFillIn.IndexOf("]"))

                                    If FirstParenth > 0 And SecondParenth > FirstParenth Then

                                        ' "[B]" with an estimate database keeps the default Index
                                        ' and marks that the reference points into the estimate's
                                        ' own database.
                                        If Text.EndsWith("[B]") AndAlso estimate.DatabaseOfEstimate Then
                                            RefWasInserted = True

                                        Else
                                            Index = ValueToFillIn.Substring(FirstParenth, SecondParenth - FirstParenth)
                                        End If

                                        If ColumnDefiner.HardColumnName = "Reference" Then    ' Not goingthrough here for IN
                                            ' FirstParenth - 2 also removes the character before
                                            ' "[", which is expected to be a space.
                                            Dim NoFlagReference As String = ValueToFillIn.Substring(0, FirstParenth - 2)

                                            NewValues.Remove(NewValues.Keys(0))
                                            NewValues.Add("Reference", NoFlagReference)

                                        End If

                                        If RefWasInserted Then
                                            Dim TestValue As String = autoListValue
                                            ' An auto-list value ending in "{...}" carries the
                                            ' internal article reference. It replaces the single
                                            ' entry in NewValues, so only
                                            ' ReferenceToInternalArticle is written.
                                            If Not IsNothing(TestValue) AndAlso TestValue.EndsWith("}") Then
                                                ' There is a reference for a new-style database and {references of the flagged item}
                                                FirstParenth = TestValue.IndexOf("{") + 1
                                                SecondParenth = TestValue.IndexOf("}")

                                                If FirstParenth > 0 And SecondParenth > FirstParenth Then
                                                    TestValue = TestValue.Substring(FirstParenth, SecondParenth - FirstParenth)
                                                End If

                                                NewValues.Remove(NewValues.Keys(0))
                                                NewValues.Add("ReferenceToInternalArticle", TestValue)


                                                If TaskID = "YYYYYYYYYYYYYYYYYYYYYYYY" Then
                                                    ChangeToFlagForNewStyleDbase = True

                                                End If

                                            End If
                                        End If
                                    End If
                                Else    'Not ending with ]

                                    ' Without a bracket, an internal article reference is also
                                    ' taken from "{...}" when the default position equals
                                    ' FirstSysCol and the estimate has its own database. Here it
                                    ' is added beside the reference instead of replacing it.
                                    If Index = FirstSysCol AndAlso estimate.DatabaseOfEstimate Then
                                        Dim TestValue As String = autoListValue
                                        If Not IsNothing(TestValue) AndAlso TestValue.EndsWith("}") Then
                                            ' There is a reference for a new-style database and {references of the flagged item}
                                            Dim FirstParenth As Integer = TestValue.IndexOf("{") + 1
                                            Dim SecondParenth As Integer = TestValue.IndexOf("}")

                                            If FirstParenth > 0 And SecondParenth > FirstParenth Then
                                                TestValue = TestValue.Substring(FirstParenth, SecondParenth - FirstParenth)
                                            End If


                                            NewValues.Add("ReferenceToInternalArticle", TestValue)
                                            If TaskID = "YYYYYYYYYYYYYYYYYYYYYYYY" Then
                                                ChangeToFlagForNewStyleDbase = True

                                            End If


                                        End If
                                    End If


                                End If

                                ' Look up path to database

                                Dim i As Integer = 0
                                Dim DbaseInfo As QDAPI.QDVDatabaseInfo = Nothing

                                ' Index is zero-based in the list; a position past the end leaves
                                ' DbaseInfo as Nothing, and the row is then adapted without any
                                ' database insertion.
                                For Each DbasePath As String In List
                                    If i = Index Then
                                        DbaseInfo = MelneRia.FavoritesUtility.GetDatabaseInfo(estimate.MyAPI, DbasePath)
                                        Exit For
                                    End If
                                    i += 1
                                Next

                                Try
                                    ' The empty ReferenceToInternalArticle clears the current
                                    ' article link before the database article is inserted into
                                    ' the line.
                                    If Not IsNothing(DbaseInfo) Then
                                        ' make current field not filled yet
                                        If Not NewValues.ContainsKey("ReferenceToInternalArticle") Then NewValues.Add("ReferenceToInternalArticle", "")

                                        TextResult = AdaptRow(NewValues, LineNum, LineID, Row, WbOrTradeInserted)

                                        DbaseInsertReference(estimate.GetAllArticleFields, DbaseInfo, New List(Of Integer), True)

                                        ' After an insertion the task is computed only when the
                                        ' calculation flags ask for it; that also triggers a full
                                        ' repaint.
                                        If estimate.CalculationFlags.GetFlag(QDAPI.clCalculationFlags.FL.ComputeWhenModifyingArticle) Then
                                            estimate.ComputeTask(TaskID, False, False)
                                            WbOrTradeInserted = True
                                        End If
                                    Else
                                        TextResult = AdaptRow(NewValues, LineNum, LineID, Row, WbOrTradeInserted)
                                    End If

                                Catch ex As QDAPI.QDAPIException
                                    Dim HandledError As Boolean = False
                                    ' A cyclic-set error (30052 with the cyclic message) while
                                    ' flagging for a new-style database is not reported as an
                                    ' error. It sets CyclicReferencesInDbase so that the
                                    ' transaction is rolled back below. Error 30176 shows the
                                    ' could-not-open-database message instead of the generic
                                    ' handler.
                                    If ChangeToFlagForNewStyleDbase AndAlso ex.ContainsErrorNumber(30052) AndAlso Not IsNothing(ex.InnerException) AndAlso ex.InnerException.Message = My.Resources.Resources.CyclicReferencesInSets Then
                                        HandledError = True
                                        CyclicReferencesInDbase = True
                                        MsgBox(String.Format(My.Resources.Resources.WouldLeadToNestedSetsInDB, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.Resources.CircularReferencesInDB, Nothing)
                                    End If
                                    If Not HandledError Then
                                        If ex.ContainsErrorNumber(30176) Then
                                            MsgBox(My.Resources.Resources.ArticleDatabaseCouldNotBeOpened, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                                        Else
                                            MyError(ex, True)
                                        End If
                                    End If

                                Catch ex As Exception
                                    MyError(ex, True)

                                End Try

                            Else ' Not Fast Databases
                                TextResult = AdaptRow(NewValues, LineNum, LineID, Row, WbOrTradeInserted)
                            End If

                            ' Errors caught in the block above do not reach the outer handlers, so
                            ' apart from the cyclic case the transaction is still committed.
                            If CyclicReferencesInDbase Then
                                ' User does not want to accept nested records, therefore rolling back and undoing quantity change
                                clUndo.RollBackTransaction()
                            Else

                                ' dbase-cost (but check is done in handleforcedprices)
                                If HandleCopyAcrossGroup(NewValues, LineNum, LineID, Row) Then
                                    WbOrTradeInserted = True
                                End If

                                ' The minute-text and numeric extras are written only after
                                ' HandleCopyAcrossGroup, inside the same undo transaction.
                                If NewValuesMinuteText.Count > 0 Then
                                    clUndo.WriteRowInfo(NewValuesMinuteText, LineNum, LineID, True, False, False, False)
                                End If

                                If NewValuesNumeric.Count > 0 Then
                                    clUndo.WriteRowInfo(NewValuesNumeric, LineNum, LineID, False, False, False, False)
                                End If

                                clUndo.CommitTransaction(Nothing)

                            End If
                        End If
                    End If

                    ' An article reference shared by more than one loaded task changes several
                    ' rows, so a full repaint is requested.
                    If ColumnDefiner.ColumnId = "ReferenceToInternalArticle" Then
                        If GetNrOfLinkedTasksLoaded(LineNum) > 1 Then
                            WbOrTradeInserted = True
                        End If
                    End If

                    ' 22/04/08
                    If TaskID = "YYYYYYYYYYYYYYYYYYYYYYYY" Then
                        ' For this particular task ID, article and depth changes require a full
                        ' repaint; any other column only re-adapts the hosting rows of the edited
                        ' line.
                        Select Case ColumnDefiner.ColumnId
                            Case "ReferenceToInternalArticle", "InternalArticleName", "SetDepth"
                                WbOrTradeInserted = True

                            Case Else
                                ' May change picture visibility
                                AdaptHostingRows(TaskID, LineID, 1)

                        End Select
                    End If

                    ' AdaptRow returns a non-empty text when part of the change could not be
                    ' applied, and that text is shown to the user.
                    If TextResult <> "" Then
                        ShowMissedMessage(TextResult)
                    End If

                    ' Reached only when no exception escaped, so any caught failure leaves Result
                    ' False.
                    Result = True

                End If
            Catch ex As QDAPI.QDAPIException
                ' Any API failure undoes the open transaction. Error 30179 gets a
                ' circular-reference message naming ex.TaskIndex.
                clUndo.RollBackTransaction()    ' 07/04/05
                If ex.ContainsErrorNumber(30179) Then

                    MsgBox(My.Resources.Resources.CannotDoActionBecauseCircularReference & vbCrLf & ex.TaskIndex, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                Else
                    MyError(ex, True)
                End If

            Catch ex As Exception
                clUndo.RollBackTransaction()    ' 07/04/05
                MyError(ex, True)


            Finally
                ' Runs on every exit from the Try, including the early Returns, so the sheet is
                ' never left unprotected, busy or frozen.
                State = ClassState.Idle

                Me.frmEstimate.ProtectBOQ()

                wbView.EndUpdate()

            End Try

            ' Only the normal exit reaches this point; the early Returns skip the repaint and the
            ' final recompute.
            If WbOrTradeInserted OrElse GroupQtyChanged Then    ' GroupQtyChanged = normally covered by direct question in articlemanager after change in AdaptRow but there is also change if multimodify (otherwise not needed, and it can even create a problem in case of deleting record (repaint and selecting))
                GroupQtyChanged = False
                ' 01/12/06
                RepaintView(False)

            End If

            ' Reports whether a full repaint was triggered, even when the edit failed after rows
            ' were touched.
            MultipleRowsAdapted = WbOrTradeInserted ' for analysis if called from ArticleManager

            Me.frmEstimate.ComputeAllIfNeeded()

            Return Result

        Else
            ' Occurs only if imports and multimodify are taking place
            Return True
        End If

    End Function

End Class
End Namespace
