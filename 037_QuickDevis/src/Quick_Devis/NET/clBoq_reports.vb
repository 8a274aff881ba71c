' Builds the task tree from the stored task rows and writes single tasks into two worksheets: a
' condensed sheet with one row per task and an expanded sheet where each task takes a block of
' rows. The sheets are tied by formulas. Condensed column 226 reads expanded column G, which holds
' =Row(), so it yields the 1-based expanded row. Expanded cells read condensed cells through
' Condensed_BOQ references. GetDescriptionForTree follows that link to build node text, and the
' row writer keeps it up while moving a caller-held cursor down the expanded sheet, adding spare
' rows as the cursor nears its limit. Recalc chooses how much of the estimate to recompute before
' AdaptValues runs.
Imports QDAPI.Common
Imports QDAPI.clCalculationFlags
Imports QDAPI
Imports MelneRia
Imports QDAPI.QCalculation
Imports QDAPI.Devis
Imports System.Data.SQLite
Imports QDAPI.CSFlags
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing
Imports GemBox.Spreadsheet
Imports System.Runtime.InteropServices
Imports SyveVik
Imports LorsaTroGroupManager

Namespace Quick_Devis.NET
Partial Public Class clBoq
    Implements ISpecialCommands

#Region "Tree"

    ''' <summary>
    ''' Label arrives ByVal, so the tooltip always uses the bare label even when the caller passes
    ''' the same variable as Nodetext. ToolTipText is only assigned when the source cell exists;
    ''' otherwise it keeps whatever the caller put in it.
    ''' </summary>
    Friend Sub GetDescriptionForTree(ByVal IsCondensedRow As Boolean, ByVal RowInCondensedOrExpanded As Integer, ByVal column As Integer, ByVal Label As String, ByRef Nodetext As String, ByRef ToolTipText As String)
        Nodetext = Label
        ' Column 1 of the condensed sheet is read directly. Any other column is read from the
        ' expanded sheet.
        If column = 1 Then
            If CondensedValues(RowInCondensedOrExpanded, 1) IsNot Nothing Then
                If frmEstimate.ShowDescriptionTree Then
                    Nodetext &= "-[" & CondensedValues(RowInCondensedOrExpanded, 1).Text & "]"
                End If
                ToolTipText = Label & " - " & CondensedValues(RowInCondensedOrExpanded, 1).Text
            End If
        Else
            Dim SourceRow As Integer = RowInCondensedOrExpanded
            If IsCondensedRow Then
                ' Condensed column 226 holds the 1-based expanded row, so subtracting 1 gives the
                ' 0-based index. For example, 42 becomes row index 41.
                SourceRow = CInt(CondensedValues(RowInCondensedOrExpanded, 226).Number - 1)
            End If
            If DetailedValues(SourceRow, column) IsNot Nothing Then
                If frmEstimate.ShowDescriptionTree Then
                    Nodetext &= "-[" & DetailedValues(SourceRow, column).Text & "]"
                End If
                ToolTipText = Label & " - " & DetailedValues(SourceRow, column).Text
            End If
        End If
        ' Long texts are cut to 104 characters plus "...]", so a 150-character text becomes 108
        ' characters.
        Nodetext = If(Nodetext.Length > 104, Nodetext.Substring(0, 104) & "...]", Nodetext)
    End Sub

    ''' <summary>
    ''' Each node is hung under the most recent node one level up, tracked in ritems by level. A
    ''' failure on one row is reported through MyError and the loop goes on. A failure outside the
    ''' loop, including an empty result where Rows(0) throws, ends loading and is shown in a message
    ''' box after EndUpdate.
    ''' </summary>
    Friend Sub FillInBooksDummy(ByVal ShowDescription As Boolean)

        FillColumnTables()
        GetFontsImage()

        Const maxLevel As Integer = 8

        ' There are slots for levels 0 to 8. A deeper level, or a level whose parent slot was
        ' never filled, throws inside the per-row Try.
        Dim ritems(maxLevel) As System.Windows.Forms.TreeNode

        Dim Level As Integer = 0

        Dim ErrorOnLoadingTree As Boolean = False
        Dim MsgErrorOnLoadinfTree As String = ""
        Try


            Dim dtBoQ As DataTable = Me.OpenRecordset("WHERE BOQPosOnScreen >= 0")

            Dim myRow As DataRow = dtBoQ.Rows(0)
            Dim IndexRowForCreatingTreeNode As Integer = 0

            Dim HexIndex As String = ""

            Dim PosOnScreen As Integer = 0
            Dim IndexRowOnscreen As Integer = 0

            Dim Label As String = ""
            Dim ToolTipText As String = ""

            Dim ColDescOfTree As Integer = Me.GetColWithDescriptionForTree(False)


            frmEstimate.TreeView1.Nodes.Clear()

            ' The first row is treated as the root and is added at the top level without calling
            ' GetLevel.
            HexIndex = Trim$(CType(myRow("BOQHexIndex"), String))

            Label = NotNull(myRow("BOQLabel"))
            PosOnScreen = myRow("BOQPosOnScreen")

            Me.GetDescriptionForTree(True, PosOnScreen + 1, ColDescOfTree, Label, Label, ToolTipText)

            ' Keys are "K" plus a five-digit counter (the seventh node created gets "K00006").
            ' Tags are the hex index followed by the same counter.
            ritems(0) = frmEstimate.TreeView1.Nodes.Add("K" & Format(IndexRowForCreatingTreeNode, "00000"), Label)
            ritems(0).Tag = HexIndex & Format(IndexRowForCreatingTreeNode, "00000")
            ritems(0).ImageIndex = 2
            ritems(0).SelectedImageIndex = 3
            IndexRowForCreatingTreeNode += 1

            ' PosOnScreen must run 1, 2, 3... in query order. A gap only flags the anomaly message
            ' and loading continues.
            IndexRowOnscreen += 1
            If PosOnScreen <> IndexRowOnscreen Then
                ErrorOnLoadingTree = True
                MsgErrorOnLoadinfTree = My.Resources.Resources.BoQ_Msg_PosOnScreen
            End If

            ritems(0).ToolTipText = ToolTipText


            Dim LastType As Integer = 0
            For i As Integer = 1 To dtBoQ.Rows.Count - 1
                myRow = dtBoQ.Rows(i)
                Try
                    Level = GetLevel(myRow(0))

                    HexIndex = Trim$(CType(myRow("BOQHexIndex"), String))

                    Label = NotNull(myRow("BOQLabel"))
                    PosOnScreen = myRow("BOQPosOnScreen")

                    ToolTipText = ""
                    ' ToolTipText is cleared first because GetDescriptionForTree leaves it
                    ' untouched when no description cell exists.
                    Me.GetDescriptionForTree(True, PosOnScreen + 1, ColDescOfTree, Label, Label, ToolTipText)

                    ritems(Level) = ritems(Level - 1).Nodes.Add("K" & Format(IndexRowForCreatingTreeNode, "00000"), Label)
                    ' Once a node gains a child, it switches from the leaf icons (2/3) to the
                    ' parent icons (0/1).
                    ritems(Level - 1).ImageIndex = 0
                    ritems(Level - 1).SelectedImageIndex = 1
                    ritems(Level).ImageIndex = 2
                    ritems(Level).SelectedImageIndex = 3
                    ritems(Level).Tag = HexIndex & Format(IndexRowForCreatingTreeNode, "00000")

                    IndexRowForCreatingTreeNode += 1

                    IndexRowOnscreen += 1
                    If PosOnScreen <> IndexRowOnscreen Then
                        ErrorOnLoadingTree = True
                        MsgErrorOnLoadinfTree = My.Resources.Resources.BoQ_Msg_PosOnScreen
                    End If

                    ritems(Level).ToolTipText = ToolTipText


                    ' The icon is chosen from three condensed flags. Column 223 is the by-total
                    ' flag and column 229 is the forced mode, both written by WriteRowToWorkbook.
                    ' Each combination has its own icon pair, and every combination that includes
                    ' column 224 also turns the node green.
                    If CondensedValues IsNot Nothing AndAlso CondensedValues(PosOnScreen + 1, 224) IsNot Nothing Then
                        If CondensedValues IsNot Nothing AndAlso CondensedValues(PosOnScreen + 1, 224).Number > 0 AndAlso CondensedValues IsNot Nothing AndAlso CondensedValues(PosOnScreen + 1, 223).Number > 0 AndAlso CondensedValues IsNot Nothing AndAlso CondensedValues(PosOnScreen + 1, 229).Number > 0 Then
                            ritems(Level).ImageIndex = 22
                            ritems(Level).SelectedImageIndex = 23
                            ritems(Level).ForeColor = System.Drawing.Color.Green
                            ' LastType is only ever set to 1. So after the first row with column
                            ' 224 positive, each later such row also sets its parent's icons to
                            ' 6/7.
                            If LastType = 1 Then
                                ritems(Level).Parent.ImageIndex = 6
                                ritems(Level).Parent.SelectedImageIndex = 7
                            End If
                            LastType = 1
                        ElseIf CondensedValues IsNot Nothing AndAlso CondensedValues(PosOnScreen + 1, 224).Number > 0 AndAlso CondensedValues IsNot Nothing AndAlso CondensedValues(PosOnScreen + 1, 229).Number > 0 Then
                            ritems(Level).ImageIndex = 20
                            ritems(Level).SelectedImageIndex = 21
                            ritems(Level).ForeColor = System.Drawing.Color.Green
                            If LastType = 1 Then
                                ritems(Level).Parent.ImageIndex = 6
                                ritems(Level).Parent.SelectedImageIndex = 7
                            End If
                            LastType = 1
                        ElseIf CondensedValues IsNot Nothing AndAlso CondensedValues(PosOnScreen + 1, 224).Number > 0 AndAlso CondensedValues IsNot Nothing AndAlso CondensedValues(PosOnScreen + 1, 223).Number > 0 Then
                            ritems(Level).ImageIndex = 18
                            ritems(Level).SelectedImageIndex = 19
                            ritems(Level).ForeColor = System.Drawing.Color.Green
                            If LastType = 1 Then
                                ritems(Level).Parent.ImageIndex = 6
                                ritems(Level).Parent.SelectedImageIndex = 7
                            End If
                            LastType = 1
                        ElseIf CondensedValues IsNot Nothing AndAlso CondensedValues(PosOnScreen + 1, 223).Number > 0 AndAlso CondensedValues IsNot Nothing AndAlso CondensedValues(PosOnScreen + 1, 229).Number > 0 Then
                            ritems(Level).ImageIndex = 16
                            ritems(Level).SelectedImageIndex = 17
                        ElseIf CondensedValues IsNot Nothing AndAlso CondensedValues(PosOnScreen + 1, 229).Number > 0 Then
                            ritems(Level).ImageIndex = 14
                            ritems(Level).SelectedImageIndex = 15
                        ElseIf CondensedValues IsNot Nothing AndAlso CondensedValues(PosOnScreen + 1, 223).Number > 0 Then
                            ritems(Level).ImageIndex = 12
                            ritems(Level).SelectedImageIndex = 13
                        ElseIf CondensedValues IsNot Nothing AndAlso CondensedValues(PosOnScreen + 1, 224).Number > 0 Then
                            ritems(Level).ImageIndex = 8
                            ritems(Level).SelectedImageIndex = 9
                            ritems(Level).ForeColor = System.Drawing.Color.Green
                            If LastType = 1 Then
                                ritems(Level).Parent.ImageIndex = 6
                                ritems(Level).Parent.SelectedImageIndex = 7
                            End If
                            LastType = 1
                        End If
                    End If
                Catch ex As Exception
                    MyError(ex, True)
                End Try
            Next

            ' The busy flag surrounds ExpandAll. If ExpandAll throws, control jumps to the outer
            ' Catch and the flag stays set.
            frmEstimate.TreeviewActionsBusy = True
            frmEstimate.TreeView1.Nodes.Item(0).ExpandAll()
            frmEstimate.TreeviewActionsBusy = False

            Me.ExpandBranch(2)

        Catch ex As Exception
            ErrorOnLoadingTree = True
            MsgErrorOnLoadinfTree = ex.Message & vbCrLf & ex.StackTrace
        End Try

        frmEstimate.TreeView1.HideSelection = False

        frmEstimate.TreeView1.EndUpdate()
        If ErrorOnLoadingTree Then
            MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.BoQ_Msg_Anomaly, vbCrLf & vbCrLf, vbCrLf & vbCrLf & MsgErrorOnLoadinfTree), vbCritical, My.Resources.Resources.General_Error, CType(0, MsgBoxResult))
        End If
        ' Row heights are refitted whether or not loading failed.
        Me.AutofitRowHeightInCondensed(Nothing)

    End Sub

#End Region

#Region "Write tasks"

    ''' <summary>
    ''' The range is given as 1-based row numbers, so the new rows start at the 0-based insertion
    ''' point. For example, point 500 with 100 rows inserts "501:600" and returns 600 as the new
    ''' limit.
    ''' </summary>
    Private Function InsertMoreRowsInExpanded(ByVal CurrentInsertionPoint As Integer, Optional ByVal NbRowsToAdd As Integer = 100) As Integer

        Me.ExpandedWorksheet.Range(Format(CurrentInsertionPoint + 1, "0") & ":" & Format(CurrentInsertionPoint + NbRowsToAdd, "0")).EntireRow.Insert()

        Return CurrentInsertionPoint + NbRowsToAdd
    End Function


    ''' <summary>
    ''' Finds the condensed row whose task equals TaskIndex and rewrites it together with its
    ''' expanded block. Free-column values are written even when no condensed row matches, unless
    ''' OnlyFormatting is set.
    ''' </summary>
    Friend Sub WriteRowToWorkbook(TaskIndex As String, Optional OnlyFormatting As Boolean = False, Optional ClearProgress As Boolean = False, Optional AdaptTree As Boolean = False)

        Dim dtBoQ As New DataTable
        ' Single quotes are doubled so the index can sit inside the SQL string literal.
        dtBoQ = Me.OpenRecordset("WHERE BOQHexIndex = '" & Replace(TaskIndex, "'", "''") & "'")
        If dtBoQ.Rows.Count = 0 Then
            Exit Sub
        End If
        Dim DtRow As DataRow = dtBoQ.Rows.Item(0)

        ' Calculation is set to manual for the many cell writes. The Finally block restores it
        ' only if this method changed it.
        Dim enableBeforeCalc As SpreadsheetGear.Calculation = Me.wbView.ActiveWorkbookSet.Calculation
        If enableBeforeCalc <> SpreadsheetGear.Calculation.Manual Then
            Me.wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual
        End If


        Try

            'to find the row
            Dim ri As RowInfo = Me.GetRowsInfo
            For i As Integer = ri.FirstRowInCondensed To ri.LastRowInCondensed
                If Me.GetTaskOfRow(i) = TaskIndex Then
                    'here we know that the row to be updated is "i"
                    Dim ExpandedRow As Integer = Me.CondensedWorksheet.Cells.Item(i, 226).Value - 1
                    Dim Sumrow As Object = CondensedWorksheet.Cells.Item(i, 228).Value
                    ' A non-numeric column 228 gives -1, meaning no separate total row. A numeric
                    ' value is turned into a 0-based index.
                    Dim SumRowIndex As Integer = If(IsNumeric(Sumrow), Sumrow - 1, -1)
                    Me.frmEstimate.UnprotectBOQ()
                    ' The parentheses pass a copy of ExpandedRow, so the ByRef cursor moved by the
                    ' row writer does not change ExpandedRow used below. LastPointOfInsertion
                    ' keeps its default of 65536.
                    Me.WriteRowToWorkbook(i, DtRow, PositionInExpanded:=(ExpandedRow), TotalRowInDetailed:=SumRowIndex, OnlyFormattingInDesc:=OnlyFormatting)
                    If Not OnlyFormatting AndAlso CType(DtRow("BoQIsAMinute"), Boolean) Then
                        Me.FormatAsMinute(i, ExpandedRow)
                    End If
                    If ClearProgress AndAlso Me.estimate.IsProgressStatement Then
                        ' Only columns whose header in row 0 starts with "Expanded" are cleared.
                        ' The total row is cleared too when it differs from the task row.
                        For j As Integer = 26 To MaxCol
                            If Me.ExpandedWorksheet.Cells.Item(0, j).Text.StartsWith("Expanded") Then
                                Me.ExpandedWorksheet.Cells.Item(ExpandedRow, j).ClearContents()
                                If SumRowIndex <> -1 AndAlso SumRowIndex <> ExpandedRow Then
                                    Me.ExpandedWorksheet.Cells.Item(SumRowIndex, j).ClearContents()
                                End If
                            End If
                        Next
                    End If
                    If AdaptTree Then
                        Dim ColDescOfTree As Integer = Me.GetColWithDescriptionForTree(True)
                        Dim myNodetext As String = ""
                        Dim Label As String = CType(DtRow.Item("BoQLabel"), String)
                        Dim myToolTipText As String = ""
                        ' IsCondensedRow is False here, so ExpandedRow is used directly as the
                        ' expanded row.
                        GetDescriptionForTree(False, ExpandedRow, ColDescOfTree, Label, myNodetext, myToolTipText)
                        Me.frmEstimate.WriteTextToTree(TaskIndex, myNodetext, myToolTipText)
                    End If
                    Me.frmEstimate.ProtectBOQ()
                    Exit For
                End If
            Next
            If Not OnlyFormatting Then
                WriteFreeColumnValues(TaskIndex)
            End If

        Finally
            If enableBeforeCalc <> SpreadsheetGear.Calculation.Manual Then
                Me.wbView.ActiveWorkbookSet.Calculation = enableBeforeCalc
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The three cases are exclusive, checked in order: costs pending, then selling prices pending,
    ''' then neither. When costs are pending, nothing is computed and values are adapted only if
    ''' ForceAdaptationOfValues is set.
    ''' </summary>
    Friend Sub Recalc(tasks As List(Of String), ForceAdaptationOfValues As Boolean)
        If estimate.GetMustRecalcCosts Then
            If ForceAdaptationOfValues Then
                AdaptValues("")
            End If
            Exit Sub
        End If
        If estimate.GetMustRecalcSellingPrices Then
            ' With no tasks given, the whole document is computed once. Otherwise each task is
            ' computed and adapted in turn.
            If tasks Is Nothing OrElse tasks.Count = 0 Then
                estimate.ComputeBoQOnly(False, False, "", False)
                AdaptValues("")
            Else
                For Each taskId As String In tasks
                    estimate.ComputeBoQOnly(False, False, taskId, False)
                    AdaptValues(taskId)
                Next
            End If

            Exit Sub
        End If
        estimate.ComputeBoQOnly(True, True, "", estimate.CalculationFlags.GetFlag(clCalculationFlags.FL.RunMode))
        AdaptValues("")
    End Sub

    Private Sub SetFormulasForTotalSellingPrices(row As Integer, Rounding As Integer)
        ' Row is 0-based, so +1 gives the A1 row number. The locale's list separator is used so
        ' the formula parses under the current settings.
        Dim Factor As String = "IF(IsNumber(D" & Format(row + 1, "0") & ")" & QDAPI.Common.ListSeparator & "D" & Format(row + 1, "0") & QDAPI.Common.ListSeparator & "0)"

        With CondensedValues
            .SetFormula(row, 8, "=Round(H" & Format(row + 1, "0") & "*" & Factor & QDAPI.Common.ListSeparator & Rounding & ")")
            .SetFormula(row, 16, "=Round(P" & Format(row + 1, "0") & "*" & Factor & QDAPI.Common.ListSeparator & Rounding & ")")
            .SetFormula(row, 19, "=Round(S" & Format(row + 1, "0") & "*" & Factor & QDAPI.Common.ListSeparator & Rounding & ")")
            .SetFormula(row, 25, "=Round(Y" & Format(row + 1, "0") & "*" & Factor & QDAPI.Common.ListSeparator & Rounding & ")")
            .SetFormula(row, 27, "=Round(AA" & Format(row + 1, "0") & "*" & Factor & QDAPI.Common.ListSeparator & Rounding & ")")
        End With
    End Sub

    ''' <summary>
    ''' PositionInExpanded and LastPointOfInsertion are cursors owned by the caller. On return, the
    ''' first points at the next free expanded row and the second at the current limit for spare
    ''' rows. With OnlyFormattingInDesc set, the condensed cells and expanded links are left as they
    ''' are and only the memo content is rewritten.
    ''' </summary>
    Private Sub WriteRowToWorkbook(ByVal Row As Integer, drow As DataRow, Optional ByVal Level As Integer = -1, Optional ByRef PositionInExpanded As Integer = 0, Optional ByRef LastPointOfInsertion As Integer = 65536, Optional TotalRowInDetailed As Integer = -1, Optional OnlyFormattingInDesc As Boolean = False)

        Dim IsByTotal As Boolean = False
        Dim ForcedMode As Integer = 0

        Dim NbRowsToAdd As Integer = 0


        Dim myRoundings As QDAPI.Estimate.RoundingsStruc = estimate.GetRoundingLevels

        Dim Minutes As Boolean = CType(drow("BOQIsAMinute"), Boolean)

        If Not OnlyFormattingInDesc Then

            With CondensedValues
                frmEstimate.EstimateCalc.AdaptRowInWorkbook(Row, drow, True)

                .SetText(Row, 220, NotNull(drow.Item("BOQHexIndex")))
                .SetNumber(Row, 221, Bool2SQLValue(CType(drow("BOQIsAMinute"), Boolean)))
                ' For minute rows past index 2, the total-row reference in column 228 is reset to
                ' 0.
                If Minutes AndAlso Row > 2 Then
                    .SetNumber(Row, 228, 0)
                End If

                ' Column 225 holds the row's own 1-based number as a live formula, so it stays
                ' correct after rows are inserted.
                .SetFormula(Row, 225, "=Row()")

                ' Column 226 links to expanded column G, which is set to =Row() further down. That
                ' makes 226 report the 1-based expanded row that other methods subtract 1 from.
                If PositionInExpanded > 0 Then
                    .SetFormula(Row, 1, "=Expanded_BOQ!" & GetColumnAsLetters(ColumnDesc) & Format(PositionInExpanded + 1, "0"))
                    .SetFormula(Row, 226, "=Expanded_BOQ!G" & Format(PositionInExpanded + 1, "0"))
                    .SetNumber(Row, 227, 1)
                End If
                .SetText(Row, 0, NotNull(drow.Item("BOQLabel")))
                .SetText(Row, 2, NotNull(drow.Item("BOQUnit")))

                IsByTotal = CType(drow.Item("BOQByTotal"), Boolean)
                ForcedMode = drow.Item("BOQForcedMode")

                Dim CellCorrectionZeroInSellingPrice As String = "IF(IsNumber(D" & Format(Row + 1, "0") & ")" & QDAPI.Common.ListSeparator & "D" & Format(Row + 1, "0") & QDAPI.Common.ListSeparator & "0)"

                ' Row mode derives F from E times D. By-total mode derives E back from F divided
                ' by the same D factor.
                If Not IsByTotal Then
                    .SetFormula(Row, 5, "=E" & Format(Row + 1, "0") & "*" & CellCorrectionZeroInSellingPrice)
                Else
                    .SetFormula(Row, 4, "=F" & Format(Row + 1, "0") & "/" & CellCorrectionZeroInSellingPrice)
                End If

                Me.SetFormulasForTotalSellingPrices(Row, myRoundings.RoundingDecimalsInBoQ)

                ' Minute rows split E, H and F into a part capped by column HQ (index 224) and the
                ' remainder. For example, E=10 with HQ=0.3 gives W=3 and U=7. With HQ=1.5 the cap
                ' of 1 gives W=10 and U=0.
                If Minutes Then
                    .SetFormula(Row, 22, "=E" & Format(Row + 1, "0") & "*MIN(HQ" & Format(Row + 1, "0") & QDAPI.Common.ListSeparator & "1)")
                    .SetFormula(Row, 20, "=E" & Format(Row + 1, "0") & "-W" & Format(Row + 1, "0"))
                    .SetFormula(Row, 26, "=H" & Format(Row + 1, "0") & "*MIN(HQ" & Format(Row + 1, "0") & QDAPI.Common.ListSeparator & "1)")
                    .SetFormula(Row, 24, "=H" & Format(Row + 1, "0") & "-AA" & Format(Row + 1, "0"))
                    .SetFormula(Row, 23, "=F" & Format(Row + 1, "0") & "*MIN(HQ" & Format(Row + 1, "0") & QDAPI.Common.ListSeparator & "1)")
                    .SetFormula(Row, 21, "=F" & Format(Row + 1, "0") & "-X" & Format(Row + 1, "0"))
                Else
                    .SetFormula(Row, 23, "=W" & Format(Row + 1, "0") & "*" & CellCorrectionZeroInSellingPrice)
                    .SetFormula(Row, 21, "=U" & Format(Row + 1, "0") & "*" & CellCorrectionZeroInSellingPrice)
                End If
                If Level >= 0 Then
                    .SetNumber(Row, 222, Level)
                    ' The outline level is one more than the stored level, so level 0 tasks sit at
                    ' outline 1.
                    CondensedWorksheet.Cells.Item(Row, 0).EntireRow.OutlineLevel = Level + 1
                    wbView.EnsureThumbNailLevel(Level + 1)
                    ' " ".PadRight(n) never gets shorter than one character, so level 0 gets one
                    ' leading space and level 2 gets four.
                    .SetText(Row, 0, " ".PadRight(Level * 2) & CondensedValues(Row, 0).Text)
                Else
                    Dim lev As Integer = SignificantLevel(Trim$(CType(drow.Item("BOQHexIndex"), String)))
                    .SetNumber(Row, 222, lev - 1)
                    CondensedWorksheet.Cells.Item(Row, 0).EntireRow.OutlineLevel = lev
                    wbView.EnsureThumbNailLevel(lev)
                    .SetText(Row, 0, " ".PadRight((lev - 1) * 2) & CondensedValues(Row, 0).Text)
                End If

                .SetNumber(Row, 223, Bool2SQLValue(IsByTotal))
                .SetNumber(Row, 229, ForcedMode)
                ' Column 230 is 0 when the task is linked to itself and 1 otherwise.
                If drow.Item("BOQHexIndex") = drow.Item("BOQLinkedToParent") Then
                    .SetNumber(Row, 230, 0)
                Else
                    .SetNumber(Row, 230, 1)
                End If

                .SetNumber(Row, 231, CType(drow("BOQIsShared"), Double))
                .SetNumber(Row, 232, CType(drow("SumForced"), Double))
            End With


        End If

        If PositionInExpanded > 0 Then

            If Not OnlyFormattingInDesc Then


                For i As Integer = 0 To MaxCol

                    ' Each expanded column is filled according to where its value comes from.
                    Select Case GetContextOfCol(i, False)
                        Case Context.ColumnInCondensed
                            If CondensedRefs.ContainsKey(i) Then

                                Select Case CondensedRefs(i)
                                    ' Condensed ref 1 is left untouched.
                                    Case 1
                                    Case 0
                                        ' The label is trimmed because the condensed label carries
                                        ' the indentation spaces added above.
                                        DetailedValues.SetFormula(PositionInExpanded, i, "=Trim(Condensed_BOQ!$" & GetColumnAsLetters(CondensedRefs(i)) & "$" & Format(Row + 1, "0") & ")")
                                    Case Else
                                        ' Other condensed columns are linked only for refs 220 and
                                        ' above, or for every column on minute rows.
                                        If CondensedRefs(i) >= 220 Or Minutes Then
                                            DetailedValues.SetFormula(PositionInExpanded, i, "=Condensed_BOQ!$" & GetColumnAsLetters(CondensedRefs(i)) & "$" & Format(Row + 1, "0"))
                                        End If
                                End Select
                            End If
                        Case Context.ColumnInUser
                            ' When a user column is marked "x" in row 2 and has a formula in row
                            ' 4, the row 4 cell is copied onto minute rows.
                            If ExpandedWorksheet.Cells.Item(2, i).Text = "x" Then
                                If ExpandedWorksheet.Cells.Item(4, i).Formula.StartsWith("=") Then
                                    If Minutes Then
                                        ExpandedWorksheet.Cells.Item(4, i).Copy(ExpandedWorksheet.Cells.Item(PositionInExpanded, i), CType(5, SpreadsheetGear.PasteType), SpreadsheetGear.PasteOperation.None, False, False)
                                    End If
                                End If
                            End If

                            ' Row 7 of a user column can ask for the task owner or the merge id
                            ' instead.
                            Select Case ExpandedWorksheet.Cells.Item(7, i).Text
                                Case "_Owner"
                                    DetailedValues.SetText(PositionInExpanded, i, NotNull(drow.Item("BOQTheTaskOwner")))
                                Case "_MergeId"
                                    DetailedValues.SetText(PositionInExpanded, i, NotNull(drow.Item("BOQGuid")))
                            End Select
                    End Select
                Next
            End If

            Dim res3 As Object = drow("BOQDataMemo")
            If Not IsDBNull(res3) Then
                Dim dmem As Byte() = CType(res3, Byte())
                ' The memo writer returns how many expanded rows the task now uses. With no memo,
                ' the task uses one row.
                NbRowsToAdd = Me.Write2BoqFromBoqMemo(PositionInExpanded, dmem, Row, Minutes, TotalRowInDetailed, OnlyFormattingInDesc)
            Else
                NbRowsToAdd = 1
            End If

            If Not OnlyFormattingInDesc Then
                ' The loop is inclusive, so NbRowsToAdd + 1 rows get =Row(), which also covers the
                ' row the cursor moves to next.
                For i As Integer = PositionInExpanded To PositionInExpanded + NbRowsToAdd
                    DetailedValues.SetFormula(i, 6, "=Row()")
                Next
                CondensedValues.SetNumber(Row, 227, NbRowsToAdd)
            End If
            ' The cursor advances by NbRowsToAdd + 1. For example, position 10 with 3 rows moves
            ' to 14.
            PositionInExpanded = PositionInExpanded + 2 + (NbRowsToAdd - 1)

        End If

        ' Spare rows are added once the cursor comes within 5 rows of the limit. For example, with
        ' a limit of 500 and position 497, 100 rows are inserted at 500 and the limit becomes 600.
        If PositionInExpanded > LastPointOfInsertion - 5 Then
            LastPointOfInsertion = Me.InsertMoreRowsInExpanded(LastPointOfInsertion, 100)
        End If

    End Sub

#End Region


End Class

End Namespace
