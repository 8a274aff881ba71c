' Inserts report columns into the WBS report sheet, either by copying an expanded WBS column or by
' building them from a breakdown field chosen in a dialog. Both public entry points first check
' the selection for merged headers, then show a field dialog. They then reset the undo stack and
' call the shared worker between BeginUpdate and EndUpdate. After it, they refresh the column
' tables, the native titles and the user-column values for the report type. The worker inserts
' columns in the report sheet and in five page-break sheets whose columns sit 26 to the left,
' writes header rows 0 and 6 to 9, formats each column and deletes columns it did not use.
Option Strict Off
Option Explicit On

Imports SpreadsheetGear
Imports SpreadsheetGear.Data
Imports SpreadsheetGear.Advanced.Cells
Imports Microsoft
Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Windows.Forms
Imports QdvEditorConnector
Imports MelneRia
Imports QDAPI
Imports LorsaTro.ManagementBridge

Namespace Quick_Devis.NET
Partial Public Class clReportsWBS
    Inherits clReports
    Implements MelneRia.IEditColumns

    Friend Overrides Sub InsertColumnsFromWBS()
        ' The dictionary holds only the selected column and is used only by the merged-header
        ' check.
        Dim ListOfInsertedCols As Dictionary(Of Integer, Boolean) = New Dictionary(Of Integer, Boolean)
        ListOfInsertedCols.Add(wbView.RangeSelection.Column, True)

        ' Nothing is inserted when the selected column crosses a merged header.
        If CheckIfMergedInHeaders(ListOfInsertedCols) Then
            Exit Sub
        End If

        ' The dialog runs in report mode and returns the expanded column to copy and the progress
        ' level.
        Dim formField As New frmEnterWBSField(Estimate, frmEnterWBSField._Usage.ForReport, ExpandedWorksheet)
        If formField.ShowDialog <> System.Windows.Forms.DialogResult.OK Then
            Exit Sub
        End If

        Try
            wbView.BeginUpdate()

            ' The undo stack is reset before any sheet change, so the insertion starts its own
            ' undo history.
            clUndo.InitUndoStack()

            ' These are positional arguments, so the dialog's BreakdownField fills the
            ' ExpandedWBSColumn parameter. The worker therefore takes its copy branch, with no
            ' field, no items and no reuse of the selection.
            InsertColumnswithbreakdown1("", "", Nothing, False, "", False, False, False, formField.BreakdownField, False, formField.ProgressLevel, "")
            ' Column tables are rebuilt after the worker has changed the header rows, before the
            ' titles and values are filled from them.
            FillColumnTables()
            NativeColumnTitles(False, False, True, 0, Nothing)

            ' Minutes reports, and WBS or call-off reports with detailed rows, fill user columns
            ' row by row. Other WBS or call-off reports reload them into the BoQ layout.
            Select Case ReportSettings.ReportType
                Case clReportSettings.ReportTypes.Minutes
                    FillUserColsInMinutes()
                Case clReportSettings.ReportTypes.WBS, clReportSettings.ReportTypes.CallOffContract
                    If ReportSettings.MustReportDetailedrows Then
                        FillUserColsInMinutes()
                    Else
                        LoadUserColsInBoQ(True)
                    End If
            End Select
        Catch ex As Exception
            ' A failed insert through a partly merged cell is recognised only by this message text
            ' and shown as a warning, not as an error.
            If ex.Message.Contains("Operation is not valid for a partial merged cell") Then
                MsgBox(My.Resources.InsertNotPossibleOnColumnWithPartialMergedCell_Report, MsgBoxStyle.Exclamation, My.Resources.General_Warning, Nothing)
            Else
                MyError(ex, True)
            End If
        Finally
            If Not formField Is Nothing Then formField.Dispose()
            ' EndUpdate sits in Finally so the view resumes drawing even when the insertion
            ' throws.
            wbView.EndUpdate()
        End Try
    End Sub
    ''' <summary>
    ''' Adds columns for a breakdown field the user picks, using the same steps as
    ''' InsertColumnsFromWBS except for the dialog and the worker's arguments.
    ''' </summary>
    Public Overrides Sub InsertColumnsWithBreakdown()
        Dim ListOfInsertedCols As Dictionary(Of Integer, Boolean) = New Dictionary(Of Integer, Boolean)
        ListOfInsertedCols.Add(wbView.RangeSelection.Column, True)

        If CheckIfMergedInHeaders(ListOfInsertedCols) Then
            Exit Sub
        End If

        ' Minutes reports take the generic column-insert form and return here. The breakdown
        ' dialog below is used only for other report types.
        If ReportSettings.ReportType = clReportSettings.ReportTypes.Minutes Then
            If WbkViewColumns.CheckIsColumnsInsertAllowed(wbView.RangeSelection) = True Then
                Dim insertForm As New frmInsertColumns(Me, frmInsertColumns.InsertType.WithBreakdown, Nothing)
                ' The form is shown only when it has at least one name to offer, and it opens at
                ' the mouse position.
                If insertForm.ListByName.Count > 0 Then
                    insertForm.Location = System.Windows.Forms.Cursor.Position
                    insertForm.ShowDialog()
                End If
                insertForm.Dispose()
            End If
            Exit Sub
        End If
        ' When the report shows detailed rows, WBS-oriented fields are offered in the dialog
        ' (passed twice), and the choice is limited to AllowedFieldsInWBS.
        Dim FromWBS As Boolean = ReportSettings.MustReportDetailedrows
        Dim formField As New frmEnterMultipleField(Estimate, Nothing, False, FromWBS, FromWBS, _
                                                   False, True, False, False, True, AllowedFieldsInWBS)
        If formField.ShowDialog = System.Windows.Forms.DialogResult.OK Then

            Try
                wbView.BeginUpdate()

                clUndo.InitUndoStack()

                ' ExpandedWBSColumn and ReplaceCurrentSelection take their defaults (-1 and
                ' False), so the worker builds the columns from the field's column definition,
                ' with progress level 0.
                InsertColumnswithbreakdown1(formField.BreakdownField, formField.Field, formField.fieldItems, formField.MultipleCols, formField.ShownFieldName, _
                                    formField.UseUnitFieldInstead, formField.TakeWBSQuantityIntoAccount, _
                                    formField.CumulateInCoCReports, , , 0, formField.Flags)

                FillColumnTables()
                NativeColumnTitles(False, False, True, 0, Nothing)

                Select Case ReportSettings.ReportType
                    Case clReportSettings.ReportTypes.Minutes
                        FillUserColsInMinutes()
                    Case clReportSettings.ReportTypes.WBS, clReportSettings.ReportTypes.CallOffContract
                        If ReportSettings.MustReportDetailedrows Then
                            FillUserColsInMinutes()
                        Else
                            LoadUserColsInBoQ(True)
                        End If
                End Select
            Catch ex As Exception
                If ex.Message.Contains("Operation is not valid for a partial merged cell") Then
                    MsgBox(My.Resources.InsertNotPossibleOnColumnWithPartialMergedCell_Report, MsgBoxStyle.Exclamation, My.Resources.General_Warning, Nothing)
                Else
                    MyError(ex, True)
                End If
            Finally
                If Not formField Is Nothing Then formField.Dispose()
                wbView.EndUpdate()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Inserts enough columns at the selection for the field's items, writes their header rows, and
    ''' deletes any that end up unused. It leaves the sheet protected.
    ''' </summary>
    Private Sub InsertColumnswithbreakdown1(ByVal BreakdownField As String, ByVal Field As String, _
                                           ByVal FieldItems As List(Of String), ByVal MultipleColumns As Boolean, _
                                           ByVal ShownFieldName As String, ByVal UseUnitInstead As Boolean, _
                                           ByVal TakeWBSQuantityIntoAccount As Boolean, ByVal CumulateInCoCReports As Boolean, _
                                           Optional ByVal ExpandedWBSColumn As Integer = -1, _
                                           Optional ByVal ReplaceCurrentSelection As Boolean = False, Optional _
                                           ByVal ProgressLevel As Integer = 0, Optional ByVal Flags As String = "")

        ' A missing item list is treated as empty, so ItemsCount is still at least 1.
        If FieldItems Is Nothing Then FieldItems = New List(Of String)
        Dim ItemsCount As Integer = Max(FieldItems.Count, 1)
        Dim StringsItems As String = ""
        Dim colNames As New Dictionary(Of Integer, Integer)
        Dim i, MaxCols, FirstCol, LastCol As Integer
        Dim ws As SpreadsheetGear.IWorksheet
        ' In single-column mode all items are joined into one comma list, e.g. {"A","B"} gives
        ' "A,B", and only one column is needed.
        If MultipleColumns = False Then
            For Each s As String In FieldItems
                StringsItems = StringsItems & s & ","
            Next
            StringsItems = StringsItems.TrimEnd(",")
            ItemsCount = 1
        End If

        ' The map is keyed by column id. A breakdown-option field needs one column per position,
        ' which overrides the item count.
        Dim dicColsDef As Dictionary(Of String, ColumnDefiner) = estimate.GetColumnDefinitionMap(Estimate.View.All, True, "")
        If dicColsDef.ContainsKey(BreakdownField) Then
            Dim cd As ColumnDefiner = dicColsDef.Item(BreakdownField)
            If cd.FromWhichTable = FromWhichTableEnum.qdvBreakdownOption Then
                ItemsCount = cd.NrOfPositions
            End If
        End If

        Dim FirstColSel As Integer = wbView.RangeSelection.Column
        ' The selected columns count as reusable only when replacing; otherwise new columns go in
        ' at the selection.
        Dim SelectedColsCount = If(ReplaceCurrentSelection, wbView.RangeSelection.ColumnCount, 0)

        ' Column 0 is never used as an insertion point.
        If FirstColSel <> 0 Then
            ' i is the number of columns the header loop walks from FirstColSel, covering both
            ' reused and new columns.
            i = Max(ItemsCount, SelectedColsCount)
            ' MaxCols is the first column after the reused selection, which is where new columns
            ' are inserted.
            MaxCols = FirstColSel + SelectedColsCount
            FirstCol = -1
            LastCol = -1
            ws = wbView.ActiveWorksheet
            Unprotect()

            ' New columns are added only for items the reused selection cannot hold. Example: two
            ' selected columns starting at 30 and three items give FirstCol 32 and LastCol 32.
            If ItemsCount > SelectedColsCount Then
                ' The sheet may not grow past 1000 columns. In that case the worker exits before
                ' inserting anything.
                If MaxCol + ItemsCount - SelectedColsCount > 1000 Then
                    MsgBox(My.Resources.BoQ_Msg_NumberOfColumnsIsLimited, MsgBoxStyle.Exclamation, My.Resources.General_Warning, Nothing)
                    Exit Sub
                End If
                FirstCol = MaxCols
                LastCol = FirstCol + ItemsCount - SelectedColsCount - 1
                commandLauncher.ExcelInsertMergedCells(ws.Range(0, FirstCol, 0, LastCol).EntireColumn)
                ' Each page-break sheet gets the same columns, shifted 26 to the left, so the
                ' sheets stay aligned with the report sheet.
                commandLauncher.ExcelInsertMergedCells(clPageBreak.HeaderSheet.Range(0, FirstCol - 26, 0, LastCol - 26).EntireColumn)
                commandLauncher.ExcelInsertMergedCells(clPageBreak.NextSheet.Range(0, FirstCol - 26, 0, LastCol - 26).EntireColumn)
                commandLauncher.ExcelInsertMergedCells(clPageBreak.OptionSheet.Range(0, FirstCol - 26, 0, LastCol - 26).EntireColumn)
                commandLauncher.ExcelInsertMergedCells(clPageBreak.BottomSheet.Range(0, FirstCol - 26, 0, LastCol - 26).EntireColumn)
                commandLauncher.ExcelInsertMergedCells(clPageBreak.WBSBottomSheet.Range(0, FirstCol - 26, 0, LastCol - 26).EntireColumn)
                ' New columns are locked and made visible, whatever they took over from their
                ' neighbours.
                ws.Range(0, FirstCol, 0, LastCol).EntireColumn.Locked = True
                ws.Range(0, FirstCol, 0, LastCol).EntireColumn.Hidden = False
            End If

            ' now we must decide if the selected range can be reused or not 
            ' ---------------------------------------------------------------
            If ReplaceCurrentSelection Then
                ' Reuse pass: each selected column whose field (row 8) and item (row 9) match an
                ' unclaimed item is bound to it in colNames. This pass applies only in
                ' multiple-column mode.
                For j As Integer = FirstColSel To MaxCols - 1
                    Dim CellFieldName As String = ws.Cells(8, j).Text
                    Dim CellItemName As String = ws.Cells(9, j).Text
                    For k As Integer = 0 To FieldItems.Count - 1
                        If CellFieldName = Field And CellItemName = FieldItems.Item(k) And colNames.ContainsValue(k) = False And MultipleColumns Then
                            colNames.Add(j, k)
                            ' A reused column gets the new breakdown id in row 7. Row 6 holds the
                            ' letters U, W and C, which are added or removed to match the unit,
                            ' WBS-quantity and cumulate options.
                            ws.Cells(7, j).Value = BreakdownField
                            If UseUnitInstead = True Then
                                If Not ws.Cells(6, j).Text.Contains("U") Then
                                    ws.Cells(6, j).Value = ws.Cells(6, j).Text & "U"
                                End If
                            Else
                                If ws.Cells(6, j).Text.Contains("U") Then
                                    ws.Cells(6, j).Value = ws.Cells(6, j).Text.Replace("U", "")
                                End If
                            End If
                            If TakeWBSQuantityIntoAccount = True Then
                                If Not ws.Cells(6, j).Text.Contains("W") Then
                                    ws.Cells(6, j).Value = ws.Cells(6, j).Text & "W"
                                End If
                            Else
                                If ws.Cells(6, j).Text.Contains("W") Then
                                    ws.Cells(6, j).Value = ws.Cells(6, j).Text.Replace("W", "")
                                End If
                            End If
                            If CumulateInCoCReports = True Then
                                If Not ws.Cells(6, j).Text.Contains("C") Then
                                    ws.Cells(6, j).Value = ws.Cells(6, j).Text & "C"
                                End If
                            Else
                                If ws.Cells(6, j).Text.Contains("C") Then
                                    ws.Cells(6, j).Value = ws.Cells(6, j).Text.Replace("C", "")
                                End If
                            End If
                            Exit For
                        End If
                    Next
                Next
            End If

            ' From now we start by inserting to insert the unit item total columns. 
            ' If the insert is from the WBS, then we use the ExpandedColWBS to retrieve the data (level, number, reference, etc.)
            ' if not then we create each column from the begining
            ' ---------------------------------------------------------
            If ExpandedWBSColumn <> -1 Then
                ' Rows 0 to 9 of the expanded column are copied into the first new column, with
                ' row 12's formula going to the first data row. Its width is copied only when the
                ' source column is not hidden by zero width.
                ExpandedWBSWorksheet.Cells(0, ExpandedWBSColumn, 9, ExpandedWBSColumn).Copy(ws.Cells(0, FirstCol, 9, FirstCol), PasteType.All, PasteOperation.None, False, False)
                If ExpandedWBSWorksheet.Cells(0, ExpandedWBSColumn).ColumnWidth > 0 Then ' to maintain unit item total width
                    ExpandedWBSWorksheet.Cells(0, ExpandedWBSColumn, 9, ExpandedWBSColumn).Copy(ws.Cells(0, FirstCol, 9, FirstCol), PasteType.ColumnWidths, PasteOperation.None, False, False)
                End If
                ExpandedWBSWorksheet.Cells(12, ExpandedWBSColumn, 12, ExpandedWBSColumn).Copy(ws.Cells(FirstRowInExpanded, FirstCol, FirstRowInExpanded, FirstCol), PasteType.Formulas, PasteOperation.None, False, False)

                If ProgressLevel <> 0 Then
                    ' The progress level is appended to the id, with minus turned into underscore.
                    ' For example, level -2 turns "Cost" into "Cost$_2".
                    ws.Cells(7, FirstCol).Value = ws.Cells(7, FirstCol).Text & "$" & ProgressLevel.ToString.Replace("-", "_")
                    If ws.Cells(8, FirstCol).Text <> "" Then
                        ws.Cells(8, FirstCol).Value = ws.Cells(8, FirstCol).Text & "$" & ProgressLevel.ToString.Replace("-", "_")
                    End If
                    ' Row 0 marks the column kind. A progress column is marked as expanded, and
                    ' "Field" becomes "ExpandedField" so its field nature is kept.
                    If ws.Cells(0, FirstCol).Text = "Field" Then
                        ws.Cells(0, FirstCol).Value = "ExpandedField"
                    Else
                        ws.Cells(0, FirstCol).Value = "Expanded"
                    End If
                ElseIf ws.Cells(0, FirstCol).Text = "User" OrElse ProgressLevel <> 0 Then
                    ' A copied User column becomes Expanded for the top-down totals. It also does
                    ' for any id without the "_", "DESCRIPTION_" or "UNIT_" prefix whose row 8 has
                    ' no C.
                    Select Case ws.Cells(7, FirstCol).Text
                        Case "_TopDownHours", "_TopDownCostOfLabor", "_TopDownCostOfNonLabor", "_TopDownTotalCost"
                            ws.Cells(0, FirstCol).Value = "Expanded"
                        Case Else
                            If Not ws.Cells(7, FirstCol).Text.StartsWith("_") AndAlso _
                               Not ws.Cells(7, FirstCol).Text.StartsWith("Description".ToUpper & "_") AndAlso _
                               Not ws.Cells(7, FirstCol).Text.StartsWith("Unit".ToUpper & "_") AndAlso _
                               Not ws.Cells(8, FirstCol).Text.Contains("C") Then
                                ws.Cells(0, FirstCol).Value = "Expanded"
                            End If
                    End Select
                End If
            Else
                ' The breakdown field must be in the definition map here. Dictionary.Item throws
                ' otherwise, and the caller's Catch reports the error.
                Dim CC As ColumnDefiner = dicColsDef.Item(BreakdownField)

                Dim IsFirstInsert As Boolean = True

                ' When no column was inserted, because the selection was big enough, the headers
                ' are written to the active cell's column and that column is not treated as fresh.
                If FirstCol = -1 Then
                    FirstCol = wbView.ActiveCell.Column
                    LastCol = FirstCol
                    IsFirstInsert = False
                End If

                If FirstCol <> -1 Then
                    ' Row 0 kind and the codes in rows 8 and 9 depend on the field's source table,
                    ' and the first matching case wins. WBS user fields keep the dialog's flags.
                    If CC.FromWhichTableWBS = FromWhichTableEnum.qdvUser Then 'Wbs_user fields
                        ws.Cells(0, FirstCol, 0, LastCol).Value = "User"
                        ws.Cells(9, FirstCol, 9, LastCol).Value = Flags
                        ws.Cells(8, FirstCol, 8, LastCol).Value = "C"
                    ElseIf CC.FromWhichTable = FromWhichTableEnum.qdvPosition OrElse CC.ColumnId = "WBS_Level" Then 'Poste fields
                        ws.Cells(0, FirstCol, 0, LastCol).Value = "User"
                        ws.Cells(9, FirstCol, 9, LastCol).Value = "MT"
                        ws.Cells(8, FirstCol, 8, LastCol).Value = "C"
                    ElseIf CC.WBSOrientedReturnField Then 'Wbs_internaltable fields
                        ws.Cells(0, FirstCol, 0, LastCol).Value = "User"
                        ws.Cells(9, FirstCol, 9, LastCol).Value = Flags
                        ws.Cells(8, FirstCol, 8, LastCol).Value = "CE"
                    Else
                        If CC.FromWhichTable = FromWhichTableEnum.qdvArticle OrElse CC.FromWhichTable = FromWhichTableEnum.qdvChapter Then
                            ' Article or chapter fields with sum type 4, 5 or 6, or sum type 2
                            ' with no field, are User columns coded "m" and "CE". The jump skips
                            ' the Field setup below.
                            If CC.SumType = 6 OrElse CC.SumType = 4 OrElse CC.SumType = 5 OrElse (CC.SumType = 2 AndAlso Field = "") Then 'Wbs_Article / WBS_Chapiter
                                ws.Cells(0, FirstCol, 0, LastCol).Value = "User"
                                ws.Cells(9, FirstCol, 9, LastCol).Value = "m"
                                ws.Cells(8, FirstCol, 8, LastCol).Value = "CE"
                                GoTo forcolname
                            End If
                        End If
                        ' Any other field becomes a Field column with rows 8 and 9 cleared. A
                        ' reused column already marked Field keeps its rows.
                        If IsFirstInsert OrElse Not ws.Cells(0, FirstCol, 0, LastCol).Value = "Field" Then
                            ws.Cells(0, FirstCol, 0, LastCol).Value = "Field"
                            ws.Cells(9, FirstCol, 9, LastCol).Value = ""
                            ws.Cells(8, FirstCol, 8, LastCol).Value = ""
                        End If
                    End If
                End If
