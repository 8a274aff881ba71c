' Applies formatting and view settings to the bill-of-quantities workbook shown in wbView. Task
' rows of the expanded sheet get font and colour styles from a font image, and those colours are
' mirrored onto the matching condensed-sheet row. Gridline, description-tree and frozen-pane
' toggles store their state on frmEstimate, persist it through estimate.SetInformation, and then
' call an Adapt method that pushes the state onto the worksheets. Most user formatting commands
' share one pattern: unprotect the BoQ, open a clUndo transaction, let commandLauncher do the
' change, commit on True or roll back otherwise, and reprotect in Finally.
#Region "Imports"

Imports SpreadsheetGear
Imports Ixdaza.CommonApi.BlobManagement
Imports MelneRia
Imports ExcelMergeable = SpreadsheetGear.IRange

#End Region

Namespace Quick_Devis.NET
    ''' <summary>
    ''' BoQ-specific part of User Interface
    ''' </summary>
    Partial Public Class clBoq
        Implements ISpecialCommands
#Region "Fields"

#End Region

#Region "Row formatting"

        ''' <summary>
        ''' Styles expanded-sheet rows FirstRowInDetailed..LastRowInDetailed from entry FontImageIdx
        ''' of a font image, and does nothing when that image has no fonts defined. Indices 1 to 8
        ''' style the description and language columns, set backgrounds and save the description
        ''' memo of the task. Indices 10, 12 and 14 set only the font of columns 26 to MaxCol, plus
        ''' alignment of the description columns. Any other index leaves the rows untouched.
        ''' </summary>
        Private Sub FormatRow(FirstRowInDetailed As Integer, LastRowInDetailed As Integer, FontImageIdx As Integer, Optional InitialFormatting As Boolean = True, Optional AllowUndo As Boolean = False, Optional UseFontsForAddedRows As Boolean = False, Optional UseDefaultBackGround As Boolean = True)
            Dim taskId As Integer
            Dim fontsAvailable As Boolean
            Dim image As BoQTaskImage
            Dim backColor As System.Drawing.Color
            Dim taskCode As String

            ' UseFontsForAddedRows switches to the second font image; it also suppresses the
            ' condensed-sheet colour updates further down.
            If UseFontsForAddedRows Then
                fontsAvailable = FontsDefinedRows
                image = FontImageRows
            Else
                fontsAvailable = FontsDefined
                image = FontImage
            End If

            If fontsAvailable Then
                Select Case FontImageIdx
                    Case 1 To 8
                        If InitialFormatting Then
                            ' Row 12 serves as the template row: its formats for columns
                            ' 26..MaxCol are copied first, so the task style below is layered on
                            ' top of it. Its colours are also used as defaults further down.
                            ExpandedWorksheet.Range(12, 26, 12, MaxCol).Copy(ExpandedWorksheet.Range(FirstRowInDetailed, 26, LastRowInDetailed, MaxCol), PasteType.Formats, PasteOperation.None, False, False)
                        End If

                        With ExpandedWorksheet.Cells(FirstRowInDetailed, ColumnDesc, LastRowInDetailed, ColumnDesc)
                            .Font.Bold = image.BoQTaskBuffer(FontImageIdx).FontBold
                            .Font.Italic = image.BoQTaskBuffer(FontImageIdx).FontItalic
                            .Font.Strikethrough = image.BoQTaskBuffer(FontImageIdx).FontStrikeThrough
                            .Font.Underline = CType(IIf(image.BoQTaskBuffer(FontImageIdx).FontUnderlined, UnderlineStyle.Single, UnderlineStyle.None), UnderlineStyle)
                            .Font.Name = image.BoQTaskBuffer(FontImageIdx).FontName
                            .Font.Size = image.BoQTaskBuffer(FontImageIdx).FontSize
                            .HorizontalAlignment = image.BoQTaskBuffer(FontImageIdx).Halign
                            .Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(image.BoQTaskBuffer(FontImageIdx).ForeColor)
                            backColor = image.BoQTaskBuffer(FontImageIdx).BackColor

                            ' White counts as "no colour of its own". ToArgb compares only the
                            ' colour value, so a named White and an equal unnamed colour are
                            ' treated alike.
                            If backColor.ToArgb() <> System.Drawing.Color.White.ToArgb() Then
                                .Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(backColor)
                                ' Column 0 of the same rows gets the same background so the row
                                ' marker matches the description.
                                ExpandedWorksheet.Cells(FirstRowInDetailed, 0, LastRowInDetailed, 0).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(backColor)
                                ' Column 5 of the first row holds a 1-based condensed-sheet row
                                ' number, so subtracting 1 gives the 0-based index; for example, a
                                ' value of 7 targets condensed row 6. Only the first row of the
                                ' range is mirrored, and only when that cell is numeric.
                                If Not UseFontsForAddedRows AndAlso IsNumeric(ExpandedWorksheet.Cells(FirstRowInDetailed, 5).Value) Then
                                    Dim condensedRow As Integer = CInt(ExpandedWorksheet.Cells(FirstRowInDetailed, 5).Value - 1)
                                    ' A value above zero in column 224 marks the condensed row as
                                    ' highlighted. Column 1 then gets the task colour mixed with
                                    ' light blue, so the highlight stays visible on top of the
                                    ' task colour.
                                    Dim highlighted As Boolean = CondensedWorksheet.Cells(condensedRow, 224).Value > 0
                                    CondensedWorksheet.Cells(condensedRow, 220).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(backColor)
                                    If highlighted Then
                                        CondensedWorksheet.Cells(condensedRow, 1).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(QDAPI.clColorMixer.MixColors(backColor, System.Drawing.Color.LightBlue))
                                    Else
                                        CondensedWorksheet.Cells(condensedRow, 1).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(backColor)
                                    End If
                                End If
                            ElseIf UseDefaultBackGround Then
                                ' With a white task colour and UseDefaultBackGround set, the
                                ' description and column 0 get back the colours of template row
                                ' 12. When UseDefaultBackGround is False, a white colour leaves
                                ' the existing interior as it is.
                                .Interior.Color = ExpandedWorksheet.Cells(12, ColumnDesc).Interior.Color
                                ExpandedWorksheet.Cells(FirstRowInDetailed, 0, LastRowInDetailed, 0).Interior.Color = ExpandedWorksheet.Cells(12, 0).Interior.Color
                                If Not UseFontsForAddedRows AndAlso IsNumeric(ExpandedWorksheet.Cells(FirstRowInDetailed, 5).Value) Then
                                    Dim condensedRowDefault As Integer = CInt(ExpandedWorksheet.Cells(FirstRowInDetailed, 5).Value - 1)
                                    Dim highlightedDefault As Boolean = CondensedWorksheet.Cells(condensedRowDefault, 224).Value > 0
                                    ' The condensed default is transparent for column 220, and for
                                    ' column 1 either transparent or plain LightBlue when the row
                                    ' is highlighted.
                                    CondensedWorksheet.Cells(condensedRowDefault, 220).Interior.Color = SpreadsheetGear.Colors.Transparent
                                    If highlightedDefault Then
                                        CondensedWorksheet.Cells(condensedRowDefault, 1).Interior.Color = SpreadsheetGear.Colors.LightBlue
                                    Else
                                        CondensedWorksheet.Cells(condensedRowDefault, 1).Interior.Color = SpreadsheetGear.Colors.Transparent
                                    End If
                                End If
                            End If
                        End With

                        ' Each extra description-language column, taken from the keys of
                        ' ColumnDescLanguages, gets the same font. It reuses backColor from above,
                        ' and its default background comes from row 12 of that same column.
                        For Each languageColumn As Integer In ColumnDescLanguages.Keys
                            With ExpandedWorksheet.Cells(FirstRowInDetailed, languageColumn, LastRowInDetailed, languageColumn)
                                .Font.Bold = image.BoQTaskBuffer(FontImageIdx).FontBold
                                .Font.Italic = image.BoQTaskBuffer(FontImageIdx).FontItalic
                                .Font.Strikethrough = image.BoQTaskBuffer(FontImageIdx).FontStrikeThrough
                                .Font.Underline = CType(IIf(image.BoQTaskBuffer(FontImageIdx).FontUnderlined, UnderlineStyle.Single, UnderlineStyle.None), UnderlineStyle)
                                .Font.Name = image.BoQTaskBuffer(FontImageIdx).FontName
                                .Font.Size = image.BoQTaskBuffer(FontImageIdx).FontSize
                                .HorizontalAlignment = image.BoQTaskBuffer(FontImageIdx).Halign
                                .Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(image.BoQTaskBuffer(FontImageIdx).ForeColor)
                                If backColor.ToArgb() <> System.Drawing.Color.White.ToArgb() Then
                                    .Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(backColor)
                                ElseIf UseDefaultBackGround Then
                                    .Interior.Color = ExpandedWorksheet.Cells(12, languageColumn).Interior.Color
                                End If
                            End With
                        Next

                        ' taskCode is cleared before the lookup. Only a 24-character code leads to
                        ' a memo write, so rows without a valid task code are styled but not
                        ' saved.
                        taskCode = ""
                        GetInfoOfDetailedRow(FirstRowInDetailed, taskCode, taskId, 0)
                        If Len(taskCode) = 24 Then
                            ' ReturnNone followed by DataMemo = True limits the write to the memo
                            ' field, so no other task data in the estimate is overwritten.
                            Dim info As New QDAPI.Estimate.TaskInfo()
                            Dim mask As New QDAPI.Estimate.TaskMask()
                            mask.ReturnNone()
                            mask.DataMemo = True
                            info.TaskMaskObject = mask
                            info.UseTaskMask = True
                            info.DataMemo = GetBytes2Write2BoqMemo(taskId, 0, ColumnDesc, "", "", "")
                            ' With AllowUndo the write goes through clUndo so it can be undone;
                            ' otherwise it goes straight to the estimate.
                            If AllowUndo Then
                                clUndo.WriteTaskInfo(info, taskCode, False, False, True)
                            Else
                                estimate.WriteTaskInfo(info, taskCode)
                            End If
                        End If

                    ' These indices skip the template copy, the backgrounds and the memo write.
                    ' Font is applied across columns 26..MaxCol, while alignment is set only on
                    ' the description and language columns.
                    Case 10, 12, 14
                        With ExpandedWorksheet.Cells(FirstRowInDetailed, 26, LastRowInDetailed, MaxCol)
                            .Font.Bold = image.BoQTaskBuffer(FontImageIdx).FontBold
                            .Font.Italic = image.BoQTaskBuffer(FontImageIdx).FontItalic
                            .Font.Strikethrough = image.BoQTaskBuffer(FontImageIdx).FontStrikeThrough
                            .Font.Underline = CType(IIf(image.BoQTaskBuffer(FontImageIdx).FontUnderlined, UnderlineStyle.Single, UnderlineStyle.None), UnderlineStyle)
                            .Font.Name = image.BoQTaskBuffer(FontImageIdx).FontName
                            .Font.Size = image.BoQTaskBuffer(FontImageIdx).FontSize
                            ExpandedWorksheet.Cells(FirstRowInDetailed, ColumnDesc, LastRowInDetailed, ColumnDesc).HorizontalAlignment = image.BoQTaskBuffer(FontImageIdx).Halign
                            For Each languageColumn As Integer In ColumnDescLanguages.Keys
                                ExpandedWorksheet.Cells(FirstRowInDetailed, languageColumn, LastRowInDetailed, languageColumn).HorizontalAlignment = image.BoQTaskBuffer(FontImageIdx).Halign
                            Next
                            .Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(image.BoQTaskBuffer(FontImageIdx).ForeColor)
                        End With
                End Select
            End If
        End Sub

