' A dialog for choosing which of an estimate's article columns to impose on an article database.
' The constructor reuses the already-open database whose path matches, or opens it itself. It then
' filters and remaps the estimate's column definitions and lists the eligible ones by shown name,
' pre-checking those whose ColumnId the database already has. Each check change recounts the joins
' the selection needs, and OK is disabled at 64 or more. On OK the checked definitions are
' appended to SelectedColdefs.
Imports QDAPI

Namespace Quick_Devis.NET
Public Class frmImposeEstimate
	''' <summary>
	''' The dialog's result. Text-table columns are added here unconditionally by the constructor,
	''' and checked list items are appended on OK.
	''' </summary>
	Public SelectedColdefs As List(Of ColumnDefiner) = New List(Of ColumnDefiner)

	''' <summary>
	''' The estimate's column map, also looked up with keys built as SetOfFields &amp;
	''' "_KindAndName", "_NameAndKind" or "_FullName".
	''' </summary>
	Private varcols As Dictionary(Of String, ColumnDefiner)

	''' <summary>
	''' Maps each name shown in lstUpdate to its definition. When two definitions share a shown
	''' name, the first one wins.
	''' </summary>
	Private NamesAndColdefs As Dictionary(Of String, ColumnDefiner) = New Dictionary(Of String, ColumnDefiner)

	''' <summary>
	''' Set during bulk check changes so that ItemCheck does not recount once per item.
	''' </summary>
	Private busy As Boolean = False

	''' <summary>
	''' Makes the path comparison ignore case and surrounding spaces.
	''' </summary>
	Private Function CaseTrim(StringGiven As String) As String
		Return Trim(UCase(StringGiven))
	End Function

	Public Sub New(ByVal estimate As Estimate, ByVal DBFullPath As String)

		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.

		Dim WeOpenedTheAnalysisDb As Boolean = False
		Dim AnalysisDBIsAlreadyOpened As Boolean = False

		Dim AnalysisDb As ArticleDatabase ' La base de données d'articles utilisée pour les analyses

		' On a match, the loop variable is left holding the already-open database.
		For Each AnalysisDb In estimate.MyAPI.ArticleDatabases
			If CaseTrim(AnalysisDb.FullPathToDb) = CaseTrim(DBFullPath) Then
				AnalysisDBIsAlreadyOpened = True
				Exit For
			End If
		Next

		If Not AnalysisDBIsAlreadyOpened Then
			Try
				AnalysisDb = estimate.MyAPI.OpenArticleDatabase(DBFullPath, False, False)
				WeOpenedTheAnalysisDb = True
			Catch ex As Exception
				' If the database cannot be opened, the dialog is left with an empty list.
				Return
			End Try
		End If


		Try
		Dim varcolsarticles = AnalysisDb.GetColumnDefinitionMap()
		varcols = estimate.GetColumnDefinitionMap()
		For Each coldef In varcols.Values
			If coldef.ForArticles Then
				' RowID is reserved for the system but is still let through.
				If coldef.ReservedForSystem = False OrElse coldef.ColumnId = "RowID" Then
					Select Case coldef.ColumnId
						Case "SYNCHRONIZEWHENUNIQUE"
							coldef.FromWhichTable = FromWhichTableEnum.ArticleNumeric
							coldef.HardColumnName = "NumericValues"
						Case "TaskInGantt"
							If estimate.GanttInMinutes Then
								coldef.FromWhichTable = FromWhichTableEnum.ArticleNumeric
								coldef.HardColumnName = "TextValue"
								coldef.ColumnId = coldef.ColumnId.ToUpper
							Else
								Continue For
							End If
						Case "Gantt_SetStartDate", "Gantt_SetDuration"
							If estimate.GanttFeature = Estimate.EGantt.umGanttNone Then
								Continue For
							End If
							coldef.FromWhichTable = FromWhichTableEnum.ArticleNumeric
							coldef.HardColumnName = "NumericValues"
							coldef.ColumnId = coldef.ColumnId.ToUpper
						Case "WorkbookID", "HAS_REFERENCE_IN_BOQ"
							Continue For
						Case Else
							Select Case coldef.FromWhichTable
								Case FromWhichTableEnum.ArticleText
									SelectedColdefs.Add(coldef)
									Continue For
								' Kind-ID columns with no position take the first positive
								' position among their set's KindAndName, NameAndKind and FullName
								' columns. For example, if Mat_KindAndName is 0 and
								' Mat_NameAndKind is 3, the column gets 3.
								Case FromWhichTableEnum.ArticleText + 1 To FromWhichTableEnum.ArticleNumeric
									If (coldef.HardColumnName = "MaterialKindID" Or coldef.HardColumnName = "TimeKindID") And coldef.PositionOfField <= 0 Then
										If varcols(coldef.SetOfFields & "_" & "KindAndName").PositionOfField > 0 Then
											coldef.PositionOfField = varcols(coldef.SetOfFields & "_" & "KindAndName").PositionOfField
										ElseIf varcols(coldef.SetOfFields & "_" & "NameAndKind").PositionOfField > 0 Then
											coldef.PositionOfField = varcols(coldef.SetOfFields & "_" & "NameAndKind").PositionOfField
										ElseIf varcols(coldef.SetOfFields & "_" & "FullName").PositionOfField > 0 Then
											coldef.PositionOfField = varcols(coldef.SetOfFields & "_" & "FullName").PositionOfField
										End If
									End If
								' Price columns are moved to the article numeric table with an
								' upper-cased id and no set of fields. Only the hard columns
								' listed below are kept.
								Case FromWhichTableEnum.Prices
									coldef.FromWhichTable = FromWhichTableEnum.ArticleNumeric
									coldef.ColumnId = coldef.ColumnId.ToUpper
									coldef.SetOfFields = ""
									Select Case coldef.HardColumnName
										Case "CurrencyPL", "PlannerKindID", "Curve"
											coldef.HardColumnName = "TextValue"
										Case "CostPerUnitPL", "Instruction", "StartPeriod", "Duration", "NoEscalation"
											coldef.HardColumnName = "NumericValues"
										Case Else
											Continue For
									End Select
								Case Else
									Continue For
							End Select
					End Select
					If Not NamesAndColdefs.ContainsKey(coldef.ShownNameNoSlash("", False, False)) Then
						NamesAndColdefs.Add(coldef.ShownNameNoSlash("", False, False), coldef)
					End If
				End If
			End If
		Next coldef
		Dim lstNames As List(Of String) = New List(Of String)(NamesAndColdefs.Keys)
		lstNames.Sort()

		lstUpdate.Items.AddRange(lstNames.ToArray)
		For i As Integer = 0 To lstUpdate.Items.Count - 1
			Dim colname = CStr(lstUpdate.Items(i))
			' Pre-checks the columns whose ColumnId the article database already has.
			If varcolsarticles.ContainsKey(NamesAndColdefs(colname).ColumnId) Then
				lstUpdate.SetItemChecked(i, True)
			End If
		Next

		FillNrJoins()

		Finally
		' Closes the database only when this constructor opened it, so an already-open one stays
		' open.
		If WeOpenedTheAnalysisDb Then
			AnalysisDb.Close()
		End If
		End Try
	End Sub

	Private Sub btnSelectAll_Click(sender As Object, e As EventArgs) Handles btnSelectAll.Click
		busy = True
		For i As Integer = 0 To lstUpdate.Items.Count - 1
			lstUpdate.SetItemChecked(i, True)
		Next
		busy = False
		FillNrJoins()
	End Sub

	Private Sub btnSelectNone_Click(sender As Object, e As EventArgs) Handles btnSelectNone.Click
		busy = True
		For i As Integer = 0 To lstUpdate.Items.Count - 1
			lstUpdate.SetItemChecked(i, False)
		Next
		busy = False
		FillNrJoins()
	End Sub

	Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
		' Definitions are appended in CheckedItems order, after any text columns added at
		' construction.
		For Each itemname As String In lstUpdate.CheckedItems
			If NamesAndColdefs.ContainsKey(itemname) Then
				SelectedColdefs.Add(NamesAndColdefs(itemname))
			End If
		Next itemname

		Me.DialogResult = DialogResult.OK
		Me.Close()
	End Sub

	Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
		Me.DialogResult = DialogResult.Cancel
		Me.Close()
	End Sub

	''' <summary>
	''' CurrentItem carries the pending change, because ItemCheck fires before CheckedItems reflects
	''' the new state.
	''' </summary>
	Private Sub FillNrJoins(Optional ByVal CurrentItem As String = "", Optional ByVal CurrentItemChecked As Boolean = False)
		Dim lstIncFields As List(Of String) = New List(Of String)
		Dim nrIncFields As Integer = 0

		Dim lstSelectedNames As List(Of String) = New List(Of String)
		For Each strtmp As String In lstUpdate.CheckedItems
			lstSelectedNames.Add(strtmp)
		Next

		If CurrentItem <> "" Then
			If CurrentItemChecked Then
				If Not lstSelectedNames.Contains(CurrentItem) Then
					lstSelectedNames.Add(CurrentItem)
				End If
			Else
				If lstSelectedNames.Contains(CurrentItem) Then
					lstSelectedNames.Remove(CurrentItem)
				End If
			End If
		End If

		For Each itemname As String In lstSelectedNames
			If NamesAndColdefs.ContainsKey(itemname) Then
				Dim coldef As ColumnDefiner = NamesAndColdefs(itemname)
				' Columns that share a non-empty set outside the numeric table need one join per
				' set, and every other column needs its own. For example, three columns of set A
				' plus two numeric columns give 1 + 2 = 3.
				If coldef.SetOfFields <> "" AndAlso coldef.FromWhichTable <> FromWhichTableEnum.ArticleNumeric Then
					If Not lstIncFields.Contains(coldef.SetOfFields) Then
						lstIncFields.Add(coldef.SetOfFields)
					End If
				Else
					nrIncFields += 1
				End If
			End If
		Next
		nrIncFields += lstIncFields.Count()

		lblNeededJoins.Text = String.Format(My.Resources.Resources.NeededJoins, nrIncFields)

		' At 64 or more joins, the label turns red and OK is blocked.
		If nrIncFields >= 64 Then
			lblNeededJoins.ForeColor = Drawing.Color.Red
			btnOK.Enabled = False
		Else
			lblNeededJoins.ForeColor = Drawing.Color.Black
			btnOK.Enabled = True
		End If
	End Sub

	Private Sub lstUpdate_ItemCheck(sender As Object, e As EventArgs) Handles lstUpdate.ItemCheck
		' During Select All or None, the caller recounts once after the loop instead.
		If busy Then Return

		Dim ev As ItemCheckEventArgs = CType(e, ItemCheckEventArgs)

		FillNrJoins(CType(lstUpdate.Items(ev.Index), String), ev.NewValue = CheckState.Checked)
	End Sub

End Class
End Namespace
