' Decides what the user may do with the current selection on the minutes sheet and drives the
' ribbon from that. CheckSelection sorts the selected range into a TypeOfSelection. It also works
' out the task, the first line number and the line count that row operations act on, and falls
' back to a query on the Minutes table for paste at the bottom. AdaptRibbon copies the minutes
' view settings into frmEstimate.CurrentSettings and classifies the selection with RangeType. It
' then calls AdaptWithProfileInfo to add restriction keys to the profile list before handing a
' Context to frmEstimate.AdaptRibbon. As a side effect, AdaptWithProfileInfo also sets the F7/F8
' permission flags on the article and set managers.
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports QDAPI
Imports QDAPI.Common

Imports SpreadsheetGear.Windows.Forms
Imports Microsoft.Office.Interop
Imports MelneRia
Imports System.Collections.Generic
Imports System.Windows.Forms

Namespace Quick_Devis.NET
Partial Public Class clMinutes
    Implements IEditColumns


    ''' <summary>
    ''' taskindex, firstline and NrLines are outputs, and Position counts the rows walked upward
    ''' from the first row. When the result is Wrong, the function exits early and these outputs may
    ''' be unset or only partly set (taskindex is assigned before its length check), so callers
    ''' should test the result first.
    ''' </summary>
    Friend Function CheckSelection(ByRef taskindex As String, ByRef firstline As Integer, ByRef NrLines As Integer, Optional ByVal AllowPasteOnBottom As Boolean = False, Optional ByRef Position As Integer = 0) As TypeOfSelection
        Dim Row1 As Integer
        Dim Row2 As Integer
        Dim i As Integer
        Dim LineNr As Integer
        Dim LastNonEmpty As Integer
        Dim SelectedRange As IRange = Nothing

        SelectedRange = wbView.RangeSelection
        CheckSelection = TypeOfSelection.OK

        If SelectedRange.AreaCount <> 1 Then
            CheckSelection = TypeOfSelection.Wrong
            Exit Function
        End If

        Row1 = SelectedRange.Row
        Row2 = Row1 + SelectedRange.RowCount - 1

        ' Only the task ids of the first and last rows are compared, not those of the rows between
        ' them.
        If GetTaskId(Row1) <> GetTaskId(Row2) Then
            CheckSelection = TypeOfSelection.Wrong
            Exit Function
        End If
        ' The task reported back is the parent task of the first row, and it is rejected unless
        ' its id is exactly 24 characters long.
        taskindex = GetParentTaskId(Row1)
        If taskindex.Length <> 24 Then
            CheckSelection = TypeOfSelection.Wrong
            Exit Function
        End If

        If wsheet.Cells(Row1, ColLineNr).Value = 100000 Then
            CheckSelection = TypeOfSelection.FromBasePartial
        End If
        ' Each row is scanned. LastNonEmpty keeps the line number of the last row, in row order,
        ' whose number lies in 0..99999, so rows holding 100000 are skipped.
        For i = Row1 To Row2
            If wsheet.Cells(i, ColReferenceToBase).Text <> "" Then
                If CheckSelection = TypeOfSelection.OK Then
                    CheckSelection = TypeOfSelection.FromBase
                End If
            End If
            LineNr = GetLineNr(i)
            If LineNr >= 0 And LineNr < 100000 Then
                LastNonEmpty = LineNr
            End If
            ' A line number of zero rejects the whole selection, so LastNonEmpty can only stay 0
            ' when no row had a usable number.
            If LineNr = 0 Then
                CheckSelection = TypeOfSelection.Wrong
                Exit Function
            End If
            ' Negative line numbers (bottom rows) are accepted only when AllowPasteOnBottom is set
            ' and the selection is a single cell.
            If LineNr < 0 Then
                If AllowPasteOnBottom = False Then
                    CheckSelection = TypeOfSelection.Wrong
                    Exit Function
                ElseIf SelectedRange.CellCount <> 1 Then
                    CheckSelection = TypeOfSelection.Wrong
                    Exit Function
                End If
            End If
        Next

        firstline = GetLineNr(Row1)
        Position = 0
        ' When the first row holds 100000, the loop walks upward to the nearest row that does not
        ' and takes that row's line number. For example, Row1=10 with rows 9 and 8 holding 100000
        ' and row 7 holding 5 gives Position=3 and firstline=5. The walk stops at row 1, and if
        ' every row up to there holds 100000, firstline stays 100000.
        If firstline = 100000 Then
            For i = Row1 - 1 To 1 Step -1
                Position = Position + 1
                If Cells(i, ColLineNr).Number <> 100000 Then
                    firstline = GetLineNr(i)
                    Exit For
                End If
            Next
        End If
        If firstline = -1 Then 'means PasteOnBottom for database
            ' In the database view, the stored last line number, when non-negative, gives the next
            ' line directly.
            If ActualViewType = ViewType.Database AndAlso StoredLastLineNr >= 0 Then
                firstline = StoredLastLineNr + 1
                NrLines = 1
            Else
                Using dblcmdCheck As New SQLite.SQLiteCommand("Select Max(LineNumber) as MaxLineNr From Minutes Where ProgressStatementItBelongs = @ProgressStatement AND TaskIndex = @TaskIndex", estimate.EstimateConnection)
                    dblcmdCheck.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
                    dblcmdCheck.Parameters.AddWithValue("@TaskIndex", taskindex)
                    Dim maxLine As Object = dblcmdCheck.ExecuteScalar()
                    ' An empty task makes Max return DBNull, which is treated as 0, so the first
                    ' line becomes 1. A maximum of 7 gives 8.
                    firstline = If(maxLine Is Nothing OrElse IsDBNull(maxLine), 0, CInt(maxLine)) + 1
                End Using
                NrLines = 1
            End If
        Else
            ' The count runs from firstline to the last usable line seen, so firstline 5 and
            ' LastNonEmpty 8 give 4. If firstline came from the upward walk, the count includes
            ' the line of that earlier row.
            If LastNonEmpty = 0 Then
                NrLines = 1
            Else
                NrLines = LastNonEmpty - firstline + 1
            End If
        End If
    End Function

    ''' <summary>
    ''' The ribbon is refreshed only for a live view, only when the estimate form is the active MDI
    ''' child (unless running under Quick_DevisNET usage), and only when the form reports the
    ''' minutes tab "M".
    ''' </summary>
    Friend Sub AdaptRibbon()
        Dim CurrentSelection As SpreadsheetGear.IRange
        Dim Selection As List(Of String)
        Dim Buttons As List(Of String)
        Dim clTypeOfRange As clMinutes.TypeOfRange

        If wbView Is Nothing Then
            Exit Sub
        End If

        If Common.UsageOfAPI <> Usage.Quick_DevisNET AndAlso (frmEstimate.MdiParent Is Nothing OrElse frmEstimate.MdiParent.ActiveMdiChild IsNot frmEstimate) Then
            Exit Sub
        End If

        If frmEstimate.WhereAmI(True, False) <> "M" Then
            Exit Sub
        End If

        ' The minutes-specific display options are copied into the shared settings object that
        ' frmEstimate.AdaptRibbon reads later.
        frmEstimate.CurrentSettings.Gridlines = MinutesGridlines
        frmEstimate.CurrentSettings.GroupDetails = MinutesGrouped
        frmEstimate.CurrentSettings.FreezePanes = MinutesFreezePanes
        frmEstimate.CurrentSettings.ShowAllRows = MinutesShowAll
        frmEstimate.CurrentSettings.ShowFirstRow = MinutesShowFirstRow
        frmEstimate.CurrentSettings.ShowTotalRow = MinutesShowTotal
        frmEstimate.CurrentSettings.EditMode = frmEstimate.EditEnabled
        frmEstimate.CurrentSettings.ShowBottomView = estimate.MyAPI.MainSettings.OverviewInMinutes
        frmEstimate.CurrentSettings.ShowColorMarks = frmEstimate.ShowColorMarks
        frmEstimate.CurrentSettings.ShowDescription = frmEstimate.ShowDescriptionTree
        frmEstimate.CurrentSettings.ExcelDocumentWBS = False

        ' ByTotal is read through a task mask with only ByTotal enabled. If GetTaskInfo throws,
        ' the ribbon is left un-adapted, although the settings copied above stay changed.
        If ActualTaskIndex.Length = 24 Then
            Dim taskinfo As New QDAPI.Estimate.TaskInfo
            Dim taskmask As New QDAPI.Estimate.TaskMask
            taskmask.ByTotal = True
            taskinfo.TaskMaskObject = taskmask
            taskinfo.UseTaskMask = True
            Try
                estimate.GetTaskInfo(ActualTaskIndex, taskinfo)
            Catch ex As Exception
                Exit Sub
            End Try
            frmEstimate.CurrentSettings.SetUnitTotal = taskinfo.ByTotal
        End If

        CurrentSelection = wbView.RangeSelection
        ' CurrentSelection starts as the real selection and is then narrowed per range type to a
        ' single representative cell.
        clTypeOfRange = RangeType(Nothing)
        Select Case clTypeOfRange
            Case TypeOfRange.CellInHeader, TypeOfRange.RowsInHeader
                frmEstimate.CurrentSettings.BackColor = System.Drawing.Color.FromArgb(MinutesTaskColor)
                ' ExcelDocumentMinutes is False only when the task is loaded, is not a branch and
                ' has no minutes workbook; in every other case it is True.
                frmEstimate.CurrentSettings.ExcelDocumentMinutes = (TasksLoaded.ContainsKey(ActualTaskIndex) AndAlso Not TasksLoaded.Item(ActualTaskIndex).IsBranch AndAlso Not TasksLoaded.Item(ActualTaskIndex).HasMinutesWbook) = False
                frmEstimate.CurrentSettings.ExcelDocumentInRow = wsheet.Cells(wbView.RangeSelection.Row, ColExcel).Text = "x"
            Case TypeOfRange.RowInEndOfSheet, TypeOfRange.CellInEndOfSheet, TypeOfRange.CellInTotal, TypeOfRange.RowInTotal
                frmEstimate.CurrentSettings.BackColor = System.Drawing.Color.FromArgb(MinutesTaskColor)
            Case TypeOfRange.CellInMinutes, TypeOfRange.RowsInMinutes
                CurrentSelection = wsheet.Cells(wbView.RangeSelection.Row, FirstDescCol)
                frmEstimate.CurrentSettings.ExcelDocumentMinutes = (TasksLoaded.ContainsKey(ActualTaskIndex) AndAlso Not TasksLoaded.Item(ActualTaskIndex).IsBranch AndAlso Not TasksLoaded.Item(ActualTaskIndex).HasMinutesWbook) = False
                frmEstimate.CurrentSettings.ExcelDocumentInRow = wsheet.Cells(wbView.RangeSelection.Row, ColExcel).Text = "x"
                frmEstimate.CurrentSettings.WordDocument = wsheet.Cells(wbView.RangeSelection.Row, ColWord).Text = "x"
                ' The row counts as coming from the base when the font colour of its column-0 cell
                ' is anything but black.
                frmEstimate.CurrentSettings.FromBase = wbView.ActiveWorksheet.Cells(wbView.ActiveCell.Row, 0).Font.Color.ToArgb <> SpreadsheetGear.Colors.Black.ToArgb
            Case TypeOfRange.CellsForCopyDown
                CurrentSelection = wsheet.Cells(wbView.RangeSelection.Row, FirstDescCol)
            Case TypeOfRange.Columns
                CurrentSelection = wsheet.Cells(FirstNonHeaderRow, wbView.RangeSelection.Column)
                ' For a column selection, the back colour comes from the column's definer. If that
                ' lookup throws, CurrentSelection becomes Nothing and is still passed on to the
                ' ribbon.
                Try
                    If VarInfoOnPosition.ContainsKey(wbView.RangeSelection.Column) Then
                        Dim cd As ColumnDefiner = VarColsMinutes(VarInfoOnPosition(wbView.RangeSelection.Column).ColumnID)
                        frmEstimate.CurrentSettings.BackColor = cd.BackColor
                    End If
                Catch ex As Exception
                    CurrentSelection = Nothing
                End Try
            Case TypeOfRange.Sheet
                frmEstimate.CurrentSettings.FontName = MinutesFontName
                frmEstimate.CurrentSettings.FontSize = MinutesFontSize
        End Select


        ' The list returned by ProfileInfo is extended in place by AdaptWithProfileInfo, and that
        ' same list is then handed to frmEstimate.AdaptRibbon.
        Selection = frmEstimate.clUserProfile.ProfileInfo
        ' This compares the interior colour of the column-0 cells of the selected rows with
        ' orange. The result picks the column-specific variant of each Context below, not only for
        ' header ranges.
        Dim CellInHeader As Boolean = wbView.RangeSelection.EntireRow.Intersect(wsheet.Cells(0, 0).EntireColumn).Interior.Color = Colors.Orange
        Buttons = New List(Of String)
        ' The marker dropdown is named in Buttons while colour marks are hidden.
        If frmEstimate.ShowColorMarks = False Then
            Buttons.Add("DropDownMarkers")
        End If

        ' Whole-row, header, total, end-of-sheet and whole-sheet selections are checked against
        ' the tab profile (Globally=True). Single cells, copy-down ranges and columns use the
        ' column profile.
        Select Case clTypeOfRange
            Case TypeOfRange.CellInHeader, TypeOfRange.RowsInHeader
                AdaptWithProfileInfo(Selection, True)
                frmEstimate.AdaptRibbon(wbView.RangeSelection, CurrentSelection, If(CellInHeader, Context.Headers_HeaderColumn, Context.Headers), Buttons, Context.MinutesTab, Selection, "")
            Case TypeOfRange.CellInTotal, TypeOfRange.RowInTotal
                AdaptWithProfileInfo(Selection, True)
                frmEstimate.AdaptRibbon(wbView.RangeSelection, CurrentSelection, If(CellInHeader, Context.Total_DescriptionColumn, Context.Total), Buttons, Context.MinutesTab, Selection, "")
            Case TypeOfRange.CellInEndOfSheet, TypeOfRange.RowInEndOfSheet
                AdaptWithProfileInfo(Selection, True)
                frmEstimate.AdaptRibbon(wbView.RangeSelection, CurrentSelection, Context.EndOfSheet, Buttons, Context.MinutesTab, Selection, "")
            Case TypeOfRange.CellInMinutes
                AdaptWithProfileInfo(Selection, False)
                frmEstimate.AdaptRibbon(wbView.RangeSelection, CurrentSelection, If(CellInHeader, Context.Minutes_DescriptionColumn, Context.Minutes), Buttons, Context.MinutesTab, Selection, "")
            Case TypeOfRange.CellsForCopyDown
                AdaptWithProfileInfo(Selection, False)
                frmEstimate.AdaptRibbon(wbView.RangeSelection, CurrentSelection, If(CellInHeader, Context.PasteDown_DescriptionColumn, Context.PasteDown), Buttons, Context.MinutesTab, Selection, "")
            Case TypeOfRange.Columns
                AdaptWithProfileInfo(Selection, False)
                frmEstimate.AdaptRibbon(wbView.RangeSelection, CurrentSelection, Context.Columns, Buttons, Context.MinutesTab, Selection, "")
            Case TypeOfRange.RowsInMinutes
                AdaptWithProfileInfo(Selection, True)
                frmEstimate.AdaptRibbon(wbView.RangeSelection, CurrentSelection, If(CellInHeader, Context.Minutes_WholeRow_DescriptionColumn, Context.Minutes_WholeRow), Buttons, Context.MinutesTab, Selection, "")
            Case TypeOfRange.Sheet
                AdaptWithProfileInfo(Selection, True)
                frmEstimate.AdaptRibbon(wbView.RangeSelection, CurrentSelection, Context.All, Buttons, Context.MinutesTab, Selection, "")
        End Select
    End Sub

    ''' <summary>
    ''' Each key added to ProfileInfo names a ribbon feature to restrict. Keys are only ever added,
    ''' never removed, and the first block adds them without checking for duplicates.
    ''' </summary>
    Private Sub AdaptWithProfileInfo(ByVal ProfileInfo As List(Of String), ByVal Globally As Boolean)
        Dim TabProfile As QDAPI.UserProfile.Profile = frmEstimate.clUserProfile.GetTabProfile("M", False)
        Dim ColumnProfile As QDAPI.UserProfile.Profile
        If Globally Then
            ColumnProfile = TabProfile
        Else
            ColumnProfile = GetColumnProfile()
        End If
        Dim DescProfile As QDAPI.UserProfile.Profile = frmEstimate.clUserProfile.GetColumnProfile("M", "Description", "", "")
        Dim WordProfile As QDAPI.UserProfile.Profile = frmEstimate.clUserProfile.GetColumnProfile("M", "EmbeddedWord", "", "")
        Dim ExcelProfile As QDAPI.UserProfile.Profile = frmEstimate.clUserProfile.GetColumnProfile("M", "EmbeddedExcel", "", "")

        If ColumnProfile.Editable = False Then
            ProfileInfo.Add("Edit")
        End If
        If ColumnProfile.Formatting = False Then
            ProfileInfo.Add("Formatting")
        End If
        ' The combined key is added when either editing or formatting is denied for the column.
        If ColumnProfile.Editable = False OrElse ColumnProfile.Formatting = False Then
            ProfileInfo.Add("EditAndFormatting")
        End If

        If TabProfile.RowsAllowed = False Then
            ProfileInfo.Add("RowHandling")
        End If
        If TabProfile.Editable = False Then
            ProfileInfo.Add("EditGlobal")
        End If
        If TabProfile.Formatting = False Then
            ProfileInfo.Add("FormattingGlobal")
        End If

        If WordProfile.Editable = False Then
            ProfileInfo.Add("EditWord")
        End If
        If ExcelProfile.Editable = False Then
            ProfileInfo.Add("EditWorkbook")
        End If
        If DescProfile.Formatting = False Then
            ProfileInfo.Add("FormattingDesc")
        End If

        ' AndAlso binds tighter than OrElse, so task handling is restricted when both tabs "A" and
        ' "B" forbid rows, or when tab "M" does.
        If frmEstimate.clUserProfile.GetTabProfile("A", False).RowsAllowed = False AndAlso frmEstimate.clUserProfile.GetTabProfile("B", False).RowsAllowed = False OrElse frmEstimate.clUserProfile.GetTabProfile("M", False).RowsAllowed = False Then
            ProfileInfo.Add("TaskHandling")
        End If

        ' The F7/F8 flags follow the rows permission of tab "M", read here through
        ' estimate.UserProfile rather than frmEstimate.clUserProfile.
        SyveVik.clArticleManagement.AllowF7 = estimate.UserProfile.GetTabProfile("M", False).RowsAllowed
        SyveVik.clArticleManagement.AllowF8 = estimate.UserProfile.GetTabProfile("M", False).RowsAllowed
        LorsaTroGroupManager.clSetManagement.AllowF7F8 = estimate.UserProfile.GetTabProfile("M", False).RowsAllowed

        ' Unless editing is enabled in Model mode, an estimate with the ExecutionMoment flag locks
        ' minutes, total and end-of-sheet selections of a task that has a minutes workbook. Every
        ' edit, row, Word and workbook key is added if it is absent, and F7/F8 are switched off.
        ' Header, column and whole-sheet selections are not affected.
        If Not (frmEstimate.EditEnabled AndAlso frmEstimate.clUserProfile.Model) Then
            If estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.ExecutionMoment) Then
                Select Case RangeType(Nothing)
                    Case TypeOfRange.CellInMinutes, TypeOfRange.CellsForCopyDown, TypeOfRange.RowsInMinutes, TypeOfRange.CellInTotal, TypeOfRange.RowInTotal, TypeOfRange.CellInEndOfSheet, TypeOfRange.RowInEndOfSheet
                        If TasksLoaded.ContainsKey(ActualTaskIndex) AndAlso TasksLoaded.Item(ActualTaskIndex).HasMinutesWbook Then
                            If Not ProfileInfo.Contains("Edit") Then ProfileInfo.Add("Edit")
                            If Not ProfileInfo.Contains("EditAndFormatting") Then ProfileInfo.Add("EditAndFormatting")
                            If Not ProfileInfo.Contains("EditGlobal") Then ProfileInfo.Add("EditGlobal")
                            If Not ProfileInfo.Contains("RowHandling") Then ProfileInfo.Add("RowHandling")
                            If Not ProfileInfo.Contains("EditWord") Then ProfileInfo.Add("EditWord")
                            If Not ProfileInfo.Contains("OpenWord") Then ProfileInfo.Add("OpenWord")
                            If Not ProfileInfo.Contains("EditWorkbook") Then ProfileInfo.Add("EditWorkbook")
                            If Not ProfileInfo.Contains("OpenWorkbook") Then ProfileInfo.Add("OpenWorkbook")
                            SyveVik.clArticleManagement.AllowF7 = False
                            SyveVik.clArticleManagement.AllowF8 = False
                            LorsaTroGroupManager.clSetManagement.AllowF7F8 = False
                        End If
                End Select
            End If
        End If
    End Sub

End Class
End Namespace
