' Handles the embedded-workbook events and several selection-driven commands of the minutes view.
' The workbook events act only when this instance is the estimate form's current minutes view. On
' save-and-close, the workbook blob is written into the row inside an undo transaction while the
' BOQ is unprotected, and then the view is refreshed and recomputed. The commands share
' CheckSelection and ExpandSelection for validating and widening the row selection, and
' AdjustQuantities writes its edits through the clUndo Begin, Commit and RollBack sequence.
Imports MelneRia.FormatCells

Namespace Quick_Devis.NET
Partial Public Class clMinutes
    Implements MelneRia.IEditColumns





#Region "Toestand van formulier"



#End Region

#Region "Embedded Workbook events"

    Private Sub EmbeddedWorkbookClosed(ByVal clEmbedded As MelneRia.clEmbeddedWorkbook) Handles clEmbed.WorkbookClosed
        ' Other instances receiving the event do nothing, so only the view the estimate form
        ' currently holds is deactivated.
        If Me Is frmEstimate.clMinutes Then
            EmbeddedDeactivate()
        End If
    End Sub

    Friend Sub EmbeddedWorkbookSavedAndClosed(ByVal clEmbedded As MelneRia.clEmbeddedWorkbook) Handles clEmbed.WorkbookSavedAndClosed
        If Me Is frmEstimate.clMinutes Then
            Try
                ' A missing blob means the row had no workbook before, so the undo step is
                ' labelled as a creation rather than an edit.
                If EmbeddedBlob Is Nothing Then
                    clUndo.BeginTransaction(My.Resources.Resources.CreateWorkbook, GetPositionInfo)
                Else
                    clUndo.BeginTransaction(My.Resources.Resources.EditWorkbook, GetPositionInfo)
                End If
                ' Protection is lifted for the write and restored in Finally, whether the write
                ' succeeds or fails.
                frmEstimate.UnprotectBOQ()
                Dim d As New Dictionary(Of String, Object)
                d.Add("EmbeddedExcel", clEmbed.ExcelBlob)
                Dim NewRowsInserted = False
                ' The NewRowsInserted flag is read after this call to choose between a full
                ' repaint and a single-row refresh.
                clUndo.WriteRowInfo(d, EmbeddedTask, EmbeddedLineNr, True, False, NewRowsInserted)
                clUndo.CommitTransaction()
                ' Line number 0 or inserted rows shift row positions, so the whole view is
                ' redrawn; otherwise only the edited row at the active cell is adapted.
                If EmbeddedLineNr = 0 Or NewRowsInserted Then
                    RepaintView(False)
                Else
                    AdaptChangedRow(EmbeddedTask, EmbeddedLineNr, wbView.ActiveCell.Row)
                End If
                Me.AdaptRibbon()
            Catch Ex As Exception
                clUndo.RollBackTransaction()
                MdlCommonQDV.MyError(Ex)
            Finally
                frmEstimate.ProtectBOQ()
            End Try
            ' Deactivation and recomputation run after the Try block, so they also happen when the
            ' write was rolled back.
            EmbeddedDeactivate()
            frmEstimate.ComputeAllIfNeeded()
        End If
    End Sub

    Private Sub EmbeddedWorkbookChanged(ByVal clEmbedded As MelneRia.clEmbeddedWorkbook) Handles clEmbed.WorkbookChanged
        If Me Is frmEstimate.clMinutes Then
            frmEstimate.AdaptPrintables()
        End If
    End Sub

#End Region

#Region "FormatCells"

    Public Sub FormatCells(category As CategoryFlags)
        If GetColumnProfile.Formatting = False Then Exit Sub
        ' Static keeps the last chosen dialog category across calls: 0 reuses it, and it starts as
        ' All.
        Static bt As CategoryFlags = CategoryFlags.All
        If category <> 0 Then bt = category
        Try
            If FirstNonHeaderRow = -1 Then Exit Sub
            ' Limits the selection to its cells on the first data row; a selection that does not
            ' reach that row yields Nothing and no dialog opens.
            Dim rng As SpreadsheetGear.IRange = wbView.RangeSelection.Intersect(wsheet.Cells(FirstNonHeaderRow, 0).EntireRow)
            If rng Is Nothing Then Exit Sub
            Dim f As MelneRia.FormatCells.FormatCellsDialog = MelneRia.WbkViewUtility.GetFormatCellsDialog(rng, VarColsMinutes, bt, frmEstimate.clUserProfile.Admin)
            ' Row height cannot be set from this dialog.
            f.DisabledAlignmentCategory = MelneRia.ucFormatCellsAlignment.FormatDefinedFlags.RowHeight
            If f.ShowDialog() = Windows.Forms.DialogResult.OK Then
                bt = f.SelectedCategory
                Dim fmtdata As MelneRia.FormatCellsData = f.OutputFields
                ' The output fields are taken before the dialog is disposed.
                f.Dispose()
                ' The chosen format is stored into the minutes column definitions through the
                ' SetColumnDefinition callback, then the view is fully repainted.
                MelneRia.WbkViewColumns.FormatCellsStore(wbView, VarColsMinutes, AddressOf estimate.SetColumnDefinition, QDAPI.Estimate.View.Minutes, fmtdata, VarInfoOnPosition)
                Me.RepaintView(True)
            Else
                f.Dispose()
            End If
            f = Nothing
        Catch ex As Exception
            MelneRia.Utility.MyError(ex)
        End Try
    End Sub