#End Region

#Region "Gridlines and Description treeview"

#Region "Events"

        ''' <summary>
        ''' Acts only when the value changes. It stores the flag on frmEstimate, persists it under
        ''' "BoQGridlines" and reapplies it to the sheets.
        ''' </summary>
        Friend Sub ShowGridlines(show As Boolean)
            If frmEstimate.BoQGridlines <> show Then
                frmEstimate.BoQGridlines = show
                estimate.SetInformation("BoQGridlines", show, "", True, True)
                AdaptGridlines()
            End If
        End Sub

        ''' <summary>
        ''' Acts only on change. The tree view is rebuilt with the new flag before the setting is
        ''' persisted under "ShowDescription".
        ''' </summary>
        Friend Sub ShowDescription(show As Boolean)
            If frmEstimate.ShowDescriptionTree <> show Then
                frmEstimate.ShowDescriptionTree = show
                frmEstimate.ReBuildTheTreeViewOnly(False, frmEstimate.TreeView1, show, Nothing)
                estimate.SetInformation("ShowDescription", show, "", True, True)
            End If
        End Sub

#End Region

#Region "Adaptations"

        ''' <summary>
        ''' Applies the stored flag to worksheets 0 and 1 of the active workbook together, so both
        ''' views always agree.
        ''' </summary>
        Friend Sub AdaptGridlines()
            wbView.ActiveWorkbook.Worksheets(0).WindowInfo.DisplayGridlines = frmEstimate.BoQGridlines
            wbView.ActiveWorkbook.Worksheets(1).WindowInfo.DisplayGridlines = frmEstimate.BoQGridlines
        End Sub

