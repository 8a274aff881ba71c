' Paste carries out a paste-special into the estimate workbook view, and CreateCurrencyList
' rebuilds the Currencies list from the currency sheet. When the selection passes RangeAllowed,
' Paste first pastes the clipboard into a throwaway workbook to learn the real size of the content
' and inspect it. There it validates "{n}" outline markers and strips them into a copy sheet. It
' then applies the real paste inside an undo transaction, followed by sheet-specific work on
' factors, the cash-data flag, outline levels, fonts and formula propagation. A pending cut
' (PasteBuffer "Cut") skips the throwaway stage, and a selection that fails RangeAllowed only
' accepts one clipboard value, written row by row through EndEdit in its own transaction.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Linq
Imports System
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing.Printing
Imports SpreadsheetGear.Windows.Forms
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.Commands
Imports SpreadsheetGear.Shapes
Imports SpreadsheetGear.Drawing
Imports LorsaTro.Common
Imports Ixdaza.CommonApi
Imports Ixdaza.UserApi
Imports System.Windows.Forms
Imports ConnectorApiDef
Imports MelneRia
Imports MelneRia.DeveloperTools
Imports Qdv.HelpApi
Imports Qdv.EditorApi
Imports System.Runtime.InteropServices

Namespace Quick_Devis.NET

    'Note on Protect and UnProtect
    '---------------------------
    'There are some cases where the worksheet is protected while we are calling a Gui Connector routine (When Refreshing)
    'so we need to Unprotect explecitly in this calling function.

    Partial Public Class clOverhead


        'List of currencies to be used (Because currencies with type LOOKUP may be disconnected)

        'USED FOR GENERAL PURPOSE

        ''' <summary>
        ''' Paste special command.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Sub Paste(ByVal pasteType As PasteType, ByVal pasteOperation As PasteOperation, ByVal skipBlanks As Boolean, ByVal transpose As Boolean)

            ' Both flags are set before any check, so they stay set even when one of the early
            ' exits below abandons the paste.
            SkipConsistencyCheck = False
            SheetEdited = True

            ' Each branch below either assigns this or leaves Paste, and it becomes the real
            ' target, sized to what was actually pasted rather than to the user's selection.
            Dim goodRange As IRange = Nothing
            ' True only when the throwaway paste produced a single cell whose formula starts with
            ' "=", which is the only content accepted later on formula-discount columns.
            Dim isFormula As Boolean = False
            ' Set when the first pasted cell begins with an outline marker such as "{2}", and it
            ' drives the font reset and clipboard rebuild after the paste.
            Dim isOutline As Boolean = False
            ' Becomes True only when the user agrees to paste outline levels, which happens only
            ' when the paste starts in column 0.
            Dim confirmPasteOutline As Boolean = False
            ' Copy of the throwaway sheet: column 0 receives the text without markers and column
            ' 10 receives each row's numeric level for later use.
            Dim tempSheet As IWorksheet = Nothing
            ' Disposed in the outer Finally, so every early Exit Sub still releases the throwaway
            ' workbook.
            Dim tempWbkView As WorkbookView = Nothing
            Dim tempPastedRange As IRange = Nothing

            Try

                ' A non-editable sheet is left untouched without any message.
                If Not IsEditableSheet(wbView.ActiveWorksheet) Then Exit Sub
                ' Chooses between the full paste-special path and the single-value path in the
                ' Else branch further down.
                If RangeAllowed(wbView.RangeSelection) Then

                    'Get data from clipboard
                    Dim data As DataObject = Clipboard.GetDataObject

                    ' A pending cut reads the clipboard text directly, so the throwaway workbook
                    ' is only built for ordinary copies.
                    If PasteBuffer <> "Cut" Then
                        'Create an empty temp sheet to evaluate paste content
                        tempWbkView = New WorkbookView() With {.BackgroundCalculation = False}
                        Dim tempWbk As IWorkbook = tempWbkView.ActiveWorkbookSet.Workbooks.Add()

                        Dim wbkRange As IRange = wbView.RangeSelection
                        ' Same size as the user's selection but anchored at A1, e.g. a 3-row by
                        ' 2-column selection gives Cells(0, 0, 2, 1).
                        tempPastedRange = tempWbk.ActiveWorksheet.Cells(0, 0, wbkRange.RowCount - 1, wbkRange.ColumnCount - 1)

                        'Copy and paste in temp sheet
                        tempWbkView.RangeSelection = tempPastedRange
                        ' The custom paste-special command runs against the throwaway range with
                        ' the same options the user chose, so its result matches what the real
                        ' paste will bring.
                        Dim cmd As MyPasteSpecialCommand = New MyPasteSpecialCommand(tempPastedRange, pasteType, pasteOperation, skipBlanks, transpose)
                        ' If the command reports failure, Paste ends silently before anything
                        ' reaches the real sheet.
                        If tempWbkView.ActiveCommandManager.Execute(cmd) Then
                            'A cell with formula will create one cell
                            If tempWbkView.RangeSelection.CellCount = 1 AndAlso tempWbkView.RangeSelection.Formula.StartsWith("=") Then isFormula = True
                            ' Read back after the command so that the target below takes the
                            ' extent of what was really pasted, for example a transposed or larger
                            ' block.
                            tempPastedRange = tempWbkView.RangeSelection

                            'Get range to be pasted in the spreadsheet
                            goodRange = wbView.ActiveWorksheet.Cells(wbkRange.Row, wbkRange.Column, wbkRange.Row + tempPastedRange.RowCount - 1, wbkRange.Column + tempPastedRange.ColumnCount - 1)
                        Else
                            ' Failed throwaway paste: nothing has been changed yet, so leaving
                            ' here needs no rollback.
                            Exit Sub
                        End If


                        'Analyze pasted range

                        'Only if pasting in crack grid area
                        Dim cmetier As String = goodRange.Worksheet.Cells("IV2").Text
                        ' Outline markers are only looked for when cell IV2 holds one of these
                        ' five kinds and the paste starts in column 0 or 1.
                        If (cmetier = "MATERIAL" OrElse cmetier = "WORKFORCE" OrElse cmetier = "TIMEFRAMEM" OrElse cmetier = "TIMEFRAMEW" OrElse cmetier = "LIST BOX") _
                            AndAlso (goodRange.Column = 0 OrElse goodRange.Column = 1) Then

                            'Check if pasted range contains structure info
                            isOutline = tempWbk.ActiveWorksheet.Cells(0, 0).Text.StartsWith("{") AndAlso tempWbk.ActiveWorksheet.Cells(0, 0).Text.Substring(2, 1) = "}"
                            ' A marker is "{", one character, then "}" at the start of the text,
                            ' e.g. "{2}Foundations".
                            If isOutline Then 'If the range to be pasted contains outline information

                                ' At column 1 the markers are still stripped below, but the user
                                ' is not asked and no levels are applied.
                                If goodRange.Column = 0 Then
                                    ' Answering No keeps confirmPasteOutline False, so the rows
                                    ' are only stripped of their markers and the level checks are
                                    ' skipped.
                                    If MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.PasteAreaContainsOutlineInfo, vbCrLf), MsgBoxStyle.YesNo + MsgBoxStyle.Question, My.Resources.Resources.General_Question) = MsgBoxResult.Yes Then
                                        'We must paste Outline then
                                        confirmPasteOutline = True
                                    End If

                                End If

                                'make a copy of tempSheet to checkOutline and copy when filter
                                tempSheet = tempWbk.ActiveWorksheet.CopyAfter(tempWbk.ActiveWorksheet)
                                'Check consistency of outline in pasted range
                                For rw = 0 To tempPastedRange.RowCount - 1
                                    ' Once the first pasted cell carries a marker, every pasted
                                    ' row must carry one, or the paste is refused.
                                    Dim outlineText As String = tempSheet.Cells(rw, 0).Text
                                    ' Example: "{3}Pipes" passes this test, gives level 3, leaves
                                    ' "Pipes" in column 0 and stores 3 in column 10 of the copy
                                    ' sheet.
                                    If outlineText.StartsWith("{") AndAlso outlineText.Substring(2, 1) = "}" Then
                                        If IsNumeric(outlineText.Substring(1, 1)) Then
                                            Dim outlineNumericLevel As Integer = CInt(outlineText.Substring(1, 1))
                                            Dim cellTextNoOutline As String = outlineText.Substring(3)
                                            tempSheet.Cells(rw, 0).Value = cellTextNoOutline
                                            tempSheet.Cells(rw, 10).Value = outlineNumericLevel

                                            ' Without confirmation the marker is stripped but none
                                            ' of the level rules below is enforced.
                                            If Not confirmPasteOutline Then Continue For

                                            ' Levels outside 1 to 8 are rejected with
                                            ' OutlineNotValid.
                                            If outlineNumericLevel >= 1 AndAlso outlineNumericLevel <= 8 Then
                                                ' A row may go at most one level deeper than the
                                                ' pasted row above it, e.g. after level 2 a level 3
                                                ' is accepted but a level 4 is refused; shallower
                                                ' levels are always accepted.
                                                If rw > 0 AndAlso outlineNumericLevel > (tempSheet.Cells(rw - 1, 10).Value + 1) Then
                                                    MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.OutlineNotConsistentWithPreviousRow, {rw + 1, outlineNumericLevel, vbCrLf, tempSheet.Cells(rw - 1, 10).Value}), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                                                    Exit Sub
                                                ElseIf rw = 0 AndAlso wbkRange.Row = 12 AndAlso outlineNumericLevel <> 1 Then
                                                    ' A paste that starts at row 12 must begin at level
                                                    ' 1.
                                                    MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.OutlineOfFirstRowMustBeOne, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                                                    Exit Sub
                                                ElseIf rw = 0 AndAlso wbkRange.Row > 12 AndAlso outlineNumericLevel > wbView.ActiveWorksheet.Cells(wbkRange.Row - 1, 0).EntireRow.OutlineLevel + 1 Then
                                                    ' Further down the sheet, the first pasted row is
                                                    ' compared with the existing sheet row just above
                                                    ' the target and may be at most one level deeper.
                                                    MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.OutlineNotConsistentWithPreviousRow, {rw + 1, outlineNumericLevel, vbCrLf, wbView.ActiveWorksheet.Cells(wbkRange.Row - 1, 0).EntireRow.OutlineLevel}), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                                                    Exit Sub
                                                ElseIf rw = tempPastedRange.RowCount - 1 AndAlso outlineNumericLevel + 1 < wbView.ActiveWorksheet.Cells(wbkRange.Row + tempPastedRange.RowCount, 0).EntireRow.OutlineLevel Then
                                                    ' The last pasted row plus one must reach the level
                                                    ' of the sheet row right after the block, e.g. a
                                                    ' last level of 1 followed by an existing level 3 is
                                                    ' refused. Every refusal exits before the real sheet
                                                    ' changes.
                                                    MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.OutlineOfLastRowNotConsistent, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                                                    Exit Sub
                                                End If
                                            Else
                                                ' Marker with a digit that is outside the 1 to 8
                                                ' range.
                                                MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.OutlineNotValid, rw + 1, outlineText, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                                                Exit Sub
                                            End If
                                        Else
                                            ' Marker whose middle character is not numeric.
                                            MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.OutlineNotValid, rw + 1, outlineText, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                                            Exit Sub
                                        End If
                                    Else
                                        ' Row without any marker inside a block whose first row
                                        ' had one.
                                        MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.OutlineNotValid, rw + 1, outlineText, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                                        Exit Sub
                                    End If
                                Next rw

                                'Copy from tempSheet because outline signs have been removed (tempSheet is a copy of tempWbk that was copied and pasted)
                                Dim cmd2 As MyCopyCommand = New MyCopyCommand(tempSheet.Cells(0, 0, tempPastedRange.RowCount - 1, tempPastedRange.ColumnCount - 1))
                                ' The stripped block is copied so the real paste works from text
                                ' without markers; on failure the paste stops before the real
                                ' sheet is touched.
                                If Not tempWbkView.ActiveCommandManager.Execute(cmd2) Then
                                    MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.CouldNotCopyFromTempSheet, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                                    Exit Sub
                                End If


                            End If

                        End If
                    Else '"Cut": Use Buffer content
                        ' On the cut path the clipboard text is evaluated only for its dimensions,
                        ' and the selection is widened from the active cell to that size.
                        Dim clp As ClipBoardData = MyWbkViewUtility.EvaluateClipBoardText(Nothing, 0, 0, False)
                        wbView.RangeSelection = wbView.ActiveWorksheet.Cells(wbView.ActiveCell.Row, wbView.ActiveCell.Column, wbView.ActiveCell.Row + clp.NbRows - 1, wbView.ActiveCell.Column + clp.NbCols - 1)

                        ' PasteBuffer is cleared so the next paste goes through the
                        ' throwaway-workbook path again.
                        goodRange = wbView.RangeSelection
                        PasteBuffer = ""

                    End If


                    ' Both branches above either assign goodRange or exit, so this block runs for
                    ' every paste that gets this far.
                    If goodRange IsNot Nothing Then

                        ' Checked again because goodRange can extend beyond the selection that
                        ' passed the first RangeAllowed test.
                        Dim AllFormulaAllowed As Boolean = RangeAllowed(goodRange)
                        If Not AllFormulaAllowed Then
                            MdlCommonQDV.MsgBox(My.Resources.Resources.NotPossibleToPasteToRange, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                            Exit Sub
                        End If

                        'Checking formula paste (if pasted range contains crack structures => Only Values and Format are accepted)
                        Dim isCrackFormula As Boolean = False
                        ' Holds the marker text read under a formula-discount column; "NoFormula"
                        ' means the column takes ordinary values. If several cells match, the last
                        ' one read wins.
                        Dim forcedValue As String = ""
                        Dim cmetier As String = goodRange.Worksheet.Cells("IV2").Text
                        If (cmetier = "MATERIAL" OrElse cmetier = "WORKFORCE" OrElse cmetier = "TIMEFRAMEM" OrElse cmetier = "TIMEFRAMEW" OrElse cmetier = "LIST BOX") Then
                            ' lastrow locates the marker row, which sits three rows below the
                            ' sheet's last row.
                            Dim lastrow As Integer = QDAPI.Estimate.GetLastRow(goodRange.Worksheet)
                            For Each cll As IRange In goodRange.Cells
                                Dim rw As Integer = cll.Row
                                Dim cl As Integer = cll.Column
                                ' Only rows after index 10 in columns of kind FormulaDiscount are
                                ' inspected, e.g. with lastrow 40 the marker is read from row 43
                                ' of the same column.
                                If rw > 10 AndAlso estimate.GetColumnKind(goodRange.Worksheet, cl) = QDAPI.Estimate.SortOfColumn.FormulaDiscount Then
                                    forcedValue = goodRange.Worksheet.Cells(lastrow + 3, cl).Text
                                    If forcedValue <> "NoFormula" Then
                                        ' Formula-driven columns accept only a single-cell paste
                                        ' whose content is a formula; any other combination aborts
                                        ' the whole paste.
                                        If goodRange.CellCount > 1 Then
                                            MdlCommonQDV.MsgBox(My.Resources.Resources.OnlyPasteOnSingleCell, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                                            Exit Sub
                                        ElseIf Not isFormula Then
                                            MdlCommonQDV.MsgBox(My.Resources.Resources.OnlyAllowedToPasteFormula, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                                            Exit Sub
                                        End If
                                        ' Triggers the copying of the formula down three row
                                        ' blocks after the paste.
                                        isCrackFormula = True
                                    End If
                                End If
                            Next
                        End If


                        ' Sheets that are not user sheets never receive borders from pasted
                        ' content.
                        If pasteType = PasteType.All AndAlso Not IsUserSheet(goodRange.Worksheet) Then pasteType = PasteType.AllExceptBorders

                        ' Every change below, including the factor, outline and formula
                        ' follow-ups, belongs to this one transaction until CommitTransaction or
                        ' RollBackTransaction.
                        Me.clUndo.BeginTransaction(My.Resources.Resources.General_Paste, GetPositionInfo(), False)

                        Try
                            ' The actual paste into the estimate sheet, using the pasteType that
                            ' may have been downgraded above.
                            clGuiConnector.PasteSpecial(goodRange, pasteType, pasteOperation, skipBlanks, transpose)

                            ' The value in cell O3 of the summary sheet selects between factor
                            ' recalculation and the cash-data check.
                            If wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("O3").Value = 2 Then
                                If goodRange.Worksheet.Cells("IV2").Text = "MATERIAL" OrElse goodRange.Worksheet.Cells("IV2").Text = "WORKFORCE" Then
                                    'Changing factors - Check for level of area (should never occur, because paste factors is disabled in InitGuiConnector)
                                    Dim discountCol As Integer = 0
                                    Dim factorPctCol As Integer = 0
                                    Dim newFactorCol As Integer = 0
                                    ' GetFactorColumns returns the column indices through its
                                    ' ByRef arguments.
                                    GetFactorColumns(wbView.ActiveWorksheet, discountCol, factorPctCol, newFactorCol)
                                    ' Factors are recalculated over the pasted rows only when the
                                    ' paste starts in the factor percentage column or the new
                                    ' factor column; the sheet is unprotected explicitly for this,
                                    ' as the note on protection explains.
                                    If (goodRange.Column = factorPctCol) Or (goodRange.Column = newFactorCol) Then
                                        wbView.ActiveWorksheet.Unprotect("")
                                        AssignFactors(wbView.ActiveWorksheet, True, goodRange.Row, goodRange.Row + goodRange.RowCount - 1)
                                        wbView.ActiveWorksheet.Protect("")
                                        ' The undo stack is reinitialized after this unprotected
                                        ' recalculation.
                                        clUndo.InitUndoStack()
                                    End If
                                End If
                            Else
                                If goodRange.Worksheet.Cells("IV2").Text = "CASHDATA" Then
                                    ' The pasted columns must include column 18, e.g. a paste
                                    ' starting at column 16 that is 4 columns wide covers 16 to 19
                                    ' and qualifies.
                                    If CBool(goodRange.Column <= 18 And goodRange.Column + goodRange.ColumnCount - 1 >= 18) Then
                                        For rr As Integer = goodRange.Row To goodRange.Row + goodRange.RowCount - 1
                                            ' The first pasted row with "FORMULA" in column 8
                                            ' flags the cash-data sheets for refresh, updates the
                                            ' ribbon once and stops the scan.
                                            If goodRange.Worksheet.Cells(rr, 8).Text = "FORMULA" Then
                                                estimate.MustReFreshCashDataSheets = True
                                                AdaptRibbon()
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If
                            End If

                            'Paste disturb outline and font => We must reset it
                            If isOutline Then
                                ' Outline levels are applied only after the user confirmed, even
                                ' though ApplyFonts runs for every outlined paste.
                                If confirmPasteOutline Then
                                    wbView.ActiveWorksheet.Unprotect("")
                                    ' Summary rows are placed above their detail rows, and outline
                                    ' display is switched on so the new grouping is visible.
                                    wbView.ActiveWorksheet.Outline.SummaryRow = SummaryRow.Above
                                    wbView.ActiveWorksheet.WindowInfo.DisplayOutline = True

                                    ' Row rw of the copy sheet maps to row rw of goodRange, since
                                    ' both begin at the top of the pasted block; the level comes
                                    ' from column 10.
                                    For rw As Integer = 0 To tempSheet.UsedRange.RowCount - 1
                                        goodRange(rw, 0).EntireRow.OutlineLevel = CInt(tempSheet.Cells(rw, 10).Value)
                                    Next
                                    wbView.ActiveWorksheet.Protect("")
                                    clUndo.InitUndoStack()
                                End If
                                ' Fonts of the pasted rows are reset because the paste disturbs
                                ' them.
                                ApplyFonts(Nothing, goodRange.Row, goodRange.Row + goodRange.RowCount - 1)
                                ' The formats come from the DataObject read at the start of Paste,
                                ' before the stripped copy was made.
                                Dim formats As String() = data.GetFormats()
                                ' Use a DataObject to avoid passing a custom object which would
                                ' make it more difficult to paste into other applications.  
                                ' DataObject objects are fairly easy to create.
                                Dim myDataObject As DataObject = New DataObject()
                                ' Copy the formats over to the new DataObject
                                For Each format As String In formats
                                    ' The Clipboard ID is valid within SpreadsheetGear only so do
                                    ' not copy it across.
                                    If format <> "SpreadsheetGearClipboardID" Then
                                        ' Each format is copied as-is except the one the loop
                                        ' excludes.
                                        myDataObject.SetData(format, data.GetData(format))
                                    End If
                                Next
                                ' Put the updated DataObject back on the Clipboard.
                                Clipboard.SetDataObject(myDataObject)


                            End If

                            ' The pasted formula is copied down the same column in three row
                            ' blocks so it matches the per-thousand and workforce coefficient
                            ' values of the Pct columns.
                            If isCrackFormula Then
                                'Déplace la formule copiée pour la faire correspondre avec le pour/mille et le coef MOD des colonnes XXXPct
                                clGuiConnector.commandLauncher.ExcelCopy(goodRange)

                                With goodRange.Worksheet
                                    'determination des indices de colonnes et de lignes
                                    Dim nbOfRows As Integer = estimate.GetNbOfRows(goodRange.Worksheet)
                                    Dim pasteCol As Integer = goodRange.Column
                                    Dim startrow As Integer = 11
                                    Dim stoprow As Integer = startrow + nbOfRows

                                    ' The Finally below re-protects the sheet even if a paste
                                    ' throws, and the exception then reaches the Catch that rolls
                                    ' the transaction back.
                                    .Unprotect("")
                                    Try
                                        If forcedValue = "FormulaInTotal" Then
                                            stoprow = stoprow + 1
                                        End If

                                        ' Only formulas are pasted, taken from the ExcelCopy of
                                        ' goodRange above, into the single pasted column.
                                        clGuiConnector.commandLauncher.ExcelPasteSpecial(.Cells(startrow, pasteCol, stoprow, pasteCol), PasteType.Formulas, PasteOperation.None, False, False)

                                        startrow += nbOfRows + 3
                                        stoprow += nbOfRows + 3
                                        clGuiConnector.commandLauncher.ExcelPasteSpecial(.Cells(startrow, pasteCol, stoprow, pasteCol), PasteType.Formulas, PasteOperation.None, False, False)

                                        startrow += nbOfRows + 3
                                        stoprow += nbOfRows + 3
                                        clGuiConnector.commandLauncher.ExcelPasteSpecial(.Cells(startrow, pasteCol, stoprow, pasteCol), PasteType.Formulas, PasteOperation.None, False, False)
                                        If forcedValue = "SumInTotal" Then
                                            ' "SumInTotal" only sets a flag here and leaves the
                                            ' outline and formula check to other code.
                                            MustCheckOutlineAndFormulas = True
                                        End If
                                    Finally
                                        .Protect("")
                                    End Try
                                End With
                            End If


                            'Commit transaction
                            Me.clUndo.CommitTransaction()

                        Catch ex As Exception
                            ' Errors in the applied paste are shown to the user. The
                            ' transaction is rolled back, and the editing state is not set.
                            Me.clUndo.RollBackTransaction()
                            ' After the rollback, the error is reported and Paste leaves without
                            ' marking the sheet as being edited.
                            MyError(ex)
                            Exit Sub
                        End Try

                        ' Reached only after a committed transaction.
                        SetCurrentlyEditingIfUserSheet()


                    End If

                Else 'Not cells allowed, multiple area or single area non editable-> Paste value

                    ' Only the first column returned by GetFactorColumns is used on this path; the
                    ' other two values are discarded.
                    Dim overhead_priceCoeffCol As Integer = -1
                    Dim activeSheet As IWorksheet = wbView.ActiveWorksheet
                    Dim sidrow As Integer = 0
                    Dim locrow As Integer = 0
                    GetFactorColumns(activeSheet, overhead_priceCoeffCol, sidrow, locrow)

                    ' The active column counts as a coefficient column if it is the price
                    ' coefficient column or if its row 7 header maps to one of four coefficient
                    ' hard column names.
                    Dim isCoeffFactor As Boolean = wbView.ActiveCell.Column = overhead_priceCoeffCol
                    If Not isCoeffFactor Then
                        Dim ivar As String
                        ' The text in row 7 of the active column is the key looked up in VarCols.
                        ivar = wbView.ActiveWorksheet.Cells(7, wbView.ActiveCell.Column).Text
                        If VarCols.ContainsKey(ivar) Then
                            Dim iiVar As String = VarCols(ivar).HardColumnName
                            If iiVar = "CoefficientMT" OrElse iiVar = "CoefficientMTPct" OrElse iiVar = "CoefficientWF" OrElse iiVar = "CoefficientWFPct" Then
                                isCoeffFactor = True
                            End If
                        End If
                    End If

                    ' The clipboard text is evaluated at the selection's position, and
                    ' isCoeffFactor is passed on for coefficient columns.
                    Dim data As ClipBoardData = MyWbkViewUtility.EvaluateClipBoardText(Nothing, wbView.RangeSelection.Row, wbView.RangeSelection.Column, isCoeffFactor)
                    ' Exactly one value is accepted, e.g. a 2-row by 1-column clipboard is
                    ' refused.
                    If data.NbRows <> 1 Or data.NbCols <> 1 Then
                        MdlCommonQDV.MsgBox(My.Resources.Resources.Overhead_Msg_PasteOnlySingleCell, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Exit Sub
                    End If

                    ' Several rows are allowed, but only inside one area and one column; the same
                    ' value is written to each row.
                    If wbView.RangeSelection.AreaCount > 1 Or wbView.RangeSelection.ColumnCount > 1 Then
                        MdlCommonQDV.MsgBox(My.Resources.Resources.Overhead_Msg_PasteOnlyInSingleColumn, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Exit Sub
                    End If

                    ' LockedDefined is False when the selection mixes locked and unlocked cells,
                    ' and that is refused just like a fully locked selection.
                    If wbView.RangeSelection.LockedDefined = False Or wbView.RangeSelection.Locked Then
                        MdlCommonQDV.MsgBox(My.Resources.Resources.Overhead_Msg_PasteNotPossibleOnLockedCells, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Exit Sub
                    End If

                    ' Unlike the first path, this transaction does not pass the third argument, so
                    ' its default applies.
                    Me.clUndo.BeginTransaction(My.Resources.Resources.General_Paste, GetPositionInfo())
                    Dim doCommitTransaction As Boolean = False
                    Try
                        For rw As Integer = wbView.RangeSelection.Row To wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1

                            Dim reinitialize As Boolean = False
                            ' The single clipboard value is reused for every selected row.
                            Dim newValue As String = data.Values(0, 0)
                            Dim actionKey As Boolean = False

                            ' Autofill may only be triggered for the first row, and only when the
                            ' editing options do not prevent it; reinitialize comes back by
                            ' reference.
                            EndEdit(wbView.ActiveWorksheet, rw, wbView.RangeSelection.Column, newValue, reinitialize, rw = wbView.RangeSelection.Row AndAlso Not estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.preventAutofillGrid), actionKey)

                            If reinitialize Then
                                Exit For
                            End If

                            ' Marks that at least one row went through EndEdit, which decides
                            ' between commit and rollback.
                            doCommitTransaction = True

                        Next rw

                        ' If no row was applied, for example because the first row asked to
                        ' reinitialize, the transaction is rolled back instead of committed.
                        If doCommitTransaction Then
                            clUndo.CommitTransaction()
                        Else
                            clUndo.RollBackTransaction()
                        End If

                    Catch ex As Exception
                        ' When some rows were already written before the error, the transaction is
                        ' committed and then undone to revert them, and the undo stack is reset.
                        If doCommitTransaction Then
                            clUndo.CommitTransaction()
                            clUndo.Undo()
                            clUndo.InitUndoStack()
                        Else
                            clUndo.RollBackTransaction()
                        End If
                        MyError(ex)
                    End Try
                End If

            Catch ex As Exception
                ' Errors from the checks or the throwaway paste are reported here, with no
                ' transaction to undo.
                MyError(ex)
            Finally
                ' Runs on every exit, including the many early Exit Sub statements, so the
                ' throwaway workbook view is always disposed.
                If tempWbkView IsNot Nothing Then tempWbkView.Dispose()
            End Try

        End Sub

        ''' <summary>
        ''' Rebuilds Currencies from column 0 of the currency sheet, starting at row 11, over the
        ''' number of rows reported by GetNbOfRows.
        ''' </summary>
        Private Sub CreateCurrencyList()

            ' A new list replaces the old one on each call, so if the currency sheet is missing
            ' the list stays empty.
            Currencies = New List(Of String)

            Dim wsh As IWorksheet = wbView.ActiveWorkbook.Worksheets(TabNameCurrency)
            If wsh IsNot Nothing Then

                ' With 5 rows reported, rows 11 to 15 are read; with 0 rows the loop does not run.
                For rw As Integer = 11 To 11 + estimate.GetNbOfRows(wsh) - 1
                    Dim c As String = wsh.Cells(rw, 0).Text
                    ' Blank cells are skipped, and duplicate currency texts are kept.
                    If c <> "" Then Currencies.Add(c)
                Next

                'Sorting is useful when consistency checks occur
                Currencies.Sort()
            End If

        End Sub

    End Class

End Namespace
