' Rebuilds the header rows and per-column formatting of the estimate worksheet for the current
' view (nomenclatures, Gantt or WBS minutes). FillColumnHeaders first hides, clears and unmerges
' columns 0 to 1000. It then walks VarInfoOnPosition in key order and uses each entry's
' ColumnDefiner from VarColsNomen to set width, visibility, locking, alignment, number format and
' colors. Along the way it gathers dropdown choices into ValidationList and StructuredList, keyed
' by field position. Next it derives CollapsedCols from the Collapsed bit flags and parent names,
' styles rows 0 and 1, merges header cells through MergeHeaderFields and applies the view's split.
' The validation lists go to wbView only after visibility is settled, and the merge runs only
' after CollapsedCols is complete.
Imports LorsaTroAPI
Imports Ixdaza.CommonApi
Imports LorsaTro.Common
Imports MelneRia
Imports MelneRia.MyWorkbookView
Imports MelneRia.WbkViewUtility
Imports SpreadsheetGear

Namespace Quick_Devis.NET
Partial Public Class clNomen
    Implements MelneRia.IEditColumns


#Region "Properties & functions for visible columns"

    ''' <summary>
    ''' StartPeriods, CollapsedCols, ValidationList and StructuredList are recreated on each call,
    ''' so earlier contents are discarded rather than merged. Row 0 receives parent (group) names
    ''' and row 1 the shown field names, which become the two styled header rows near the end.
    ''' </summary>
    Private Sub FillColumnHeaders()
        Dim i As Integer
        Dim MaxColForCol As Integer
        StartPeriods = New Dictionary(Of String, List(Of String))

        CollapsedCols = New List(Of CollapsedColInfo)
        Dim j As Integer
        Dim VarInfo As VarInfo = Nothing

        ' Row 0 holds parent names and row 1 field captions; both rows are also the ones styled,
        ' locked and stripped of validation further down.
        Dim xlRowNumber As Object = 0
        Dim xlRowMnemo As Object = 1

        wsheet.WindowInfo.DisplayZeros = False
        wsheet.WindowInfo.DisplayGridlines = False

        Dim sprRange As SpreadsheetGear.IRange
        i = 0

        Dim UnfrozenCol As Integer
        ' The scroll column of pane 3 is captured before any column is hidden or reformatted, and
        ' is written back further down once a visible column at or beyond the split is found.
        UnfrozenCol = wsheet.WindowInfo.Panes(3).ScrollColumn

        ' Every column from 0 to 1000 is hidden and unmerged first, so only columns that the loop
        ' below marks visible are shown again, and old header merges are removed before
        ' MergeHeaderFields runs.
        sprRange = wsheet.Cells(0, 0, 0, 1000)
        sprRange.EntireColumn.Hidden = True
        CommonUtility.SafeUnMergeRange(sprRange)

        ' Column 0 stays visible throughout; it gets its own formatting near the end.
        wsheet.Cells(0, 0).EntireColumn.Hidden = False

        ' Font name and size come from the form's per-view settings; any other view type keeps the
        ' font the columns already had.
        Select Case Me.ViewType
            Case QDAPI.Estimate.ViewType.Nomenclatures
                sprRange.EntireColumn.Font.Name = Me.frmEstimate.NomenclaturesFontName
                sprRange.EntireColumn.Font.Size = Me.frmEstimate.NomenclaturesFontSize
            Case QDAPI.Estimate.ViewType.Gantt
                sprRange.EntireColumn.Font.Name = Me.frmEstimate.GanttFontName
                sprRange.EntireColumn.Font.Size = Me.frmEstimate.GanttFontSize
            Case QDAPI.Estimate.ViewType.WBSMinutes
                sprRange.EntireColumn.Font.Name = Me.frmEstimate.WBSMinutesFontName
                sprRange.EntireColumn.Font.Size = Me.frmEstimate.WBSMinutesFontSize
        End Select
        sprRange.EntireColumn.Font.Bold = False
        sprRange.EntireColumn.Font.Italic = False
        sprRange.EntireColumn.Font.Strikethrough = False
        sprRange.EntireColumn.Font.Underline = SpreadsheetGear.UnderlineStyle.None

        sprRange.EntireColumn.Borders.LineStyle = SpreadsheetGear.LineStyle.None
        sprRange.EntireColumn.Borders(SpreadsheetGear.BordersIndex.EdgeRight).LineStyle = SpreadsheetGear.LineStyle.Thin

        ' VB gives And precedence over Or, so each view type is paired only with its own gridline
        ' setting; light-gray bottom borders stand in for the sheet gridlines, which are switched
        ' off above.
        If Me.ViewType = QDAPI.Estimate.ViewType.Gantt And Me.frmEstimate.GanttGridlines Or _
           Me.ViewType = QDAPI.Estimate.ViewType.WBSMinutes And Me.frmEstimate.WBSMinutesGridlines Or
           Me.ViewType = QDAPI.Estimate.ViewType.Nomenclatures And Me.frmEstimate.NomenclaturesGridlines Then
            sprRange.EntireColumn.Borders(SpreadsheetGear.BordersIndex.EdgeBottom).LineStyle = LineStyle.Thin
            sprRange.EntireColumn.Borders(SpreadsheetGear.BordersIndex.EdgeBottom).Color = Colors.LightGray
        Else
            sprRange.EntireColumn.Borders(SpreadsheetGear.BordersIndex.EdgeBottom).LineStyle = SpreadsheetGear.LineStyle.None
        End If

        sprRange.EntireColumn.Interior.Color = Colors.White

        ' Contents and data validation are cleared on all reset columns so headers and dropdowns
        ' from a previous layout do not remain; entire columns 1000 to 1020 are cleared on the
        ' next line as well.
        sprRange.EntireColumn.ClearContents()
        sprRange.EntireColumn.Validation.Delete()

        wsheet.Cells(0, 1000, 1, 1020).EntireColumn.ClearContents()

        Select Case Me.ViewType
            Case QDAPI.Estimate.ViewType.Nomenclatures
                Me.frmEstimate.SetZoomFactor(Me.frmEstimate.NomenclaturesZoom, "N")
            Case QDAPI.Estimate.ViewType.Gantt
                Me.frmEstimate.SetZoomFactor(Me.frmEstimate.GanttZoom, "P2")
            Case QDAPI.Estimate.ViewType.WBSMinutes
                Me.frmEstimate.SetZoomFactor(Me.frmEstimate.WBSMinutesZoom, "C2")
        End Select

        ' This one list object is added for every currency column below, so all of them share the
        ' same instance in ValidationList.
        Dim Currencieslist As List(Of String) = estimate.GetCurrencies
        If Not Currencieslist.Contains("") Then
            'Add an empty entry. This does not change the list of currencies which is stored in the estimate.
            Currencieslist.Add("")
        End If
        Currencieslist.Sort()
        Dim Crrcy As String = estimate.GetDefaultCurrency
        ' Both lists are keyed by PositionOfField, and SortedList.Add throws on a repeated key, so
        ' each field position can receive at most one entry per list in a run.
        ValidationList = New SortedList(Of Integer, List(Of String))
        StructuredList = New SortedList(Of Integer, StructuredListInfo)

        Dim TmpList As List(Of String)

        ' Entries are visited by index in key order; NumCol is the sheet column, and the
        ' ColumnDefiner is found through the entry's ColumnID.
        Dim NrOfFields As Integer = VarInfoOnPosition.Count
        i = 0

        Do While i <= NrOfFields - 1
            Dim NumCol As Integer = VarInfoOnPosition.Keys(i)
            Dim VarColNomen As QDAPI.ColumnDefiner = VarColsNomen(VarInfoOnPosition.Values(i).ColumnID)


            ' Formatting and dropdown collection apply only to columns below 1000, the range reset
            ' above; the captions in rows 0 and 1 are still written for every entry after this
            ' block.
            If NumCol < 1000 Then


                sprRange = wsheet.Cells(0, NumCol)

                With sprRange
                    .ColumnWidth = VarColNomen.Width
                    ' A column is shown only when IsVisibleRelatedToProgress(False) returns True;
                    ' the feature check below can hide it again but never unhides it.
                    .EntireColumn.Hidden = IIf(VarColNomen.IsVisibleRelatedToProgress(False), False, True)

                    ' Quantity, QuantityPerUnit and SetDepth are always locked. QuantityInMinutes
                    ' and FORMULA_FOR_QUANTITY follow the Quantity column's AllowEntry rather than
                    ' their own, and every other column follows its own. In both cases the column
                    ' is editable only when AllowEntry is 1 and the main form's Version is at
                    ' least 30.
                    Select Case VarColNomen.ColumnId
                        Case "Quantity", "QuantityPerUnit", "SetDepth"
                            .EntireColumn.Locked = True
                        Case "QuantityInMinutes", "FORMULA_FOR_QUANTITY"
                            Dim Quantity As QDAPI.ColumnDefiner = VarColsNomen("Quantity")
                            .EntireColumn.Locked = If(Quantity.AllowEntry = 1 AndAlso estimate.MyAPI.Mainform.Version >= 30, False, True)
                        Case Else
                            .EntireColumn.Locked = If(VarColNomen.AllowEntry = 1 AndAlso estimate.MyAPI.Mainform.Version >= 30, False, True)
                    End Select

                    If Not FieldAllowedAccordingToFeatures(estimate, VarColNomen) Then
                        .EntireColumn.Hidden = True
                    End If

                    ' From here on the whole column is formatted, not only its row-0 cell.
                    sprRange = wsheet.Cells(0, NumCol).EntireColumn

                    With sprRange
                        ' The two full-name columns and ListBox 5 columns are forced to left
                        ' alignment without wrapping, ignoring the definition's own alignment and
                        ' DoNotWordWrap.
                        If VarColNomen.HardColumnName = "FullNameMT" OrElse VarColNomen.HardColumnName = "FullNameWF" _
                            OrElse VarColNomen.ListBox = 5 Then
                            .WrapText = False
                            .HorizontalAlignment = SpreadsheetGear.HAlign.Left
                        Else
                            .WrapText = Not VarColNomen.DoNotWordWrap
                            .HorizontalAlignment = VarColNomen.HAlign
                        End If

                        .VerticalAlignment = VarColNomen.VAlign

                        ' The text format "@" becomes "general" on the sheet; any other format is
                        ' converted by FormatNumberToGlobal together with the field format.
                        If VarColNomen.NumberFormat = "@" Then
                            .NumberFormat = "general"
                        Else
                            .NumberFormat = QDAPI.clGlobalization.FormatNumberToGlobal(VarColNomen.FieldFormat, VarColNomen.NumberFormat)
                        End If

                        ' A white definition color is mapped to Transparent instead of an explicit
                        ' white fill; other colors are converted directly.
                        If VarColNomen.BackColor = System.Drawing.Color.White Then
                            .Interior.Color = SpreadsheetGear.Colors.Transparent
                        Else
                            .Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(VarColNomen.BackColor)
                        End If


                        .Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(VarColNomen.ForeColor)

                        ' Picks the dropdown source by HardColumnName; the kind columns also get a
                        ' StructuredListInfo from GetStructuredListInfo under the same position,
                        ' while currency, Gantt task, start period and curve columns do not.
                        Select Case VarColNomen.HardColumnName

                            Case "CurrencyMT", "CurrencyOfForcedPrice", "CurrencyOfForcedPriceWF", "CurrencyPL", "CurrencyOfForcedPriceMT"
                                ValidationList.Add(VarColNomen.PositionOfField, Currencieslist) 'EXX

                            Case "MaterialKindID"
                                Dim AllMatKinds As List(Of String) = estimate.GetMaterialKinds(VarColNomen.SetOfFields, QDAPI.Estimate.EKinds.AllKinds)

                                If Not AllMatKinds.Contains("") Then
                                    'Add an empty entry. This does not change the list of kinds which is stored in the estimate.
                                    AllMatKinds.Add("")
                                End If
                                AllMatKinds.Sort()
                                ValidationList.Add(VarColNomen.PositionOfField, AllMatKinds) 'EXX
                                StructuredList.Add(VarColNomen.PositionOfField, GetStructuredListInfo(VarColNomen.ColumnId)) 'EXX

                            Case "TimeKindID"
                                Dim AllWFKinds As List(Of String) = estimate.GetWorkforceKinds(VarColNomen.SetOfFields, QDAPI.Estimate.EKinds.AllKinds)

                                If Not AllWFKinds.Contains("") Then
                                    'Add an empty entry. This does not change the list of kinds which is stored in the estimate.
                                    AllWFKinds.Add("")
                                End If
                                AllWFKinds.Sort()
                                ValidationList.Add(VarColNomen.PositionOfField, AllWFKinds) 'EXX
                                StructuredList.Add(VarColNomen.PositionOfField, GetStructuredListInfo(VarColNomen.ColumnId)) 'EXX

                            Case "PlannerKindID"
                                Dim AllKinds As List(Of String)

                                ' The choices depend on the data type of the column's set of
                                ' fields: MaterialList sets offer material kinds, and every other
                                ' type offers workforce kinds.
                                If estimate.GetSetOfFieldInfo(VarColNomen.SetOfFields).DataType = QDAPI.Common.EDataType.MaterialList Then
                                    AllKinds = estimate.GetMaterialKinds(VarColNomen.SetOfFields, QDAPI.Estimate.EKinds.AllKinds)
                                    If Not AllKinds.Contains("") Then
                                        'Add an empty entry. This does not change the list of kinds which is stored in the estimate.
                                        AllKinds.Add("")
                                    End If
                                    AllKinds.Sort()
                                    ValidationList.Add(VarColNomen.PositionOfField, AllKinds) 'EXX
                                Else
                                    AllKinds = estimate.GetWorkforceKinds(VarColNomen.SetOfFields, QDAPI.Estimate.EKinds.AllKinds)
                                    If Not AllKinds.Contains("") Then
                                        'Add an empty entry. This does not change the list of kinds which is stored in the estimate.
                                        AllKinds.Add("")
                                    End If
                                    AllKinds.Sort()
                                    ValidationList.Add(VarColNomen.PositionOfField, AllKinds) 'EXX
                                End If
                                StructuredList.Add(VarColNomen.PositionOfField, GetStructuredListInfo(VarColNomen.ColumnId)) 'EXX

                            Case "TaskInGantt"
                                ' GanttTaskIDs is kept on the instance; its keys, an empty entry
                                ' and the localized multiple-tasks text are sorted together into
                                ' one list, so the multiple-tasks text has no fixed place.
                                GanttTaskIDs = estimate.GetAllGanttTaskIDs(False)
                                Dim lst1 = New List(Of String)
                                Dim lst2 As String() = GanttTaskIDs.Keys.ToArray()
                                lst1.AddRange(lst2)

                                If Not lst1.Contains("") Then
                                    'Add an empty entry.
                                    lst1.Add("")
                                End If
                                lst1.Add(My.Resources.Resources.Gantt_Multiple)
                                lst1.Sort()
                                ValidationList.Add(VarColNomen.PositionOfField, lst1)
                            ' The name/kind columns differ only in the EKinds filter:
                            ' MaterialKindsHidden here, MaterialsDefinedAsResources,
                            ' WorkforceKindsHidden and WorkforcesDefinedAsResources in the cases
                            ' that follow.
                            Case "KindAndNameMT"
                                Dim AllMatKinds As List(Of String) = estimate.GetMaterialKinds(VarColNomen.SetOfFields, QDAPI.Estimate.EKinds.MaterialKindsHidden)
                                If Not AllMatKinds.Contains("") Then
                                    'Add an empty entry. This does not change the list of kinds which is stored in the estimate.
                                    AllMatKinds.Add("")
                                End If
                                AllMatKinds.Sort()

                                ValidationList.Add(VarColNomen.PositionOfField, AllMatKinds) 'EXX
                                StructuredList.Add(VarColNomen.PositionOfField, GetStructuredListInfo(VarColNomen.ColumnId)) 'EXX

                            Case "NameAndKindMT", "FullNameMT"
                                Dim AllMatKinds As List(Of String) = estimate.GetMaterialKinds(VarColNomen.SetOfFields, QDAPI.Estimate.EKinds.MaterialsDefinedAsResources)
                                If Not AllMatKinds.Contains("") Then
                                    'Add an empty entry. This does not change the list of kinds which is stored in the estimate.
                                    AllMatKinds.Add("")
                                End If
                                AllMatKinds.Sort()

                                ValidationList.Add(VarColNomen.PositionOfField, AllMatKinds) 'EXX
                                StructuredList.Add(VarColNomen.PositionOfField, GetStructuredListInfo(VarColNomen.ColumnId)) 'EXX

                            Case "KindAndNameWF"
                                Dim AllWFKinds As List(Of String) = estimate.GetWorkforceKinds(VarColNomen.SetOfFields, QDAPI.Estimate.EKinds.WorkforceKindsHidden)
                                If Not AllWFKinds.Contains("") Then
                                    'Add an empty entry. This does not change the list of kinds which is stored in the estimate.
                                    AllWFKinds.Add("")
                                End If
                                AllWFKinds.Sort()

                                ValidationList.Add(VarColNomen.PositionOfField, AllWFKinds) 'EXX
                                StructuredList.Add(VarColNomen.PositionOfField, GetStructuredListInfo(VarColNomen.ColumnId)) 'EXX

                            Case "NameAndKindWF", "FullNameWF"
                                Dim AllWFKinds As List(Of String) = estimate.GetWorkforceKinds(VarColNomen.SetOfFields, QDAPI.Estimate.EKinds.WorkforcesDefinedAsResources)
                                If Not AllWFKinds.Contains("") Then
                                    'Add an empty entry. This does not change the list of kinds which is stored in the estimate.
                                    AllWFKinds.Add("")
                                End If
                                AllWFKinds.Sort()

                                ValidationList.Add(VarColNomen.PositionOfField, AllWFKinds) 'EXX
                                StructuredList.Add(VarColNomen.PositionOfField, GetStructuredListInfo(VarColNomen.ColumnId)) 'EXX
                            Case "StartPeriod"
                                'Title is not put here, but must be set as
                                'top of dropdown, in CustomizeSubstitutionList
                                'in clWSCustomization
                                TmpList = New List(Of String)

                                ' TmpList is stored in StartPeriods before it is filled, so the
                                ' dictionary and ValidationList refer to the same finished list;
                                ' Dictionary.Add throws if two StartPeriod columns share one
                                ' SetOfFields.
                                StartPeriods.Add(VarColNomen.SetOfFields, TmpList)
                                Dim TmpUBound As Integer
                                Dim VarSpreadSheet2(,) As String = QDAPI.SetPlannerCols.GetTextValuesForRow(estimate.GetSetOfFieldInfo(VarColNomen.SetOfFields), _
                                                                                                            QDAPI.Common.EShowInHeader.PeriodFlowFromNrOfWorkingDays)
                                Dim s As String
                                TmpUBound = UBound(VarSpreadSheet2, 1)
                                Dim LastYear As String = ""
                                ' Each row of the returned array gives column 0 (shown only where
                                ' it changes) and column 1; this list is neither sorted nor given
                                ' an empty entry, so the periods keep their row order.
                                For j = 0 To TmpUBound
                                    If VarSpreadSheet2(j, 0) <> "" Then
                                        LastYear = VarSpreadSheet2(j, 0)
                                    End If
                                    ' LastYear carries column 0 forward across blank rows: rows
                                    ' ("Y1","P1"), ("","P2"), ("Y2","P3") give "Y1 - P1", "Y1 -
                                    ' P2", "Y2 - P3", and rows before any non-empty column 0 give
                                    ' just the column-1 text.
                                    s = LastYear & If(LastYear = "", "", " - ") & VarSpreadSheet2(j, 1)
                                    TmpList.Add(s)
                                Next
                                ValidationList.Add(VarColNomen.PositionOfField, TmpList) 'EXX


                            Case "Curve"
                                ' Curve choices are the curve mnemonics read from the estimate,
                                ' with an empty entry, sorted.
                                Dim lstCrv As List(Of String) = estimate.EsClReadCurves.GetMnemonicsOfCurves(estimate)
                                If Not lstCrv.Contains("") Then
                                    'Add an empty entry.
                                    lstCrv.Add("")
                                End If
                                lstCrv.Sort()
                                ValidationList.Add(VarColNomen.PositionOfField, lstCrv)

                        End Select

                        ' ListBox 1 columns take their choices from pipe-separated ListBoxData, so
                        ' "A|B" splits into "A" and "B". Numbers are globalized when FieldFormat
                        ' is 2, and the empty choice is inserted first rather than sorted in. This
                        ' runs after the Select Case, so such a column must not also match a named
                        ' case above, or its position would be added twice.
                        If VarColNomen.ListBox = 1 And VarColNomen.ListBoxData <> "" Then
                            Dim lst As List(Of String) = VarColNomen.ListBoxData.Split("|"c).ToList
                            If VarColNomen.FieldFormat = 2 Then
                                QDAPI.clGlobalization.FormatNumbersFromListToGlobal(lst)
                            End If
                            QDAPI.Common.AdaptListWithUnits(lst)
                            If Not lst.Contains("") Then
                                lst.Insert(0, "")
                            End If
                            ValidationList.Add(VarColNomen.PositionOfField, lst)
                        End If


                        Dim Lst5 As List(Of String) = Nothing


                        ' ListBox 2, 3 and 4 or 5 read kinds keyed by ColumnId with the AllKinds,
                        ' WorkforceKindsHidden and WorkforcesDefinedAsResources filters; any other
                        ' value leaves Lst5 as Nothing, and nothing is added.
                        Select Case VarColNomen.ListBox
                            Case 2
                                Lst5 = estimate.GetListBoxKinds(VarColNomen.ColumnId, QDAPI.Estimate.EKinds.AllKinds)

                            Case 3
                                Lst5 = estimate.GetListBoxKinds(VarColNomen.ColumnId, QDAPI.Estimate.EKinds.WorkforceKindsHidden)

                            Case 4, 5
                                Lst5 = estimate.GetListBoxKinds(VarColNomen.ColumnId, QDAPI.Estimate.EKinds.WorkforcesDefinedAsResources)
                        End Select

                        If Lst5 IsNot Nothing Then
                            If Not Lst5.Contains("") Then
                                'Add an empty entry. This does not change the list of kinds which is stored in the estimate.
                                Lst5.Add("")
                            End If
                            Lst5.Sort()
                            ValidationList.Add(VarColNomen.PositionOfField, Lst5)
                            StructuredList.Add(VarColNomen.PositionOfField, GetStructuredListInfo(VarColNomen.ColumnId))
                        End If




                    End With
                End With
            End If

            ' The parent name goes to row 0 at PositionOfField only when it is non-empty, and the
            ' caption to row 1 at NumCol; both run for every entry, including columns at or above
            ' 1000.
            If VarColNomen.ParentNameL("") <> "" Then Me.Cells.SetText(xlRowNumber, VarColNomen.PositionOfField, VarColNomen.ParentNameL(""))
            Me.Cells.SetText(xlRowMnemo, NumCol, VarColNomen.ShownFieldNameLCur("", True, False))

            i += 1
        Loop

        ' In IndivComps and ComponentsAndOperations modes the ColDesc column takes both captions
        ' from the group-by column, provided that column is defined and ColDesc is positive.
        If Me.NomenclaturesMode = QDAPI.Estimate.NomenModeIds.IndivComps OrElse Me.NomenclaturesMode = QDAPI.Estimate.NomenModeIds.ComponentsAndOperations Then
            If Me.VarColsNomen.ContainsKey(frmEstimate.NomenclaturesGroupBy) AndAlso Me.ColDesc > 0 Then
                Dim VarColDesc As QDAPI.ColumnDefiner = Me.VarColsNomen(frmEstimate.NomenclaturesGroupBy)
                Me.Cells.SetText(xlRowNumber, Me.ColDesc, VarColDesc.ParentNameL(""))
                Me.Cells.SetText(xlRowMnemo, Me.ColDesc, VarColDesc.ShownFieldNameLCur("", True, False))
            End If
        End If

        'Doit se faire après que les colonnes aient été cachées ou non

        Me.wbView.ValidationList = ConvertToValidationListInfos(ValidationList)
        ' StructuredList is handed over as built, while ValidationList first goes through
        ' ConvertToValidationListInfos.
        Me.wbView.StructuredList = StructuredList

        Dim StartVisibleCol As Integer
        ' Scans from the captured scroll column to MaxCol; each time a visible column lies at or
        ' beyond the split, pane 3 is scrolled back to the captured column, so a layout with no
        ' such column keeps whatever scroll position the reset left.
        For StartVisibleCol = UnfrozenCol To MaxCol
            If Not wsheet.Cells(0, StartVisibleCol).EntireColumn.Hidden And StartVisibleCol >= wsheet.WindowInfo.SplitColumns Then
                wsheet.WindowInfo.Panes(3).ScrollColumn = UnfrozenCol
            End If
        Next

        ' FirstVisibleColInGroup of -1 means no collapse group is open, and LastColID is the
        ' parent name of the open group. LastColNotAllowedForCollapsed holds the parent name of
        ' the last visible non-collapsible column. It starts as "#Dummy#", so before such a column
        ' is seen it matches only a parent with exactly that name.
        Dim FirstVisibleColInGroup As Integer = -1
        Dim VisibleCols As New List(Of Integer)
        Dim LastColID As String = ""
        Dim LastColNotAllowedForCollapsed As String = "#Dummy#"
        For Each NumCol As Integer In VarInfoOnPosition.Keys
            ' Only keys up to 1000 whose entry has Position <= 0 take part; MaxColForCol ends as
            ' the last such key and closes a trailing group.
            If NumCol <= 1000 Then
                MaxColForCol = NumCol
                VarInfo = VarInfoOnPosition(NumCol)
                If VarInfo.Position <= 0 Then
                    Dim VarColNomen As QDAPI.ColumnDefiner = VarColsNomen(VarInfo.ColumnID)

                    ' An open group closes when the parent name changes. If visible collapsible
                    ' columns 5, 6 and 7 share parent "A" and column 8 has parent "B", then at
                    ' column 8 a group from 5 to 7 (PositionOfField - 1) is recorded.
                    If FirstVisibleColInGroup <> -1 AndAlso VarColNomen.ParentNameL("") <> LastColID Then
                        Dim CollapsedCol As New CollapsedColInfo
                        CollapsedCol.FirstCol = FirstVisibleColInGroup
                        CollapsedCol.LastCol = VarColNomen.PositionOfField - 1
                        ' If no column in the group carried bit 2, the group's first column is the
                        ' one kept visible when collapsed.
                        If VisibleCols.Count > 0 Then
                            CollapsedCol.VisibleCols = VisibleCols
                        Else
                            CollapsedCol.VisibleCols = New List(Of Integer)
                            CollapsedCol.VisibleCols.Add(FirstVisibleColInGroup)
                        End If
                        CollapsedCols.Add(CollapsedCol)
                        FirstVisibleColInGroup = -1
                        VisibleCols = New List(Of Integer)
                    End If
                    ' An EditDef column with bit 1 forms a group of its own spanning
                    ' NrOfPositions; position 10 with 3 positions gives columns 10 to 12 with only
                    ' 10 kept visible, and no group stays open afterwards.
                    If VarColNomen.FromWhichTable = QDAPI.FromWhichTableEnum.EditDef AndAlso (VarColNomen.Collapsed And 1) = 1 Then
                        Dim CollapsedCol As New CollapsedColInfo
                        CollapsedCol.FirstCol = VarColNomen.PositionOfField
                        CollapsedCol.LastCol = VarColNomen.PositionOfField + VarColNomen.NrOfPositions - 1
                        CollapsedCol.VisibleCols = New List(Of Integer)
                        CollapsedCol.VisibleCols.Add(VarColNomen.PositionOfField)
                        CollapsedCols.Add(CollapsedCol)
                        FirstVisibleColInGroup = -1
                        VisibleCols = New List(Of Integer)

                    Else
                        ' A visible column with bit 1 opens a group, unless its parent name equals
                        ' that of the last visible non-collapsible column. In that case its
                        ' Collapsed value is reset to 0, saved through SetColumnDefinition and
                        ' written back into VarColsNomen. Because the reset clears bit 1, the
                        ' checks below then treat it as non-collapsible.
                        If (VarColNomen.Collapsed And 1) = 1 AndAlso
                            Not wsheet.Cells(0, NumCol).EntireColumn.Hidden Then
                            If LastColNotAllowedForCollapsed <> VarColNomen.ParentNameL("") Then
                                If FirstVisibleColInGroup = -1 Then
                                    FirstVisibleColInGroup = VarColNomen.PositionOfField
                                    VisibleCols = New List(Of Integer)
                                    LastColID = VarColNomen.ParentNameL("")
                                End If
                            Else
                                VarColNomen.Collapsed = 0
                                estimate.SetColumnDefinition(Me.ViewForColumnDefs, VarColNomen, False, True, "", True)
                                VarColsNomen(VarColNomen.ColumnId) = VarColNomen
                            End If

                        End If

                        ' Visible columns with bit 2 are recorded as the ones that stay visible
                        ' when their group collapses.
                        If (VarColNomen.Collapsed And 2) = 2 AndAlso
                            Not wsheet.Cells(0, NumCol).EntireColumn.Hidden Then
                            VisibleCols.Add(NumCol)
                        End If

                    End If
                    ' Updated for every visible column that is not collapsible.
                    If Not wsheet.Cells(0, NumCol).EntireColumn.Hidden AndAlso (VarColNomen.Collapsed And 1) <> 1 Then
                        LastColNotAllowedForCollapsed = VarColNomen.ParentNameL("")
                    End If
                End If
            End If
        Next NumCol

        ' A group still open after the last column is closed at MaxColForCol, with the same
        ' fallback for its visible column.
        If FirstVisibleColInGroup <> -1 Then
            Dim CollapsedCol1 As New CollapsedColInfo
            CollapsedCol1.FirstCol = FirstVisibleColInGroup
            CollapsedCol1.LastCol = MaxColForCol
            If VisibleCols.Count > 0 Then
                CollapsedCol1.VisibleCols = VisibleCols
            Else
                CollapsedCol1.VisibleCols = New List(Of Integer)
                CollapsedCol1.VisibleCols.Add(FirstVisibleColInGroup)
            End If
            CollapsedCols.Add(CollapsedCol1)
        End If

        'Format
        wsheet.Cells(xlRowNumber, 0, xlRowMnemo, MaxCol).Font.Name = "Calibri"
        wsheet.Cells(xlRowNumber, 0, xlRowMnemo, MaxCol).Font.Size = 11
        wsheet.Cells(xlRowNumber, 0, xlRowNumber, MaxCol).Interior.Color = Colors.LightGray
        wsheet.Cells(xlRowMnemo, 0, xlRowMnemo, MaxCol).Interior.Color = Colors.LightSteelBlue
        wsheet.Cells(xlRowNumber, 0, xlRowNumber, MaxCol).Borders(SpreadsheetGear.BordersIndex.EdgeTop).LineStyle = LineStyle.Thin
        wsheet.Cells(xlRowNumber, 0, xlRowNumber, MaxCol).Borders(SpreadsheetGear.BordersIndex.EdgeTop).Color = Colors.Black
        wsheet.Cells(xlRowMnemo, 0, xlRowMnemo, MaxCol).Borders(SpreadsheetGear.BordersIndex.EdgeTop).LineStyle = LineStyle.Thin
        wsheet.Cells(xlRowMnemo, 0, xlRowMnemo, MaxCol).Borders(SpreadsheetGear.BordersIndex.EdgeTop).Color = Colors.Black

        wsheet.Cells(xlRowNumber, 0, xlRowMnemo, MaxCol).HorizontalAlignment = SpreadsheetGear.HAlign.Center
        wsheet.Cells(xlRowNumber, 0, xlRowMnemo, MaxCol).VerticalAlignment = SpreadsheetGear.VAlign.Center
        wsheet.Cells(xlRowNumber, 0, xlRowMnemo, MaxCol).Locked = True
        wsheet.Cells(xlRowNumber, 0, xlRowMnemo, MaxCol).Validation.Delete()

        wsheet.Cells(xlRowNumber, 0, xlRowMnemo, MaxCol).WrapText = True

        'Formatting of column 0
        wsheet.Cells(0, 0).EntireColumn.Hidden = False
        ' Cell (0,0) was just filled LightGray by the row-0 styling, so copying its interior color
        ' makes the whole of column 0 light gray.
        wsheet.Cells(0, 0).EntireColumn.Interior.Color = wsheet.Cells(0, 0).Interior.Color
        wsheet.Cells(0, 0).EntireColumn.Cells.Borders(SpreadsheetGear.BordersIndex.EdgeBottom).LineStyle = SpreadsheetGear.LineStyle.Thin
        wsheet.Cells(0, 0).EntireColumn.Cells.Borders(SpreadsheetGear.BordersIndex.EdgeBottom).Color = SpreadsheetGear.Colors.Black
        wsheet.Cells(0, 0).EntireColumn.ColumnWidth = 4
        wsheet.Cells(0, 0).EntireColumn.HorizontalAlignment = SpreadsheetGear.HAlign.Center
        wsheet.Cells(0, 0).EntireColumn.VerticalAlignment = SpreadsheetGear.VAlign.Center
        wsheet.Cells(0, 0).EntireColumn.ClearContents()

        ' Header cells from column 1 to MaxCol are merged using the finished CollapsedCols, which
        ' is why this call comes after the grouping pass.
        MergeHeaderFields(wbView, wsheet, xlRowNumber, 1, MaxCol, CollapsedCols, Nothing, True)

        Select Case ViewType
            Case QDAPI.Estimate.ViewType.Nomenclatures
                ' The split is changed only when it differs from the form's setting. The current
                ' selection is saved and reassigned around the change so the selection afterwards
                ' equals the one before, and SplitRows of 2 keeps both header rows above the
                ' scrolling area.
                If wsheet.WindowInfo.SplitColumns <> Me.frmEstimate.NomenclaturesSplitColumns Then
                    Dim _origRangeS As SpreadsheetGear.IRange = wbView.RangeSelection
                    wsheet.WindowInfo.SplitColumns = Me.frmEstimate.NomenclaturesSplitColumns
                    wsheet.WindowInfo.SplitRows = 2
                    wsheet.WindowInfo.FreezePanes = True
                    wbView.RangeSelection = _origRangeS
                End If

            Case QDAPI.Estimate.ViewType.Gantt
                If wsheet.WindowInfo.SplitColumns <> Me.frmEstimate.GanttSplitColumns Then
                    Dim _origRangeS As SpreadsheetGear.IRange = wbView.RangeSelection
                    wsheet.WindowInfo.SplitColumns = Me.frmEstimate.GanttSplitColumns
                    wsheet.WindowInfo.SplitRows = 2
                    wsheet.WindowInfo.FreezePanes = True
                    wbView.RangeSelection = _origRangeS
                End If

            Case QDAPI.Estimate.ViewType.WBSMinutes
                If wsheet.WindowInfo.SplitColumns <> Me.frmEstimate.WBSMinutesSplitColumns Then
                    Dim _origRangeS As SpreadsheetGear.IRange = wbView.RangeSelection
                    wsheet.WindowInfo.SplitColumns = Me.frmEstimate.WBSMinutesSplitColumns
                    wsheet.WindowInfo.SplitRows = 2
                    wsheet.WindowInfo.FreezePanes = True
                    wbView.RangeSelection = _origRangeS
                End If

        End Select

        ' The column at index SplitColumns - 1 gets a medium black left edge, using the split
        ' value left by the step above.
        wsheet.Cells(0, wsheet.WindowInfo.SplitColumns - 1).EntireColumn.Borders(SpreadsheetGear.BordersIndex.EdgeLeft).Color = SpreadsheetGear.Colors.Black
        wsheet.Cells(0, wsheet.WindowInfo.SplitColumns - 1).EntireColumn.Borders(SpreadsheetGear.BordersIndex.EdgeLeft).LineStyle = SpreadsheetGear.LineStyle.Medium

    End Sub
#End Region

End Class
End Namespace