#End Region

#End Region

#Region "Freeze panes"

#Region "Events"

        ''' <summary>
        ''' Toggles freezing as a whole. If frozen top rows or a column split is active, both are
        ''' cleared; otherwise top rows are frozen and the split is placed at the selection's first
        ''' column. For example, selecting from column 4 stores 4, which leaves columns 0 to 3 fixed
        ''' on the left. Both values are persisted before the view and ribbon are refreshed.
        ''' </summary>
        Friend Sub FreezePanes()
            If frmEstimate.BoQFreezePanes OrElse frmEstimate.BoQSplitColumns <> 0 Then
                frmEstimate.BoQFreezePanes = False
                frmEstimate.BoQSplitColumns = 0
            Else
                frmEstimate.BoQFreezePanes = True
                frmEstimate.BoQSplitColumns = wbView.RangeSelection.Column
            End If

            estimate.SetInformation("BoQFreezePanes", frmEstimate.BoQFreezePanes, "", True, True)
            estimate.SetInformation("BoQSplitColumns", frmEstimate.BoQSplitColumns, "", True, True)

            AdaptFreezePanes()
            AdaptRibbon()
        End Sub

        ''' <summary>
        ''' Only switches top-row freezing on; when it is already on, nothing is persisted or
        ''' redrawn.
        ''' </summary>
        Friend Sub FreezeTopRows()
            If Not frmEstimate.BoQFreezePanes Then
                frmEstimate.BoQFreezePanes = True
                estimate.SetInformation("BoQFreezePanes", frmEstimate.BoQFreezePanes, "", True, True)
                AdaptFreezePanes()
                AdaptRibbon()
            End If
        End Sub

        ''' <summary>
        ''' Always overwrites the split with the selection's column, so a selection starting in
        ''' column 0 removes the column split while leaving top-row freezing as it is.
        ''' </summary>
        Friend Sub FreezeLeftColumns()
            frmEstimate.BoQSplitColumns = wbView.RangeSelection.Column
            estimate.SetInformation("BoQSplitColumns", frmEstimate.BoQSplitColumns, "", True, True)
            AdaptFreezePanes()
            AdaptRibbon()
        End Sub

