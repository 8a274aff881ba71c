Imports System.Text
Imports LorsaTro.Common

Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.Shapes
Imports MelneRia


Namespace Quick_Devis.NET

Partial Public Class clOverhead

    Private Sub StoreValuesAndFactorsOfOldMode()
        ' O8 on the summary sheet holds the coefficient mode being left: 2 relative, 3 fixed, 4
        ' mixed. Any other value stores only the ID column.
        Dim OldCoefficientMode As Integer = CInt(wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("O8").Value)
        Dim sheet As IWorksheet = Nothing

        For Each sheet In wbView.ActiveWorkbook.Sheets
            ' Only MATERIAL and WORKFORCE sheets whose IK1 is 2 keep old factors. With a count of
            ' 0, none of the row loops run.
            If (sheet.Range("IV2").MergeArea.Text = "MATERIAL" Or sheet.Range("IV2").MergeArea.Text = "WORKFORCE") AndAlso sheet.Range("IK1").Value = 2 Then
                Dim row, Col1 As Integer
                Dim Col2 As Integer
                Dim Col3 As Integer
                Col1 = 0 : Col2 = 0 : Col3 = 0
                Dim CoefficientsCount As Integer = estimate.GetNbOfRows(sheet)
                GetFactorColumns(sheet, Col1, Col2, Col3)
                ' Writes to the hidden columns need the sheet unprotected. It is protected again
                ' after the last column is written.
                sheet.Unprotect("")
                'the old values are stored in the hidden columns (not displayed never)
                For row = 11 To 10 + CoefficientsCount
                    ' Range(row, col) counts rows from zero and the A1 address counts from one, so
                    ' "ID" & (row + 1) is the same physical row as the row being read. This copy
                    ' runs for every coefficient mode before the mode-specific columns are
                    ' written.
                    sheet.Range("ID" & Format(row + 1, "0")).Value = sheet.Range(row, Col3).Value       'old value is not able to store :( , works for fields only
                Next row
                Select Case OldCoefficientMode
                    Case 2 'relative
                        For row = 11 To 10 + CoefficientsCount
                            ' The IL column decides which factor column is saved: ABSOLUTE saves
                            ' Col3, RELATIVE saves Col2, and anything else stores 0 and "NO".
                            Select Case sheet.Range("IL" & Format(row + 1, "0")).Text
                                Case "ABSOLUTE"
                                    ' A formula is saved with a leading space so the stored text
                                    ' does not begin with "="; a plain value is copied as it is.
                                    If Left$(sheet.Range(row, Col3).Formula & " ", 1) = "=" Then sheet.Range("IF" & Format(row + 1, "0")).Value = " " & sheet.Range(row, Col3).Formula Else sheet.Range("IF" & Format(row + 1, "0")).Value = sheet.Range(row, Col3).Value
                                    sheet.Range("IG" & Format(row + 1, "0")).Value = "ABSOLUTE"
                                Case "RELATIVE"
                                    If Left$(sheet.Range(row, Col2).Formula & " ", 1) = "=" Then sheet.Range("IF" & Format(row + 1, "0")).Value = " " & sheet.Range(row, Col2).Formula Else sheet.Range("IF" & Format(row + 1, "0")).Value = sheet.Range(row, Col2).Value
                                    sheet.Range("IG" & Format(row + 1, "0")).Value = "RELATIVE"
                                Case Else       'NONE, ""
                                    sheet.Range("IF" & Format(row + 1, "0")).Value = 0
                                    sheet.Range("IG" & Format(row + 1, "0")).Value = "NO"
                            End Select
                        Next row
                    Case 3  'fixed
                        For row = 11 To 10 + CoefficientsCount
                            ' Fixed mode keeps only the value in IH, never the formula.
                            sheet.Range("IH" & Format(row + 1, "0")).Value = sheet.Range(row, Col3).Value
                        Next row
                    Case 4  'mixed
                        For row = 11 To 10 + CoefficientsCount
                            ' Mixed mode keeps formulas in II, space-prefixed like the relative
                            ' case.
                            If Left$(sheet.Range(row, Col3).Formula & " ", 1) = "=" Then sheet.Range("II" & Format(row + 1, "0")).Value = " " & sheet.Range(row, Col3).Formula Else sheet.Range("II" & Format(row + 1, "0")).Value = sheet.Range(row, Col3).Value
                        Next row
                End Select
                sheet.Protect("")
            End If
        Next sheet
    End Sub
    Private Function WarnOnLeavingFundingsOfSP(ByVal Sheet As IWorksheet) As Boolean
        'returns TRUE if nothing at all is to be delete (everything was ok)

        'if there are more than one Calculatetd Funding (because of an SP overhead) present in the estimate then warn against possible loss of those calculation factors
        WarnOnLeavingFundingsOfSP = True
        ' The warning is shown only when O3 on the summary sheet is above 1 and this sheet's IK1
        ' is 1. No is the default button, so pressing Enter returns False.
        If wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("O3").Value > 1 AndAlso Sheet.Range("IK1").Value = 1 Then
            If MsgBox(String.Format(My.Resources.Resources.Overhead_Msg_AllFactorsMayBeLost, vbCrLf & vbCrLf), vbYesNo + vbExclamation + vbDefaultButton2, My.Resources.Resources.Overhead_Msg_FactorsMayBeLost, MsgBoxResult.Yes) <> vbYes Then WarnOnLeavingFundingsOfSP = False
        End If
    End Function
    ''' <summary>
    ''' Switches a sheet into or out of edit mode (EditMode False means non-edit mode, where only
    ''' profile-editable cells open). Ending runs the consistency check and stores the data. The
    ''' result is False only when that check rolls back.
    ''' </summary>
    Private Function StartEditEndEdit(ByVal Sheet As IWorksheet, ByVal StartEdit As Boolean, Optional EditMode As Boolean = True, Optional ShowMessages As Boolean = True) As Boolean
        Dim Success As Boolean = True
        Dim consistenz As Integer = 0
        Dim OverallError As New QDAPI.Estimate.OverheadErrorData

        'consistenz values
        '0 = ok
        '1 = neither the content of the sheet nor the variables have been changed, so the succedding AdaptRibbon can even be skipped 
        '2 = error, can't switch off any edit mode (even in element consistency check)
        '3 = changed in OverheadHandle (in some follow-up procedure) but no error

        If StartEdit = False Then Me.frmEstimate.WriteGlobalVars(True, True) 'not really necessary but greater consistency! ...important for master proc UpdateFromDrag (UFD)
        ' User sheets only switch protection and state flags; no check or store runs for them.
        If IsUserSheet(Sheet) Then
            If EditMode Then
                If StartEdit Then
                    CurrentlyEditing = True
                    CurrentSheet = Sheet
                    Sheet.Unprotect("")
                Else
                    CurrentlyEditing = False
                    CurrentSheet = Nothing
                    Sheet.Protect("")
                End If
                If Not AutoEnterEditMode Then ShowHideInUserColumns(False, False)
                AdaptRibbon()
            End If
            Return Success
        Else
            Select Case Sheet.Cells("IV2").Text
                Case "CUSTOM COLUMNS"
                    'CustomColumns adjusting
                    If EditMode Then
                        If StartEdit Then
                            CurrentlyEditing = True
                            CurrentSheet = Sheet
                        Else
                            CurrentlyEditing = False
                            CurrentSheet = Nothing
                        End If
                        If Not AutoEnterEditMode And EditMode Then ShowHideInUserColumns(False, False)
                        AdaptRibbon()
                    End If
                    Return Success

                Case "SUMMARY"
                    If StartEdit Then
                        CurrentlyEditing = EditMode      'das ist irreführend, wenn true dann geht es um den editierenden main sheet Zustand, keine true wird Zelle für Zelle im Code gesetzt, da unterscheidung zwischen Locked-Format und Background-Format besteht und im Unprotected State man sich nicht auf Locked=True verlassen kann!
                        CurrentlyEditingNonEdit = Not EditMode      'user may start the non editing on the main sheet by StartNonEdit
                        CurrentSheet = Sheet
                    Else
                        CurrentlyEditing = False
                        CurrentlyEditingNonEdit = False
                        CurrentSheet = Nothing
                    End If
                    Sheet.Unprotect("")
                    ' A cell is unlocked only when editing starts, and in non-edit mode only if
                    ' the sheet profile is editable. The same rule applies to Q3, IV5 and IV6.
                    Sheet.Cells("O3").Locked = Not StartEdit OrElse (Not EditMode AndAlso Not frmEstimate.clUserProfile.GetSheetProfile(Sheet, False).Editable)      'locked=false im StartEdit=True Fall, sowie EditMode=False Fall, die sind Conditions damit amn die Zelle was eingeben darf, und der Background lila wird
                    Sheet.Cells("Q3").Locked = Not StartEdit OrElse (Not EditMode AndAlso Not frmEstimate.clUserProfile.GetSheetProfile(Sheet, False).Editable)
                    Sheet.Protect("")
                    If Not AutoEnterEditMode And EditMode Then ShowHideInUserColumns(False, False)
                    AdaptRibbon()
                    Return Success

                Case "LIST BOX"
                    ' An empty IV5 does not return here, so a list box without a linked shape
                    ' falls through to the IsSheetEditable path below and is handled like a table
                    ' sheet.
                    If Sheet.Cells("IV5").Text = "" Then
                        'for the list box we make it editable only if a shape is attached to it
                    Else
                        If StartEdit Then
                            CurrentlyEditing = EditMode      'das ist irreführend, wenn true dann geht es um den editierenden main sheet Zustand, keine true wird Zelle für Zelle im Code gesetzt, da unterscheidung zwischen Locked-Format und Background-Format besteht und im Unprotected State man sich nicht auf Locked=True verlassen kann!
                            CurrentlyEditingNonEdit = Not EditMode      'user may start the non editing on the main sheet by StartNonEdit
                            CurrentSheet = Sheet
                        Else
                            CurrentlyEditing = False
                            CurrentlyEditingNonEdit = False
                            CurrentSheet = Nothing
                        End If
                        If Not AutoEnterEditMode And EditMode Then ShowHideInUserColumns(False, False)
                        AdaptRibbon()
                        Return Success
                    End If
                Case "CASHDATA"
                    If StartEdit Then
                        CurrentlyEditing = EditMode 'das ist irreführend, wenn true dann geht es um den editierenden main sheet Zustand, keine true wird Zelle für Zelle im Code gesetzt, da unterscheidung zwischen Locked-Format und Background-Format besteht und im Unprotected State man sich nicht auf Locked=True verlassen kann!
                        CurrentlyEditingNonEdit = Not EditMode      'user may start the non editing on the main sheet by StartNonEdit
                        CurrentSheet = Sheet
                    Else
                        CurrentlyEditing = False
                        CurrentlyEditingNonEdit = False
                        CurrentSheet = Nothing
                    End If
                    Dim AddMonthBox As IShape = frmEstimate.EstimateCalc.GetControlShapeByName(Sheet, "AddMonthBox")
                    Dim OptionCheckBox As IShape = frmEstimate.EstimateCalc.GetControlShapeByName(Sheet, "OptionCheckBox")

                    Sheet.Unprotect("")
                    ' The controls are relinked to IV5 and IV6 while the sheet is unprotected, and
                    ' those cells follow the same lock rule as O3.
                    AddMonthBox.ControlFormat.LinkedCell = "IV5"
                    OptionCheckBox.ControlFormat.LinkedCell = "IV6"

                    Sheet.Cells("IV5").Locked = Not StartEdit OrElse (Not EditMode AndAlso Not frmEstimate.clUserProfile.GetSheetProfile(Sheet, False).Editable)      'locked=false im StartEdit=True Fall, sowie EditMode=False Fall, die sind Conditions damit amn die Zelle was eingeben darf, und der Background lila wird
                    Sheet.Cells("IV6").Locked = Not StartEdit OrElse (Not EditMode AndAlso Not frmEstimate.clUserProfile.GetSheetProfile(Sheet, False).Editable)
                    Sheet.Protect("")
                    If Not AutoEnterEditMode And EditMode Then ShowHideInUserColumns(False, False)
                    AdaptRibbon()
                    HideShowDependingOnValues(Sheet, False, True)
                    Return Success
            End Select
            If IsSheetEditable(Sheet) Then

                'For my sheets only onward
                Dim CoefficientsCount As Integer
                Dim Col1, Col2, Col3 As Integer
                Dim LastRow As Integer
                Dim FirstRow As Integer
                CoefficientsCount = estimate.GetNbOfRows(Sheet)
                ' These start at -1, which no column index from 0 to 255 equals, so a factor
                ' column that GetFactorColumns leaves unset never matches in the loop below.
                Col1 = -1
                Col2 = -1
                Col3 = -1
                GetFactorColumns(Sheet, Col1, Col2, Col3)
                LastRow = QDAPI.Estimate.GetLastRow(Sheet)
                ' The CAN EDIT markers sit in FirstRow. Column names are read from LastRow + 9, or
                ' for WBS from row 7 with the entity of a free field from row 8.
                FirstRow = LastRow + 2
                If StartEdit Then
                    SheetEdited = False
                    Dim ScrollRowCAN_Row As Integer = 0
                    Dim ScrollRow As Integer = 0          'used for scrolling

                    Select Case Sheet.Cells("IV2").Text
                        ' Coefficient, result, catstatcust, price and factor columns are opened
                        ' from ScrollRow, and other columns from ScrollRowCAN_Row. On a default
                        ' sheet, for example, a price column is coloured from row 11 and a text
                        ' column from row 12.
                        Case "CURRENCIES" : ScrollRowCAN_Row = 11 : ScrollRow = 11
                        Case "PLANNER" : ScrollRowCAN_Row = 14 : ScrollRow = 14
                        Case Else : ScrollRowCAN_Row = 12 : ScrollRow = 11
                    End Select

                    Sheet.Unprotect("")
                    ' BeginUpdate is paired with EndUpdate in the Finally, and the sheet is
                    ' protected again there even if colouring throws.
                    Sheet.WorkbookSet.BeginUpdate()
                    Try
                        Dim Fill As Boolean = False

                        For Col = 0 To 255
                            If Sheet.Range(FirstRow, Col).Text = "CAN EDIT" Then
                                'find out column kind and call for output of formats
                                Dim Name As String = ""
                                Dim Entity As String = ""
                                Dim Adding As String = ""
                                If Sheet.Cells("IV2").Text = "WBS" Then
                                    Name = Sheet.Cells(7, Col).Text
                                    Entity = If(Name = "#FreeField#", Sheet.Cells(8, Col).Text, "")
                                    Adding = ""
                                Else
                                    Name = Sheet.Cells(LastRow + 9, Col).Text
                                End If
                                ' In non-edit mode, only columns whose column profile is editable
                                ' are opened.
                                If EditMode OrElse OverheadUtilities.GetColumnProfile(estimate, Sheet, Name, Entity, Adding, Col).Editable Then
                                    Dim ScrollRowSpecial As Integer = ScrollRowCAN_Row

                                    Dim ColumnKind As QDAPI.Estimate.SortOfColumn = estimate.GetColumnKind(Sheet, Col)
                                    If ColumnKind = QDAPI.Estimate.SortOfColumn.coefficient OrElse
                                       ColumnKind = QDAPI.Estimate.SortOfColumn.result OrElse
                                       ColumnKind = QDAPI.Estimate.SortOfColumn.catstatcust OrElse
                                       ColumnKind = QDAPI.Estimate.SortOfColumn.price OrElse
                                       Col = Col1 OrElse Col = Col2 OrElse Col = Col3 Then
                                        ScrollRowSpecial = ScrollRow
                                    End If

                                    Select Case Sheet.Cells("IV2").Text
                                        Case "MANUFACTURERS", "FAMILIES", "SUPPLIERS", "USER DEFINED FIELDS"
                                            ScrollRowSpecial = ScrollRow
                                    End Select

                                    ' The end row is capped at 2510. With 5 coefficients the
                                    ' colouring ends at row 15; with 3000 coefficients it still
                                    ' ends at row 2510.
                                    Sheet.Range(ScrollRowSpecial, Col, Math.Min(10 + CoefficientsCount, 2510), Col).Interior.ColorIndex = 34
                                    Sheet.Range(ScrollRowSpecial, Col, Math.Min(10 + CoefficientsCount, 2510), Col).Locked = False
                                    Fill = True

                                    Select Case Sheet.Cells("IV2").Text
                                        Case "MATERIAL", "WORKFORCE", "TIMEFRAMEM", "TIMEFRAMEW", "LIST BOX"
                                            If estimate.GetColumnKind(Sheet, Col) = QDAPI.Estimate.SortOfColumn.price Then
                                                For coeffrow = ScrollRowSpecial To Math.Min(10 + CoefficientsCount, 2510)
                                                    ' Header rows in price columns stay locked and get
                                                    ' colour index -2 even inside an opened column.
                                                    If estimate.RowIsAHeaderRow(Sheet, coeffrow) Then
                                                        Sheet.Range(coeffrow, Col).Interior.ColorIndex = -2
                                                        Sheet.Range(coeffrow, Col).Locked = True
                                                    End If
                                                Next coeffrow
                                            End If
                                    End Select
                                End If
                            End If
                        Next Col

                        If EditMode Then         'warum sind diese Zellen nicht schon ohne PW unlocked?
                            Select Case Sheet.Cells("IV2").Text
                                Case "MATERIAL", "WORKFORCE", "TIMEFRAMEM", "TIMEFRAMEW"
                                    Sheet.Cells("IK1").Locked = False      'die kann man passwortless machen? so
                            End Select
                            ' Rows 4 to 6 are zero-based here, which are sheet rows 5 to 7.
                            Sheet.Cells(4, 0, 6, 255).Locked = False    'irgendwo wird in unserem 4Splitpanensheet Splitposition from 5 to 4 drifting

                            'split re-adaption
                            If Sheet.WindowInfo.Panes.Count = 4 Then
                                Select Case Sheet.WindowInfo.SplitRows
                                    Case 10, 12
                                        Dim ScrollRowPane3 As Integer = Sheet.WindowInfo.Panes(3).ScrollRow
                                        Dim ScrollColPane3 As Integer = Sheet.WindowInfo.Panes(3).ScrollColumn
                                        Dim prevRangeSelection As IRange = wbView.RangeSelection
                                        Dim PositionHaveToBe As Integer = Sheet.WindowInfo.SplitColumns
                                        Sheet.WindowInfo.FreezePanes = False
                                        wbView.RangeSelection = Sheet.Cells(7, PositionHaveToBe)
                                        Sheet.WindowInfo.FreezePanes = True
                                        wbView.RangeSelection = prevRangeSelection

                                        Sheet.WindowInfo.Panes(3).ScrollRow = ScrollRowPane3
                                        Sheet.WindowInfo.Panes(3).ScrollColumn = ScrollColPane3
                                End Select
                            End If
                            Sheet.Cells("8:10").EntireRow.Hidden = False
                            Sheet.Cells("8:9").EntireRow.AutoFit()
                            Sheet.Cells("A2").Locked = False        'WBS
                        End If

                        If Sheet.Cells("IV2").Text = "PLANNER" Then
                            If EditMode Then
                                ' In edit mode rows 10 to 11 are opened; in non-edit mode only row
                                ' 11, and only when the sheet profile is editable.
                                Sheet.Cells(10, 3, 11, 200).Locked = False
                                Sheet.Cells(10, 3, 11, 200).Interior.ColorIndex = 34
                                Fill = True
                            Else
                                If frmEstimate.clUserProfile.GetSheetProfile(Sheet, False).Editable Then
                                    Sheet.Cells(11, 3, 11, 200).Locked = False
                                    Sheet.Cells(11, 3, 11, 200).Interior.ColorIndex = 34
                                    Fill = True
                                End If
                            End If
                        End If

                        ' Edit mode always claims the sheet and clears the non-edit flag.
                        If EditMode Then
                            DisplayRedBordersForEditables(Sheet, True)
                            CurrentlyEditing = True     'es handelt sich um den MainSheet Zustand "currentlyediting = true"
                            CurrentSheet = Sheet
                            CurrentlyEditingNonEdit = False
                            HideShowDependingOnValues(Sheet, False, True)
                        Else
                            ' In non-edit mode the sheet counts as being worked on only if at
                            ' least one cell was opened. Otherwise the state flags are left
                            ' unchanged.
                            If Fill Then
                                CurrentlyEditingNonEdit = True
                                CurrentSheet = Sheet
                                HideShowDependingOnValues(Sheet, False, False)
                            End If
                        End If

                    Finally
                        Sheet.WorkbookSet.EndUpdate()
                        Sheet.Protect("")
                    End Try
                Else
                    ' The transaction is committed only after a passing check and is rolled back
                    ' on a failed check or an exception.
                    estimate.BeginTransaction("clOverhead3", False)
                    Sheet.WorkbookSet.BeginUpdate()         'muss hier bleiben! Da die Checks manchmal lange dauern
                    Sheet.Unprotect("")
                    Try
                        stopWatch = Stopwatch.StartNew()
                        PlausibilityCorrections()

                        If MustCheckOutlineAndFormulas Then
                            Dim NestedOutlineSheet As IWorksheet = Nothing      'Ausserdem dürfen bei Formeln die (Deklaration und die Übergabe)
                            ImplementFormulasForNestedOutlines(NestedOutlineSheet)
                        End If
                        'so goes on the side importance of these sheets, like PLANNER, EstimateCurrency, WBS that has to fresh the content
                        consistenz = estimate.OverheadVerifyAndStore(Sheet.Workbook, OverallError, False, True)  '----> consistency check executed (CheckStoreOverhead called for every table

                        frmEstimate.WriteGlobalVars(True, True) '----> write internal structures
                        ' Only 0 and 1 commit the transaction. Any other value, including 3, rolls
                        ' back and makes the function return False.
                        If consistenz < 2 Then              'consistenz error
                            estimate.CommitTransaction(False, True)
                            'check if all referenced overhead rows and column still exist
                            estimate.OverheadVerifyReferencedAreas(True)

                            'check referenced names and currencies
                            Dim additionalElements As Dictionary(Of String, List(Of String)) = estimate.CheckKindIDsAndCurrencies(True, "", Nothing, Sheet, Nothing)
                            frmEstimate.EstimateCalc.ShowMissingList(additionalElements, estimate, Nothing)     'to unize the creation of missing parts see ShowMessageModule with messagekindsList()

                            Sheet.Unprotect("")
                            estimate.MustReloadOverheadCosts = True      'is meant for not syncing with online dat in the OverheadLoad procedure
                            estimate.MustReloadOverheadSelling = True
                            If Sheet.Cells("IV2").Text = "CURRENCIES" Then CreateCurrencyList()
                            If Sheet.Cells("IV2").Text = "WBS" Then
                                estimate.LoadWBSSheet()
                                HandleThumbNails()
                            End If
                        Else
                            Success = False
                            estimate.RollbackTransaction(False)
                        End If

                        Sheet.Unprotect("")
                        AssignFactors(Sheet, False, 0, 0)

                        ' Ending locks and resets every CAN EDIT column from row 11 to 10 + count,
                        ' without the 2510 cap and whatever row that column was opened from.
                        For Col = 0 To 255
                            If Sheet.Range(FirstRow, Col).Text = "CAN EDIT" Then
                                Sheet.Range(11, Col, 10 + CoefficientsCount, Col).Interior.ColorIndex = -2
                                Sheet.Range(11, Col, 10 + CoefficientsCount, Col).Locked = True
                            End If
                        Next Col

                        Select Case Sheet.Cells("IV2").Text
                            Case "MATERIAL", "WORKFORCE", "TIMEFRAMEM", "TIMEFRAMEW"
                                Sheet.Cells("IK1").Locked = True      'die kann man passwortless machen? so
                        End Select
                        Sheet.Cells(4, 0, 6, 255).Locked = True
                        Sheet.Cells("8:10").EntireRow.Hidden = True
                        Sheet.Cells("A2").Locked = True      'WBS

                        If Sheet.Cells("IV2").Text = "PLANNER" Then
                            Sheet.Cells(10, 3, 11, 200).Locked = True
                            ' The planner cells take the background of cell (10, 250) rather than
                            ' a fixed colour index.
                            Sheet.Cells(10, 3, 11, 200).Interior.Color = Sheet.Cells(10, 250).Interior.Color
                            estimate.MustReFreshCashDataSheets = True
                        End If

                        If Sheet.Cells("IV2").Text = "TIMEFRAMEM" Or Sheet.Cells("IV2").Text = "TIMEFRAMEW" Then
                            estimate.MustReFreshCashDataSheets = True       'is covered in the store procedures
                        End If
                        Sheet.Unprotect("")
                        DisplayRedBordersForEditables(Sheet, False)

                        CurrentlyEditing = False     'es handelt sich um den MainSheet Zustand "currentlyediting = false", false wird Zelle für Zelle im Code gesetzt, da unterscheidung zwischen Locked-Format und Background-Format besteht und im Unprotected State man sich nicht auf Locked=True verlassen kann!
                        CurrentSheet = Nothing
                        CurrentlyEditingNonEdit = False
                        HideShowDependingOnValues(Sheet, False, False)
                        Sheet.Protect("")

                        If estimate.mustrecord Then         'also if DB-Updates required, not for Sorting, no DB Up
                            OverHeadChanged()
                        End If
                        ' SheetEdited is reset when editing starts, so duplicates are rebuilt only
                        ' if something set it during this edit.
                        If SheetEdited Then
                            HandleDuplicateSheets(Sheet)
                        End If
                    Catch ex As Exception
                        estimate.RollbackTransaction(False)
                        MyError(ex, True)
                    Finally
                        Sheet.Protect("")
                        ' EndUpdate has its own Try so an error there does not escape the Finally.
                        Try
                            Sheet.WorkbookSet.EndUpdate()
                        Catch ex As Exception
                            'nothing to do
                        End Try
                    End Try
                    ' Tables are reloaded after ending edit, whether the check passed or not.
                    Initialize(False)     'load of tables
                End If
                ' The error cell is shown only once, because SkipConsistencyCheck is set here and
                ' not cleared in this class. A very hidden sheet gets a message instead of being
                ' selected.
                If consistenz = 2 AndAlso Not SkipConsistencyCheck Then
                    Dim ExecuteError As Boolean = True
                    If wbView.ActiveWorkbook.Sheets(OverallError.sheet).Visible = SheetVisibility.Hidden Then
                        wbView.ActiveWorkbook.Sheets(OverallError.sheet).Visible = SheetVisibility.Visible
                    ElseIf wbView.ActiveWorkbook.Sheets(OverallError.sheet).Visible = SheetVisibility.VeryHidden Then
                        MsgBox(String.Format(My.Resources.Resources.ErrorInVeryHiddenSheet, OverallError.sheet), MsgBoxStyle.Critical, "", Nothing)
                        ExecuteError = False
                    End If
                    If ExecuteError Then
                        wbView.ActiveWorkbook.Sheets(OverallError.sheet).Select()
                        wbView.RangeSelection = wbView.ActiveWorksheet.Cells(OverallError.row, OverallError.col)
                    End If
                    ' The message key is built from the error number, so ErrNumber 5 reads the
                    ' resource "Overhead_Msg_5".
                    Dim ValueStr As String = My.Resources.Resources.ResourceManager.GetString("Overhead_Msg_" & OverallError.ErrNumber.ToString, My.Resources.Resources.Culture)
                    If ShowMessages Then MsgBox(ValueStr, vbExclamation, My.Resources.Resources.General_Error, Nothing)
                    SkipConsistencyCheck = True
                End If
                Sheet.Unprotect("")     'exception es kommt Fehler eines Workbooks ist protected, folgt dann auf initialize
                ' Coefficient columns are repainted after both starting and ending edit.
                PaintCoefficientsColumns(Sheet, CoefficientsCount, 0, 0)
                Sheet.Protect("")

                If Not AutoEnterEditMode Then ShowHideInUserColumns(False, False)
                AdaptRibbon()

                If Sheet.Cells("IV2").Text = "CURRENCIES" Then
                    Dim UpdateCurrencyRates As IShape = Sheet.Shapes("UpdateCurrencyRates")
                    ' The button shows only while C13 is unlocked, which means while the
                    ' currencies sheet is open for editing.
                    If Not UpdateCurrencyRates Is Nothing Then UpdateCurrencyRates.Visible = Not Sheet.Cells("C13").Locked
                End If
            End If
        End If
        Return Success
    End Function
    ''' <summary>
    ''' Only list box sheets have duplicates. With a name in B9 and A10 True, the sheets named in
    ''' B10 are removed and created again; otherwise all duplicates are removed.
    ''' </summary>
    Friend Sub HandleDuplicateSheets(ByVal Sheet As IWorksheet)
        If Sheet.Cells("IV2").Text = "LIST BOX" Then
            If Sheet.Cells("B9").Text <> "" AndAlso Sheet.Cells("A10").Value = True Then
                ' Splitting "North,South" gives two names. An empty B10 gives a list with one
                ' empty name, not an empty list.
                Dim arrDuplicates As List(Of String) = Sheet.Cells("B10").Text.Split(",").ToList
                RemoveDuplicateSheets(Sheet.Cells("IV4").Text, arrDuplicates)
                DuplicateSheets(Sheet, Sheet.Cells("B9").Text, arrDuplicates)
                estimate.MustReloadOverheadCosts = True
            Else
                RemoveDuplicateSheets(Sheet.Cells("IV4").Text, New List(Of String))
            End If
        End If
    End Sub
    ''' <summary>
    ''' This acts only while a sheet is being edited. A Nothing sheet falls back to CurrentSheet,
    ''' and because the parameter is ByRef the caller's variable receives that sheet.
    ''' </summary>
    Private Sub ImplementFormulasForNestedOutlines(Optional ByRef Sheet As IWorksheet = Nothing)
        ' durchläuft alle Mengenspalten formula bearbeitung(prüfen ob Outliner oder Formula Behandlung vorhanden ist)
        If CurrentlyEditing Or CurrentlyEditingNonEdit Then
            If IsNothing(Sheet) Then Sheet = CurrentSheet
            estimate.ImplementFormulasForNestedOutlines(Sheet)
        End If
    End Sub
End Class

End Namespace
