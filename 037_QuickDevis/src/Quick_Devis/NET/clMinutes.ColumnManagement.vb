' Provides the column-editing commands of the minutes view: listing columns and field sets,
' inserting, removing, pasting and moving columns, collapsing, resetting formats and titles,
' widths, saved layouts and number formats. Most commands hand the work to WbkViewColumns, passing
' wbView, the VarColsMinutes definitions keyed by column ID and estimate.SetColumnPositions as
' callback. Changes are wrapped in a clUndo transaction that is committed on success or rolled
' back on an exception, and a repaint follows. VarInfoOnPosition maps a sheet column index to an
' entry whose ColumnID is the key into VarColsMinutes. The private IEditColumns_ methods only
' forward to the Friend methods.
Option Strict Off
Option Explicit On

Imports QDAPI.clGlobalization
Imports QDV_Editor.clEditor
Imports MelneRia.WbkViewColumns
Imports SpreadsheetGear.Windows.Forms
Imports SpreadsheetGear

Imports SpreadsheetGear.Advanced.Cells
Imports System.Linq
Imports System.Math
Imports MelneRia.clsCellsLib
Imports MelneRia.clUndoBase2
Imports MelneRia
Imports System.Collections.Generic
Imports System.Collections
Imports QDAPI.Estimate.MacroBase.CellProperties
Imports QDAPI.Estimate.Minute.CellProperties
Imports QDAPI.Estimate
Imports LorsaTro.Data
Imports QDAPICore = QDAPI.APICore


Namespace Quick_Devis.NET
Partial Public Class clMinutes
	Implements IEditColumns

#Region "Declarations"



#End Region