#End Region

#Region "Adaptations"

        ''' <summary>
        ''' Rebuilds the frozen panes of the expanded sheet from the flags on frmEstimate; the
        ''' condensed sheet is not touched. The selection is captured first and restored at the end,
        ''' so it survives the reset.
        ''' </summary>
        Friend Sub AdaptFreezePanes()
            Dim selection As IRange

            selection = wbView.RangeSelection

            ' Unfreezing and scrolling to the origin first makes the split fall at absolute row 12
            ' and column BoQSplitColumns, rather than relative to wherever the user had scrolled.
            ExpandedWorksheet.WindowInfo.FreezePanes = False
            ExpandedWorksheet.WindowInfo.ScrollRow = 0
            ExpandedWorksheet.WindowInfo.ScrollColumn = 0

            If frmEstimate.BoQFreezePanes = True Then
                ' Twelve rows, rows 0 to 11, stay fixed at the top when top-row freezing is on.
                ExpandedWorksheet.WindowInfo.SplitRows = 12
            Else
                ExpandedWorksheet.WindowInfo.SplitRows = 0
            End If

            ExpandedWorksheet.WindowInfo.SplitColumns = frmEstimate.BoQSplitColumns

            ' Freezing is switched back on only when some split exists; with both splits at zero
            ' the sheet stays unfrozen.
            If ExpandedWorksheet.WindowInfo.SplitRows <> 0 OrElse ExpandedWorksheet.WindowInfo.SplitColumns <> 0 Then ExpandedWorksheet.WindowInfo.FreezePanes = True

            wbView.RangeSelection = selection
        End Sub

#End Region

#End Region

#Region "Excel formatting like font, alignment, indentation, "

#Region "Excel formatting"
#Region "Excel font, alignment, indentation"
#Region "Fields - properties"

#End Region
#Region "ExcelExecuteFont"

        ''' <summary>
        ''' Maps a ribbon tag to one font property and sets it to checked. Underline becomes Single
        ''' or None, and unrecognised tags change nothing.
        ''' </summary>
        Private Sub ExcelExecuteFont(selection As IRange, tag As String, checked As Boolean)
            Select Case tag
                Case "Bold"
                    selection.Font.Bold = checked
                Case "Italic"
                    selection.Font.Italic = checked
                Case "Strikeout"
                    selection.Font.Strikethrough = checked
                Case "Underline"
                    If checked Then
                        selection.Font.Underline = UnderlineStyle.Single
                    Else
                        selection.Font.Underline = UnderlineStyle.None
                    End If
            End Select
        End Sub

#End Region

#Region "FontUser"

        ''' <summary>
        ''' Applies a font toggle to range, or to the current selection when range is Nothing, after
        ''' GetValidRange narrows it to normal rows and totals. On success, total rows are
        ''' reformatted unless the command targeted a total row itself, so totals keep their own
        ''' style. Any exception rolls back and is reported, and protection is restored in every
        ''' case.
        ''' </summary>
        Private Sub FontUser(tag As String, checked As Boolean, TotalRow As Boolean, Optional range As IRange = Nothing)
            Dim sel As IRange

            Try
                frmEstimate.UnprotectBOQ()
                ' The undo description combines a resource text with the translated tag name.
                clUndo.BeginTransaction(String.Format(My.Resources.Resources.Undo_Font, MdlCommonQDV.TranslateTags(tag)), GetPositionInfo(), False)

                If range Is Nothing Then
                    range = wbView.RangeSelection
                End If

                sel = GetValidRange(ValidRangeType.NormalRowsAndTotals, range)

                If commandLauncher.ExcelFont(sel, tag, checked) Then
                    If Not TotalRow Then FormatAllTotalRows()
                    clUndo.CommitTransaction(Nothing)
                Else
                    clUndo.RollBackTransaction()
                End If

            Catch ex As Exception
                clUndo.RollBackTransaction()
                MdlCommonQDV.MyError(ex, True)
            Finally
                frmEstimate.ProtectBOQ()
            End Try
        End Sub

