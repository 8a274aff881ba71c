' Fills and formats the rows of the nomenclature, Gantt and task-reference grid views, and builds
' the SQL WHERE fragments used to load those rows. FillSystemInfoInGroupedRow writes bookkeeping
' values into hidden columns 1000 to 1009 of each data row and may move the selection onto the row
' that matches the current environment. FormatAsHeaderRow styles task header rows instead.
' GetWhereClausesForNomenView2 returns two pairs of clauses, one for normal minutes and one for
' base lines, and for a single-row refresh it reads back the hidden columns written earlier.
' GetReturnFields builds a row-ID-to-column-IDs map of the same shape as the ReturnFields
' dictionary that Lockreturnfields reads, and ParenttaskList must be set before single or expanded
' rows are written because both of those paths index it.
Imports LorsaTro.Common
Imports System.Data.SQLite
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports LorsaTro.Common.Utility.StringOperations
Imports LorsaTro.Common.Utility
Imports MelneRia
Imports System.Math
Imports System.Runtime.InteropServices
Imports QDAPI
Imports LorsaTro.Common.Univ
Imports System.Windows.Forms
Imports System.Drawing
Imports Quick_Devis.NET
Imports LorsaTro.Common.JobTasks
Imports LorsaTro.Common.Constants
Imports Microsoft.VisualBasic.FileIO
Namespace Quick_Devis.NET
Partial Public Class clNomen
    Implements MelneRia.IEditColumns





    ''' <summary>
    ''' Keyed by BoQHexIndex. When an entry's value equals its own key, the row's marker cell
    ''' (column 0) is coloured OrangeRed; for any other value it is Pink. Rows whose index is not a
    ''' key keep their current fill.
    ''' </summary>
    Private ParenttaskList As Dictionary(Of String, String)

    ''' <summary>
    ''' Returns the next sheet row to write. That is ActualRow itself, except for a Normal row
    ''' grouping several lines, where it is ActualRow + NumOfRows (row 10 grouping 3 lines returns
    ''' 13). DetailIdx is advanced by one for a single-line Normal row, is handed to
    ''' ExpandRowForFormulas for a grouped row, and is left alone otherwise. drow must supply
    ''' NumOfRows and QDV_Type, plus the line fields for single or expanded rows.
    ''' </summary>
    Private Function FillSystemInfoInGroupedRow(addType As AddType, SelectMatchingRow As Boolean, DetailRows As DataTable, ActualRow As Integer, ByRef DetailIdx As Integer, drow As DataRow) As Integer
        Dim result As Integer = ActualRow
        Dim NumOfRows As Integer = CInt(drow("NumOfRows"))
        Dim QDV_Type As Integer = CInt(drow("QDV_Type"))
        '------------------
        Select Case addType
            Case AddType.Normal
                ' Column 1000 holds how many database lines this sheet row stands for;
                ' Lockreturnfields treats the value 1 as a single line.
                Cells.SetNumber(ActualRow, 1000, NumOfRows)
                ' Column 1003 receives 1 here, 2 for expanded detail rows and 6 in
                ' FormatAsHeaderRow.
                Cells.SetNumber(ActualRow, 1003, 1)
                ' Outline depth comes from the level of the overhead position. P_O_L_T uses that
                ' level as is, while other modes go one deeper. The sheet outline is capped at 8,
                ' so a level of 8 in another mode stores 9 in column 1009 but outlines at 8.
                If UseOverheadOrder AndAlso LevelsByRow.ContainsKey(CInt(drow("Ovh_Position"))) Then
                    Select Case NomenclaturesMode
                        Case Estimate.NomenModeIds.P_O_L_T
                            Cells.SetNumber(ActualRow, 1009, LevelsByRow(CInt(drow("Ovh_Position"))).Level)
                        Case Else
                            Cells.SetNumber(ActualRow, 1009, LevelsByRow(CInt(drow("Ovh_Position"))).Level + 1)
                    End Select
                    wsheet.Cells(ActualRow, 0).EntireRow.OutlineLevel = CInt(Min(Cells(ActualRow, 1009).Number, 8))
                ElseIf ShowOutline Then
                    ' Without overhead ordering, every data row gets a fixed depth: 1 in P_O_L_T
                    ' mode, 2 otherwise.
                    Select Case NomenclaturesMode
                        Case Estimate.NomenModeIds.P_O_L_T
                            Cells.SetNumber(ActualRow, 1009, 1)
                        Case Else
                            Cells.SetNumber(ActualRow, 1009, 2)
                    End Select
                    wsheet.Cells(ActualRow, 0).EntireRow.OutlineLevel = CInt(Cells(ActualRow, 1009).Number)
                End If
                ' Data rows are written non-bold, as opposed to the bold header rows made by
                ' FormatAsHeaderRow.
                wsheet.Cells(ActualRow, 0, ActualRow, MaxCol).Font.Bold = False
                ' The TaskReferences view gets no font size here, unlike in FormatAsHeaderRow.
                Select Case ViewType
                    Case Estimate.ViewType.Nomenclatures
                        wsheet.Cells(ActualRow, 0, ActualRow, MaxCol).Font.Size = Me.frmEstimate.NomenclaturesFontSize
                    Case Estimate.ViewType.Gantt
                        wsheet.Cells(ActualRow, 0, ActualRow, MaxCol).Font.Size = Me.frmEstimate.GanttFontSize
                    Case Else
                End Select
                Select Case Me.NomenclaturesMode
                    ' In progress modes only the type is stored, the marker is cleared and all
                    ' columns past 0 are locked. No line details are written and DetailIdx does
                    ' not move.
                    Case Estimate.NomenModeIds.Progress_Order, Estimate.NomenModeIds.P_O_L_T
                        Cells.SetNumber(ActualRow, 1005, QDV_Type)
                        Cells.SetText(ActualRow, 0, "")
                        If MaxCol > 0 Then wsheet.Cells(ActualRow, 1, ActualRow, MaxCol).Locked = True
                    Case Else
                        ' QDV_Type 2 rows are read-only, except when the nomenclatures task index
                        ' starts with "001000".
                        If QDV_Type = 2 AndAlso Not Me.frmEstimate.NomenclaturesTask.StartsWith("001000") AndAlso MaxCol > 0 Then
                            wsheet.Cells(ActualRow, 1, ActualRow, MaxCol).Locked = True
                        End If
                        Cells.SetNumber(ActualRow, 1005, QDV_Type)
                        ' A grouped row shows the plus symbol in its marker cell, and its detail
                        ' lines are handled by ExpandRowForFormulas, which consumes DetailRows
                        ' from DetailIdx.
                        If NumOfRows > 1 Then
                            Cells.SetText(ActualRow, 0, My.Resources.Resources.General_SymbolPlus)
                            ExpandRowForFormulas(ActualRow, DetailRows, DetailIdx)
                            result = ActualRow + NumOfRows
                        Else
                            ' A single-line row uses up one detail entry, so the index stays
                            ' aligned with the next grouped row.
                            DetailIdx += 1
                            Cells.SetText(ActualRow, 0, "")
                            Dim taskindex As String = CStr(drow("TaskIndex"))
                            Cells.SetText(ActualRow, 1001, taskindex)
                            Dim linenumber As Integer = CInt(drow("Linenr"))
                            Cells.SetNumber(ActualRow, 1002, linenumber)
                            Dim QHIndex As String = CStr(drow("BoQHexIndex"))
                            Cells.SetText(ActualRow, 1008, QHIndex)
                            ' Same marker colouring as in the Expand branch below.
                            If ParenttaskList.ContainsKey(QHIndex) Then
                                If ParenttaskList(QHIndex) = QHIndex Then
                                    wsheet.Cells(ActualRow, 0).Interior.Color = SpreadsheetGear.Colors.OrangeRed
                                Else
                                    wsheet.Cells(ActualRow, 0).Interior.Color = SpreadsheetGear.Colors.Pink
                                End If
                            End If
                            Dim IdInMinutes As Long = CLng(drow("IdInMinutes"))
                            Cells.SetNumber(ActualRow, 1004, IdInMinutes)
                            Dim BLLine As Integer = CInt(drow("BaseLineNumber"))
                            Cells.SetNumber(ActualRow, 1006, BLLine)
                            ' Column 1007 holds the view's key: the Gantt key or the value of the
                            ' reference column. Other views leave it untouched.
                            Select Case ViewType
                                Case Estimate.ViewType.Gantt
                                    Dim KeyInGantt = CStr(drow("KeyInGantt"))
                                    Cells.SetText(ActualRow, 1007, KeyInGantt)
                                Case Estimate.ViewType.TaskReferences
                                    Dim TaskReference = CStr(drow(ReferenceColumnID))
                                    Cells.SetText(ActualRow, 1007, TaskReference)
                                Case Else
                                    'If there is another view type, or if we are expanding? Do nohting
                            End Select
                            'prefere faire select apres sinon il faudrait deverrouiller toutes les cellules non calc
                            With Me.frmEstimate.CurrentEnvironment
                                ' The row matches the current environment in one of two ways. When
                                ' RowIdSelectedInBase is 0, task index, line number and row ID
                                ' must all be equal. Otherwise only RowIdSelectedInBase is
                                ' compared with IdInMinutes. RowContainsReference applies the same
                                ' rule to grouped rows.
                                If SelectMatchingRow Then
                                    If (.RowIdSelectedInBase = 0 AndAlso .taskindex = QHIndex AndAlso .linenumber = linenumber AndAlso .RowID = IdInMinutes) OrElse (.RowIdSelectedInBase <> 0 AndAlso .RowIdSelectedInBase = IdInMinutes) Then
                                        Dim ColToselect As Object = 1
                                        ' The target column is the field position of HardColumn
                                        ' when that position is between 1 and 999. Otherwise the
                                        ' first non-hidden column from 1 upward is used, so a
                                        ' position of exactly 1 also goes through that scan.
                                        If .HardColumn IsNot Nothing AndAlso VarColsNomen.ContainsKey(.HardColumn) Then
                                            Dim column As QDAPI.ColumnDefiner = VarColsNomen(.HardColumn)
                                            If column.PositionOfField > 0 And column.PositionOfField < 1000 Then ColToselect = column.PositionOfField
                                        End If
                                        If ColToselect = 1 Then
                                            For ColToselect = 1 To MaxCol
                                                If Not wsheet.Cells(ActualRow, CInt(ColToselect)).EntireColumn.Hidden Then Exit For
                                            Next
                                        End If
                                        ' After selecting, pane 3 is scrolled fully left and then
                                        ' adjusted, and the vertical scroll centres the active
                                        ' row. For example, active row 40 with 20 rows on screen
                                        ' gives ScrollRow 30, and the result is never below 2.
                                        wbView.RangeSelection = wsheet.Cells(ActualRow, CInt(ColToselect))
                                        'check si pane 3 est bien splitte. Creer une methode specialement pour ca.
                                        wsheet.WindowInfo.Panes(3).ScrollColumn = 1
                                        ' SetCurrentEnvironment(True) then records the
                                        ' auto-selected cell, and AlreadySelected marks that the
                                        ' selection has been made.
                                        AdaptHorizontalScrollPos()
                                        'move the scroll also "vertically"
                                        wsheet.WindowInfo.Panes(3).ScrollRow = CInt(Max(2, wbView.ActiveCell.Row - RowsOnScreen() / 2))
                                        'Update environment when auto-select
                                        SetCurrentEnvironment(True)
                                        AlreadySelected = True
                                    End If
                                End If
                            End With
                        End If
                End Select
            ' A refresh only updates the line count. The other hidden columns keep their earlier
            ' values, which GetWhereClausesForNomenView2 relies on for RefreshSingleRow.
            Case AddType.RefreshSingleRow, AddType.RefreshGroupRow
                Cells.SetNumber(ActualRow, 1000, NumOfRows)
            ' An expanded detail row always stands for one line (column 1000 = 1) and is marked 2
            ' in column 1003. It stores the same line fields as a single Normal row, including
            ' QDV_Type, but gets no outline, font, locking or marker text, and DetailIdx is not
            ' changed.
            Case AddType.Expand
                Cells.SetNumber(ActualRow, 1000, 1)
                Cells.SetNumber(ActualRow, 1003, 2)
                Dim taskindex As String = CStr(drow("TaskIndex"))
                Cells.SetText(ActualRow, 1001, taskindex)
                Dim linenumber As Integer = CInt(drow("Linenr"))
                Cells.SetNumber(ActualRow, 1002, linenumber)
                Dim QHIndex As String = CStr(drow("BoQHexIndex"))
                Cells.SetText(ActualRow, 1008, QHIndex)
                If ParenttaskList.ContainsKey(QHIndex) Then
                    If ParenttaskList(QHIndex) = QHIndex Then
                        wsheet.Cells(ActualRow, 0).Interior.Color = SpreadsheetGear.Colors.OrangeRed
                    Else
                        wsheet.Cells(ActualRow, 0).Interior.Color = SpreadsheetGear.Colors.Pink
                    End If
                End If
                Dim IdInMinutes As Long = CLng(drow("IdInMinutes"))
                Cells.SetNumber(ActualRow, 1004, IdInMinutes)
                Cells.SetNumber(ActualRow, 1005, QDV_Type)
                Dim BLLine As Integer = CInt(drow("BaseLineNumber"))
                Cells.SetNumber(ActualRow, 1006, BLLine)
                Select Case ViewType
                    Case Estimate.ViewType.Gantt
                        Dim KeyInGantt = CStr(drow("KeyInGantt"))
                        Cells.SetText(ActualRow, 1007, KeyInGantt)
                    Case Estimate.ViewType.TaskReferences
                        Dim TaskReference = CStr(drow(ReferenceColumnID))
                        Cells.SetText(ActualRow, 1007, TaskReference)
                    Case Else
                        'If there is another view type, or if we are expanding? Do nohting
                End Select
                ' The selection match, column choice and scrolling here follow the same rules as
                ' in the Normal branch.
                With Me.frmEstimate.CurrentEnvironment
                    If SelectMatchingRow Then
                        If (.RowIdSelectedInBase = 0 AndAlso .taskindex = QHIndex AndAlso .linenumber = linenumber AndAlso .RowID = IdInMinutes) OrElse (.RowIdSelectedInBase <> 0 AndAlso .RowIdSelectedInBase = IdInMinutes) Then
                            Dim ColToselect As Object = 1
                            If .HardColumn IsNot Nothing AndAlso VarColsNomen.ContainsKey(.HardColumn) Then
                                Dim column As QDAPI.ColumnDefiner = VarColsNomen(.HardColumn)
                                If column.PositionOfField > 0 And column.PositionOfField < 1000 Then ColToselect = column.PositionOfField
                            End If
                            If ColToselect = 1 Then
                                For ColToselect = 1 To MaxCol
                                    If Not wsheet.Cells(ActualRow, CInt(ColToselect)).EntireColumn.Hidden Then Exit For
                                Next
                            End If
                            wbView.RangeSelection = wsheet.Cells(ActualRow, CInt(ColToselect))
                            'check si pane 3 est bien splitte. Creer une methode specialement pour ca.
                            wsheet.WindowInfo.Panes(3).ScrollColumn = 1
                            AdaptHorizontalScrollPos()
                            'move the scroll also "vertically"
                            wsheet.WindowInfo.Panes(3).ScrollRow = CInt(Max(2, wbView.ActiveCell.Row - RowsOnScreen() / 2))
                            'Update environment when auto-select
                            SetCurrentEnvironment(True)
                            AlreadySelected = True
                        End If
                    End If
                End With
        End Select
        ' Is still ActualRow unless a grouped Normal row was expanded above.
        Return result
    End Function

    ''' <summary>
    ''' The Norm clauses select minute lines of real tasks. The Base clauses select lines stored
    ''' under the fixed all-Y task index, with ba as the base BoQ alias. Outputs 1 and 2 are
    ''' identical except when rows are added in the Nomenclatures view (filters and colour) or the
    ''' TaskReferences view (reference value), where only set 1 gets the extra conditions. An empty
    ''' taskindex builds clauses only for Gantt and TaskReferences.
    ''' </summary>
    Private Sub GetWhereClausesForNomenView2(taskindex As String, addType As AddType, row As Integer, ByRef whereclauseNorm1 As String, ByRef whereclauseBase1 As String, ByRef whereclauseNorm2 As String, ByRef whereclauseBase2 As String)
        Dim wcNorm As String = ""
        Dim wcBase As String = ""
        If taskindex <> "" Then
            Select Case ViewType
                Case Estimate.ViewType.Nomenclatures
                    ' When the hat is included, every task line qualifies. Otherwise Norm is
                    ' limited to task indexes starting with 001, and Base is additionally limited
                    ' to BoQ index 001 when the estimate has a hat.
                    If Me.frmEstimate.NomenclaturesIncludeHat Then 'gere si plusieurs Hat/Quick? Ca peut pas etre tous!
                        wcNorm = " WHERE mn.LineNumber > 0 AND mn.TaskIndex <> 'YYYYYYYYYYYYYYYYYYYYYYYY' AND mn.ReferenceToInternalArticle = ''"
                        wcBase = " WHERE mn.LineNumber > 0 AND mn.TaskIndex = 'YYYYYYYYYYYYYYYYYYYYYYYY' AND mn.ReferenceToInternalArticle = ''"
                    Else
                        'reactive seulement apres les taches ou les minutes
                        wcNorm = " WHERE mn.LineNumber > 0 AND mn.TaskIndex like '001%' AND mn.ReferenceToInternalArticle = ''" 'if different to follow here also!
                        If estimate.Hat Then
                            wcBase = " WHERE mn.LineNumber > 0 AND mn.TaskIndex = 'YYYYYYYYYYYYYYYYYYYYYYYY' AND mn.ReferenceToInternalArticle = '' AND ba.BoQHexIndex like '001%'"
                        Else
                            wcBase = " WHERE mn.LineNumber > 0 AND mn.TaskIndex = 'YYYYYYYYYYYYYYYYYYYYYYYY' AND mn.ReferenceToInternalArticle = ''" 'if different to follow here also!
                        End If
                    End If
                    ' SignificantPart narrows both clauses to the BoQ subtree of the task. For
                    ' example, a significant part of "001002" adds LIKE '001002%', while "001"
                    ' adds nothing because the clauses already cover it.
                    Dim symp As String = SignificantPart(taskindex)
                    If symp <> "001" Then
                        wcNorm &= " And bq.BoQHexIndex Like '" & symp & "%'"
                        wcBase &= " AND ba.BoQHexIndex like '" & symp & "%'"
                    End If
                Case Estimate.ViewType.Gantt
                    ' Quotes are doubled so the key stays a valid SQL literal: A'B becomes A''B.
                    Dim ganttKey As String = Replace(taskindex, "'", "''")
                    wcNorm = " WHERE mn.LineNumber > 0 AND mn.TaskIndex <> 'YYYYYYYYYYYYYYYYYYYYYYYY' AND mn.ReferenceToInternalArticle = ''"
                    wcBase = " WHERE mn.LineNumber > 0 AND mn.TaskIndex = 'YYYYYYYYYYYYYYYYYYYYYYYY' AND mn.ReferenceToInternalArticle = ''"
                    ' QDV_Only matches the BoQ key. QDV_MS_Project matches the Gantt1 key, or the
                    ' BoQ key when Gantt1 has none; AND binds tighter than OR, so the fallback
                    ' reads (Gantt1 IS NULL AND BoQ key matches). All other modes match Gantt1
                    ' only.
                    Select Case estimate.GanttFeature
                        Case Estimate.EGantt.QDV_Only
                            wcNorm &= " AND bq.BoQKeyInGantt = '" & ganttKey & "'"
                            wcBase &= " AND bq.BoQKeyInGantt = '" & ganttKey & "'"
                        Case Estimate.EGantt.QDV_MS_Project
                            wcNorm &= " AND (Gantt1.KeyInGantt = '" & ganttKey & "' OR Gantt1.KeyInGantt IS NULL AND bq.BoQKeyInGantt = '" & ganttKey & "')"
                            wcBase &= " AND (Gantt1.KeyInGantt = '" & ganttKey & "' OR Gantt1.KeyInGantt IS NULL AND bq.BoQKeyInGantt = '" & ganttKey & "')"
                        Case Else
                            wcNorm &= " AND Gantt1.KeyInGantt = '" & ganttKey & "'"
                            wcBase &= " AND Gantt1.KeyInGantt = '" & ganttKey & "'"
                    End Select
                Case Estimate.ViewType.TaskReferences
                    wcNorm = " WHERE mn.LineNumber > 0 AND mn.TaskIndex <> 'YYYYYYYYYYYYYYYYYYYYYYYY' AND mn.ReferenceToInternalArticle = ''"
                    wcBase = " WHERE mn.LineNumber > 0 AND mn.TaskIndex = 'YYYYYYYYYYYYYYYYYYYYYYYY' AND mn.ReferenceToInternalArticle = ''"
            End Select
            Dim qdvHex As String = ""
            Dim LineNr As Integer = 0
            ' A single-row refresh narrows to one line using the hidden columns written by
            ' FillSystemInfoInGroupedRow. Type 2 rows use the fixed all-Y task index with the base
            ' line number from column 1006. Other rows use TaskIndex from 1001 and Linenr from
            ' 1002.
            If addType = AddType.RefreshSingleRow Then
                If Cells(row, 1005).Number = 2 Then
                    qdvHex = "YYYYYYYYYYYYYYYYYYYYYYYY"
                    LineNr = CInt(Cells(row, 1006).Number)
                Else
                    qdvHex = Cells(row, 1001).Text
                    LineNr = CInt(Cells(row, 1002).Number)
                End If
                wcNorm &= " AND mn.LineNumber = " & LineNr & " AND mn.TaskIndex = '" & qdvHex & "'"
                wcBase &= " AND mn.LineNumber = " & LineNr & " And mn.TaskIndex = '" & qdvHex & "'"
            End If
        Else
            'no taskindex, e.g. we are selecting in the hat.
            Select Case ViewType
                Case Estimate.ViewType.Gantt
                    wcNorm &= " AND Gantt1.KeyInGantt = 'A'"
                    wcBase &= " AND Gantt1.KeyInGantt = 'A'"
                    ' Besides the clause, the user is told that only single tasks can be shown.
                    MdlCommonQDV.MsgBox(My.Resources.Resources.OnlySingleTasks, MsgBoxStyle.Information, My.Resources.Resources.General_Information, CType(0, MsgBoxResult))
                Case Estimate.ViewType.TaskReferences
                    wcNorm = " WHERE mn.LineNumber > 0 AND mn.TaskIndex <> 'YYYYYYYYYYYYYYYYYYYYYYYY' AND mn.ReferenceToInternalArticle = ''"
                    wcBase = " WHERE mn.LineNumber > 0 AND mn.TaskIndex = 'YYYYYYYYYYYYYYYYYYYYYYYY' AND mn.ReferenceToInternalArticle = ''"
                Case Else
            End Select
        End If
        ' Refresh and expand calls skip the user filters, so the existing row reloads exactly.
        ' Only adding rows applies the filters specific to each view.
        Select Case addType
            Case AddType.RefreshSingleRow, AddType.RefreshGroupRow, AddType.Expand
                whereclauseNorm1 = wcNorm
                whereclauseNorm2 = wcNorm
                whereclauseBase1 = wcBase
                whereclauseBase2 = wcBase
            Case Else 'Add, this is used to populate Nomenclatures, Gantt and Task View, so don't forget to add specifc things for the particular view!
                Select Case ViewType
                    Case Estimate.ViewType.Nomenclatures
                        ' GetFilters(True) goes to set 1 and GetFilters(False) to set 2, so each
                        ' pair of outputs can carry a different filter.
                        whereclauseNorm1 = wcNorm & GetFilters(True)
                        whereclauseBase1 = wcBase & GetFilters(True) 'Used for article type = OPM
                        whereclauseNorm2 = wcNorm & GetFilters(False)
                        whereclauseBase2 = wcBase & GetFilters(False)
                        ' A non-zero nomenclature colour restricts set 1 to lines of that colour;
                        ' set 2 is left unrestricted.
                        If Me.frmEstimate.NomenclaturesColor <> 0 Then
                            whereclauseNorm1 &= " AND LineColor = " & Me.frmEstimate.NomenclaturesColor
                            whereclauseBase1 &= " AND LineColor = " & Me.frmEstimate.NomenclaturesColor
                        End If
                    Case Estimate.ViewType.Gantt
                        whereclauseNorm1 = wcNorm
                        whereclauseBase1 = wcBase
                        whereclauseNorm2 = wcNorm
                        whereclauseBase2 = wcBase
                    Case Estimate.ViewType.TaskReferences
                        whereclauseNorm1 = wcNorm
                        whereclauseBase1 = wcBase
                        whereclauseNorm2 = wcNorm
                        whereclauseBase2 = wcBase
                        ' The reference value comes from ActualTaskIndex with its quotes doubled.
                        ' The column prefix depends on the source table: mn. for minutes, bq. for
                        ' the bill of quantities, the bare reference ID otherwise, and no
                        ' condition at all for None.
                        If VarColsNomen.ContainsKey(ReferenceColumnID) Then
                            Dim cd As QDAPI.ColumnDefiner = VarColsNomen(ReferenceColumnID)
                            Dim referenceValue As String = Replace(ActualTaskIndex, "'", "''")
                            Select Case cd.FromWhichTable
                                Case QDAPI.FromWhichTableEnum.None
                                Case QDAPI.FromWhichTableEnum.Minutes_View
                                    whereclauseNorm1 &= " AND mn." & cd.HardColumnName & " = '" & referenceValue & "'"
                                    whereclauseBase1 &= " AND mn." & cd.HardColumnName & " = '" & referenceValue & "'"
                                Case QDAPI.FromWhichTableEnum.BillOfQuantities_Table
                                    whereclauseNorm1 &= " AND bq." & cd.HardColumnName & " = '" & referenceValue & "'"
                                    whereclauseBase1 &= " AND bq." & cd.HardColumnName & " = '" & referenceValue & "'"
                                Case Else
                                    whereclauseNorm1 &= " AND " & ReferenceColumnID & " = '" & referenceValue & "'"
                                    whereclauseBase1 &= " AND " & ReferenceColumnID & " = '" & referenceValue & "'"
                            End Select
                        End If
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Maps each minute row ID to the distinct column IDs its variables use, for Type 2 rows of the
    ''' current progress statement. Both query results are merged into the same dictionary, and
    ''' Contains keeps each column ID once per row.
    ''' </summary>
    Private Function GetReturnFields() As Dictionary(Of Long, List(Of String))
        Dim rv As New Dictionary(Of Long, List(Of String))
        ' First query: variables used directly by lines with a number above 0.
        Dim SQL As String = "SELECT Distinct ColumnID, IdInMinutes From VarsUsage v INNER JOIN Minutes m ON v.IDInMinutes = m.RowID WHERE ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND Type = 2 AND LineNumber > 0"
        Dim AdapterVarsUsage As New SQLiteDataAdapter(SQL, estimate.EstimateConnection)
        Dim DTablevars As New DataTable
        AdapterVarsUsage.Fill(DTablevars)
        AdapterVarsUsage.Dispose()
        For Each drow As DataRow In DTablevars.Rows
            ' Column 0 is the column ID and column 1 is the row ID, following the SELECT order.
            Dim CID As String = drow(0).ToString
            Dim RowID As Long = CLng(drow(1))
            If Not rv.ContainsKey(RowID) Then rv.Add(RowID, New List(Of String))
            If Not rv(RowID).Contains(CID) Then rv(RowID).Add(CID)
        Next
        'Return Fields from Template
        SQL = "SELECT Distinct ColumnID, m1.RowID, m1.Taskindex, m1.lineNumber From VarsUsage v INNER JOIN Minutes m ON v.IDInMinutes = m.RowID INNER JOIN Minutes m1 ON m.TaskIndex = m1.TaskIndex AND v.WBookID = m1.WorkbookID WHERE m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m1.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND Type = 2 AND m.LineNumber = 0"
        Dim AdapterVarsUsageBase As New SQLiteDataAdapter(SQL, estimate.EstimateConnection)
        DTablevars = New DataTable
        AdapterVarsUsageBase.Fill(DTablevars)
        AdapterVarsUsageBase.Dispose()
        For Each drow As DataRow In DTablevars.Rows
            Dim CID As String = drow(0).ToString
            Dim RowID As Long = CLng(drow(1))
            If Not rv.ContainsKey(RowID) Then rv.Add(RowID, New List(Of String))
            If Not rv(RowID).Contains(CID) Then rv(RowID).Add(CID)
        Next
        Return rv
    End Function


    ''' <summary>
    ''' Locks each cell of the row whose column ID is listed under rowID in ReturnFields, and
    ''' colours its text dark blue. Column IDs unknown to VarColsNomen, and fields with no positive
    ''' position, are skipped. A row ID with no entry changes nothing.
    ''' </summary>
    Private Sub Lockreturnfields(row As String, rowID As Long)
        If ReturnFields.ContainsKey(rowID) Then
            For Each colID In ReturnFields(rowID)
                If VarColsNomen.ContainsKey(colID) Then
                    Dim cDef As QDAPI.ColumnDefiner = VarColsNomen(colID)
                    If cDef.PositionOfField > 0 Then
                        wsheet.Cells(row, cDef.PositionOfField).Locked = True
                        wsheet.Cells(row, cDef.PositionOfField).Font.Color = Colors.DarkBlue
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Does nothing in the progress modes. A row standing for one line (column 1000 = 1) uses the
    ''' row ID kept in column 1004. Any other row locks the return fields of every base row ID
    ''' listed in its task references.
    ''' </summary>
    Private Sub Lockreturnfields(row As Integer)
        If Not NomenclaturesMode = Estimate.NomenModeIds.Progress_Order AndAlso Not NomenclaturesMode = Estimate.NomenModeIds.P_O_L_T Then
            If Cells(row, 1000).Number = 1 Then ' aseign pointer to rwoid assigned to the linenumber 1 (row we wnat to lock because directly selected by the user)
                Dim rowid As Long = CLng(Cells(row, 1004).Number)
                Lockreturnfields(row, rowid)
            Else 'lock all other available (in reference to the rowid and lnr 1 alos in the reference of the first column selection)
                Dim lcc As SortedList(Of Integer, Estimate.TaskReference) = taskreferences(row)
                For Each tr In lcc.Values
                    Lockreturnfields(row, tr.RowIDInBase)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the selection matching rule of FillSystemInfoInGroupedRow to each task reference
    ''' grouped in the row. It returns True on the first match and False when none match, including
    ''' when the list is empty.
    ''' </summary>
    Private Function RowContainsReference(row As Integer, taskindex As String, linenumber As Integer, RowID As Long, RowIDSelectedInBase As Long) As Boolean
        Dim lcc As SortedList(Of Integer, Estimate.TaskReference) = taskreferences(row)
        For Each tr As Estimate.TaskReference In lcc.Values
            If RowIDSelectedInBase <> 0 Then
                If tr.RowIDInBase = RowIDSelectedInBase Then Return True
            Else
                If tr.BoQHexIndex = taskindex And tr.Linenumber = linenumber And tr.RowIDInBase = RowID Then Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The background is the view's task colour setting, read as an ARGB integer. Other view types
    ''' leave BackColor at its default value. GetMatchingForeColor picks a text colour to go with
    ''' that background.
    ''' </summary>
    Private Sub FormatAsHeaderRow(ActualRow As Integer)
        Dim BackColor As System.Drawing.Color
        Select Case ViewType
            Case Estimate.ViewType.Nomenclatures
                BackColor = System.Drawing.Color.FromArgb(frmEstimate.NomenclaturesTaskColor)
            Case Estimate.ViewType.Gantt
                BackColor = System.Drawing.Color.FromArgb(frmEstimate.GanttTaskColor)
            Case Estimate.ViewType.TaskReferences
                BackColor = System.Drawing.Color.FromArgb(frmEstimate.WBSMinutesTaskColor)
        End Select
        Dim ForeColor As System.Drawing.Color = MelneRia.Utility.GetMatchingForeColor(BackColor)
        ' The whole row, marker cell included, is locked and loses any data validation, so header
        ' cells cannot be edited.
        wsheet.Cells(ActualRow, 0, ActualRow, MaxCol).Locked = True
        wsheet.Cells(ActualRow, 0, ActualRow, MaxCol).Validation.Delete()
        ' Colours start at column 1, so the marker cell keeps its own fill. The MaxCol guard skips
        ' the colouring when no column exists past 0.
        If MaxCol > 0 Then wsheet.Cells(ActualRow, 1, ActualRow, MaxCol).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(BackColor)
        If MaxCol > 0 Then wsheet.Cells(ActualRow, 1, ActualRow, MaxCol).Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(ForeColor)
        wsheet.Cells(ActualRow, 0, ActualRow, MaxCol).Font.Bold = True
        Select Case ViewType
            Case Estimate.ViewType.Nomenclatures
                wsheet.Cells(ActualRow, 0, ActualRow, MaxCol).Font.Size = Me.frmEstimate.NomenclaturesFontSize
            Case Estimate.ViewType.Gantt
                wsheet.Cells(ActualRow, 0, ActualRow, MaxCol).Font.Size = Me.frmEstimate.GanttFontSize
            Case Estimate.ViewType.TaskReferences
                wsheet.Cells(ActualRow, 0, ActualRow, MaxCol).Font.Size = Me.frmEstimate.WBSMinutesFontSize
            Case Else
        End Select
        ' Header rows stand for no database lines (column 1000 = 0) and are marked 6 in column
        ' 1003.
        Cells.SetNumber(ActualRow, 1000, 0)
        Cells.SetNumber(ActualRow, 1003, 6)
    End Sub

End Class
End Namespace