#End Region

    Public Sub GetRowsForSummary(ByRef Minrow As Integer, ByRef Maxrow As Integer)
        ' Both bounds stay -1 when the range type is not minutes rows, on a warning, or on an
        ' error, so callers can detect "no range".
        Minrow = -1
        Maxrow = -1
        Dim task As String = ""
        Dim StartRow, NumberOfRows, StartArtRow, NumberOfArtRows As Integer
        Try
            Select Case RangeType()
                Case TypeOfRange.RowsInMinutes
                    Dim Selectie As TypeOfSelection
                    Selectie = CheckSelection(task, StartRow, NumberOfRows, False)

                    Select Case Selectie
                        Case TypeOfSelection.FromBasePartial
                            MsgBox(My.Resources.Resources.Minutes_Msg_NotAllowedOnRowsFromBase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                            Exit Sub
                        Case TypeOfSelection.Wrong
                            MsgBox(My.Resources.Resources.Minutes_Msg_SelectedLinesMustBeMinutes, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                            Exit Sub
                        Case Else
                    End Select


                    ExpandSelection(task, StartRow, NumberOfRows)
                    Minrow = StartRow
                    ' For example, StartRow 10 with NumberOfRows 3 gives Maxrow 12.
                    Maxrow = StartRow + NumberOfRows - 1

            End Select
        Catch ex As Exception
            MdlCommonQDV.MyError(ex)
        End Try
    End Sub

    Public Sub PropertiesColumn()
        ' Works only on a single-area selection of exactly one column that has position info.
        If wbView.RangeSelection.AreaCount > 1 Then Exit Sub
        If wbView.RangeSelection.ColumnCount <> 1 OrElse VarInfoOnPosition Is Nothing Then Exit Sub
        Dim Col As Integer = wbView.RangeSelection.Column
        ' The minutes definition and the articles-view definition with the same column ID are both
        ' handed to the properties dialog.
        Dim oldColDef As QDAPI.ColumnDefiner = VarColsMinutes.Item(VarInfoOnPosition.Item(Col).ColumnID)
        Dim colDef As QDAPI.ColumnDefiner = estimate.GetColumnDefinitionMap(QDAPI.Estimate.View.Articles, False, "").Item(VarInfoOnPosition.Item(Col).ColumnID)
        Dim r As New frmProperties(oldColDef, colDef)
        r.ShowDialog()
        r.Dispose()
    End Sub

    Public Sub AdjustQuantities()
        Dim task As String = ""
        Dim StartRow, NumberOfRows, StartArtRow, NumberOfArtRows As Integer
        ' Refuses when the quantity column allows no entry or the user profile marks it not
        ' editable for the minutes view.
        If VarColsMinutes.Item(QuantityRep).AllowEntry = QDAPI.ColumnDefiner.AllowEntryStatus.None OrElse _
                estimate.UserProfile.GetColumnProfile("M", QuantityRep).Editable = False Then
            MsgBox(String.Format(My.Resources.Resources.NoPermissionToEditColumn, VarColsMinutes.Item(QuantityRep).ShownNameNoSlash("", False, False)), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
            Exit Sub
        End If

        Dim Selectie As TypeOfSelection
        Selectie = CheckSelection(task, StartRow, NumberOfRows, False)
        Select Case Selectie
            Case TypeOfSelection.FromBasePartial
                MsgBox(My.Resources.Resources.Minutes_Msg_NotAllowedOnRowsFromBase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Exit Sub
            Case TypeOfSelection.Wrong
                MsgBox(My.Resources.Resources.Minutes_Msg_SelectedLinesMustBeMinutes, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Exit Sub
            Case Else
        End Select

        ' When the quantity field behaviour contains "C" and the last selected row is grouped, the
        ' selection is stretched to the group's last line instead of being expanded.
        If VarColsMinutes.Item(QuantityRep).FieldBehavior.Contains("C") AndAlso wsheet.Cells(wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1, ColIsGrouped).Value = 1 Then
            ' For example, StartRow 5, NumberOfRows 2 and a group ending at row 9 give 9 - 5 + 1 =
            ' 5 rows.
            NumberOfRows = GetLastLineOfGroup(task, StartRow + NumberOfRows - 1) - StartRow + 1
        Else
            ExpandSelection(task, StartRow, NumberOfRows)
        End If
        Dim vars As New List(Of String)
        vars.Add(QuantityRep)
        vars.Add("SetDepth")
        vars.Add("IsGroupHeader")
        ' Results are indexed by task and then by row; rows missing from either level skip the
        ' whole command silently.
        Dim rowInfo = estimate.GetRowInfo(task, vars)
        If rowInfo IsNot Nothing AndAlso rowInfo.ContainsKey(task) Then
            Dim subrowInfo = rowInfo.Item(task)
            If subrowInfo.ContainsKey(StartRow) Then
                Dim rowdata = subrowInfo.Item(StartRow)
                ' The ratio divides by the first row's quantity, so a zero or non-numeric value is
                ' rejected.
                If Not IsNumeric(rowdata.Item(QuantityRep)) OrElse rowdata.Item(QuantityRep) = 0 Then
                    MsgBox(String.Format(My.Resources.Resources.NotPossibleForQuantity0, QuantityRep), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                    Exit Sub
                End If
                Dim oldQuant As Double = rowdata.Item(QuantityRep)
                Dim frm As New frmAdjustQuantities(oldQuant, VarColsMinutes.Item(QuantityRep).ShownNameNoSlash("", False, False))
                If frm.ShowDialog(frmEstimate) = DialogResult.OK Then
                    Dim newQuant As Double = frm.NewQuantity
                    frm.Dispose()
                    ' An unchanged quantity creates no undo step.
                    If newQuant = oldQuant Then Exit Sub
                    ' For example, old 4 and new 10 give a ratio of 2.5, so a row holding 6
                    ' becomes 15.
                    Dim ratio As Double = newQuant / oldQuant


                    clUndo.BeginTransaction(My.Resources.Resources.AdjustQuantities, GetPositionInfo, True)
                    ' The Begin and End calls bracket the per-row writes over the same row range.
                    clUndo.WriteRowInfoBegin(task, StartRow, StartRow + NumberOfRows - 1, False, False)
                    Try
                        Dim minLev As Integer = 0
                        Dim lastLev As Integer = 0
                        For row As Integer = StartRow To StartRow + NumberOfRows - 1
                            rowdata = subrowInfo.Item(row)
                            oldQuant = rowdata.Item(QuantityRep)
                            Dim locLev As Integer = rowdata.Item("SetDepth")
                            ' Rows at the same or a shallower depth than the last scaled row are
                            ' scaled, and so are rows jumping more than one level below minLev.
                            ' Other deeper rows are skipped. For example, depths 1,2,2,1 scale
                            ' rows one and four only, so rows nested directly under a scaled row
                            ' keep their quantity.
                            If lastLev = 0 OrElse locLev <= lastLev Then
                                lastLev = locLev
                                minLev = locLev
                            ElseIf locLev > minLev + 1 Then
                                lastLev = locLev
                                minLev = locLev
                            Else
                                minLev = locLev
                                Continue For
                            End If
                            newQuant = oldQuant * ratio
                            Dim adjust As New Dictionary(Of String, Object)
                            adjust.Add(QuantityRep, newQuant)
                            ' Only the quantity field is written for each scaled row.
                            clUndo.WriteRowInfo(adjust, task, row, False, False, False, False)
                        Next
                        clUndo.WriteRowInfoEnd(task, StartRow, StartRow + NumberOfRows - 1)

                        clUndo.CommitTransaction()
                        ' Repaint and recompute follow the commit, so they see the new quantities.
                        RepaintView(False)
                        frmEstimate.ComputeAllIfNeeded()
                    Catch ex As Exception
                        ' Any failure inside the loop undoes every row already written in this
                        ' transaction.
                        clUndo.RollBackTransaction()
                        MdlCommonQDV.MyError(ex)
                    End Try
                Else
                    frm.Dispose()
                End If
            End If
        End If
    End Sub
End Class
End Namespace
