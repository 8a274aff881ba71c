' Applies font name, font size and colour changes to the part of the estimate sheet chosen by the
' selection's context, and reapplies stored font settings to basic columns or to chosen levels.
' Each change handler checks the context's profile and leaves at once if formatting is not
' allowed. Otherwise it either hands the change to the matching *User helper or, in the detailed
' bounding box, walks the expanded rows task by task. Worksheet edits run between
' ExpandedWorksheet.Unprotect and a Protect in a Finally block. They are wrapped in a clUndo
' transaction that is committed on success and rolled back on error. After each completed change,
' the selected columns' formatting is saved.
Imports System.IO
Imports System.Data.SQLite
Imports Elegant.Ui
Imports LorsaTro.Data
Imports Ixdaza.CommonApi.BlobManagement

Namespace Quick_Devis.NET
Partial Public Class clBoq
    Implements ISpecialCommands


#Region "Font formatting"
    ''' <summary>
    ''' Sets the font name of the cells in the current context; the size and colour handlers below
    ''' follow the same branch structure.
    ''' </summary>
    Friend Sub FontNameChanged(Fontname As String)
        ' Every Exit Sub below also skips SaveSelectedColumnsFormatting at the end, so nothing is
        ' saved when the profile forbids formatting or the view is not the expanded one.
        Select Case GetContext()

            Case QDAPI.Common.Context.FreeArea
                With GetFreeAreaProfile()
                    If Not .Formatting Then
                        Exit Sub
                    End If
                    FontNameChangedUser(Fontname)
                End With
            ' Column contexts read the column profile and do not use the free-area profile, so the
            ' two can allow formatting independently.
            Case QDAPI.Common.Context.FreeColumn, QDAPI.Common.Context.SystemColumn, QDAPI.Common.Context.UserColumn, QDAPI.Common.Context.CustomColumn
                With GetColumnProfile()
                    If Not .Formatting Then
                        Exit Sub
                    End If
                    FontNameChangedUser(Fontname)
                End With
            ' In the detailed bounding box the font is applied only to the description column and
            ' its language copies, row by row, for rows that belong to a task.
            Case QDAPI.Common.Context.DetailedBoundingBox
                With GetColumnProfile()
                    If Not .Formatting Then
                        Exit Sub
                    End If
                    ' The sheet stays unprotected only inside this Try; the Finally reprotects it
                    ' even when the Exit Sub just below is taken.
                    ExpandedWorksheet.Unprotect()
                    Try
                        Dim Rng = wbView.RangeSelection
                        Dim TaskName As String = ""
                        If frmEstimate.WhereAmI <> "B" Then
                            'Process only if you are in the Expanded mode for the moment.
                            Exit Sub
                        End If
                        ' The undo label is the resource text with the font name filled in, so the
                        ' undo history shows which font was set.
                        clUndo.BeginTransaction(String.Format(My.Resources.Resources.Undo_Font, Fontname), GetPositionInfo)
                        Dim FirstRowExp As Integer
                        Dim LastRowExp As Integer

                        ' A selection that starts at row 0 is treated as covering the whole
                        ' expanded range from GetRowsInfo. Otherwise GetInfoOfDetailedRow fills
                        ' FirstRowExp from the selection's first row and LastRowExp from its last
                        ' row.
                        If Rng.Row > 0 Then
                            GetInfoOfDetailedRow(Rng.Row, "", FirstRowExp)
                            GetInfoOfDetailedRow(Rng.Row + Rng.RowCount - 1, "", , LastRowExp)
                        Else
                            With GetRowsInfo()
                                FirstRowExp = .FirstRowInExpanded
                                LastRowExp = .LastRowInExpanded

                            End With
                        End If


                        ' VB evaluates the For bounds once, so reassigning FirstRowExp inside the
                        ' loop to mark a task's start does not change which rows are visited.
                        For i = FirstRowExp To LastRowExp
                            ' A new task starts only when none is open, the row has a value in
                            ' column 0 of DetailedValues, and its description cell is unlocked.
                            If TaskName = "" AndAlso DetailedValues(i, 0) IsNot Nothing AndAlso Not ExpandedWorksheet.Cells(i, ColumnDesc).Locked Then
                                Select Case GetContext2(ExpandedWorksheet.Cells(i, ColumnDesc))
                                    Case QDAPI.Common.Context.FreeRecap, QDAPI.Common.Context.SystemRecap
                                        TaskName = DetailedValues(i, 0).Text
                                        ' FirstRowExp now marks the task's first row; it is the
                                        ' start row whose memo bytes are stored when the task
                                        ' ends.
                                        FirstRowExp = i
                                    Case QDAPI.Common.Context.FreeNormal, QDAPI.Common.Context.SystemNormal, QDAPI.Common.Context.SumTaskWithUnitPrice, QDAPI.Common.Context.SumTaskWithUnitPriceDisabledTT, QDAPI.Common.Context.SumTaskWithoutUnitPrice
                                        ' Normal and summed tasks count as tasks only when
                                        ' all-in-parent mode is enabled; otherwise their rows are
                                        ' left unformatted.
                                        If frmEstimate.AllInParentEnabled Then
                                            TaskName = DetailedValues(i, 0).Text
                                            FirstRowExp = i
                                        End If
                                End Select
                            End If
                            ' A locked description cell closes the open task. This check runs
                            ' before the formatting step, so the locked row itself is never
                            ' reformatted.
                            If ExpandedWorksheet.Cells(i, ColumnDesc).Locked Then
                                ' Memo bytes are written only for a task name of exactly 24
                                ' characters; other names just close the block.
                                If Len(TaskName) = 24 Then
                                    Dim T As New QDAPI.Estimate.TaskInfo
                                    Dim TM As New QDAPI.Estimate.TaskMask
                                    ' ReturnNone clears the mask and only DataMemo is switched
                                    ' back on, so WriteTaskInfo updates just the memo of that
                                    ' task.
                                    TM.ReturnNone()
                                    TM.DataMemo = True
                                    T.TaskMaskObject = TM
                                    T.UseTaskMask = True
                                    ' The memo is read after the task's rows were reformatted in
                                    ' earlier iterations, so the stored bytes carry the new font.
                                    ' Example: a task starting at row 40 with row 44 locked has
                                    ' rows 40 to 43 formatted first, then row 44 writes the memo
                                    ' read from row 40.
                                    T.DataMemo = GetBytes2Write2BoqMemo(FirstRowExp, 0, ColumnDesc)
                                    clUndo.WriteTaskInfo(T, TaskName)
                                End If
                                TaskName = ""
                            End If
                            ' Rows of an open task are formatted only when they fall inside the
                            ' selection. Rows of the same task above the selection still count
                            ' toward the memo because FirstRowExp points at the task start.
                            If TaskName <> "" Then
                                If i >= Rng.Row And i <= Rng.Row + Rng.RowCount - 1 Then

                                    ExpandedWorksheet.Cells(i, ColumnDesc).Font.Name = Fontname
                                    For Each col In ColumnDescLanguages.Keys
                                        ExpandedWorksheet.Cells(i, col).Font.Name = Fontname
                                    Next
                                End If
                            End If
                        Next
                        ' Commits the formatting and all memo writes as one undo step.
                        clUndo.CommitTransaction()
                    Catch ex As Exception
                        ' On any error the whole transaction is undone and the error is reported
                        ' through MyError.
                        clUndo.RollBackTransaction()
                        MyError(ex)
                    Finally
                        ExpandedWorksheet.Protect()
                    End Try


                End With

            ' Contexts not matched above are looked up again with GetContext2, which distinguishes
            ' the condensed and total bounding boxes.
            Case Else
                Select Case GetContext2()
                    Case QDAPI.Common.Context.CondensedBoundingBox
                        'only condensed
                        FontNameChangedUser(Fontname, True)
                    Case QDAPI.Common.Context.TotalBoundingBox
                        ' The total row is formatted from column 26 to MaxCol on the active row
                        ' only.
                        Dim Rng As SpreadsheetGear.IRange = ExpandedWorksheet.Cells(wbView.ActiveCell.Row, 26, wbView.ActiveCell.Row, MaxCol)
                        FontNameChangedUser(Fontname, True, Rng)
                        ' The level value passed to ApplyPoliceByLevel is 14 when the active row
                        ' equals CondensedValues(2, 228).Number minus one, and 12 otherwise.
                        ApplyPoliceByLevel(If(wbView.ActiveCell.Row = CondensedValues(2, 228).Number - 1, 14, 12))
                        ' The totals font settings are reapplied to all rows after the per-row
                        ' change above.
                        ApplyFonts(FontTypes.Totals, FontSelections.All)
                End Select

        End Select

        ' Reached by every branch that did not exit early, including contexts that match no case.
        SaveSelectedColumnsFormatting()

    End Sub

    ''' <summary>
    ''' Same flow as FontNameChanged, with the size written to each cell's Font.Size and the size
    ''' shown in the undo label.
    ''' </summary>
    Friend Sub FontSizeChanged(Fontsize As Integer)
        Select Case GetContext()
            Case QDAPI.Common.Context.FreeArea
                With GetFreeAreaProfile()
                    If Not .Formatting Then
                        Exit Sub
                    End If
                    FontSizeChangedUser(Fontsize)
                End With
            Case QDAPI.Common.Context.FreeColumn, QDAPI.Common.Context.SystemColumn, QDAPI.Common.Context.UserColumn, QDAPI.Common.Context.CustomColumn
                With GetColumnProfile()
                    If Not .Formatting Then
                        Exit Sub
                    End If
                    FontSizeChangedUser(Fontsize)
                End With
            Case QDAPI.Common.Context.DetailedBoundingBox
                With GetColumnProfile()
                    If Not .Formatting Then
                        Exit Sub
                    End If
                    ExpandedWorksheet.Unprotect()
                    Try
                        Dim Rng = wbView.RangeSelection
                        Dim TaskName As String = ""
                        ' Only the expanded view is processed; the Finally still reprotects the
                        ' sheet.
                        If frmEstimate.WhereAmI <> "B" Then
                            'Process only if you are in the Expanded mode for the moment.
                            Exit Sub
                        End If
                        clUndo.BeginTransaction(String.Format(My.Resources.Resources.Undo_Fontsize, Fontsize), GetPositionInfo)
                        Dim FirstRowExp As Integer
                        Dim LastRowExp As Integer

                        If Rng.Row > 0 Then
                            GetInfoOfDetailedRow(Rng.Row, "", FirstRowExp)
                            GetInfoOfDetailedRow(Rng.Row + Rng.RowCount - 1, "", , LastRowExp)
                        Else
                            With GetRowsInfo()
                                FirstRowExp = .FirstRowInExpanded
                                LastRowExp = .LastRowInExpanded

                            End With
                        End If


                        ' Task tracking, memo writing and the selection filter work exactly as in
                        ' the font name loop above.
                        For i = FirstRowExp To LastRowExp
                            If TaskName = "" AndAlso DetailedValues(i, 0) IsNot Nothing AndAlso Not ExpandedWorksheet.Cells(i, ColumnDesc).Locked Then
                                Select Case GetContext2(ExpandedWorksheet.Cells(i, ColumnDesc))
                                    Case QDAPI.Common.Context.FreeRecap, QDAPI.Common.Context.SystemRecap
                                        TaskName = DetailedValues(i, 0).Text
                                        FirstRowExp = i
                                    Case QDAPI.Common.Context.FreeNormal, QDAPI.Common.Context.SystemNormal, QDAPI.Common.Context.SumTaskWithUnitPrice, QDAPI.Common.Context.SumTaskWithUnitPriceDisabledTT, QDAPI.Common.Context.SumTaskWithoutUnitPrice
                                        If frmEstimate.AllInParentEnabled Then
                                            TaskName = DetailedValues(i, 0).Text
                                            FirstRowExp = i
                                        End If
                                End Select
                            End If
                            If ExpandedWorksheet.Cells(i, ColumnDesc).Locked Then
                                If Len(TaskName) = 24 Then
                                    Dim T As New QDAPI.Estimate.TaskInfo
                                    Dim TM As New QDAPI.Estimate.TaskMask
                                    TM.ReturnNone()
                                    TM.DataMemo = True
                                    T.TaskMaskObject = TM
                                    T.UseTaskMask = True
                                    T.DataMemo = GetBytes2Write2BoqMemo(FirstRowExp, 0, ColumnDesc)
                                    clUndo.WriteTaskInfo(T, TaskName)
                                End If
                                TaskName = ""
                            End If
                            If TaskName <> "" Then
                                If i >= Rng.Row And i <= Rng.Row + Rng.RowCount - 1 Then

                                    ExpandedWorksheet.Cells(i, ColumnDesc).Font.Size = Fontsize
                                    For Each col In ColumnDescLanguages.Keys
                                        ExpandedWorksheet.Cells(i, col).Font.Size = Fontsize
                                    Next
                                End If
                            End If
                        Next
                        clUndo.CommitTransaction()
                    Catch ex As Exception
                        clUndo.RollBackTransaction()
                        MyError(ex)
                    Finally
                        ExpandedWorksheet.Protect()
                    End Try

                End With
            Case Else
                Select Case GetContext2()
                    Case QDAPI.Common.Context.CondensedBoundingBox
                        'only condensed
                        FontSizeChangedUser(Fontsize, True)
                    Case QDAPI.Common.Context.TotalBoundingBox
                        Dim Rng As SpreadsheetGear.IRange = ExpandedWorksheet.Cells(wbView.ActiveCell.Row, 26, wbView.ActiveCell.Row, MaxCol)
                        FontSizeChangedUser(Fontsize, True, Rng)
                        ApplyPoliceByLevel(If(wbView.ActiveCell.Row = CondensedValues(2, 228).Number - 1, 14, 12))
                        ApplyFonts(FontTypes.Totals, FontSelections.All)
                End Select
        End Select

        SaveSelectedColumnsFormatting()
    End Sub

    ''' <summary>
    ''' Same flow as the font handlers, with the colour converted to a SpreadsheetGear colour for
    ''' each cell. System columns are handled separately because they can also need a price
    ''' background update.
    ''' </summary>
    Friend Sub ColorChanged(color As Color)
        Select Case GetContext()

            Case QDAPI.Common.Context.SystemColumn
                With GetColumnProfile()
                    If Not .Formatting Then
                        Exit Sub
                    End If
                    ColorChangedUser(color)
                    ' The price background is recomputed only when the selection includes system
                    ' columns with a coloured foreground.
                    If SelectionContainsColumns(TypeOfCols.SystemColoredForeground) Then
                        SetPriceBackgroundColor()
                    End If
                End With
            Case QDAPI.Common.Context.FreeArea
                With GetFreeAreaProfile()
                    If Not .Formatting Then
                        Exit Sub
                    End If
                    ColorChangedUser(color)
                End With
            Case QDAPI.Common.Context.FreeColumn, QDAPI.Common.Context.UserColumn, QDAPI.Common.Context.CustomColumn
                With GetColumnProfile()
                    If Not .Formatting Then
                        Exit Sub
                    End If
                    ColorChangedUser(color)
                End With
            ' The undo label here is a fixed resource text without the colour value.
            Case QDAPI.Common.Context.DetailedBoundingBox
                With GetColumnProfile()
                    If Not .Formatting Then
                        Exit Sub
                    End If
                    ExpandedWorksheet.Unprotect()
                    Try
                        Dim Rng = wbView.RangeSelection
                        Dim TaskName As String = ""
                        If frmEstimate.WhereAmI <> "B" Then
                            'Process only if you are in the Expanded mode for the moment.
                            Exit Sub
                        End If
                        clUndo.BeginTransaction(My.Resources.Resources.Undo_Color, GetPositionInfo)
                        Dim FirstRowExp As Integer
                        Dim LastRowExp As Integer

                        If Rng.Row > 0 Then
                            GetInfoOfDetailedRow(Rng.Row, "", FirstRowExp)
                            GetInfoOfDetailedRow(Rng.Row + Rng.RowCount - 1, "", , LastRowExp)
                        Else
                            With GetRowsInfo()
                                FirstRowExp = .FirstRowInExpanded
                                LastRowExp = .LastRowInExpanded

                            End With
                        End If


                        For i = FirstRowExp To LastRowExp
                            If TaskName = "" AndAlso DetailedValues(i, 0) IsNot Nothing AndAlso Not ExpandedWorksheet.Cells(i, ColumnDesc).Locked Then
                                Select Case GetContext2(ExpandedWorksheet.Cells(i, ColumnDesc))
                                    Case QDAPI.Common.Context.FreeRecap, QDAPI.Common.Context.SystemRecap
                                        TaskName = DetailedValues(i, 0).Text
                                        FirstRowExp = i
                                    Case QDAPI.Common.Context.FreeNormal, QDAPI.Common.Context.SystemNormal, QDAPI.Common.Context.SumTaskWithUnitPrice, QDAPI.Common.Context.SumTaskWithUnitPriceDisabledTT, QDAPI.Common.Context.SumTaskWithoutUnitPrice
                                        If frmEstimate.AllInParentEnabled Then
                                            TaskName = DetailedValues(i, 0).Text
                                            FirstRowExp = i
                                        End If
                                End Select
                            End If
                            If ExpandedWorksheet.Cells(i, ColumnDesc).Locked Then
                                If Len(TaskName) = 24 Then
                                    Dim T As New QDAPI.Estimate.TaskInfo
                                    Dim TM As New QDAPI.Estimate.TaskMask
                                    TM.ReturnNone()
                                    TM.DataMemo = True
                                    T.TaskMaskObject = TM
                                    T.UseTaskMask = True
                                    T.DataMemo = GetBytes2Write2BoqMemo(FirstRowExp, 0, ColumnDesc)
                                    clUndo.WriteTaskInfo(T, TaskName)
                                End If
                                TaskName = ""
                            End If
                            If TaskName <> "" Then
                                If i >= Rng.Row And i <= Rng.Row + Rng.RowCount - 1 Then

                                    ' The conversion is repeated for each cell, once for the
                                    ' description column and once for every language description
                                    ' column.
                                    ExpandedWorksheet.Cells(i, ColumnDesc).Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(color)
                                    For Each col In ColumnDescLanguages.Keys
                                        ExpandedWorksheet.Cells(i, col).Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(color)
                                    Next
                                End If
                            End If
                        Next
                        clUndo.CommitTransaction()
                    Catch ex As Exception
                        clUndo.RollBackTransaction()
                        MyError(ex)
                    Finally
                        ExpandedWorksheet.Protect()
                    End Try

                End With
            Case Else
                Select Case GetContext2()
                    Case QDAPI.Common.Context.CondensedBoundingBox
                        'only condensed
                        ColorChangedUser(color, True)
                    Case QDAPI.Common.Context.TotalBoundingBox
                        Dim Rng As SpreadsheetGear.IRange = ExpandedWorksheet.Cells(wbView.ActiveCell.Row, 26, wbView.ActiveCell.Row, MaxCol)
                        ColorChangedUser(color, True, Rng)
                        ApplyPoliceByLevel(If(wbView.ActiveCell.Row = CondensedValues(2, 228).Number - 1, 14, 12))
                        ApplyFonts(FontTypes.Totals, FontSelections.All)
                End Select
        End Select

        SaveSelectedColumnsFormatting()

    End Sub

    ''' <summary>
    ''' Stores the given font image and minutes mode, then applies the level fonts to only the first
    ''' row of each matching level.
    ''' </summary>
    Friend Sub ApplyFonts(FontType As FontTypes, FontSelection As FontSelections, FontImage As BoQTaskImage, MinutesMode As Boolean, levels As List(Of Integer))
        SetFontImage(FontImage)
        frmEstimate.BoQFontsMinuteMode = MinutesMode
        ' The minutes flag is kept both on the form and in the estimate's information; CInt stores
        ' True as -1 and False as 0.
        estimate.SetInformation("BoQFontsMinuteMode", CInt(MinutesMode), "", False)
        ' Uses FontImage rather than FontImageRows, because UseFontsForAddedRows is False.
        ApplyFonts(FontType, FontSelection, False, levels, ApplyTo.OnlyFirstRow)
    End Sub

    ''' <summary>
    ''' Applies font settings from a stored image, either as basic settings over the non-description
    ''' columns or per level over the description rows. Total rows are reformatted in every case.
    ''' </summary>
    Private Sub ApplyFonts(FontType As FontTypes, FontSelection As FontSelections, Optional UseFontsForAddedRows As Boolean = False, Optional levels As List(Of Integer) = Nothing, Optional ApplytoRows As ApplyTo = ApplyTo.AllRows)

        Dim fi As BoQTaskImage
        ' Rows added later can use their own image, FontImageRows, instead of the main one.
        If UseFontsForAddedRows Then
            fi = FontImageRows
        Else
            fi = FontImage
        End If
        ExpandedWorksheet.Unprotect()
        Try
            With GetRowsInfo()
                'change the basic settings of all columns
                If FontType = FontTypes.Basic Then
                    clUndo.BeginTransaction()
                    ' The basic area runs from column 26 to MaxCol across the expanded rows.
                    Dim rng As SpreadsheetGear.IRange = ExpandedWorksheet.Cells(.FirstRowInExpanded, 26, .LastRowInExpanded, MaxCol)
                    ' The header rows from TotalHeaderRow to OptionHeaderRow are removed, so basic
                    ' settings never touch them.
                    rng = rng.Subtract(ExpandedWorksheet.Cells(.TotalHeaderRow, 0, .OptionHeaderRow, 0).EntireRow)
                    ' The description column and every language description column are removed,
                    ' because level formatting owns those cells.
                    rng = rng.Subtract(ExpandedWorksheet.Cells(0, ColumnDesc).EntireColumn)
                    For Each col In ColumnDescLanguages.Keys
                        rng = rng.Subtract(ExpandedWorksheet.Cells(0, col).EntireColumn)
                    Next

                    ' For a selection only the selected columns are kept, over all the remaining
                    ' rows, not just the selected ones.
                    If FontSelection = FontSelections.Selection Then
                        rng = rng.Intersect(wbView.RangeSelection.EntireColumn)
                    End If
                    ' An empty result from Subtract or Intersect leaves rng as Nothing, and then
                    ' no font is set.
                    If rng IsNot Nothing Then
                        rng.Font.Bold = fi.BoQTaskBuffer(10).FontBold
                        rng.Font.Italic = fi.BoQTaskBuffer(10).FontItalic
                        rng.Font.Strikethrough = fi.BoQTaskBuffer(10).FontStrikeThrough
                        ' The image stores underline as a flag, which is mapped to either single
                        ' underline or none.
                        rng.Font.Underline = IIf(fi.BoQTaskBuffer(10).FontUnderlined, SpreadsheetGear.UnderlineStyle.Single, SpreadsheetGear.UnderlineStyle.None)
                        rng.Font.Name = fi.BoQTaskBuffer(10).FontName
                        rng.Font.Size = fi.BoQTaskBuffer(10).FontSize
                    End If
                End If
                ' Level mode formats the description rows of every level listed in levels, over
                ' the whole expanded range or over the selected rows only.
                If FontType = FontTypes.Levels Then
                    clUndo.BeginTransaction(My.Resources.Resources.Undo_ApplyFonts, GetPositionInfo)
                    Dim FirstRowExp = .FirstRowInExpanded
                    Dim LastRowExp = .LastRowInExpanded
                    ' A selection limits the rows to its own first and last row, in place of the
                    ' expanded range.
                    If FontSelection = FontSelections.Selection Then
                        FirstRowExp = wbView.RangeSelection.Row
                        LastRowExp = wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1
                    End If

                    For i As Integer = FirstRowExp To LastRowExp
                        ' Rows from FreeArea to OptionHeaderRow inclusive are skipped.
                        If i < .FreeArea Or i > .OptionHeaderRow Then
                            ' Locked description rows act as separators between levels and are
                            ' never formatted here.
                            If Not ExpandedWorksheet.Cells(i, ColumnDesc).Locked Then


                                Dim FirstRowLvl As Integer = i
                                Dim LastRowLvl As Integer = -1
                                Dim rowWithValue As Integer = -1
                                ' Level stays -1 when no row at or above i has a numeric value in
                                ' column 2.
                                Dim Level = 0
                                Level = -1
                                If IsNumeric(ExpandedWorksheet.Cells(i, 2).Value) Then
                                    rowWithValue = i
                                    Level = DetailedValues(i, 2).Number
                                    ' In minutes mode, a row whose column 1 holds 1 is given level
                                    ' 7 whatever its column 2 value is.
                                    If frmEstimate.BoQFontsMinuteMode Then
                                        If DetailedValues(i, 1).Number = 1 Then
                                            Level = 7
                                        End If
                                    End If
                                Else
                                    ' A row without its own level inherits it from the nearest row
                                    ' above with a numeric column 2. rowWithValue remembers that
                                    ' row so its context can be checked later.
                                    For rowWithValue = i - 1 To .FirstRowInExpanded Step -1
                                        If IsNumeric(ExpandedWorksheet.Cells(rowWithValue, 2).Value) Then
                                            Level = DetailedValues(rowWithValue, 2).Number
                                            If frmEstimate.BoQFontsMinuteMode Then
                                                ' This exit keeps the level read from column 2.
                                                ' Otherwise the row is in minutes mode and gets
                                                ' level 7, the same rule as the direct case above.
                                                If DetailedValues(rowWithValue, 1).Number <> 1 Then
                                                    Exit For
                                                End If
                                                Level = 7
                                            End If

                                            Exit For
                                        End If
                                    Next
                                End If


                                'this is a normal path, detect the Rows belonging to this level.
                                'all levels up to the selected one are made bold, all the underlevels follow the basic settings.
                                If levels.Contains(Level) Then
                                    LastRowLvl = i
                                    ' Advances i, which is also the For variable, to the next
                                    ' locked description row; LastRowLvl becomes the row just
                                    ' above it. Next then steps past the locked row, so the whole
                                    ' block is consumed in one pass. Example: starting at row 40
                                    ' with row 44 locked gives rows 40 to 43.
                                    While i <= LastRowExp
                                        If ExpandedWorksheet.Cells(i, ColumnDesc).Locked Then
                                            LastRowLvl = i - 1
                                            Exit While
                                        End If
                                        'Determine the last Row of the current level.
                                        i += 1
                                    End While
                                    If LastRowLvl = -1 Then
                                        Exit For
                                    End If

                                    ' Context is taken from the row that holds the level. Recap
                                    ' rows are always formatted, and normal or summed tasks only
                                    ' in all-in-parent mode. Every other context is skipped.
                                    Select Case GetContext2(ExpandedWorksheet.Cells(rowWithValue, ColumnDesc))
                                        Case QDAPI.Common.Context.FreeRecap, QDAPI.Common.Context.SystemRecap
                                        Case QDAPI.Common.Context.FreeNormal, QDAPI.Common.Context.SystemNormal, QDAPI.Common.Context.SumTaskWithUnitPrice, QDAPI.Common.Context.SumTaskWithUnitPriceDisabledTT, QDAPI.Common.Context.SumTaskWithoutUnitPrice
                                            If frmEstimate.AllInParentEnabled Then
                                                'format that line as basic and as a level as in the switch below
                                            Else
                                                ' Skipping here also skips the whole block, because
                                                ' i has already moved past it.
                                                Continue For
                                            End If
                                        Case Else
                                            Continue For
                                    End Select

                                    'this is a normal path, detect the Rows belonging to this level.
                                    'all levels up to the selected one are made bold, all the underlevels follow the basic settings.
                                    'Color is always based on basic settings, without locals and without automatic color.

                                    'The default loops through the rows of the current level.
                                    'If the identifier of the row is the item with the value in the AZ column, we need to loop from the cell below the header.
                                    Select Case ApplytoRows
                                        ' Formats every row of the block. The level passed to
                                        ' FormatRow is one higher than the value read from the
                                        ' sheet.
                                        Case ApplyTo.AllRows

                                            FormatRow(FirstRowLvl, LastRowLvl, Level + 1, False, True, UseFontsForAddedRows, True)


                                        Case ApplyTo.OnlyFirstRow
                                            ' When the block starts below its level row, as with a
                                            ' selection beginning at row 41 under level row 40,
                                            ' the level row is outside the block and nothing is
                                            ' formatted.
                                            If rowWithValue <> FirstRowLvl Then
                                                Continue For
                                            End If
                                            FormatRow(FirstRowLvl, FirstRowLvl, Level + 1, False, True, UseFontsForAddedRows, True)
                                        ' The level row itself is left out. A block made of only
                                        ' that row has no other rows, so FormatRow is not called.
                                        Case ApplyTo.OtherRows
                                            If rowWithValue = FirstRowLvl Then
                                                FirstRowLvl += 1
                                            End If
                                            If LastRowLvl >= FirstRowLvl Then
                                                FormatRow(FirstRowLvl, LastRowLvl, Level + 1, False, True, UseFontsForAddedRows, True)
                                            End If

                                    End Select
                                End If
                            End If
                        End If
                    Next
                End If

                ' Total rows are reformatted after either mode, and also when neither mode
                ' matched.
                FormatAllTotalRows()


                ' Commits the basic or level changes together with the total row formatting as one
                ' undo step.
                clUndo.CommitTransaction()
            End With
        Catch ex As Exception
            clUndo.RollBackTransaction()
            MyError(ex)
        Finally
            ExpandedWorksheet.Protect()

        End Try
    End Sub
#End Region

End Class

End Namespace
