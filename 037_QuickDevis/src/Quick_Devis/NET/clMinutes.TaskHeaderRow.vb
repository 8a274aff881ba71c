' Writes and formats the header rows of one task in the minutes worksheet, and provides helpers
' for horizontal scrolling, column-width changes, checking typed text against column lists, and
' mapping a sheet row back to the task and line it edits. FillTaskHeaderTaskRow reads the task's
' info and stored description image, then fills the label, quantity, copied totals, WBS values and
' description columns. It colors and locks each header row from the user profile, registers the
' task in TasksLoaded, and returns the number of rows written so the caller can advance. SumFields
' is built on the first call that needs it and reused while it is not Nothing. The sheet is
' unprotected for the whole fill and protected again in Finally, even when an exception escapes.
Imports MelneRia
Imports QDAPI
Imports Ixdaza.CommonApi
Imports Ixdaza.CommonApi.BlobManagement
Imports SpreadsheetGear
Imports SpreadsheetGear.Controls

Namespace Quick_Devis.NET
Public Partial Class clMinutes
	Implements IEditColumns








#Region "ROW FORMATTING"


    ''' <summary>
    ''' Returns RowsNeededForDescriptions, plus 2 when linked-task rows are added. For example, a
    ''' three-entry description buffer with MinutesShowAll set gives 3, and the same task linked to
    ''' a different parent gives 5.
    ''' </summary>
    Private Function FillTaskHeaderTaskRow(row As Integer, reinit As Boolean, Branch As Boolean, ChildTaskindex As String, ParentTaskIndex As String, IsParent As Boolean, IsChild As Boolean, IsFromOtherUser As Boolean) As Integer
        Dim tcolor As System.Drawing.Color = System.Drawing.Color.FromArgb(MinutesTaskColor)
        Dim forecolor As System.Drawing.Color = Utility.GetMatchingForeColor(tcolor)
        Dim cd As ColumnDefiner
        Dim RowsNeededForDescriptions As Integer = 1
        Try
            frmEstimate.UnprotectBOQ()
            Dim tskinfo As New Estimate.TaskInfo
            estimate.GetTaskInfo(ChildTaskindex, tskinfo)
            Dim bqTskS As New BoQTaskImage
            ' When DataMemo is Nothing, bqTskS stays a new empty image, and the description loop
            ' below writes blanks because it tests DataMemo rather than the buffer.
            If tskinfo.DataMemo IsNot Nothing Then bqTskS = BlobManager.GetBoqTaskImage(tskinfo.DataMemo)
            ' The header takes one row per description buffer entry, so a buffer of three entries
            ' needs three rows.
            If bqTskS.BoQTaskBuffer IsNot Nothing Then RowsNeededForDescriptions = bqTskS.BoQTaskBuffer.Length

            ' When not showing everything, only buffer entry 0 is drawn and the header collapses
            ' to a single row.
            If MinutesShowAll = False Then RowsNeededForDescriptions = 1

            cd = VarColsMinutes("LineNumber")
            If cd.PositionOfField > 0 Then
                Select Case ChildTaskindex
                    Case "YYYY"
                        Cells.SetText(row, cd.PositionOfField, My.Resources.BaseTask)
                    Case "ZZZZ"
                        Cells.SetText(row, cd.PositionOfField, My.Resources.OverheadTask)
                    Case Else
                        Cells.SetText(row, cd.PositionOfField, tskinfo.Label)
                End Select
            End If

            If ColQuantity > 0 Then
                ' A ByTotal quantity is written as text with a total suffix, so the cell is no
                ' longer numeric; the row is autofitted to make room for the longer text.
                If tskinfo.ByTotal Then
                    Cells.SetText(row, ColQuantity, tskinfo.Quantity & " (" & My.Resources.General_TOTAL & ")")
                    wsheet.Cells.Item(row, 0).EntireRow.AutoFit()
                Else
                    Cells.SetNumber(row, ColQuantity, tskinfo.Quantity)
                End If
            End If


            If tskinfo.IsAMinute Then
                Dim SumROw As Integer
                ' With reinit, totals are read from the row found by GetRowWithTotals; otherwise
                ' they are read from the header row itself.
                If reinit Then
                    SumROw = GetRowWithTotals(row)
                Else
                    SumROw = row
                End If
                ''get totals in row
                ''if ByTotal do not multiply quantitiesby tskinfo.Quantity
                If SumFields Is Nothing Then
                    SumFields = New Dictionary(Of String, Object)
                    estimate.GetRowInfo(ParentTaskIndex, Nothing, Estimate.GetRowInfoMode.MultipleGBLinesStartingAt__OR___Specific, SumFields, MinutesGrouped, 0, True, True, Estimate.KindAndNames.AllNames_CurrencyNames, True)
                End If
                ' Branch headers skip copying totals entirely.
                If Not Branch Then
                    For Each Fieldname In SumFields.Keys
                        cd = VarColsMinutes(Fieldname)
                        ' Fields of this kind span several adjacent columns with the same
                        ' ColumnId. The loop walks right from the first position and stops at the
                        ' first column with no position info or a different ColumnId, or at 16384.
                        If cd.FromWhichTable = FromWhichTableEnum.FromXsection_FullNameArraysectionYear Then
                            If cd.PositionOfField > 0 Then
                                For m As Integer = cd.PositionOfField To 16384
                                    If VarInfoOnPosition.ContainsKey(m) = False OrElse VarInfoOnPosition.Item(m).ColumnID <> cd.ColumnId Then Exit For
                                    Dim ydbl As Double = 0
                                    ' If the source cell item is Nothing, ydbl stays 0 and a zero
                                    ' is written.
                                    If Cells.Item(SumROw, m) IsNot Nothing Then ydbl = Cells.Item(SumROw, m).Number
                                    ' NaN marks a non-numeric source cell. An empty text or the NA
                                    ' symbol is copied as it is, and any other text becomes the
                                    ' error symbol.
                                    If Double.IsNaN(ydbl) Then
                                        If Cells.Item(SumROw, m).Text = "" Then
                                            Cells.SetText(row, m, "")
                                        ElseIf Cells.Item(SumROw, m).Text = My.Resources.General_SymbolNA Then
                                            Cells.SetText(row, m, My.Resources.General_SymbolNA)
                                        Else
                                            Cells.SetText(row, m, My.Resources.General_SymbolError)
                                        End If
                                    Else
                                        ' Totals are scaled by the task quantity unless ByTotal is
                                        ' set. For example, 12.5 with quantity 4 gives 50, while
                                        ' the same 12.5 with ByTotal stays 12.5.
                                        ydbl *= If(tskinfo.ByTotal, 1, tskinfo.Quantity)
                                        Cells.SetNumber(row, m, ydbl)
                                    End If
                                Next
                            End If
                        Else
                            If cd.PositionOfField > 0 Then
                                ' Summed columns are scaled the same way. Other columns are copied
                                ' as text first, then as a number, and are blanked when neither is
                                ' present.
                                If cd.NeedsSum Then '' If ByTotal do not multiply quantitiesby tskinfo.Quantity
                                    Dim ydbl As Double = Cells.Item(SumROw, cd.PositionOfField).Number
                                    If Double.IsNaN(ydbl) Then
                                        If Cells.Item(SumROw, cd.PositionOfField).Text = "" Then
                                            Cells.SetText(row, cd.PositionOfField, "")
                                        ElseIf Cells.Item(SumROw, cd.PositionOfField).Text = My.Resources.General_SymbolNA Then
                                            Cells.SetText(row, cd.PositionOfField, My.Resources.General_SymbolNA)
                                        Else
                                            Cells.SetText(row, cd.PositionOfField, My.Resources.General_SymbolError)

                                        End If
                                    Else
                                        ydbl *= If(tskinfo.ByTotal, 1, tskinfo.Quantity)
                                        Cells.SetNumber(row, cd.PositionOfField, ydbl)
                                    End If
                                Else
                                    If Cells.Item(SumROw, cd.PositionOfField).Text IsNot Nothing Then
                                        Cells.SetText(row, cd.PositionOfField, Cells.Item(SumROw, cd.PositionOfField).Text)
                                    ElseIf Not Double.IsNaN(Cells.Item(SumROw, cd.PositionOfField).Number) Then
                                        Cells.SetNumber(row, cd.PositionOfField, Cells.Item(SumROw, cd.PositionOfField).Number)
                                    Else
                                        Cells.SetText(row, cd.PositionOfField, "")
                                    End If
                                End If
                            Else
                                Cells.SetText(row, cd.PositionOfField, "")
                            End If
                        End If
                    Next
                End If
            End If

			' A linked branch (parent differs from child) gets two extra rows for the link note,
			' so inner borders are cleared over those as well. For example, 2 description rows
			' plus 2 link rows give 4 rows.
			Dim tottask As Integer = If(ParentTaskIndex = ChildTaskindex, RowsNeededForDescriptions, RowsNeededForDescriptions + 2)
			wsheet.Cells(row, 1, row + tottask - 1, Maxcol).Borders(BordersIndex.InsideHorizontal).LineStyle = LineStyle.None
			' Only the first registration of a task is kept, so a repeated call does not move its
			' recorded start row or header size.
			If TasksLoaded.ContainsKey(ChildTaskindex) = False Then
				Dim ltsk As New LoadedTaskInfo
				ltsk.row = row
				ltsk.nrRowsInHeader = RowsNeededForDescriptions
				ltsk.ParentTask = ParentTaskIndex
				ltsk.IsBranch = Branch
				TasksLoaded.Add(ChildTaskindex, ltsk)
			End If


			' One pass per description row; row is advanced at the end of each pass.
			For count As Integer = 0 To RowsNeededForDescriptions - 1
				' Continuation rows get line numbers -2, -3, and so on, and repeat the task id of
				' the row above, so lookups by row resolve to the same task.
				If count > 0 Then
					Cells.SetNumber(row, ColLineNr, -(count + 1))
					Cells.SetText(row, ColTaskId, GetTaskId(row - 1))
				End If
                ' The whole row is locked and stripped of validation first. Cells are unlocked
                ' again below only when tab "B" is visible in the profile.
                wsheet.Cells(row, 0, row, Maxcol).Locked = True
                wsheet.Cells(row, 0, row, Maxcol).Validation.Delete()
                wsheet.Cells(row, 1, row, Maxcol).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(tcolor)
                wsheet.Cells(row, 1, row, Maxcol).Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(forecolor)
                wsheet.Cells(row, 1, row, Maxcol).FormatConditions.Delete()


                ' The column 0 marker color has a priority order: another user's task wins over
                ' parent, and parent wins over child.
                If IsFromOtherUser Then
                    wsheet.Cells.Item(row, 0).Interior.Color = SpreadsheetGear.Colors.Orange
                ElseIf IsParent Then
                    wsheet.Cells.Item(row, 0).Interior.Color = SpreadsheetGear.Colors.Salmon
                ElseIf IsChild Then
                    wsheet.Cells.Item(row, 0).Interior.Color = SpreadsheetGear.Colors.Pink
                End If

                ' A cell is editable only when the task is not from another user and both the "B"
                ' and "M" column profiles allow editing. The main description column is checked
                ' against the WBS_Description "Condensed" profile, and the other columns against
                ' their own ColumnID with "User".
                If frmEstimate.clUserProfile.GetTabProfile("B", False).Visible Then

                    For Each kvp In Coldescs
                        Dim colnr = kvp.Key
                        If colnr = Coldesc Then
                            wsheet.Cells(row, colnr).Locked = If(IsFromOtherUser, True, Not frmEstimate.clUserProfile.GetColumnProfile("B", "WBS_Description", "Condensed", "").EditAllowed OrElse Not frmEstimate.clUserProfile.GetColumnProfile("M", VarInfoOnPosition(colnr).ColumnID, "", "").EditAllowed)
                        Else
                            wsheet.Cells(row, colnr).Locked = If(IsFromOtherUser, True, Not frmEstimate.clUserProfile.GetColumnProfile("B", VarInfoOnPosition(colnr).ColumnID, "User", "").EditAllowed OrElse Not frmEstimate.clUserProfile.GetColumnProfile("M", VarInfoOnPosition(colnr).ColumnID, "", "").EditAllowed)
                        End If
                    Next

                    If ColLabel > 0 Then wsheet.Cells(row, ColLabel).Locked = If(IsFromOtherUser, True, Not frmEstimate.clUserProfile.GetColumnProfile("B", "WBS_Item", "Condensed", "").EditAllowed OrElse Not frmEstimate.clUserProfile.GetTabProfile("M", False).EditAllowed)

                    For Each kvp In ColUnits
                        Dim colnr = kvp.Key
                        If colnr = ColUnit Then
                            wsheet.Cells(row, colnr).Locked = If(IsFromOtherUser, True, Not frmEstimate.clUserProfile.GetColumnProfile("B", "WBS_Unit", "Condensed", "").EditAllowed OrElse Not frmEstimate.clUserProfile.GetColumnProfile("M", VarInfoOnPosition(colnr).ColumnID, "", "").EditAllowed)
                        Else
                            wsheet.Cells(row, colnr).Locked = If(IsFromOtherUser, True, Not frmEstimate.clUserProfile.GetColumnProfile("B", VarInfoOnPosition(colnr).ColumnID, "User", "").EditAllowed OrElse Not frmEstimate.clUserProfile.GetColumnProfile("M", VarInfoOnPosition(colnr).ColumnID, "", "").EditAllowed)
                        End If
                    Next

                    ' Quantity is also locked when the T1DescriptionAndByQuantities flag is set,
                    ' or when a return-quantity column exists for the current mode (progress
                    ' statement or estimate).
                    If ColQuantity > 0 Then wsheet.Cells(row, ColQuantity).Locked = If(IsFromOtherUser, True, Not frmEstimate.clUserProfile.GetColumnProfile("B", "WBS_Quantity", "Condensed", "").EditAllowed OrElse Not frmEstimate.clUserProfile.GetColumnProfile("M", VarInfoOnPosition(ColQuantity).ColumnID, "", "").EditAllowed OrElse estimate.EditingOptions.GetFlag(clEditingOptions.FL.T1DescriptionAndByQuantities) OrElse (estimate.IsProgressStatement AndAlso frmEstimate.clBoq.ColumnReturnQtyProgress <> -1) OrElse (estimate.IsProgressStatement = False AndAlso frmEstimate.clBoq.ColumnReturnQtyEstimate <> -1))

                End If


                ' WBS values are written only on the first header row, and the fetched dictionary
                ' is kept in TasksLoaded for later use.
                If count = 0 Then
                    If ColWBSFields.Count > 0 Then
                        Try
                            Dim WBSHeaderFields As Dictionary(Of String, Object) = GetWBSValues(ChildTaskindex)
                            TasksLoaded(ChildTaskindex).WBSHeaderFields = WBSHeaderFields
                            For Each Smcolnr In ColWBSFields.Keys
                                ' A WBS value is shown only if its column was found in the WBS
                                ' with "M" for minute tasks, or with "B" for other tasks.
                                If WBSHeaderFields.ContainsKey(ColWBSFields(Smcolnr)) AndAlso ColWBSFieldsFoundInWBS.ContainsKey(Smcolnr) AndAlso
                                ((tskinfo.IsAMinute AndAlso ColWBSFieldsFoundInWBS(Smcolnr).Contains("M")) OrElse (tskinfo.IsAMinute = False AndAlso ColWBSFieldsFoundInWBS(Smcolnr).Contains("B"))) Then
                                    Dim objval As Object
                                    objval = WBSHeaderFields(ColWBSFields(Smcolnr))
                                    ' WBS-oriented return fields are always locked; other WBS
                                    ' columns follow the usual profile rules.
                                    If ColWBSFieldsFoundInWBS.ContainsKey(Smcolnr) AndAlso VarColsMinutes(ColWBSFields(Smcolnr)).WBSOrientedReturnField = False Then
                                        wsheet.Cells(row, Smcolnr).Locked = If(IsFromOtherUser, True, Not frmEstimate.clUserProfile.GetColumnProfile("B", VarInfoOnPosition(Smcolnr).ColumnID, "User", "").EditAllowed OrElse Not frmEstimate.clUserProfile.GetColumnProfile("M", VarInfoOnPosition(Smcolnr).ColumnID, "", "").EditAllowed)
                                    Else
                                        wsheet.Cells(row, Smcolnr).Locked = True
                                    End If
                                    If objval IsNot Nothing AndAlso Not IsDBNull(objval) Then
                                        Dim fnFormat As FieldFormat = VarColsMinutes(ColWBSFields(Smcolnr)).FieldFormat
                                        ' DateYY values are treated as Julian day numbers and
                                        ' written as OADate. Results in 1900 or earlier are not
                                        ' written, and conversion exceptions are swallowed, so the
                                        ' cell keeps its previous value.
                                        If fnFormat = FieldFormat.DateYY Then
                                            Try
                                                Dim dte As DateTime = Common.DateTimeFromJulianDay(CDbl(objval), 0)
                                                If dte.Year > 1900 Then
                                                    objval = dte.ToOADate
                                                    wsheet.Cells(row, Smcolnr).Value = objval
                                                End If
                                            Catch ex As Exception

                                            End Try
                                        Else
                                            wsheet.Cells(row, Smcolnr).Value = objval
                                        End If
                                        ' Gives an empty right-hand neighbour a value, so the WBS
                                        ' value's text does not run on across it.
                                        If wsheet.Cells(row, Smcolnr + 1).ValueType = SpreadsheetGear.ValueType.Empty Then wsheet.Cells(row, Smcolnr + 1).Value = "'"
                                    End If
                                End If
                            Next

                        Catch ex As Exception
                            ' A failure while filling WBS values is reported through MyError, and
                            ' the rest of the header is still drawn.
                            MyError(ex, True)
                        End Try
                    End If

                End If

                ' Coldescs maps each description column to the key used to pick that column's text
                ' out of the multi-language description. Font, alignment, wrap and orientation
                ' come from the buffer entry for this row.
                For Each kvp In Coldescs
                    Dim colnr = kvp.Key
                    If tskinfo.DataMemo IsNot Nothing Then
                        Cells.SetText(row, colnr, LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(bqTskS.BoQTaskBuffer(count).Description, Coldescs(colnr)))
                        wsheet.Cells(row, colnr).Font.Name = bqTskS.BoQTaskBuffer(count).FontName
                        wsheet.Cells(row, colnr).Font.Size = bqTskS.BoQTaskBuffer(count).FontSize
                        wsheet.Cells(row, colnr).Font.Bold = bqTskS.BoQTaskBuffer(count).FontBold
                        wsheet.Cells(row, colnr).Font.Italic = bqTskS.BoQTaskBuffer(count).FontItalic
                        wsheet.Cells(row, colnr).Font.Strikethrough = bqTskS.BoQTaskBuffer(count).FontStrikeThrough
                        wsheet.Cells(row, colnr).Font.Underline = IIf(bqTskS.BoQTaskBuffer(count).FontUnderlined, SpreadsheetGear.UnderlineStyle.Single, SpreadsheetGear.UnderlineStyle.None)
                        wsheet.Cells(row, colnr).WrapText = bqTskS.BoQTaskBuffer(count).WrapText
                        wsheet.Cells(row, colnr).Orientation = bqTskS.BoQTaskBuffer(count).Orientation
                        wsheet.Cells(row, colnr).HorizontalAlignment = bqTskS.BoQTaskBuffer(count).Halign
                        ' The entry's fore color is matched against the task background color so
                        ' the text stays readable on the header fill.
                        Dim fcGroup As System.Drawing.Color = Utility.GetMatchingForeColor(bqTskS.BoQTaskBuffer(count).ForeColor, tcolor)
                        wsheet.Cells(row, colnr).Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(fcGroup)
                    Else
                        Cells.SetText(row, colnr, "")
                    End If
                Next

                For Each kvp In ColUnits
                    Dim colnr = kvp.Key
                    ' Unit columns are picked from the multi-language unit the same way, but
                    ' unlike descriptions they are left untouched when DataMemo is Nothing.
                    If tskinfo.DataMemo IsNot Nothing Then Cells.SetText(row, colnr, LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(bqTskS.BoQTaskBuffer(count).Unit, ColUnits(colnr)))

                Next

                ' Continuation rows show the buffer entry's item in the line-number column instead
                ' of the task label.
                If count > 0 Then
                    cd = VarColsMinutes("LineNumber")
                    If cd.PositionOfField > 0 Then
                        Cells.SetText(row, cd.PositionOfField, bqTskS.BoQTaskBuffer(count).Item)
                    Else
                        Cells.SetText(row, cd.PositionOfField, "")
                    End If
                End If

                If ColQuantity > 0 Then
                    ' Continuation rows show the buffer quantity, blanked when it is "0". The
                    ' first row replaces the task quantity with the buffer text only when the task
                    ' quantity is 0 and the buffer holds a non-zero value; for example, task
                    ' quantity 0 with buffer "5" shows "5".
                    If count > 0 AndAlso bqTskS.BoQTaskBuffer(count).Quantity = "0" Then
                        Cells.SetText(row, ColQuantity, "")
                    ElseIf count > 0 OrElse ((bqTskS.BoQTaskBuffer IsNot Nothing AndAlso bqTskS.BoQTaskBuffer(count).Quantity <> "" AndAlso bqTskS.BoQTaskBuffer(count).Quantity <> "0") AndAlso tskinfo.Quantity = 0) Then
                        Cells.SetText(row, ColQuantity, bqTskS.BoQTaskBuffer(count).Quantity)
                    End If
                End If

                row += 1
            Next

            ' A linked task gets two extra rows with line number -1000 and the task id of the last
            ' header row. The first description column is merged over both rows and shows a note
            ' naming the parent's label.
            If Branch AndAlso ParentTaskIndex <> ChildTaskindex Then
                Dim partsk As New Estimate.TaskInfo
                estimate.GetTaskInfo(ParentTaskIndex, partsk)
                Cells.SetNumber(row, ColLineNr, -(1000))
                Cells.SetNumber(row + 1, ColLineNr, -(1000))
                Cells.SetText(row, ColTaskId, GetTaskId(row - 1))
                Cells.SetText(row + 1, ColTaskId, GetTaskId(row - 1))
                wsheet.Cells(row, 0, row + 1, Maxcol).Locked = True
                wsheet.Cells(row, 0, row + 1, Maxcol).Validation.Delete()

                wsheet.Cells(row, 1, row + 1, Maxcol).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(tcolor)
                wsheet.Cells(row, 1, row + 1, Maxcol).Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(forecolor)

                If IsFromOtherUser Then
                    wsheet.Cells.Item(row, 0, row + 1, 0).Interior.Color = SpreadsheetGear.Colors.Orange
                ElseIf IsParent Then
                    wsheet.Cells.Item(row, 0, row + 1, 0).Interior.Color = SpreadsheetGear.Colors.Salmon
                ElseIf IsChild Then
                    wsheet.Cells.Item(row, 0, row + 1, 0).Interior.Color = SpreadsheetGear.Colors.Pink
                End If

                If FirstDescCol > 0 Then
                    Cells.SetText(row, FirstDescCol, "This task is linked.  It's detail is visible in the task: " & partsk.Label)
                    wsheet.Cells(row, FirstDescCol, row + 1, FirstDescCol).Interior.Color = Colors.Transparent
                    wsheet.Cells(row, FirstDescCol, row + 1, FirstDescCol).HorizontalAlignment = HAlign.Left
                    wsheet.Cells(row, FirstDescCol, row + 1, FirstDescCol).Font.Color = Colors.DarkRed
                    wsheet.Cells(row, FirstDescCol, row + 1, FirstDescCol).Merge()
                End If
                If Branch Then
                    ' A double black bottom border goes under the second link row.
                    wsheet.Cells(row + 1, 0, row + 1, Maxcol).Borders(BordersIndex.EdgeBottom).LineStyle = LineStyle.Double
                    wsheet.Cells(row + 1, 0, row + 1, Maxcol).Borders(BordersIndex.EdgeBottom).Color = Colors.Black
                End If
                ' The two link rows are counted in the returned row total, so the caller skips
                ' past them.
                row += 2
                RowsNeededForDescriptions += 2
            End If

            ' A branch header always ends with a double black bottom border under the last row
            ' written.
            If Branch Then
                wsheet.Cells(row - 1, 0, row - 1, Maxcol).Borders(BordersIndex.EdgeBottom).LineStyle = LineStyle.Double
                wsheet.Cells(row - 1, 0, row - 1, Maxcol).Borders(BordersIndex.EdgeBottom).Color = Colors.Black
            End If

            Return RowsNeededForDescriptions

        Finally
			' Runs even when the fill throws, so the sheet is never left unprotected.
			frmEstimate.ProtectBOQ()
        End Try
    End Function

	Private Sub AdaptVerticalScrollPos()
	End Sub

	Private Sub AdaptHorizontalScrollPos()
		' Clamps pane 3's scroll column to no further right than the active cell and no further
		' left than the split column.
		wsheet.WindowInfo.Panes(3).ScrollColumn = Math.Max(Math.Min(wsheet.WindowInfo.Panes(3).ScrollColumn, wbView.ActiveCell.Column), wsheet.WindowInfo.SplitColumns)
		Dim left, right, top, bottom As Double
		' Measures the position after the active cell and the position at the split column. These
		' are compared with the scrolled pane's origin below.
		wbView.RangeToLocation(wbView.ActiveCell.Row + 1, wbView.ActiveCell.Column + 1, left, top, RangeLocationFlags.TopLeft)
		wbView.RangeToLocation(2, wsheet.WindowInfo.SplitColumns, right, bottom, RangeLocationFlags.TopLeft)
		Dim vtop, vleft As Double
		Dim cptr As Integer = 0
		' Scrolls right one column at a time until the measured distance fits within the view
		' width; cptr ends the loop after more than 100 steps even if it never fits.
		Do While True
			wbView.RangeToLocation(wsheet.WindowInfo.Panes(3).ScrollRow, wsheet.WindowInfo.Panes(3).ScrollColumn, vleft, vtop)
			If right - vleft < (wbView.Width - left) Or cptr > 100 Then Exit Do
			wsheet.WindowInfo.Panes(3).ScrollColumn += 1
			cptr += 1
		Loop
	End Sub

#End Region
    Friend Sub RangeChanged(range As IRange)
        ' In column-width mode a width of 0 is raised to 1 before the widths are stored, so the
        ' column stays visible.
        If Me.ColumnWidthMode And range.ColumnWidth = 0.0 Then range.ColumnWidth = 1.0
        Me.ColumnsWidthStore(range, False)
    End Sub

	''' <summary>
	''' Columns without a validation list always pass. On a match, Index receives the entry's
	''' position in the list; a "[FreeInput]" entry accepts any text and leaves Index unchanged.
	''' </summary>
	Friend Function ValidationCheck(column As Integer, ByVal text As String, ByRef Index As Integer) As Boolean
		If ValidationList.ContainsKey(column) Then
			Dim lst As List(Of String) = ValidationList(column)
			Dim cd As New ColumnDefiner
			If VarColsMinutes.ContainsKey(VarInfoOnPosition(column).ColumnID) Then
				cd = VarColsMinutes.Item(VarInfoOnPosition(column).ColumnID)
				' For these columns, a run of 100 spaces before "[" is collapsed to two spaces, so
				' the typed text matches the list's form.
				If cd.HardColumnName = "FullNameMT" OrElse cd.HardColumnName = "FullNameWF" OrElse cd.ListBox = 5 Then
					text = text.Replace(" ".PadRight(100) & "[", "  [")
				End If
			End If
			If lst.Contains(text) Then
				Index = lst.IndexOf(text)
				Return True

			ElseIf lst.Contains("[FreeInput]") Then
				Return True
			Else
				' Rejected text shows a delayed message, except in the StartPeriod column, which
				' fails silently.
				If cd.HardColumnName <> "StartPeriod" Then frmEstimate.DelayedMessage(My.Resources.Minutes_Msg_EnteredTextNotValid)
				Return False

            End If

        End If
        Return True
    End Function

    Private Function GetTaskAndLineToEditFromRow(Row As Integer, ColumnID As String, ByRef TaskIndex As String, ByRef ParentTaskIndex As String, ByRef LineNumber As Integer, ByRef Mustrepaint As Boolean) As Boolean
        TaskIndex = GetTaskId(Row)
        ParentTaskIndex = GetParentTaskId(Row)
        LineNumber = GetLineNr(Row)
        ' Rows with line number 100000 are redirected only when the Arrows_Headers_and_totals
        ' option is on.
        If LineNumber = 100000 AndAlso estimate.EditingOptions.GetFlag(clEditingOptions.FL.Arrows_Headers_and_totals) Then
            Select Case ColumnID
                Case "QuantityPerUnit", "Quantity", "SetDepth"
                    ' Quantity-type columns edit the virtual row of the set. Both branches then
                    ' point task and parent at the same fixed index string and request a repaint.
                    LineNumber = GetLineNrOfVirtualRowInSet(Row) 'the virtualrow in set
                    If LineNumber = 0 Then Return False
                    ParentTaskIndex = "YYYYYYYYYYYYYYYYYYYYYYYY"
                    TaskIndex = "YYYYYYYYYYYYYYYYYYYYYYYY"
                    Mustrepaint = True
                Case Else
                    Dim id As Long = GetRowID(Row)
                    ' Other columns read the stored LineNumber for the row's RowID through a
                    ' parameterized query on the estimate connection.
                    Dim Cmld As System.Data.SQLite.SQLiteCommand = New System.Data.SQLite.SQLiteCommand("Select LineNumber From Minutes Where RowID = @RowID", estimate.EstimateConnection)
                    Cmld.Parameters.AddWithValue("@RowID", id)
                    Dim objnull = Cmld.ExecuteScalar
                    ' If no row or a NULL comes back, the values taken from the row stay in place
                    ' and no repaint is requested.
                    If objnull IsNot Nothing AndAlso IsDBNull(objnull) = False Then
                        LineNumber = CInt(objnull)
                        ParentTaskIndex = "YYYYYYYYYYYYYYYYYYYYYYYY"
                        TaskIndex = "YYYYYYYYYYYYYYYYYYYYYYYY"
                        Mustrepaint = True
                    End If
                    Cmld.Dispose()

            End Select
        End If
		Return True
    End Function

End Class
End Namespace