#Region "Column Management"

	''' <summary>
	''' Gets the column list from WbkViewColumns and drops the two temporary quantity columns so
	''' they are never offered; on any error it reports it and returns Nothing.
	''' </summary>
	Public Function GetAllColumns() As SortedList(Of String, String) Implements IEditColumns.GetAllColumns
		Try
			Dim ColumnsCB As SortedList(Of String, String)
			ColumnsCB = WbkViewColumns.GetAllColumns(VarColsMinutes, False, False)

			' IndexOfValue searches values, not keys, and returns -1 when the name is absent; only
			' the first match is removed.
			Dim index As Integer = ColumnsCB.IndexOfValue("QuantityInOptions")
			If index >= 0 Then
				ColumnsCB.RemoveAt(index)
			End If

			index = ColumnsCB.IndexOfValue("QuantityInMinutes")
			If index >= 0 Then
				ColumnsCB.RemoveAt(index)
			End If


			Return ColumnsCB
		Catch ex As Exception
			MyError(ex, True)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Unlike the column lists, the field sets are returned without removing the temporary quantity
	''' columns.
	''' </summary>
	Friend Function GetAllSetOfFields() As SortedList(Of String, String)
		Try
			Dim ColumnsCB As SortedList(Of String, String)
			ColumnsCB = WbkViewColumns.GetAllSetOfFields(VarColsMinutes)

			Return ColumnsCB
		Catch ex As Exception
			MyError(ex, True)
			Return Nothing
		End Try
	End Function

	Private Function IEditColumns_GetAllSetOfFields() As SortedList(Of String, String) Implements IEditColumns.GetAllSetOfFields
		Return Me.GetAllSetOfFields
	End Function

	''' <summary>
	''' Same filtering as GetAllColumns but on the invisible columns only; Nothing is returned after
	''' a reported error.
	''' </summary>
	Public Function GetInvisibleColumns() As SortedList(Of String, String) Implements IEditColumns.GetInvisibleColumns
		Try
			Dim ColumnsCB As SortedList(Of String, String)
			ColumnsCB = WbkViewColumns.GetInvisibleColumns(VarColsMinutes)
			' remove temporary columns QuantityInOptions and QuantityInMinutes
			Dim index As Integer = ColumnsCB.IndexOfValue("QuantityInOptions")
			If index >= 0 Then
				ColumnsCB.RemoveAt(index)
			End If

			index = ColumnsCB.IndexOfValue("QuantityInMinutes")
			If index >= 0 Then
				ColumnsCB.RemoveAt(index)
			End If

			Return ColumnsCB
		Catch ex As Exception
			MyError(ex, True)
			Return Nothing
		End Try
	End Function

	Friend Function GetInvisibleSetOfFields() As SortedList(Of String, String)
		Try
			Dim ColumnsCB As SortedList(Of String, String)
			ColumnsCB = WbkViewColumns.GetInvisibleSetOfFields(VarColsMinutes)

			Return ColumnsCB
		Catch ex As Exception
			MyError(ex, True)
			Return Nothing
		End Try
	End Function

	Private Function IEditColumns_GetInvisibleSetOfFields() As SortedList(Of String, String) Implements IEditColumns.GetInvisibleSetOfFields
		Return Me.GetInvisibleSetOfFields
	End Function

	''' <summary>
	''' State stays Busy for the whole insert and is reset in Finally; the repaint runs after the
	''' Try block, so it also happens when the insert was rolled back.
	''' </summary>
	Friend Sub ColumnsInsert(ByVal Columns() As String)
		Try

			State = ClassState.Busy
			clUndo.BeginTransaction("", Nothing, False)
			WbkViewColumns.ColumnsInsert(wbView, VarColsMinutes, Columns, AddressOf estimate.SetColumnPositions, Estimate.View.Minute)
			clUndo.CommitTransaction(Nothing)
		Catch ex As Exception
			clUndo.RollBackTransaction()
			MyError(ex, True)
		Finally
			State = ClassState.Idle
		End Try
		RepaintView(True, Nothing)
	End Sub

	Private Sub IEditColumns_ColumnsInsert(ByVal Columns() As String) Implements IEditColumns.ColumnsInsert
		Me.ColumnsInsert(Columns)
	End Sub

	Friend Sub ColumnsRemove(ByVal cut As Boolean)
		Dim needRepaint As Boolean
		Try
			clUndo.BeginTransaction("", Nothing, False)
			' ColumnsToPaste is the same list that ColumnsPaste later reads, and VarInfoOnPosition
			' is refilled through FillInfoOnPositionTables.
			needRepaint = WbkViewColumns.ColumnsRemove(wbView, VarColsMinutes, cut, AddressOf estimate.SetColumnPositions, Estimate.View.Minute, ColumnsToPaste, AddressOf FillInfoOnPositionTables, VarInfoOnPosition)
			' For admin users the field positions are adapted inside the same transaction, so an
			' undo reverts both steps together.
			If estimate.UserProfile.Admin Then
				estimate.AdaptPositionOfFields()
			End If

			clUndo.CommitTransaction(Nothing)
		Catch ex As Exception
			clUndo.RollBackTransaction()
			MyError(ex, True)
		End Try
		' needRepaint stays False when an exception occurred, so a failed removal does not
		' repaint.
		If needRepaint Then
			RepaintView(True, Nothing)
		End If
	End Sub

	Private Sub IEditColumns_ColumnsRemove(ByVal cut As Boolean) Implements IEditColumns.ColumnsRemove
		Me.ColumnsRemove(cut)
	End Sub

	''' <summary>
	''' Runs with no undo transaction, no State change and no repaint here; Me is handed over so
	''' WbkViewColumns can call back into this view.
	''' </summary>
	Friend Sub ColumnsPaste()
		Try
			WbkViewColumns.ColumnsPaste(wbView, VarColsMinutes, ColumnsToPaste, AddressOf estimate.SetColumnPositions, Estimate.View.Minute, Me)
		Catch ex As Exception
			MyError(ex, True)
		End Try
	End Sub

	Private Sub IEditColumns_ColumnsPaste() Implements IEditColumns.ColumnsPaste
		Me.ColumnsPaste()
	End Sub

	Friend Sub ColumnsLeft()
		Dim needRepaint As Boolean
		Try
			State = ClassState.Busy
			clUndo.BeginTransaction("", Nothing, False)
			' Only the left move receives FirstVisiblecolumn; the right move does not.
			needRepaint = WbkViewColumns.ColumnsLeft(wbView, VarColsMinutes, AddressOf estimate.SetColumnPositions, Estimate.View.Minute, FirstVisiblecolumn, VarInfoOnPosition)
			clUndo.CommitTransaction(Nothing)
			' State is set Idle before the repaint so the repaint runs with the class idle;
			' Finally sets it again on the failure path.
			State = ClassState.Idle
			If needRepaint Then
				RepaintView(True, Nothing)
			End If
		Catch ex As Exception
			clUndo.RollBackTransaction()
			MyError(ex, True)
		Finally
			State = ClassState.Idle
		End Try
	End Sub

	Private Sub IEditColumns_ColumnsLeft() Implements IEditColumns.ColumnsLeft
		Me.ColumnsLeft()
	End Sub

	Friend Sub ColumnsRight()
		Dim needRepaint As Boolean
		Try
			State = ClassState.Busy
			clUndo.BeginTransaction("", Nothing, False)
			needRepaint = WbkViewColumns.ColumnsRight(wbView, VarColsMinutes, AddressOf estimate.SetColumnPositions, Estimate.View.Minute, VarInfoOnPosition)
			clUndo.CommitTransaction(Nothing)
			State = ClassState.Idle
			If needRepaint Then
				RepaintView(True, Nothing)
			End If
		Catch ex As Exception
			clUndo.RollBackTransaction()
			MyError(ex, True)
		Finally
			State = ClassState.Idle
		End Try
	End Sub

	Private Sub IEditColumns_ColumnsRight() Implements IEditColumns.ColumnsRight
		Me.ColumnsRight()
	End Sub


	''' <summary>
	''' Sets or clears bit 2 of each Collapsed flag for the column groups touched by the selection:
	''' selected visible columns get the bit, the other columns of the same groups lose it. With no
	''' undo transaction and no repaint here, each changed definition is only pushed through
	''' SetColumnDefinition.
	''' </summary>
	Friend Sub ShowColumnWhenCollapsed()


		Dim SetCol As List(Of Integer) = New List(Of Integer)
		Dim ColToUncollapse As List(Of Integer) = New List(Of Integer)

		Dim rng As IRange, index As Integer
		For Each rng In wbView.RangeSelection.Columns
			If Not rng.Hidden Then
				index = rng.Column
				SetCol.Add(index)
				' entire column is not always selected, then index columns may belong to other ranges
				Dim rngEntireMerge As IRange = wsheet.Cells(0, rng.Column).MergeArea

				' Reusing index as the loop variable is harmless here because the selected column
				' was already added to SetCol.
				For index = rngEntireMerge.Column To rngEntireMerge.Column + rngEntireMerge.ColumnCount - 1
					If Not ColToUncollapse.Contains(index) Then
						ColToUncollapse.Add(index)
					End If
				Next
			End If

		Next rng

		Dim VarInfoOnPosition_index As Integer


		For Each VarInfoOnPosition_index In ColToUncollapse
			' Columns with no position entry are skipped.
			If VarInfoOnPosition.ContainsKey(VarInfoOnPosition_index) Then

				Dim ColumnId As String = VarInfoOnPosition.Item(VarInfoOnPosition_index).ColumnID

				Dim ColumnDef As QDAPI.ColumnDefiner

				ColumnDef = VarColsMinutes.Item(ColumnId)
				If SetCol.Contains(VarInfoOnPosition_index) Then
					' Example: Collapsed = 1 becomes 3; a column already at 3 is skipped, so no
					' redundant update is made.
					If (ColumnDef.Collapsed And 2) = 2 Then
						GoTo next_column
					End If
					ColumnDef.Collapsed = ColumnDef.Collapsed Or 2
				Else
					If (ColumnDef.Collapsed And 2) = 0 Then
						GoTo next_column
					End If

					' And 1 keeps only bit 0, so 3 becomes 1 and 2 becomes 0; any bit other than
					' bit 0 is cleared as well.
					ColumnDef.Collapsed = ColumnDef.Collapsed And 1
				End If
				estimate.SetColumnDefinition(Estimate.View.Minute, ColumnDef, False, True, "", True)
				' The updated definition is stored back under the same column ID after being
				' pushed to the estimate.
				VarColsMinutes.Item(ColumnId) = ColumnDef
			End If
