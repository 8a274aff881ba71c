' Handles special column commands in the BOQ grid: copying a source column's values into a target
' field, hiding and unhiding columns, removing misplaced expanded columns, and adding or removing
' special sharing and top-down fields. FillColumnWithValues writes the estimate data first and
' then mirrors the values onto the condensed and expanded sheets. For each row it uses hidden
' condensed columns that hold the row's hex index, its minute flag and its expanded row positions.
' Hiding and unhiding follow one pattern: unprotect the BOQ, open an undo transaction, change
' column visibility, save the hidden state and reapply profile rules, then commit or roll back. In
' every case they then reset the undo stack and protect again. Field insertion goes through the
' fields repository, followed by a single repaint.
Imports Ixdaza.CommonApi
Imports QDAPI
Imports QDAPI.Common
Imports QDAPIGeneral

Imports LorsaTro.Data.QdvEnums
Imports SpreadsheetGear
Imports Microsoft.Office.Interop
Imports MelneRia.clUndoBase2
Imports SpreadsheetGear.Windows.Forms

Imports Qdv.Common.clMath
Imports System.Data.SQLite

Namespace Quick_Devis.NET
    Partial Public Class clBoq
        Implements ISpecialCommands

#Region "Variables"

        'Excel Wbs

#End Region

#Region "Special Commands"
        ''' <summary>
        ''' Copies every value of a source column into the target field, first in the estimate data
        ''' and then on the sheets. It returns True on success, or False after showing an error
        ''' message. Quantity targets take their own path: all quantities are zeroed, refilled and
        ''' recalculated, and text values are kept as task memos with a zero quantity. Rows whose
        ''' hex index is in doNotHandleTheseHexIndexes are left untouched in both the data and the
        ''' sheets. A Nothing list means every row is handled.
        ''' </summary>
        Friend Function FillColumnWithValues(targetField As WbsField, positionOfTargetcolInExtended As Integer,
                                             targetText As String, targetDoesntSupportTexts As Boolean,
                                             valuesInTargetColumn As Dictionary(Of String, Estimate.ImageOfDataBOQFreeCols),
                                             valuesInSourceColumn As Dictionary(Of String, Estimate.ImageOfDataBOQFreeCols),
                                             doNotHandleTheseHexIndexes As List(Of String),
                                             listOfIndexHavingTextValueInQuantityColumn As List(Of String)) As Boolean
            Dim memoField As String = targetField.Mnemonic

            ' Flattens the dictionary into a list, since the estimate fill methods take the values
            ' without their keys.
            Dim valuesFromSourceCol As New List(Of Estimate.ImageOfDataBOQFreeCols)
            For Each imageValue In valuesInSourceColumn.Values
                valuesFromSourceCol.Add(imageValue)
            Next

            Try
                ' Order matters: quantities are zeroed before filling, so rows missing from the
                ' source end at zero instead of keeping old values. Internal quantities are then
                ' recalculated and selling prices passed through SetNAinSellingPrices.
                If memoField = "WBS_Quantity" Then
                    estimate.SetZeroToAllQuantities(doNotHandleTheseHexIndexes)
                    estimate.FillQuantityColumn(valuesFromSourceCol)
                    estimate.RecalcInternalQuantities(False)
                    Me.SetNAinSellingPrices()
                Else
                    ' Same clear-then-fill order for free columns. Only a target that cannot hold
                    ' text flags rows dirty and triggers recalculation; a text-capable free column
                    ' is just refilled.
                    estimate.ClearFreeColumnRecords(memoField, doNotHandleTheseHexIndexes)
                    estimate.FillFullFreeColumn(memoField, valuesFromSourceCol)
                    If targetDoesntSupportTexts Then
                        estimate.FlagAllRowsAsDirty("001")
                        estimate.RecalcInternalQuantities(False)
                        Me.SetNAinSellingPrices()
                    End If
                End If
                ' The sheet is refreshed only when the target column sits at expanded column 26 or
                ' beyond. For a lower position only the estimate data above is written.
                If positionOfTargetcolInExtended >= 26 Then
                    ' Errors while updating the sheets are caught here and reported with their own
                    ' message, separate from errors raised while writing the estimate data above.
                    Try
                        ' Rows 0 and 1 carry header captions (UnHideColumns reads them there), so
                        ' data rows start at row 2.
                        For i As Integer = 2 To CondensedWorksheet.UsedRange.RowCount - 1
                            ' Column 220 of each condensed row carries the row's estimate hex
                            ' index. Only indexes of exactly 24 characters count as branch rows;
                            ' every other row is skipped.
                            Dim estimHexIndex As String = CondensedWorksheet.Cells(i, 220).Text.Trim
                            Dim isBranch As Boolean = estimHexIndex.Length = 24
                            If isBranch Then
                                If IsNothing(doNotHandleTheseHexIndexes) OrElse Not doNotHandleTheseHexIndexes.Contains(estimHexIndex) Then
                                    ' Column 221 is 0 for a main line and 1 for a minute. Columns
                                    ' 226 and 228 hold the expanded-sheet positions of the main
                                    ' line and of its small-font second line. They are stored
                                    ' one-based and become zero-based indexes by subtracting 1;
                                    ' for example, a stored 15 addresses expanded row 14.
                                    Dim IsMinute As Integer = CType(CondensedWorksheet.Cells(i, 221).Value, Integer)
                                    Dim UseMinute As Integer = CType(CondensedWorksheet.Cells(i, 224).Value, Integer)
                                    Dim indexInExtd As Integer = CType(CondensedWorksheet.Cells(i, 226).Value - 1, Integer)
                                    Dim indexInExtdInSmallFont As Integer = CType(CondensedWorksheet.Cells(i, 228).Value - 1, Integer)
                                    ' Target cells are cleared first so a row with no entry in the
                                    ' source column ends empty, or zero for quantities. A main
                                    ' line clears both its first line and its small-font line; a
                                    ' minute has a single line.
                                    If memoField = "WBS_Quantity" Then
                                        CondensedWorksheet.Cells(i, 3).Value = 0
                                    Else
                                        If IsMinute = 0 Then
                                            With ExpandedWorksheet
                                                .Cells(indexInExtd, positionOfTargetcolInExtended).ClearContents()
                                                .Cells(indexInExtdInSmallFont, positionOfTargetcolInExtended).ClearContents()
                                            End With
                                        Else
                                            ExpandedWorksheet.Cells(indexInExtd, positionOfTargetcolInExtended).ClearContents()
                                        End If
                                    End If
                                    If memoField = "WBS_Quantity" Then
                                        ' A row that previously showed text in its quantity column
                                        ' keeps that text in its task memo, and writing a memo
                                        ' built from an empty string removes it. The mask flags
                                        ' only DataMemo, so WriteTaskInfo is told to write that
                                        ' member alone.
                                        If listOfIndexHavingTextValueInQuantityColumn.Contains(estimHexIndex) Then
                                            Dim ti = New Estimate.TaskInfo
                                            Dim tm As New Estimate.TaskMask
                                            ti.TaskMaskObject = tm
                                            ti.UseTaskMask = True
                                            Dim emptyText As String = ""
                                            Dim bytes() As Byte = GetBytes2Write2BoqMemo(indexInExtd, 0, positionOfTargetcolInExtended, "", "", emptyText)
                                            tm.DataMemo = True
                                            ti.DataMemo = bytes
                                            estimate.WriteTaskInfo(ti, estimHexIndex)
                                        End If
                                    End If
                                    ' useWhat selects the value written: 0 writes numericValue,
                                    ' any other value writes textValue. Example: numericValue
                                    ' 12.5, textValue "lump" and useWhat 1 writes "lump"; useWhat
                                    ' 0 writes 12.5.
                                    If valuesInSourceColumn.ContainsKey(estimHexIndex) Then
                                        Dim sourceValue = valuesInSourceColumn(estimHexIndex)
                                        Dim sourceValueNumeric As Double = sourceValue.numericValue
                                        Dim sourceValueText As String = sourceValue.textValue
                                        Dim sourceValueUseWhat As Integer = sourceValue.useWhat
                                        If memoField = "WBS_Quantity" Then
                                            CondensedWorksheet.Cells(i, 3).Value = If(sourceValueUseWhat = 0, sourceValueNumeric, sourceValueText)
                                        Else
                                            If Not targetDoesntSupportTexts Then
                                                ' EditContext is a bit set, and each And test picks
                                                ' which line receives the value: the first estimate
                                                ' line of a main row, the single line of a minute,
                                                ' or the small-font progress second line. A main row
                                                ' receives the value on both its lines when both
                                                ' bits are set.
                                                If IsMinute = 0 AndAlso (targetField.EditContext And contextEstimate1StLine) Then
                                                    ExpandedWorksheet.Cells(indexInExtd, positionOfTargetcolInExtended).Value = If(sourceValueUseWhat = 0, sourceValueNumeric, sourceValueText)
                                                End If
                                                If IsMinute = 1 AndAlso (targetField.EditContext And contextMinute) Then
                                                    ExpandedWorksheet.Cells(indexInExtd, positionOfTargetcolInExtended).Value = If(sourceValueUseWhat = 0, sourceValueNumeric, sourceValueText)
                                                End If
                                                If IsMinute = 0 AndAlso (targetField.EditContext And contextProgress2ndLine) Then
                                                    ExpandedWorksheet.Cells(indexInExtdInSmallFont, positionOfTargetcolInExtended).Value = If(sourceValueUseWhat = 0, sourceValueNumeric, sourceValueText)
                                                End If
                                            Else
                                                ' For a target that cannot hold text, a text source
                                                ' value is written as 0. In the example above "lump"
                                                ' becomes 0, while 12.5 stays 12.5.
                                                If IsMinute = 0 AndAlso (targetField.EditContext And contextEstimate1StLine) Then
                                                    ExpandedWorksheet.Cells(indexInExtd, positionOfTargetcolInExtended).Value = If(sourceValueUseWhat = 0, sourceValueNumeric, 0)
                                                End If
                                                If IsMinute = 1 AndAlso (targetField.EditContext And contextMinute) Then
                                                    ExpandedWorksheet.Cells(indexInExtd, positionOfTargetcolInExtended).Value = If(sourceValueUseWhat = 0, sourceValueNumeric, 0)
                                                End If
                                                If IsMinute = 0 AndAlso (targetField.EditContext And contextProgress2ndLine) Then
                                                    ExpandedWorksheet.Cells(indexInExtdInSmallFont, positionOfTargetcolInExtended).Value = If(sourceValueUseWhat = 0, sourceValueNumeric, 0)
                                                End If
                                            End If
                                        End If
                                        If memoField = "WBS_Quantity" Then
                                            ' A text quantity (useWhat 1) cannot be stored as a
                                            ' number. The text therefore goes into the task memo
                                            ' and the quantity is written as 0, with the mask
                                            ' flagging both DataMemo and Quantity.
                                            If sourceValueUseWhat = 1 Then
                                                Dim ti = New Estimate.TaskInfo
                                                Dim tm As New Estimate.TaskMask
                                                ti.TaskMaskObject = tm
                                                ti.UseTaskMask = True
                                                Dim emptyText As String = ""
                                                Dim bytes() As Byte = GetBytes2Write2BoqMemo(indexInExtd, 0, positionOfTargetcolInExtended, sourceValueText, "", emptyText)
                                                tm.DataMemo = True
                                                ti.DataMemo = bytes
                                                ti.Quantity = 0
                                                tm.Quantity = True
                                                estimate.WriteTaskInfo(ti, estimHexIndex)
                                            End If

                                        End If
                                    End If

                                End If
                            End If
                        Next
                        Return True
                    Catch ex As Exception
                        MsgBox(My.Resources.CannotImportFromColumnX & vbNewLine & vbNewLine & ex.Message, MsgBoxStyle.Critical, My.Resources.CannotImportValues)
                        Return False
                    End Try
                End If
                Return True

            Catch ex As Exception
                MsgBox(My.Resources.CannotImportToSelectedColumn & vbNewLine & vbNewLine & ex.Message, MsgBoxStyle.Critical, My.Resources.CannotImportValues)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Collects the hex indexes of condensed rows that are main lines (column 221 equal to 0),
        ''' using the same 24-character test as the fill loop. The list follows sheet row order.
        ''' </summary>
        Private Function GetWBSBranchesIDs() As List(Of String)
            Dim toDo As New List(Of String)
            For i As Integer = 2 To CondensedWorksheet.UsedRange.RowCount - 1
                Dim estimHexIndex As String = CondensedWorksheet.Cells(i, 220).Text.Trim
                Dim isBranch As Boolean = estimHexIndex.Length = 24
                If isBranch AndAlso CType(CondensedWorksheet.Cells(i, 221).Value, Integer) = 0 Then
                    toDo.Add(estimHexIndex)
                End If
            Next
            Return toDo
        End Function

        ''' <summary>
        ''' Counterpart of GetWBSBranchesIDs that keeps rows whose column 221 is non-zero. Together
        ''' the two lists split the 24-character rows between them.
        ''' </summary>
        Private Function GetWBSMinutesIDs() As List(Of String)
            Dim toDo As New List(Of String)
            For i As Integer = 2 To CondensedWorksheet.UsedRange.RowCount - 1
                Dim estimHexIndex As String = CondensedWorksheet.Cells(i, 220).Text.Trim
                Dim isBranch As Boolean = estimHexIndex.Length = 24
                If isBranch AndAlso CType(CondensedWorksheet.Cells(i, 221).Value, Integer) <> 0 Then
                    toDo.Add(estimHexIndex)
                End If
            Next
            Return toDo
        End Function

        Friend Sub PasteAllValuesForColumn()
            MsgBox("Not implemented yet!", MsgBoxStyle.Exclamation, "")
        End Sub

        ''' <summary>
        ''' Hides the entire columns of the current selection within a single undo transaction.
        ''' </summary>
        Friend Sub HideColumns()
            Try
                frmEstimate.UnprotectBOQ()
                clUndo.BeginTransaction(My.Resources.Formatting_HideColumns, GetPositionInfo(), False)
                ' The hidden state is saved and the profile and settings rules reapplied only when
                ' ExcelHideColumns reports success. On False the transaction is rolled back.
                If commandLauncher.ExcelHideColumns(wbView.RangeSelection.EntireColumn, True) Then
                    SaveHiddenColumns(wbView.RangeSelection)
                    HideColumnsBasedOnProfileAndSettings()
                    clUndo.CommitTransaction()
                    AdaptDisplayReference()
                Else
                    clUndo.RollBackTransaction()
                End If
            Catch ex As Exception
                clUndo.RollBackTransaction()
                MyError(ex)
            Finally
                ' Runs after success, failure and exceptions alike, so the undo stack is always
                ' reinitialised and protection restored even when an error was reported.
                clUndo.InitUndoStack()
                frmEstimate.ProtectBOQ()
            End Try
        End Sub

        ''' <summary>
        ''' Walks the expanded sheet from its last used column leftwards down to column 26 and
        ''' deletes columns that are out of place. These are BOQ columns whose row 1 field id is
        ''' mapped by ColumnRefs to another column, and non-BOQ columns lying left of a BOQ column.
        ''' Returns True when at least one column was deleted. Exceptions are not caught here, but
        ''' the Finally block still restores protection.
        ''' </summary>
        Private Function CleanupColumns() As Boolean
            CleanupColumns = False
            Dim columnDeleted As Boolean = False
            'Modifications at column structure level
            Try
                frmEstimate.UnprotectBOQ()
                ' Going right to left keeps the indexes of columns still to be visited valid,
                ' since a deletion shifts only the columns to its right, which were already
                ' processed. Example: deleting column 40 moves columns 41 onward only.
                For i As Integer = ExpandedWorksheet.UsedRange.Column + ExpandedWorksheet.UsedRange.ColumnCount - 1 To 26 Step -1
                    If GetContextOfCol(i) <> contextNonBoq Then
                        CleanupColumns = True
                        ' Example: header value 1234 in column 45 while ColumnRefs(1234) is 47
                        ' means the field is not where the tables expect it, so column 45 is
                        ' deleted.
                        If IsNumeric(ExpandedWorksheet.Cells(1, i).Value) AndAlso ColumnRefs.ContainsKey(ExpandedWorksheet.Cells(1, i).Value) AndAlso ColumnRefs(ExpandedWorksheet.Cells(1, i).Value) <> i Then
                            'This field is not in the right place. Delete the column.
                            ExpandedWorksheet.Cells(0, i).EntireColumn.Delete()
                            columnDeleted = True
                        End If
                    Else
                        ' CleanupColumns is True only once a BOQ column has been met to the right,
                        ' so non-BOQ columns after the last BOQ column are kept.
                        If CleanupColumns Then
                            'This column should be deleted.
                            ExpandedWorksheet.Cells(0, i).EntireColumn.Delete()
                            columnDeleted = True
                        End If
                    End If
                Next
                ' After any deletion the column tables are rebuilt and the display reference
                ' adapted before warning the user, so later lookups see the new layout.
                If columnDeleted Then
                    FillColumnTables()
                    AdaptDisplayReference()
                    MsgBox(My.Resources.ExpandedWBSDamaged, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                End If
            Finally
                frmEstimate.ProtectBOQ()
            End Try
            Return columnDeleted
        End Function

        ''' <summary>
        ''' Shows a dialog listing columns with a hidden flag and applies the user's choices in one
        ''' undo transaction. Tab 0 works on the condensed sheet by column index; any other tab
        ''' works on the expanded sheet by field. Administrators see every eligible column with its
        ''' admin-level hidden state. Other users see only columns not hidden by the administrator
        ''' and visible in their profile, each with their own hidden state.
        ''' </summary>
        Friend Sub UnHideColumns()
            Try
                frmEstimate.UnprotectBOQ()

                Dim hideColCondensedRange As IRange = Nothing
                Dim dispColCondensedRange As IRange = Nothing
                If wbView.ActiveTabIndex = 0 Then
                    'Get the current state of hidden and displayed columns
                    Dim currentColumnsState() As String = frmEstimate.BoQColumnHidden0.Split(","c)
                    Dim hiddenColInfo As New Dictionary(Of Integer, frmUnhideColumns.HiddenColumnInfo)
                    If estimate.UserProfile.Admin Then
                        For i As Integer = 0 To MaxColForCoC
                            Dim currentHiddenColInfo As New frmUnhideColumns.HiddenColumnInfo
                            currentHiddenColInfo.Column = i
                            currentHiddenColInfo.ColumnId = i
                            ' The caption is the top-left cell of the merged header in row 0,
                            ' followed by the row 1 subheader after " / " when that cell is not
                            ' empty.
                            currentHiddenColInfo.Description = CondensedWorksheet.Cells(0, i).MergeArea.Cells(0, 0).Text
                            If CondensedWorksheet.Cells(1, i).Text <> "" Then
                                currentHiddenColInfo.Description &= " / " & CondensedWorksheet.Cells(1, i).Text
                            End If
                            currentHiddenColInfo.Hidden = (currentColumnsState(i) = "H")
                            hiddenColInfo.Add(i, currentHiddenColInfo)
                        Next
                    Else
                        Dim lstAllowedCols As New List(Of Integer)
                        ' HiddenColumns rows for this profile with Expanded = 0 give the condensed
                        ' columns that start flagged as hidden in this user's dialog. Duplicate
                        ' ids are dropped while building lstAllowedCols.
                        Dim sqlGetAllAllowedCols As New SQLiteCommand("Select ColumnID From HiddenColumns Where User = @User AND Expanded = 0", estimate.EstimateConnection)
                        sqlGetAllAllowedCols.Parameters.AddWithValue("@User", estimate.UserProfile.ProfileID)
                        Dim sqlAdapter As New SQLiteDataAdapter(sqlGetAllAllowedCols)
                        Dim dtConcernedCol As New DataTable
                        sqlAdapter.Fill(dtConcernedCol)
                        sqlAdapter.Dispose()
                        sqlGetAllAllowedCols.Dispose()
                        For Each dr As DataRow In dtConcernedCol.Rows
                            If Not lstAllowedCols.Contains(CType(dr(0), Integer)) Then
                                lstAllowedCols.Add(CInt(dr(0)))
                            End If
                        Next
                        For i As Integer = 0 To MaxColForCoC
                            ' Columns hidden by the administrator ("H") or made invisible by the
                            ' profile are left out, so a non-admin user can only toggle the rest.
                            If currentColumnsState(i) <> "H" AndAlso GetColumnProfileCondensed(i).Visible() Then
                                Dim currentHiddenColInfo As New frmUnhideColumns.HiddenColumnInfo
                                currentHiddenColInfo.Column = i
                                currentHiddenColInfo.ColumnId = i
                                currentHiddenColInfo.Description = CondensedWorksheet.Cells(0, i).MergeArea.Cells(0, 0).Text
                                If CondensedWorksheet.Cells(1, i).Text <> "" Then
                                    currentHiddenColInfo.Description &= " / " & CondensedWorksheet.Cells(1, i).Text
                                End If
                                currentHiddenColInfo.Hidden = lstAllowedCols.Contains(i)
                                hiddenColInfo.Add(i, currentHiddenColInfo)
                            End If
                        Next
                    End If
                    If hiddenColInfo.Count > 0 Then
                        Dim frmUnhideColumns As New frmUnhideColumns(hiddenColInfo)
                        If frmUnhideColumns.ShowDialog(frmEstimate) = DialogResult.OK Then
                            ' Each column in the returned dictionary joins one of two unioned
                            ' ranges, hidden or displayed, so all changes are applied in two calls
                            ' below. Cancelling leaves both ranges Nothing, and nothing is
                            ' changed.
                            For Each i As Integer In frmUnhideColumns.ColumnInfo.Keys
                                If frmUnhideColumns.ColumnInfo(i).Hidden Then
                                    If hideColCondensedRange Is Nothing Then
                                        hideColCondensedRange = CondensedWorksheet.Cells(0, i).EntireColumn
                                    Else
                                        hideColCondensedRange = hideColCondensedRange.Union(CondensedWorksheet.Cells(0, i).EntireColumn)
                                    End If
                                Else
                                    If dispColCondensedRange Is Nothing Then
                                        dispColCondensedRange = CondensedWorksheet.Cells(0, i).EntireColumn
                                    Else
                                        dispColCondensedRange = dispColCondensedRange.Union(CondensedWorksheet.Cells(0, i).EntireColumn)
                                    End If
                                End If
                            Next

                        End If
                        frmUnhideColumns.Dispose()
                    End If
                Else
                    'Get the current state of hidden and displayed columns
                    'Version two, in expanded worksheet.
                    CleanupColumns()

                    Dim hiddenColInfo As New Dictionary(Of Integer, frmUnhideColumns.HiddenColumnInfo)
                    If estimate.UserProfile.Admin Then
                        For Each fld As WbsField In GetAllFieldsSortedByPosition()
                            ' Multicolumn breakdown master fields are never listed. A
                            ' single-column breakdown field is listed only when its master
                            ' breakdown shows multiple fields; every other field is considered.
                            If Not fld.IsMulticolumnBreakdownMasterField() Then
                                If fld.Kind <> WbsFieldKind.wfkBreakdown OrElse fld.BreakdownInfo.Kind <> WbsBreakdownFieldKind.bfkSingleColumn OrElse fld.BreakdownInfo.GetMasterField.BreakdownInfo.MasterBreakdown.ShowMultipleFields Then
                                    ' A negative column means the field has no column in the
                                    ' expanded sheet. Columns that CondensedRefs maps to a
                                    ' condensed column above MaxColForCoC are excluded, while
                                    ' columns with no mapping are kept.
                                    Dim i As Integer = GetColumnForFieldInExpanded(fld.NumericID, True)
                                    If i >= 0 Then
                                        If Not CondensedRefs.ContainsKey(i) OrElse CondensedRefs(i) <= MaxColForCoC Then
                                            Dim hiddenColInfo2 As New frmUnhideColumns.HiddenColumnInfo
                                            hiddenColInfo2.Column = i
                                            hiddenColInfo2.ColumnId = fld.NumericID
                                            hiddenColInfo2.Description = WbsFieldsRepository.EvaluateLocalizedFormula(fld.FieldName)
                                            If fld.SubHeader <> "" Then
                                                hiddenColInfo2.Description &= " / " & WbsFieldsRepository.EvaluateLocalizedFormula(fld.SubHeader)
                                            End If
                                            ' Administrators see and edit the admin-level flag;
                                            ' the non-admin branch below uses HiddenByUser
                                            ' instead.
                                            hiddenColInfo2.Hidden = fld.Formatting.HiddenByAdmin
                                            hiddenColInfo.Add(i, hiddenColInfo2)
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Else
                        For Each fld As WbsField In GetAllFieldsSortedByPosition()
                            If Not fld.IsMulticolumnBreakdownMasterField() Then
                                If fld.Kind <> WbsFieldKind.wfkBreakdown OrElse fld.BreakdownInfo.Kind <> WbsBreakdownFieldKind.bfkSingleColumn OrElse fld.BreakdownInfo.GetMasterField.BreakdownInfo.MasterBreakdown.ShowMultipleFields Then
                                    Dim i As Integer = GetColumnForFieldInExpanded(fld.NumericID, True)
                                    If i >= 0 AndAlso Not fld.Formatting.HiddenByAdmin AndAlso WbsFieldsRepository.GetColumnProfileInExpandedWbs(fld).Visible Then
                                        ' When editing is disabled, the field must also be visible
                                        ' in the current mode, progress statement or estimate.
                                        ' Otherwise GoTo ResumeLoop skips it without adding a
                                        ' dialog entry.
                                        If Not frmEstimate.EditEnabled Then
                                            If estimate.IsProgressStatement AndAlso Not fld.VisibleInProgress Then
                                                GoTo ResumeLoop
                                            End If
                                            If Not estimate.IsProgressStatement AndAlso Not fld.VisibleInEstimate Then
                                                GoTo ResumeLoop
                                            End If
                                        End If

                                        If Not CondensedRefs.ContainsKey(i) OrElse CondensedRefs(i) <= MaxColForCoC Then
                                            Dim hiddenColInfo2 As New frmUnhideColumns.HiddenColumnInfo
                                            hiddenColInfo2.Column = i
                                            hiddenColInfo2.ColumnId = fld.NumericID
                                            hiddenColInfo2.Description = WbsFieldsRepository.EvaluateLocalizedFormula(fld.FieldName)
                                            If fld.SubHeader <> "" Then
                                                hiddenColInfo2.Description &= " / " & WbsFieldsRepository.EvaluateLocalizedFormula(fld.SubHeader)
                                            End If
                                            hiddenColInfo2.Hidden = fld.Formatting.HiddenByUser
                                            hiddenColInfo.Add(i, hiddenColInfo2)
                                        End If

' Jump target that only ends the current field's iteration.
ResumeLoop:
                                    End If
                                End If
                            End If
                        Next

                    End If
                    ' In this branch the two ranges collect expanded-sheet columns, keyed by
                    ' expanded column index.
                    If hiddenColInfo.Count > 0 Then
                        Dim frmUnhideColumns As New frmUnhideColumns(hiddenColInfo)
                        If frmUnhideColumns.ShowDialog(frmEstimate) = DialogResult.OK Then
                            For Each i As Integer In frmUnhideColumns.ColumnInfo.Keys
                                If frmUnhideColumns.ColumnInfo(i).Hidden Then
                                    If hideColCondensedRange Is Nothing Then
                                        hideColCondensedRange = ExpandedWorksheet.Cells(0, i).EntireColumn
                                    Else
                                        hideColCondensedRange = hideColCondensedRange.Union(ExpandedWorksheet.Cells(0, i).EntireColumn)
                                    End If
                                Else
                                    If dispColCondensedRange Is Nothing Then
                                        dispColCondensedRange = ExpandedWorksheet.Cells(0, i).EntireColumn
                                    Else
                                        dispColCondensedRange = dispColCondensedRange.Union(ExpandedWorksheet.Cells(0, i).EntireColumn)
                                    End If
                                End If
                            Next
                        End If
                        frmUnhideColumns.Dispose()
                    End If
                End If

                ' Displayed columns are shown first and hidden ones hidden second, and both
                ' results must be True to commit. The undo range is the union of whichever ranges
                ' exist, and it is what SaveHiddenColumns persists.
                If hideColCondensedRange IsNot Nothing OrElse dispColCondensedRange IsNot Nothing Then
                    clUndo.BeginTransaction(My.Resources.Formatting_UnhideColumns, GetPositionInfo(), False)
                    Dim unhideSuccess As Boolean = True
                    Dim hideSuccess As Boolean = True
                    If dispColCondensedRange IsNot Nothing Then
                        hideSuccess = commandLauncher.ExcelHideColumns(dispColCondensedRange, False)
                    End If
                    If hideColCondensedRange IsNot Nothing Then
                        unhideSuccess = commandLauncher.ExcelHideColumns(hideColCondensedRange, True)
                    End If
                    Dim undoColRange As IRange
                    If hideColCondensedRange Is Nothing Then
                        undoColRange = dispColCondensedRange
                    ElseIf dispColCondensedRange Is Nothing Then
                        undoColRange = hideColCondensedRange
                    Else
                        undoColRange = dispColCondensedRange.Union(hideColCondensedRange)
                    End If
                    ' On success the transaction is committed, then the hidden state is saved,
                    ' profile rules are reapplied and the display reference is adapted. On failure
                    ' the transaction is rolled back.
                    If unhideSuccess AndAlso hideSuccess Then
                        clUndo.CommitTransaction()
                        SaveHiddenColumns(undoColRange)
                        HideColumnsBasedOnProfileAndSettings()
                        AdaptDisplayReference()
                    Else
                        clUndo.RollBackTransaction()
                    End If
                End If

            Catch ex As Exception
                clUndo.RollBackTransaction()
                MyError(ex)
            Finally
                clUndo.InitUndoStack()
                frmEstimate.ProtectBOQ()
            End Try
        End Sub

        ''' <summary>
        ''' Returns a LINQ query over every field, ordered by ascending ColumnPosition. The query is
        ''' deferred, so each enumeration reads the repository again.
        ''' </summary>
        Private Function GetAllFieldsSortedByPosition() As IOrderedEnumerable(Of WbsField)
            Return From fld In WbsFieldsRepository.GetAllFields Order By fld.Formatting.ColumnPosition Ascending
        End Function

        ''' <summary>
        ''' Each flag inserts its special sharing field when True and removes it when False. The
        ''' sheet is repainted once, after all five changes.
        ''' </summary>
        Friend Sub ShowSharing(Owner As Boolean, MergeId As Boolean, MergingDate As Boolean, SourceFile As Boolean, MergingVersion As Boolean)
            InsertOrDeleteSpecialField("_Owner", Owner)
            InsertOrDeleteSpecialField("_MergeId", MergeId)
            InsertOrDeleteSpecialField("_MergingDate", MergingDate)
            InsertOrDeleteSpecialField("_SourceFile", SourceFile)
            InsertOrDeleteSpecialField("_MergingVersion", MergingVersion)
            WbsFieldsRepository.RepaintWbsWithChanges()
        End Sub


        ''' <summary>
        ''' A field is created only when no field with that mnemonic exists, and deleted only when
        ''' one exists, so repeated calls with the same flag change nothing.
        ''' </summary>
        Private Sub InsertOrDeleteSpecialField(mnemonic As String, fieldShouldBePresent As Boolean)
            Dim fld = WbsFieldsRepository.GetFieldByMnemonic(mnemonic)
            If fieldShouldBePresent Then
                If fld Is Nothing Then
                    fld = WbsFieldsRepository.CreateFieldInstance(Ixdaza.CommonApi.WbsFieldKind.wfkSpecial, mnemonic)
                    WbsFieldsRepository.AddField(fld)
                End If
            Else
                If fld IsNot Nothing Then
                    WbsFieldsRepository.DeleteField(fld.NumericID)
                End If
            End If
        End Sub


        ''' <summary>
        ''' Adds the four top-down special fields. With WithMessage True, it warns and stops when
        ''' any top-down field already exists or the cursor is not in area "B", and otherwise
        ''' inserts without asking. With WithMessage False, it stays silent in those cases and asks
        ''' for confirmation before inserting in "B".
        ''' </summary>
        Friend Sub InsertTopDownColumns(WithMessage As Boolean)
            Dim TopdownPresent As Boolean = False
            ' Finding any one of the four mnemonics counts as present, and the loop stops at the
            ' first match.
            For Each fld As QDAPI.WbsField In WbsFieldsRepository.GetAllFields
                Select Case fld.Mnemonic
                    Case "_TopDownHours", "_TopDownCostOfLabor", "_TopDownCostOfNonLabor", "_TopDownTotalCost"
                        TopdownPresent = True
                        Exit For
                End Select
            Next
            If WithMessage Then
                If TopdownPresent Then
                    MsgBox(My.Resources.TopDownColsAlreadyShown, MsgBoxStyle.Exclamation, "")
                    Exit Sub
                End If
            End If

            Dim where As String = frmEstimate.WhereAmI(False)
            If where <> "B" Then
                If WithMessage Then
                    'can only implement columns in B!
                    MsgBox(My.Resources.TopDownColumns, MsgBoxStyle.Exclamation, "")
                    Exit Sub
                End If
            ElseIf Not TopdownPresent Then
                Dim response As MsgBoxResult = MsgBoxResult.No
                If Not WithMessage Then
                    ' Example: WithMessage False, cursor in "B" and no top-down field. The
                    ' question defaults to Yes, and answering Yes inserts all four fields,
                    ' followed by a single repaint.
                    response = MsgBox(String.Format(My.Resources.ImplementTopDownColumns, ControlChars.NewLine), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton1, My.Resources.DisplayTopDownColumns, MsgBoxResult.Yes)
                Else
                    response = MsgBoxResult.Yes
                End If
                If response = MsgBoxResult.Yes Then
                    InsertOrDeleteSpecialField("_TopDownHours", True)
                    InsertOrDeleteSpecialField("_TopDownCostOfLabor", True)
                    InsertOrDeleteSpecialField("_TopDownCostOfNonLabor", True)
                    InsertOrDeleteSpecialField("_TopDownTotalCost", True)
                    WbsFieldsRepository.RepaintWbsWithChanges()
                End If
            End If

        End Sub

#End Region

    End Class
End Namespace
