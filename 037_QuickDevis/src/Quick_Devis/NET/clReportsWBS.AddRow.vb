' Fills one worksheet row of a report from field values that are keyed first by field name and
' then by row id. The row is first classified (collapsed group header, collapsed set, row taken
' from the base, expanded parent or normal row). That class, the group level and a marker letter
' in the FreeField text choose database, group and colour offsets, which clColorMixer turns into
' the row's fill colour. Each variable column then has its font flags set, its colour mixed, a
' source field chosen from the column context, and its value written. Finally, template formulas
' are copied into user columns and marker numbers are written to DetailedValues; each step relies
' on the row class and offsets computed before it.
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells


Namespace Quick_Devis.NET
Partial Public Class clReportsWBS
    Inherits clReports
    Implements MelneRia.IEditColumns


    ''' <summary>
    ''' RowId indexes the inner dictionaries of Fields, and ActualRow is the sheet row being
    ''' written. Fields is indexed directly, so it must contain SetVisibility, SetDepth,
    ''' IsGroupHeader, ReferenceToInternalArticle, LineNumber and FreeField, plus any field name
    ''' chosen for a column below. A missing key raises KeyNotFoundException. CorrectionFactors may
    ''' be Nothing. CollapsedValues only matters for level-1 groups when group detail prices are
    ''' hidden.
    ''' </summary>
    Private Sub AddRow(RowId As Integer, Fields As Dictionary(Of String, Dictionary(Of Integer, Object)), ActualRow As Integer, AdaptAllFormatting As Boolean, level As Integer, IsOption As Integer, CorrectionFactors As Dictionary(Of Integer, Double), CollapsedValues As Boolean, TotalRow As Boolean)


        Dim Worksheet = ExpandedWorksheet
        ' WorksheetValues is the same sheet seen through IValues, so plain values can be set
        ' without building IRange objects; formatting still goes through Worksheet.Cells.
        Dim WorksheetValues As IValues = Worksheet

        Dim RowType As KindOfRow = KindOfRow.NormalRow


        Dim Collapsed As Integer = Fields("SetVisibility")(RowId)
        Dim Depth As Integer = Fields("SetDepth")(RowId)
        ' NextDepth defaults to the row's own depth, so the last row can never satisfy the
        ' NextDepth = Depth + 1 test and is never classed as an expanded parent. Example: depths 1
        ' then 2 give NextDepth 2 = 1 + 1, so the row is a parent.
        Dim NextDepth As Object = Depth
        ' Reading RowId + 1 assumes the row ids in SetDepth run contiguously from 0 up to Count -
        ' 1.
        If RowId < Fields("SetDepth").Count - 1 Then
            NextDepth = CInt(Fields("SetDepth")(RowId + 1))
        End If
        Dim IsGroup As Integer = Fields("IsGroupHeader")(RowId)
        Dim keyref As String = Fields("ReferenceToInternalArticle")(RowId)
        Dim LineNumber As Integer = Fields("LineNumber")(RowId)
        ' The branches are tested in order and the first match wins, so a group header whose
        ' contents are not reported is treated as collapsed even if its other fields would also
        ' match later branches.
        If IsGroup <> 0 AndAlso Not ReportSettings.ReportGroupsContents Then
            RowType = KindOfRow.CollapsedGroupHeader
        ElseIf Collapsed = 1 And Not (LineNumber = 100000) Then
            If keyref = "" Then
                RowType = KindOfRow.CollapsedSet
            Else
                RowType = KindOfRow.CollapsedSetFromBase
            End If
        ElseIf keyref <> "" Then
            ' An article row that opens a deeper level (not collapsed, depth above 0, next row one
            ' level deeper) is an expanded parent; any other article row is FirstRowFromBase.
            If Collapsed = 0 AndAlso Depth > 0 AndAlso NextDepth = Depth + 1 Then
                RowType = KindOfRow.ExpandedRowFromBase
            Else
                RowType = KindOfRow.FirstRowFromBase
            End If
        ElseIf LineNumber = 100000 Then
            RowType = KindOfRow.RowFromBase
        ElseIf Collapsed = 0 AndAlso Depth > 0 AndAlso NextDepth = Depth + 1 Then
            RowType = KindOfRow.ExpandedRow
        Else
            RowType = KindOfRow.NormalRow
        End If
        ' When the estimate is a database, every from-base row kind has InternalArticleName
        ' blanked inside Fields itself. Any later read of that field for this row, here or by
        ' another caller, therefore sees an empty string.
        If estimate.DatabaseOfEstimate AndAlso (RowType = KindOfRow.RowFromBase Or RowType = KindOfRow.ExpandedRowFromBase Or
            RowType = KindOfRow.FirstRowFromBase Or RowType = KindOfRow.CollapsedSetFromBase) Then
            If Fields.ContainsKey("InternalArticleName") Then Fields("InternalArticleName")(RowId) = ""
        End If
        ' Later steps only ever switch font flags on, so without this reset a reused sheet row
        ' would keep bold, underline, italic or strikethrough from earlier content.
        If AdaptAllFormatting Then
            Worksheet.Cells(ActualRow, 0, ActualRow, MaxCol).Font.Bold = False
            Worksheet.Cells(ActualRow, 0, ActualRow, MaxCol).Font.Underline = UnderlineStyle.None
            Worksheet.Cells(ActualRow, 0, ActualRow, MaxCol).Font.Italic = False
            Worksheet.Cells(ActualRow, 0, ActualRow, MaxCol).Font.Strikethrough = False
        End If

        ' The three offsets start at zero and are combined by clColorMixer when the row and cells
        ' are coloured. Each stays zero unless a setting below assigns it.
        Dim DbOffset As QDAPI.DBidx = 0
        Dim GrOffset As QDAPI.GroupIdx = 0
        Dim ColorOffset As QDAPI.ColorIdx = 0

        ' In Minutes reports the three collapsed kinds are bolded across the whole row. From-base
        ' kinds pick a database offset: DatabaseItem for collapsed, first and expanded article
        ' rows, DatabaseUnderline for RowFromBase. NormalRow and ExpandedRow keep offset 0.
        Select Case RowType
            Case KindOfRow.CollapsedGroupHeader
                If ReportSettings.ReportType = clReportSettings.ReportTypes.Minutes Then
                    Worksheet.Cells(ActualRow, 0, ActualRow, MaxCol).Font.Bold = True
                End If
            Case KindOfRow.CollapsedSet
                If ReportSettings.ReportType = clReportSettings.ReportTypes.Minutes Then
                    Worksheet.Cells(ActualRow, 0, ActualRow, MaxCol).Font.Bold = True
                End If
            Case KindOfRow.CollapsedSetFromBase
                If ReportSettings.ReportType = clReportSettings.ReportTypes.Minutes Then
                    Worksheet.Cells(ActualRow, 0, ActualRow, MaxCol).Font.Bold = True
                End If
                DbOffset = QDAPI.DBidx.DatabaseItem
            Case KindOfRow.FirstRowFromBase
                DbOffset = QDAPI.DBidx.DatabaseItem
            Case KindOfRow.ExpandedRowFromBase
                DbOffset = QDAPI.DBidx.DatabaseItem
            Case KindOfRow.RowFromBase
                DbOffset = QDAPI.DBidx.DatabaseUnderline
            Case KindOfRow.NormalRow
            Case KindOfRow.ExpandedRow
        End Select

        '''' pas dans le cas d'un CO
        If Not ReportSettings.ReportColorBase OrElse (ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso (ReportSettings.ReportSortAndGroupRows OrElse estimate.IdiqMode = QDAPI.Estimate.IdiqModeKind.comparing)) Then
            ' Database colouring is cancelled when base colouring is off, or for call-off
            ' contracts that are sorted and grouped or compared in IDIQ mode. This overrides the
            ' offset chosen by the row class above.
            DbOffset = QDAPI.DBidx.NoDb
        End If

        If ReportSettings.ReportColorGroups Then
            ' Group colouring uses the same call-off exclusion as the database offset. IsGroup
            ' values other than 0, 1 or 2 leave GrOffset at its initial 0.
            If ReportSettings.ReportType <> clReportSettings.ReportTypes.CallOffContract OrElse (Not (ReportSettings.ReportSortAndGroupRows) AndAlso estimate.IdiqMode <> QDAPI.Estimate.IdiqModeKind.comparing) Then
                Select Case IsGroup
                    Case 0
                        GrOffset = QDAPI.GroupIdx.NoGroup
                    Case 1
                        GrOffset = QDAPI.GroupIdx.Group1
                    Case 2
                        GrOffset = QDAPI.GroupIdx.Group2
                End Select
            End If
        End If
        ' DetailedInternal is the union of this row's cells in the ColumnDescs columns and the
        ' user columns with formatting. It stays Nothing when both collections are empty, which is
        ' why each font change below checks it first.
        Dim DetailedInternal As IRange = Nothing
        'Cellules modifiables : marquage des cellules à formater
        For Each ActualCol In ColumnDescs.Values
            If DetailedInternal Is Nothing Then
                DetailedInternal = Worksheet.Cells(ActualRow, ActualCol)
            Else
                DetailedInternal = DetailedInternal.Union(Worksheet.Cells(ActualRow, ActualCol))
            End If
        Next

        For Each ActualCol In FillVars.UserColsWithFormatting
            If DetailedInternal Is Nothing Then
                DetailedInternal = Worksheet.Cells(ActualRow, ActualCol)
            Else
                DetailedInternal = DetailedInternal.Union(Worksheet.Cells(ActualRow, ActualCol))
            End If
        Next

        ' FreeField is read as a flag string by character position: index 4 strikethrough, 5
        ' italic, 6 bold, 7 underline, 8 a colour letter, and index HeaderRow2 a hatch flag in
        ' Minutes reports. Example: "0000X0X0G" sets strikethrough and bold and, when maker
        ' colouring is on, a green offset.
        Dim FormatAsModif() As Char = Fields("FreeField")(RowId).ToCharArray
        Dim AnnulCell = False
        Dim ItalicCell = False
        Dim BoldCell = False
        Dim UnderlineCell = False
        ' Indexes 4 to 8 are read only when the text is at least HeaderRow1 characters long;
        ' shorter FreeField text leaves every flag False and ColorOffset at 0.
        If FormatAsModif.Length >= HeaderRow1 Then

            ' Each flag both formats the union range now and is remembered in a Boolean, because
            ' the per-column loop below reapplies it to description cells.
            If FormatAsModif(4) = "X" Then
                If DetailedInternal IsNot Nothing Then
                    DetailedInternal.Font.Strikethrough = True
                End If
                AnnulCell = True
            End If
            If FormatAsModif(5) = "X" Then
                If DetailedInternal IsNot Nothing Then
                    DetailedInternal.Font.Italic = True
                End If
                ItalicCell = True
            End If
            If FormatAsModif(6) = "X" Then
                If DetailedInternal IsNot Nothing Then
                    DetailedInternal.Font.Bold = True
                End If
                BoldCell = True
            End If
            If FormatAsModif(7) = "X" Then
                If DetailedInternal IsNot Nothing Then
                    DetailedInternal.Font.Underline = UnderlineStyle.Single
                End If
                UnderlineCell = True
            End If
            ' The Length > HeaderRow2 test keeps the HeaderRow2 index in range. A marked row gets
            ' a green thin diagonal crosshatch over white from column 1 to MaxCol.
            If ReportSettings.ReportType = clReportSettings.ReportTypes.Minutes AndAlso FormatAsModif.Length > HeaderRow2 Then
                If FormatAsModif(HeaderRow2) = "X" Then
                    ' Column 0 is left out of the hatch, just as it is left out of the row fill.
                    Worksheet.Cells(ActualRow, 1, ActualRow, MaxCol).Interior.PatternColor = Colors.Green
                    Worksheet.Cells(ActualRow, 1, ActualRow, MaxCol).Interior.Pattern = Pattern.ThinDiagonalCrosshatch
                    Worksheet.Cells(ActualRow, 1, ActualRow, MaxCol).Interior.Color = Colors.White
                End If
            End If
            If ReportSettings.ReportColorMakers Then
                ' Marker colours follow the same call-off exclusion as group colouring. A letter
                ' outside Y, G, O, B, P, V and R leaves ColorOffset unchanged.
                If ReportSettings.ReportType <> clReportSettings.ReportTypes.CallOffContract OrElse (Not ReportSettings.ReportSortAndGroupRows AndAlso estimate.IdiqMode <> QDAPI.Estimate.IdiqModeKind.comparing) Then
                    Select Case FormatAsModif(8)
                        Case "Y"
                            ColorOffset = QDAPI.ColorIdx.Yellow
                        Case "G"
                            ColorOffset = QDAPI.ColorIdx.Green
                        Case "O"
                            ColorOffset = QDAPI.ColorIdx.Orange
                        Case "B"
                            ColorOffset = QDAPI.ColorIdx.Blue
                        Case "P"
                            ColorOffset = QDAPI.ColorIdx.Pink
                        Case "V"
                            ColorOffset = QDAPI.ColorIdx.Purple
                        Case "R"
                            ColorOffset = QDAPI.ColorIdx.Red
                    End Select
                End If
            End If
        End If

        ' The row fill is rewritten only when some offset differs from its neutral value or full
        ' formatting is requested; otherwise the existing fill is kept. The fill covers columns 1
        ' to MaxCol, never column 0.
        If GrOffset <> QDAPI.GroupIdx.NoGroup Or DbOffset <> QDAPI.DBidx.NoDb Or ColorOffset <> QDAPI.ColorIdx.White Or AdaptAllFormatting Then
            Worksheet.Cells(ActualRow, 1, ActualRow, MaxCol).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(QDAPI.clColorMixer.GetColor(DbOffset, GrOffset, ColorOffset))
        End If
        ' Each position in VarInfoOnPosition is a variable column. Its extension comes from the
        ' header text in sheet row 7, and its progress statement defaults to the estimate's own
        ' one unless ExtensionsProgress maps that extension to another.
        For Each ActualCol In VarInfoOnPosition.Keys
            Dim Extension As String = estimate.GetExtension(ExpandedWorksheet.Cells(7, ActualCol).Text)
            Dim progress = estimate.ProgressStatement
            If ExtensionsProgress.ContainsKey(Extension) Then
                progress = ExtensionsProgress(Extension)
            End If
            ' A position whose ColumnID is empty only has its text cleared and gets no formatting.
            If VarInfoOnPosition(ActualCol).ColumnID = "" Then
                WorksheetValues.SetText(ActualRow, ActualCol, "")
                Continue For
            End If
            ' The column's colour in FirstRowInExpanded acts as its template colour and is later
            ' mixed with the row colour.
            Dim InteriorColor As System.Drawing.Color = SpreadsheetGear.Drawing.Color.GetDrawingColor(Worksheet.Cells(FirstRowInExpanded, ActualCol).Interior.Color)
            ' Only columns whose mnemonic is in VarColsMinutes are filled; others keep what they
            ' had. ActualColDescN stays the column's own definer (ColumnId, forced field,
            ' AllowedInHeadersAndWBS), while ActualColDesc switches to the progress field's
            ' definer when one exists, so format and default checks follow the progress column.
            If VarColsMinutes.ContainsKey(estimate.GetFieldMnemonic(VarInfoOnPosition(ActualCol).ColumnID)) Then
                Dim ActualColDescN As QDAPI.ColumnDefiner = VarColsMinutes(estimate.GetFieldMnemonic(VarInfoOnPosition(ActualCol).ColumnID))
                Dim ActualColDesc As QDAPI.ColumnDefiner = ActualColDescN
                If ActualColDescN.ProgressField <> "" AndAlso VarColsMinutes.ContainsKey(ActualColDescN.ProgressField) Then
                    ActualColDesc = VarColsMinutes(ActualColDescN.ProgressField)
                End If
                ' Columns listed in NotAllowedCols get a gray crosshatch and no value at all.
                If NotAllowedCols.ContainsKey(ActualCol) Then
                    Worksheet.Cells(ActualRow, ActualCol).Interior.PatternColor = Colors.Gray
                    Worksheet.Cells(ActualRow, ActualCol).Interior.Pattern = Pattern.ThinDiagonalCrosshatch
                Else
                    ' The stored font flags are applied to a cell only when some language's
                    ' progress description map holds the column or its id starts with
                    ' "DESCRIPTION_". The loop exits after the first matching language, so the
                    ' flags are applied at most once.
                    For Each LangId In ColumnDescLanguagesProgress.Keys
                        If Not ColumnDescLanguagesProgress(LangId).ContainsKey(ActualCol) AndAlso Not ActualColDesc.ColumnId.StartsWith("Description".ToUpper + "_") Then Continue For
                        If AnnulCell Then
                            Worksheet.Cells(ActualRow, ActualCol).Font.Strikethrough = True
                        End If
                        If ItalicCell Then
                            Worksheet.Cells(ActualRow, ActualCol).Font.Italic = True
                        End If
                        If BoldCell Then
                            Worksheet.Cells(ActualRow, ActualCol).Font.Bold = True
                        End If
                        ' Strikethrough, italic and bold are applied before this test, so a row
                        ' without the underline flag still gets them.
                        If Not UnderlineCell Then Exit For
                        Worksheet.Cells(ActualRow, ActualCol).Font.Underline = UnderlineStyle.Single
                        Exit For
                    Next
                    ' Columns whose template colour is white keep the row fill set earlier.
                    ' Coloured template columns get the row colour mixed with their own, under the
                    ' same offset condition as the row fill.
                    If InteriorColor.ToArgb <> System.Drawing.Color.White.ToArgb Then
                        If DbOffset <> QDAPI.DBidx.NoDb OrElse GrOffset <> QDAPI.GroupIdx.NoGroup OrElse ColorOffset <> QDAPI.ColorIdx.White OrElse AdaptAllFormatting Then
                            Worksheet.Cells(ActualRow, ActualCol).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(QDAPI.clColorMixer.MixColors(QDAPI.clColorMixer.GetColor(DbOffset, GrOffset, ColorOffset), InteriorColor))
                        End If
                    End If
                    ' nameOfCol is the field name chosen for the column, and nameForTooltip is the
                    ' key actually read from Fields. They differ only for formula columns in the
                    ' Crew_TimeSheet branch. If nameOfCol stays empty, nothing is written.
                    Dim nameOfCol As String = ""
                    Dim nameForTooltip As String = ""
                    Dim ActualContext = GetContextOfCol(ExpandedWorksheet, ActualCol, True)
                    ' Columns 24 and 25 are forced into the Crew_TimeSheet context whatever
                    ' GetContextOfCol returns, so they always reach the fixed mappings below.
                    If ActualCol = 24 OrElse ActualCol = 25 Then ActualContext = QDAPI.Common.Context.Crew_TimeSheet
                    Dim capitalizeTooltip = True
                    Dim ManageMultiple = False
                    Select Case ActualContext
                        Case QDAPI.Common.Context.Internal_Fields


                            ' When group detail prices are hidden, capitalizeTooltip = False
                            ' suppresses writing. Level 1 with collapsed values writes only
                            ' quantity and the two selling price columns; level 1 expanded hides
                            ' exactly those three; level 2 hides the two selling price columns;
                            ' level 0 writes everything.
                            If ReportSettings.ReportType <> clReportSettings.ReportTypes.CallOffContract AndAlso ReportSettings.ReportGroupsContents AndAlso ReportSettings.ReportHideGroupDetailPrices Then

                                Select Case IsGroup
                                    Case 0
                                    Case 1
                                        If CollapsedValues Then
                                            Select Case CondensedRefs(ActualCol)
                                                Case Refs.QuantityTotalOrAveraged, Refs.LineSellingPricePerUnit, Refs.LineSellingTotalPrice
                                                    capitalizeTooltip = True
                                                Case Else
                                                    capitalizeTooltip = False
                                            End Select
                                        Else
                                            Select Case CondensedRefs(ActualCol)
                                                Case Refs.QuantityTotalOrAveraged, Refs.LineSellingPricePerUnit, Refs.LineSellingTotalPrice
                                                    capitalizeTooltip = False
                                                Case Else
                                            End Select
                                        End If
                                    Case 2
                                        Select Case CondensedRefs(ActualCol)
                                            Case Refs.LineSellingPricePerUnit, Refs.LineSellingTotalPrice
                                                capitalizeTooltip = False
                                            Case Else
                                        End Select
                                End Select
                            End If
                            ' Maps the condensed reference of an internal column to a field name.
                            ' ManageMultiple marks the text and quantity columns, which stay
                            ' visible below even when detailed-row prices are hidden.
                            Select Case CondensedRefs(ActualCol)
                                Case Refs.CostPerUnitBeforeCoeff
                                    nameOfCol = "CostPerUnit"
                                Case Refs.TotalCostBeforeCoeff
                                    nameOfCol = "TotalCost"
                                Case Refs.TextField
                                    nameOfCol = "Description"
                                    ManageMultiple = True
                                Case Refs.QuantityTotalOrAveraged
                                    nameOfCol = "Quantity"
                                    ManageMultiple = True
                                Case Refs.LineSellingPricePerUnit
                                    nameOfCol = "LineSellingPricePerUnit"
                                Case Refs.LineSellingTotalPrice
                                    nameOfCol = "LineSellingTotalPrice"
                                Case Refs.UnitField
                                    nameOfCol = "Unit"
                                    ManageMultiple = True
                                ' In WBS or call-off reports the reference column gets a field
                                ' name only when detailed rows and references in the item column
                                ' are both reported; otherwise nothing is written to it.
                                Case Refs.ReferenceField
                                    Select Case ReportSettings.ReportType
                                        Case clReportSettings.ReportTypes.Minutes
                                            nameOfCol = "LineNumber"
                                        Case clReportSettings.ReportTypes.WBS, clReportSettings.ReportTypes.CallOffContract
                                            If ReportSettings.MustReportDetailedrows AndAlso ReportSettings.ReportReferencesInColumnItem Then
                                                nameOfCol = "Reference"
                                            End If
                                    End Select
                                    ManageMultiple = True
                            End Select
                            nameForTooltip = nameOfCol
                        Case QDAPI.Common.Context.Teams_BO_Costs_SellingPrice
                            ' Language description or unit columns, or columns whose row 9 text
                            ' contains "M" in either case, read the field named by their own
                            ' ColumnId; any other column in this context gets no name and is
                            ' skipped.
                            If ColumnDescLanguages.ContainsKey(ActualCol) OrElse ColumnUnitLanguages.ContainsKey(ActualCol) Then
                                nameOfCol = ActualColDescN.ColumnId
                                nameForTooltip = nameOfCol
                                ManageMultiple = True
                            ElseIf ExpandedWorksheet.Cells(9, ActualCol).Text.ToUpper.Contains("M") Then
                                nameOfCol = ActualColDescN.ColumnId
                                nameForTooltip = nameOfCol
                            End If
                        Case QDAPI.Common.Context.Crew_TimeSheet, QDAPI.Common.Context.Selection_listselectioncolumn
                            ' Column 24 always reads COC_FAMILY, and column 25 reads the field
                            ' that GetColumnIDAccordingToTreeStructureBound returns for the
                            ' report's tree structure bound.
                            If ActualCol = 24 Then
                                nameOfCol = "COC_FAMILY"
                                nameForTooltip = "COC_FAMILY"
                                ManageMultiple = True
                            ElseIf ActualCol = 25 Then


                                nameOfCol = GetColumnIDAccordingToTreeStructureBound(ReportSettings.TreeStructureBound)
                                nameForTooltip = nameOfCol
                                ManageMultiple = True
                            Else
                                nameOfCol = ExpandedWorksheet.Cells(7, ActualCol).Text
                                Dim ExpandedNameOfCol = ExpandedWorksheet.Cells(7, ActualCol).Text
                                Dim Formula = ExpandedWorksheet.Cells(8, ActualCol).Text
                                ' Commas in the list text are turned into pipes, so the composite
                                ' key built below keeps exactly four comma-separated parts.
                                Dim valFromList = ExpandedWorksheet.Cells(9, ActualCol).Text.Replace(",", "|")

                                ' For formula columns not from a project varying list and tagged
                                ' Minutes, Field or ExpandedField in row 0, the read key is
                                ' composite. Example: column 30, id "X", formula "F", list "a,b"
                                ' gives "Col_30,X,F,a|b". Fields must then hold that exact key.
                                If Formula <> "" AndAlso ActualColDesc.FromWhichTable <> QDAPI.FromWhichTableEnum.Project_Varying_List Then
                                    If ExpandedWorksheet.Cells(0, ActualCol).Text = "Minutes" OrElse ExpandedWorksheet.Cells(0, ActualCol).Text = "Field" OrElse ExpandedWorksheet.Cells(0, ActualCol).Text = "ExpandedField" Then
                                        nameForTooltip = "Col_" + CStr(ActualCol) + "," + VarInfoOnPosition(ActualCol).ColumnID + "," + Formula + "," + valFromList
                                    Else
                                        nameForTooltip = VarInfoOnPosition(ActualCol).ColumnID
                                    End If
                                Else
                                    nameForTooltip = VarInfoOnPosition(ActualCol).ColumnID
                                End If
                                ' Range variables stay visible for the listed time columns, and
                                ' for dynamic-list columns only when they belong to neither the
                                ' cost nor the selling price per unit. Every non-RangeVar column
                                ' is treated as multiple.
                                If ActualColDesc.FieldFormat = Ixdaza.CommonApi.FieldFormat.RangeVar Then
                                    Select Case ActualColDesc.HardColumnName
                                        Case "TimePerBasicUnit", "TimePerUnit", "TotalTime", "TotalTimePerUnit", "TotalTimePL"
                                            ManageMultiple = True
                                        Case Else
                                            If ActualColDesc.FromWhichTable = QDAPI.FromWhichTableEnum.Dynamic_List Then
                                                If ActualColDesc.IsPartOfCostPerUnit = 0 AndAlso ActualColDesc.IsPartOfSellingPricePerUnit = 0 Then
                                                    ManageMultiple = True
                                                End If
                                            End If
                                    End Select
                                Else
                                    ManageMultiple = True
                                End If
                            End If
                        Case QDAPI.Common.Context.Selection_dropdownselection

                            ' Dropdown columns are mapped only when the column has an extension.
                            ' Their WBS_ mnemonic is turned into the base field name with that
                            ' extension appended, and unknown mnemonics fall back to the header
                            ' text in row 7.
                            Dim NameOfColBeforeQuality As String = estimate.GetFieldMnemonic(ExpandedWorksheet.Cells(7, ActualCol).Text)
                            If Extension <> "" Then
                                Select Case NameOfColBeforeQuality
                                    Case "WBS_Item"
                                        Select Case ReportSettings.ReportType
                                            Case clReportSettings.ReportTypes.Minutes
                                                nameOfCol = "LineNumber" + Extension
                                            Case clReportSettings.ReportTypes.WBS, clReportSettings.ReportTypes.CallOffContract
                                                ' Here too, an item column in WBS or call-off
                                                ' reports gets no name unless detailed rows and
                                                ' references in the item column are reported, so it
                                                ' is left unwritten.
                                                If ReportSettings.MustReportDetailedrows AndAlso ReportSettings.ReportReferencesInColumnItem Then
                                                    nameOfCol = "Reference" + Extension
                                                End If
                                        End Select
                                        ManageMultiple = True
                                    Case "WBS_Description"

                                        nameOfCol = "Description" + Extension
                                        ManageMultiple = True
                                    Case "WBS_Unit"

                                        nameOfCol = "Unit" + Extension
                                        ManageMultiple = True
                                    Case "WBS_Quantity"

                                        nameOfCol = "Quantity" + Extension
                                        ManageMultiple = True
                                    Case "WBS_CostPerUnit"
                                        nameOfCol = "CostPerUnit" + Extension
                                    Case "WBS_CostTotal"
                                        nameOfCol = "TotalCost" + Extension
                                    Case "WBS_SellingPriceBeforeCoeffPerUnit"
                                        nameOfCol = "LineSellingPricePerUnit" + Extension
                                    Case "WBS_SellingPriceBeforeCoeffTotal"
                                        nameOfCol = "LineSellingTotalPrice" + Extension
                                    Case Else
                                        nameOfCol = ExpandedWorksheet.Cells(7, ActualCol).Text
                                        ManageMultiple = True
                                End Select
                                nameForTooltip = nameOfCol

                            End If
                    End Select
                    If nameOfCol <> "" Then
                        If capitalizeTooltip Then
                            ' When prices are not reported on detailed rows, non-multiple columns
                            ' get a font colour equal to their fill, so the value is still written
                            ' but not seen.
                            If Not ReportSettings.ReportPricesOnDetailedRows AndAlso Not ManageMultiple Then
                                ExpandedWorksheet.Cells(ActualRow, ActualCol).Font.Color = ExpandedWorksheet.Cells(ActualRow, ActualCol).Interior.Color
                            End If
                            ' A LineNumber column below index 1000 on a RowFromBase row is written
                            ' as 0 instead of the stored line number.
                            If nameForTooltip = "LineNumber" AndAlso ActualCol < 1000 AndAlso RowType = KindOfRow.RowFromBase Then
                                WorksheetValues.SetNumber(ActualRow, ActualCol, 0)
                            Else
                                ' A field stored as Nothing, or a row value of Nothing, gives a
                                ' blank date. Other formats give 0 for line-0 rows in the database
                                ' view when the column is allowed in headers and WBS, and the N/A
                                ' symbol otherwise.
                                If Fields(nameForTooltip) Is Nothing OrElse Fields(nameForTooltip)(RowId) Is Nothing Then
                                    If ActualColDesc.FieldFormat = Ixdaza.CommonApi.FieldFormat.DateField Then
                                        WorksheetValues.SetText(ActualRow, ActualCol, "")
                                    Else
                                        If LineNumber = 0 AndAlso ActualViewType = clMinutes.ViewType.Database AndAlso ActualColDescN.AllowedInHeadersAndWBS Then
                                            WorksheetValues.SetNumber(ActualRow, ActualCol, 0)
                                        Else
                                            WorksheetValues.SetText(ActualRow, ActualCol, My.Resources.Resources.General_SymbolNA)
                                        End If
                                    End If
                                Else
                                    Select Case ActualColDesc.FieldFormat
                                        Case Ixdaza.CommonApi.FieldFormat.TextField
                                            WorksheetValues.SetText(ActualRow, ActualCol, Fields(nameForTooltip)(RowId).ToString)
                                        ' Year 1900 gives a blank cell and year 1901 gives
                                        ' "#Error"; any other date becomes its OLE Automation
                                        ' serial number. Any failed conversion to Date also gives
                                        ' "#Error".
                                        Case Ixdaza.CommonApi.FieldFormat.DateField
                                            Try
                                                Dim datito As Date = Fields(nameForTooltip)(RowId)
                                                If datito.Year = 1900 Then
                                                    WorksheetValues.SetText(ActualRow, ActualCol, "")
                                                ElseIf datito.Year = 1901 Then
                                                    WorksheetValues.SetText(ActualRow, ActualCol, "#Error")
                                                Else
                                                    Dim MyDouble = datito.ToOADate()
                                                    WorksheetValues.SetNumber(ActualRow, ActualCol, MyDouble)
                                                End If
                                            Catch er As Exception
                                                WorksheetValues.SetText(ActualRow, ActualCol, "#Error")
                                            End Try
                                        Case Ixdaza.CommonApi.FieldFormat.TimeInDay, Ixdaza.CommonApi.FieldFormat.TimeInHour, Ixdaza.CommonApi.FieldFormat.CostInEuro
                                            ' Line-0 rows in the database view with columns
                                            ' allowed in headers and WBS are written as 0 without
                                            ' reading any further settings.
                                            If LineNumber = 0 AndAlso ActualViewType = clMinutes.ViewType.Database AndAlso ActualColDescN.AllowedInHeadersAndWBS Then
                                                WorksheetValues.SetNumber(ActualRow, ActualCol, 0)
                                            Else
                                                Dim TakeFiedInForcedField As String = estimate.GetTakeForcedField(ActualColDescN)
                                                ' A zero value whose forced-flag field is 1 is
                                                ' written as the text "0". A zero without that flag
                                                ' is written as the number 0.
                                                If TakeFiedInForcedField <> "" AndAlso Fields(nameForTooltip)(RowId) = 0 Then
                                                    If Fields(TakeFiedInForcedField)(RowId) = 1 Then
                                                        WorksheetValues.SetText(ActualRow, ActualCol, "0")
                                                    Else
                                                        WorksheetValues.SetNumber(ActualRow, ActualCol, 0)
                                                    End If
                                                Else
                                                    If (ActualColDesc.ShowDefaultValue = 0 Or LineNumber = 0) AndAlso ActualColDesc.DefaultValueNumericField <> 0 AndAlso ActualColDesc.DefaultValueNumericField = Fields(nameForTooltip)(RowId) Then
                                                        WorksheetValues.SetText(ActualRow, ActualCol, "")
                                                    Else
                                                        Dim LineVal As Object = Nothing
                                                        ' A project varying list value is either a Double or
                                                        ' a dictionary keyed by position. A missing position
                                                        ' or the text "Curve" becomes 0.0.
                                                        If ActualColDesc.FromWhichTable = QDAPI.FromWhichTableEnum.Project_Varying_List Then
                                                            If TypeOf Fields(nameForTooltip)(RowId) Is Double Then
                                                                LineVal = Fields(nameForTooltip)(RowId)
                                                            Else
                                                                Dim Res As Dictionary(Of Integer, Object) = Fields(nameForTooltip)(RowId)
                                                                If Res.ContainsKey(VarInfoOnPosition(ActualCol).Position) Then
                                                                    LineVal = Res.Item(VarInfoOnPosition(ActualCol).Position)
                                                                    If LineVal.ToString = "Curve" Then
                                                                        LineVal = 0.0
                                                                    End If
                                                                Else
                                                                    LineVal = 0.0
                                                                End If
                                                            End If
                                                        ElseIf nameOfCol = "LineSellingPricePerUnit" OrElse nameOfCol = "LineSellingTotalPrice" OrElse nameOfCol.StartsWith("LineSellingPricePerUnit$") OrElse nameOfCol.StartsWith("LineSellingTotalPrice$") Then
                                                            ' Selling price columns, plain or with an extension,
                                                            ' are scaled by the correction factor of the
                                                            ' extension's progress statement when one exists.
                                                            ' Example: 100 with a factor of 0.9 gives 90.
                                                            If ExtensionsProgress.ContainsKey(Extension) AndAlso CorrectionFactors IsNot Nothing AndAlso CorrectionFactors.ContainsKey(ExtensionsProgress(Extension)) Then
                                                                LineVal = Fields(nameForTooltip)(RowId) * CorrectionFactors(ExtensionsProgress(Extension))
                                                            Else
                                                                LineVal = Fields(nameForTooltip)(RowId)
                                                            End If
                                                        Else
                                                            LineVal = Fields(nameForTooltip)(RowId)
                                                        End If
                                                        ' Values of magnitude 1e40 or more, and NaN, are
                                                        ' shown as the error symbol instead of a number.
                                                        If LineVal >= 10 ^ 40 OrElse LineVal <= -10 ^ 40 Then
                                                            WorksheetValues.SetText(ActualRow, ActualCol, My.Resources.Resources.General_SymbolError)
                                                        Else
                                                            If Double.IsNaN(LineVal) Then
                                                                WorksheetValues.SetText(ActualRow, ActualCol, My.Resources.Resources.General_SymbolError)
                                                            Else
                                                                ' A zero value in a column whose non-zero default is
                                                                ' hidden is written as the text "0" rather than the
                                                                ' number.
                                                                If LineVal = 0 AndAlso ActualColDesc.ShowDefaultValue = 0 AndAlso ActualColDesc.DefaultValueNumericField <> 0 Then
                                                                    WorksheetValues.SetText(ActualRow, ActualCol, "0")
                                                                Else
                                                                    ' Call-off reports that ignore the BOQ structure
                                                                    ' turn listed total columns into line totals.
                                                                    ' Example: 12.5 times a WBS_InternalQuantity of 4
                                                                    ' gives 50.
                                                                    If (ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso ReportSettings.ReportIgnoreBOQStructure AndAlso TotalFieldsIncludingQty.ContainsKey(ActualCol)) Then
                                                                        LineVal *= Fields("WBS_InternalQuantity" + Extension)(RowId)
                                                                    End If
                                                                    WorksheetValues.SetNumber(ActualRow, ActualCol, LineVal)
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Case Ixdaza.CommonApi.FieldFormat.SelectionDropDown, Ixdaza.CommonApi.FieldFormat.TextVariable
                                            ' A Gantt task field holding "<Multi>" shows the
                                            ' localized "multiple" text instead.
                                            If ActualColDesc.ColumnId = "TaskInGantt" AndAlso Fields(nameForTooltip)(RowId).ToString = "<Multi>" Then
                                                WorksheetValues.SetText(ActualRow, ActualCol, My.Resources.Resources.Gantt_Multiple)
                                            Else
                                                ' Description and unit columns prefer the
                                                ' description or unit field tied to the progress
                                                ' statement when it is non-empty, and fall back to
                                                ' the column's own field otherwise.
                                                If (nameOfCol = "Description" OrElse nameOfCol.StartsWith("Description$")) AndAlso DescriptionFields.ContainsKey(progress) AndAlso DescriptionFields(progress) <> "" AndAlso Fields.ContainsKey(DescriptionFields(progress)) AndAlso Fields(DescriptionFields(progress))(RowId).ToString <> "" Then
                                                    WorksheetValues.SetText(ActualRow, ActualCol, Fields(DescriptionFields(progress))(RowId).ToString)
                                                ElseIf (nameOfCol = "Unit" OrElse nameOfCol.StartsWith("Unit$")) AndAlso UnitFields.ContainsKey(progress) AndAlso UnitFields(progress) <> "" AndAlso Fields.ContainsKey(UnitFields(progress)) AndAlso Fields(UnitFields(progress))(RowId).ToString <> "" Then
                                                    WorksheetValues.SetText(ActualRow, ActualCol, Fields(UnitFields(progress))(RowId).ToString)
                                                Else
                                                    Select Case ActualColDesc.FromWhichTable
                                                        Case QDAPI.FromWhichTableEnum.Dynamic_List, QDAPI.FromWhichTableEnum.Secondary_List
                                                            If (ActualColDesc.ShowDefaultValue = 0 Or LineNumber = 0) AndAlso Fields(nameForTooltip)(RowId).ToString = ActualColDesc.DefaultValueTextField Then
                                                                WorksheetValues.SetText(ActualRow, ActualCol, "")
                                                            Else
                                                                WorksheetValues.SetText(ActualRow, ActualCol, Fields(nameForTooltip)(RowId).ToString)
                                                            End If
                                                        Case Else
                                                            WorksheetValues.SetText(ActualRow, ActualCol, Fields(nameForTooltip)(RowId).ToString)
                                                    End Select
                                                End If
                                            End If
                                    End Select
                                End If
                            End If
                        End If
                    End If

                End If
            End If
        Next

        For Each ActualCol In UserCols
            ' User columns get the row 4 template copied in only when row 2 holds "x" and row 4
            ' holds a formula. Language description and unit columns are skipped.
            If ColumnDescLanguages.ContainsKey(ActualCol) OrElse ColumnUnitLanguages.ContainsKey(ActualCol) OrElse ExpandedWorksheet.Cells(2, ActualCol).Text <> "x" OrElse Not ExpandedWorksheet.Cells(4, ActualCol).Formula.StartsWith("=") Then Continue For
            ' PasteType.All brings the template's formats with its formula, so it replaces any
            ' fill or font set earlier for that cell.
            ExpandedWorksheet.Cells(4, ActualCol).Copy(ExpandedWorksheet.Cells(ActualRow, ActualCol), PasteType.All, PasteOperation.None, False, False)
        Next


        ' Fixed marker numbers go into DetailedValues for this row: 2 in column 1, 9 (2 ^ 3 + 1)
        ' or 8 in column 15 depending on TotalRow, the level in columns 2 and 17, and 0 or 2 in
        ' column 4 depending on whether IsOption is zero.
        DetailedValues.SetNumber(ActualRow, 1, 2)
        If TotalRow Then
            DetailedValues.SetNumber(ActualRow, 15, 2 ^ 3 + 1)
        Else
            DetailedValues.SetNumber(ActualRow, 15, 2 ^ 3 + 0)
        End If
        DetailedValues.SetNumber(ActualRow, 2, level)
        DetailedValues.SetNumber(ActualRow, 17, level)
        DetailedValues.SetNumber(ActualRow, 4, If(IsOption = 0, 0, 2))


    End Sub

End Class
End Namespace
