' Fills in newly inserted BoQ columns on the expanded worksheet so the rest of the class can
' recognise them. The interface method tags each selected column in row 0 and stamps a reference
' number in row 1. It writes an identifier into row 7 and the header text or formula into rows 10
' and 11, and it defines any workbook names those header formulas use. It then sets width, number
' format and alignment, rebuilds the column tables and headers, and runs the adapt routine that
' matches the identifier. Last, it draws borders over the row bands that GetRowsInfo reports. All
' writes target wbView.RangeSelection, so the selection must be the inserted columns when this
' runs.
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports MelneRia
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports SpreadsheetGear.Advanced.Cells
Imports QDAPI

Namespace Quick_Devis.NET
Partial Public Class clBoq
    Implements ISpecialCommands

#Region "Column functions"

    ''' <summary>
    ''' ColumnID picks the column kind: empty for a free user column, a fixed key such as _Owner or
    ''' TaskInGantt, a description or unit key recognised by frmSpecialColumn, or a pipe-separated
    ''' key containing "$" for an extension column, where a fourth part equal to "Field" marks a
    ''' field.
    ''' </summary>
    Private Sub ISpecialCommands_InsertColumnsSpecial(InsertedRange As IRange, ColumnID As String) Implements ISpecialCommands.InsertColumnsSpecial

        Dim ExceptionRange As IRange
        ' Locks the range that GetValidRange returns for the selected whole columns before any of
        ' their rows are written; the unlock calls further down reopen chosen fields of specific
        ' columns.
        ExceptionRange = GetValidRange(ValidRangeType.ForMoveColumns, wbView.RangeSelection.EntireColumn)

        ExceptionRange.Locked = True

        Dim L As Integer
        Dim bWithSub As Boolean

        ' bWithSub is True only when a user path is set and neither subtasks nor shared branches
        ' are enabled; in that case a free column keeps its fields locked.
        bWithSub = (estimate.UserPath <> "") AndAlso Not frmEstimate.SubtasksEnabled AndAlso Not frmEstimate.ShareBranches

        ' Only free columns (empty ColumnID) are unlocked here, and only in the first selected
        ' column; other kinds are unlocked, if at all, after the adapt calls below.
        If ColumnID = "" And Not bWithSub Then
            UnlockEditableFieldsForColumn(wbView.RangeSelection.Column)
        End If

        Dim SpecialColNames() As String
        ' Splitting an empty ColumnID yields one empty element, so SpecialColNames(0) always
        ' exists; a key with four separators gives five parts, which also fill rows 8, 9 and 6
        ' below.
        SpecialColNames = ColumnID.Split("|"c)

        ' Row 0 tags each selected column: "ExpandedField" for a "$" key whose fourth part is
        ' "Field", "Expanded" for any other "$" key, and "User" for everything else, including
        ' free columns and fixed keys like _Owner.
        If ColumnID.Contains("$") Then
            If SpecialColNames.Count >= 4 AndAlso SpecialColNames(3) = "Field" Then
                ExpandedWorksheet.Cells(0, wbView.RangeSelection.Column,
                                            0, wbView.RangeSelection.Column +
                                            wbView.RangeSelection.ColumnCount - 1).Value = "ExpandedField"
            Else
                ExpandedWorksheet.Cells(0, wbView.RangeSelection.Column,
                                            0, wbView.RangeSelection.Column +
                                            wbView.RangeSelection.ColumnCount - 1).Value = "Expanded"
            End If

        Else
            ExpandedWorksheet.Cells(0, wbView.RangeSelection.Column,
                                        0, wbView.RangeSelection.Column +
                                        wbView.RangeSelection.ColumnCount - 1).Value = "User"
        End If

        Dim LastColumn As Integer

        ' Reference numbers start at 300 or at one past MaxColRef, whichever is larger. Example:
        ' MaxColRef 310 gives 311, so two free columns get row 1 values 311 and 312 and names
        ' Col_311 and Col_312; with MaxColRef 50 they start at 300. Keyed columns all share one
        ' row 1 value because LastColumn advances only for free columns.
        LastColumn = Math.Max(MaxColRef + 1, 300)

        ' Runs before the loop and again after it; the second call comes after rows 0 to 11 have
        ' been written.
        FillColumnTables()

        Dim SpecialColumnStr As String = ""
        ' SpecialColumnStr outlives the loop: the Select after it reads the value left by the last
        ' column to tell description and unit extension columns apart.
        Dim SpecialColumnType As frmSpecialColumn.SpecialColumnType = 0

        For L = wbView.RangeSelection.Column To _
            wbView.RangeSelection.Column +
                wbView.RangeSelection.ColumnCount - 1

            ExpandedWorksheet.Cells(1, L).Value = LastColumn

            If ColumnID <> "" Then
                If ColumnID.Contains("$") Then

                    ' For "$" keys row 7 holds only the first part; rows 8, 9 and 6 are written
                    ' only when exactly five parts are given, so with any other count row 6 keeps
                    ' whatever the new column already holds when FindColumn reads it below.
                    ExpandedWorksheet.Cells(7, L).Value = SpecialColNames(0)

                    If SpecialColNames.Count = 5 Then

                        ExpandedWorksheet.Cells(8, L).Value = SpecialColNames(1)
                        ExpandedWorksheet.Cells(9, L).Value = SpecialColNames(2)
                        ExpandedWorksheet.Cells(6, L).Value = SpecialColNames(4)

                    End If
                Else
                    ExpandedWorksheet.Cells(7, L).Value = ColumnID
                End If
            Else
                ' Free columns are named from LastColumn, which then advances so the next free
                ' column gets a distinct name and row 1 value.
                ExpandedWorksheet.Cells(7, L).Value = "Col_" & LastColumn.ToString
                LastColumn += 1
            End If

            ' Rows 2 and 4 are cleared and row 3 set to "Nothing" for every kind, before the
            ' kind-specific rows 9 to 11 are filled.
            ExpandedWorksheet.Cells(2, L).Value = ""
            ExpandedWorksheet.Cells(3, L).Value = "Nothing"
            ExpandedWorksheet.Cells(4, L).Value = ""

            ' Most fixed keys write a flag string in row 9 and a header formula in row 10 that
            ' refers to a workbook name this branch defines as a quoted resource string, so the
            ' header shows that text.
            Select Case ColumnID
                ' The four top-down keys share the BoQXLS_TopDown header in row 10 and put their
                ' own name in row 11; both names are added again for each selected column.
                Case "_TopDownHours"
                    ExpandedWorksheet.Cells(9, L).Value = "bmt"
                    ExpandedWorksheet.Cells(10, L).Formula = "=BoQXLS_TopDown"
                    ExpandedWorksheet.Cells(11, L).Formula = "=BoQXLS_TopDownHours"
                    ExpandedWorksheet.Workbook.Names.Add("BoQXLS_TopDownHours", "=""" & My.Resources.Resources.BoQXLS_TopDownHours & """")
                    ExpandedWorksheet.Workbook.Names.Add("BoQXLS_TopDown", "=""" & My.Resources.Resources.BoQXLS_TopDown & """")

                Case "_TopDownCostOfLabor"
                    ExpandedWorksheet.Cells(9, L).Value = "bmt"
                    ExpandedWorksheet.Cells(10, L).Formula = "=BoQXLS_TopDown"
                    ExpandedWorksheet.Cells(11, L).Formula = "=BoQXLS_TopDownCostOfLabor"
                    ExpandedWorksheet.Workbook.Names.Add("BoQXLS_TopDownCostOfLabor", "=""" & My.Resources.Resources.BoQXLS_TopDownCostOfLabor & """")
                    ExpandedWorksheet.Workbook.Names.Add("BoQXLS_TopDown", "=""" & My.Resources.Resources.BoQXLS_TopDown & """")

                Case "_TopDownCostOfNonLabor"
                    ExpandedWorksheet.Cells(9, L).Value = "bmt"
                    ExpandedWorksheet.Cells(10, L).Formula = "=BoQXLS_TopDown"
                    ExpandedWorksheet.Cells(11, L).Formula = "=BoQXLS_TopDownCostOfNonLabor"
                    ExpandedWorksheet.Workbook.Names.Add("BoQXLS_TopDownCostOfNonLabor", "=""" & My.Resources.Resources.BoQXLS_TopDownCostOfNonLabor & """")
                    ExpandedWorksheet.Workbook.Names.Add("BoQXLS_TopDown", "=""" & My.Resources.Resources.BoQXLS_TopDown & """")

                Case "_TopDownTotalCost"
                    ExpandedWorksheet.Cells(9, L).Value = "bmt"
                    ExpandedWorksheet.Cells(10, L).Formula = "=BoQXLS_TopDown"
                    ExpandedWorksheet.Cells(11, L).Formula = "=BoQXLS_TopDownTotalCost"
                    ExpandedWorksheet.Workbook.Names.Add("BoQXLS_TopDownTotalCost", "=""" & My.Resources.Resources.BoQXLS_TopDownTotalCost & """")
                    ExpandedWorksheet.Workbook.Names.Add("BoQXLS_TopDown", "=""" & My.Resources.Resources.BoQXLS_TopDown & """")

                ' _Owner uses the upper-case flag string BMTD where the other name-based keys use
                ' bmt.
                Case "_Owner"
                    ExpandedWorksheet.Cells(9, L).Value = "BMTD"
                    ExpandedWorksheet.Cells(10, L).Formula = "=BoQXLS_Owner"
                    ExpandedWorksheet.Workbook.Names.Add("BoQXLS_Owner", "=""" & My.Resources.Resources.BoQXLS_Owner & """")

                Case "_MergeId"
                    ExpandedWorksheet.Cells(9, L).Value = "bmt"
                    ExpandedWorksheet.Cells(10, L).Formula = "=BoQXLS_MergeID"
                    ExpandedWorksheet.Workbook.Names.Add("BoQXLS_MergeID", "=""" & My.Resources.Resources.BoQXLS_MergeID & """")

                Case "_MergingDate"
                    ExpandedWorksheet.Cells(9, L).Value = "bmt"
                    ExpandedWorksheet.Cells(10, L).Formula = "=BoQXLS_MergingDate"
                    ExpandedWorksheet.Workbook.Names.Add("BoQXLS_MergingDate", "=""" & My.Resources.Resources.BoQXLS_MergingDate & """")

                Case "_MergingVersion"
                    ExpandedWorksheet.Cells(9, L).Value = "bmt"
                    ExpandedWorksheet.Cells(10, L).Formula = "=BoQXLS_MergingVersion"
                    ExpandedWorksheet.Workbook.Names.Add("BoQXLS_MergingVersion", "=""" & My.Resources.Resources.BoQXLS_MergingVersion & """")

                Case "_SourceFile"
                    ExpandedWorksheet.Cells(9, L).Value = "bmt"
                    ExpandedWorksheet.Cells(10, L).Formula = "=BoQXLS_SourceFile"
                    ExpandedWorksheet.Workbook.Names.Add("BoQXLS_SourceFile", "=""" & My.Resources.Resources.BoQXLS_SourceFile & """")

                Case "_Document"
                    ExpandedWorksheet.Cells(9, L).Value = "bmt"
                    ExpandedWorksheet.Cells(10, L).Formula = "=BoQXLS_Document"
                    ExpandedWorksheet.Workbook.Names.Add("BoQXLS_Document", "=""" & My.Resources.Resources.BoQXLS_Document & """")

                Case "_Workbook"
                    ExpandedWorksheet.Cells(9, L).Value = "bmt"
                    ExpandedWorksheet.Cells(10, L).Formula = "=BoQXLS_Workbook"
                    ExpandedWorksheet.Workbook.Names.Add("BoQXLS_Workbook", "=""" & My.Resources.Resources.BoQXLS_Workbook & """")

                Case "_HasWBSVariables"
                    ExpandedWorksheet.Cells(9, L).Value = "bmt"
                    ExpandedWorksheet.Cells(10, L).Formula = "=BoQXLS_HasWBSVariables"
                    ExpandedWorksheet.Workbook.Names.Add("BoQXLS_HasWBSVariables", "=""" & My.Resources.Resources.BoQXLS_HasWBSVariables & """")

                Case "_VariablesWorkbook"
                    ExpandedWorksheet.Cells(9, L).Value = "bmt"
                    ExpandedWorksheet.Cells(10, L).Formula = "=BoQXLS_VariablesWorkbook"
                    ExpandedWorksheet.Workbook.Names.Add("BoQXLS_VariablesWorkbook", "=""" & My.Resources.Resources.BoQXLS_VariablesWorkbook & """")

                ' Unlike the other keys, the row 11 name here is defined as the literal text
                ' SYS_Overhead_Amount rather than a resource string.
                Case "_Allocate_SYSOverheadAmount"
                    ExpandedWorksheet.Cells(9, L).Value = "M"
                    ExpandedWorksheet.Cells(10, L).Formula = "=BoQXLS_Allocate"
                    ExpandedWorksheet.Cells(11, L).Formula = "=BoQXLS_SYSOverheadAmount"
                    ExpandedWorksheet.Workbook.Names.Add("BoQXLS_Allocate", "=""" & My.Resources.Resources.BoQXLS_Allocate & """")
                    ExpandedWorksheet.Workbook.Names.Add("BoQXLS_SYSOverheadAmount", "=""SYS_Overhead_Amount""")

                ' Gantt keys take their header as a plain value from the estimate's column
                ' definition instead of a formula, and put C in row 8.
                Case "TaskInGantt"

                    ExpandedWorksheet.Cells(9, L).Value = "BMTD"
                    ExpandedWorksheet.Cells(8, L).Value = "C"

                    Dim ColumnDef As ColumnDefiner

                    ColumnDef = estimate.GetColumnDefinition(ColumnID, QDAPI.Estimate.View.All, False)

                    ExpandedWorksheet.Cells(10, L).Value = ColumnDef.ShownName("")

                ' Handled like TaskInGantt except for the lower-case flag string in row 9.
                Case "Gantt_Duration", "Gantt_StartDate", "Gantt_EndDate"

                    ExpandedWorksheet.Cells(9, L).Value = "bmtd"
                    ExpandedWorksheet.Cells(8, L).Value = "C"

                    Dim GanttColumnDef As ColumnDefiner

                    GanttColumnDef = estimate.GetColumnDefinition(ColumnID, QDAPI.Estimate.View.All, False)

                    ExpandedWorksheet.Cells(10, L).Value = GanttColumnDef.ShownName("")

                ' Free columns get the resource title as a plain value; rows 9 and 11 are not
                ' written.
                Case ""
                    ExpandedWorksheet.Cells(10, L).Value = My.Resources.Resources.Column_NewFreeColumn

                Case Else
                    ' Cleared before each call so a value from an earlier column cannot carry
                    ' over; the call receives it as its second argument, and the header below
                    ' reads it.
                    SpecialColumnStr = ""
                    SpecialColumnType = frmSpecialColumn.GetSpecialColumnType(ColumnID, SpecialColumnStr)

                    Select Case SpecialColumnType

                        Case frmSpecialColumn.SpecialColumnType.DescriptionExtension
                            ExpandedWorksheet.Cells(9, L).Value = "BM"
                            ' Example: with SpecialColumnStr "EN" the header becomes
                            ' =BoQXLS_Description & "<new line>(EN)", showing the qualifier on a
                            ' second line; this method does not add the BoQXLS_Description name
                            ' itself.
                            ExpandedWorksheet.Cells(10, L).Formula = "=BoQXLS_Description & """ & vbNewLine & "(" & SpecialColumnStr & ")"""

                        Case frmSpecialColumn.SpecialColumnType.UnitExtension
                            ExpandedWorksheet.Cells(9, L).Value = "MT"
                            ExpandedWorksheet.Cells(10, L).Formula = "=BoQXLS_Unit & """ & vbNewLine & "(" & SpecialColumnStr & ")"""

                        Case Else
                            ' Remaining keys are handled only when they contain "$"; any other
                            ' unrecognised key gets no values in rows 9 to 11.
                            If ColumnID.Contains("$") Then

                                Dim ExtensionName As String
                                Dim VersionMnemonic As String
                                Dim MinVersionStr As String
                                Dim TargetColumn As Integer

                                ' Parts 0 to 2 are read here, so a "$" key reaching this branch
                                ' needs at least three parts or the indexing throws; the extension
                                ' name has "$" removed and "_" turned into "-" before it goes into
                                ' a formula.
                                ExtensionName = estimate.GetExtension(SpecialColNames(0)).Replace("$", "").Replace("_", "-")

                                VersionMnemonic = estimate.GetFieldMnemonic(SpecialColNames(0))
                                MinVersionStr = estimate.GetFieldMnemonic(SpecialColNames(1))

                                ' FindColumn receives the mnemonics of parts 0 and 1, the raw part
                                ' 2, and whether row 6 of this column contains "W"; a result of -1
                                ' skips the copy below.
                                TargetColumn = FindColumn(ExpandedWorksheet, VersionMnemonic, MinVersionStr, SpecialColNames(2), ExpandedWorksheet.Cells(6, L).Text.Contains("W"), False)

                                ' An extension name of "1" gets the plain BoQXLS_Estimate header;
                                ' any other name builds one that appends the name and a
                                ' GetVersionID call. Example: name X gives =BoQXLS_Progress & "X"
                                ' & GetVersionID(X).
                                If ExtensionName = "1" Then 'estimate
                                    ExpandedWorksheet.Workbook.Names.Add("BoQXLS_Estimate", "=""" & My.Resources.Resources.BoQXLS_Estimate & """")
                                    ExpandedWorksheet.Cells(10, L).Formula = "=BoQXLS_Estimate"
                                Else 'extension
                                    ExpandedWorksheet.Workbook.Names.Add("BoQXLS_Progress", "=""" & My.Resources.Resources.BoQXLS_Progress & """")
                                    ExpandedWorksheet.Cells(10, L).Formula = "=BoQXLS_Progress & """ & ExtensionName & """ & GetVersionID(" & ExtensionName & ")"

                                End If

                                If TargetColumn <> -1 Then

                                    ' Row 11 takes the row 10 formula of the matching column, and
                                    ' then that whole column is copied onto the first selected
                                    ' column, not column L, with paste type 4.
                                    ExpandedWorksheet.Cells(11, L).Formula = ExpandedWorksheet.Cells(10, TargetColumn).Formula
                                    ExpandedWorksheet.Cells(0, TargetColumn).EntireColumn.Copy(
                                        ExpandedWorksheet.Cells(0, wbView.RangeSelection.Column).EntireColumn, 4, 0, False, False)
                                End If
                            End If
                    End Select


            End Select


        Next

        ' Formatting is applied to all selected columns at once after the loop; merging dates get
        ' width 18 and a date-time format.
        If ColumnID = "_MergingDate" Then

            ExpandedWorksheet.Cells(0, wbView.RangeSelection.Column, 0, wbView.RangeSelection.Column + wbView.RangeSelection.ColumnCount - 1).EntireColumn.ColumnWidth = 18
            ExpandedWorksheet.Cells(0, wbView.RangeSelection.Column, 0, wbView.RangeSelection.Column + wbView.RangeSelection.ColumnCount - 1).EntireColumn.NumberFormat = "dd/MM/yyyy hh:mm:ss"
            ExpandedWorksheet.Cells(0, wbView.RangeSelection.Column, 0, wbView.RangeSelection.Column + wbView.RangeSelection.ColumnCount - 1).EntireColumn.HorizontalAlignment = 2
            ExpandedWorksheet.Cells(10, wbView.RangeSelection.Column, 10, wbView.RangeSelection.Column + wbView.RangeSelection.ColumnCount - 1).HorizontalAlignment = 2

        ElseIf ColumnID = "_Allocate_SYSOverheadAmount" Then

            ' Overhead allocation columns get width 18 and a two-decimal percentage format.
            ExpandedWorksheet.Cells(0, wbView.RangeSelection.Column, 0, wbView.RangeSelection.Column + wbView.RangeSelection.ColumnCount - 1).EntireColumn.ColumnWidth = 18
            ExpandedWorksheet.Cells(0, wbView.RangeSelection.Column, 0, wbView.RangeSelection.Column + wbView.RangeSelection.ColumnCount - 1).EntireColumn.NumberFormat = "0.00%"
            ExpandedWorksheet.Cells(0, wbView.RangeSelection.Column, 0, wbView.RangeSelection.Column + wbView.RangeSelection.ColumnCount - 1).EntireColumn.HorizontalAlignment = 2
            ExpandedWorksheet.Cells(10, wbView.RangeSelection.Column, 10, wbView.RangeSelection.Column + wbView.RangeSelection.ColumnCount - 1).HorizontalAlignment = 2

        Else

            ' Only the width of the first selected column is checked; if it is under 10, every
            ' selected column is set to 10.
            If ExpandedWorksheet.Cells(0, wbView.RangeSelection.Column).ColumnWidth < 10 Then
                ExpandedWorksheet.Cells(0, wbView.RangeSelection.Column, 0,
                    wbView.RangeSelection.Column +
                    wbView.RangeSelection.ColumnCount - 1).EntireColumn.ColumnWidth = 10
            End If

            ExpandedWorksheet.Cells(0, wbView.RangeSelection.Column, 0,
                        wbView.RangeSelection.Column +
                        wbView.RangeSelection.ColumnCount - 1).EntireColumn.NumberFormat = "General"

            ExpandedWorksheet.Cells(0, wbView.RangeSelection.Column, 0,
                        wbView.RangeSelection.Column +
                        wbView.RangeSelection.ColumnCount - 1).EntireColumn.HorizontalAlignment = 0

            ' In every branch row 10 gets alignment 2, while this branch gives the rest of the
            ' columns 0.
            ExpandedWorksheet.Cells(10, wbView.RangeSelection.Column, 10,
                        wbView.RangeSelection.Column +
                        wbView.RangeSelection.ColumnCount - 1).HorizontalAlignment = 2

        End If

        ' Runs after the branch above so that these four keys replace its whole-column alignment 0
        ' with 2.
        If ColumnID = "_Document" OrElse ColumnID = "_Workbook" OrElse ColumnID = "_HasWBSVariables" OrElse ColumnID = "_VariablesWorkbook" Then

            ExpandedWorksheet.Cells(0, wbView.RangeSelection.Column, 0, wbView.RangeSelection.Column + wbView.RangeSelection.ColumnCount - 1).EntireColumn.HorizontalAlignment = 2

        End If

        AdaptRibbon()

        ' Column tables and headers are rebuilt only after rows 0 to 11 hold the new values, and
        ' before the adapt routines below run.
        FillColumnTables()
        FillColumnHeaders()

        Select Case ColumnID

            ' The top-down keys are listed with an empty body so nothing runs for them; any key
            ' without a case of its own lands in Case Else.
            Case "_TopDownHours", "_TopDownCostOfLabor", "_TopDownCostOfNonLabor", "_TopDownTotalCost"

            Case "_Owner"

                ' _Owner and _MergeId both refresh through AdaptOwnerAndGuidInExpanded; only
                ' _Owner then unlocks fields, in the column held by ColumnOwner rather than in the
                ' selection.
                estimate.AdaptOwnerAndGuidInExpanded("")
                UnlockEditableFieldsForColumn(ColumnOwner)

            Case "_MergeId"

                estimate.AdaptOwnerAndGuidInExpanded("")

            Case "_MergingDate"

                AdaptMergingDateInExpanded("")

            Case "_MergingVersion"

                AdaptMergingVersionInExpanded("")

            Case "_SourceFile"

                AdaptSourceFileInExpanded("")

            Case "_HasWBSVariables"

                AdaptHasWBSVariablesInExpanded("")

            Case "_VariablesWorkbook"

                AdaptHasVariablesWorkbookInExpanded("")

            Case "_Document"

                AdaptDocumentInExpanded("")

            Case "_Workbook"

                AdaptWorkbookInExpanded("")

            Case "_Allocate_SYSOverheadAmount"
                'Do nothing

            Case "TaskInGantt", "Gantt_Duration", "Gantt_StartDate", "Gantt_EndDate"

                ' All four Gantt keys are adapted by identifier; only TaskInGantt has its first
                ' selected column unlocked for editing.
                AdaptWBSColumnInExpanded("", ColumnID)

                If ColumnID = "TaskInGantt" Then
                    UnlockEditableFieldsForColumn(wbView.RangeSelection.Column)
                End If

            Case Else

                ' A non-empty SpecialColumnStr left by the loop marks a description or unit
                ' extension; its language fields are unlocked, and the source column is copied
                ' onto the first selected column.
                If SpecialColumnStr <> "" Then
                    UnlockLanguageFieldsForColumn(wbView.RangeSelection.Column)

                    Try

                        ' The prefix test is case-sensitive against "DESCRIPTION", so any other
                        ' special key copies the unit column; exceptions from the copy are caught
                        ' and dropped.
                        If ColumnID.StartsWith("Description".ToUpper) Then
                            ExpandedWorksheet.Cells(0, ColumnDesc).EntireColumn.Copy(
                                ExpandedWorksheet.Cells(0, wbView.RangeSelection.Column).EntireColumn, 4, 0, False, False)
                        Else
                            ExpandedWorksheet.Cells(0, ColumnUnit).EntireColumn.Copy(
                                ExpandedWorksheet.Cells(0, wbView.RangeSelection.Column).EntireColumn, 4, 0, False, False)
                        End If
                    Catch ex As Exception

                    End Try

                ElseIf ColumnID.Contains("$") Then

                    ' Keys with "$" that are not description or unit extensions are refreshed
                    ' through AdaptProgressInExpanded.
                    AdaptProgressInExpanded()

                End If

        End Select

        ' Keyed columns are autofitted to their content, while free columns keep the width set
        ' above.
        If ColumnID <> "" Then
            ExpandedWorksheet.Cells(0, wbView.RangeSelection.Column, 0, wbView.RangeSelection.Column + wbView.RangeSelection.ColumnCount - 1).EntireColumn.AutoFit()
        End If

        ' Borders with index 3 and 4 get line style 6 in two row bands, FirstRowInExpanded to
        ' LastNormalRow and OptionHeaderRow to LastRowInExpanded; rows between the two bands are
        ' left unchanged.
        Dim RowsInfo As RowInfo = GetRowsInfo()

        ExpandedWorksheet.Cells(RowsInfo.FirstRowInExpanded, wbView.RangeSelection.Column,
                                                             RowsInfo.LastNormalRow, wbView.RangeSelection.Column +
                            wbView.RangeSelection.ColumnCount - 1).Borders(3).LineStyle = 6
        ExpandedWorksheet.Cells(RowsInfo.FirstRowInExpanded, wbView.RangeSelection.Column,
                                                             RowsInfo.LastNormalRow, wbView.RangeSelection.Column +
                            wbView.RangeSelection.ColumnCount - 1).Borders(4).LineStyle = 6

        ' This is the second band, with the same border settings as the first.
        ExpandedWorksheet.Cells(RowsInfo.OptionHeaderRow, wbView.RangeSelection.Column,
                                RowsInfo.LastRowInExpanded, wbView.RangeSelection.Column +
                            wbView.RangeSelection.ColumnCount - 1).Borders(3).LineStyle = 6
        ExpandedWorksheet.Cells(RowsInfo.OptionHeaderRow, wbView.RangeSelection.Column,
                                RowsInfo.LastRowInExpanded, wbView.RangeSelection.Column +
                            wbView.RangeSelection.ColumnCount - 1).Borders(4).LineStyle = 6

    End Sub

#End Region


End Class
End Namespace
