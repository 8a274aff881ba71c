' Adds columns to the overhead worksheet in view, and edits the start date and duration of time
' frames. Each public insert command checks the sheet kind held in cell IV2 and the editing mode,
' then shows an entry form and resets the undo stack on OK. It then calls InsertColumnsAndSets,
' which asks the estimate to insert at the active column and returns the new column or -1. The
' caller writes the form's values into row 4 of that column, while on a WBS sheet
' InsertColumnsInWBSSheet fills header rows 5 to 9 itself. Sheets are unprotected with an empty
' password around these writes, and the time-frame methods save changed set-of-field info before
' re-running Initialize.
Imports SpreadsheetGear
Imports System.Runtime.InteropServices
Imports QDAPI
Imports QdvInterface
Imports System.Windows.Forms
Imports System.Math
Imports System.Collections.Generic
Imports MelneRia
Imports Elegant.Ui
Imports System.Linq

Namespace Quick_Devis.NET


    Partial Public Class clOverhead






#Region " Insert Columns Section  "

        ''' <summary>
        ''' ColumnInExpanded is either a column of the first WBS workbook sheet whose breakdown
        ''' header is merged in row 10, or a negative code for a special column: -1 free field, -2
        ''' minute flag, -3 option flag, -4 level, -5 HexIndex. The method inserts the needed count
        ''' of columns at the active cell and writes their header rows, tags and alignment.
        ''' </summary>
        Private Sub InsertColumnsInWBSSheet(ByVal ColumnInExpanded As Integer)

            Dim SheetInView As IWorksheet = wbView.ActiveWorksheet
            Dim NrColumns As Integer = 1
            Dim FirstNewColumn As Integer
            Dim WbsSheet As IWorksheet

            Try
                wbView.BeginUpdate()

                WbsSheet = estimate.GetWBSWorkbook.Worksheets(1)
                ' For a real column, the merge area in row 10 gives the first column and width of
                ' the whole group; a group merged over WBS columns 20 to 22 yields
                ' ColumnInExpanded 20 and NrColumns 3, even when column 21 was picked.
                If ColumnInExpanded > -1 Then
                    Dim ExpandedRange As IRange = WbsSheet.Cells(10, ColumnInExpanded).MergeArea
                    ColumnInExpanded = ExpandedRange.Column
                    NrColumns = ExpandedRange.ColumnCount
                End If

                ' A refused insert returns -1 and the method leaves here; Finally still ends the
                ' update, but the two edit calls at the end are skipped.
                FirstNewColumn = InsertColumnsAndSets(Estimate.KindOfColumns.WBS, NrColumns)
                If FirstNewColumn = -1 Then Exit Sub

                SheetInView.Unprotect("")
                Select Case ColumnInExpanded

                    Case -1
                        ' Row 7 takes the tag, row 8 a fresh GUID so each free field gets its own
                        ' identifier, and row 5 the default caption.
                        SheetInView.Cells(7, FirstNewColumn).Value = "#FreeField#"
                        SheetInView.Cells(8, FirstNewColumn).Value = Guid.NewGuid.ToString
                        SheetInView.Cells(5, FirstNewColumn).Value = "New Free Field"


                        ' Subtract removes rows 1 to 10 in A1 terms (indexes 0 to 9), so the
                        ' alignment applies only to the body of the new column and leaves the
                        ' header rows as written.
                        SheetInView.Cells(0, FirstNewColumn).EntireColumn.Subtract(SheetInView.Cells("1:10")).HorizontalAlignment = HAlign.General
                        ' Make only editables of last row editable
                        Dim LastRowInView As Integer = Estimate.GetLastRow(SheetInView)
                        ' Body rows from index 11 down to the row before the last are colored and
                        ' unlocked, so only those cells stay editable once the sheet is protected
                        ' again; the marker text goes two rows below the last row.
                        SheetInView.Range(11, FirstNewColumn, LastRowInView - 1, FirstNewColumn).Interior.ColorIndex = 34
                        SheetInView.Range(11, FirstNewColumn, LastRowInView - 1, FirstNewColumn).Locked = False
                        SheetInView.Cells(LastRowInView + 2, FirstNewColumn).Value = "CAN EDIT"


                    Case -2
                        SheetInView.Cells(7, FirstNewColumn).Value = "#IsMinute#"
                        SheetInView.Cells(5, FirstNewColumn).Value = "Is Minute"
                        SheetInView.Cells(0, FirstNewColumn).EntireColumn.Subtract(SheetInView.Cells("1:10")).HorizontalAlignment = HAlign.Center


                    Case -3
                        SheetInView.Cells(7, FirstNewColumn).Value = "#IsOption#"
                        SheetInView.Cells(5, FirstNewColumn).Value = "Is Option"
                        SheetInView.Cells(0, FirstNewColumn).EntireColumn.Subtract(SheetInView.Cells("1:10")).HorizontalAlignment = HAlign.Center


                    Case -4
                        SheetInView.Cells(7, FirstNewColumn).Value = "#Level#"
                        SheetInView.Cells(5, FirstNewColumn).Value = "Level"
                        SheetInView.Cells(0, FirstNewColumn).EntireColumn.Subtract(SheetInView.Cells("1:10")).HorizontalAlignment = HAlign.Center


                    Case -5
                        SheetInView.Cells(7, FirstNewColumn).Value = "#HexIndex#"
                        SheetInView.Cells(5, FirstNewColumn).Value = "HexIndex"
                        SheetInView.Cells(0, FirstNewColumn).EntireColumn.Subtract(SheetInView.Cells("1:10")).HorizontalAlignment = HAlign.Left


                    Case Else
                        If FirstNewColumn > 0 Then
                            For i As Integer = FirstNewColumn To FirstNewColumn + NrColumns - 1
                                ' The offset i - FirstNewColumn pairs each new view column with
                                ' its source: with FirstNewColumn 40 and ColumnInExpanded 20, view
                                ' column 41 reads WBS column 21. WBS rows 7 to 9 copy straight
                                ' across, WBS rows 10 and 11 land in view rows 5 and 6, and the
                                ' leading apostrophe keeps each value as text.
                                SheetInView.Cells(7, i).Value = "'" & WbsSheet.Cells(7, ColumnInExpanded + i - FirstNewColumn).Text
                                SheetInView.Cells(8, i).Value = "'" & WbsSheet.Cells(8, ColumnInExpanded + i - FirstNewColumn).Text
                                SheetInView.Cells(9, i).Value = "'" & WbsSheet.Cells(9, ColumnInExpanded + i - FirstNewColumn).Text
                                SheetInView.Cells(5, i).Value = "'" & WbsSheet.Cells(10, ColumnInExpanded + i - FirstNewColumn).Text
                                SheetInView.Cells(6, i).Value = "'" & WbsSheet.Cells(11, ColumnInExpanded + i - FirstNewColumn).Text
                            Next i
                            SheetInView.Cells(0, FirstNewColumn, 0, FirstNewColumn + NrColumns - 1).EntireColumn.Subtract(SheetInView.Cells("1:10")).HorizontalAlignment = HAlign.General
                            ' The caption row is centered across the whole group, and a bottom
                            ' edge is drawn under it only when the group spans more than one
                            ' column.
                            SheetInView.Cells(5, FirstNewColumn, 5, FirstNewColumn + NrColumns - 1).HorizontalAlignment = HAlign.CenterAcrossSelection
                            If NrColumns > 1 Then
                                SheetInView.Cells(5, FirstNewColumn, 5, FirstNewColumn + NrColumns - 1).Borders(BordersIndex.EdgeBottom).LineStyle = LineStyle.Continous
                            End If
                        End If
                End Select
                SheetInView.Protect("")
            Finally
                wbView.EndUpdate()
            End Try

            ' These run after EndUpdate, in this order, with False and then True as the second
            ' argument.
            Me.StartEditEndEdit(SheetInView, False, True, True)
            Me.StartEditEndEdit(SheetInView, True, True, True)
        End Sub

        ''' <summary>
        ''' The WBS sheet gets its own dialog and goes to InsertColumnsInWBSSheet; every other sheet
        ''' kind goes through frmEnterMultipleField and InsertColumnswithbreakdown1.
        ''' </summary>
        Public Sub InsertColumnsWithBreakdown()

            ' Set before any check, so it is already true even when the command is refused below.
            MustCheckOutlineAndFormulas = True
            If Not Estimate.CanAddColumns(wbView.ActiveWorksheet) Then
                MsgBox(My.Resources.Overhead_Msg_CannotAddRemoveColumns, vbExclamation Or vbOKOnly, My.Resources.General_Warning)
                Exit Sub
            End If

            If Not CurrentlyEditing Then
                MsgBox(My.Resources.Overhead_Msg_CannotAddRemoveOutsideEditingMode, vbExclamation Or vbOKOnly, My.Resources.General_Warning)
                Exit Sub
            End If


            ' Cell IV2 holds the kind of the active sheet as text.
            If wbView.ActiveWorksheet.Cells("IV2").Text = "WBS" Then

                Dim frmEnterWBSField As New frmEnterWBSField(estimate, frmEnterWBSField._Usage.ForOverhead, Nothing)
                If frmEnterWBSField.ShowDialog = DialogResult.OK Then
                    ' Undo history is cleared only once the dialog returns OK, just before the
                    ' sheet changes.
                    clUndo.InitUndoStack()
                    Me.InsertColumnsInWBSSheet(frmEnterWBSField.BreakdownField)
                End If
                ' Disposed whatever the dialog result; the other entry forms below are handled the
                ' same way.
                frmEnterWBSField.Dispose()

            Else

                Dim SimplifiedView As Boolean = False
                Dim frmEnterMultipleField As frmEnterMultipleField
                Dim SetOfFieldToInsert As String

                SetOfFieldToInsert = wbView.ActiveWorksheet.Cells("IV2").Text
                If Not (SetOfFieldToInsert = "FAMILIES" OrElse _
                    SetOfFieldToInsert = "MANUFACTURERS" OrElse _
                    SetOfFieldToInsert = "SUPPLIERS" OrElse _
                    SetOfFieldToInsert = "USER DEFINED FIELDS") Then
                    '' This is more or less redundant because no other columns can be used to insert breakdown columns
                End If

                frmEnterMultipleField = New frmEnterMultipleField(estimate, Nothing, False, False, False, False, False, SimplifiedView, False, False, Nothing)

                If frmEnterMultipleField.ShowDialog = DialogResult.OK Then
                    clUndo.InitUndoStack()
                    InsertColumnswithbreakdown1(frmEnterMultipleField.BreakdownField, frmEnterMultipleField.Field, frmEnterMultipleField.fieldItems, frmEnterMultipleField.MultipleCols, False, False)
                End If
                frmEnterMultipleField.Dispose()
            End If


        End Sub

        ''' <summary>
        ''' Inserts a set-of-fields column and writes the dialog's values into row 4 of it. It then
        ''' adds one breakdown column per ticked box, each named by the set name plus a suffix.
        ''' </summary>
        Public Sub InsertSetOfFields()

            Dim MaterialSettOfField As Boolean
            Dim SetOfField As String

            MustCheckOutlineAndFormulas = True
            If Not Estimate.CanAddColumns(wbView.ActiveWorksheet) Then
                MsgBox(My.Resources.Overhead_Msg_CannotAddRemoveColumns, vbExclamation Or vbOKOnly, My.Resources.General_Warning)
                Exit Sub
            End If
            If Not CurrentlyEditing Then
                MsgBox(My.Resources.Overhead_Msg_CannotAddRemoveOutsideEditingMode, vbExclamation Or vbOKOnly, My.Resources.General_Warning)
                Exit Sub
            End If


            SetOfField = wbView.ActiveWorksheet.Cells("IV2").Text
            ' The four material sheet kinds open the dialog in its material form; any other sheet
            ' kind, WBS included, passes False.
            If SetOfField = "MANUFACTURERS" OrElse _
               SetOfField = "FAMILIES" OrElse _
               SetOfField = "SUPPLIERS" OrElse _
               SetOfField = "USER DEFINED FIELDS" Then
                MaterialSettOfField = True
            Else
                MaterialSettOfField = False
            End If

            Dim frmEnterSetOfField As New frmEnterSetOfField(estimate, Nothing, MaterialSettOfField)
            If frmEnterSetOfField.ShowDialog = DialogResult.OK Then
                clUndo.InitUndoStack()

                'Columns are inserted after current, not instead of current!
                Dim PosSetOfField As Integer = InsertColumnsAndSets(Estimate.KindOfColumns.SetOfField)
                ' A refused insert returns -1: WriteValues and the extra columns are skipped.
                If PosSetOfField >= 0 Then
                    frmEnterSetOfField.WriteValues(wbView.ActiveWorksheet.Cells(4, PosSetOfField), True)

                ' When the active cell is in the first column, the selection moves to the whole
                ' new column.
                If wbView.ActiveCell.Column = 0 Then
                    wbView.RangeSelection = wbView.ActiveWorksheet.Cells(0, PosSetOfField).EntireColumn
                End If

                ' Which checkbox group applies is taken from the dialog's answer, not from
                ' MaterialSettOfField.
                If frmEnterSetOfField.IsMaterialSetOfField Then

                    If frmEnterSetOfField.chkNegotiation.Checked Then
                        ' The suffix follows the display option: with breakdown in percent a set
                        ' named TF yields TF_CoefficientPct, otherwise TF_Coefficient.
                        Me.InsertColumnswithbreakdown1(frmEnterSetOfField.SetOfField & If(estimate.DisplayOptions.GetFlag(QDAPI.clDisplayOptions.FL.BreakdownInPercent), "_CoefficientPct", "_Coefficient"), "", Nothing, False, False, True)
                    End If
                    If frmEnterSetOfField.chkCostAfterRebate.Checked Then
                        Me.InsertColumnswithbreakdown1(frmEnterSetOfField.SetOfField & "_CostAfterRebate", "", Nothing, False, False, True)
                    End If
                    If frmEnterSetOfField.chkRebate.Checked Then
                        Me.InsertColumnswithbreakdown1(frmEnterSetOfField.SetOfField & "_Rebate", "", Nothing, False, False, True)
                    End If
                    If frmEnterSetOfField.chkPublicCost.Checked Then
                        Me.InsertColumnswithbreakdown1(frmEnterSetOfField.SetOfField & "_PublicCost", "", Nothing, False, False, True)
                    End If

                Else

                    ' Non-material sets get total time, efficiency and gross time columns; the
                    ' efficiency suffix depends on the efficiency-in-percent option in the same
                    ' way.
                    If frmEnterSetOfField.chkTotalTime.Checked Then
                        Me.InsertColumnswithbreakdown1(frmEnterSetOfField.SetOfField & "_TotalTime", "", Nothing, False, False, True)
                    End If
                    If frmEnterSetOfField.chkEfficiency.Checked Then
                        Me.InsertColumnswithbreakdown1(frmEnterSetOfField.SetOfField & If(estimate.DisplayOptions.GetFlag(QDAPI.clDisplayOptions.FL.UseEfficiencyFactorInPercent), "_CoefficientPct", "_Coefficient"), "", Nothing, False, False, True)
                    End If
                    If frmEnterSetOfField.chkGrossTime.Checked Then
                        Me.InsertColumnswithbreakdown1(frmEnterSetOfField.SetOfField & "_GrossTime", "", Nothing, False, False, True)
                    End If

                End If

                End If
            End If
            frmEnterSetOfField.Dispose()

        End Sub

        ''' <summary>
        ''' Adds one factor column, only on list box, material, workforce or WBS sheets and only in
        ''' editing mode.
        ''' </summary>
        Public Sub InsertSingleColumnWithFactors()

            MustCheckOutlineAndFormulas = True
            If (wbView.ActiveWorksheet.Range("IV2").Text <> "LIST BOX") AndAlso (wbView.ActiveWorksheet.Range("IV2").Text <> "MATERIAL") AndAlso _
                (wbView.ActiveWorksheet.Range("IV2").Text <> "WORKFORCE") AndAlso (wbView.ActiveWorksheet.Range("IV2").Text <> "WBS") Then
                MsgBox(My.Resources.Overhead_Msg_CanOnlyInsertInListBoxes, vbExclamation Or vbOKOnly, My.Resources.General_Warning)
                Exit Sub
            End If
            If Not CurrentlyEditing Then
                MsgBox(My.Resources.Overhead_Msg_CannotAddRemoveOutsideEditingMode, vbExclamation Or vbOKOnly, My.Resources.General_Warning)
                Exit Sub

            End If

            Dim frm As New frmEnterCostColumn(estimate, Nothing)
            Dim PosColumn As Integer
            If frm.ShowDialog = DialogResult.OK Then
                clUndo.InitUndoStack()
                PosColumn = InsertColumnsAndSets(Estimate.KindOfColumns.FactorColumn)
                If PosColumn >= 0 Then
                    frm.WriteValues(wbView.ActiveWorksheet.Cells(4, PosColumn), True)
                End If

                ' Initialized is saved and put back around CheckReturnColumns, so that call can't
                ' leave this state changed; the check runs even when the insert was refused.
                Dim SelectionState As Boolean = Initialized
                estimate.CheckReturnColumns(wbView.ActiveWorksheet)
                Initialized = SelectionState

            End If


            frm.Dispose()


        End Sub

        ''' <summary>
        ''' Free columns on list box, material and workforce sheets go through frmEnterFreeColumn; a
        ''' WBS sheet goes straight to InsertColumnsInWBSSheet with code -1 and no dialog.
        ''' </summary>
        Public Sub InsertFreeColumn()
            Dim frm As frmEnterFreeColumn
            Dim PosColumn As Integer

            MustCheckOutlineAndFormulas = True
            Select Case wbView.ActiveWorksheet.Range("IV2").Text
                Case "LIST BOX", "MATERIAL", "WORKFORCE"
                    ' Do nothing this is just a check
                Case "WBS"
                    ' This branch leaves before the editing-mode check below, but
                    ' InsertColumnsAndSets repeats that check and returns -1, and then
                    ' InsertColumnsInWBSSheet exits without writing.
                    Me.clUndo.InitUndoStack()
                    Me.InsertColumnsInWBSSheet(-1)
                    Exit Sub
                Case Else
                    MsgBox(My.Resources.CannotInsertFreeFields, vbExclamation Or vbOKOnly, My.Resources.General_Warning)
                    Exit Sub
            End Select

            If Not CurrentlyEditing Then
                MsgBox(My.Resources.Overhead_Msg_CannotAddRemoveOutsideEditingMode, vbExclamation Or vbOKOnly, My.Resources.General_Warning)
                Exit Sub
            End If

            frm = New frmEnterFreeColumn(estimate, Nothing)
            If frm.ShowDialog = DialogResult.OK Then
                clUndo.InitUndoStack()
                PosColumn = InsertColumnsAndSets(Estimate.KindOfColumns.Free)
                If PosColumn >= 0 Then
                    frm.WriteValues(wbView.ActiveWorksheet.Cells(4, PosColumn), True)
                    MustCheckOutlineAndFormulas = True
                End If
            End If
            frm.Dispose()

        End Sub

        ''' <summary>
        ''' Adds a slave list column, only on list box, material and workforce sheets; the dialog is
        ''' given the active sheet.
        ''' </summary>
        Public Sub InsertSlaveList()
            Dim frm As frmEnterSlaveList
            Dim PosColumn As Integer

            MustCheckOutlineAndFormulas = True
            Select Case wbView.ActiveWorksheet.Range("IV2").Text
                Case "LIST BOX", "MATERIAL", "WORKFORCE"
                    ' Do nothing this is just a check
                Case Else
                    MsgBox(My.Resources.Overhead_Msg_CanOnlyInsertInListBoxes, vbExclamation Or vbOKOnly, My.Resources.General_Warning)
                    Exit Sub
            End Select
            If Not CurrentlyEditing Then
                MsgBox(My.Resources.Overhead_Msg_CannotAddRemoveOutsideEditingMode, vbExclamation Or vbOKOnly, My.Resources.General_Warning)
                Exit Sub

            End If

            frm = New frmEnterSlaveList(estimate, wbView.ActiveWorksheet, Nothing)
            If frm.ShowDialog = DialogResult.OK Then
                clUndo.InitUndoStack()
                PosColumn = InsertColumnsAndSets(Estimate.KindOfColumns.SlaveField)
                If PosColumn >= 0 Then
                    frm.WriteValues(wbView.ActiveWorksheet.Cells(4, PosColumn), True)
                End If

                Dim SelectionState As Boolean = Initialized
                estimate.CheckReturnColumns(wbView.ActiveWorksheet)
                Initialized = SelectionState
            End If
            frm.Dispose()

        End Sub

        ''' <summary>
        ''' This is the shared insert step for every command here. It returns the column index the
        ''' estimate reports, or -1 when not editing or when the estimate raises a QDAPIException.
        ''' InsertAt -1 means the active cell's column, and NrCols is how many columns to insert.
        ''' </summary>
        Private Function InsertColumnsAndSets(ByVal KindOfColumn As Estimate.KindOfColumns, Optional NrCols As Integer = 1, Optional ByVal InsertAt As Integer = -1) As Integer
            Dim StartCol As Integer = -1

            If Not CurrentlyEditing Then
                MsgBox(My.Resources.Overhead_Msg_CannotAddRemoveOutsideEditingMode, vbExclamation Or vbOKOnly, My.Resources.General_Warning)
                Return StartCol
            End If

            Try

                If InsertAt = -1 Then
                    InsertAt = wbView.ActiveCell.Column
                End If
                ' The refresh steps below run only after a successful insert, because an exception
                ' jumps straight to the handler and leaves StartCol at -1.
                Dim InsertedCol As Integer = estimate.OvHInsertColumnsAndSets("", KindOfColumn, InsertAt, NrCols, wbView.ActiveWorksheet)
                MustCheckOutlineAndFormulas = True

                ' After the insert, the removable header range is restyled, the display reference
                ' adapted and OverHeadChanged called, in that order, before StartCol takes the
                ' result.
                Me.DisplayRedBordersForEditables(wbView.ActiveWorksheet, CurrentlyEditing)
                Me.AdaptDisplayReference()
                OverHeadChanged()
                StartCol = InsertedCol

            Catch ex As QDAPI.QDAPIException
                ' Only error numbers 30214 and 30215 get a message; for any other number nothing
                ' is shown and -1 is still returned. Exception types other than QDAPIException are
                ' not caught here.
                If ex.ContainsErrorNumber(30214) Then
                    MsgBox(My.Resources.Overhead_Msg_CannotAddRemoveColumns, vbExclamation Or vbOKOnly, My.Resources.General_Warning)
                ElseIf ex.ContainsErrorNumber(30215) Then
                    MsgBox(My.Resources.Overhead_Msg_TooManyColumns, vbExclamation Or vbOKOnly, My.Resources.General_Warning)
                End If
            End Try

            InsertColumnsAndSets = StartCol

        End Function

        ''' <summary>
        ''' Restyles header borders for row 4 across the removable columns, for merged cells in rows
        ''' 0 to 2 that carry a continuous top edge, and for cell A2. A thick style with ColorIndex
        ''' 2 is used when ForEditing and a thin one otherwise. Protection is lifted only if it was
        ''' on, and put back in Finally.
        ''' </summary>
        Private Sub DisplayRedBordersForEditables(ByVal Sheet As IWorksheet, ByVal ForEditing As Boolean)
            ' currently only columns can be added or removed, so we assume a column should be marked red
            ' this could change in the future.

            Dim [Protected] As Boolean = Sheet.ProtectContents
            If [Protected] Then
                Sheet.Unprotect("")
            End If
            Try
                Dim LastNonRemovableColumn As Integer = Estimate.GetLastNonRemovableColumn(Sheet)
                ' A negative result only shows the error; the method carries on, and the loops
                ' below then start from that value plus one.
                If LastNonRemovableColumn < 0 Then
                    MsgBox("Major Error: The overhead workbook is damaged!" & vbNewLine & vbNewLine & "Missed: LAST NON REMOVABLE COLUMN.", vbCritical Or vbOKOnly, My.Resources.General_Error)
                End If

                Dim LastColumn As Integer = Estimate.GetLastColumn(Sheet)
                ' Removable columns run from LastNonRemovableColumn + 1 to LastColumn; with 12 and
                ' 15 that is columns 13 to 15, and with LastColumn 12 nothing is drawn.
                If LastColumn >= LastNonRemovableColumn + 1 Then
                    If ForEditing Then
                        Sheet.Range(4, LastNonRemovableColumn + 1, 4, LastColumn).Borders.Weight = BorderWeight.Thin
                        Sheet.Range(4, LastNonRemovableColumn + 1, 4, LastColumn).Borders.ColorIndex = -1
                    Else
                        Sheet.Range(4, LastNonRemovableColumn + 1, 4, LastColumn).Borders.Weight = BorderWeight.Thin
                        Sheet.Range(4, LastNonRemovableColumn + 1, 4, LastColumn).Borders.ColorIndex = -1
                    End If
                End If

                For i As Integer = LastNonRemovableColumn + 1 To LastColumn
                    ' Inside vertical lines are cleared within each merged row-4 header, so a
                    ' merged group keeps only its outer edges.
                    Sheet.Range(4, i).MergeArea.Borders(BordersIndex.InsideVertical).LineStyle = LineStyle.None
                Next

                For Row As Integer = 0 To 2
                    For Col As Integer = 0 To LastColumn
                        ' Only merged areas that already have a continuous top edge and an
                        ' interior ColorIndex other than -2 are restyled; a merge area is visited
                        ' once for each cell it spans.
                        If Sheet.Range(Row, Col).MergeArea.Borders(BordersIndex.EdgeTop).LineStyle = LineStyle.Continous AndAlso Sheet.Range(Row, Col).MergeArea.Interior.ColorIndex <> -2 Then
                            If ForEditing Then
                                Sheet.Range(Row, Col).MergeArea.Borders.Weight = BorderWeight.Thick
                                Sheet.Range(Row, Col).MergeArea.Borders.ColorIndex = 2
                            Else
                                Sheet.Range(Row, Col).MergeArea.Borders.Weight = BorderWeight.Thin
                                Sheet.Range(Row, Col).MergeArea.Borders.ColorIndex = -1
                            End If
                        End If
                    Next
                Next

                If ForEditing Then
                    Sheet.Cells("A2").HorizontalAlignment = HAlign.Center
                    Sheet.Cells("A2").Font.Size = 9
                    Sheet.Cells("A2").Font.Bold = False
                    Sheet.Cells("A2").Borders.Weight = BorderWeight.Thick
                    Sheet.Cells("A2").Borders.ColorIndex = 2
                Else
                    Sheet.Cells("A2").Borders.Weight = BorderWeight.Thin
                    Sheet.Cells("A2").Borders.ColorIndex = -1
                    Sheet.Cells("A2").Borders.LineStyle = LineStyle.None
                End If
            Finally
                If [Protected] Then
                    Sheet.Protect("")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Sets the start date of a time frame unless its start date follows the planner. With a
        ''' name, the given date is stored directly through SetSetOfFieldInfo; without one, the set
        ''' named in cell IV4 of the active sheet is edited through frmEditStartDate at the cursor.
        ''' Both paths re-run Initialize(False) after a change, and they warn instead when the date
        ''' follows the planner or no info is found.
        ''' </summary>
        Public Sub EditStartDateOfTimeFrame(Optional ByVal StartDateGiven As DateTime = Nothing, Optional ByVal TimeFrameName As String = "")
            Dim TimeFrameInfo As QDAPI.Estimate.SetOfFieldInfo

            If Not IsNothing(StartDateGiven) And TimeFrameName <> "" Then
                ' The name is upper-cased both for the lookup and for the save.
                TimeFrameInfo = estimate.GetSetOfFieldInfo(TimeFrameName.ToUpper)
                If TimeFrameInfo IsNot Nothing AndAlso Not TimeFrameInfo.StartDateFollowsPlanner Then
                    TimeFrameInfo.StartDate = StartDateGiven
                    estimate.SetSetOfFieldInfo(TimeFrameName.ToUpper, TimeFrameInfo, True)
                    Initialize(False)
                Else
                    MsgBox(My.Resources.StartdateFollowsPlanner, vbExclamation Or vbOKOnly, My.Resources.General_Warning)
                End If
            Else
                TimeFrameInfo = estimate.GetSetOfFieldInfo(wbView.ActiveWorksheet.Cells("IV4").Text)
                If TimeFrameInfo IsNot Nothing AndAlso Not TimeFrameInfo.StartDateFollowsPlanner Then
                    Dim _startdateview As New frmEditStartDate(estimate, wbView.ActiveWorksheet.Cells("IV4").Text)
                    _startdateview.Location = Cursor.Position
                    _startdateview.ShowDialog()
                    _startdateview.Dispose()
                    Initialize(False)
                Else
                    MsgBox(My.Resources.StartdateFollowsPlanner, vbExclamation Or vbOKOnly, My.Resources.General_Warning)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Changes how many periods a time frame holds. With a count and a name, the count is
        ''' clamped, the user is asked before positions holding stored detail are dropped, and the
        ''' info is saved; otherwise frmEditNrOfPositions edits the set named in IV4. Both paths end
        ''' by adapting the display reference and re-running Initialize(False), except when the user
        ''' declines.
        ''' </summary>
        Public Sub EditDurationOfTimeFrame(Optional ByVal NumberOfMainPeriods As Integer = 0, Optional ByVal TimeFrameName As String = "")
            Dim TimeFrameInfo As QDAPI.Estimate.SetOfFieldInfo
            Dim NewTimeFrameInfo As QDAPI.Estimate.SetOfFieldInfo
            Dim MaxSubPeriods As Integer
            Dim OldFieldValuesForDisplay(,) As String
            Dim NewFieldValuesForDisplay(,) As String

            If NumberOfMainPeriods > 0 And TimeFrameName <> "" Then
                TimeFrameInfo = estimate.GetSetOfFieldInfo(TimeFrameName.ToUpper)
                MaxSubPeriods = 0
                ' Pairs not listed here leave MaxSubPeriods at 0, and then no upper cap applies.
                Select Case TimeFrameInfo.MainPeriod
                    Case QDAPI.EPeriod.Year
                        Select Case TimeFrameInfo.SubPeriod
                            Case QDAPI.EPeriod.Half
                                MaxSubPeriods = 7
                            Case QDAPI.EPeriod.Minute
                                MaxSubPeriods = 75
                        End Select
                    Case QDAPI.EPeriod.Half
                        Select Case TimeFrameInfo.SubPeriod
                            Case QDAPI.EPeriod.Quarter
                                MaxSubPeriods = 18
                            Case QDAPI.EPeriod.Month
                                MaxSubPeriods = 6
                            Case QDAPI.EPeriod.Minute
                                MaxSubPeriods = 75
                        End Select
                    Case QDAPI.EPeriod.Quarter
                        Select Case TimeFrameInfo.SubPeriod
                            Case QDAPI.EPeriod.Month
                                MaxSubPeriods = 25
                            Case QDAPI.EPeriod.Minute
                                MaxSubPeriods = 75
                        End Select
                    Case QDAPI.EPeriod.Month
                        Select Case TimeFrameInfo.SubPeriod
                            Case QDAPI.EPeriod.Day
                                MaxSubPeriods = 2
                            Case QDAPI.EPeriod.Minute
                                MaxSubPeriods = 75
                        End Select
                    Case QDAPI.EPeriod.Week
                        Select Case TimeFrameInfo.SubPeriod
                            Case QDAPI.EPeriod.Day
                                MaxSubPeriods = 10
                            Case QDAPI.EPeriod.Minute
                                MaxSubPeriods = 75
                        End Select
                    Case QDAPI.EPeriod.Day
                        Select Case TimeFrameInfo.SubPeriod
                            Case QDAPI.EPeriod.Minute
                                MaxSubPeriods = 75
                        End Select
                End Select

                ' The clone is changed instead of the original, so the old and new info can be
                ' compared below before anything is saved.
                NewTimeFrameInfo = TimeFrameInfo.Clone
                NewTimeFrameInfo.Periods = NumberOfMainPeriods

                ' The requested count is clamped to the cap for this main/sub period pair when one
                ' is listed, with a floor of 2. For Quarter/Month, 40 becomes 25 and 1 becomes 2.
                If MaxSubPeriods > 0 AndAlso NewTimeFrameInfo.Periods > MaxSubPeriods Then
                    NewTimeFrameInfo.Periods = MaxSubPeriods
                ElseIf NewTimeFrameInfo.Periods < 2 Then
                    NewTimeFrameInfo.Periods = 2
                End If

                ' Header texts are built for both the old and the new layout; comparing their
                ' upper bounds shows whether the change removes periods.
                OldFieldValuesForDisplay = QDAPI.SetPlannerCols.GetTextValuesForRow(TimeFrameInfo, Common.EShowInHeader.FieldName)
                NewFieldValuesForDisplay = QDAPI.SetPlannerCols.GetTextValuesForRow(NewTimeFrameInfo, Common.EShowInHeader.FieldName)

                If NewFieldValuesForDisplay.GetUpperBound(0) < OldFieldValuesForDisplay.GetUpperBound(0) Then
                    'Check if last periods contain values
                    Using CountCommand As New SQLite.SQLiteCommand("Select count(*) from DataMinutesPLDetail where SetOfFields  = @SetOfFields AND Position > " & NewFieldValuesForDisplay.GetUpperBound(0), estimate.EstimateConnection)
                    CountCommand.Parameters.AddWithValue("@SetOfFields", TimeFrameName.ToUpper)
                    If CInt(CountCommand.ExecuteScalar()) > 0 Then
                        If MsgBox(My.Resources.DecreasingNrOfPeriods, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then
                            Exit Sub
                        End If
                    End If
                    End Using
                End If

                estimate.SetSetOfFieldInfo(TimeFrameName.ToUpper, NewTimeFrameInfo, True)
            Else

                Dim _view As New frmEditNrOfPositions(estimate, wbView.ActiveWorksheet.Cells("IV4").Text)
                _view.Location = Cursor.Position
                _view.ShowDialog()
                _view.Dispose()
            End If
            AdaptDisplayReference()
            Initialize(False)
        End Sub

#End Region

    End Class


End Namespace