#End Region
#Region "HorAlignUser"

        ''' <summary>
        ''' Same transaction pattern as FontUser, but the range is narrowed with AllExceptFreeArea,
        ''' and no total rows are reformatted afterwards.
        ''' </summary>
        Private Sub HorAlignUser(HorAlign As HAlign, Optional range As IRange = Nothing)
            Dim sel As IRange

            Try
                frmEstimate.UnprotectBOQ()
                clUndo.BeginTransaction(String.Format(My.Resources.Resources.Undo_Alignment, HorAlign.ToString()), GetPositionInfo(), False)

                If range Is Nothing Then
                    range = wbView.RangeSelection
                End If

                sel = GetValidRange(ValidRangeType.AllExceptFreeArea, range)

                If commandLauncher.ExcelHorAlign(sel, HorAlign) Then
                    clUndo.CommitTransaction(Nothing)
                Else
                    clUndo.RollBackTransaction()
                End If

            Catch ex As Exception
                clUndo.RollBackTransaction()
                MdlCommonQDV.MyError(ex, True)
            Finally
                frmEstimate.ProtectBOQ()
            End Try
        End Sub

#End Region
#End Region
#End Region
#Region "Merge and center"

        ''' <summary>
        ''' Screen updates are suspended around the whole operation. EndUpdate sits in Finally, so
        ''' it is balanced even when an exception occurs.
        ''' </summary>
        Friend Sub MergeAndCenter()
            Dim selection As ExcelMergeable

            Try
                frmEstimate.UnprotectBOQ()

                wbView.BeginUpdate()

                selection = wbView.RangeSelection

                clUndo.BeginTransaction(My.Resources.Resources.MergeAndCenter, GetPositionInfo(), False)

                If commandLauncher.ExcelMergeAndCenter(selection) Then
                    clUndo.CommitTransaction(Nothing)
                Else
                    clUndo.RollBackTransaction()
                End If

                AdaptRibbon()

                ' Only the first row of the selection is checked. When it is row 10 or 11, the
                ' condensed header is conformed to the expanded one, and this runs even if the
                ' merge returned False.
                If (selection.Row = 10) Or (selection.Row = 11) Then
                    ConformCondensedHeaderToExpandedHeader()
                End If

            Catch ex As Exception
                clUndo.RollBackTransaction()
                MdlCommonQDV.MyError(ex, True)
            Finally
                wbView.EndUpdate()
                frmEstimate.ProtectBOQ()
            End Try
        End Sub

        ''' <summary>
        ''' Same as MergeAndCenter except that screen updates are not suspended.
        ''' </summary>
        Friend Sub CenterAcross()
            Dim selection As ExcelMergeable

            Try
                frmEstimate.UnprotectBOQ()

                selection = wbView.RangeSelection

                clUndo.BeginTransaction(My.Resources.Resources.MergeAcross, GetPositionInfo(), False)

                If commandLauncher.ExcelCenterAcross(selection) Then
                    clUndo.CommitTransaction(Nothing)
                Else
                    clUndo.RollBackTransaction()
                End If

                AdaptRibbon()

                If (selection.Row = 10) Or (selection.Row = 11) Then
                    ConformCondensedHeaderToExpandedHeader()
                End If

            Catch ex As Exception
                clUndo.RollBackTransaction()
                MdlCommonQDV.MyError(ex, True)
            Finally
                frmEstimate.ProtectBOQ()
            End Try
        End Sub

        ''' <summary>
        ''' Merges the selection with the same undo, ribbon and header-resync steps as the merge
        ''' commands above.
        ''' </summary>
        Friend Sub MergeCells()
            Dim sel As ExcelMergeable

            Try
                frmEstimate.UnprotectBOQ()

                sel = wbView.RangeSelection

                clUndo.BeginTransaction(My.Resources.Resources.MergeCells, GetPositionInfo(), False)

                If commandLauncher.ExcelMerge(sel) Then
                    clUndo.CommitTransaction(Nothing)
                Else
                    clUndo.RollBackTransaction()
                End If

                AdaptRibbon()

                If (sel.Row = 10) Or (sel.Row = 11) Then
                    ConformCondensedHeaderToExpandedHeader()
                End If

            Catch ex As Exception
                clUndo.RollBackTransaction()
                MdlCommonQDV.MyError(ex, True)
            Finally
                frmEstimate.ProtectBOQ()
            End Try
        End Sub

        ''' <summary>
        ''' Here the transaction is opened before the selection is read. Otherwise it mirrors
        ''' MergeCells, including the header resync for rows 10 and 11.
        ''' </summary>
        Friend Sub UnMergeCells()
            Dim sel As ExcelMergeable

            Try
                frmEstimate.UnprotectBOQ()

                clUndo.BeginTransaction(My.Resources.Resources.UnmergeCells, GetPositionInfo(), False)

                sel = wbView.RangeSelection

                If commandLauncher.ExcelUnMerge(sel) Then
                    clUndo.CommitTransaction(Nothing)
                Else
                    clUndo.RollBackTransaction()
                End If

                AdaptRibbon()

                If (sel.Row = 10) Or (sel.Row = 11) Then
                    ConformCondensedHeaderToExpandedHeader()
                End If

            Catch ex As Exception
                clUndo.RollBackTransaction()
                MdlCommonQDV.MyError(ex, True)
            Finally
                frmEstimate.ProtectBOQ()
            End Try
        End Sub

#End Region

#Region "Rows and columns - Row height and autofit row height"
#Region "RowHeight"

        ''' <summary>
        ''' Shows a row-height dialog and acts on its result string: "OK" applies the entered
        ''' height, "Cancel" exits, and "Drag" enters a mode for resizing by hand. The condensed
        ''' sheet is used when WhereAmI returns "A", and the expanded sheet otherwise. No undo
        ''' transaction is opened here.
        ''' </summary>
        Friend Sub RowHeight()
            Dim columnwidth As UShort
            Dim row As Integer
            Dim currentHeight As Double
            Dim Sheet As IWorksheet
            Dim result As String
            Dim area As IRange
            Dim frm As frmRowHeight
            Dim column As Integer

            columnwidth = CUShort(wbView.RangeSelection.ColumnWidth)

            If frmEstimate.WhereAmI(False, False) = "A" Then
                Sheet = CondensedWorksheet
            Else
                Sheet = ExpandedWorksheet
            End If
            currentHeight = 0
            ' The dialog starts at 0 when the selected rows do not share a single height.
            If wbView.RangeSelection.RowHeightDefined Then currentHeight = wbView.RangeSelection.RowHeight
            frm = New MelneRia.frmRowHeight()
            frm.RowHeight = CUShort(currentHeight)
            frm.ShowDialog()
            result = frm.result
            Select Case result
                Case "OK"
                    If IsNumeric(frm.RowHeight) Then
                        frmEstimate.UnprotectBOQ()
                        For Each area In wbView.RangeSelection.Areas
                            For row = area.Row To area.Row + area.RowCount - 1
                                ' Rows with zero height are skipped, so hidden rows stay hidden.
                                ' Every row of every area of a multi-area selection is covered.
                                If Sheet.Cells(row, 0).RowHeight > 0 Then Sheet.Cells(row, 0).RowHeight = frm.RowHeight
                            Next
                        Next
                        frmEstimate.ProtectBOQ()
                    End If
                Case "Cancel"
                    ' Cancel disposes the form and leaves early, so the Dispose at the end runs
                    ' only for the other results.
                    frm.Dispose()
                    Exit Sub
                Case "Drag"
                    ' Entered only once, while ColumnWidthMode is False. It records which selected
                    ' columns are hidden, then shows the headings so sizes can be changed by
                    ' dragging. The BoQ is unprotected here and is not reprotected in this method.
                    If Not ColumnWidthMode Then
                        HiddenColumns = New List(Of Integer)
                        For Each area In wbView.RangeSelection.Areas
                            For column = area.Column To area.Column + area.ColumnCount - 1
                                If Sheet.Cells(0, column).EntireColumn.Hidden Then HiddenColumns.Add(column)
                            Next
                        Next
                        ColumnWidthMode = True
                        frmEstimate.UnprotectBOQ()
                        Sheet.WindowInfo.DisplayHeadings = True
                        wbView.AdaptThumbNails()
                    End If
            End Select
            frm.Dispose()
        End Sub

#End Region
#Region "AutofitRowHeight"

        ''' <summary>
        ''' Without a range, it turns on wrap text for the whole of condensed column 1 and then
        ''' autofits every used row. With a range, it only autofits that range's rows. No undo
        ''' transaction is opened.
        ''' </summary>
        Private Sub AutofitRowHeightInCondensed(Optional range As IRange = Nothing)
            frmEstimate.UnprotectBOQ()

            If range Is Nothing Then
                CondensedWorksheet.Cells(0, 1).EntireColumn.WrapText = True
                CondensedWorksheet.UsedRange.EntireRow.AutoFit()
            Else
                range.EntireRow.AutoFit()
            End If

            frmEstimate.ProtectBOQ()
        End Sub

        ''' <summary>
        ''' Runs the special row autofit on the current selection inside an undo transaction,
        ''' committing only when commandLauncher reports success.
        ''' </summary>
        Friend Sub AutofitRowHeight()
            Try
                frmEstimate.UnprotectBOQ()

                clUndo.BeginTransaction(My.Resources.Resources.Formatting_AutofitRowHeight, GetPositionInfo(), False)

                If commandLauncher.ExcelAutoFitRowHeightSpecial(wbView.RangeSelection) Then
                    clUndo.CommitTransaction(Nothing)
                Else
                    clUndo.RollBackTransaction()
                End If

            Catch ex As Exception
                clUndo.RollBackTransaction()
                MdlCommonQDV.MyError(ex, True)
            Finally
                frmEstimate.ProtectBOQ()
            End Try
        End Sub

