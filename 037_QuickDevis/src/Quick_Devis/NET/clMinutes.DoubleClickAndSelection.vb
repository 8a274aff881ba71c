Imports SpreadsheetGear
Imports MelneRia
Imports SpreadsheetGear.Advanced.Cells
Imports QDAPI.Common


Namespace Quick_Devis.NET
Partial Public Class clMinutes : Implements MelneRia.IEditColumns


#Region "Properties"






#End Region

    'Le Sub DoubleClick capture le double-click
    '- soit dans la grille directement (cas general)
    '- soit dans l'éditeur de cellule lui-même appelé d'un double-click (le but etant de pouvoir ouvrir un document ou un embedded meme dans ce cas la)
    Public Sub DoubleClick()

        Dim vColName As String
        Dim FieldDef As QDAPI.ColumnDefiner
        Dim vCellFontColor As SpreadsheetGear.Color
        Dim pos As Integer

        ' While an embedded workbook is open, double-clicks are ignored.
        If clEmbed IsNot Nothing Then Exit Sub

        Try
            ' Each Exit Sub below still passes through Finally, so the grid is protected again on
            ' every path.
            frmEstimate.UnprotectBOQ()

            ' One area spanning columns 0 to Maxcol means a whole row is selected. Only that case
            ' toggles collapse or expand, and it always leaves through Exit Sub.
            If wbView.RangeSelection.AreaCount = 1 And wbView.RangeSelection.ColumnCount = Maxcol + 1 Then

                Dim nr As Integer = wbView.RangeSelection.Row
                Dim taskid As String = GetParentTaskId(nr)
                ' A minus sign in column 0 marks an expanded task. While DelayTimer is enabled, a
                ' new toggle is refused, so a double-click cannot act twice before the pending one
                ' is handled.
                If wsheet.Cells(nr, 0).Text = My.Resources.General_SymbolMinus And Not DelayTimer.Enabled Then
                    If frmEstimate.ShowAlwaysExpanded Then
                        MsgBox(My.Resources.CollapsingNotAllowedWhenFindOpen, vbExclamation, My.Resources.General_Warning)
                        Exit Sub
                    End If
                    Dim fields As New Dictionary(Of String, Object)
                    fields.Add("SetVisibility", 1)
                    estimate.WriteRowInfo(fields, taskid, GetLineNr(nr))

                    ' Rows are removed from the grid only when the task is loaded at most once.
                    ' Otherwise only the visibility flag is written.
                    If GetNrOfLinkedTasksLoaded(taskid) <= 1 Then
                        Dim lastLine As Integer = GetLineNr(nr)
                        ' The block to remove reaches at least the clicked line and up to the last
                        ' line affected in its set.
                        lastLine = Math.Max(lastLine, GetLastAffectedLineInSet(CheckMode.NoAction, taskid, GetLineNr(nr), 1))
                        Dim nextNr As Integer
                        Dim minRow As Integer = 0
                        Dim maxRow As Integer = 0
                        GetMinMaxRow(nr, minRow, maxRow)
                        For nextNr = nr + 1 To maxRow
                            Dim theline As Integer = GetLineNr(nextNr)
                            If ((theline > lastLine) AndAlso theline <> 100000) OrElse theline < 0 Then
                                nextNr -= 1
                                Exit For
                            End If
                        Next

                        ' When the loop runs to the end without exiting, For leaves nextNr at
                        ' maxRow + 1, so it is clamped here.
                        If nextNr > maxRow Then nextNr = maxRow

                        If nextNr > nr Then
                            wsheet.Cells(nr + 1, 0, nextNr, 0).EntireRow.Delete()
                            ' LastRow shrinks by the number of deleted rows. For example, nr = 10
                            ' and nextNr = 14 deletes rows 11 to 14, so LastRow drops by 4.
                            LastRow -= (nextNr - nr)
                            ' DisplayReference uses 1-based row numbers, so the zero-based LastRow
                            ' needs + 1.
                            wbView.DisplayReference = "1:" & LastRow + 1

                            ' This loop walks a copy of the keys. Assigning through the SortedList
                            ' indexer during enumeration of its own Keys would throw
                            ' InvalidOperationException.
                            Dim ts As New SortedList(Of String, LoadedTaskInfo)(TasksLoaded)
                            Dim lastkey As String
                            For Each lastkey In ts.Keys
                                Dim li As LoadedTaskInfo = ts(lastkey)
                                ' Only tasks loaded below the collapsed row move up, by the same
                                ' count that was deleted.
                                If li.row > nr Then
                                    li.row -= (nextNr - nr)
                                    TasksLoaded(lastkey) = li
                                End If
                            Next

                        End If
                    End If


                    ' The row goes to the timer through Tag. Enabling the timer also arms the
                    ' guard tested above.
                    DelayTimer.Tag = nr
                    DelayTimer.Enabled = True
                ElseIf wsheet.Cells(nr, 0).Text = My.Resources.General_SymbolPlus And Not DelayTimer.Enabled Then
                    Dim fields As New Dictionary(Of String, Object)
                    fields.Add("SetVisibility", 0)
                    estimate.WriteRowInfo(fields, taskid, GetLineNr(nr))
                    DelayTimer.Tag = nr
                    DelayTimer.Enabled = True
                End If

                Exit Sub
            End If


            Dim rangeKind As TypeOfRange = RangeType()
            Select Case rangeKind
                Case TypeOfRange.CellInMinutes, TypeOfRange.CellInHeader


                    If rangeKind = TypeOfRange.CellInHeader Then
                        ' A header cell proceeds only if the field RowID has a position and the
                        ' row holds a numeric value there.
                        pos = VarColsMinutes("RowID").SystemPositionOfField
                        If pos <= 0 Then Exit Sub
                        If Not IsNumeric(wsheet.Cells(wbView.ActiveCell.Row, pos).Value) Then Exit Sub
                    End If

                    'Est-ce que la cellule correspond a une description de travail?
                    If VarInfoOnPosition.ContainsKey(wbView.ActiveCell.Column) Then
                        vColName = VarInfoOnPosition(wbView.ActiveCell.Column).ColumnID
                        FieldDef = VarColsMinutes(vColName)
                        vCellFontColor = wbView.ActiveCell.Font.Color
                        ' The font colour picks the action. Black opens a document or workbook,
                        ' dark red does nothing, and dark blue opens the line record or the RET
                        ' workbook.
                        If vCellFontColor.ToArgb = SpreadsheetGear.Colors.Black.ToArgb Then
                            If FieldDef.FieldFormat = 6 AndAlso frmEstimate.WhereAmI(True, False) = "M" Then
                                Select Case vColName
                                    Case "EmbeddedExcel"
                                        ' An empty cell creates the workbook, and a filled one
                                        ' edits it. This works from both header and minutes rows.
                                        If wbView.ActiveCell.Text = "" Then CreateInRowWorkbook() Else EditInRowWorkbook("", -1)
                                    Case "EmbeddedWord"
                                        ' Because a one-line If binds its Else to the nearest If,
                                        ' a header cell does nothing here. Only a minutes row
                                        ' creates the Word document when the cell is empty or
                                        ' edits it otherwise.
                                        If rangeKind = TypeOfRange.CellInMinutes Then If wbView.ActiveCell.Text = "" Then CreateInRowDocument("EmbeddedWord") Else EditInrowDocument("EmbeddedWord")
                                    Case Else
                                        Select Case FieldDef.UseWhat
                                            Case UseWhatEnum.RetailMemoForGeneralComments
                                                If rangeKind = TypeOfRange.CellInMinutes Then
                                                    If wbView.ActiveCell.Text = "" Then CreateInRowDocument(vColName) Else EditInrowDocument(vColName)
                                                End If
                                            Case Else 'c'est un editor CSI-XML  
                                                OpenDocument()
                                        End Select
                                End Select
                            End If

                            'Si on click une line qui contient une variable ui pointe vers un prix
                        ElseIf wbView.ActiveCell.Font.Color.ToArgb = SpreadsheetGear.Colors.DarkRed.ToArgb Then

                        ElseIf wbView.ActiveCell.Font.Color.ToArgb = SpreadsheetGear.Colors.DarkBlue.ToArgb Then
                            ' When column 0 of the row is not black, the line's database record is
                            ' shown. Otherwise the cell is treated as a RET link.
                            If wbView.ActiveWorksheet.Cells(wbView.ActiveCell.Row, 0).Font.Color.ToArgb <> SpreadsheetGear.Colors.Black.ToArgb Then
                                If FieldDef.IsWBSOrHostingOriented Then Exit Sub
                                If vColName = "LineNumber" OrElse vColName = "IsGroupHeader" Then Exit Sub
                                ' The current environment must be refreshed before its RowID is
                                ' read.
                                SetCurrentEnvironment(True)
                                Dim RowId As Long = frmEstimate.CurrentEnvironment.RowID
                                Dim task As String = ""
                                Dim linenr As Integer = 0
                                estimate.GetTaskAndLineNr(RowId, task, linenr)
                                frmEstimate.ShowLineInDbase(linenr)
                            Else
                                ' ici on est dans le cas ou on tente d'ouvrir une RET à partir de Minutes
                                ' On est dans un cas particulier ou la ligne affichée dans Minutes est unique dans la db Minutes mais non unique dans la base possible des RET
                                ' Ce cas se produit quand on doit mettre à jour selon une Arborescence existante un BPU qui contient deja une estimation chiffrées
                                ' Dans ce cas la unique combinaison Ligne/Compte est appliquée pour toutes les lignes correspondantes du BPU qui sera chiffré par après
                                ' et le concerné bénéficiera de lignes nouvelles et distinctes sauf que des lignes de la RET seront communes
                                ' Dans ce cas l'utilisateur peut vouloir modifier le contenu de la RET qui de ce fait est limité au DQE même si par ailleurs d'autres doivent recevoir les memes changements
                                Dim retObtained As Boolean = False
                                Dim headerRow As Integer = GetRowWithHeader(wbView.ActiveCell.Row)
                                Dim rowID As Long = GetRowID(wbView.ActiveCell.Row)
                                Using cmd As New SQLite.SQLiteCommand("Select WorkbookId From Minutes Where RowID = " & CStr(rowID), estimate.EstimateConnection)
                                Dim res As Object = cmd.ExecuteScalar
                                If res IsNot Nothing AndAlso Not IsDBNull(res) Then
                                    Dim wbKey As String = res.ToString
                                    If wbKey <> "" Then
                                        ' The command is reused. The count only covers Type 2
                                        ' usages of this column in the same workbook within the
                                        ' current progress statement.
                                        cmd.CommandText = "Select count(*) from Varsusage v Inner Join Minutes m ON v.IdInMinutes = m.RowID Where ProgressStatementItBelongs = " & CStr(estimate.ProgressStatement) & _
                                                    " AND v.Type = 2 AND v.ColumnID = @ColumnID AND v.wBookID = @wBookID"
                                        cmd.Parameters.AddWithValue("@ColumnID", FieldDef.ColumnId)
                                        cmd.Parameters.AddWithValue("@wBookID", wbKey)
                                        res = cmd.ExecuteScalar

                                        If res IsNot Nothing AndAlso Not IsDBNull(res) Then
                                            If CInt(res) > 0 Then
                                                ' A matching usage opens the workbook-specific RET
                                                ' at the header row. Without one, the plain RET_
                                                ' column workbook opens only when the ColExcel cell
                                                ' of the row holds "x".
                                                EditInRowWorkbook("RET_" & FieldDef.ColumnId & "." & wbKey, headerRow)
                                                retObtained = True
                                            End If
                                        End If
                                    End If
                                End If
                                End Using
                                If Not retObtained Then
                                    If wbView.ActiveWorksheet.Cells(wbView.ActiveCell.Row, ColExcel).Text = "x" Then EditInRowWorkbook("RET_" & FieldDef.ColumnId, -1)
                                End If
                            End If
                        End If
                    End If

                Case Else
            End Select

        Catch ex As Exception
            MyError(ex, True)
        Finally
            frmEstimate.ProtectBOQ()
        End Try

    End Sub

    'Cette fonction retourne l'Objet représentant les infos necessaire pour la mise à jour de la Gantt pour toutes les cellules 
    'd'une ligne de devis correspondant à une tache de la gantt
    Private Function HandleGanttCell() As QDAPI.GanttImage
        'Let's open the Assign form
        Dim frmGantt As New frmGanttAssign(frmEstimate)
        Dim Img As QDAPI.GanttImage = Nothing
        frmGantt.GanttImage = estimate.GetRowInfoGantt(GetParentTaskId(wbView.ActiveCell.Row), GetLineNr(wbView.ActiveCell.Row))
        If frmGantt.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Img = frmGantt.GanttImage
        End If
        frmGantt.Dispose()
        Return Img
    End Function


    Private Function RangeSelectionChanged1() As String

        Dim r As SpreadsheetGear.IRange
        Dim choosenRowInLegder As Integer
        Dim i As Integer

        r = wbView.RangeSelection

        Dim TaskId As String = ""

        ' BeginUpdate is balanced by EndUpdate in Finally, including on the early return.
        wbView.BeginUpdate()

        frmEstimate.UnprotectBOQ()
        Try
            wsheet.WindowInfo.DisplayHeadings = False
            ' Leaving column-width mode reprotects the grid at once. Finally protects it again
            ' anyway.
            If ColumnWidthMode Then
                ColumnWidthMode = False
                frmEstimate.ProtectBOQ()
            End If

            '> Point 2 cas ou l'on fait un seul-click sur une cellule donnée dans un contexte qui permet de montrer
            '           directement ce qu'on pourra appeler ensuite "l'actuel" de l'environment.
            '           en plus dans ce cas on verifie si c'est le cas d'une valeur liee aloccus


            If wbView.RangeSelection.AreaCount = 1 And wbView.RangeSelection.CellCount = 1 Then

            End If


            Dim RType As TypeOfRange = RangeType()
            Select Case RType

                Case TypeOfRange.CellInMinutes, TypeOfRange.CellInHeader, TypeOfRange.CellInTotal, TypeOfRange.CellInEndOfSheet

                    'Dans ces divers ces cas on est obligatoirement
                    '         dans un rangeselection unique formée de la cellule Actuelle
                    '        Sauf si ctrl enfoncé: ci dessous ==> cas ou l'utilisateur ecrit une formule qui contient un ctrl+
                    '        ici donc on ne pourra plus distinguer les actions entre ces multiples cas de figure
                    '         midif:  Hmmm pas totalement vrai: si cliquer sur une cellule de colonne cachee ca fait un range de plusieurs cellules
                    If r.CellCount <> 1 Then
                        ' RangeType is evaluated again on the current selection, not on r.
                        If controlPressedForControlClickInMinutes AndAlso RangeType() = TypeOfRange.CellInMinutes Then
                            If wsheet.WindowInfo.ActiveCell.Column > 3 AndAlso wsheet.WindowInfo.ActiveCell.Column >= FirstVisiblecolumn AndAlso wsheet.WindowInfo.ActiveCell.Column < FirstSysCol Then
                                If wbView.RangeSelection.ColumnCount > 1 OrElse multipleRangeHasSeveralColumns(wbView.RangeSelection.Address) Then 'il faut reforcer l'action, car le undo now sert aux access au champs et fait des bétises (lecture anormales)
                                    wbView.RangeSelection = wsheet.WindowInfo.ActiveCell
                                End If
                            Else
                                wbView.RangeSelection = wsheet.WindowInfo.ActiveCell
                            End If
                        Else
                            wbView.RangeSelection = wsheet.WindowInfo.ActiveCell
                        End If
                    End If

                    ' r still holds the selection as it was on entry. A hidden column left of
                    ' FirstVisiblecolumn moves the selection to the first visible column of that
                    ' row.
                    If r.Column < FirstVisiblecolumn Then
                        'Si une region non visible a été selectionné par control-click alors il faut empecher que l'utilisateur travaille sur
                        'une celulle de cette region vu que l'utilisateur ne peut voir ce qu'il manipule et la grille n'affichera pas
                        'le contenu de cette cellule
                        wbView.RangeSelection = wsheet.Cells(r.Row, CInt(FirstVisiblecolumn))
                    End If


                Case TypeOfRange.Columns

                    ' Every field in the selection is widened to all its positions, and every
                    ' collapsed group showing a selected column is added. For example, a field at
                    ' position 20 with 3 positions adds columns 20 to 22.
                    Dim theRange As SpreadsheetGear.IRange = r.EntireColumn
                    For Each R1 As SpreadsheetGear.IRange In r.Areas
                        For i = R1.Column To R1.Column + R1.ColumnCount - 1 'on triture les colonnes
                            If VarInfoOnPosition.ContainsKey(i) Then
                                Dim aColumn As QDAPI.ColumnDefiner = VarColsMinutes(VarInfoOnPosition(i).ColumnID)
                                theRange = theRange.Union(wsheet.Cells(0, aColumn.PositionOfField, 0, aColumn.PositionOfField + aColumn.NrOfPositions - 1).EntireColumn)
                            End If
                            'si le champs fait partie d'une region cachée on ajoute le champs fermé à la selection
                            For Each col As WbkViewUtility.CollapsedColInfo In CollapsedCols
                                If col.VisibleCols.Contains(i) Then
                                    theRange = theRange.Union(wsheet.Cells(0, col.FirstCol, 0, col.LastCol).EntireColumn)
                                End If
                            Next

                        Next
                    Next
                    wbView.RangeSelection = theRange.EntireColumn
                Case TypeOfRange.RowsInMinutes, TypeOfRange.RowsInHeader, TypeOfRange.RowInTotal, TypeOfRange.RowInEndOfSheet
                    Dim DetailedChoice As SpreadsheetGear.IRange
                    ' The selected rows span columns 0 to Maxcol. The active cell goes to the
                    ' first unhidden column at or after FirstVisiblecolumn, but never left of the
                    ' pane's scroll column.
                    Dim theRange As SpreadsheetGear.IRange = wsheet.Cells(r.Row, 0, r.Row + r.RowCount - 1, CInt(Maxcol))

                    Dim o As Integer = 0
                    'Determiner une cellule visible dans les lignes sélectionnées
                    For o = FirstVisiblecolumn To Maxcol
                        If Not wsheet.Cells(r.Row, o).EntireColumn.Hidden Then
                            Exit For
                        End If
                    Next
                    DetailedChoice = wsheet.Cells(wbView.ActiveCell.Row, Math.Max(wsheet.WindowInfo.Panes(3).ScrollColumn, o))

                    ' The selection is set only when that cell lies inside the rows chosen.
                    If theRange.Intersect(DetailedChoice) IsNot Nothing Then
                        wsheet.WindowInfo.SetSelection(theRange, DetailedChoice, 0)
                    End If

                Case TypeOfRange.Sheet
                    wbView.RangeSelection = wsheet.Cells(0, 0, 0, CInt(Maxcol)).EntireColumn

            End Select

            choosenRowInLegder = wbView.RangeSelection.Row
            ' Row 0 never updates the tree.
            If choosenRowInLegder > 0 Then

                TaskId = GetTaskId(choosenRowInLegder)

                Dim lnr As Integer = 0
                If TaskId = "ZZZZZZZZZZZZZZZZZZZZZZZZ" Then
                    'relocate the cursor
                    lnr = GetLineNr(choosenRowInLegder)
                    If lnr = 100000 Then 'it is possible that the desired cell is not available 
                        'search for a lower lying cell with appropriate lnr
                        While choosenRowInLegder > 0 And lnr = 100000
                            choosenRowInLegder -= 1
                            lnr = GetLineNr(choosenRowInLegder)
                        End While
                    End If
                End If

                ' Returning here skips the scroll, overview, ribbon and SetCurrentEnvironment
                ' updates. Finally still reprotects the grid and ends the update.
                If TaskId = "" Then 'In Case of minutes without extension or totals, etc. do not destroy tree choice
                    Return ""
                Else
                    ActualTaskIndex = TaskId
                    frmEstimate.TreeViewAdapt(ActualTaskIndex, "", lnr, False, True)
                End If

            End If

            '> Point 3  Affichage des éléments de montre dès l'univers
            frmEstimate.VScrollInit(LastRow, 2, CInt(RowsOnScreen / 2), 1, wsheet.WindowInfo.Panes(3).ScrollRow)

            FillOverview()
            If frmEstimate.frmAllVersions IsNot Nothing Then
                ShowAllVersions()
            End If
            AdaptRibbon()
            AdaptContextMenus()

        Catch ex As Exception
            MyError(ex, True)
        Finally
            ' CheckExtension is raised for any selection except whole columns.
            If Not wbView.RangeSelection.IsEntireColumns Then CheckExtension = True
            frmEstimate.ProtectBOQ()
            wbView.EndUpdate()
        End Try
        ' This sits outside Try, so it runs only when no early return was taken.
        SetCurrentEnvironment(False)
        Return TaskId

    End Function

    ''' <summary>
    ''' Returns True when a multi-area address names more than one column. The text after the first
    ''' "$" of each part is compared. For example, "$B$3,$B$7" gives False and "$B$3,$C$7" gives
    ''' True. A part without "$" is ignored, and fewer than two parts give False.
    ''' </summary>
    Private Function multipleRangeHasSeveralColumns(ByVal rangeAddress As String) As Boolean
        Dim adresses() As String = Split(rangeAddress, QDAPI.Common.ListSeparator)
        Dim startCol As String = ""
        If adresses.Count < 2 Then Return False
        For i As Integer = 0 To adresses.Count - 1
            If adresses(i).Trim <> "" Then
                Dim a2() As String = Split(adresses(i).Trim, "$")
                If a2.Count > 1 Then
                    Dim aCol As String = a2(1).Trim
                    If aCol <> startCol AndAlso startCol <> "" Then
                        Return True
                    ElseIf startCol = "" Then
                        startCol = aCol
                    End If
                End If
            End If
        Next
        Return False
    End Function

    Friend Sub GoToColumn()

        Dim frmField As New MelneRia.frmGotoField()
        Try
            Dim DictOfField As New Dictionary(Of String, String)
            For Each fldDef As QDAPI.ColumnDefiner In VarColsMinutes.Values
                ' Only placed, allowed, non-system fields visible for the current progress and
                ' features are offered.
                If fldDef.PositionOfField > 0 AndAlso fldDef.Allowed = 1 AndAlso Not fldDef.ReservedForSystem AndAlso fldDef.IsVisibleRelatedToProgress(False) AndAlso FieldAllowedAccordingToFeatures(estimate, fldDef, ActualViewType) Then
                    DictOfField.Add(fldDef.ColumnId, fldDef.ShownNameCur(""))
                End If
            Next
            frmField.NamesOfFields = DictOfField
            If frmField.ShowDialog(frmEstimate) = System.Windows.Forms.DialogResult.OK AndAlso frmField.SelectedField <> "" AndAlso VarColsMinutes.ContainsKey(frmField.SelectedField) Then
                If VarColsMinutes.ContainsKey(frmField.SelectedField) Then
                    Dim col As Integer = VarColsMinutes(frmField.SelectedField).PositionOfField
                    wbView.ActiveWorksheet.Cells(wbView.ActiveCell.Row, col).Select()
                    ' If the target column is hidden, each collapsed group containing it is opened
                    ' through the header cell of its first visible column.
                    If wbView.ActiveCell.EntireColumn.Hidden Then
                        For Each ccol As WbkViewUtility.CollapsedColInfo In CollapsedCols
                            If ccol.FirstCol <= col AndAlso ccol.LastCol >= col Then
                                ShapeAction(wbView.ActiveWorksheet.Cells(0, ccol.VisibleCols(0)))
                            End If
                        Next
                    End If
                End If
            End If

        Catch ex As Exception
            MyError(ex, True)
        Finally
            ' The dialog is disposed on every path, including after an error.
            frmField.Dispose()
        End Try

    End Sub

    Friend Sub SelectAll()
        Try
            Dim RowMin As Integer = 0
            Dim RowMax As Integer = 0
            ' This only acts on a minutes line numbered 1 or more. All rows of its task are
            ' selected across every column, with the active cell in the first visible column.
            If GetLineNr(wsheet.WindowInfo.RangeSelection.Row) < 1 Then Exit Sub
            GetMinMaxRow(wsheet.WindowInfo.RangeSelection.Row, RowMin, RowMax)
            wsheet.WindowInfo.SetSelection(wsheet.Cells(RowMin, 0, RowMax, CInt(Maxcol)), wsheet.Cells(RowMin, CInt(FirstVisiblecolumn)), 0)
        Catch ex As Exception
            MyError(ex, True)
        End Try

    End Sub

#Region "PrivateFunctions"


    Private Function RangeType(Optional ByVal range As SpreadsheetGear.IRange = Nothing) As TypeOfRange

        'Voir la description de RangeSelectionChange pour la signification des différentes possibilités
        'Sont acceptées  1 seule cellule -
        '                2 cellules consécutives ou plus dans la meme ligne
        '                1 ou + lignes entieres consécutives.
        '                Sauf si réponse différente du CheckSelection
        If range Is Nothing Then range = wbView.RangeSelection
        Dim _type As String = ""
        ' A column other than 0 that holds no known field is classed as Sheet.
        If range.Column <> 0 AndAlso (VarInfoOnPosition Is Nothing OrElse Not VarInfoOnPosition.ContainsKey(range.Column)) Then
            Return TypeOfRange.Sheet
        End If

        Dim i As Integer
        ' This finds the first area starting below row 1. If all areas start in rows 0 or 1 and
        ' the selection is neither column 0 nor whole rows, it is a column selection.
        For i = 0 To range.AreaCount - 1
            If range.Areas(i).Row > 1 Then
                Exit For
            End If
        Next

        If i >= range.AreaCount And range.Column > 0 AndAlso Not range.IsEntireRows Then
            Return TypeOfRange.Columns
        End If

        ' Column 0 at row 0 or 1 is the corner, which means the whole sheet.
        If range.Column = 0 And range.Row <= 1 Then
            Return TypeOfRange.Sheet
        End If

        Dim theLine As Integer
        theLine = GetLineNr(range.Row)

        ' For a single cell, line > 0 means minutes. Line -1 means a total, or the end of the
        ' sheet when the row equals LastRow. Any other value means header. Column 0 gives the row
        ' kinds and other columns the cell kinds.
        If range.CellCount = 1 Then
            If range.Column = 0 Then
                If theLine > 0 Then
                    Return TypeOfRange.RowsInMinutes
                ElseIf theLine = -1 Then
                    If range.Row = LastRow Then
                        Return TypeOfRange.RowInEndOfSheet
                    Else
                        Return TypeOfRange.RowInTotal
                    End If
                Else
                    Return TypeOfRange.RowsInHeader
                End If
            Else
                If theLine > 0 Then
                    Return TypeOfRange.CellInMinutes
                ElseIf theLine = -1 Then
                    If range.Row = LastRow Then
                        Return TypeOfRange.CellInEndOfSheet
                    Else
                        Return TypeOfRange.CellInTotal
                    End If
                Else
                    Return TypeOfRange.CellInHeader
                End If
            End If
        End If


        Dim FirstColumn As Integer, FirstRow As Integer
        Dim TypeFromCheckSelection As TypeOfSelection

        ' A selection that CheckSelection rejects is classed like its first cell. One area in a
        ' single non-zero column becomes a copy-down, and anything else counts as minutes rows.
        TypeFromCheckSelection = CheckSelection(_type, FirstRow, FirstColumn, False, 0)
        If TypeFromCheckSelection = TypeOfSelection.Wrong Then
            If theLine > 0 Then
                Return TypeOfRange.CellInMinutes
            ElseIf theLine = -1 Then
                If range.Row = LastRow Then
                    Return TypeOfRange.CellInEndOfSheet
                Else
                    Return TypeOfRange.CellInTotal
                End If
            Else
                Return TypeOfRange.CellInHeader
            End If
        ElseIf range.AreaCount = 1 And range.ColumnCount = 1 And range.Column <> 0 Then
            Return TypeOfRange.CellsForCopyDown
        Else
            Return TypeOfRange.RowsInMinutes
        End If


    End Function


#End Region


End Class
End Namespace
