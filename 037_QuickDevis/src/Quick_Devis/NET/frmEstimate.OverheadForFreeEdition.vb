' In the free edition, links the overhead workbook's sheet of sales to its material, workforce,
' material-subcontracting and workforce-subcontracting sheets through cross-sheet formulas that
' run in both directions. Sheets are recognised by tag texts in column IV, not by name. A sheet of
' sales already tagged LINKEDYET in IV6 is only localized and has its sheet and column visibility
' refreshed. Otherwise the code inserts rows in each intervention sheet, finds the section bounds
' on the sheet of sales from marker texts, writes the formulas and tags the sheet so the work is
' never repeated. Calculation stays manual throughout the edits and is restored before visibility
' is refreshed.
Imports DevExpress.Office.Utils
Imports DevExpress.Utils
Imports Elegant.Ui
Imports Excel = Microsoft.Office.Interop.Excel
Imports QDAPI3D = LorsaTroAPI
Imports LorsaTroAPI
Imports LorsaTro.ManagementBridge
Imports MelneRia
Imports SyveVik
Imports LorsaTroGroupManager
Imports LorsaTro.Common.LicenseVersion
Imports LorsaTroUserApi = Ixdaza.UserApi
Imports SpreadsheetGear

Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.Drawing.Printing
Imports SpreadsheetGear.Windows.Forms

Namespace Quick_Devis.NET

    Partial Public Class frmEstimate

