' Writes one WBS field definition into a fixed block of header rows of a single worksheet column,
' formats that column, and drives column updates in the expanded BOQ sheet.
' WriteWbsFieldDefinitionToWbsWorkbook fills rows 0 to 11 with the field's kind, id, formula,
' flags, edit letters and headers. It styles rows 10 to 12 through small helpers that map
' System.Drawing fonts, colours and alignments to SpreadsheetGear. Each of the three
' Update...InExpanded methods locates the column by the field's numeric id, unprotects the BOQ and
' rewrites the definition. It then adapts content depending on what changed between the old and
' new definition, refreshes column tables and optionally headers, and protects the BOQ again.
Imports QDAPI
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells

Namespace Quick_Devis.NET
Partial Public Class clBoq
    Implements ISpecialCommands

#Region "BOQ MACROS"

    ''' <summary>
    ''' Writes the accurate WBS column to  WBS workbook.
    ''' If the field already exists in the workbook (because the field is a primary one used as a default field for all estimates), it's updated, otherwise it's added in a new column
    ''' </summary>
    ''' <param name="field"></param>
    ''' <param name="worksheet"></param>
    ''' <param name="columnIndex">Index of the column where the field must be written</param>
    ''' <returns></returns>
    Private Function WriteWbsFieldDefinitionToWbsWorkbook(ByVal field As QDAPI.WbsField, worksheet As SpreadsheetGear.IWorksheet, ByVal columnIndex As Integer) As Boolean
        ' A missing worksheet makes the method return False before any cell is touched.
        If worksheet Is Nothing Then
            Return False
        End If

        ' Column indexes are zero-based, so the accepted range 26 to 255 runs from column AA to
        ' column IV; anything outside it returns False and nothing is written.
        If columnIndex < 26 OrElse columnIndex > 255 Then
            Return False
        End If


        'Allows to manage multicolumn breakdown
        If field.IsMulticolumnBreakdownMasterField Then
            ' The master field itself gets no column: each of its discrete-value fields is
            ' written, in ascending Formatting.ColumnPosition, to consecutive columns from
            ' columnIndex on. For example, children with positions 2, 0 and 1 starting at column
            ' 30 land in 30 (position 0), 31 (position 1) and 32 (position 2). Each child call
            ' repeats the range check, so a child pushed past column 255 is not written.
            For Each fld In field.BreakdownInfo.MasterBreakdown.BreakdownByDiscreteValues.OrderBy(Function(item) item.Formatting.ColumnPosition)
                WriteWbsFieldDefinitionToWbsWorkbook(fld, worksheet, columnIndex)
                columnIndex += 1
            Next
            ' Returning here skips all the per-column rows below, which the child calls write
            ' instead.
            Return True
        End If

        'Write the basic info on the column
        worksheet.Cells(0, columnIndex).Value = WbsFieldsRepository.GetFieldAlternateKind(field)
        ' Row 1 holds the field's NumericID, the same value the update methods pass to
        ' GetColumnForFieldInExpanded.
        worksheet.Cells(1, columnIndex).Value = field.NumericID
        ' Row 2 is "x" when the field carries a formula and empty otherwise.
        If field.HasFormula Then
            worksheet.Cells(2, columnIndex).Value = "x"
        Else
            worksheet.Cells(2, columnIndex).Value = ""
        End If
        ' Row 3 is cleared first so that kinds without a totals mode, and ShowInTotals values
        ' outside the three handled ones, leave it empty.
        worksheet.Cells(3, columnIndex).Value = ""

        Dim showInTotals As Boolean = False
        ' Only NamedHotspot, Hotspot and Progress fields record a totals mode; Standard and User
        ' fields, and any other kind, keep showInTotals False.
        Select Case field.Kind
            Case Ixdaza.CommonApi.WbsFieldKind.Standard,
                Ixdaza.CommonApi.WbsFieldKind.User
                showInTotals = False

            Case Ixdaza.CommonApi.WbsFieldKind.NamedHotspot,
                 Ixdaza.CommonApi.WbsFieldKind.Hotspot,
                 Ixdaza.CommonApi.WbsFieldKind.Progress
                showInTotals = True
        End Select
        If showInTotals Then
            Select Case field.ShowInTotals
                Case Ixdaza.CommonApi.FieldShowInTotalsKind.Nothing
                    worksheet.Cells(3, columnIndex).Value = "Nothing"
                Case Ixdaza.CommonApi.FieldShowInTotalsKind.Sum
                    worksheet.Cells(3, columnIndex).Value = "Sum"
                Case Ixdaza.CommonApi.FieldShowInTotalsKind.Formula
                    worksheet.Cells(3, columnIndex).Value = "Formula"
            End Select
        End If


        ' The field formula is converted with 4, the same row it is written into, and with the
        ' field's ConstructedID, then adapted to the current culture before being set as the row 4
        ' formula.
        Dim formula As String = ConvertFieldFormulaToExcelFormula(field.Formula, 4, field.ConstructedID)
        formula = Common.FormatFormulaToCurrentCulture(formula)
        worksheet.Cells(4, columnIndex).Formula = formula
        ' Row 5 stores the column width as text; the real column width is applied further down
        ' from the same value.
        DetailedValues.SetText(5, columnIndex, field.Formatting.ColumnWidth.ToString())

        ' Row 6 collects one letter per flag in the fixed order Z, Q, E, P, W, U, then exactly one
        ' of H or V. For example, a user field that returns its value to the estimate quantity, is
        ' hidden in progress, has neither ShowTotals nor UseUnit and is not hidden by the
        ' administrator gives "ZPV".
        worksheet.Cells(6, columnIndex).Value = ""

        If field.ReturnValueToQuantityOfEstimate Then
            worksheet.Cells(6, columnIndex).Value &= "Z"
        End If
        If field.ReturnValueToQuantityOfProgress Then
            worksheet.Cells(6, columnIndex).Value &= "Q"
        End If
        If Not field.VisibleInEstimate Then
            worksheet.Cells(6, columnIndex).Value &= "E"
        End If
        If Not field.VisibleInProgress Then
            worksheet.Cells(6, columnIndex).Value &= "P"
        End If

        ' The W and U flags come from a User field. For a User field that is the field itself, and
        ' for a Progress field it is the field it references, provided that one is of kind User.
        ' Other kinds leave masterField Nothing and get neither flag.
        Dim masterField As QDAPI.WbsField = Nothing
        If field.Kind = Ixdaza.CommonApi.WbsFieldKind.User Then
            masterField = field
        ElseIf field.Kind = Ixdaza.CommonApi.WbsFieldKind.Progress Then
            Dim referencedField = WbsFieldsRepository.GetReferencedFieldOfProgressField(field)
            If referencedField IsNot Nothing AndAlso referencedField.Kind = Ixdaza.CommonApi.WbsFieldKind.User Then
                masterField = referencedField
            End If
        End If
        If masterField IsNot Nothing Then
            Dim masterfld = masterField.BreakdownInfo.GetMasterField()
            ' The flags are only written when the validator allows totals and units for the main
            ' breakdown field of the breakdown master.
            If WbsFieldsRepository.Validator.IsAllowedShowTotalsAndUseUnit(masterfld.BreakdownInfo.MasterBreakdown.BreakdownMainField) Then
                If masterField.BreakdownInfo.ShowTotals Then
                    worksheet.Cells(6, columnIndex).Value &= "W"
                End If
                If masterField.BreakdownInfo.UseUnit Then
                    worksheet.Cells(6, columnIndex).Value &= "U"
                End If
            End If
        End If

        ' H marks a column hidden by the administrator and V any other, so row 6 always ends with
        ' one of them.
        If field.Formatting.HiddenByAdmin Then
            worksheet.Cells(6, columnIndex).Value &= "H"
        Else
            worksheet.Cells(6, columnIndex).Value &= "V"
        End If
        ' Row 8 is reset here and then filled according to the row 0 kind text.
        worksheet.Cells(7, columnIndex).Value = field.PartialColumnIdFromRow7
        worksheet.Cells(8, columnIndex).Value = ""
        Select Case worksheet.Cells(0, columnIndex).Text
            Case "Field"
                Dim breakdownMaster = field.BreakdownInfo.GetMasterField()
                ' A "Field" column records the field by which its breakdown master breaks down.
                worksheet.Cells(8, columnIndex).Value = breakdownMaster.BreakdownInfo.MasterBreakdown.BreakdownByField

            Case "ExpandedField"
                ' An "ExpandedField" ConstructedID is split on '+'; the second part goes to row 8
                ' and, for a non-editable column, the third part goes to row 9. For "A+B+C", row 8
                ' gets "B" and row 9 gets "C"; an id without '+' leaves row 8 empty.
                Dim splittedConstructedId As String() = field.ConstructedID.Split("+"c)
                If splittedConstructedId.Length > 1 Then
                    worksheet.Cells(8, columnIndex).Value = splittedConstructedId(1)
                End If

            Case Else
                'QUESTION 15 OCTOBRE 2013 quid des champs NamedHotspot utilisateurs ?
                If field.Kind = Ixdaza.CommonApi.WbsFieldKind.User AndAlso worksheet.Cells(0, columnIndex).Text = "User" Then
                    worksheet.Cells(8, columnIndex).Value = "C"
                End If
                If field.Kind = Ixdaza.CommonApi.WbsFieldKind.Hotspot Then
                    Select Case field.Mnemonic
                        Case "TaskInGantt", "Gantt_Duration", "Gantt_StartDate", "Gantt_EndDate"
                            worksheet.Cells(8, columnIndex).Value = "C"
                    End Select
                End If
                If worksheet.Cells(0, columnIndex).Text = "User" AndAlso field.Kind = Ixdaza.CommonApi.WbsFieldKind.User Then
                    Dim userMasterField = field.BreakdownInfo.GetMasterField()
                    'Appliquer une methode centralisée COMMON IsMinuteField Pour Minutes_ et Column editable
                    If MinutesFields.ContainsKey(userMasterField.BreakdownInfo.MasterBreakdown.BreakdownMainField) Then
                        Dim colDef As QDAPI.ColumnDefiner = MinutesFields(userMasterField.BreakdownInfo.MasterBreakdown.BreakdownMainField)
                        Dim colDefProgress As QDAPI.ColumnDefiner = colDef
                        If colDef.ProgressField <> "" AndAlso MinutesFields.ContainsKey(colDef.ProgressField) Then 'met a jour le colDef
                            colDefProgress = MinutesFields(colDefProgress.ProgressField)
                        End If
                        'Meme methode que dans la boq calc -> Verifier si on a pas deux fois la meme variable ?
                        If colDefProgress.FromWhichTableWBS <> QDAPI.FromWhichTableEnum.FromPSPTable AndAlso colDefProgress.FromWhichTable <> QDAPI.FromWhichTableEnum.COMMUNExProgress AndAlso colDefProgress.ColumnId <> "WBS_Level" Then

                            ' "E" is appended when the return field is WBS oriented. It is also
                            ' appended when the field comes from the WBS or PSP table with an
                            ' undefined or mean-type sum; MeanByWbsLevel only counts when the
                            ' field has no BreakdownByField.
                            If colDefProgress.WBSOrientedReturnField Then
                                worksheet.Cells(8, columnIndex).Value &= "E"
                            Else

                                If colDefProgress.FromWhichTable = QDAPI.FromWhichTableEnum.WBSTable OrElse colDefProgress.FromWhichTable = QDAPI.FromWhichTableEnum.PSPTable Then
                                    If (colDefProgress.SumType = QDAPI.ColumnDefiner.ESumType.NotDefined OrElse colDefProgress.SumType = QDAPI.ColumnDefiner.ESumType.GroupMean OrElse colDefProgress.SumType = QDAPI.ColumnDefiner.ESumType.MeanOnSelection OrElse (colDefProgress.SumType = QDAPI.ColumnDefiner.ESumType.MeanByWbsLevel AndAlso field.BreakdownInfo.MasterBreakdown.BreakdownByField = "")) Then
                                        worksheet.Cells(8, columnIndex).Value &= "E"
                                    End If
                                End If
                            End If

                        End If
                    End If
                End If

        End Select

        ' Row 9 is cleared and then receives edit or display letters for editable kinds, or
        ' breakdown values for non-editable "Field" and "ExpandedField" columns.
        worksheet.Cells(9, columnIndex).Value = ""

        Dim isEditable = False
        ' Hotspot and NamedHotspot fields are always editable, User fields only when row 0 reads
        ' "User", and Standard and Progress fields never.
        Select Case field.Kind
            Case Ixdaza.CommonApi.WbsFieldKind.NamedHotspot, Ixdaza.CommonApi.WbsFieldKind.Hotspot
                isEditable = True
            Case Ixdaza.CommonApi.WbsFieldKind.User
                'Gere les minutes
                If worksheet.Cells(0, columnIndex).Text = "User" Then
                    isEditable = True
                End If
            Case Ixdaza.CommonApi.WbsFieldKind.Standard
            Case Ixdaza.CommonApi.WbsFieldKind.Progress
        End Select
        If isEditable Then
            'L'edition est autorise ... y a t'il une formule ? et a l'interieur de mode break ?
            Dim Edit As String = ""
            ' Upper-case letters come from EditContext when editing is allowed with a non-None
            ' context; otherwise lower-case ones come from DisplayContext, in the order B, M, T,
            ' S. S is added when the InSecondaries bit is absent, whereas B, M and T need their
            ' bit set. For example, an EditContext of InGlobal plus InTotals without InSecondaries
            ' gives "BTS".
            If field.EditAllowed AndAlso field.EditContext <> Ixdaza.CommonApi.WbsFieldAllowedContext.None Then
                'NOTE DV SI IL Y A UN CHAMP CAL DANS UNE BDREAKDOWN, ILS ONT LA MEME POLITIQUE DE Saisie/affichage
                If (field.EditContext And Ixdaza.CommonApi.WbsFieldAllowedContext.InGlobal) <> 0 Then
                    Edit = Edit & "B"
                End If
                If (field.EditContext And Ixdaza.CommonApi.WbsFieldAllowedContext.InMaster) <> 0 Then
                    Edit = Edit & "M"
                End If
                If (field.EditContext And Ixdaza.CommonApi.WbsFieldAllowedContext.InTotals) <> 0 Then
                    Edit = Edit & "T"
                End If
                If (field.EditContext And Ixdaza.CommonApi.WbsFieldAllowedContext.InSecondaries) = 0 Then
                    Edit = Edit & "S"
                End If
            Else
                'ici edit n'est pas activé alors on teste le display...
                'A priori, le display est TOUJOURS activé sinon le champ ne serait jamais visible du tout
                If (field.DisplayContext And Ixdaza.CommonApi.WbsFieldAllowedContext.InGlobal) <> 0 Then
                    Edit = Edit & "b"
                End If
                If (field.DisplayContext And Ixdaza.CommonApi.WbsFieldAllowedContext.InMaster) <> 0 Then
                    Edit = Edit & "m"
                End If
                If (field.DisplayContext And Ixdaza.CommonApi.WbsFieldAllowedContext.InTotals) <> 0 Then
                    Edit = Edit & "t"
                End If
                If (field.DisplayContext And Ixdaza.CommonApi.WbsFieldAllowedContext.InSecondaries) = 0 Then
                    Edit = Edit & "s"
                End If
            End If
            worksheet.Cells(9, columnIndex).Value &= Edit
        Else
            Select Case worksheet.Cells(0, columnIndex).Text
                ' A master breakdown field stores all its discrete values as one string in row 9,
                ' any other field only its own discrete value.
                Case "Field"
                    'il faudra noter la breakdown dans ce field
                    If field.BreakdownInfo.Kind = Ixdaza.CommonApi.WbsBreakdownFieldKind.Master Then
                        DetailedValues.SetText(9, columnIndex, field.BreakdownInfo.MasterBreakdown.GetDiscreteValuesAsString())
                    Else
                        DetailedValues.SetText(9, columnIndex, field.BreakdownInfo.DiscreteValue.Value)
                    End If
                Case "ExpandedField"
                    'Retour des valeurs d'origine 
                    Dim items() As String = field.ConstructedID.Split("+"c)
                    If items.Length > 2 Then
                        DetailedValues.SetText(9, columnIndex, items(2))
                    End If
            End Select
        End If

        ' Row 10 holds the main header: text starting with "=" after leading blanks is set as a
        ' formula, and anything else is written as literal text through DetailedValues.SetText.
        If field.FieldName.TrimStart().StartsWith("=") Then
            worksheet.Cells(10, columnIndex).Formula = field.FieldName
        Else
            DetailedValues.SetText(10, columnIndex, field.FieldName)
        End If

        ' When a sub header is present and row 11 belongs to a merge covering exactly rows 10 and
        ' 11 of this column, the merge is undone so row 11 can show its own content.
        If (Not String.IsNullOrEmpty(field.SubHeader)) AndAlso worksheet.Cells(11, columnIndex).MergeCells AndAlso
           worksheet.Cells(11, columnIndex).MergeArea.Equals(worksheet.Cells(10, columnIndex, 11, columnIndex)) Then
            worksheet.Cells(11, columnIndex).MergeArea.UnMerge()
        End If

        ' The sub header follows the same formula-or-text rule as the main header.
        If field.SubHeader.TrimStart().StartsWith("=") Then
            worksheet.Cells(11, columnIndex).Formula = field.SubHeader
        Else
            DetailedValues.SetText(11, columnIndex, field.SubHeader)
        End If

        ' Conditional formatting is stored as custom data of the column under the
        ' "ConditionalFormat" section. An empty formula or a bare "=" stores Nothing. Any other
        ' formula is first converted by ConvertConditionalFormulaToOldFormat with the field's
        ' ConstructedID.
        Dim section As String = "ConditionalFormat"
        If String.IsNullOrEmpty(field.ConditionalFormula) OrElse field.ConditionalFormula = "=" Then
            WbsFieldsRepository.SetExpandedWbsSheetCustomData(worksheet, columnIndex, section, Nothing)
        Else
            Dim ConditionalFormat As String = field.ConditionalFormula
            ConditionalFormat = ConvertConditionalFormulaToOldFormat(ConditionalFormat, field.ConstructedID)

            WbsFieldsRepository.SetExpandedWbsSheetCustomData(worksheet, columnIndex, section, ConditionalFormat)
        End If

        ' Width and visibility are applied to the entire column, so the definition rows are hidden
        ' along with the data.
        worksheet.Cells(0, columnIndex).EntireColumn.ColumnWidth = field.Formatting.ColumnWidth

        If WbsFieldsRepository.IsColumnVisible(field) Then
            worksheet.Cells(0, columnIndex).EntireColumn.Hidden = False
        Else
            worksheet.Cells(0, columnIndex).EntireColumn.Hidden = True
        End If

        'SPECIFICATION DES FORMATS PAR COLONNE
        Dim targetCell As IRange

        'Corps de colonne
        targetCell = worksheet.Cells(12, columnIndex)
        ' Row 12, the first body row, gets the complete data formatting, including the number
        ' format passed through clGlobalization and the fill pattern and colours. The two header
        ' rows below get font and alignment only.
        ConvertSystemFontToSpreadsheetgear(field.Formatting.DataFormatting.Font, targetCell.Font)
        targetCell.Font.Color = ConvertSystemColorToSpreadsheetgear(field.Formatting.DataFormatting.ForeColor)
        targetCell.HorizontalAlignment = ConvertInternalHAlignToSpreadsheetgear(field.Formatting.DataFormatting.HorizontalAlign)
        targetCell.NumberFormat = QDAPI.clGlobalization.FormatNumberToGlobal(field.Formatting.DataFormatting.NumberFormat)
        targetCell.Orientation = field.Formatting.DataFormatting.Orientation
        targetCell.Interior.PatternColor = ConvertSystemColorToSpreadsheetgear(field.Formatting.DataFormatting.PatternColor)
        targetCell.Interior.Pattern = field.Formatting.DataFormatting.PatternStyle
        targetCell.Interior.Color = ConvertSystemColorToSpreadsheetgear(field.Formatting.DataFormatting.BackgroundColor)
        targetCell.ShrinkToFit = field.Formatting.DataFormatting.ShrinkToFit
        targetCell.Font.Subscript = field.Formatting.DataFormatting.Subscript
        targetCell.Font.Superscript = field.Formatting.DataFormatting.Superscript
        targetCell.Font.Underline = field.Formatting.DataFormatting.UnderlineStyle
        targetCell.VerticalAlignment = ConvertInternalVAlignToSpreadsheetgear(field.Formatting.DataFormatting.VerticalAlign)
        targetCell.WrapText = field.Formatting.DataFormatting.WrapText

        'Ligne d'entête 1
        targetCell = worksheet.Cells(10, columnIndex)
        ' Header row 10 is styled from Header1Formatting, without number format or fill.
        ConvertSystemFontToSpreadsheetgear(field.Formatting.Header1Formatting.Font, targetCell.Font)
        targetCell.Font.Color = ConvertSystemColorToSpreadsheetgear(field.Formatting.Header1Formatting.ForeColor)
        targetCell.HorizontalAlignment = ConvertInternalHAlignToSpreadsheetgear(field.Formatting.Header1Formatting.HorizontalAlign)
        targetCell.Orientation = field.Formatting.Header1Formatting.Orientation
        targetCell.ShrinkToFit = field.Formatting.Header1Formatting.ShrinkToFit
        targetCell.Font.Subscript = field.Formatting.Header1Formatting.Subscript
        targetCell.Font.Superscript = field.Formatting.Header1Formatting.Superscript
        targetCell.Font.Underline = field.Formatting.Header1Formatting.UnderlineStyle
        targetCell.VerticalAlignment = ConvertInternalVAlignToSpreadsheetgear(field.Formatting.Header1Formatting.VerticalAlign)
        targetCell.WrapText = field.Formatting.Header1Formatting.WrapText

        'Ligne d'entête 2
        targetCell = worksheet.Cells(11, columnIndex)
        ' Header row 11 uses Header2Formatting in the same way.
        ConvertSystemFontToSpreadsheetgear(field.Formatting.Header2Formatting.Font, targetCell.Font)
        targetCell.Font.Color = ConvertSystemColorToSpreadsheetgear(field.Formatting.Header2Formatting.ForeColor)
        targetCell.HorizontalAlignment = ConvertInternalHAlignToSpreadsheetgear(field.Formatting.Header2Formatting.HorizontalAlign)
        targetCell.Orientation = field.Formatting.Header2Formatting.Orientation
        targetCell.ShrinkToFit = field.Formatting.Header2Formatting.ShrinkToFit
        targetCell.Font.Subscript = field.Formatting.Header2Formatting.Subscript
        targetCell.Font.Superscript = field.Formatting.Header2Formatting.Superscript
        targetCell.Font.Underline = field.Formatting.Header2Formatting.UnderlineStyle
        targetCell.VerticalAlignment = ConvertInternalVAlignToSpreadsheetgear(field.Formatting.Header2Formatting.VerticalAlign)
        targetCell.WrapText = field.Formatting.Header2Formatting.WrapText

        ' Apart from the multicolumn branch, this is the only path that returns True, reached once
        ' every row of the column has been written.
        Return True
    End Function

    ''' <summary>
    ''' ToArgb packs alpha, red, green and blue into one integer and FromArgb reads the same layout,
    ''' so the colour and its alpha channel carry over unchanged.
    ''' </summary>
    Private Shared Function ConvertSystemColorToSpreadsheetgear(ByVal color As System.Drawing.Color) As SpreadsheetGear.Color
        Return SpreadsheetGear.Color.FromArgb(color.ToArgb())
    End Function

    ''' <summary>
    ''' Copies style flags, name and size from a System.Drawing font onto an existing
    ''' SpreadsheetGear font in place; the size is taken in points whatever unit the source font
    ''' uses.
    ''' </summary>
    Private Shared Sub ConvertSystemFontToSpreadsheetgear(ByVal srcFont As System.Drawing.Font, ByVal dstFont As SpreadsheetGear.IFont)
        dstFont.Bold = srcFont.Bold
        dstFont.Italic = srcFont.Italic
        dstFont.Strikethrough = srcFont.Strikeout

        dstFont.Underline = CType(srcFont.Underline, UnderlineStyle)
        dstFont.Name = srcFont.Name
        dstFont.Size = srcFont.SizeInPoints
    End Sub


    ''' <summary>
    ''' Each internal alignment maps to the SpreadsheetGear value of the same name; a value not
    ''' listed falls back to Left.
    ''' </summary>
    Public Shared Function ConvertInternalHAlignToSpreadsheetgear(ByVal hAlign As Ixdaza.CommonApi.ColumnHalign) As HAlign
        Dim horizontalAlign As HAlign = HAlign.Left
        Select Case hAlign
            Case Ixdaza.CommonApi.ColumnHalign.Center
                horizontalAlign = HAlign.Center
            Case Ixdaza.CommonApi.ColumnHalign.Centeracrosselection
                horizontalAlign = HAlign.CenterAcrossSelection
            Case Ixdaza.CommonApi.ColumnHalign.Distributed
                horizontalAlign = HAlign.Distributed
            Case Ixdaza.CommonApi.ColumnHalign.Fill
                horizontalAlign = HAlign.Fill
            Case Ixdaza.CommonApi.ColumnHalign.General
                horizontalAlign = HAlign.General
            Case Ixdaza.CommonApi.ColumnHalign.Justify
                horizontalAlign = HAlign.Justify
            Case Ixdaza.CommonApi.ColumnHalign.Left
                horizontalAlign = HAlign.Left
            Case Ixdaza.CommonApi.ColumnHalign.Right
                horizontalAlign = HAlign.Right
        End Select
        Return horizontalAlign
    End Function
    ''' <summary>
    ''' Same mapping for vertical alignment, with Bottom as the fallback for unlisted values.
    ''' </summary>
    Private Shared Function ConvertInternalVAlignToSpreadsheetgear(ByVal vAlign As Ixdaza.CommonApi.ColumnValign) As VAlign
        Dim verticalAlign As VAlign = VAlign.Bottom
        Select Case vAlign
            Case Ixdaza.CommonApi.ColumnValign.Bottom
                verticalAlign = VAlign.Bottom
            Case Ixdaza.CommonApi.ColumnValign.Center
                verticalAlign = VAlign.Center
            Case Ixdaza.CommonApi.ColumnValign.Distributed
                verticalAlign = VAlign.Distributed
            Case Ixdaza.CommonApi.ColumnValign.Justify
                verticalAlign = VAlign.Justify
            Case Ixdaza.CommonApi.ColumnValign.Top
                verticalAlign = VAlign.Top
        End Select
        Return verticalAlign
    End Function

    ''' <summary>
    ''' Handles free and special fields. Besides rewriting the definition, it can rebuild totals,
    ''' clear and refill column values and formulas, and mark selling prices, depending on what
    ''' changed.
    ''' </summary>
    Private Sub UpdateFreeOrSpecialFieldColumnInExpanded(ByVal newFieldDef As QDAPI.WbsField, ByVal oldFieldDef As QDAPI.WbsField, ByVal hintColumnIndex As Integer, ByVal refreshHeaders As Boolean, ByVal adaptValues As Boolean)
        ' The column is first sought by NumericID. Only when that gives a negative result is the
        ' hint used, and a hint outside 26 to 255 ends the method before the BOQ is unprotected.
        Dim columnIndex As Integer = GetColumnForFieldInExpanded(newFieldDef.NumericID, True)
        If columnIndex < 0 Then
            If hintColumnIndex >= 26 AndAlso hintColumnIndex <= 255 Then
                columnIndex = hintColumnIndex
            Else
                'unexpected...
                Return
            End If
        End If

        ' The BOQ stays unprotected from here until the ProtectBOQ call at the end, so every write
        ' below happens in between.
        Me.frmEstimate.UnprotectBOQ()

        'Write the field definition and access properties to WBS Workbook
        WriteWbsFieldDefinitionToWbsWorkbook(newFieldDef, ExpandedWorksheet, columnIndex)

        If adaptValues Then 'does it correspond to an import operation ??

            ' Sum formulas in the totals are rebuilt for a new field or when the totals mode
            ' changed.
            If oldFieldDef Is Nothing OrElse oldFieldDef.ShowInTotals <> newFieldDef.ShowInTotals Then
                'Reset the formula in the totals and reapply sum formula or nothing formula
                CreateSumFields(columnIndex, False)  'recreate sum formula
            End If

            ' Values are reset when there is no old definition, when the edit or display contexts
            ' or the presence of a formula changed, or when the formula text differs ignoring
            ' case.
            If oldFieldDef Is Nothing OrElse oldFieldDef.EditContext <> newFieldDef.EditContext OrElse
               oldFieldDef.DisplayContext <> newFieldDef.DisplayContext OrElse
               oldFieldDef.HasFormula <> newFieldDef.HasFormula OrElse
               (newFieldDef.HasFormula AndAlso Not oldFieldDef.Formula.Equals(newFieldDef.Formula, StringComparison.OrdinalIgnoreCase)) Then

                ' Editable cells of the column are unlocked first. Then the estimate adapts the
                ' _Owner and _MergeId columns, while other columns are cleared and refilled.
                UnlockEditableFieldsForColumn(columnIndex)
                Select Case newFieldDef.ConstructedID
                    Case "_Owner", "_MergeId"
                        estimate.AdaptOwnerAndGuidInExpanded("")

                    Case Else
                        'Description and unit columns are managed with UpdateSellingPrices
                        If Not newFieldDef.ConstructedID.StartsWith("Description".ToUpper() & "_") AndAlso Not newFieldDef.ConstructedID.StartsWith("Unit".ToUpper() & "_") Then
                            ' The clearing range is the whole column except the free area. After
                            ' clearing, AdaptWBSColumnInExpanded refills it, and a non-empty field
                            ' formula is then passed to SetColumnFormula for the column.
                            Dim deleteRange As IRange = GetValidRange(clBoq.ValidRangeType.AllExceptFreeArea, Me.ExpandedWorksheet.Cells(0, columnIndex).EntireColumn)
                            If adaptValues Then
                                deleteRange.ClearContents()

                                'Adapt values in column
                                'QUESTION !!!! le AdaptWBSColumnInExpended eclate toute colonne field etendu -> verifier si c'est desireable pour les champs TaskName... dans tous les cas efficace ?
                                Me.AdaptWBSColumnInExpanded("", columnIndex, newFieldDef.ConstructedID)
                            End If

                            'Adapt formula in column
                            If newFieldDef.HasFormula AndAlso Not newFieldDef.Formula = "" Then
                                SetColumnFormula(newFieldDef.Formula, columnIndex, True)
                            End If
                        End If

                End Select

            End If

            If oldFieldDef Is Nothing OrElse
               (Not oldFieldDef.ReturnValueToQuantityOfProgress AndAlso newFieldDef.ReturnValueToQuantityOfProgress) Then
                'if a field is incremented to the quantity of progress, there may be values in estimated selling prices, that should be set to n.a.
                SetNAinSellingPrices()
            End If
        End If

        'Update table and eventually headers
        If oldFieldDef Is Nothing OrElse Not oldFieldDef.Equals(newFieldDef) Then
            ' Column tables are refilled only for a new definition or one that WbsField.Equals
            ' reports as different; headers are refreshed as well only when refreshHeaders is set.
            FillColumnTables()
            If refreshHeaders Then
                FillColumnHeaders()
            End If
        End If

        ' Re-protects the BOQ; the early return at the top neither reaches this point nor
        ' unprotects the BOQ.
        Me.frmEstimate.ProtectBOQ()
    End Sub

    ''' <summary>
    ''' Handles native fields: the definition is rewritten but column values and formulas are left
    ''' as they are, unlike the free and special field update.
    ''' </summary>
    Private Sub UpdateNativeFieldColumnInExpanded(ByVal newFieldDef As QDAPI.WbsField, ByVal oldFieldDef As QDAPI.WbsField, ByVal hintColumnIndex As Integer, ByVal refreshHeaders As Boolean)
        Dim columnIndex As Integer = GetColumnForFieldInExpanded(newFieldDef.NumericID, True)
        If columnIndex < 0 Then
            If hintColumnIndex >= 26 AndAlso hintColumnIndex <= 255 Then
                columnIndex = hintColumnIndex
            Else
                'unexpected...
                Return
            End If
        End If

        Me.frmEstimate.UnprotectBOQ()

        'Write the field definition and access properties to WBS Workbook
        WriteWbsFieldDefinitionToWbsWorkbook(newFieldDef, ExpandedWorksheet, columnIndex)

        ' Table and header refresh follow the same changed-definition rule as for free and special
        ' fields.
        If oldFieldDef Is Nothing OrElse Not oldFieldDef.Equals(newFieldDef) Then
            'Update table and eventually headers
            FillColumnTables()
            If refreshHeaders Then
                FillColumnHeaders()
            End If
        End If
        Me.frmEstimate.ProtectBOQ()
    End Sub

    ''' <summary>
    ''' Handles progress fields; progress values are recomputed through AdaptProgressInExpanded when
    ''' the field is new or its ProgressField or ProgressStatement changed.
    ''' </summary>
    Private Sub UpdateProgressFieldColumnInExpanded(ByVal newFieldDef As QDAPI.WbsField, ByVal oldFieldDef As QDAPI.WbsField, ByVal hintColumnIndex As Integer, ByVal refreshHeaders As Boolean)
        Dim columnIndex As Integer = GetColumnForFieldInExpanded(newFieldDef.NumericID, True)
        If columnIndex < 0 Then
            If hintColumnIndex >= 26 AndAlso hintColumnIndex <= 255 Then
                columnIndex = hintColumnIndex
            Else
                'unexpected...
                Return
            End If
        End If

        Me.frmEstimate.UnprotectBOQ()

        'Write the field definition and access properties to WBS Workbook
        WriteWbsFieldDefinitionToWbsWorkbook(newFieldDef, ExpandedWorksheet, columnIndex)

        If oldFieldDef Is Nothing OrElse
           Not oldFieldDef.ProgressField = newFieldDef.ProgressField OrElse
           Not oldFieldDef.ProgressStatement = newFieldDef.ProgressStatement Then
            Me.AdaptProgressInExpanded()
        End If

        If oldFieldDef Is Nothing OrElse Not oldFieldDef.Equals(newFieldDef) Then
            'Update table and eventually headers
            FillColumnTables()
            If refreshHeaders Then
                FillColumnHeaders()
            End If
        End If
        Me.frmEstimate.ProtectBOQ()
    End Sub

#End Region

End Class
End Namespace
