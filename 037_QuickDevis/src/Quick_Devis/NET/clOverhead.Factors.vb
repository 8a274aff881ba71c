' Keeps the factor and timeframe columns of overhead sheets consistent, with each sheet's kind
' read from the text tag in IV2. PlausibilityCorrections runs while editing WORKFORCE or
' TIMEFRAMEW sheets: it fixes units and coefficients, fills missing currencies and converts
' timeframe coefficients. AssignFactors first records whether the sheet is part of prices. It then
' reads the selling mode from the summary sheet and paints the factor columns if asked. Next it
' hands the rows to CheckFactors or CleanFactors, which rewrite factor formulas and the per-row
' marker in column 245. Row ranges are FromRow to ToRow when FromRow > 0 and ToRow >= FromRow,
' otherwise 11 to 10 + nbRows.
Imports clGeneral.clGeneral
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports Microsoft.Office.Interop
Imports MelneRia
Imports QDAPI
Imports Quick_Devis.NET.Global
Imports LorsaTro.WorkbookView

Namespace Quick_Devis.NET
Partial Public Class clOverhead




    ''' <summary>
    ''' Works on CurrentSheet only, and only while either editing flag is set and IV2 holds
    ''' WORKFORCE or TIMEFRAMEW; every other sheet is left unchanged.
    ''' </summary>
    Private Sub PlausibilityCorrections()
        ' Cas 1 : Timeframes
        If CurrentlyEditing Or CurrentlyEditingNonEdit Then
            With CurrentSheet
                If .Cells("IV2").Text = "WORKFORCE" Or .Cells("IV2").Text = "TIMEFRAMEW" Then

                    Dim nbRows As Integer = estimate.GetNbOfRows(CurrentSheet)
                    Dim DefaultUnit As String = ""
                    ' The default unit comes from I3 on workforce sheets and H3 on timeframe
                    ' sheets; it feeds both the unit defaults and the conversion below.
                    If .Cells("IV2").Text = "WORKFORCE" Then
                        DefaultUnit = .Cells("$I$3").Text
                    Else
                        DefaultUnit = .Cells("$H$3").Text
                    End If

                    ' Rows run from index 11 to 10 + nbRows; with nbRows = 0 nothing is checked.
                    For nr As Integer = 11 To 10 + nbRows
                        ' On TIMEFRAMEW sheets, a row whose type in column 5 differs from
                        ' RowTypesForMixedTimeFrames(0) has its unit and coefficient cleared. A
                        ' matching row gets the default unit and a coefficient of 1 when they are
                        ' empty or zero. clUndo.InitUndoStack is called only after a cell actually
                        ' changes.
                        If .Cells(nr, 5).Text <> RowTypesForMixedTimeFrames(0) And .Cells("IV2").Text = "TIMEFRAMEW" Then
                            If .Cells(nr, 2).Text <> "" Then
                                .Cells(nr, 2).Value = ""
                                clUndo.InitUndoStack()
                            End If
                            If .Cells(nr, 3).Value <> 0.0# Then
                                .Cells(nr, 3).Value = 0.0#
                                clUndo.InitUndoStack()
                            End If
                        ElseIf .Cells(nr, 5).Text = RowTypesForMixedTimeFrames(0) And .Cells("IV2").Text = "TIMEFRAMEW" Then
                            If .Cells(nr, 2).Text = "" Then
                                .Cells(nr, 2).Value = DefaultUnit
                                clUndo.InitUndoStack()
                            End If
                            If .Cells(nr, 3).Value = 0.0# Then
                                .Cells(nr, 3).Value = 1.0#
                                clUndo.InitUndoStack()
                            End If
                        End If

                        ' A missing currency is filled from F3 of the currency sheet, but only for
                        ' rows with text in column 0. WORKFORCE sheets fill column 5. Other sheets
                        ' fill column 4, and only when column 5 is non-empty.
                        If .Range("IV2").Text = "WORKFORCE" Then
                            If .Cells(nr, 5).Text = "" And .Cells(nr, 0).Text <> "" Then
                                .Cells(nr, 5).Value = CType(wbView.ActiveWorkbook.Worksheets(TabNameCurrency).Cells("$F$3").Value, String)
                            End If
                        Else
                            If .Cells(nr, 4).Text = "" And .Cells(nr, 0).Text <> "" And .Cells(nr, 5).Text <> "" Then
                                .Cells(nr, 4).Value = CType(wbView.ActiveWorkbook.Worksheets(TabNameCurrency).Cells("$F$3").Value, String) 'Currency
                            End If
                        End If

                        ' Automatic Timeframe Conversion
                        '================================
                        Dim TimeFrameToConvert As String = .Cells(nr, 2).Text
                        ' Conversion runs only when both the row unit and the default unit are
                        ' listed in WorkforceUnits, and both of their WorkforceUnitInHour values
                        ' are at most 1.
                        If WorkforceUnits.Contains(DefaultUnit) And WorkforceUnits.Contains(TimeFrameToConvert) Then
                            Dim idxTimeFrameToConvert As Integer = Array.IndexOf(WorkforceUnits, TimeFrameToConvert)
                            Dim idxDefaultTimeFrame As Integer = Array.IndexOf(WorkforceUnits, DefaultUnit)
                            If WorkforceUnitInHour(idxTimeFrameToConvert) <= 1.0# And WorkforceUnitInHour(idxDefaultTimeFrame) <= 1.0# Then
                                ' The coefficient is the ratio of the two hour values: a row unit
                                ' worth 0.5 and a default worth 0.25 give 2.
                                Dim NewCoeff As Double = WorkforceUnitInHour(idxTimeFrameToConvert) / WorkforceUnitInHour(idxDefaultTimeFrame)
                                Dim TimeCoeff As Double = CDbl(.Cells(nr, 3).Value)
                                If NewCoeff <> TimeCoeff Then
                                    ' Coefficients entered as formulas are never overwritten; only
                                    ' plain values are replaced when they differ from the ratio.
                                    If Not .Cells(nr, 3).HasFormula Then
                                        .Cells(nr, 3).Value = NewCoeff
                                    End If
                                End If
                            End If
                        End If
                    Next

                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' FromRow and ToRow limit the work to part of the sheet; any invalid pair falls back to the
    ''' full range 11 to 10 + nbRows. MustPaintToo adds formatting before and after the factor
    ''' rewrite.
    ''' </summary>
    Friend Sub AssignFactors(ByVal Sheet As IWorksheet, ByVal MustPaintToo As Boolean, ByVal FromRow As Integer, ByVal ToRow As Integer)

        Dim HasSubtotals As Boolean = False
        Dim IsNormal As Boolean = False
        Dim IsRelative As Boolean = False
        Dim IsAbsolute As Boolean = False

        ' Only MATERIAL and WORKFORCE sheets are processed; any other tag leaves the sheet
        ' untouched.
        Dim WorkbookMode As String = Sheet.Range("IV2").MergeArea.Text
        If WorkbookMode = "MATERIAL" Then
            ' The flag stored for the column named in IV4 is True exactly when IK1 equals 2, the
            ' same test that enables the summary selling modes below.
            estimate.SetMaterialIsPartOfPrices(Sheet.Cells("IV4").Text, IIf(Sheet.Range("IK1").Value = 2, True, False))
        ElseIf WorkbookMode = "WORKFORCE" Then
            estimate.SetWorkforceIsPartOfPrices(Sheet.Cells("IV4").Text, IIf(Sheet.Range("IK1").Value = 2, True, False))
        Else
            Exit Sub
        End If

        ' Exactly one mode flag ends up True. If IK1 is 2, O3 of the summary sheet chooses: 2
        ' gives absolute, 3 gives relative with subtotals, 4 gives relative, and any other value
        ' gives normal. If IK1 is not 2, the mode is normal.
        If Sheet.Range("IK1").Value = 2 Then
            Select Case wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("O3").Value
                Case 2  ' rel+ab+spec.
                    IsAbsolute = True
                Case 3  ' sub+ab+spec.
                    IsRelative = True
                    HasSubtotals = True
                Case 4  ' sub+ab.
                    IsRelative = True
                Case Else ' 0 = not defined
                    IsNormal = True
            End Select
        Else
            IsNormal = True
        End If

        Dim nbRows As Integer = estimate.GetNbOfRows(Sheet)
        Dim LastUsedRow As Integer = QDAPI.Estimate.GetLastRow(Sheet) + 2

        Dim Factor1Col As Integer = 0
        Dim Factor2Col As Integer = 0
        Dim Factor2TotalCol As Integer = 0

        If IsAbsolute Or IsNormal Or IsRelative Then
            ' Factor2Col and Factor2TotalCol, as left by GetFactorColumns, bound every range
            ' painted, checked, cleaned or copied below; both start at 0.
            GetFactorColumns(Sheet, Factor1Col, Factor2Col, Factor2TotalCol)
        End If

        If MustPaintToo Then
            ' The factor columns are unlocked and coloured 34 when editing. They are also unlocked
            ' and coloured when editing in non-edit mode if the SellingFactor column profile is
            ' editable. Otherwise they get colour -2 and are locked; the font is reset in every
            ' case.
            If Me.CurrentlyEditing Or (CurrentlyEditingNonEdit AndAlso OverheadUtilities.GetColumnProfile(estimate, Sheet, "SellingFactor", "", "", 0).Editable = True) Then

                Sheet.Range(CInt(IIf(FromRow > 0 And ToRow >= FromRow, FromRow, 11)), Factor2Col, CInt(IIf(FromRow > 0 And ToRow >= FromRow, ToRow, 10 + nbRows)), Factor2TotalCol).Interior.ColorIndex = 34
                Sheet.Range(CInt(IIf(FromRow > 0 And ToRow >= FromRow, FromRow, 11)), Factor2Col, CInt(IIf(FromRow > 0 And ToRow >= FromRow, ToRow, 10 + nbRows)), Factor2TotalCol).Locked = False
            Else
                Sheet.Range(CInt(IIf(FromRow > 0 And ToRow >= FromRow, FromRow, 11)), Factor2Col, CInt(IIf(FromRow > 0 And ToRow >= FromRow, ToRow, 10 + nbRows)), Factor2TotalCol).Interior.ColorIndex = -2 'normal
                Sheet.Range(CInt(IIf(FromRow > 0 And ToRow >= FromRow, FromRow, 11)), Factor2Col, CInt(IIf(FromRow > 0 And ToRow >= FromRow, ToRow, 10 + nbRows)), Factor2TotalCol).Locked = True
            End If
            Sheet.Range(CInt(IIf(FromRow > 0 And ToRow >= FromRow, FromRow, 11)), Factor2Col, CInt(IIf(FromRow > 0 And ToRow >= FromRow, ToRow, 10 + nbRows)), Factor2TotalCol).Font.ColorIndex = -1 'normal
            Sheet.Range(CInt(IIf(FromRow > 0 And ToRow >= FromRow, FromRow, 11)), Factor2Col, CInt(IIf(FromRow > 0 And ToRow >= FromRow, ToRow, 10 + nbRows)), Factor2TotalCol).Font.Bold = False
        End If

        ' CheckFactors and CleanFactors receive Factor2Col as their first column and
        ' Factor2TotalCol as their second. Relative mode cleans only the first column, so the
        ' formulas in the second column survive.
        If IsAbsolute Then

            'Vérifier coeff
            CheckFactors(Sheet, nbRows, Factor2Col, Factor2TotalCol, FromRow, ToRow)

        ElseIf IsNormal Then

            CleanFactors(Sheet, nbRows, Factor2Col, Factor2TotalCol, False, FromRow, ToRow)

        ElseIf IsRelative Then

            CleanFactors(Sheet, nbRows, Factor2Col, Factor2TotalCol, True, FromRow, ToRow)

        End If

        If HasSubtotals Then
            ' With subtotals, the second factor column is copied onto itself with paste type 8
            ' after CleanFactors has rewritten the rows.
            Sheet.Range(CInt(IIf(FromRow > 0 And ToRow >= FromRow, FromRow, 11)), Factor2TotalCol, CInt(IIf(FromRow > 0 And ToRow >= FromRow, ToRow, 10 + nbRows)), Factor2TotalCol).Copy(Sheet.Range(CInt(IIf(FromRow > 0 And ToRow >= FromRow, FromRow, 11)), Factor2TotalCol, CInt(IIf(FromRow > 0 And ToRow >= FromRow, ToRow, 10 + nbRows)), Factor2TotalCol), CType(8, PasteType), CType(0, PasteOperation), False, False)
        End If

        If MustPaintToo Then
            ' Painting of the coefficient columns comes last, after the factor cells hold their
            ' new contents.
            PaintCoefficientsColumns(Sheet, nbRows, FromRow, ToRow)
        End If

    End Sub

    ''' <summary>
    ''' Returns True for each tag tested below, including every LIST BOX branch; any other IV2 text,
    ''' empty included, yields False.
    ''' </summary>
    Private Function IsSheetEditable(ByVal Sheet As IWorksheet) As Boolean

        Dim result As Boolean = False

        If Sheet.Range("IV2").MergeArea.Text = "MATERIAL" Then
            result = True
        ElseIf Sheet.Range("IV2").MergeArea.Text = "WORKFORCE" Then
            result = True
        ElseIf Sheet.Range("IV2").MergeArea.Text = "TIMEFRAMEM" Then
            result = True
        ElseIf Sheet.Range("IV2").MergeArea.Text = "TIMEFRAMEW" Then
            result = True
        ElseIf Sheet.Range("IV2").MergeArea.Text = "LIST BOX" Then
            If VarCols.ContainsKey(Sheet.Cells("IV4").Text) Then
                If VarCols(Sheet.Cells("IV4").Text).SharedField = QDAPI.QDVVariableColumnSharedField.qdvSFListDefinedColumn Then
                    result = True
                Else
                    result = True
                End If
            Else
                result = True
            End If
        ElseIf Sheet.Range("IV2").MergeArea.Text = "CURRENCIES" Then
            result = True
        ElseIf Sheet.Range("IV2").MergeArea.Text = "FAMILIES" Then
            result = True
        ElseIf Sheet.Range("IV2").MergeArea.Text = "PLANNER" Then
            result = True
        ElseIf Sheet.Range("IV2").MergeArea.Text = "CASHDATA" Then
            result = True
        ElseIf Sheet.Range("IV2").MergeArea.Text = "MANUFACTURERS" Then
            result = True
        ElseIf Sheet.Range("IV2").MergeArea.Text = "SUPPLIERS" Then
            result = True
        ElseIf Sheet.Range("IV2").MergeArea.Text = "USER DEFINED FIELDS" Then
            result = True
        ElseIf Sheet.Range("IV2").MergeArea.Text = "WBS" Then
            result = True
        End If

        Return result
    End Function

    ''' <summary>
    ''' Shared test that returns False for the reserved sheet tags and True for any other IV2 text,
    ''' empty included; it reads Cells text, not the merge area.
    ''' </summary>
    Public Shared Function IsUserSheet(ByVal Sheet As IWorksheet) As Boolean
        Dim result As Boolean

        Select Case Sheet.Cells("IV2").Text
            Case "SUMMARY", "CURRENCIES", "MATERIAL", "WORKFORCE", "TIMEFRAMEM", "TIMEFRAMEW", "FAMILIES", "PLANNER", "CASHDATA", "MANUFACTURERS", "SUPPLIERS", "USER DEFINED FIELDS", "CUSTOM COLUMNS", "LIST BOX", "NAMES", "WBS"
                result = False
            Case Else
                result = True
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Used in absolute mode. Does nothing unless ColumnFactor1 &gt;= 0 and ColumnFactor2 &gt;
    ''' ColumnFactor1. For each row, offset 0 of rAbsoluteFactor is the absolute factor and offset 1
    ''' is the next column. Column 245 gets ABSOLUTE, RELATIVE or NO to record how the row was
    ''' classified.
    ''' </summary>
    Private Sub CheckFactors(ByVal Sheet As IWorksheet, ByVal nbRows As Integer, ByVal ColumnFactor1 As Integer, ByVal ColumnFactor2 As Integer, ByVal FromRow As Integer, ByVal ToRow As Integer)

        If ColumnFactor1 >= 0 And ColumnFactor2 > ColumnFactor1 Then

            Dim FromRowComputed As Integer = IIf(FromRow > 0 And ToRow >= FromRow, FromRow, 11)
            Dim rAbsoluteFactor As IRange = Sheet.Range(FromRowComputed, ColumnFactor1, CInt(IIf(FromRow > 0 And ToRow >= FromRow, ToRow, 10 + nbRows)), ColumnFactor2)  'column "Absolute factor"
            Dim rAbsoluteFactorHidden As IRange = Sheet.Range(FromRowComputed, 245, CInt(IIf(FromRow > 0 And ToRow >= FromRow, ToRow, 10 + nbRows)), 245)

            Dim ColAbsoluteFactor As String = Num2Column(ColumnFactor1)
            Dim colPercentageOfTotal As String = Num2Column(ColumnFactor2)

            Dim r As Integer

            ' A partial range gives ToRow - FromRow + 1 passes and the full range gives nbRows
            ' passes; with nbRows = 0 the loop does not run.
            For r = 0 To CInt(IIf(FromRow > 0 And ToRow >= FromRow, ToRow - FromRow, nbRows - 1))

                Dim bIsOutlined As Boolean = False
                ' A row counts as outlined when the row below it has a higher outline level; the r
                ' + 1 < 65535 guard stops the lookahead at that index.
                If (r + 1 < 65535) AndAlso (rAbsoluteFactor.Range(r + 1, 1).EntireRow.OutlineLevel > rAbsoluteFactor.Range(r, 1).EntireRow.OutlineLevel) Then
                    bIsOutlined = True
                End If

                If bIsOutlined = False Then  ' if not a non-editable detail row

                    ' Formulas use A1 rows r + FromRowComputed + 1 because range indexes start at
                    ' 0 and sheet rows at 1; with FromRowComputed 11 and r 0, the reference is row
                    ' 12. If offset 1 holds neither the plain link to summary D36 nor the relative
                    ' formula, the row is ABSOLUTE. Its absolute factor is then derived back as
                    ' (value - 1) / (D36 - 1), or 0 when D36 is 1.
                    If rAbsoluteFactor.Range(r, 1).Formula <> "=" & TabNameSummary & "!$D$36" And rAbsoluteFactor.Range(r, 1).Formula <> "=1+(" & TabNameSummary & "!$D$36-1)*" & ColAbsoluteFactor & Format(r + FromRowComputed + 1, "0") Then

                        If rAbsoluteFactorHidden.Range(r, 0).Text <> "ABSOLUTE" Then
                            rAbsoluteFactorHidden.Range(r, 0).Value = "ABSOLUTE"
                        End If

                        ' With D36 = 1.2 and a typed value of 1.3 at offset 1, the formula yields
                        ' 0.3 / 0.2 = 1.5; QDAPI.Common.ListSeparator supplies the argument
                        ' separator expected by the sheet.
                        If rAbsoluteFactor.Range(r, 0).Formula <> "=IF(" & TabNameSummary & "!$D$36<>1" & QDAPI.Common.ListSeparator & "(" & colPercentageOfTotal & Format(r + FromRowComputed + 1, "0") & "-1)/(" & TabNameSummary & "!$D$36-1)" & QDAPI.Common.ListSeparator & "0)" Then
                            rAbsoluteFactor.Range(r, 0).Formula = "=IF(" & TabNameSummary & "!$D$36<>1" & QDAPI.Common.ListSeparator & "(" & colPercentageOfTotal & Format(r + FromRowComputed + 1, "0") & "-1)/(" & TabNameSummary & "!$D$36-1)" & QDAPI.Common.ListSeparator & "0)"
                        End If

                    ElseIf (Not IsNumeric(rAbsoluteFactor.Range(r, 0).Value)) OrElse (rAbsoluteFactor.Range(r, 0).Value <> 1 And rAbsoluteFactor.Range(r, 0).Formula <> "=IF(" & TabNameSummary & "!$D$36<>1" & QDAPI.Common.ListSeparator & "(" & colPercentageOfTotal & Format(r + FromRowComputed + 1, "0") & "-1)/(" & TabNameSummary & "!$D$36-1)" & QDAPI.Common.ListSeparator & "0)") Then  'Case RELATIVE

                        If rAbsoluteFactorHidden.Range(r, 0).Text <> "RELATIVE" Then
                            rAbsoluteFactorHidden.Range(r, 0).Value = "RELATIVE"
                        End If

                        ' In a relative row, offset 1 is rebuilt from the absolute factor: with
                        ' D36 = 1.2 and 1.5 at offset 0, the result is 1 + 0.2 * 1.5 = 1.3.
                        If rAbsoluteFactor.Range(r, 1).Formula <> "=1+(" & TabNameSummary & "!$D$36-1)*" & ColAbsoluteFactor & Format(r + FromRowComputed + 1, "0") Then
                            rAbsoluteFactor.Range(r, 1).Formula = "=1+(" & TabNameSummary & "!$D$36-1)*" & ColAbsoluteFactor & Format(r + FromRowComputed + 1, "0")
                        End If

                    Else          'Case NORMAL

                        ' A normal row returns to factor 1 at offset 0 and a plain link to summary
                        ' D36 at offset 1.
                        If rAbsoluteFactorHidden.Range(r, 0).Text <> "NO" Then
                            rAbsoluteFactorHidden.Range(r, 0).Value = "NO"
                        End If

                        If rAbsoluteFactor.Range(r, 0).Value <> 1 Then
                            rAbsoluteFactor.Range(r, 0).Value = 1
                        End If


                        If rAbsoluteFactor.Range(r, 1).Formula <> "=" & TabNameSummary & "!$D$36" Then
                            rAbsoluteFactor.Range(r, 1).Formula = "=" & TabNameSummary & "!$D$36"
                        End If

                    End If

                Else  'a non-editable detail row

                    ' Outlined rows are marked NO and lose their value at offset 1.
                    If rAbsoluteFactorHidden.Range(r, 0).Text <> "NO" Then
                        rAbsoluteFactorHidden.Range(r, 0).Value = "NO"
                    End If

                    If rAbsoluteFactor.Range(r, 1).Text <> "" Then
                        rAbsoluteFactor.Range(r, 1).Value = ""
                    End If

                    If rAbsoluteFactor.Range(r, 1).Text <> "" Then
                        rAbsoluteFactor.Range(r, 1).Value = ""
                    End If

                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Resets each row to factor 1, the marker NO and, unless CleanOnlyFirstColumn is True, a plain
    ''' link to summary D36 at offset 1. It skips everything only when both column indexes are below
    ''' 1.
    ''' </summary>
    Private Sub CleanFactors(ByVal Sheet As IWorksheet, ByVal nbRows As Integer, ByVal ColumnFactor1 As Integer, ByVal ColumnFactor2 As Integer, ByVal CleanOnlyFirstColumn As Boolean, ByVal FromRow As Integer, ByVal ToRow As Integer)
        If Not (ColumnFactor1 < 1 And ColumnFactor2 < 1) Then

            Dim rAbsoluteFactor As IRange = Sheet.Range(CInt(IIf(FromRow > 0 And ToRow >= FromRow, FromRow, 11)), ColumnFactor1, CInt(IIf(FromRow > 0 And ToRow >= FromRow, ToRow, 10 + nbRows)), ColumnFactor2)
            Dim rAbsoluteFactorHidden As IRange = Sheet.Range(CInt(IIf(FromRow > 0 And ToRow >= FromRow, FromRow, 11)), 245, CInt(IIf(FromRow > 0 And ToRow >= FromRow, ToRow, 10 + nbRows)), 245)

            Dim ColAbsoluteFactor As String = Num2Column(ColumnFactor1)
            Dim colPercentageOfTotal As String = Num2Column(ColumnFactor2)

            Dim r As Integer

            For r = 0 To CInt(IIf(FromRow > 0 And ToRow >= FromRow, ToRow - FromRow, nbRows - 1))
                If CleanOnlyFirstColumn = False Then
                    'Automatisch cells
                    If rAbsoluteFactor.Range(r, 1).Formula <> "=" & TabNameSummary & "!$D$36" Then
                        rAbsoluteFactor.Range(r, 1).Formula = "=" & TabNameSummary & "!$D$36"
                    End If
                End If

                'User input cells
                If rAbsoluteFactor.Range(r, 0).Value <> 1 Then
                    rAbsoluteFactor.Range(r, 0).Value = 1
                End If

                If rAbsoluteFactorHidden.Range(r, 0).Text <> "NO" Then
                    rAbsoluteFactorHidden.Range(r, 0).Value = "NO"
                End If
            Next

            'Subtotals cells
            If ColumnFactor1 > 0 AndAlso Sheet.Cells(11 + nbRows, ColumnFactor1).Value <> 0 Then
                Sheet.Cells(11 + nbRows, ColumnFactor1).Value = 0
            End If

            If ColumnFactor2 > 0 AndAlso Sheet.Cells(11 + nbRows, ColumnFactor2).Value <> 0 Then
                Sheet.Cells(11 + nbRows, ColumnFactor2).Value = 0
            End If

        End If
    End Sub

End Class
End Namespace
