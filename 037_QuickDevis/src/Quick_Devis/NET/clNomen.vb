' Builds and maintains a spreadsheet grid view of estimate lines, together with the SQL pieces
' used to fill it. The column definitions in VarColsNomen, plus the side lists of overview,
' group-by, summed, technical and calculation columns, decide which fields each query selects and
' how rows are aggregated. A bottom overview workbook gets named formulas: FillOverviewWithNames
' creates every VALUE_, LABEL_ and PARENT_ name once, and FillOverview later rewrites only the
' VALUE_ names from the selected row, so it must run after them. Gridline, hat and freeze-pane
' changes are stored on the form and in the estimate, then go through RepaintView, which reopens
' the view now or flags it for later.
Imports MelneRia
Imports Microsoft.Office.Interop
Imports QDAPI
Imports SpreadsheetGear
Imports System.Windows
Imports SpreadsheetGear.Drawing
Imports SpreadsheetGear.Windows.Forms
Imports SpreadsheetGear.Windows
Imports SpreadsheetGear.Advanced.Cells
Imports LorsaTro_Curve
Imports Ixdaza.Gantt.KsDateTime
Imports Ixdaza.Gantt
Imports Ixdaza.CommonApi

Namespace Quick_Devis.NET
Partial Public Class clNomen
    Implements IEditColumns

    ''' <summary>
    ''' Estimate that supplies settings, overhead workbooks, forced fields and persisted view
    ''' options for every method here.
    ''' </summary>
    Dim estimate As QDAPI.Estimate
    Dim wsheet As IWorksheet
    Dim Cells As IValues
    ''' <summary>
    ''' Workbook view of the main grid. Its RangeSelection and ActiveCell drive overview refresh,
    ''' scrolling and freeze-pane placement.
    ''' </summary>
    Dim wbView As MyWorkbookView
    ''' <summary>
    ''' Column definitions keyed by column id. Every lookup here indexes it with a ColumnId taken
    ''' from the side lists.
    ''' </summary>
    Public VarColsNomen As Dictionary(Of String, ColumnDefiner)
    Dim ReferenceColumnID As String 'Job-index for Quantity, MaterialType for Main materials
    Friend ActualTaskIndex As String
    ''' <summary>
    ''' Last selectable data row. Scroll never moves the selection below it.
    ''' </summary>
    Dim LastRow As Integer
    Dim wbViewBottom As MelneRia.MyWorkbookView
    ''' <summary>
    ''' Column ids used for grouping. FieldNeededInView and GetRelevantCols use it only as a
    ''' membership set.
    ''' </summary>
    Dim GroupByList As Dictionary(Of String, Integer)
    ''' <summary>
    ''' Column ids whose numeric or currency values are summed or suffixed with a format placeholder
    ''' in the select list.
    ''' </summary>
    Dim SumList As Dictionary(Of String, String)
    ''' <summary>
    ''' Maps field id to its zero-based worksheet column in the main grid. A negative position makes
    ''' FillOverview skip the field.
    ''' </summary>
    Dim OverviewList As Dictionary(Of String, Integer)
    Dim TechnicalList As Dictionary(Of String, Integer)
    ''' <summary>
    ''' Calculation columns checked only when expanding rows, while NeededForCalculAll is checked
    ''' when deciding whether a field is needed at all.
    ''' </summary>
    Dim NeededForCalcul As Dictionary(Of String, Integer)
    Dim NeededForCalculAll As Dictionary(Of String, Integer)
    Dim Formulas As Dictionary(Of String, String)

    ''' <summary>
    ''' Creates the named formulas of the bottom overview workbook. VALUE_ names start empty, while
    ''' LABEL_ and PARENT_ names hold string-literal formulas. A label such as 10" pipe becomes
    ''' ="10"" pipe", because quotes inside a formula string are doubled. It must run before
    ''' FillOverview, which assigns RefersTo on the VALUE_ names it creates.
    ''' </summary>
    Friend Sub FillOverviewWithNames()
        Dim SourceNames As INames = wbViewBottom.ActiveWorkbook.Names
        wbViewBottom.ActiveWorksheet.Unprotect("")
        Dim WbSource = estimate.GetOverheadWorkbook()
        For Each ColDef In VarColsNomen.Values
            ' Columns with TreeStructure 2 get no names at all, not even the unit or parent names
            ' below.
            If ColDef.TreeStructure <> 2 Then
                ' Only columns allowed in the bottom pane, placed on screen and not coming from
                ' reinvestments get a VALUE_ and LABEL_ pair. FillOverview expects these names to
                ' exist.
                If ColDef.AllowedInBottom = 1 And ColDef.PositionOfField > 0 And ColDef.FromWhichTable <> FromWhichTableEnum.Reinvestments Then
                    SourceNames.Add("VALUE_" & ColDef.ColumnId, "")
                    SourceNames.Add("LABEL_" & ColDef.ColumnId, "=" & Chr(34) & ColDef.ShownFieldNameL("").Replace(Chr(34), Chr(34) & Chr(34)) & Chr(34))
                    ' A per-column parent name is made only when the column belongs to no set of
                    ' fields. Set members get their parent name keyed by the set instead, in the
                    ' branches below.
                    If ColDef.SetOfFields = "" AndAlso ColDef.ParentNameL("") <> "" Then
                        SourceNames.Add("PARENT_" & ColDef.ColumnId, "=" & Chr(34) & ColDef.ParentNameL("").Replace(Chr(34), Chr(34) & Chr(34)) & Chr(34))
                    End If
                End If
                ' Unit
                If ColDef.FromWhichTable = FromWhichTableEnum.WorkForce And ColDef.HardColumnName = "MaterialKindID" Then
                    ' Workforce MaterialKindID columns name their parent after SetOfFields, not
                    ' ColumnId.
                    If ColDef.ParentNameL("") <> "" Then
                        SourceNames.Add("PARENT_" & ColDef.SetOfFields, "=" & Chr(34) & ColDef.ParentNameL("").Replace(Chr(34), Chr(34) & Chr(34)) & Chr(34))
                    End If

                ElseIf (ColDef.FromWhichTable = FromWhichTableEnum.TimeFrame And ColDef.HardColumnName = "TimeKindID") OrElse (ColDef.FromWhichTable = FromWhichTableEnum.Planner And ColDef.HardColumnName = "PlannerKindID") Then
                    'LT9205 added Planner for reinvestments
                    If ColDef.ParentNameL("") <> "" Then
                        ' Time-frame and planner kind columns also get a parent name keyed by
                        ' SetOfFields, then a unit label looked up in the overhead workbook.
                        SourceNames.Add("PARENT_" & ColDef.SetOfFields, "=" & Chr(34) & ColDef.ParentNameL("").Replace(Chr(34), Chr(34) & Chr(34)) & Chr(34))
                    End If
                    ' Searches the overhead sheets for the one whose IV4 marker equals this
                    ' column's SetOfFields. Template sheets and sheets with other IV2 kinds are
                    ' ignored.
                    For Each OvhSheet As IWorksheet In WbSource.Worksheets
                        ' LT9208 - Timeframe kan ook voorkomen in bouwdelen
                        If OvhSheet.Cells("IV3").Text <> "TEMPLATE" AndAlso (OvhSheet.Cells("IV2").Text = "WORKFORCE" OrElse OvhSheet.Cells("IV2").Text = "TIMEFRAMEW") Then
                            Dim TimeKindID As String = OvhSheet.Cells("IV4").Text
                            If TimeKindID = ColDef.SetOfFields Then
                                ' The unit text sits in I3 on WORKFORCE sheets and in H3 on
                                ' TIMEFRAMEW sheets, and is quote-escaped like the other labels.
                                If OvhSheet.Cells("IV2").Text = "WORKFORCE" Then
                                    SourceNames.Add("LABEL_" & TimeKindID & "_UnitOfTheList", "=" & Chr(34) & OvhSheet.Cells("I3").Text.Replace(Chr(34), Chr(34) & Chr(34)) & Chr(34))
                                Else
                                    SourceNames.Add("LABEL_" & TimeKindID & "_UnitOfTheList", "=" & Chr(34) & OvhSheet.Cells("H3").Text.Replace(Chr(34), Chr(34) & Chr(34)) & Chr(34))
                                End If
                                ' Only the first matching sheet supplies the unit label.
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
        Next
        ' Added once after the loop, so the currency label exists even when no column qualifies.
        SourceNames.Add("LABEL_CurrencyOfEstimate", "=" & Chr(34) & estimate.GetDefaultCurrency() & Chr(34))
        ' Global variables go into the same bottom workbook after the names, so both are in place
        ' before any overview refresh.
        estimate.FillWorkBookWithGlobalVariables(wbViewBottom.ActiveWorkbook)
    End Sub
    ''' <summary>
    ''' Rewrites each VALUE_ name from the cells of the currently selected grid row. It runs only
    ''' when the overview setting is on, and relies on FillOverviewWithNames having created the
    ''' names.
    ''' </summary>
    Friend Sub FillOverview()
        Dim SourceNames As INames = wbViewBottom.ActiveWorkbook.Names
        Try
            Dim actrow As Integer = wbView.RangeSelection.Row
            ' Rows above 2 are not data rows, so nothing is refreshed while the selection is
            ' there.
            If estimate.MyAPI.MainSettings.OverviewInMinutes And actrow >= 2 Then
                For Each fieldID In OverviewList.Keys
                    Dim pos As Integer = OverviewList.Item(fieldID)
                    ' Fields with a negative position, or no longer defined, keep their previous
                    ' value.
                    If pos >= 0 AndAlso VarColsNomen.ContainsKey(fieldID) Then
                        If VarColsNomen(fieldID).IsVisibleRelatedToProgress(True) Then
                            If wsheet.Cells(actrow, pos).ValueType = SpreadsheetGear.ValueType.Number Then
                                ' Numbers become a numeric formula rather than text, so 12 becomes
                                ' =12 and spreadsheet formulas can calculate with it.
                                Dim val As Double = CDbl(wsheet.Cells(actrow, pos).Value)
                                Dim Strval = val.ToString                 'Bugfixing 3.6.1 Zonder vertaling, dit is voor de naam
                                SourceNames.Item("VALUE_" & fieldID).RefersTo = "=" & Strval
                            Else
                                Dim sValue = wsheet.Cells(actrow, pos).Text
                                ' Text is cut to 250 characters before quotes are doubled, so the
                                ' stored literal can still grow past that length when it contains
                                ' quotes.
                                If sValue.Length > 250 Then sValue = sValue.Substring(0, 250)
                                sValue = sValue.Replace(Chr(34), Chr(34) & Chr(34)) 'LT2113 to be sure
                                SourceNames.Item("VALUE_" & fieldID).RefersTo = "=" & Chr(34) & sValue & Chr(34)
                            End If
                        Else
                            ' Fields hidden in the current progress context are blanked to an
                            ' empty string instead of keeping stale values.
                            SourceNames.Item("VALUE_" & fieldID).RefersTo = "=" & Chr(34) & Chr(34)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' Any failure while reading cells or setting names is handed to MyError, and the
            ' method returns normally.
            MyError(ex, True)
        End Try
    End Sub
    Friend Sub ScrollPositionChanged()
    End Sub
    ''' <summary>
    ''' Scrolls pane 3 of the grid window so that the given row is its first visible row.
    ''' </summary>
    Friend Sub ScrollPos(row As Integer)
        Try
            wsheet.WindowInfo.Panes(3).ScrollRow = row
        Catch ex As Exception : MyError(ex, True) : End Try
    End Sub
    ''' <summary>
    ''' Moves the active cell up or down by Positions rows, clamped to rows 2 to LastRow. For
    ''' example, with active row 10 and LastRow 12, Positions 5 selects row 12, and Positions -20
    ''' selects row 2. The column stays the same.
    ''' </summary>
    Friend Sub Scroll(Positions As Integer)
        ' The sheet is unprotected before the selection changes, and the Finally block protects it
        ' again even when moving fails.
        frmEstimate.UnprotectBOQ()
        Try
            Dim currentPosistion As IRange = wbView.RangeSelection
            Dim OneCell As IRange
            If Positions > 0 Then
                If wbView.ActiveCell().Row + Positions <= LastRow Then
                    OneCell = wsheet.Cells(wbView.ActiveCell().Row + Positions, wbView.ActiveCell().Column)
                Else
                    OneCell = wsheet.Cells(LastRow, wbView.ActiveCell().Column)
                End If
            Else
                'Scroll is niet in positieve richting(omhoog)
                'In dit geval behoeven we niet na te kijken of de rij wel kan worden geselecteerd, want de workerslijnen kunnen nooit boven rij 2 uitkomen.
                If wbView.ActiveCell().Row + Positions >= 2 Then
                    OneCell = wsheet.Cells(wbView.ActiveCell().Row + Positions, wbView.ActiveCell().Column)
                Else
                    OneCell = wsheet.Cells(2, wbView.ActiveCell().Column)
                End If
            End If

            ' A single-cell selection replaces any range, then the vertical scroll position is
            ' adapted to it.
            wsheet.WindowInfo.SetSelection(OneCell, OneCell, 0)

            AdaptVerticalScrollPos()
        Catch ex As Exception
            MyError(ex, True)
        Finally
            frmEstimate.ProtectBOQ()
        End Try
    End Sub
    ''' <summary>
    ''' Stores the gridline flag for the active view type on the form and in the estimate.
    ''' CInt(True) is -1 in VB, so a shown state is persisted as -1 and a hidden one as 0. The
    ''' repaint neither reinitialises columns nor invalidates data.
    ''' </summary>
    Friend Sub ShowGridlines(show As Boolean)
        If State = ClassState.Normal Then
            Select Case ViewType
                Case QDAPI.Estimate.ViewType.Nomenclatures
                    frmEstimate.NomenclaturesGridlines = show
                    estimate.SetInformation("NomenclaturesGridlines", CInt(show), "", True, True)
                Case QDAPI.Estimate.ViewType.Gantt
                    frmEstimate.GanttGridlines = show
                    estimate.SetInformation("GanttGridlines", CInt(show), "", True, True)
                Case QDAPI.Estimate.ViewType.WBSMinutes
                    frmEstimate.WBSMinutesGridlines = show
                    estimate.SetInformation("WBSMinutesGridlines", CInt(show), "", True, True)
            End Select
            RepaintView(False, False)   'is niet aangetast
        End If
    End Sub
    ''' <summary>
    ''' The hat flag changes which rows are produced, so this repaint invalidates the data, unlike
    ''' ShowGridlines.
    ''' </summary>
    Friend Sub HatInNomenclatures(IncludeHat As Boolean)
        If State = ClassState.Normal Then
            frmEstimate.NomenclaturesIncludeHat = IncludeHat
            estimate.SetInformation("NomenclaturesIncludeHat", CInt(IncludeHat), "", True, True)
            RepaintView(False, True)   'deze wel
        End If
    End Sub
    ''' <summary>
    ''' Chooses the freeze-pane settings of the active view. Form properties passed ByRef are copied
    ''' back by VB after the call, so the toggling in FreezePanes1 updates the form.
    ''' </summary>
    Friend Sub FreezePanes()
        Select Case ViewType
            Case QDAPI.Estimate.ViewType.Nomenclatures
                FreezePanes1(frmEstimate.NomenclaturesFreezePanes, frmEstimate.NomenclaturesSplitColumns, "NomenclaturesFreezePanes", "NomenclaturesSplitColumns")
            Case QDAPI.Estimate.ViewType.Gantt
                FreezePanes1(frmEstimate.GanttFreezePanes, frmEstimate.GanttSplitColumns, "GanttFreezePanes", "GanttSplitColumns")
            Case QDAPI.Estimate.ViewType.WBSMinutes
                FreezePanes1(frmEstimate.WBSMinutesFreezePanes, frmEstimate.WBSMinutesSplitColumns, "WBSMinutesFreezePanes", "WBSMinutesSplitColumns")
        End Select
    End Sub


    ''' <summary>
    ''' Toggles frozen columns. When panes are not frozen and the selection is beyond column 0, the
    ''' split goes at the selected column. For example, selecting column 4 keeps columns 0 to 3
    ''' fixed. Otherwise the split returns to column 1. Both states are persisted, split rows stay
    ''' at 2, and FreezePanes stays on, so column 0 is always fixed.
    ''' </summary>
    Friend Sub FreezePanes1(ByRef NomenclaturesFreezePanes As Boolean, ByRef NomenclaturesSplitColumns As Integer, ViewFreezePanes As String, ViewSplitColumns As String)
        If State = ClassState.Normal Then
            ' The selection is saved first and restored after the pane change.
            Dim selprev As IRange = wbView.RangeSelection
            Dim FirstVisibleCellColumn As Integer = wsheet.WindowInfo.SplitColumns
            If Not NomenclaturesFreezePanes And wbView.RangeSelection.Column > 0 Then
                NomenclaturesFreezePanes = True
                NomenclaturesSplitColumns = wbView.RangeSelection.Column
                estimate.SetInformation(ViewFreezePanes, CInt(NomenclaturesFreezePanes), "", True, True)
                estimate.SetInformation(ViewSplitColumns, NomenclaturesSplitColumns, "", True, True)  'LT 56
                wsheet.WindowInfo.SplitColumns = wbView.RangeSelection.Column
                wsheet.WindowInfo.SplitRows = 2  ' Just to be sure
            Else
                NomenclaturesFreezePanes = False
                NomenclaturesSplitColumns = 1
                estimate.SetInformation(ViewFreezePanes, CInt(NomenclaturesFreezePanes), "", True, True)
                estimate.SetInformation(ViewSplitColumns, NomenclaturesSplitColumns, "", True, True) 'LT 56
                wsheet.WindowInfo.SplitColumns = 1
                wsheet.WindowInfo.SplitRows = 2  ' Just to be sure
            End If
            wsheet.WindowInfo.FreezePanes = True
            wbView.RangeSelection = selprev 'Workaround voor bug zie regel hierboven
            ' After unfreezing, the scrollable pane returns to column 1 and the horizontal scroll
            ' position is adapted to it.
            If Not NomenclaturesFreezePanes Then
                wsheet.WindowInfo.Panes(3).ScrollColumn = 1
                AdaptHorizontalScrollPos()
            End If
        End If
        ' Repaints with column reinitialisation even when the state is not Normal and nothing was
        ' toggled.
        RepaintView(True, False)
    End Sub
    ''' <summary>
    ''' Ends with panes frozen at the selected column. If the current view is already frozen, the
    ''' first FreezePanes call unfreezes and the second refreezes at the current selection.
    ''' Otherwise one call freezes. With the selection in column 0, both calls leave panes unfrozen.
    ''' Each call repaints.
    ''' </summary>
    Friend Sub FreezeLeftColumns()
        If (ViewType = QDAPI.Estimate.ViewType.Gantt And frmEstimate.GanttFreezePanes) Or (ViewType = QDAPI.Estimate.ViewType.WBSMinutes And frmEstimate.WBSMinutesFreezePanes) Or (ViewType = QDAPI.Estimate.ViewType.Nomenclatures And frmEstimate.NomenclaturesFreezePanes) Then
            FreezePanes()
        End If
        FreezePanes()
    End Sub


    ''' <summary>
    ''' The flags are only raised here, never cleared, so requests made while postponed add up until
    ''' the view is reopened. While formula calculations are paused and postponing is allowed, it
    ''' only marks NeedsRefresh and updates the ribbon. Otherwise it reopens the view for
    ''' ActualTaskIndex.
    ''' </summary>
    Friend Sub RepaintView(ReInitCols As Boolean, InvalidateData As Boolean, Optional AllowPostpone As Boolean = True)
        If ReInitCols Then ReinitFlag = True
        If InvalidateData Then Invalidated = True
        If AllowPostpone AndAlso estimate.CalculationFlags.GetFlag(clCalculationFlags.FL.Pause_Formula_Calculations) Then
            NeedsRefresh = True
            AdaptRibbon()
        Else
            Openview(ActualTaskIndex, True)
        End If
    End Sub

    ''' <summary>
    ''' Decides whether a column must be part of the query. The reinvestment test comes first and
    ''' overrides every other reason. Being placed on screen, appearing in any side list, or serving
    ''' as the group, sort or reference column each make it needed. The addtype argument does not
    ''' affect the answer.
    ''' </summary>
    Private Function FieldNeededInView(addtype As AddType, coldef As QDAPI.ColumnDefiner) As Boolean
        If coldef.FromWhichTable = QDAPI.FromWhichTableEnum.Reinvestments Then Return False ' Reinvesting is not shown in MainView, only in Reinvestments-tab 
        If coldef.PositionOfField > 0 Then Return True
        If GroupByList.ContainsKey(coldef.ColumnId) Then Return True
        If OverviewList.ContainsKey(coldef.ColumnId) Then Return True
        If NeededForCalculAll.ContainsKey(coldef.ColumnId) Then Return True
        If TechnicalList.ContainsKey(coldef.ColumnId) Then Return True
        If frmEstimate.NomenclaturesGroupBy = coldef.ColumnId Then Return True
        If frmEstimate.NomenclaturesSortBy = coldef.ColumnId Then Return True
        If ReferenceColumnID = coldef.ColumnId Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Builds the comma-separated SQL select list for one kind of refresh and resets ColList
    ''' (ByRef) to the field ids it covers. Summed columns carry {0}, or {1} for QuantityInOptions,
    ''' as format placeholders left for the caller. For example, TotalCost in a summing mode yields
    ''' sum(m.TotalCost{0}) as TotalCost. Trailing technical columns are always appended.
    ''' </summary>
    Private Function GetRelevantCols(addtype As AddType, ByRef ColList As Dictionary(Of String, Integer)) As String

        Dim Select_MainMat_List_1 As String = ""
        ColList = New Dictionary(Of String, Integer)
        Dim ParentList As New List(Of String)

        For Each ColDef As ColumnDefiner In VarColsNomen.Values
            'RH7945: as colwidth can be made >0 to show value, we cannot rely completely on PositionOfField>0
            If FieldNeededInView(addtype, ColDef) Then
                If Not ColList.ContainsKey(ColDef.ColumnId) Then ColList.Add(ColDef.ColumnId, 0)
                ' A column may require another forced field. That field is selected too, and
                ' remembered in ParentList so Expand still includes it when it has no screen
                ' position.
                Dim TakeForcedField As String = estimate.GetTakeForcedField(ColDef)
                If TakeForcedField <> "" AndAlso Not ColList.ContainsKey(TakeForcedField) Then
                    ColList.Add(TakeForcedField, 0)
                    ParentList.Add(TakeForcedField)
                End If
            End If
        Next

        ' ColList now also holds the forced fields, and each one is looked up in VarColsNomen
        ' below.
        For Each FieldID As String In ColList.Keys
            Dim coldef As ColumnDefiner = VarColsNomen(FieldID)
            Select Case addtype
                Case AddType.Normal, AddType.RefreshGroupRow
                    If Select_MainMat_List_1.Length > 0 Then Select_MainMat_List_1 &= ","

                    ' Only numeric or currency columns listed in SumList are summed. Other columns
                    ' fall to the group, constant or equal-or-null rules below.
                    If (coldef.FieldFormat = Ixdaza.CommonApi.FieldFormat.ffFieldTypeCurrency Or coldef.FieldFormat = Ixdaza.CommonApi.FieldFormat.ffFieldTypeNumber) AndAlso SumList.ContainsKey(coldef.ColumnId) Then
                        ' In the first-columns modes each line is its own row, so the raw value is
                        ' taken. In other modes the value is aggregated with sum().
                        Select Case NomenclaturesMode
                            Case QDAPI.Estimate.NomenModeIds.IdsDetailNotActiveFirstCols, QDAPI.Estimate.NomenModeIds.IdsDetailActiveFirstCols
                                If FieldID = "QuantityInOptions" Then       'ALT
                                    Select_MainMat_List_1 &= "m.Quantity{1} as " & coldef.ColumnId 'For GroupBy

                                Else
                                    Select_MainMat_List_1 &= "m." & coldef.ColumnId & "{0} as " & coldef.ColumnId 'For GroupBy
                                End If
                            Case Else
                                If FieldID = "QuantityInOptions" Then       'ALT
                                    Select_MainMat_List_1 &= "sum(m.Quantity{1}) as " & coldef.ColumnId 'For GroupBy
                                Else
                                    Select_MainMat_List_1 &= "sum(m." & coldef.ColumnId & "{0}) as " & coldef.ColumnId 'For GroupBy
                                End If
                        End Select

                    Else

                        ' Group-by columns are taken as-is in a normal load. When one group row is
                        ' refreshed, a column keeps its value only if all rows in the group share
                        ' it, otherwise it becomes null.
                        If GroupByList.ContainsKey(coldef.ColumnId) Then
                            If addtype = AddType.RefreshGroupRow Then
                                Select Case coldef.ColumnId
                                    ' These four text columns are compared through Upper, so
                                    ' values differing only in case still count as equal.
                                    Case "Manufacturer", "Family", "Supplier", "UserDefinedField"
                                        Select_MainMat_List_1 &= (String.Format("case when min(Upper(m.{0})) = max(Upper(m.{0})) then m.{0} else null end as {0}", coldef.ColumnId))
                                    Case Else
                                        Select_MainMat_List_1 &= (String.Format("case when min(m.{0}) = max(m.{0}) then m.{0} else null end as {0}", coldef.ColumnIDWithBrackets))
                                End Select
                            Else
                                Select_MainMat_List_1 &= (String.Format("m.{0} as {0}", coldef.ColumnId))
                            End If
                        Else
                            ' For columns that are neither summed nor grouped, the mode decides:
                            ' the variable-columns modes select typed constants, the first-columns
                            ' modes select raw values, and the summed-variable modes aggregate.
                            Select Case NomenclaturesMode
                                Case QDAPI.Estimate.NomenModeIds.IdsDetailNotActiveVarCols, QDAPI.Estimate.NomenModeIds.IdsDetailActiveVarCols
                                    Select Case coldef.FieldFormat
                                        Case FieldFormat.ffFieldTypeNumber, FieldFormat.ffFieldTypeCurrency
                                            Select_MainMat_List_1 &= (String.Format("0 as {0}", coldef.ColumnId))
                                        Case FieldFormat.ffFieldTypeDate 'LT4923 lege datum
                                            ' Date columns get this fixed value in place of a real
                                            ' date, where numbers get 0 and text gets an empty
                                            ' string.
                                            Select_MainMat_List_1 &= (String.Format("2415020.5 as {0}", coldef.ColumnId))
                                        Case Else
                                            Select_MainMat_List_1 &= (String.Format("'' as {0}", coldef.ColumnIDWithBrackets))
                                    End Select
                                Case QDAPI.Estimate.NomenModeIds.IdsDetailNotActiveFirstCols, QDAPI.Estimate.NomenModeIds.IdsDetailActiveFirstCols
                                    If coldef.ColumnId = "QuantityInMinutes" Then '20231015 : lines have to be checked and grouped also in that case. This value cannot be used on lines having different quantities
                                        Select_MainMat_List_1 &= "m.Quantity as " & coldef.ColumnId
                                    Else
                                        Select_MainMat_List_1 &= "m." & coldef.ColumnIDWithBrackets & " as " & coldef.ColumnIDWithBrackets
                                    End If
                                Case QDAPI.Estimate.NomenModeIds.IdsDetailNotActiveSumVarCols, QDAPI.Estimate.NomenModeIds.IdsDetailActiveSumVarCols
                                    ' In the summed-variable modes LineNumber is raw, AlterDate
                                    ' takes the latest value, and QuantityInMinutes is read from
                                    ' Quantity only when all rows agree.
                                    If coldef.ColumnId = "LineNumber" Then
                                        Select_MainMat_List_1 &= "m." & coldef.ColumnId & " as " & coldef.ColumnId
                                    ElseIf coldef.ColumnId = "AlterDate" Then
                                        Select_MainMat_List_1 &= (String.Format("max(m.{0}) as {0}", coldef.ColumnId))  'OK
                                    ElseIf coldef.ColumnId = "QuantityInMinutes" Then ' Combi-items only
                                        Select_MainMat_List_1 &= (String.Format("case when min(m.{0}) = max(m.{0}) then m.{0} else null end as {1}", "Quantity", "QuantityInMinutes"))
                                    Else
                                        Select_MainMat_List_1 &= (String.Format("case when min(m.{0}) = max(m.{0}) then m.{0} else null end as {0}", coldef.ColumnIDWithBrackets))
                                    End If
                            End Select
                        End If
                    End If


                ' A single-row refresh reads one line, so no column is aggregated.
                ' QuantityInMinutes is read from Quantity.
                Case AddType.RefreshSingleRow

                    If Select_MainMat_List_1.Length > 0 Then Select_MainMat_List_1 &= ","
                    If (coldef.FieldFormat = Ixdaza.CommonApi.FieldFormat.ffFieldTypeCurrency Or coldef.FieldFormat = Ixdaza.CommonApi.FieldFormat.ffFieldTypeNumber) AndAlso SumList.ContainsKey(coldef.ColumnId) Then
                        If FieldID = "QuantityInOptions" Then       'ALT
                            Select_MainMat_List_1 &= "m.Quantity{1} as " & coldef.ColumnId 'For GroupBy
                        Else
                            Select_MainMat_List_1 &= "m." & coldef.ColumnId & "{0} as " & coldef.ColumnId 'For GroupBy
                        End If
                    Else
                        If coldef.ColumnId = "QuantityInMinutes" Then
                            Select_MainMat_List_1 &= "m.Quantity as QuantityInMinutes"
                        Else
                            Select_MainMat_List_1 &= "m." & coldef.ColumnIDWithBrackets & " as " & coldef.ColumnIDWithBrackets
                        End If
                    End If

                ' Expand selects only placed, forced-parent, overview, calculation and LineColor
                ' columns. The separating comma is added only when a column is actually included.
                ' ColumnId is checked for Nothing before the dictionary lookups, because
                ' ContainsKey rejects a null key.
                Case AddType.Expand

                    If coldef.PositionOfField > 0 OrElse ParentList.Contains(coldef.ColumnId) OrElse (coldef.ColumnId IsNot Nothing AndAlso (OverviewList.ContainsKey(coldef.ColumnId) Or NeededForCalcul.ContainsKey(coldef.ColumnId) Or coldef.ColumnId = "LineColor")) Then
                        If Select_MainMat_List_1.Length > 0 Then Select_MainMat_List_1 &= ","
                        If (coldef.FieldFormat = Ixdaza.CommonApi.FieldFormat.ffFieldTypeCurrency Or coldef.FieldFormat = Ixdaza.CommonApi.FieldFormat.ffFieldTypeNumber) AndAlso SumList.ContainsKey(coldef.ColumnId) Then
                            If FieldID = "QuantityInOptions" Then       'ALT
                                Select_MainMat_List_1 &= "(m.Quantity{1}) as " & coldef.ColumnId 'For GroupBy
                            Else
                                Select_MainMat_List_1 &= "(m." & coldef.ColumnId & "{0}) as " & coldef.ColumnId 'For GroupBy
                            End If
                        Else
                            If coldef.ColumnId = "QuantityInMinutes" Then
                                Select_MainMat_List_1 &= "m.Quantity as QuantityInMinutes"
                            Else
                                Select_MainMat_List_1 &= "m." & coldef.ColumnIDWithBrackets & " as " & coldef.ColumnIDWithBrackets
                            End If
                        End If
                    End If

                ' Formula refresh selects every needed column unaggregated, with the same
                ' placeholders for summed columns.
                Case AddType.Formulas 'LT9186
                    If Select_MainMat_List_1.Length > 0 Then Select_MainMat_List_1 &= ","
                    If (coldef.FieldFormat = Ixdaza.CommonApi.FieldFormat.ffFieldTypeCurrency Or coldef.FieldFormat = Ixdaza.CommonApi.FieldFormat.ffFieldTypeNumber) AndAlso SumList.ContainsKey(coldef.ColumnId) Then
                        If FieldID = "QuantityInOptions" Then       'ALT
                            Select_MainMat_List_1 &= "(m.Quantity{1}) as " & coldef.ColumnId 'For GroupBy
                        Else
                            Select_MainMat_List_1 &= "(m." & coldef.ColumnId & "{0}) as " & coldef.ColumnId 'For GroupBy
                        End If
                    Else
                        If coldef.ColumnId = "QuantityInMinutes" Then
                            Select_MainMat_List_1 &= "m.Quantity as QuantityInMinutes"
                        Else
                            Select_MainMat_List_1 &= "m." & coldef.ColumnIDWithBrackets & " as " & coldef.ColumnIDWithBrackets
                        End If
                    End If
            End Select

        Next        'fieldID



        ' The technical columns close the list. In aggregating modes NumOfRows is Count(*), and
        ' each error flag collapses to its shared value, or to 1 when rows differ. For example,
        ' flags 0 and 1 in one group give 1.
        Select Case addtype
            Case AddType.Normal, AddType.RefreshGroupRow
                If Select_MainMat_List_1.Length > 0 Then Select_MainMat_List_1 &= ","
                Select Case NomenclaturesMode
                    Case QDAPI.Estimate.NomenModeIds.IdsDetailNotActiveFirstCols, QDAPI.Estimate.NomenModeIds.IdsDetailActiveFirstCols
                        Select_MainMat_List_1 &= " 1 as NumOfRows, m.TaskIndex as TaskIndex, m.LineNumber as Linenr, PosOnScreen, m.BoQHexIndex as BoQHexIndex, IDInMinutes"
                        Select_MainMat_List_1 &= ", m.DataIsWrong as DataIsWrong"                    'LT5507
                        Select_MainMat_List_1 &= ", m.SellingDataIsWrong as SellingDataIsWrong"
                    Case Else
                        Select_MainMat_List_1 &= " Count(*) as NumOfRows, m.TaskIndex as TaskIndex, m.LineNumber as Linenr, PosOnScreen, m.BoQHexIndex as BoQHexIndex, IDInMinutes"
                        Select_MainMat_List_1 &= ", case when min(m.DataIsWrong) = max(m.DataIsWrong) then m.DataIsWrong else 1 end as DataIsWrong"
                        Select_MainMat_List_1 &= ", case when min(m.SellingDataIsWrong) = max(m.SellingDataIsWrong) then m.SellingDataIsWrong else 1 end as SellingDataIsWrong"
                End Select

            Case AddType.Expand, AddType.RefreshSingleRow, AddType.Formulas
                If Select_MainMat_List_1.Length > 0 Then Select_MainMat_List_1 &= ","
                Select_MainMat_List_1 &= " 1 as NumOfRows, m.TaskIndex as TaskIndex, m.LineNumber as Linenr, PosOnScreen, m.BoQHexIndex as BoQHexIndex, IDInMinutes"
                Select_MainMat_List_1 &= ", m.DataIsWrong as DataIsWrong"
                Select_MainMat_List_1 &= ", m.SellingDataIsWrong as SellingDataIsWrong"     'LT7429
        End Select
        ' Only Normal and Formulas read the real overhead position. The other types select 0 under
        ' the same alias, so every result still has the column.
        If UseOverheadOrder Then

            Select Case addtype
                Case AddType.Normal, AddType.Formulas 'LT9186
                    Select_MainMat_List_1 &= ", Ovh_Position"
                Case Else
                    Select_MainMat_List_1 &= ", 0 as Ovh_Position"
            End Select

        End If

        'Zorgen dat alle cruciale kolommen in collectie voorkomen
        If Not ColList.ContainsKey("TaskIndex") Then ColList.Add("TaskIndex", 0)
        ' Makes sure the identifying and error-flag fields are always listed in ColList, even when
        ' no column definition asked for them.
        If Not ColList.ContainsKey("LineNumber") Then ColList.Add("LineNumber", 0)
        If Not ColList.ContainsKey("DataIsWrong") Then ColList.Add("DataIsWrong", 0)
        If Not ColList.ContainsKey("SellingDataIsWrong") Then ColList.Add("SellingDataIsWrong", 0)
        Return Select_MainMat_List_1
    End Function


    ''' <summary>
    ''' Returns a WHERE fragment for the Nomenclatures view only, either empty or starting with AND,
    ''' that uses the mn and bq aliases of the calling query. For example, not-zero-in-use with
    ''' value parts and BoQQuantity gives the value-field clause, then AND mn.Quantity &lt;&gt; 0,
    ''' then AND bq.BOQInternalQuantity &lt;&gt; 0. With WithValueparts false, the in-use filter
    ''' adds nothing.
    ''' </summary>
    Private Function GetFilters(WithValueparts As Boolean) As String
        Dim strFilters, WhereClauseOnValueFields As String

        WhereClauseOnValueFields = ""
        If ViewType = QDAPI.Estimate.ViewType.Nomenclatures Then
            Select Case frmEstimate.NomenclaturesFilter1
                Case QDAPI.Estimate.NomenFilterIDs.IdsFilterAllVertical
                    WhereClauseOnValueFields = ""
                Case QDAPI.Estimate.NomenFilterIDs.IdsFilterNotZeroNotActive
                    WhereClauseOnValueFields = " AND mn.Quantity <> 0"
                    ' When BoQQuantity is set, each not-zero filter also requires a non-zero BoQ
                    ' internal quantity.
                    If BoQQuantity Then
                        WhereClauseOnValueFields &= " AND bq.BOQInternalQuantity <> 0"
                    End If
                Case QDAPI.Estimate.NomenFilterIDs.IdsFilterInUse
                    If WithValueparts Then WhereClauseOnValueFields = " AND " & GetWhereClauseForValueFields()
                Case QDAPI.Estimate.NomenFilterIDs.IdsFilterNotZeroInUse
                    WhereClauseOnValueFields = If(WithValueparts, " AND " & GetWhereClauseForValueFields(), "") & " AND mn.Quantity <> 0"
                    If BoQQuantity Then
                        WhereClauseOnValueFields &= " AND bq.BOQInternalQuantity <> 0"
                    End If
                Case QDAPI.Estimate.NomenFilterIDs.IdsFilterInDatabase
                    WhereClauseOnValueFields = " AND mn.DatabaseSource <> ''"
                Case QDAPI.Estimate.NomenFilterIDs.IdsFilterInDatabaseNotZero
                    WhereClauseOnValueFields = " AND mn.DatabaseSource <> '' AND mn.Quantity <> 0"
                    If BoQQuantity Then
                        WhereClauseOnValueFields &= " AND bq.BOQInternalQuantity <> 0"
                    End If
                Case QDAPI.Estimate.NomenFilterIDs.IdsFilterTotalCostLargerZero
                    WhereClauseOnValueFields = " AND mn.TotalCost > 0"
                Case QDAPI.Estimate.NomenFilterIDs.IdsFilterTotalCostLargerZeroAndNotZero
                    WhereClauseOnValueFields = " AND mn.TotalCost > 0 AND mn.Quantity <> 0"
                    If BoQQuantity Then
                        WhereClauseOnValueFields &= " AND bq.BOQInternalQuantity <> 0"
                    End If
                Case Else
                    WhereClauseOnValueFields = ""
            End Select
            strFilters = WhereClauseOnValueFields
        Else
            strFilters = ""
        End If
        Return strFilters
    End Function

    ''' <summary>
    ''' ORs a "column &lt;&gt; 0" test over the per-unit value columns and the plain BoQ value
    ''' columns, inside one pair of parentheses. For example, columns A and B give (A &lt;&gt; 0 OR
    ''' B &lt;&gt; 0). Columns with a progress field are left out.
    ''' </summary>
    Private Function GetWhereClauseForValueFields() As String
        Dim WhereClauseOnValueFields As String = ""
        For Each coldef In VarColsNomen.Values
            If coldef.ProgressField = "" Then
                Dim AdditionalWhere = ""
                If coldef.HardColumnName = "CostPerUnitMT" Then 'ALT: Alternative technologies do not have a BoQLine, so no EffectiveQuantity
                    'RH1387 prevent that empty lines are left for alternative tech.
                    AdditionalWhere = coldef.ColumnId & " <> 0 "
                ElseIf coldef.HardColumnName = "TimePerUnit" Then   'ALT
                    AdditionalWhere = coldef.ColumnId & " <> 0 "
                ElseIf coldef.HardColumnName = "TotalCostPerUnit" Then   'ALT
                    AdditionalWhere = coldef.ColumnId & " <> 0 "
                ElseIf coldef.HardColumnName = "TotalTimePerUnit" Then   'ALT
                    AdditionalWhere = coldef.ColumnId & " <> 0 "
                ElseIf coldef.FromWhichTable = FromWhichTableEnum.BoQ And coldef.UseWhat = UseWhatEnum.UseValue And coldef.Formula = "" Then  'RH4993 not OK for overview: TotalCost and TotalTime
                    AdditionalWhere = coldef.ColumnId & " <> 0 "
                End If
                If AdditionalWhere <> "" Then
                    If WhereClauseOnValueFields = "" Then
                        WhereClauseOnValueFields = " (" & AdditionalWhere
                    Else
                        WhereClauseOnValueFields &= " OR " & AdditionalWhere
                    End If
                End If
            End If
        Next
        If WhereClauseOnValueFields <> "" Then
            WhereClauseOnValueFields &= ")"
        Else
            ' Without a column to test, a bare AND would leave the clause invalid, so a condition
            ' that matches no line is returned instead.
            WhereClauseOnValueFields = " LineNumber = -1"   'RH5061 so nothing is shown
        End If
        Return WhereClauseOnValueFields
    End Function


End Class
End Namespace
