' Writes task data from the estimate into the user columns of the expanded BoQ sheet, and rebuilds
' the total, VAT and option header rows and the selling-price formats. WriteFreeColumnValues maps
' each user column's row 7 header to its column index. It then finds each task's element row and
' total row through condensed columns 226 and 228, and places values according to the M, B and T
' letters in row 9. SetCalculationOptions resizes the free area and labels the header rows for the
' current VAT state, in the description column and in every language column; ShowVAT saves the VAT
' setting and then calls it. SetRoundingsForSellingPrices applies the shown decimals to price
' number formats and the rounding decimals to the ROUND formulas, with calculation held on manual
' meanwhile. Sheet writes are done between UnprotectBOQ and ProtectBOQ calls.
Imports Elegant.Ui
Imports QDAPI
Imports QDAPIConnector
Imports LorsaTro.TypeEnums
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports Ixdaza.CommonApi
Imports Ixdaza.CommonApi.BlobManagement
Imports Ixdaza.EditorConnector
Imports LorsaTro.Common
Imports LorsaTro.Data
Imports SyveVik
Imports MelneRia
Imports System.Globalization

Namespace Quick_Devis.NET
Partial Public Class clBoq
    Implements ISpecialCommands
#Region "Private members"
#End Region
#Region "Methods"
    ''' <summary>
    ''' Each key in Values is a 24-character task number followed by a field name, for example 24
    ''' characters plus "_MergingDate". When Taskindex is empty, a field that has no matching column
    ''' and no leading underscore is also removed from the estimate.
    ''' </summary>
    Private Sub WriteFreeColumnValues(Taskindex As String)
        Dim Values As Dictionary(Of String, Object) = estimate.GetFreeColumnValues(Taskindex)
        ' Maps a user column's field name, read from row 7, to its column index.
        Dim SpeCols As New Dictionary(Of String, Integer)
        If Values.Count <> 0 Then
            ' A column counts only when its row 0 reads "User". When two columns share a field
            ' name, the leftmost one is kept.
            For i1 As Integer = 26 To MaxCol
                If ExpandedWorksheet.Cells(0, i1).Text = "User" AndAlso Not SpeCols.ContainsKey(ExpandedWorksheet.Cells(7, i1).Text) Then
                    SpeCols.Add(ExpandedWorksheet.Cells(7, i1).Text, i1)
                End If
            Next i1

            ' These lists stay empty unless the version is QDV7 and the matching column exists.
            ' That guarantees the SpeCols lookups in the second pass below cannot miss.
            Dim listWBSVariablesHas As New List(Of String)
            Dim listWBSvariableWb As New List(Of String)
            If estimate.MyAPI.Mainform.Version = LicenseVersion.QDV7Versions.QDV7 Then
                If SpeCols.ContainsKey("_HasWBSVariables") Then
                    listWBSVariablesHas = estimate.GetHasWBSVariables(Taskindex)
                End If
                If SpeCols.ContainsKey("_VariablesWorkbook") Then
                    listWBSvariableWb = estimate.GetHasVariablesWorkbook(Taskindex)
                End If
            End If

            ' Launch a recalculation of the workbook set to fill in the boq cells when element's formula is based on a local variables
            Dim ws As IWorkbookSet = wbView.ActiveWorkbookSet
            ws.Calculate()
            ' The Finally block re-protects the BoQ even if a write throws partway through.
            Try
                frmEstimate.UnprotectBOQ()
                If Values.Count > 0 Then
                    Dim RowsInfo As RowInfo = GetRowsInfo()
                    Dim CondensedRow As Integer = 0
                    Dim CondensedTotalRow As Integer = 0
                    Dim IsMainElt As Boolean = False
                    Dim LastFreeTask As String = ""
                    For Each key As String In Values.Keys
                        ' Every key must be at least 24 characters long, or Substring throws.
                        Dim ItemNumber As String = key.Substring(0, 24)
                        Dim FieldName As String = key.Substring(24)
                        ' These two fields are not written from Values; they are handled in the
                        ' second pass from the dedicated task lists.
                        If FieldName <> "_HasWBSVariables" AndAlso FieldName <> "_VariablesWorkbook" Then
                            If ItemNumber <> LastFreeTask Then
                                CondensedRow = 0
                                CondensedTotalRow = 0
                                ' Searches the condensed rows for the task. Column 226 holds a
                                ' 1-based row of the expanded sheet for the element, and column
                                ' 228 holds one for its total row, so a stored 15 becomes row 14.
                                ' If no row matches, CondensedRow stays 0 and the key writes
                                ' nothing.
                                For i As Integer = RowsInfo.FirstRowInCondensed To RowsInfo.LastRowInCondensed
                                    If GetTaskOfRow(i) = ItemNumber Then
                                        CondensedRow = CInt(CondensedWorksheet.Cells(i, 226).Value - 1)
                                        CondensedTotalRow = CInt(CondensedWorksheet.Cells(i, 228).Value - 1)
                                        ' A value of 1 in column 1 of the element's row marks a
                                        ' main element. This choice decides which row 9 flag
                                        ' applies.
                                        If ExpandedWorksheet.Cells(CondensedRow, 1).Value = 1 Then
                                            IsMainElt = True
                                        Else
                                            IsMainElt = False
                                        End If
                                        Exit For
                                    End If
                                Next i
                            End If
                            If SpeCols.ContainsKey(FieldName) Then
                                ' A zero row means the task was not found, or its stored row was
                                ' 1. In that case nothing is written for this key.
                                If CondensedRow <> 0 Then
                                    Dim col As Integer = SpeCols(FieldName)
                                    If FieldName = "_MergingDate" Then
                                        ' The Julian day is turned into an OLE Automation date, so
                                        ' the cell holds a spreadsheet serial date rather than the
                                        ' raw day number.
                                        Dim DateTime As DateTime = Common.DateTimeFromJulianDay(CDbl(Values.Item(key)), 0)
                                        Dim d As Double = DateTime.ToOADate
                                        ExpandedWorksheet.Cells(CondensedRow, col).Value = d
                                        If CondensedTotalRow > 0 Then
                                            ExpandedWorksheet.Cells(CondensedTotalRow, col).Value = d
                                        End If
                                    ElseIf FieldName = "_MergingVersion" Then
                                        Dim s As String = Values.Item(key).ToString
                                        ExpandedWorksheet.Cells(CondensedRow, col).Value = s
                                        If CondensedTotalRow > 0 Then
                                            ExpandedWorksheet.Cells(CondensedTotalRow, col).Value = s
                                        End If
                                    ElseIf FieldName = "_Document" OrElse FieldName = "_Workbook" Then
                                        ' A non-empty value shows an "x". It goes on the element
                                        ' row when the row 9 flags contain M for a main element or
                                        ' B for any other element, and on the total row when they
                                        ' contain T. An empty value clears both cells instead.
                                        If Values.Item(key) <> "" Then
                                            If IsMainElt And ExpandedWorksheet.Cells(9, col).Text.ToUpper.Contains("M") OrElse Not IsMainElt And ExpandedWorksheet.Cells(9, col).Text.ToUpper.Contains("B") Then
                                                ExpandedWorksheet.Cells(CondensedRow, col).Formula = "x"
                                            End If
                                            If CondensedTotalRow > 0 AndAlso ExpandedWorksheet.Cells(9, col).Text.ToUpper.Contains("T") Then
                                                ExpandedWorksheet.Cells(CondensedTotalRow, col).Formula = "x"
                                            End If
                                        Else
                                            ExpandedWorksheet.Cells(CondensedRow, col).Formula = ""
                                            If CondensedTotalRow > 0 Then
                                                ExpandedWorksheet.Cells(CondensedTotalRow, col).Formula = ""
                                            End If
                                        End If
                                    Else
                                        ' And binds tighter than OrElse here. The element row is
                                        ' written when a main element's column has an empty row 8
                                        ' or an M flag, when a non-main element's column has a B
                                        ' flag, or whenever row 2 of the column holds "x".
                                        If IsMainElt And (ExpandedWorksheet.Cells(8, col).Text = "" Or ExpandedWorksheet.Cells(9, col).Text.ToUpper.Contains("M")) OrElse Not IsMainElt And ExpandedWorksheet.Cells(9, col).Text.ToUpper.Contains("B") OrElse ExpandedWorksheet.Cells(2, col).Text = "x" Then
                                            ExpandedWorksheet.Cells(CondensedRow, col).Value = Values.Item(key)
                                        End If
                                        If CondensedTotalRow > 0 AndAlso ExpandedWorksheet.Cells(9, col).Text.ToUpper.Contains("T") Then
                                            ExpandedWorksheet.Cells(CondensedTotalRow, col).Value = Values.Item(key)
                                            ' For these four top-down fields, the element row is
                                            ' zeroed after the total row is filled. That way the
                                            ' amount is shown once, on the total row only.
                                            If FieldName = "_TopDownHours" Or FieldName = "_TopDownCostOfLabor" Or FieldName = "_TopDownCostOfNonLabor" Or FieldName = "_TopDownTotalCost" Then
                                                ExpandedWorksheet.Cells(CondensedRow, col).Value = 0
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                ' Only reached when the field has no user column. Fields starting
                                ' with an underscore are never removed.
                                If Taskindex = "" And Not FieldName.StartsWith("_") Then
                                    ' Remove unused data of deleted elements
                                    estimate.RemoveFreeWbsColumnValues(FieldName)
                                End If
                            End If
                        End If
                    Next
                End If
                ' Second pass: marks an "x" for each task listed as having WBS variables, using
                ' the same row lookup as the first pass.
                If estimate.MyAPI.Mainform.Version = LicenseVersion.QDV7Versions.QDV7 Then
                    If listWBSVariablesHas.Count > 0 Then
                        ' This lookup cannot miss, because the list is only filled when this key
                        ' exists. The column is also always at least 26, since the scan starts
                        ' there.
                        Dim col As Integer = SpeCols("_HasWBSVariables")
                        If col > 0 Then
                            Dim RowsInfo As RowInfo = GetRowsInfo()
                            Dim CondensedRow As Integer = 0
                            Dim CondensedTotalRow As Integer = 0
                            For Each task As String In listWBSVariablesHas
                                CondensedRow = 0
                                CondensedTotalRow = 0
                                Dim text As String = ExpandedWorksheet.Cells(9, col).Text.ToUpper()
                                ' This loop has no Exit For, so every condensed row that belongs
                                ' to the task is marked. A non-main element gets the B mark on its
                                ' element row and the T mark on its total row. A main element only
                                ' gets the M mark on its element row.
                                For i As Integer = RowsInfo.FirstRowInCondensed To RowsInfo.LastRowInCondensed
                                    If GetTaskOfRow(i) = task Then
                                        CondensedRow = CInt(CondensedWorksheet.Cells(i, 226).Value - 1)
                                        If CondensedRow > 0 Then
                                            Dim IsMainElt As Boolean = False
                                            If ExpandedWorksheet.Cells(CondensedRow, 1).Value = 1 Then
                                                IsMainElt = True
                                            Else
                                                IsMainElt = False
                                            End If
                                            If Not IsMainElt Then
                                                If text.Contains("B") Then
                                                    ExpandedWorksheet.Cells(CondensedRow, col).Value = "x"
                                                End If
                                                CondensedTotalRow = CInt(CondensedWorksheet.Cells(i, 228).Value - 1)
                                                If CondensedTotalRow > 0 AndAlso text.Contains("T") Then
                                                    ExpandedWorksheet.Cells(CondensedTotalRow, col).Formula = "x"
                                                End If
                                            ElseIf text.Contains("M") Then
                                                ExpandedWorksheet.Cells(CondensedRow, col).Value = "x"
                                            End If
                                        End If
                                    End If
                                Next i
                            Next task
                        End If
                    End If
                    ' Same marking rules as above, applied to the column flagging tasks that have
                    ' a variables workbook.
                    If listWBSvariableWb.Count > 0 Then
                        Dim col As Integer = SpeCols("_VariablesWorkbook")
                        If col > 0 Then
                            Dim RowsInfo As RowInfo = GetRowsInfo()
                            Dim CondensedRow As Integer = 0
                            Dim CondensedTotalRow As Integer = 0
                            For Each task As String In listWBSvariableWb
                                CondensedRow = 0
                                CondensedTotalRow = 0
                                Dim text As String = ExpandedWorksheet.Cells(9, col).Text.ToUpper()
                                For i As Integer = RowsInfo.FirstRowInCondensed To RowsInfo.LastRowInCondensed
                                    If GetTaskOfRow(i) = task Then
                                        CondensedRow = CInt(CondensedWorksheet.Cells(i, 226).Value - 1)
                                        If CondensedRow > 0 Then
                                            Dim IsMainElt As Boolean = False
                                            If ExpandedWorksheet.Cells(CondensedRow, 1).Value = 1 Then
                                                IsMainElt = True
                                            Else
                                                IsMainElt = False
                                            End If
                                            If Not IsMainElt Then
                                                If text.Contains("B") Then
                                                    ExpandedWorksheet.Cells(CondensedRow, col).Value = "x"
                                                End If
                                                CondensedTotalRow = CInt(CondensedWorksheet.Cells(i, 228).Value - 1)
                                                If CondensedTotalRow > 0 AndAlso text.Contains("T") Then
                                                    ExpandedWorksheet.Cells(CondensedTotalRow, col).Formula = "x"
                                                End If
                                            ElseIf text.Contains("M") Then
                                                ExpandedWorksheet.Cells(CondensedRow, col).Value = "x"
                                            End If
                                        End If
                                    End If
                                Next i
                            Next task
                        End If
                    End If
                End If
            Finally
                frmEstimate.ProtectBOQ()
            End Try
        End If

    End Sub
    ''' <summary>
    ''' OldFreeAreaSize is -1 when no resize is wanted. For example, going from 2 rows to 5 inserts
    ''' rows FreeArea+2 through FreeArea+4, and going from 5 rows to 2 deletes those same three
    ''' rows. The method then writes the header labels for the current VATEnabled value, so that
    ''' flag must be set before the call.
    ''' </summary>
    Friend Sub SetCalculationOptions(Optional OldFreeAreaSize As Integer = -1)
        ' Set Total columns headers
        frmEstimate.UnprotectBOQ()
        Dim RowsInfo As RowInfo = GetRowsInfo()
        If OldFreeAreaSize <> -1 And OldFreeAreaSize <> frmEstimate.FreeAreaSize Then
            ' Keep the line defined. All changes done on options lines after their creation will be known
            If OldFreeAreaSize < frmEstimate.FreeAreaSize Then
                ' Insert free area rows
                ExpandedWorksheet.Range(RowsInfo.FreeArea + OldFreeAreaSize, 0, RowsInfo.FreeArea + frmEstimate.FreeAreaSize - 1, 0).EntireRow.Insert()
                ' When the free area had no rows before, the inserted rows are cleared and
                ' unlocked so they can be edited.
                If OldFreeAreaSize = 0 Then
                    ' Set top line of free area. It is done at the end of the function
                    ExpandedWorksheet.Range(RowsInfo.FreeArea + OldFreeAreaSize, 0, RowsInfo.FreeArea + frmEstimate.FreeAreaSize - 1, 0).EntireRow.Clear()
                    ExpandedWorksheet.Range(RowsInfo.FreeArea + OldFreeAreaSize, 0, RowsInfo.FreeArea + frmEstimate.FreeAreaSize - 1, 0).EntireRow.Locked = False
                End If
            Else
                ' Delete free area rows
                ExpandedWorksheet.Range(RowsInfo.FreeArea + frmEstimate.FreeAreaSize, 0, RowsInfo.FreeArea + OldFreeAreaSize - 1, 0).EntireRow.Delete()
            End If
            ' To make sure that all free cells in expanded have default format (some cells can have been marked as not locked)
            AdaptDisplayReference()
        End If

        ' Set VAT rate in "GlobalVariables" sheet
        Dim name As IName = wbView.ActiveWorkbook.Names("VATRate")
        ' The name holds the rate as a fraction, so a VATRate of 20 becomes 0.2. The step is
        ' skipped when the workbook has no VATRate name.
        If Not name Is Nothing Then name.RefersTo = CStr(frmEstimate.VATRate / 100)
        ' With VAT enabled, the total header row and the two rows below it carry three labels:
        ' total excluding VAT, the rate, and total including VAT. The option header row follows
        ' them.
        If frmEstimate.VATEnabled Then
            DetailedValues.SetText(RowsInfo.TotalHeaderRow, ColumnDesc, String.Format(My.Resources.Resources.BoQ_TotalExcludingVAT, frmEstimate.TaxLabelSmall))
            DetailedValues.SetText(RowsInfo.TotalHeaderRow + 1, ColumnDesc, String.Format(My.Resources.Resources.BoQ_VATRate, frmEstimate.TaxLabelSmall, frmEstimate.VATRate))
            DetailedValues.SetText(RowsInfo.TotalHeaderRow + 2, ColumnDesc, String.Format(My.Resources.Resources.BoQ_TotalIncludingVAT, frmEstimate.TaxLabelSmall))
            ' The VAT rows take the formats of the total row (their labels and VAT formulas stay) and
            ' the option row its formulas and number formats, across the user columns from 26 to
            ' MaxCol. They are then locked.
            ExpandedWorksheet.Cells(RowsInfo.TotalHeaderRow, 26, RowsInfo.TotalHeaderRow, MaxCol).Copy(ExpandedWorksheet.Cells(RowsInfo.TotalHeaderRow + 1, 26, RowsInfo.TotalHeaderRow + 1, MaxCol), PasteType.Formats, PasteOperation.None, False, False)
            ExpandedWorksheet.Cells(RowsInfo.TotalHeaderRow, 26, RowsInfo.TotalHeaderRow, MaxCol).Copy(ExpandedWorksheet.Cells(RowsInfo.TotalHeaderRow + 2, 26, RowsInfo.TotalHeaderRow + 2, MaxCol), PasteType.Formats, PasteOperation.None, False, False)
            ExpandedWorksheet.Cells(RowsInfo.TotalHeaderRow, 26, RowsInfo.TotalHeaderRow, MaxCol).Copy(ExpandedWorksheet.Cells(RowsInfo.OptionHeaderRow, 26, RowsInfo.OptionHeaderRow, MaxCol), PasteType.FormulasAndNumberFormats, PasteOperation.None, False, False)
            ExpandedWorksheet.Cells(RowsInfo.TotalHeaderRow + 1, 26, RowsInfo.TotalHeaderRow + 1, MaxCol).Locked = True
            ExpandedWorksheet.Cells(RowsInfo.TotalHeaderRow + 2, 26, RowsInfo.TotalHeaderRow + 2, MaxCol).Locked = True
            ExpandedWorksheet.Cells(RowsInfo.OptionHeaderRow, 26, RowsInfo.OptionHeaderRow, MaxCol).Locked = True

            ' Set Selection name (For this to be visible, lines in options must be unlocked or visible.)
            ExpandedWorksheet.Range(9, ColumnDesc).Copy(ExpandedWorksheet.Range(RowsInfo.OptionHeaderRow, ColumnDesc), PasteType.All, PasteOperation.None, False, False)
            DetailedValues.SetText(RowsInfo.OptionHeaderRow, ColumnDesc, My.Resources.Resources.BoQ_Options)
            ExpandedWorksheet.Range(RowsInfo.OptionHeaderRow, ColumnDesc).Interior.Color = ExpandedWorksheet.Range(RowsInfo.TotalHeaderRow, ColumnDesc).Interior.Color

            ' The two VAT rows are shown here; the branch without VAT hides them rather than
            ' deleting them.
            ExpandedWorksheet.Cells(RowsInfo.TotalHeaderRow + 1, 0, RowsInfo.OptionHeaderRow, 0).EntireRow.AutoFit()
            ExpandedWorksheet.Cells(RowsInfo.TotalHeaderRow + 1, 0, RowsInfo.TotalHeaderRow + 2, 0).EntireRow.Hidden = False

            ' Each language column repeats the labels in its own culture. The culture name is
            ' taken from the special-column definition in row 7 of that column.
            For Each Col As Integer In ColumnDescLanguages.Keys
                'Get Language defined by special column and resources for this language
                Dim Specialized As String = ""
                Dim SpeType As frmSpecialColumn.SpecialColumnType = frmSpecialColumn.GetSpecialColumnType(ExpandedWorksheet.Cells(7, Col).Text, Specialized)
                If SpeType = frmSpecialColumn.SpecialColumnType.Languages Then
                    'Inner Language give the culture info
                    Dim InnerCultureName As CultureInfo
                    ' The CultureInfo constructor throws for an unknown culture name. Any failure
                    ' falls back to en-US, so a bad language code still gets labels.
                    Try
                        InnerCultureName = New CultureInfo(Specialized)
                    Catch ex As Exception
                        InnerCultureName = New CultureInfo("en-US")
                    End Try

                    ' Set Total columns headers
                    DetailedValues.SetText(RowsInfo.TotalHeaderRow, Col, String.Format(My.Resources.Resources.ResourceManager.GetString("BoQ_TotalExcludingVAT", InnerCultureName), frmEstimate.TaxLabelSmall))
                    DetailedValues.SetText(RowsInfo.TotalHeaderRow + 1, Col, String.Format(My.Resources.Resources.ResourceManager.GetString("BoQ_VATRate", InnerCultureName), frmEstimate.TaxLabelSmall, frmEstimate.VATRate))
                    DetailedValues.SetText(RowsInfo.TotalHeaderRow + 2, Col, String.Format(My.Resources.Resources.ResourceManager.GetString("BoQ_TotalIncludingVAT", InnerCultureName), frmEstimate.TaxLabelSmall))

                    ' Set Selection name (For this to be visible, lines in options must be unlocked or visible.)
                    ExpandedWorksheet.Range(9, ColumnDesc).Copy(ExpandedWorksheet.Range(RowsInfo.OptionHeaderRow, Col), PasteType.All, PasteOperation.None, False, False)
                    DetailedValues.SetText(RowsInfo.OptionHeaderRow, Col, My.Resources.Resources.ResourceManager.GetString("BoQ_Options", InnerCultureName))
                    ExpandedWorksheet.Range(RowsInfo.OptionHeaderRow, Col).Interior.Color = ExpandedWorksheet.Range(RowsInfo.TotalHeaderRow, Col).Interior.Color
                End If
            Next
        Else
            ' Set Total columns headers
            DetailedValues.SetText(RowsInfo.TotalHeaderRow, ColumnDesc, My.Resources.Resources.BoQ_TotalAmount)
            ExpandedWorksheet.Cells(RowsInfo.TotalHeaderRow, 26, RowsInfo.TotalHeaderRow, MaxCol).Copy(ExpandedWorksheet.Cells(RowsInfo.OptionHeaderRow, 26, RowsInfo.OptionHeaderRow, MaxCol), PasteType.FormulasAndNumberFormats, PasteOperation.None, False, False)

            ExpandedWorksheet.Cells(RowsInfo.OptionHeaderRow, 0, RowsInfo.OptionHeaderRow, 0).EntireRow.AutoFit()

            ExpandedWorksheet.Cells(RowsInfo.OptionHeaderRow, 26, RowsInfo.OptionHeaderRow, MaxCol).Locked = True

            ' Set Selection name (For this to be visible, lines in options must be unlocked or visible.)
            ExpandedWorksheet.Range(9, ColumnDesc).Cells(0, 0).Copy(ExpandedWorksheet.Range(RowsInfo.OptionHeaderRow, ColumnDesc), PasteType.FormulasAndNumberFormats, PasteOperation.None, False, False) 'Does not copy borders
            DetailedValues.SetText(RowsInfo.OptionHeaderRow, ColumnDesc, My.Resources.Resources.BoQ_Options)
            ExpandedWorksheet.Range(RowsInfo.OptionHeaderRow, ColumnDesc).Interior.Color = ExpandedWorksheet.Range(RowsInfo.TotalHeaderRow, ColumnDesc).Interior.Color
            ' The VAT rows are hidden, not removed, so the option header row keeps its position.
            ExpandedWorksheet.Cells(RowsInfo.TotalHeaderRow + 1, 0, RowsInfo.TotalHeaderRow + 2, 0).EntireRow.Hidden = True

            For Each Col As Integer In ColumnDescLanguages.Keys
                'Get Language defined by special column and resources for this language
                Dim Specialized As String = ""
                Dim SpeType As frmSpecialColumn.SpecialColumnType = frmSpecialColumn.GetSpecialColumnType(ExpandedWorksheet.Cells(7, Col).Text, Specialized)
                If SpeType = frmSpecialColumn.SpecialColumnType.Languages Then
                    'Inner Language give the culture info
                    Dim InnerCultureName As CultureInfo
                    Try
                        InnerCultureName = New CultureInfo(Specialized)
                    Catch ex As Exception
                        InnerCultureName = New CultureInfo("en-US")
                    End Try

                    ' Set Total columns headers
                    DetailedValues.SetText(RowsInfo.TotalHeaderRow, Col, My.Resources.Resources.ResourceManager.GetString("BoQ_TotalAmount", InnerCultureName))
                    ' Unlike the description column above, language columns receive a full paste
                    ' of the row 9 cell, including borders.
                    ExpandedWorksheet.Range(9, ColumnDesc).Copy(ExpandedWorksheet.Range(RowsInfo.OptionHeaderRow, Col), PasteType.All, PasteOperation.None, False, False)
                    DetailedValues.SetText(RowsInfo.OptionHeaderRow, Col, My.Resources.Resources.ResourceManager.GetString("BoQ_Options", InnerCultureName))
                    ExpandedWorksheet.Range(RowsInfo.OptionHeaderRow, Col).Interior.Color = ExpandedWorksheet.Range(RowsInfo.TotalHeaderRow, Col).Interior.Color
                End If
            Next
        End If

        ' Borders for Total row and Option row
        ExpandedWorksheet.Cells(RowsInfo.TotalHeaderRow, 26, RowsInfo.TotalHeaderRow + 2, MaxCol).Borders.LineStyle = LineStyle.Double
        ' Both header areas get double borders across the user columns, from 26 to MaxCol.
        ExpandedWorksheet.Cells(RowsInfo.OptionHeaderRow, 26, RowsInfo.OptionHeaderRow, MaxCol).Borders.LineStyle = LineStyle.Double

        ' Set the FreeArea definition
        DetailedValues.SetText(RowsInfo.TotalHeaderRow, 0, "001000000000000000000000")
        DetailedValues.SetNumber(RowsInfo.TotalHeaderRow, 5, 3)
        frmEstimate.ProtectBOQ()
    End Sub
    ''' <summary>
    ''' Interface entry point that forwards unchanged to SetCalculationOptions.
    ''' </summary>
    Private Sub ISpecialCommands_SetCalculationOptions(Optional OldFreeAreaSize As Integer = -1) Implements ISpecialCommands.SetCalculationOptions
        SetCalculationOptions(OldFreeAreaSize)
    End Sub
    ''' <summary>
    ''' The order matters here: VATEnabled is set before SetCalculationOptions runs, because that
    ''' method picks its branch from the flag. The setting is stored as -1 for shown and 0 for
    ''' hidden. SetCalculationOptions is called without a size, so the free area is not resized.
    ''' </summary>
    Friend Sub ShowVAT(Show As Boolean)
        estimate.WriteGlobalVariable("SYS_VAT_Rate", Estimate.EGlobalVarType.BaseData, frmEstimate.VATRate, Estimate.EGlobalVarAccess.ForAll, False, True, False, False)
        frmEstimate.VATEnabled = Show
        estimate.SetInformation("VATEnabled", If(Show, -1, 0), "", False, True)
        SetCalculationOptions()
    End Sub
    ''' <summary>
    ''' Builds a number format from the shown decimals. For example, 2 decimals give "0".PadRight(2)
    ''' = "00", which becomes "#,##0.00", while 0 decimals leave "#,##0".
    ''' </summary>
    Friend Sub SetRoundingsForSellingPrices()
        Try
            Dim RoundingLevels As Estimate.RoundingsStruc = estimate.GetRoundingLevels
            Dim decimal_digits As Integer = RoundingLevels.ShownDecimalsInBoQ
            'NumberPrice format to be displayed in main view in frmEstimate
            Dim NumberPriceFormat As String = "#,##0"
            If decimal_digits > 0 Then NumberPriceFormat &= "." & "0".PadRight(decimal_digits, "0"c)

            'Set format for expanded detailed Worksheet
            frmEstimate.UnprotectBOQ()
            Dim expCol As Integer
            Dim condCol As Integer
            ' Only expanded columns whose condensed counterpart is a price column are reformatted.
            ' The valid range excludes the free area, so free-area cells keep their own format.
            For Each expCol In CondensedRefs.Keys
                condCol = CondensedRefs(expCol)
                If CondensedPricesCols.Contains(condCol) Then
                    GetValidRange(ValidRangeType.AllExceptFreeArea, ExpandedWorksheet.Cells(0, expCol).EntireColumn).NumberFormat = clGlobalization.FormatNumberToGlobalByReplacing(NumberPriceFormat)
                End If
            Next

            'Set format for condensed detailed Worksheet
            For Each ColCond As Integer In CondensedPricesCols
                CondensedWorksheet.Cells(0, ColCond).EntireColumn.NumberFormat = clGlobalization.FormatNumberToGlobalByReplacing(NumberPriceFormat)
            Next

            Dim RowsInfo As RowInfo = GetRowsInfo()
            Try
                ' Calculation is held on manual while formulas are rewritten row by row. The
                ' Finally block recalculates once and restores automatic calculation, even if a
                ' rewrite fails.
                wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual
                'Calcul globaly to avoid performance problems
                For iCond As Integer = RowsInfo.FirstRowInCondensed To RowsInfo.LastRowInCondensed
                    SetFormulasForTotalSellingPrices(iCond, RoundingLevels.RoundingDecimalsInBoQ)
                    ' Only rows whose column 24 formula starts with "=ROUND(SUMIF" are rewritten,
                    ' and the last argument is replaced with the rounding decimals. For example,
                    ' "=ROUND(SUMIF(A:A,1,B:B),2)" with a "," separator and 3 decimals is cut
                    ' after the last "," and becomes "=ROUND(SUMIF(A:A,1,B:B),3)".
                    If Not CondensedValues(iCond, 24) Is Nothing AndAlso CondensedValues(iCond, 24).Formula.StartsWith("=ROUND(SUMIF") Then
                        Dim Formula As String
                        Formula = CondensedValues(iCond, 24).Formula
                        Formula = Formula.Substring(0, Formula.LastIndexOf(Common.ListSeparator) + 1) & RoundingLevels.RoundingDecimalsInBoQ & ")"
                        CondensedValues.SetFormula(iCond, 24, Formula)

                        ' Columns 26, 15 and 18 are rewritten under the same test, without a check
                        ' of their own. Their formulas must also end with the decimals argument
                        ' after the last list separator.
                        Formula = CondensedValues(iCond, 26).Formula
                        Formula = Formula.Substring(0, Formula.LastIndexOf(Common.ListSeparator) + 1) & RoundingLevels.RoundingDecimalsInBoQ & ")"
                        CondensedValues.SetFormula(iCond, 26, Formula)

                        Formula = CondensedValues(iCond, 15).Formula
                        Formula = Formula.Substring(0, Formula.LastIndexOf(Common.ListSeparator) + 1) & RoundingLevels.RoundingDecimalsInBoQ & ")"
                        CondensedValues.SetFormula(iCond, 15, Formula)
                        Formula = CondensedValues(iCond, 18).Formula
                        Formula = Formula.Substring(0, Formula.LastIndexOf(Common.ListSeparator) + 1) & RoundingLevels.RoundingDecimalsInBoQ & ")"
                        CondensedValues.SetFormula(iCond, 18, Formula)
                    End If
                Next iCond
            Finally
                wbView.ActiveWorkbookSet.Calculate()
                wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Automatic
            End Try
        Catch ex As Exception
            ' Any error is handed to MyError. The outer Finally still re-protects the BoQ.
            MyError(ex, True)
        Finally
            frmEstimate.ProtectBOQ()
        End Try
    End Sub
    ''' <summary>
    ''' Decodes the task blob and takes the unit of its first buffer entry. It then writes that
    ''' unit, localised for each unit-language column, into the given detailed row. A null blob or
    ''' an empty unit writes nothing.
    ''' </summary>
    Private Sub WriteUnitLanguageInTotal(RowInDetailed As Integer, DataMemo As Byte())
        Dim TaskMemo As BoQTaskImage
        If Not DataMemo Is Nothing Then
            TaskMemo = BlobManager.GetBoqTaskImage(DataMemo)
            If TaskMemo.BoQTaskBuffer(0).Unit <> "" Then
                For Each Col As Integer In ColumnUnitLanguages.Keys
                    CellsImageDetailed.Item(RowInDetailed, Col).Value = LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(TaskMemo.BoQTaskBuffer(0).Unit, ColumnUnitLanguages(Col))
                Next
            End If
        End If
    End Sub
#End Region
End Class
End Namespace