next_column:
		Next


	End Sub

	Friend Sub ColumnsDefaultFormat()
		Try
			clUndo.BeginTransaction("", Nothing, False)
			Dim needRepaint As Boolean = WbkViewColumns.ColumnsDefaultFormat(AddressOf estimate.SetColumnDefinitionToDefault, -1)
			' Row 0 cleanup is inside the transaction, so a failure there also rolls back the
			' format reset.
			estimate.FieldCleanRow0()
			clUndo.CommitTransaction(Nothing)
			If needRepaint Then
				RepaintView(True, Nothing)

			End If
		Catch ex As Exception
			clUndo.RollBackTransaction()
			MyError(ex, True)
		End Try
	End Sub


	Private Sub IEditColumns_ColumnsDefaultFormat() Implements IEditColumns.ColumnsDefaultFormat
		Me.ColumnsDefaultFormat()
	End Sub

	Friend Sub ColumnsDefaultTitles()
		' No undo transaction is opened; the view repaints only when the title reset reports a
		' change.
		If WbkViewColumns.ColumnsDefaultTitles(AddressOf estimate.UpdateShownNames) Then
			RepaintView(True, Nothing)
		End If
	End Sub

	Private Sub IEditColumns_ColumnsDefaultTitles() Implements IEditColumns.ColumnsDefaultTitles
		Me.ColumnsDefaultTitles()
	End Sub


	''' <summary>
	''' Has no Catch, so errors propagate to the caller, but Finally always restores the sheet
	''' protection.
	''' </summary>
	Friend Sub AutofitColumnwidth()
		Try
			frmEstimate.UnprotectBOQ()
			Dim rng As IRange
			' Column 0 is subtracted so the first column is never resized; Subtract gives Nothing
			' when only column 0 was selected.
			rng = wbView.RangeSelection.EntireColumn.Subtract(wbView.RangeSelection.Worksheet.Cells(0, 0).EntireColumn)
			If Not rng Is Nothing Then
				rng.EntireColumn.AutoFit()
				' Passing the autofitted range to ColumnsWidthStore keeps the stored widths in
				' line with the sheet.
				ColumnsWidthStore(rng, True)

			End If
		Finally
			frmEstimate.ProtectBOQ()
		End Try
	End Sub

	Friend Sub ColumnWidth(ByVal Width As Double)
		Dim rng As IRange
		' Unlike autofit, this subtracts from the raw selection rather than its entire columns,
		' again excluding column 0.
		rng = wbView.RangeSelection.Subtract(wbView.RangeSelection.Worksheet.Cells(0, 0).EntireColumn)


		If Not rng Is Nothing Then
			frmEstimate.UnprotectBOQ()
			rng.ColumnWidth = Width
			frmEstimate.ProtectBOQ()
			ColumnsWidthStore(rng, True)
		End If

	End Sub

	Friend Sub ColumnWidth()
		Dim frmColumnWidth As frmColumnWidth = Nothing
		Try
			frmColumnWidth = WbkViewColumns.ColumnWidth(wbView, True)
			' The dialog reports its outcome as a string; Cancel still reaches Finally, so the
			' dialog is disposed on every path.
			Select Case frmColumnWidth.result
				Case "OK"
					' A non-numeric entry is ignored without a message.
					If IsNumeric(frmColumnWidth.ColumnWidth) Then
						ColumnWidth(frmColumnWidth.ColumnWidth)
					End If
				Case "Cancel"

					Exit Sub
				Case "Drag"
					' Drag mode leaves the sheet unprotected with headings shown so the user can
					' drag borders; this method does not restore them.
					If Not ColumnWidthMode Then
						ColumnWidthMode = True
						frmEstimate.UnprotectBOQ()
						wsheet.WindowInfo.DisplayHeadings = True
					End If
			End Select
		Catch ex As Exception
			MyError(ex, True)
		Finally
			If Not frmColumnWidth Is Nothing Then
				frmColumnWidth.Dispose()
			End If
		End Try

	End Sub

	Private Sub IEditColumns_ColumnWidth() Implements IEditColumns.ColumnWidth
		Me.ColumnWidth()
	End Sub

	Friend Sub ColumnsSaveLayout()
		Dim ColumnLayoutSettings As New ColumnLayoutSettings
		ColumnLayoutSettings.SaveLayout(estimate.MyAPI, VarColsMinutes)
	End Sub

	Private Sub IEditColumns_ColumnsSaveLayout() Implements IEditColumns.ColumnsSaveLayout
		Me.ColumnsSaveLayout()
	End Sub

	Friend Sub ColumnsLoadLayout()
		' When no layout is loaded, nothing is applied and no repaint happens.
		Dim ColumnLayoutSettings As ColumnLayoutSettings = ColumnLayoutSettings.LoadLayout(estimate.MyAPI)
		If Not ColumnLayoutSettings Is Nothing Then
			ColumnLayoutSettings.ApplyLayout(Estimate.View.Minute, estimate, VarColsMinutes)
			RepaintView(False)
		End If
	End Sub

	Private Sub IEditColumns_ColumnsLoadLayout() Implements IEditColumns.ColumnsLoadLayout
		Me.ColumnsLoadLayout()
	End Sub

	Friend Sub ColumnNumberFormat(ByVal format As String)
		' Ignores the call unless the class is Idle, which keeps it from running while another
		' command is busy.
		If Not State = ClassState.Idle Then
			Return
		End If

		wbView.BeginUpdate()
		frmEstimate.UnprotectBOQ()
		State = ClassState.Busy
		Try

			clUndo.BeginTransaction("", Nothing, False)
			' Only whole-column selections are changed; otherwise an empty transaction is
			' committed and the view is still repainted.
			If wsheet.WindowInfo.RangeSelection.IsEntireColumns Then
				For Each RangeSelection As IRange In wbView.RangeSelection.Areas
					Dim colmin = RangeSelection.Column
					Dim colmax = RangeSelection.Column + RangeSelection.ColumnCount - 1
					For ColIndex = colmin To colmax
						' Every column of every selected area must have a position entry; a
						' missing one throws and rolls the transaction back.
						Dim coldef As QDAPI.ColumnDefiner = VarColsMinutes.Item(VarInfoOnPosition(ColIndex).ColumnID)

						' The new NumberFormat is derived from the column's FieldFormat together
						' with the requested format.
						coldef.NumberFormat = FormatNumberToUS(coldef.FieldFormat, format)
						estimate.SetColumnDefinition(Estimate.View.Minute, coldef, False, True, "", True)
					Next
				Next
			End If

			clUndo.CommitTransaction(Nothing)
		Catch ex As Exception
			clUndo.RollBackTransaction()
			MyError(ex, True)
		Finally
			State = ClassState.Idle
			frmEstimate.ProtectBOQ()
			' EndUpdate sits in Finally so it always pairs with the BeginUpdate above, even after
			' an error.
			wbView.EndUpdate()
		End Try
		RepaintView(True, Nothing)
	End Sub

	''' <summary>
	''' Has no declared return type, so under Option Strict Off it returns Object holding a Boolean.
	''' Named columns are tested against estimate features first, other columns against the hide
	''' flag of the given view type, and then a final Database-view rule applies.
	''' </summary>
	Public Shared Function FieldAllowedAccordingToFeatures(ByVal estimate As QDAPI.Estimate, ByVal coldef As QDAPI.ColumnDefiner, ByVal viewtype As ViewType)
		Select Case coldef.ColumnId
			Case "InternalArticleName"
				If viewtype <> ViewType.Database Then
					Return False
				End If
			Case "ReferenceToInternalArticle"
				If Not estimate.DatabaseOfEstimate Then
					Return False
				End If
			Case "TaskInGantt", "Gantt_StartDate", "Gantt_EndDate", "Gantt_Duration", "Gantt_SetStartDate", "Gantt_SetDuration"
				' Example: Gantt_StartDate is refused whenever Gantt is disabled, and in Database
				' view also when Gantt is hosting-oriented or in WBS.
				If estimate.GanttFeature = QDAPI.Estimate.EGantt.Disabled OrElse
				   (viewtype = ViewType.Database AndAlso
				   (estimate.GanttIsHostingOriented OrElse
				   estimate.GanttInWBS)) Then
					Return False
				End If
			Case "WorkbookID"
				' Only the view type whose value is 0 keeps this column.
				If viewtype <> 0 Then
					Return False
				End If
			Case Else
				' View types other than Normal, Database and Hat get no hide-flag check.
				Select Case viewtype
					Case ViewType.Normal
						If coldef.HideInCore = QDAPI.ColumnDefiner.HideInView.HideTrue Then
							Return False
						End If
					Case ViewType.Database
						If coldef.HideInDatabaseOfEstimate = QDAPI.ColumnDefiner.HideInView.HideTrue Then
							Return False
						End If
					Case ViewType.Hat
						If coldef.HideInOverheadMinute = QDAPI.ColumnDefiner.HideInView.HideTrue Then
							Return False
						End If
				End Select

		End Select

		' Columns that passed the checks above still reach this rule: in Database view a WBS or
		' hosting-oriented column is allowed only if it is one of the six quantity-related IDs.
		If viewtype = ViewType.Database AndAlso coldef.IsWBSOrHostingOriented Then
			If coldef.ColumnId <> "FORMULA_FOR_QUANTITY" AndAlso
			 coldef.ColumnId <> "EVALUATED_QUANTITY" AndAlso
			 coldef.ColumnId <> "QUANTITY_FACTOR" AndAlso
			 coldef.ColumnId <> "LOCAL_THROUGHPUT" AndAlso
			 coldef.ColumnId <> "COREDATABASEOVERHEAD" AndAlso
			 coldef.ColumnId <> "COMMENT_ABOUT_QUANTITY" Then
				Return False
			End If
		End If
		Return True
	End Function


#End Region

End Class
End Namespace
