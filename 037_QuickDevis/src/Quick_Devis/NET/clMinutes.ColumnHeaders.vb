' Rebuilds the Minutes worksheet's header rows and column layout from the column definitions in
' VarColsMinutes. A single pass over those definitions does several jobs: it writes header text
' into rows 0 and 1, formats each whole column, and collects drop-down, structured-list and
' auto-fill data into sorted lists keyed by column position. The lists go to wbView once the pass
' ends. A second pass over VarInfoOnPosition groups collapsible columns by parent name. Those
' groups, together with the planner sub-columns, are handed to MergeHeaderFields to merge header
' cells. Frozen panes, the selection column and the header conditional formats are set up last.
Imports Ixdaza.CommonApi.Utility
Imports Ixdaza.CommonApi

Namespace Quick_Devis.NET
Partial Public Class clMinutes
    Implements MelneRia.IEditColumns

    ''' <summary>
    ''' Rebuilds every lookup collection from scratch and reformats the sheet, so calling it again
    ''' replaces the previous header state rather than adding to it.
    ''' </summary>
    Private Sub FillColumnHeaders()

        ' Holds the last position no greater than FirstSysCol seen in the grouping pass, used to
        ' close a collapse group still open at the end.
        Dim lastPosition As Integer

        ' These five collections are recreated on each call; the first three are handed to wbView
        ' after the definition loop, and CollapsedCols feeds MergeHeaderFields.
        ValidationList = New SortedList(Of Integer, List(Of String))
        StructuredList = New SortedList(Of Integer, MelneRia.MyWorkbookView.StructuredListInfo)
        AutoFillList = New SortedList(Of Integer, MelneRia.MyWorkbookView.AutoFillListInfo)
        CollapsedCols = New List(Of MelneRia.WbkViewUtility.CollapsedColInfo)
        StartPeriods = New Dictionary(Of String, List(Of String))

        ' The header text goes on sheet row 0 (parent or planner label) and row 1 (field name or
        ' period label).
        Dim row1 As Object = 0
        Dim row2 As Object = 1
        ' col starts at FirstVirtualCol and only goes down, so it ends as the lowest system
        ' position found; sysInserted ends as the highest.
        Dim col As Integer = FirstVirtualCol
        Dim sysInserted As Integer = 0

        wsheet.WindowInfo.DisplayZeros = False
        wsheet.WindowInfo.DisplayGridlines = False

        Call wsheet.Cells.FormatConditions.Delete()

        ' The scroll position of pane 3 is captured here and put back once hiding, unmerging, row
        ' adaptation and zoom are done, so the user's horizontal scroll is kept.
        Dim horizontalScroll2 = wsheet.WindowInfo.Panes(3).ScrollColumn

        '---------------------------------------------
        Dim headerRange As SpreadsheetGear.IRange = wsheet.Cells(0, 0, 0, FirstSysCol)
        ' Every column up to FirstSysCol is hidden first; later each defined column is shown again
        ' only if its own visibility rules allow it, so undefined columns stay hidden.
        headerRange.EntireColumn.Hidden = True

        ' The header row is unmerged before new merges are made by MergeHeaderFields near the end
        ' of the method.
        Call LorsaTro.Common.CommonUtility.SafeUnMergeRange(headerRange)
        wsheet.Cells(0, 0).EntireColumn.Hidden = False

        Call MelneRia.WbkViewUtility.AdaptMinutesRows(headerRange, MinutesGridlines, MinutesFontName, MinutesFontSize)

        Call frmEstimate.SetZoomFactor(frmEstimate.MinutesZoom, "M")

        Call wsheet.Cells(0, 1001, 0, 1020).EntireColumn.ClearContents()

        wsheet.WindowInfo.Panes(3).ScrollColumn = horizontalScroll2

        '---------------------------------------------

        Dim lstCurrencies = Estimate.GetCurrencies()
        ' A blank entry lets the user clear the cell; since an empty string sorts before any
        ' non-empty one, Sort puts it first.
        If Not lstCurrencies.Contains("") Then
            lstCurrencies.Add("")
        End If
        ' This one list instance is shared by every currency column added below, so changing it
        ' for one column changes it for all of them.
        lstCurrencies.Sort()   ' sorted for debug reasons

        Dim defaultCurrency = Estimate.GetDefaultCurrency()

        ' Planner header values are cached per SetOfFields name, so each planner's text values are
        ' fetched only once even if several definitions use the same set.
        Dim planners As New Dictionary(Of String, String(,))
        ' Collects the extra sub-columns of each planner (positions after its first);
        ' MergeHeaderFields receives them.
        Dim lstSelectionCols As New List(Of Integer)

        Dim firstCol As Integer = -1
        Dim lstVisibleCols As New List(Of Integer)
        Dim parentName As String = ""

        ' Reset before the loop; InitConditionalFormatting may set them, and the global-variable
        ' step after the loop runs only when GlobalVarsUsedInConditionalFormatting is non-empty.
        ConditionalWorkbook = Nothing
        GlobalVarsUsedInConditionalFormatting = ""

        For Each var As QDAPI.ColumnDefiner In VarColsMinutes.Values
            ' Only definitions placed from 1 to FirstSysCol get header text and formatting here;
            ' system positions are handled separately at the end of the loop.
            If var.PositionOfField > 0 AndAlso var.PositionOfField <= FirstSysCol Then
                If var.ConditionalFormat <> "" Then
                    Call InitConditionalFormatting(var)
                End If

                If var.FromWhichTable = QDAPI.FromWhichTableEnum.SetOfPlanner Then
                    If Not planners.ContainsKey(var.SetOfFields) Then
                        ' The returned 2-D array is read as column 0 giving the row-0 label and
                        ' column 1 giving the row-1 label, one array row per planner position.
                        Dim values As String(,) = QDAPI.SetPlannerCols.GetTextValuesForRow(Estimate.GetSetOfFieldInfo(var.SetOfFields), QDAPI.Common.EShowInHeader.Plan)
                        planners.Add(var.SetOfFields, values)
                    End If
                End If

                ' A definition can span several columns (NrOfPositions); each one, from
                ' PositionOfField to PositionOfField + NrOfPositions - 1, is formatted in turn.
                For i As Integer = 0 To var.NrOfPositions - 1
                    If var.FromWhichTable = QDAPI.FromWhichTableEnum.SetOfPlanner Then
                        If i > 0 Then
                            lstSelectionCols.Add(var.PositionOfField + i)
                        End If
                        ' When bit 1 of Collapsed is set, every sub-column shows the first period
                        ' label (0,0) in row 0; otherwise sub-column i shows its own label (i,0).
                        ' For example, with three positions and bit 1 set, all three show label
                        ' (0,0).
                        If (var.Collapsed And 1) = 1 Then
                            Call Cells.SetText(row1, var.PositionOfField + i, var.SetOfFieldNameL & vbCrLf & var.ShownFieldNameL & " " & planners.Item(var.SetOfFields)(0, 0))
                        Else
                            Call Cells.SetText(row1, var.PositionOfField + i, var.SetOfFieldNameL & vbCrLf & var.ShownFieldNameL & " " & planners.Item(var.SetOfFields)(i, 0))
                        End If
                        Call Cells.SetText(row2, var.PositionOfField + i, planners.Item(var.SetOfFields)(i, 1))
                    Else
                        ' Non-planner columns write their parent name into row 0 only when it is
                        ' non-empty, leaving the cell for MergeHeaderFields to group.
                        If var.ParentNameL <> "" Then
                            Call Cells.SetText(row1, var.PositionOfField, var.ParentNameL)
                        End If
                        Call Cells.SetText(row2, var.PositionOfField, var.ShownFieldNameLCur(, Not ForAllVersions, False))
                    End If
                    ' Width, visibility and locking are set on the whole column through this
                    ' first-row cell.
                    With wsheet.Cells(0, var.PositionOfField + i)
                        .ColumnWidth = var.Width
                        .EntireColumn.Hidden = IIf(var.IsVisibleRelatedToProgress(False), False, True)
                        ' A feature check can hide a column even when the progress-based rule at
                        ' the line above showed it.
                        If Not FieldAllowedAccordingToFeatures(Estimate, var, ActualViewType) Then
                            .EntireColumn.Hidden = True
                        End If
                        ' Only AllowEntryForEditing = 1 unlocks the column; any other value locks
                        ' it.
                        .EntireColumn.Locked = IIf(var.AllowEntryForEditing = 1, False, True)
                        With wsheet.Cells(0, var.PositionOfField + i, 0, var.PositionOfField + i).EntireColumn
                            ' Full-name columns and ListBox value 5 always use no wrap and left
                            ' alignment, whatever the definition's own wrap and alignment
                            ' settings.
                            If var.HardColumnName = "FullNameMT" OrElse var.HardColumnName = "FullNameWF" OrElse var.ListBox = 5 Then
                                .WrapText = False     ' => The name of the resource can be seen only in the edition bar
                                .HorizontalAlignment = SpreadsheetGear.HAlign.Left
                            Else
                                .WrapText = ((Not var.DoNotWordWrap) <> 0)
                                .HorizontalAlignment = var.HAlign
                            End If
                            .VerticalAlignment = var.VAlign
                            ' The text format "@" is shown as "general"; every other format is
                            ' passed through FormatNumberToGlobal together with the field format.
                            If var.NumberFormat = "@" Then
                                .NumberFormat = "general"
                            Else
                                .NumberFormat = QDAPI.clGlobalization.FormatNumberToGlobal(var.FieldFormat, var.NumberFormat)
                            End If
                            ' Only exact White becomes Transparent; every other colour is
                            ' converted to a SpreadsheetGear colour.
                            If var.BackColor = Color.White Then
                                .Interior.Color = SpreadsheetGear.Colors.Transparent
                            Else
                                .Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(var.BackColor)
                            End If
                            .Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(var.ForeColor)

                            ' Each branch below adds at most one entry per column position to
                            ' ValidationList. SortedList.Add throws if the key already exists, so
                            ' one position must not receive a list from more than one branch,
                            ' including the ListBox branches further down.
                            Select Case var.HardColumnName

                                Case "CurrencyMT", "CurrencyOfForcedPrice", "CurrencyOfForcedPriceMT", "CurrencyOfForcedPriceWF", "CurrencyPL"
                                    ValidationList.Add(var.PositionOfField, lstCurrencies)

                                Case "MaterialKindID"
                                    Dim lstMaterialKinds As List(Of String) = Estimate.GetMaterialKinds(var.SetOfFields, QDAPI.Estimate.EKinds.All)
                                    If Not lstMaterialKinds.Contains("") Then
                                        lstMaterialKinds.Add("")
                                    End If
                                    lstMaterialKinds.Sort()   ' for debug reasons
                                    ValidationList.Add(var.PositionOfField, lstMaterialKinds)
                                    StructuredList.Add(var.PositionOfField, GetStructuredListInfo(var.ColumnId))

                                Case "TimeKindID"
                                    Dim lstWorkforceKinds As List(Of String) = Estimate.GetWorkforceKinds(var.SetOfFields, QDAPI.Estimate.EKinds.All)
                                    If Not lstWorkforceKinds.Contains("") Then
                                        lstWorkforceKinds.Add("")
                                    End If
                                    lstWorkforceKinds.Sort()   ' for debug reasons
                                    ValidationList.Add(var.PositionOfField, lstWorkforceKinds)
                                    StructuredList.Add(var.PositionOfField, GetStructuredListInfo(var.ColumnId))

                                Case "PlannerKindID"
                                    ' The kind list follows the data type of the planner's set of
                                    ' fields: material kinds for Materials, workforce kinds for
                                    ' anything else.
                                    If Estimate.GetSetOfFieldInfo(var.SetOfFields).DataType = QDAPI.Common.EDataType.Materials Then
                                        Dim lstMaterialKinds As List(Of String) = Estimate.GetMaterialKinds(var.SetOfFields, QDAPI.Estimate.EKinds.All)
                                        If Not lstMaterialKinds.Contains("") Then
                                            lstMaterialKinds.Add("")
                                        End If
                                        lstMaterialKinds.Sort()   ' for debug reasons
                                        ValidationList.Add(var.PositionOfField, lstMaterialKinds)
                                    Else
                                        Dim lstWorkforceKinds As List(Of String) = Estimate.GetWorkforceKinds(var.SetOfFields, QDAPI.Estimate.EKinds.All)
                                        If Not lstWorkforceKinds.Contains("") Then
                                            lstWorkforceKinds.Add("")
                                        End If
                                        lstWorkforceKinds.Sort()   ' for debug reasons
                                        ValidationList.Add(var.PositionOfField, lstWorkforceKinds)
                                    End If

                                    StructuredList.Add(var.PositionOfField, GetStructuredListInfo(var.ColumnId))

                                Case "TaskInGantt"
                                    ' The GanttTaskIDs field is refreshed here and its keys make
                                    ' up the list; the blank entry and a "multiple" entry taken
                                    ' from resources are added, then the whole list is sorted.
                                    GanttTaskIDs = Estimate.GetAllGanttTaskIDs(False)
                                    Dim lstGanttTaskIDs As New List(Of String)
                                    Dim lstTaskIDs() As String = GanttTaskIDs.Keys.ToArray
                                    lstGanttTaskIDs.AddRange(lstTaskIDs)
                                    If Not lstGanttTaskIDs.Contains("") Then
                                        lstGanttTaskIDs.Add("")
                                    End If
                                    lstGanttTaskIDs.Add(My.Resources.Resources.Gantt_Multiple)
                                    lstGanttTaskIDs.Sort()   ' for debug reasons
                                    ValidationList.Add(var.PositionOfField, lstGanttTaskIDs)

                                Case "KindAndNameMT"
                                    Dim lstMaterialKinds As List(Of String) = Estimate.GetMaterialKinds(var.SetOfFields, QDAPI.Estimate.EKinds.KindAndName)
                                    If Not lstMaterialKinds.Contains("") Then
                                        lstMaterialKinds.Add("")
                                    End If
                                    lstMaterialKinds.Sort()   ' for debug reasons
                                    ValidationList.Add(var.PositionOfField, lstMaterialKinds)
                                    StructuredList.Add(var.PositionOfField, GetStructuredListInfo(var.ColumnId))

                                Case "NameAndKindMT", "FullNameMT"
                                    Dim lstMaterialKinds As List(Of String) = Estimate.GetMaterialKinds(var.SetOfFields, QDAPI.Estimate.EKinds.NameAndKind)
                                    If Not lstMaterialKinds.Contains("") Then
                                        lstMaterialKinds.Add("")
                                    End If
                                    lstMaterialKinds.Sort()   ' for debug reasons
                                    ValidationList.Add(var.PositionOfField, lstMaterialKinds)
                                    StructuredList.Add(var.PositionOfField, GetStructuredListInfo(var.ColumnId))

                                Case "KindAndNameWF"
                                    Dim lstWorkforceKinds As List(Of String) = Estimate.GetWorkforceKinds(var.SetOfFields, QDAPI.Estimate.EKinds.KindAndName)
                                    If Not lstWorkforceKinds.Contains("") Then
                                        lstWorkforceKinds.Add("")
                                    End If
                                    lstWorkforceKinds.Sort()   ' for debug reasons
                                    ValidationList.Add(var.PositionOfField, lstWorkforceKinds)
                                    StructuredList.Add(var.PositionOfField, GetStructuredListInfo(var.ColumnId))

                                Case "NameAndKindWF", "FullNameWF"
                                    Dim lstWorkforceKinds As List(Of String) = Estimate.GetWorkforceKinds(var.SetOfFields, QDAPI.Estimate.EKinds.NameAndKind)
                                    If Not lstWorkforceKinds.Contains("") Then
                                        lstWorkforceKinds.Add("")
                                    End If
                                    lstWorkforceKinds.Sort()   ' for debug reasons
                                    ValidationList.Add(var.PositionOfField, lstWorkforceKinds)
                                    StructuredList.Add(var.PositionOfField, GetStructuredListInfo(var.ColumnId))

                                ' StartPeriods.Add throws if two StartPeriod columns share the
                                ' same SetOfFields.
                                Case "StartPeriod"
                                    Dim lstPeriods As New List(Of String)
                                    StartPeriods.Add(var.SetOfFields, lstPeriods)
                                    Dim plannerVals As String(,) = QDAPI.SetPlannerCols.GetTextValuesForRow(Estimate.GetSetOfFieldInfo(var.SetOfFields), QDAPI.Common.EShowInHeader.Plan)
                                    Dim preYear As String = ""
                                    ' Each label joins the latest non-empty year-level value with
                                    ' the period value. Rows ("Y1","P1"), ("","P2") give "Y1 - P1"
                                    ' and "Y1 - P2"; if no year value has been seen yet, the label
                                    ' is just "P1".
                                    For y As Integer = 0 To UBound(plannerVals, 1)
                                        If plannerVals(y, 0) <> "" Then
                                            preYear = plannerVals(y, 0)
                                        End If
                                        lstPeriods.Add(preYear & If(preYear = "", "", " - ") & plannerVals(y, 1))
                                    Next
                                    ValidationList.Add(var.PositionOfField, lstPeriods)

                                Case "Curve"
                                    Dim lstCurveNames As List(Of String) = Estimate.EsClReadCurves.GetMnemonicsOfCurves(Estimate)
                                    If Not lstCurveNames.Contains("") Then
                                        lstCurveNames.Add("")
                                    End If
                                    lstCurveNames.Sort()   ' for debug reasons
                                    ValidationList.Add(var.PositionOfField, lstCurveNames)

                                Case "Reference", "Description", "TextValue", "ReferenceToInternalArticle"
                                    ' TextValue columns qualify only if their ColumnId begins with
                                    ' the upper-case text "DESCRIPTION"; the comparison is
                                    ' case-sensitive. Reference, Description and
                                    ' ReferenceToInternalArticle always qualify.
                                    If var.HardColumnName <> "TextValue" OrElse var.ColumnId.StartsWith("Description".ToUpperInvariant) Then
                                        Dim addCombobox As Boolean = False
                                        If var.HardColumnName = "Reference" Then
                                            ' Reference gets auto-fill when either the reference
                                            ' or the extended auto-fill option is on, and
                                            ' Description only with its own option. TextValue and
                                            ' ReferenceToInternalArticle always get auto-fill.
                                            If Estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.AutoFill_Reference) OrElse Estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.AutoFill_Extended) Then
                                                addCombobox = True
                                            End If
                                        End If
                                        If var.HardColumnName = "Description" Then
                                            If Estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.AutoFill_Description) Then
                                                addCombobox = True
                                            End If
                                        ElseIf var.HardColumnName = "TextValue" Then
                                            addCombobox = True
                                        ElseIf var.HardColumnName = "ReferenceToInternalArticle" Then
                                            addCombobox = True
                                        End If
                                        If addCombobox Then
                                            Dim AutoFillInfo As New MelneRia.MyWorkbookView.AutoFillListInfo
                                            With AutoFillInfo
                                                ' The auto-fill entry does not look up data itself;
                                                ' it calls back into frmEstimate for the databases
                                                ' and to start the timer.
                                                .Autofilldatabases = AddressOf frmEstimate.GetAutoFillDatabases
                                                .StartAutoFillTimer = AddressOf frmEstimate.StartAutoFillTimer
                                                If var.HardColumnName = "TextValue" Then
                                                    .TableName = "DataMinutesExtended"
                                                    .Field1 = var.ColumnId
                                                    .Field2 = "Reference"
                                                ElseIf var.HardColumnName = "ReferenceToInternalArticle" Then
                                                    .TableName = "ReferenceToInternalArticle"
                                                    .Field1 = "InternalArticleName"
                                                    .Field2 = "Reference"
                                                    ' add combobox with list of article names
                                                    Dim lstArticleNames As List(Of String) = Estimate.GetArticleNames()
                                                    If Not lstArticleNames.Contains("") Then
                                                        lstArticleNames.Add("")
                                                    End If
                                                    lstArticleNames.Sort()   ' for debug reasons
                                                    ValidationList.Add(var.PositionOfField, lstArticleNames)
                                                Else
                                                    .TableName = "Articles"
                                                    ' For the Articles table, Field1 is the column's own
                                                    ' field and Field2 is the other one: Reference pairs
                                                    ' with Description, and Description with Reference.
                                                    .Field1 = If(var.HardColumnName = "Reference", "Reference", "Description")
                                                    .Field2 = If(var.HardColumnName = "Reference", "Description", "Reference")
                                                End If
                                                ' All three auto-fill variants use the same Limit of
                                                ' 20.
                                                .Limit = 20
                                            End With

                                            AutoFillList.Add(var.PositionOfField, AutoFillInfo)
                                        End If
                                    End If

                            End Select
                        End With

                        ' Filling of the drop down lists for the other fields

                        If var.ListBox = 1 And var.ListBoxData <> "" Then
                            ' ListBox 1 takes its entries from ListBoxData separated by "|".
                            ' Numeric lists are converted to the global number format before units
                            ' are adapted. The blank entry is inserted at the front and the list
                            ' is not sorted, so "a|b" gives "", "a", "b" in the given order.
                            Dim listContent As List(Of String) = var.ListBoxData.Split("|"c).ToList
                            If var.FieldFormat = Ixdaza.CommonApi.FieldFormat.Numeric Then
                                QDAPI.clGlobalization.FormatNumbersFromListToGlobal(listContent)
                            End If
                            QDAPI.Common.AdaptListWithUnits(listContent)
                            If Not listContent.Contains("") Then
                                listContent.Insert(0, "")
                            End If
                            ValidationList.Add(var.PositionOfField, listContent)
                        End If

                        Dim lstBoxKinds As List(Of String) = Nothing
                        ' ListBox 2, 3 and 4 or 5 choose all kinds, kind-and-name or name-and-kind
                        ' respectively; other values leave lstBoxKinds as Nothing, and no list is
                        ' added.
                        Select Case var.ListBox
                            Case 2
                                lstBoxKinds = Estimate.GetListBoxKinds(var.ColumnId, QDAPI.Estimate.EKinds.All)

                            Case 3
                                lstBoxKinds = Estimate.GetListBoxKinds(var.ColumnId, QDAPI.Estimate.EKinds.KindAndName)

                            Case 4, 5
                                lstBoxKinds = Estimate.GetListBoxKinds(var.ColumnId, QDAPI.Estimate.EKinds.NameAndKind)

                        End Select
                        If lstBoxKinds IsNot Nothing Then
                            If Not lstBoxKinds.Contains("") Then
                                lstBoxKinds.Add("")
                            End If
                            lstBoxKinds.Sort()   ' for debug reasons
                            ValidationList.Add(var.PositionOfField, lstBoxKinds)
                            StructuredList.Add(var.PositionOfField, GetStructuredListInfo(var.ColumnId))
                        End If
                    End With
                Next
            End If
            ' System columns, between FirstSysCol and FirstVirtualCol exclusive, get only their
            ' ColumnId written in row 1 and no formatting.
            If var.SystemPositionOfField > FirstSysCol And var.SystemPositionOfField < FirstVirtualCol Then
                Call Cells.SetText(row2, var.SystemPositionOfField, var.ColumnId)
                If var.SystemPositionOfField < col Then
                    col = var.SystemPositionOfField
                End If
                If var.SystemPositionOfField > sysInserted Then
                    sysInserted = var.SystemPositionOfField
                End If
            End If
        Next

        'Fill the winterface.variables from estimate.GlobalVariables
        If GlobalVarsUsedInConditionalFormatting <> "" Then
            ' The match is a case-insensitive substring test on the whole formula text, so a
            ' variable named "A" matches any formula text that contains the letter A.
            For Each var As String In Estimate.GetGlobalVariables(-1).Keys
                If GlobalVarsUsedInConditionalFormatting.ToUpper.Contains(var.ToUpper) Then
                    ' Each matching variable first gets a workbook name whose formula is "=N/A()";
                    ' FillWorkBookWithGlobalVariables is then called with the workbook.
                    wbView.ActiveWorkbook.Names.Add(var, "=N/A()")
                End If
            Next
            Call Estimate.FillWorkBookWithGlobalVariables(wbView.ActiveWorkbook)
        End If
        ' ValidationList is converted into validation-list info objects, while StructuredList and
        ' AutoFillList are assigned as they are.
        wbView.ValidationList = MelneRia.MyWorkbookView.ConvertToValidationListInfos(ValidationList)
        wbView.StructuredList = StructuredList
        wbView.AutoFillList = AutoFillList

        'fill and format the minutes' headers

        Dim previousParent As String = "#Dummy#"
        ' Collapse groups are formed in the key order of VarInfoOnPosition. A group opens at a
        ' visible column that has bit 1 set and a parent different from the previous visible
        ' column's parent. It closes when a later column's parent differs from the group's parent.
        For Each position As Integer In VarInfoOnPosition.Keys
            ' columns after the last system column do not exist in Minutes
            If position <= FirstSysCol Then
                lastPosition = position
                Dim varInfo As MelneRia.VarInfo = VarInfoOnPosition(position)
                ' Only entries with a Position of zero or less are grouped; the others are skipped
                ' entirely.
                If varInfo.Position <= 0 Then
                    Dim var As QDAPI.ColumnDefiner = VarColsMinutes(varInfo.ColumnID)
                    ' The open group ends just before this column, so LastCol is this column's
                    ' PositionOfField - 1. If no column in the group had bit 2 set, the first
                    ' column becomes the only visible one.
                    If firstCol <> -1 AndAlso var.ParentNameL <> parentName Then
                        Dim ccic As New MelneRia.WbkViewUtility.CollapsedColInfo
                        ccic.FirstCol = firstCol
                        ccic.LastCol = var.PositionOfField - 1
                        If lstVisibleCols.Count > 0 Then
                            ccic.VisibleCols = lstVisibleCols
                        Else
                            ccic.VisibleCols = New List(Of Integer)
                            ccic.VisibleCols.Add(firstCol)
                        End If
                        CollapsedCols.Add(ccic)
                        firstCol = -1
                        lstVisibleCols = New List(Of Integer)
                    End If
                    ' A collapsed planner is its own group covering all its positions, with only
                    ' its first position visible, and it resets any open group.
                    If var.FromWhichTable = QDAPI.FromWhichTableEnum.SetOfPlanner AndAlso (var.Collapsed And 1) = 1 Then
                        Dim ccic As New MelneRia.WbkViewUtility.CollapsedColInfo
                        ccic.FirstCol = var.PositionOfField
                        ccic.LastCol = var.PositionOfField + var.NrOfPositions - 1
                        ccic.VisibleCols = New List(Of Integer)
                        ccic.VisibleCols.Add(var.PositionOfField)
                        CollapsedCols.Add(ccic)
                        firstCol = -1
                        lstVisibleCols = New List(Of Integer)
                    Else
                        If (var.Collapsed And 1) = 1 AndAlso Not wsheet.Cells(0, position).EntireColumn.Hidden Then
                            If previousParent <> var.ParentNameL Then
                                If firstCol = -1 Then
                                    firstCol = var.PositionOfField
                                    lstVisibleCols = New List(Of Integer)
                                    parentName = var.ParentNameL
                                End If
                            Else
                                ' A visible column with bit 1 set under the same parent as the
                                ' previous visible column loses its whole Collapsed value, and the
                                ' change is saved to the estimate. For columns A, B and C all
                                ' under "Costs", A opens the group while B and C are reset.
                                ' Because that also clears bit 2, B and C are not added to the
                                ' visible list below.
                                var.Collapsed = 0
                                Call Estimate.SetColumnDefinition(QDAPI.Estimate.View.Minutes, var, False, True, "", True)
                                VarColsMinutes(var.ColumnId) = var
                            End If
                        End If
                        ' Bit 2 marks a visible column that stays shown when its group is
                        ' collapsed.
                        If (var.Collapsed And 2) = 2 AndAlso Not wsheet.Cells(0, position).EntireColumn.Hidden Then
                            lstVisibleCols.Add(position)
                        End If
                    End If
                    ' previousParent only follows visible columns, so hidden columns do not break
                    ' a run of same-parent columns.
                    If Not wsheet.Cells(0, position).EntireColumn.Hidden Then
                        previousParent = var.ParentNameL
                    End If
                End If
            End If
        Next
        ' A group still open after the loop is closed at lastPosition, the last position seen that
        ' is no greater than FirstSysCol.
        If firstCol <> -1 Then
            Dim ccic As New MelneRia.WbkViewUtility.CollapsedColInfo
            ccic.FirstCol = firstCol
            ccic.LastCol = lastPosition
            If lstVisibleCols.Count > 0 Then
                ccic.VisibleCols = lstVisibleCols
            Else
                ccic.VisibleCols = New List(Of Integer)
                ccic.VisibleCols.Add(firstCol)
            End If
            CollapsedCols.Add(ccic)
        End If
        ' Merging runs after all header text and CollapsedCols are ready; row 0 is merged from
        ' column 1 to Maxcol, with the planner sub-columns passed separately.
        MelneRia.WbkViewUtility.MergeHeaderFields(wbView, wsheet, row1, 1, Maxcol, CollapsedCols, lstSelectionCols, Not ForAllVersions)
        MelneRia.WbkViewUtility.AdaptMinutesHeader(wsheet, row1, row2, Maxcol)
        MelneRia.WbkViewUtility.AdaptSelectionColumn(wsheet, 0, 0, True)

        '-------------------------------------------------

        wsheet.Cells(0, 0).EntireColumn.Hidden = False
        ' Column 0 takes the fill colour of its first cell across the whole column, then gets its
        ' own width, centring and no inner horizontal lines, and its contents are cleared.
        wsheet.Cells(0, 0).EntireColumn.Interior.Color = wsheet.Cells(0, 0).Interior.Color

        wsheet.Cells(0, 0).EntireColumn.Cells.Borders(SpreadsheetGear.BordersIndex.InsideHorizontal).LineStyle = SpreadsheetGear.LineStyle.None
        wsheet.Cells(0, 0).EntireColumn.Cells.Borders(SpreadsheetGear.BordersIndex.InsideHorizontal).Color = SpreadsheetGear.Colors.Black

        wsheet.Cells(0, 0).EntireColumn.ColumnWidth = 4
        wsheet.Cells(0, 0).EntireColumn.HorizontalAlignment = SpreadsheetGear.HAlign.Center
        wsheet.Cells(0, 0).EntireColumn.VerticalAlignment = SpreadsheetGear.VAlign.Center
        wsheet.Cells(0, 0).EntireColumn.ClearContents()

        ' Panes are re-split only when the split differs from MinutesSplitColumns. The selection
        ' is captured before the change and assigned back after it.
        If wsheet.WindowInfo.SplitColumns <> MinutesSplitColumns Then
            Dim selectioRange = wbView.RangeSelection
            wsheet.WindowInfo.SplitColumns = MinutesSplitColumns
            wsheet.WindowInfo.SplitRows = 2
            wsheet.WindowInfo.FreezePanes = True
            wbView.RangeSelection = selectioRange
        End If

        ' SplitColumns - 1 is the last frozen column, so with 3 split columns the dash-dot right
        ' edge goes on column 2, marking the frozen boundary.
        wsheet.Cells(0, wsheet.WindowInfo.SplitColumns - 1).EntireColumn.Borders(SpreadsheetGear.BordersIndex.EdgeRight).Color = SpreadsheetGear.Colors.Black
        wsheet.Cells(0, wsheet.WindowInfo.SplitColumns - 1).EntireColumn.Borders(SpreadsheetGear.BordersIndex.EdgeRight).LineStyle = SpreadsheetGear.LineStyle.SlantDashDot

        ' Conditional formats are removed from header rows 0 and 1 across columns 1 to Maxcol, so
        ' only the data rows keep them.
        Call wsheet.Cells(row1, 1, row2, Maxcol).FormatConditions.Delete()

    End Sub

End Class
End Namespace