forcolname:
                ' Tables are refreshed so the header loop sees the kinds just written.
                FillColumnTables()

                ' Header loop: each column not bound in the reuse pass takes the first unclaimed
                ' item. With no field, every column takes item 0.
                For j As Integer = FirstColSel To FirstColSel + i - 1
                    If Not colNames.ContainsKey(j) Then
                        ' k runs one past the last item, so an empty list still gives one pass.
                        ' With items, the ElseIf exits on the last index, so k never reaches
                        ' Count.
                        For k As Integer = 0 To FieldItems.Count
                            If Field = "" OrElse Not colNames.ContainsValue(k) Then
                                Select Case CC.ColumnId
                                    ' These internal WBS ids are stored in row 7 unchanged.
                                    Case "WBS_InternalQuantity", "WBS_InternalQuantityOptions", "WBS_IsOption", "WBS_HexIndex", "WBS_Level", "WBS_IsAMinute", "WBS_ByTotal"
                                        ws.Cells(7, j).Value = CC.ColumnId
                                    Case Else
                                        ' Ids with a WBS_, DESCRIPTION_ or UNIT_ prefix are set up
                                        ' as User columns coded "BMT" and "C".
                                        If CC.ColumnId.StartsWith("WBS_") OrElse _
                                           CC.ColumnId.StartsWith("Description".ToUpper & "_") OrElse _
                                           CC.ColumnId.StartsWith("Unit".ToUpper & "_") Then
                                            ws.Cells(0, j).Value = "User"
                                            ws.Cells(9, j).Value = "BMT"
                                            ws.Cells(8, j).Value = "C"
                                        End If
                                        If CC.ColumnId.StartsWith("WBS_") Then
                                            ' The WBS_ prefix is cut down to an underscore, e.g.
                                            ' "WBS_Foo" becomes "_Foo". Only columns keeping their
                                            ' plain id get the U, W and C letters in row 6.
                                            ws.Cells(7, j).Value = CC.ColumnId.Replace("WBS_", "_")
                                        Else
                                            ws.Cells(7, j).Value = CC.ColumnId
                                            If UseUnitInstead = True Then
                                                If Not ws.Cells(6, j).Text.Contains("U") Then
                                                    ws.Cells(6, j).Value = ws.Cells(6, j).Text & "U"
                                                End If
                                            Else
                                                If ws.Cells(6, j).Text.Contains("U") Then
                                                    ws.Cells(6, j).Value = ws.Cells(6, j).Text.Replace("U", "")
                                                End If
                                            End If
                                            If TakeWBSQuantityIntoAccount = True Then
                                                If Not ws.Cells(6, j).Text.Contains("W") Then
                                                    ws.Cells(6, j).Value = ws.Cells(6, j).Text & "W"
                                                End If
                                            Else
                                                If ws.Cells(6, j).Text.Contains("W") Then
                                                    ws.Cells(6, j).Value = ws.Cells(6, j).Text.Replace("W", "")
                                                End If
                                            End If
                                            If CumulateInCoCReports = True Then
                                                If Not ws.Cells(6, j).Text.Contains("C") Then
                                                    ws.Cells(6, j).Value = ws.Cells(6, j).Text & "C"
                                                End If
                                            Else
                                                If ws.Cells(6, j).Text.Contains("C") Then
                                                    ws.Cells(6, j).Value = ws.Cells(6, j).Text.Replace("C", "")
                                                End If
                                            End If
                                        End If
                                End Select
                                FormatColumn(ws, j, CC)

                                ' For a field, row 8 holds the field name and row 9 the item, or
                                ' the comma list in single-column mode. The leading apostrophe
                                ' keeps row 9 as text.
                                If Field <> "" Then
                                    Dim FieldItemValue As String = FieldItems.Item(k)
                                    If MultipleColumns = False Then
                                        FieldItemValue = StringsItems
                                    End If
                                    ws.Cells(8, j).Value = Field
                                    ws.Cells(9, j).Value = "'" & FieldItemValue
                                ElseIf ws.Cells(0, j).Value = "Field" Then
                                    ws.Cells(9, j).Value = ""
                                    If CC.FromWhichTable = FromWhichTableEnum.qdvBreakdownOption Then
                                        ' Breakdown-option columns store their position offset in
                                        ' row 8, so the third column from FirstColSel gets 2.
                                        ws.Cells(8, j).Value = j - FirstColSel
                                    Else
                                        ws.Cells(8, j).Value = ""
                                    End If
                                End If
                                ' Recording the column marks both it and its item as used, so
                                ' later columns take the next item.
                                colNames.Add(j, k)
                                Exit For
                            ElseIf k >= FieldItems.Count - 1 Then
                                Exit For
                            End If
                        Next
                    End If
                Next

                ' Columns that got no item are deleted from right to left, so each deletion leaves
                ' the indexes still to visit unchanged.
                For k As Integer = FirstColSel + i - 1 To FirstColSel Step -1
                    If Not colNames.ContainsKey(k) Then
                        ' The page-break sheets lose their matching column (k - 26) only when the
                        ' deletion in the expanded sheet reports success.
                        If commandLauncher.ExcelDeleteSpecialMergedCells(ExpandedWorksheet.Cells(0, k).EntireColumn) Then
                            commandLauncher.ExcelDeleteMergedCells(clPageBreak.HeaderSheet.Cells(0, k - 26).EntireColumn)
                            commandLauncher.ExcelDeleteMergedCells(clPageBreak.NextSheet.Cells(0, k - 26).EntireColumn)
                            commandLauncher.ExcelDeleteMergedCells(clPageBreak.OptionSheet.Cells(0, k - 26).EntireColumn)
                            commandLauncher.ExcelDeleteMergedCells(clPageBreak.BottomSheet.Cells(0, k - 26).EntireColumn)
                            commandLauncher.ExcelDeleteMergedCells(clPageBreak.WBSBottomSheet.Cells(0, k - 26).EntireColumn)
                        End If
                    End If
                Next
            End If
            ' Protection removed at the start is restored once all columns are written. The exit
            ' on the column limit returns before this point.
            Protect()
        End If
    End Sub

End Class
End Namespace