#Region "Overheads"

        ''' <summary>
        ''' Does nothing outside the Free version. Expects the workbook to hold one sheet of each
        ''' tagged kind, a currencies sheet and a FREESHEETOFSALES sheet, because every one of them
        ''' is dereferenced further down.
        ''' </summary>
        Private Sub AdaptOverheadForFreeEdition()
            If MyAPI.Mainform.Version = QDV7Versions.Free Then
                Dim InterventionWorksheet As IWorksheet = Nothing
                Dim InterventionMTWorksheet As IWorksheet = Nothing
                Dim InterventionWFWorksheet As IWorksheet = Nothing
                Dim InterventionSubcontractingMTWorksheet As IWorksheet = Nothing
                Dim InterventionSubcontractingWFWorksheet As IWorksheet = Nothing
                Dim CurrenciesWorksheet As IWorksheet = Nothing
                Dim OverheadWookbook As IWorkbook = MatchingEstimate.GetOverheadWorkbook()

                ' The previous calculation mode is kept so both exit paths can put it back.
                ' Switching to manual keeps each formula write from triggering a recalculation.
                Dim SaveCalculation As SpreadsheetGear.Calculation = OverheadWookbook.WorkbookSet.Calculation
                OverheadWookbook.WorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual
                clOverhead.Initialize(False)
                ChangeCalculationMode(3, 0)

                ' First pass: a sheet of sales that is already linked only gets localized and has
                ' its visibility refreshed. Returning here prevents a second row insertion and
                ' duplicate links.
                For Each Sheet As IWorksheet In OverheadWookbook.Worksheets
                    If Sheet.Cells("IV3").Text = "FREESHEETOFSALES" AndAlso Sheet.Cells("IV6").Text = "LINKEDYET" Then
                        LocalizeSheetOfSalesForFreeEdition(Sheet)
                        OverheadWookbook.WorkbookSet.Calculation = SaveCalculation
                        ' ShowHideInUserColumns is called with True before
                        ' HideShowSheetsAndColumns and with False after it, in the same order as
                        ' at the end of the method.
                        clOverhead.ShowHideInUserColumns(True, False)
                        OverheadUtilities.HideShowSheetsAndColumns(MatchingEstimate)
                        clOverhead.ShowHideInUserColumns(False, False)
                        Exit Sub
                    End If
                Next

                ' Second pass: TEMPLATE sheets are skipped. NATIVE sheets only supply the
                ' currencies sheet. Every other sheet is matched on its IV2 and IV4 pair.
                For Each Sheet As IWorksheet In OverheadWookbook.Worksheets
                    If Sheet.Cells("IV3").Text <> "TEMPLATE" Then
                        If Sheet.Cells("IV3").Text = "NATIVE" Then
                            Select Case Sheet.Cells("IV2").Text
                                Case "CURRENCIES"
                                    CurrenciesWorksheet = Sheet
                            End Select
                        Else
                            ' Only the four recognised IV2/IV4 pairs set this flag. A sheet with
                            ' any other pair gets no rows inserted.
                            Dim Inserted As Boolean = False
                            Select Case Sheet.Cells("IV2").Text
                                Case "MATERIAL"
                                    Select Case Sheet.Cells("IV4").Text
                                        Case "MATERIAL"
                                            InterventionMTWorksheet = Sheet
                                            Inserted = True
                                        Case "SUBCONTRACTINGMT"
                                            InterventionSubcontractingMTWorksheet = Sheet
                                            Inserted = True
                                    End Select
                                Case "WORKFORCE"
                                    Select Case Sheet.Cells("IV4").Text
                                        Case "WORKFORCE"
                                            InterventionWFWorksheet = Sheet
                                            Inserted = True
                                        Case "SUBCONTRACTINGWF"
                                            InterventionSubcontractingWFWorksheet = Sheet
                                            Inserted = True
                                    End Select
                            End Select
                            If Inserted Then
                                ' InsertRows takes no range argument, so the active sheet and a
                                ' whole-row selection starting at zero-based row 12 are set up
                                ' just before the call.
                                OverheadWookbook.WindowInfo.ActiveSheet = Sheet
                                Sheet.WindowInfo.SetSelection(Sheet.Range(12, 0, 17, 255).EntireRow, Sheet.Cells(12, 0), 0)
                                clOverhead.InsertRows(False)
                                ' Collapses the selection back to the single cell at zero-based
                                ' row 12 once the insertion is done.
                                Sheet.WindowInfo.SetSelection(Sheet.Cells(12, 0), Sheet.Cells(12, 0), 0)
                            End If
                        End If
                    End If
                Next

                ' Third pass: only the first FREESHEETOFSALES sheet is taken. It is activated,
                ' gets J6 selected and receives a fixed name.
                For Each Sheet As IWorksheet In OverheadWookbook.Worksheets
                    If Sheet.Cells("IV3").Text = "FREESHEETOFSALES" Then
                        OverheadWookbook.WindowInfo.ActiveSheet = Sheet
                        Sheet.WindowInfo.SetSelection(Sheet.Cells("J6"), Sheet.Cells("J6"), 0)
                        Sheet.Name = "Sheet of Sales"
                        InterventionWorksheet = Sheet
                        Exit For
                    End If
                Next

                ' The marker column is found by its header text in row 0. If the header is absent,
                ' the column stays at 0.
                Dim ColInterventionIds As Integer = 0
                For i As Integer = 0 To 255
                    If InterventionWorksheet.Cells(0, i).Text = "COLMUNIDS" Then
                        ColInterventionIds = i
                        Exit For
                    End If
                Next

                Dim DebutMaterial As Integer = 0
                Dim FinMaterial As Integer = 0
                Dim DebutWorkForce As Integer = 0
                Dim FinWorkForce As Integer = 0
                Dim DebutSubcontractingMT As Integer = 0
                Dim FinSubcontractingMT As Integer = 0
                Dim DebutSubcontractingWF As Integer = 0
                Dim FinSubcontractingWF As Integer = 0
                Dim StartRow As Integer = 12

                ' Row 0 holds the header and is excluded from the scan. Each START marker is the
                ' first linked row of its section, and each TOTAL marker is the row just past its
                ' last linked row. If a marker occurs more than once, the last occurrence wins.
                For l As Integer = 1 To InterventionWorksheet.UsedRange.RowCount - 1
                    If InterventionWorksheet.Cells(l, ColInterventionIds).Text = "STARTMATERIAL" Then
                        DebutMaterial = l
                    ElseIf (InterventionWorksheet.Cells(l, ColInterventionIds).Text = "TOTALMATERIAL") Then
                        FinMaterial = l
                    ElseIf (InterventionWorksheet.Cells(l, ColInterventionIds).Text = "STARTWORKFORCE") Then
                        DebutWorkForce = l
                    ElseIf (InterventionWorksheet.Cells(l, ColInterventionIds).Text = "TOTALWORKFORCE") Then
                        FinWorkForce = l
                    ElseIf (InterventionWorksheet.Cells(l, ColInterventionIds).Text = "STARTSUBCONTRACTINGMT") Then
                        DebutSubcontractingMT = l
                    ElseIf (InterventionWorksheet.Cells(l, ColInterventionIds).Text = "TOTALSUBCONTRACTINGMT") Then
                        FinSubcontractingMT = l
                    ElseIf (InterventionWorksheet.Cells(l, ColInterventionIds).Text = "STARTSUBCONTRACTINGWF") Then
                        DebutSubcontractingWF = l
                    ElseIf (InterventionWorksheet.Cells(l, ColInterventionIds).Text = "TOTALSUBCONTRACTINGWF") Then
                        FinSubcontractingWF = l
                    End If
                Next

                ' Sheets are unprotected with an empty password for the edits, and each is
                ' protected again once its links are written.
                InterventionWorksheet.Unprotect("")
                ' Single quotes in a sheet name are doubled so the name stays valid inside a
                ' quoted formula reference.
                Dim sSheetName As String = InterventionMTWorksheet.Name.Replace("'", "''")
                InterventionMTWorksheet.Unprotect("")
                ' The loop stops before the TOTAL row, so the total line is never overwritten. If
                ' both markers are missing they stay 0, the range runs from 0 to -1 and nothing is
                ' written.
                For l As Integer = DebutMaterial To FinMaterial - 1
                    ' Row mapping, worked through with DebutMaterial = 20: for zero-based row l =
                    ' 20 the formula reads A12 of the material sheet. Columns 1–5 and 8 (B–F, I)
                    ' take A, B, C, D, F and G.
                    InterventionWorksheet.Cells(l, 1).Formula() = $"='{sSheetName}'!A{StartRow + l - DebutMaterial}"
                    InterventionWorksheet.Cells(l, 2).Formula = $"='{sSheetName}'!B{StartRow + l - DebutMaterial}"
                    InterventionWorksheet.Cells(l, 3).Formula = $"='{sSheetName}'!C{StartRow + l - DebutMaterial}"
                    InterventionWorksheet.Cells(l, 4).Formula = $"='{sSheetName}'!D{StartRow + l - DebutMaterial}"
                    InterventionWorksheet.Cells(l, 5).Formula = $"='{sSheetName}'!F{StartRow + l - DebutMaterial}"
                    InterventionWorksheet.Cells(l, 8).Formula = $"='{sSheetName}'!G{StartRow + l - DebutMaterial}"
                    ' Back-link: zero-based row 20 + 12 - 20 - 1 = 11 is A1 row 12, the same row
                    ' read above. Its column 9 (J) takes column L of row l + 1 = 21 on the sheet
                    ' of sales, which is zero-based row l.
                    InterventionMTWorksheet.Cells(StartRow + l - DebutMaterial - 1, 9).Formula() = $"='{InterventionWorksheet.Name.Replace("'", "''")}'!L{l + 1}"
                Next
                InterventionMTWorksheet.Protect("")

                sSheetName = InterventionWFWorksheet.Name.Replace("'", "''")
                InterventionWFWorksheet.Unprotect("")
                ' Workforce mapping: columns 1–8 (B–I) take A, B, H, C, G, J, L and N. The
                ' back-link goes into column 16 (Q), with the same row arithmetic as the material
                ' section.
                For l As Integer = DebutWorkForce To FinWorkForce - 1
                    InterventionWorksheet.Cells(l, 1).Formula = $"='{sSheetName}'!A{StartRow + l - DebutWorkForce}"
                    InterventionWorksheet.Cells(l, 2).Formula = $"='{sSheetName}'!B{StartRow + l - DebutWorkForce}"
                    InterventionWorksheet.Cells(l, 3).Formula = $"='{sSheetName}'!H{StartRow + l - DebutWorkForce}"
                    InterventionWorksheet.Cells(l, 4).Formula = $"='{sSheetName}'!C{StartRow + l - DebutWorkForce}"
                    InterventionWorksheet.Cells(l, 5).Formula = $"='{sSheetName}'!G{StartRow + l - DebutWorkForce}"
                    InterventionWorksheet.Cells(l, 6).Formula = $"='{sSheetName}'!J{StartRow + l - DebutWorkForce}"
                    InterventionWorksheet.Cells(l, 7).Formula = $"='{sSheetName}'!L{StartRow + l - DebutWorkForce}"
                    InterventionWorksheet.Cells(l, 8).Formula = $"='{sSheetName}'!N{StartRow + l - DebutWorkForce}"
                    InterventionWFWorksheet.Cells(StartRow + l - DebutWorkForce - 1, 16).Formula() = $"='{InterventionWorksheet.Name.Replace("'", "''")}'!L{l + 1}"
                Next

                ' The section header, one row above the first workforce row in column 7 (H), joins
                ' the Free_Time name with I3 of the workforce sheet in parentheses. For example,
                ' "Time" and "h" give "Time (h)".
                InterventionWorksheet.Cells(DebutWorkForce - 1, 7).Formula = $"=Free_Time & "" ("" & '{InterventionWFWorksheet.Name.Replace("'", "''")}'!I3 & "")"""
                InterventionWFWorksheet.Protect("")

                ' Material subcontracting uses the same column mapping and the same column-9
                ' back-link as the material section.
                sSheetName = InterventionSubcontractingMTWorksheet.Name.Replace("'", "''")
                InterventionSubcontractingMTWorksheet.Unprotect("")
                For l As Integer = DebutSubcontractingMT To FinSubcontractingMT - 1
                    InterventionWorksheet.Cells(l, 1).Formula() = $"='{sSheetName}'!A{StartRow + l - DebutSubcontractingMT}"
                    InterventionWorksheet.Cells(l, 2).Formula = $"='{sSheetName}'!B{StartRow + l - DebutSubcontractingMT}"
                    InterventionWorksheet.Cells(l, 3).Formula = $"='{sSheetName}'!C{StartRow + l - DebutSubcontractingMT}"
                    InterventionWorksheet.Cells(l, 4).Formula = $"='{sSheetName}'!D{StartRow + l - DebutSubcontractingMT}"
                    InterventionWorksheet.Cells(l, 5).Formula = $"='{sSheetName}'!F{StartRow + l - DebutSubcontractingMT}"
                    InterventionWorksheet.Cells(l, 8).Formula = $"='{sSheetName}'!G{StartRow + l - DebutSubcontractingMT}"
                    InterventionSubcontractingMTWorksheet.Cells(StartRow + l - DebutSubcontractingMT - 1, 9).Formula() = $"='{InterventionWorksheet.Name.Replace("'", "''")}'!L{l + 1}"
                Next
                InterventionSubcontractingMTWorksheet.Protect("")

                ' Workforce subcontracting uses the same column mapping and the same column-16
                ' back-link as the workforce section.
                sSheetName = InterventionSubcontractingWFWorksheet.Name.Replace("'", "''")
                InterventionSubcontractingWFWorksheet.Unprotect("")
                For l As Integer = DebutSubcontractingWF To FinSubcontractingWF - 1
                    InterventionWorksheet.Cells(l, 1).Formula() = $"='{sSheetName}'!A{StartRow + l - DebutSubcontractingWF}"
                    InterventionWorksheet.Cells(l, 2).Formula = $"='{sSheetName}'!B{StartRow + l - DebutSubcontractingWF}"
                    InterventionWorksheet.Cells(l, 3).Formula = $"='{sSheetName}'!H{StartRow + l - DebutSubcontractingWF}"
                    InterventionWorksheet.Cells(l, 4).Formula = $"='{sSheetName}'!C{StartRow + l - DebutSubcontractingWF}"
                    InterventionWorksheet.Cells(l, 5).Formula = $"='{sSheetName}'!G{StartRow + l - DebutSubcontractingWF}"
                    InterventionWorksheet.Cells(l, 6).Formula = $"='{sSheetName}'!J{StartRow + l - DebutSubcontractingWF}"
                    InterventionWorksheet.Cells(l, 7).Formula = $"='{sSheetName}'!L{StartRow + l - DebutSubcontractingWF}"
                    InterventionWorksheet.Cells(l, 8).Formula = $"='{sSheetName}'!N{StartRow + l - DebutSubcontractingWF}"
                    InterventionSubcontractingWFWorksheet.Cells(StartRow + l - DebutSubcontractingWF - 1, 16).Formula() = $"='{InterventionWorksheet.Name.Replace("'", "''")}'!L{l + 1}"
                Next

                ' Same header pattern as the workforce section, reading I3 of the workforce
                ' subcontracting sheet.
                InterventionWorksheet.Cells(DebutSubcontractingWF - 1, 7).Formula = $"=Free_Time & "" ("" & '{InterventionSubcontractingWFWorksheet.Name.Replace("'", "''")}'!I3 & "")"""
                ' Three rows above the first material row, column 12 (M) joins free_RatesIn, a
                ' space and F3 of the currencies sheet.
                InterventionWorksheet.Cells(DebutMaterial - 3, 12).Formula = $"=free_RatesIn & "" "" & '{CurrenciesWorksheet.Name.Replace("'", "''")}'!F3"
                InterventionSubcontractingWFWorksheet.Protect("")

                InterventionWorksheet.WindowInfo.DisplayZeros = False
                InterventionWorksheet.WindowInfo.DisplayGridlines = False
                ' Writing this tag makes any later call take the early exit in the first pass, so
                ' rows are inserted and links written only once per workbook.
                InterventionWorksheet.Cells("IV6").Value = "LINKEDYET"
                InterventionWorksheet.Protect("")

                ' Localization runs after the links are in place, the same call the early-exit
                ' path makes.
                LocalizeSheetOfSalesForFreeEdition(InterventionWorksheet)

                ' Calculation is restored before visibility is refreshed. The full rebuild then
                ' evaluates every formula written above, and the estimate is flagged as needing a
                ' save.
                OverheadWookbook.WorkbookSet.Calculation = SaveCalculation
                clOverhead.ShowHideInUserColumns(True, False)
                OverheadUtilities.HideShowSheetsAndColumns(MatchingEstimate)
                clOverhead.ShowHideInUserColumns(False, False)
                OverheadWookbook.WorkbookSet.CalculateFullRebuild()
                MatchingEstimate.MustBeSaved = True
            End If
        End Sub

#End Region

    End Class
End Namespace
