' Part of clNomen that writes pasted or deleted values into the nomenclature grid, refreshes
' edited rows from their minutes, copies cells to the clipboard, and carries out the column
' operations behind IEditColumns. PasteCell2 walks every selected row and writes the given fields
' through clUndo inside one transaction, with the branch chosen by row kind. After each row,
' UpdateSheet rebuilds that row, and any failed rebuild sets the shared RePaintNeeded flag, which
' PasteCell2 clears once it has repainted the whole view. Most column operations hand the work to
' WbkViewColumns inside an undo transaction that is rolled back on error, and repaint only when
' the helper reports a reload. ColumnsRemove and ColumnsPaste both pass the shared ColumnsToPaste
' field to that helper.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.OleDb
Imports QDAPI
Imports Microsoft.Office.Interop
Imports System.Linq
Imports System.Text.RegularExpressions
Imports System.Drawing
Imports Microsoft.VisualBasic.PowerPacks
Imports Ixdaza.CommonApi
Imports SpreadsheetGear
Imports MelneRia
Imports LorsaTro.Common
Imports Ixdaza.UserApi
Imports IXDAZA_AnalyticsDB
Imports Ixdaza.MacroApi
Imports LorsaTro.WorkbookView

Namespace Quick_Devis.NET
    Partial Public Class clNomen
        Implements IEditColumns

        ''' <summary>
        ''' Shared by ColumnsRemove and ColumnsPaste, which both hand it to WbkViewColumns; nothing
        ''' else in this class reads or writes it.
        ''' </summary>
        Private ColumnsToPaste() As String

        ''' <summary>
        ''' Writes fields to the minute or minutes behind each selected row under the undo label
        ''' transaction, then removes formulas for ColumnId. DifferentiatorForArticles and
        ''' IsHostingOriented decide whether a group row is written once per task reference or with
        ''' one multiple write. There is no Catch, so an exception leaves the transaction open and
        ''' propagates to the caller after EndUpdate runs.
        ''' </summary>
        Private Sub PasteCell2(ByVal fields As Dictionary(Of String, Object), ByVal transaction As String, ByVal ColumnId As String, ByVal DifferentiatorForArticles As Boolean,
                               ByVal IsHostingOriented As Boolean)
            Try
                wbView.BeginUpdate()
                ' Passes the selected row span; a selection starting at row 5 with RowCount 3
                ' gives rows 5 to 7, the same span the loop below covers.
                HandleRefreshButton(fields, wbView.RangeSelection.Row, wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1)
                clUndo.BeginTransaction(transaction, GetPositionInfo(), False)
                ' Only reset on a row whose LineNumber is 1, so later rows of the same minute line
                ' inherit the value. Example: a first row with RowCount 3 sets it False, and a
                ' following row with RowCount 1 is then skipped by the individual-line branches.
                Dim firstvalid As Boolean = True
                ' True only when the xlDateInFormula calculation flag is not set.
                Dim dateinformat As Boolean = Not estimate.CalculationFlags.GetFlag(clCalculationFlags.FL.xlDateInFormula)
                For Row As Integer = wbView.RangeSelection.Row To wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1
                    Dim ti As String = ""
                    Dim L As Integer = 0
                    ' The first row of a minute line decides firstvalid for the rest of that line.
                    If Cells(Row, COL_Nomen_LineNumber).Number = 1 Then
                        'First row of a minute line:
                        If Cells(Row, COL_Nomen_RowCount).Number > 1 Then
                            'Group - description row
                            firstvalid = False
                        Else
                            'Individual - description row
                            firstvalid = True
                        End If
                    End If
                    ' Rows with LineExpansion 2 are written under the fixed placeholder task id
                    ' assigned below, unless the view is hosting-oriented; those rows then fall
                    ' through to the ordinary individual or group branches.
                    If Cells(Row, COL_NOMEN_Minutes_LineExpansion).Number = 2 AndAlso Not IsHostingOriented Then
                        '==========================================================================
                        'This is either a subsequent row in a virtual expanded group- or individual row definition, or a row in an expanded group definition 
                        'containing only virtual row definitions (expanded group definitions with only real rows are handled later through text variables 
                        ' and certainly not like this as it would delete entire minutes);
                        ti = "YYYYYYYYYYYYYYYYYYYYYYYY"
                        ' The placeholder individual row uses the minutes base line number; the
                        ' ordinary individual branch below uses COL_Nomen_BaseLineNumber instead.
                        If Cells(Row, COL_Nomen_RowCount).Number = 1 Then
                            'individual line
                            If Not firstvalid Then
                                Continue For
                            Else
                                ' Skipping happens above, so only rows reached through an
                                ' individual first row are written here.
                                L = Cells(Row, COL_NOMEN_Minutes_BaseLineNumber).Number
                                'dateinfo param is actually only a dateindex, but this one is only to be used for a group!
                                clUndo.WriteRowInfo(fields, ti, L, dateinformat, False, NeedsRefresh, True)
                                QDAPI.Comments.RemoveFormula(ti, L, estimate, ColumnId)
                            End If
                        Else
                            'group definition - Only remove formulas, leave rows to keep because refreshing would now not be possible anymore
                            '---------------------------------------------------------------------------------------------------------------------
                            Dim TaskreferencesForReplace() As QDAPI.Estimate.TaskReference = taskreferences(Row).Values.ToArray
                            Dim LinenumbersAlready As New List(Of Integer)
                            For Each taskref As QDAPI.Estimate.TaskReference In TaskreferencesForReplace
                                'This is a minute in a detail task being displayed in the Wbs, virtually expanded:
                                If Not LinenumbersAlready.Contains(taskref.BaseLineNumber) Then
                                    clUndo.WriteRowInfo(fields, ti, taskref.BaseLineNumber, dateinformat, False, NeedsRefresh, True)
                                    LinenumbersAlready.Add(taskref.BaseLineNumber)
                                End If
                            Next
                            ' Formulas are removed for all references of the group at once,
                            ' including those whose base line was deduplicated above.
                            QDAPI.Comments.RemoveFormula(TaskreferencesForReplace, estimate, ColumnId)
                        End If
                    ElseIf Cells(Row, COL_Nomen_RowCount).Number = 1 Then
                        ' A single-row entry that follows a group description row (firstvalid
                        ' False) is not written.
                        If Not firstvalid Then
                            Continue For
                        End If
                        '==========================================================================
                        ' individual line
                        ti = Cells(Row, COL_Nomen_RowId).Text
                        ' Task id and line number come from the row's hidden id and base line
                        ' columns.
                        L = Cells(Row, COL_Nomen_BaseLineNumber).Number
                        'dateinfo param is actually only a dateindex, but this one is only to be used for a group!
                        clUndo.WriteRowInfo(fields, ti, L, dateinformat, False, NeedsRefresh, True)
                        QDAPI.Comments.RemoveFormula(ti, L, estimate, ColumnId)
                    Else
                        '==========================================================================
                        'This is a group replace, including the empty rows. 
                        Dim TaskreferencesForReplace() As QDAPI.Estimate.TaskReference = taskreferences(Row).Values.ToArray

                        '----------------------------------------------------------------------------------------------
                        'Remark: The way pasting is handled is not fully satisfactory. However no fundamental change is done for the time being. 
                        'Ideally, we should know in each situation: *) If this is a paste or *) If this is a user change (one cell or cut a number of cells).
                        'In case of paste, we should check the state of DifferentiatorForArticles in UpdateSingleRow; in case of a user change this should 
                        'not be done. 
                        '----------------------------------------------------------------------------------------------
                        'If DifferentiatorForArticles and user changes a number of cells, then a write per minute has to be done because UpdateSingleRow 
                        ' will create a new article and change the article number of all minutes!
                        '-------------------------------------------------------------------------------
                        'In all other cases (key and cut deletions of a cel and paste) fields will be same for all Minutes; 
                        'A single call to SetNomData is sufficient!
                        If Cells(Row, wbView.ActiveCell.Column).Text = "~" Or Not DifferentiatorForArticles Or IsHostingOriented Then 'in case of user change of a number of cells
                            '-------------------------------------------------------------------------------
                            For Each taskref As QDAPI.Estimate.TaskReference In TaskreferencesForReplace
                                ' Reached when the active column's cell in this row shows "~",
                                ' when the differentiator is off, or in a hosting-oriented view;
                                ' each task reference is written separately with its own task
                                ' index and line number.
                                clUndo.WriteRowInfo(fields, taskref.Taskindex, taskref.Linenumber, dateinformat, False, NeedsRefresh, True)
                            Next
                        Else 'this is in case of a paste
                            ' Paste case with the differentiator on: one call receives every task
                            ' reference of the group.
                            clUndo.WriteRowInfoMultiple(fields, TaskreferencesForReplace, dateinformat, NeedsRefresh, True)
                        End If
                        QDAPI.Comments.RemoveFormula(TaskreferencesForReplace, estimate, ColumnId)
                    End If
                    ' Rebuilds the row after the write; a failure only sets RePaintNeeded, which
                    ' is handled once after the loop instead of per row.
                    UpdateSheet(Row)
                Next Row
                ' Committed only after every row, so all writes of this paste fall into the one
                ' transaction opened before the loop.
                clUndo.CommitTransaction(Nothing)
                ' The user is warned, and the flag is cleared before RepaintView so a later paste
                ' does not repaint again.
                If RePaintNeeded Then
                    MsgBox(My.Resources.Resources.Nomen_Msg_NomenclaturesWillBeRepainted, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                    RePaintNeeded = False
                    RepaintView(False, True, False)
                End If
                AdaptRibbon()
            Finally
                ' Runs even when an exception escapes, so the view is never left in update mode.
                wbView.EndUpdate()
            End Try
        End Sub

        ''' <summary>
        ''' Clears the selected cells by pasting an empty value through PasteCell. With cut, the
        ''' selection is first copied by the SpreadsheetGear command. Date columns receive the date
        ''' built from Julian day 2415020.5 instead of an empty text. The result is always True.
        ''' </summary>
        Friend Function delete(ByVal cut As Boolean) As Boolean
            Dim result = True
            Select Case RangeType(Nothing)
                ' Row selections in the grid or header match the empty cases below and change
                ' nothing.
                Case TypeOfRange.CellInNomenclatures, TypeOfRange.CellsForCopyDown
                    If cut Then
                        Dim c1 As New SpreadsheetGear.Commands.CommandRange.Copy(wbView.RangeSelection)
                        wbView.ActiveCommandManager.Execute(c1)
                    End If
                    Dim dt As New DataObject
                    ' The format is taken from the active cell's column only, so a multi-column
                    ' selection gets the value chosen for that one column.
                    If VarColsNomen(VarInfoOnPosition(wbView.ActiveCell.Column).ColumnID).FieldFormat = FieldFormat.Date Then
                        dt.SetData(DataFormats.Text, QDAPI.Common.DateTimeFromJulianDay(2415020.5, 0).ToString)
                    Else
                        dt.SetData(DataFormats.Text, "")
                    End If
                    ' The undo label is the delete text formatted with an empty argument.
                    PasteCell(dt, String.Format(My.Resources.Resources.Undo_Delete, ""), True)

                Case TypeOfRange.RowsInNomenclatures
                Case TypeOfRange.RowsInHeader
            End Select
            Return result
        End Function

        ''' <summary>
        ''' Refresh is chosen by RowCount: 1 means single-row refresh, more means group refresh
        ''' followed by re-expanding the group's rows. RePaintNeeded is set when a refresh does not
        ''' return 1 or an expand returns -1.
        ''' </summary>
        Friend Sub UpdateSheet(ByVal Row As Integer)
            'This subroutine refreshes the data in a row in a normal action database/sheet, redoing a variable part of the link between
            ' database and sheet.
            ' The variable part consists in the articles when the action database contains more than one link between a task and a piece of work.
            'This subroutine handles the update in a row in a mainsheet and takes care, if the action database has more than one link between a task and work,
            'the increase of the group size.

            Try
                wbView.BeginUpdate()
                frmEstimate.UnprotectBOQ()
                Dim AddOrRefresh As AddType
                If Cells(Row, COL_Nomen_RowCount).Number = 1 Then
                    AddOrRefresh = AddType.RefreshSingleRow
                Else
                    AddOrRefresh = AddType.RefreshGroupRow
                End If
                ' Hyperlinks of the whole row are removed before the row is rebuilt from its
                ' minutes.
                CommonUtility.DeleteHyperlinks(wsheet.Cells(Row, 0).EntireRow)
                ' AndAlso means the group expand below runs only after the group refresh returned
                ' 1.
                If AddRowsFromMinutes(ActualTaskIndex, Row, AddOrRefresh, False, 0) <> 1 Then
                    RePaintNeeded = True
                ElseIf Cells(Row, COL_Nomen_RowCount).Number > 1 AndAlso AddRowsFromMinutes(ActualTaskIndex, Row + 1, AddType.Expand, False, Cells(Row, COL_Nomen_RowCount).Number) = -1 Then
                    RePaintNeeded = True
                End If
                If Not RePaintNeeded Then
                    Dim DetailStartrow As Integer = Row
                    ' A LineNumber 2 row belongs to a virtually expanded group, so its parent row
                    ' must also be rebuilt. The loop walks upward and relies on a LineNumber 1 row
                    ' existing above.
                    If Cells(Row, COL_Nomen_LineNumber).Number = 2 Then
                        'This is a row in a virtually expanded group definition
                        While Cells(DetailStartrow, COL_Nomen_LineNumber).Number <> 1
                            DetailStartrow -= 1
                        End While
                        ' When the start row's first cell shows the plus symbol,
                        ' ExpandOrCollapseRow is called with False before the group is refreshed.
                        If Cells(DetailStartrow, 0).Text = My.Resources.Resources.General_SymbolPlus Then
                            ExpandOrCollapseRow(DetailStartrow, False)
                        End If
                        If AddRowsFromMinutes(ActualTaskIndex, DetailStartrow, AddType.RefreshGroupRow, False, 0) <> 1 Then
                            RePaintNeeded = True
                        End If
                        If Not RePaintNeeded Then
                            ' Re-expansion runs only for LineExpansion 2 rows or rows whose first
                            ' cell is not light gray.
                            If Cells(Row, COL_NOMEN_Minutes_LineExpansion).Number = 2 OrElse wsheet.Cells(Row, 0).Interior.Color <> Colors.LightGray Then
                                If AddRowsFromMinutes(ActualTaskIndex, DetailStartrow + 1, AddType.Expand, False, Cells(DetailStartrow, COL_Nomen_RowCount).Number) = -1 Then
                                    RePaintNeeded = True
                                End If
                            End If
                        End If
                    End If
                End If
                ' The overview panel follows the active cell, so it is refilled only when the
                ' rebuilt row is that row.
                If Row = wbView.ActiveCell.Row Then
                    FillOverview()
                End If
            Catch ex As Exception
                ' Errors are reported and swallowed, and sheet protection and update mode are
                ' restored in Finally.
                MyError(ex, True)
            Finally
                frmEstimate.ProtectBOQ()
                wbView.EndUpdate()
            End Try
        End Sub

        ''' <summary>
        ''' Copies the selection with the SpreadsheetGear copy command. For a single cell in the
        ''' TaskInGantt column, it rebuilds the clipboard with every existing format plus a
        ''' "GanttImage" entry holding the task's Gantt data.
        ''' </summary>
        Friend Sub CopyCell()
            Clipboard.Clear()
            Dim c1 As New SpreadsheetGear.Commands.CommandRange.Copy(wbView.RangeSelection)
            wbView.ActiveCommandManager.Execute(c1)
            If wbView.RangeSelection.CellCount = 1 Then
                Dim col As String = VarInfoOnPosition(wbView.RangeSelection.Column).ColumnID
                If VarColsNomen(col).ColumnId = "TaskInGantt" Then
                    Dim dt As New DataObject
                    Dim cbdata As DataObject = CType(Clipboard.GetDataObject, DataObject)
                    'Current Clipboard data will also be placed in dataobject so that pasting other formats will not get lost
                    For Each format As String In cbdata.GetFormats
                        ' The new DataObject replaces the clipboard, so every format already there
                        ' is copied across first.
                        dt.SetData(format, cbdata.GetData(format))
                    Next
                    'Also extra information specific for this image (enhanced copy/paste)
                    Dim GanttInfo As QDAPI.GanttImage = estimate.GetRowInfoGantt(GetTaskId(wbView.ActiveCell.Row), GetLineNr(wbView.ActiveCell.Row))
                    Dim extra As New clClipBoardGanttImage(GanttInfo)
                    ' Gets or registers the named custom format; the same name must be used when
                    ' reading it back on paste.
                    Dim frmt As System.Windows.Forms.DataFormats.Format = DataFormats.GetFormat("GanttImage")
                    dt.SetData(frmt.Name, extra)
                    Clipboard.SetDataObject(dt)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Combines the user profiles of all selected columns: it starts from the defaults, and any
        ''' column that lacks a right clears it. Two columns where one is not Editable give Editable
        ''' False. Columns without position info are ignored, so an empty selection returns the
        ''' defaults.
        ''' </summary>
        Private Function GetColumnProfile() As UserProfile.Profile
            Dim colprofile As New UserProfile.Profile
            colprofile.SetDefault()
            For Each r As SpreadsheetGear.IRange In wbView.RangeSelection.Areas
                For col As Integer = r.Column To r.Column + r.ColumnCount - 1
                    If VarInfoOnPosition.ContainsKey(col) Then
                        Dim p As UserProfile.Profile = frmEstimate.clUserProfile.GetColumnProfile(TabID, VarInfoOnPosition(col).ColumnID, "", "")
                        If Not p.Editable Then colprofile.Editable = False
                        If Not p.Visible Then colprofile.Visible = False
                        If Not p.RowHandling Then colprofile.RowHandling = False
                        If Not p.Formatting Then colprofile.Formatting = False
                    End If
                Next
            Next
            Return colprofile
        End Function

        ''' <summary>
        ''' Column selections change each column's stored back color. Header selections change the
        ''' task color of the current view. Every change is gated by a formatting right, and
        ''' RepaintView runs afterwards in every case, including errors and other selection types.
        ''' </summary>
        Friend Sub ColumnBackground(ByVal bgColor As System.Drawing.Color)
            frmEstimate.UnprotectBOQ()
            Try
                Select Case RangeType(Nothing)
                    Case TypeOfRange.Columns
                        ' GetColumnProfile is False when any selected column forbids formatting,
                        ' and then no column is changed.
                        If GetColumnProfile.Formatting Then
                            clUndo.BeginTransaction("", Nothing, False)
                            For Each r As SpreadsheetGear.IRange In wbView.RangeSelection.Areas
                                For col As Integer = r.Column To r.Column + r.ColumnCount - 1
                                    ' A selected column without position info is skipped.
                                    If Not VarInfoOnPosition.ContainsKey(col) Then Continue For
                                    Dim cdef As QDAPI.ColumnDefiner = VarColsNomen(VarInfoOnPosition(col).ColumnID)
                                    ' Color.Empty is stored as white.
                                    cdef.BackColor = If(bgColor = System.Drawing.Color.Empty, System.Drawing.Color.White, bgColor)
                                    ' Each column definition is saved to the estimate for
                                    ' ViewForColumnDefs inside the transaction.
                                    estimate.SetColumnDefinition(ViewForColumnDefs, cdef, False, True, "", True)
                                Next col
                            Next

                            clUndo.CommitTransaction(Nothing)
                        End If

                    ' The color is kept as ARGB both on the form and in the estimate information
                    ' under a key specific to the view, and is applied at once to that view's tab
                    ' backgrounds.
                    Case TypeOfRange.CellInHeader, TypeOfRange.RowsInHeader
                        Select Case ViewType
                            Case ViewType.WBS
                                If frmEstimate.clUserProfile.GetTabProfile("N", False).Formatting Then
                                    clUndo.BeginTransaction("", Nothing, False)
                                    frmEstimate.NomenclaturesTaskColor = bgColor.ToArgb
                                    estimate.SetInformation("NomenclaturesTaskColor", bgColor.ToArgb, "", True, True)
                                    frmEstimate.TabPage4.BackColor = bgColor
                                    frmEstimate.TabRightNomen.BackColor = bgColor
                                    clUndo.CommitTransaction(Nothing)
                                End If
                            Case ViewType.Planner
                                If frmEstimate.clUserProfile.GetSheetProfile("P", "", "", "", False).Formatting Then
                                    clUndo.BeginTransaction("", Nothing, False)
                                    frmEstimate.GanttTaskColor = bgColor.ToArgb
                                    estimate.SetInformation("GanttTaskColor", bgColor.ToArgb, "", True, True)
                                    frmEstimate.TabRightPlannerMinutes.BackColor = bgColor
                                    clUndo.CommitTransaction(Nothing)
                                End If
                            Case ViewType.Mirror
                                If frmEstimate.clUserProfile.GetSheetProfile("C", "", "", "", False).Formatting Then
                                    clUndo.BeginTransaction("", Nothing, False)
                                    frmEstimate.WBSMinutesTaskColor = bgColor.ToArgb
                                    estimate.SetInformation("WBSMinutesTaskColor", bgColor.ToArgb, "", True, True)
                                    frmEstimate.TabLeftMinutes.BackColor = bgColor
                                    clUndo.CommitTransaction(Nothing)
                                End If
                        End Select
                End Select
            Catch ex As Exception
                ' Whatever was set before the failure is undone as one transaction.
                clUndo.RollBackTransaction()
                MyError(ex, True)
            Finally
                frmEstimate.ProtectBOQ()
            End Try
            RepaintView(True, False, True)
        End Sub

        ''' <summary>
        ''' Returns Nothing when the helper throws, after reporting the error.
        ''' </summary>
        Public Function GetAllColumns() As SortedList(Of String, String) Implements IEditColumns.GetAllColumns
            Dim spvls As SortedList(Of String, String) = Nothing
            Try
                spvls = WbkViewColumns.GetAllColumns(VarColsNomen, False, False)
            Catch ex As Exception
                MyError(ex, True)
            End Try
            Return spvls
        End Function

        Friend Function GetAllSetOfFields() As SortedList(Of String, String)
            Dim spvls As SortedList(Of String, String) = Nothing
            Try
                spvls = WbkViewColumns.GetAllSetOfFields(VarColsNomen)
            Catch ex As Exception
                MyError(ex, True)
            End Try
            Return spvls
        End Function

        ''' <summary>
        ''' The private interface members only forward to the Friend methods, so both paths run the
        ''' same code.
        ''' </summary>
        Private Function IEditColumns_GetAllSetOfFields() As SortedList(Of String, String) Implements IEditColumns.GetAllSetOfFields
            Return GetAllSetOfFields()
        End Function

        Public Function GetInvisibleColumns() As SortedList(Of String, String) Implements IEditColumns.GetInvisibleColumns
            Dim spvls As SortedList(Of String, String) = Nothing
            Try
                spvls = WbkViewColumns.GetInvisibleColumns(VarColsNomen)
            Catch ex As Exception
                MyError(ex, True)
            End Try
            Return spvls
        End Function

        Friend Function GetInvisibleSetOfFields() As SortedList(Of String, String)
            Dim spvls As SortedList(Of String, String) = Nothing
            Try
                spvls = WbkViewColumns.GetInvisibleSetOfFields(VarColsNomen)
            Catch ex As Exception
                MyError(ex, True)
            End Try
            Return spvls
        End Function

        Private Function IEditColumns_GetInvisibleSetOfFields() As SortedList(Of String, String) Implements IEditColumns.GetInvisibleSetOfFields
            Return GetInvisibleSetOfFields()
        End Function

        ''' <summary>
        ''' ReLoad is only assigned when the helper returns, so after an exception it stays False
        ''' and no repaint happens.
        ''' </summary>
        Friend Sub ColumnsInsert(ByVal Columns() As String)
            Dim ReLoad As Boolean
            Try
                clUndo.BeginTransaction("", Nothing, False)
                ReLoad = WbkViewColumns.ColumnsInsert(wbView, VarColsNomen, Columns, AddressOf estimate.SetColumnPositions, ViewForColumnDefs)
                clUndo.CommitTransaction(Nothing)
            Catch ex As Exception
                clUndo.RollBackTransaction()
                MyError(ex, True)
            End Try
            If ReLoad Then
                RepaintView(True, True, False)
            End If
        End Sub

        Private Sub IEditColumns_ColumnsInsert(ByVal Columns() As String) Implements IEditColumns.ColumnsInsert
            ColumnsInsert(Columns)
        End Sub

        ''' <summary>
        ''' The helper receives ColumnsToPaste, FillInfoOnPositionTables and VarInfoOnPosition along
        ''' with the cut flag.
        ''' </summary>
        Friend Sub ColumnsRemove(ByVal cut As Boolean)

            Dim ReLoad As Boolean
            Try
                clUndo.BeginTransaction("", Nothing, False)
                ReLoad = WbkViewColumns.ColumnsRemove(wbView, VarColsNomen, cut, AddressOf estimate.SetColumnPositions, ViewForColumnDefs,
                                                      ColumnsToPaste, AddressOf FillInfoOnPositionTables, VarInfoOnPosition)
                ' Position info is saved to the estimate only for admin users, inside the same
                ' transaction as the removal.
                If estimate.UserProfile.Admin Then
                    ' We need to save c column position info, now that it is changed
                    estimate.AdaptPositionOfFields()
                End If
                clUndo.CommitTransaction(Nothing)
            Catch ex As Exception
                clUndo.RollBackTransaction()
                MyError(ex, True)
            End Try
            If ReLoad Then
                RepaintView(True, False, False)
            End If

        End Sub

        Private Sub IEditColumns_ColumnsRemove(ByVal cut As Boolean) Implements IEditColumns.ColumnsRemove
            ColumnsRemove(cut)
        End Sub

        ''' <summary>
        ''' Unlike the other column edits, no undo transaction is opened here. Me is passed so the
        ''' helper can call back into this IEditColumns implementation.
        ''' </summary>
        Friend Sub ColumnsPaste()
            Try
                WbkViewColumns.ColumnsPaste(wbView, VarColsNomen, ColumnsToPaste, AddressOf estimate.SetColumnPositions, ViewForColumnDefs, Me)
            Catch ex As Exception
                MyError(ex, True)
            End Try
        End Sub

        Private Sub IEditColumns_ColumnsPaste() Implements IEditColumns.ColumnsPaste
            ColumnsPaste()
        End Sub

        Friend Sub ColumnsLeft()
            Try
                clUndo.BeginTransaction("", Nothing, False)
                ' Moving left also receives FirstVisibleColumn; ColumnsRight below does not.
                Dim ReLoad As Boolean = WbkViewColumns.ColumnsLeft(wbView, VarColsNomen, AddressOf estimate.SetColumnPositions, ViewForColumnDefs, FirstVisibleColumn,
                                                                   VarInfoOnPosition)
                clUndo.CommitTransaction(Nothing)
                If ReLoad Then
                    RepaintView(True, False, False)
                End If
            Catch ex As Exception
                clUndo.RollBackTransaction()
                MyError(ex, True)
            End Try

        End Sub

        Private Sub IEditColumns_ColumnsLeft() Implements IEditColumns.ColumnsLeft
            ColumnsLeft()
        End Sub

        Friend Sub ColumnsRight()
            Try
                clUndo.BeginTransaction("", Nothing, False)
                Dim ReLoad As Boolean = WbkViewColumns.ColumnsRight(wbView, VarColsNomen, AddressOf estimate.SetColumnPositions, ViewForColumnDefs,
                                                                    VarInfoOnPosition)
                clUndo.CommitTransaction(Nothing)
                If ReLoad Then
                    RepaintView(True, False, False)
                End If
            Catch ex As Exception
                clUndo.RollBackTransaction()
                MyError(ex, True)
            End Try
        End Sub

        Private Sub IEditColumns_ColumnsRight() Implements IEditColumns.ColumnsRight
            ColumnsRight()
        End Sub

        ''' <summary>
        ''' Uses bit value 2 of each column definition's Collapsed flag. Visible selected columns
        ''' get it set, and every other column in the same row-0 merge areas gets it cleared while
        ''' bit value 1 is kept. Example: a selected column with 1 becomes 3, and an unselected one
        ''' with 3 becomes 1.
        ''' </summary>
        Friend Sub ShowColumnWhenCollapsed()
            Dim selectedcols As New List(Of Integer)
            Dim allcols As New List(Of Integer)
            For Each r As SpreadsheetGear.IRange In wbView.RangeSelection.Columns
                If Not r.Hidden Then
                    Dim c As Integer = r.Column
                    selectedcols.Add(c)
                    ' The header cell's merge area in row 0 pulls in the neighbouring columns that
                    ' share that header.
                    Dim rMerge As SpreadsheetGear.IRange = wsheet.Cells(0, r.Column).MergeArea
                    For c = rMerge.Column To rMerge.Column + rMerge.ColumnCount - 1
                        If Not allcols.Contains(c) Then allcols.Add(c)
                    Next
                End If
            Next

            For Each c As Integer In allcols
                If VarInfoOnPosition.ContainsKey(c) Then
                    Dim colid As String = VarInfoOnPosition(c).ColumnID
                    Dim info As QDAPI.ColumnDefiner = VarColsNomen(colid)
                    If selectedcols.Contains(c) Then
                        ' A definition that already has the right bit is skipped, so only changed
                        ' columns are saved.
                        If (info.Collapsed And 2) = 2 Then Continue For
                        info.Collapsed = info.Collapsed Or 2
                    Else
                        If (info.Collapsed And 2) = 0 Then Continue For
                        info.Collapsed = info.Collapsed And 1
                    End If
                    estimate.SetColumnDefinition(ViewForColumnDefs, info, False, True, "", True)
                    ' The updated definer is stored back under its id so the in-memory table
                    ' matches what was saved.
                    VarColsNomen(colid) = info
                End If
            Next
        End Sub

        Friend Sub ColumnsDefaultFormat()
            Try
                clUndo.BeginTransaction("", Nothing, False)
                ' The cast -1 is passed as the view argument, and FieldCleanRow0 runs inside the
                ' same transaction.
                Dim ReLoad As Boolean = WbkViewColumns.ColumnsDefaultFormat(AddressOf estimate.SetColumnDefinitionToDefault, CType(-1, QDAPI.Estimate.View))
                estimate.FieldCleanRow0()
                clUndo.CommitTransaction(Nothing)
                If ReLoad Then
                    RepaintView(True, True, False)
                End If
            Catch ex As Exception
                clUndo.RollBackTransaction()
                MyError(ex, True)
            End Try
        End Sub

        Private Sub IEditColumns_ColumnsDefaultFormat() Implements IEditColumns.ColumnsDefaultFormat
            ColumnsDefaultFormat()
        End Sub

        ''' <summary>
        ''' Runs without an undo transaction, and repaints only when the helper reports a change.
        ''' </summary>
        Friend Sub ColumnsDefaultTitles()
            If WbkViewColumns.ColumnsDefaultTitles(AddressOf estimate.UpdateShownNames) Then
                RepaintView(True, False, True)
            End If
        End Sub

        Private Sub IEditColumns_ColumnsDefaultTitles() Implements IEditColumns.ColumnsDefaultTitles
            ColumnsDefaultTitles()
        End Sub

        Friend Sub AutofitColumnwidth()
            Try
                frmEstimate.UnprotectBOQ()
                ' Column 0 is subtracted, so it is never autofitted; when only column 0 is
                ' selected, the result is Nothing and nothing happens.
                Dim r As SpreadsheetGear.IRange = wbView.RangeSelection.EntireColumn.Subtract(wbView.RangeSelection.Worksheet.Cells(0, 0).EntireColumn)
                If r IsNot Nothing Then
                    r.EntireColumn.AutoFit()
                    ' Stores the new widths after AutoFit so they are kept.
                    ColumnsWidthStore(r, True)
                End If
            Finally
                frmEstimate.ProtectBOQ()
            End Try
        End Sub

        Friend Sub ColumnWidth(ByVal Width As Double)
            ' Column 0 is excluded the same way as in AutofitColumnwidth, and widths are stored
            ' only when something remains.
            Dim r As SpreadsheetGear.IRange = wbView.RangeSelection.Subtract(wbView.RangeSelection.Worksheet.Cells(0, 0).EntireColumn)
            If r IsNot Nothing Then
                frmEstimate.UnprotectBOQ()
                r.ColumnWidth = Width
                frmEstimate.ProtectBOQ()
                ColumnsWidthStore(r, True)
            End If
        End Sub

    End Class
End Namespace