#End Region
#Region "AutofitColumnwidth"

        ''' <summary>
        ''' On success, ColumnsWidthStore(True) runs before the commit so the new widths are
        ''' recorded inside the same transaction.
        ''' </summary>
        Friend Sub AutofitColumnwidth()
            Dim sel As IRange

            Try
                frmEstimate.UnprotectBOQ()
                clUndo.BeginTransaction(My.Resources.Resources.Formatting_AutofitColumnWidth, GetPositionInfo(), False)

                sel = wbView.RangeSelection

                If commandLauncher.ExcelAutoFitColumnWidth(sel) Then
                    ColumnsWidthStore(True)
                    clUndo.CommitTransaction(Nothing)
                Else
                    clUndo.RollBackTransaction()
                End If

            Catch ex As Exception
                clUndo.RollBackTransaction()
                MdlCommonQDV.MyError(ex, True)
            Finally
                frmEstimate.ProtectBOQ()
            End Try
        End Sub

#End Region
#Region "DefaultWidth"

        ''' <summary>
        ''' Width is converted with CDbl inside the Try, so a non-numeric value raises, rolls back
        ''' and is reported. Unlike most commands, this one does not unprotect the BoQ.
        ''' </summary>
        Friend Sub DefaultWidth(Width As Object)
            Try
                clUndo.BeginTransaction(My.Resources.Resources.Formatting_DefaultWidth, GetPositionInfo(), False)

                If commandLauncher.ExcelDefaultWidth(wbView.RangeSelection, CDbl(Width)) Then
                    clUndo.CommitTransaction(Nothing)
                Else
                    clUndo.RollBackTransaction()
                End If

            Catch ex As Exception
                clUndo.RollBackTransaction()
                MdlCommonQDV.MyError(ex, True)
            End Try
        End Sub

        ''' <summary>
        ''' The dialog is seeded with the sheet's standard width. Only an OK result applies the new
        ''' value through the overload above, and the form is disposed either way.
        ''' </summary>
        Friend Sub DefaultWidth()
            Dim standardwidth As Double
            Dim frm As frmEnterNumber

            standardwidth = wbView.RangeSelection.Worksheet.StandardWidth
            frm = New frmEnterNumber(My.Resources.Resources.Formatting_DefaultWidth, standardwidth, 0, 409)
            If frm.ShowDialog() = DialogResult.OK Then DefaultWidth(frm.NewValue)
            frm.Dispose()
        End Sub

#End Region
#Region "HideRows"

        ''' <summary>
        ''' Passes the entire rows of the selection with True to commandLauncher inside an undo
        ''' transaction. The BoQ is not unprotected first.
        ''' </summary>
        Friend Sub HideRows()
            Try
                clUndo.BeginTransaction(My.Resources.Resources.Formatting_HideRows, GetPositionInfo(), False)

                If commandLauncher.ExcelHideRows(wbView.RangeSelection.EntireRow, True) Then
                    clUndo.CommitTransaction(Nothing)
                Else
                    clUndo.RollBackTransaction()
                End If

            Catch ex As Exception
                clUndo.RollBackTransaction()
                MdlCommonQDV.MyError(ex, True)
            End Try
        End Sub

#End Region
#End Region
#End Region
    End Class
End Namespace
