' Adapts the estimate form's ribbon and context menus to the current selection in a
' nomenclature-style sheet view, and handles arrow-key navigation and drag-and-drop checks for
' that sheet. AdaptRibbon resets frmEstimate.CurrentSettings from the settings of the active view
' type and classifies the selection with RangeType. It then collects ribbon items to hide and
' profile restriction keys (through AdaptWithProfileInfo), passes them to frmEstimate.AdaptRibbon,
' and finally calls AdaptContextMenus, which copies ApplicationCommands states into menu items.
' Each navigation function returns True when it has handled the key, even when it declines to
' move, and False when Alt or Control is held. The vertical moves wrap their work in UnprotectBOQ
' and a ProtectBOQ in Finally.
Imports MelneRia
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.Windows.Forms
Imports SyveVik
Imports LorsaTro.Common
Imports Elegant.Ui

Namespace Quick_Devis.NET
    Partial Public Class clNomen
        Implements IEditColumns

#Region "Variables"

#End Region

#Region "Ribbon (implementation of IEditColumns)"

        ''' <summary>
        ''' Returns early when there is no workbook view. Outside server usage it also returns early
        ''' unless this estimate form is the active MDI child, so the ribbon is only adapted for the
        ''' estimate window in front.
        ''' </summary>
        Friend Sub AdaptRibbon()
            If wbView Is Nothing Then Return
            If QDAPI.Common.UsageOfAPI <> QDAPI.Common.Usage.ServerForQDServices AndAlso (frmEstimate.MdiParent Is Nothing OrElse frmEstimate.MdiParent.ActiveMdiChild IsNot frmEstimate) Then Exit Sub

            Dim Location As String = frmEstimate.WhereAmI(True, False)
            ' Only the locations "N", "P2" and "C2" reported by WhereAmI go on; every other
            ' location leaves the ribbon and menus as they are.
            If Location <> "N" AndAlso Location <> "P2" AndAlso Location <> "C2" Then Exit Sub

            'Initialisation du ruban et des MenuContextuels
            frmEstimate.CurrentSettings.EditMode = frmEstimate.EditEnabled 'Reset to edit mode
            ' The edit mode and color-mark flags are reset on every call, before the view-specific
            ' values are applied, so state from a previous selection does not carry over.
            frmEstimate.CurrentSettings.ShowColorMarks = frmEstimate.ShowColorMarks 'Reset colors

            ' Each view type copies its own gridlines, freeze-panes and bottom-view settings. Only
            ' Nomenclatures also sets IncludeHat and ShowDescription, so in Planner and WBS
            ' minutes those keep whatever CurrentSettings already held. Any other ViewType changes
            ' none of these.
            Select Case ViewType
                Case QDAPI.Estimate.ViewType.Nomenclatures
                    frmEstimate.CurrentSettings.Gridlines = frmEstimate.NomenclaturesGridlines
                    frmEstimate.CurrentSettings.FreezePanes = frmEstimate.NomenclaturesFreezePanes
                    frmEstimate.CurrentSettings.IncludeHat = frmEstimate.NomenclaturesIncludeHat
                    frmEstimate.CurrentSettings.ShowBottomView = estimate.MyAPI.MainSettings.OverviewInNomen
                    frmEstimate.CurrentSettings.ShowDescription = frmEstimate.ShowDescriptionTree
                Case QDAPI.Estimate.ViewType.Planner
                    frmEstimate.CurrentSettings.Gridlines = frmEstimate.GanttGridlines
                    frmEstimate.CurrentSettings.FreezePanes = frmEstimate.GanttFreezePanes
                    frmEstimate.CurrentSettings.ShowBottomView = estimate.MyAPI.MainSettings.OverviewInGantt
                Case QDAPI.Estimate.ViewType.WBSMinutesTab
                    frmEstimate.CurrentSettings.Gridlines = frmEstimate.WBSMinutesGridlines
                    frmEstimate.CurrentSettings.FreezePanes = frmEstimate.WBSMinutesFreezePanes
                    frmEstimate.CurrentSettings.ShowBottomView = estimate.MyAPI.MainSettings.OverviewInWBSMinutes
            End Select

            ' r starts as the selection. For a column selection it is replaced by the row-2 cell
            ' of that column, or by Nothing if the column lookup fails. It is passed to
            ' frmEstimate.AdaptRibbon as the second range.
            Dim r As SpreadsheetGear.IRange = wbView.RangeSelection
            ' The same classification decides both the settings applied here and the ribbon
            ' context chosen further down.
            Dim SelectionType As TypeOfRange = RangeType(Nothing)
            Select Case SelectionType
                Case TypeOfRange.CellInHeader, TypeOfRange.RowsInHeader
                    Select Case ViewType
                        Case QDAPI.Estimate.ViewType.Nomenclatures
                            frmEstimate.CurrentSettings.BackColor = Color.FromArgb(frmEstimate.NomenclaturesTaskColor)
                        Case QDAPI.Estimate.ViewType.Planner
                            frmEstimate.CurrentSettings.BackColor = Color.FromArgb(frmEstimate.GanttTaskColor)
                        Case QDAPI.Estimate.ViewType.WBSMinutesTab
                            frmEstimate.CurrentSettings.BackColor = Color.FromArgb(frmEstimate.WBSMinutesTaskColor)
                    End Select
                Case TypeOfRange.Columns
                    ' For a column selection the reference cell is in row 2 of the first selected
                    ' column. The back color comes from the column definer found through the
                    ' ColumnID stored for that position.
                    r = wsheet.Cells(2, wbView.RangeSelection.Column)
                    Try
                        Dim col As QDAPI.ColumnDefiner = VarColsNomen(VarInfoOnPosition(wbView.RangeSelection.Column).ColumnID)
                        frmEstimate.CurrentSettings.BackColor = col.BackColor
                    Catch ex As Exception
                        r = Nothing
                    End Try
                Case TypeOfRange.CellInNomenclatures
                    'Do nothing
                Case TypeOfRange.Sheet
                    ' Font name and size are only refreshed when the whole sheet is selected; the
                    ' other selection types leave them unchanged.
                    Select Case ViewType
                        Case QDAPI.Estimate.ViewType.Nomenclatures
                            frmEstimate.CurrentSettings.FontName = frmEstimate.NomenclaturesFontName
                            frmEstimate.CurrentSettings.FontSize = frmEstimate.NomenclaturesFontSize
                        Case QDAPI.Estimate.ViewType.Planner
                            frmEstimate.CurrentSettings.FontName = frmEstimate.GanttFontName
                            frmEstimate.CurrentSettings.FontSize = frmEstimate.GanttFontSize
                        Case QDAPI.Estimate.ViewType.WBSMinutesTab
                            frmEstimate.CurrentSettings.FontName = frmEstimate.WBSMinutesFontName
                            frmEstimate.CurrentSettings.FontSize = frmEstimate.WBSMinutesFontSize
                    End Select
            End Select

            ' AdaptWithProfileInfo appends restriction keys to this list before it is handed to
            ' frmEstimate.AdaptRibbon.
            Dim ProfileInfo As List(Of String) = frmEstimate.clUserProfile.ProfileInfo
            Dim RemoveFromRibbon As New List(Of String)
            ' The refresh items are hidden unless costs must be recalculated or NeedsRefresh is
            ' set; either flag alone keeps them visible.
            If Not (estimate.GetMustRecalcCosts() Or NeedsRefresh) Then
                RemoveFromRibbon.Add("PanelRefreshButton") 'Not necessary to display refresh button if databases were just refreshed in openEstimate
                RemoveFromRibbon.Add("ButtonRefreshData")
            End If
            If Not frmEstimate.ShowColorMarks Then RemoveFromRibbon.Add("DropDownMarkers")
            ' Each selection type maps to its own ribbon context. Header, row, sheet and
            ' unrecognised selections check permissions against the tab profile (Globally = True).
            ' Single cells, copy-down ranges and column selections check them against the column
            ' profile.
            Select Case SelectionType
                Case TypeOfRange.CellInHeader, TypeOfRange.RowsInHeader
                    AdaptWithProfileInfo(ProfileInfo, True)
                    frmEstimate.AdaptRibbon(wbView.RangeSelection, r, QDAPI.Common.Context.NomenForRows, RemoveFromRibbon, QDAPI.Common.Context.Nomenclatures, ProfileInfo, "")
                Case TypeOfRange.CellInNomenclatures
                    AdaptWithProfileInfo(ProfileInfo, False)
                    frmEstimate.AdaptRibbon(wbView.RangeSelection, r, QDAPI.Common.Context.NomenCell, RemoveFromRibbon, QDAPI.Common.Context.Nomenclatures, ProfileInfo, "")
                Case TypeOfRange.CellsForCopyDown
                    AdaptWithProfileInfo(ProfileInfo, False)
                    frmEstimate.AdaptRibbon(wbView.RangeSelection, r, QDAPI.Common.Context.NomenCopyDown, RemoveFromRibbon, QDAPI.Common.Context.Nomenclatures, ProfileInfo, "")
                Case TypeOfRange.Columns
                    AdaptWithProfileInfo(ProfileInfo, False)
                    frmEstimate.AdaptRibbon(wbView.RangeSelection, r, QDAPI.Common.Context.NomenForColumn, RemoveFromRibbon, QDAPI.Common.Context.Nomenclatures, ProfileInfo, "")
                Case TypeOfRange.RowsInNomenclatures
                    AdaptWithProfileInfo(ProfileInfo, True)
                    frmEstimate.AdaptRibbon(wbView.RangeSelection, r, QDAPI.Common.Context.RowHandling, RemoveFromRibbon, QDAPI.Common.Context.Nomenclatures, ProfileInfo, "")
                Case TypeOfRange.Sheet
                    AdaptWithProfileInfo(ProfileInfo, True)
                    frmEstimate.AdaptRibbon(wbView.RangeSelection, r, QDAPI.Common.Context.Sheet, RemoveFromRibbon, QDAPI.Common.Context.Nomenclatures, ProfileInfo, "")
                Case Else
                    AdaptWithProfileInfo(ProfileInfo, True)
                    frmEstimate.AdaptRibbon(wbView.RangeSelection, r, QDAPI.Common.Context.Other, RemoveFromRibbon, QDAPI.Common.Context.Nomenclatures, ProfileInfo, "")
            End Select

            ' Reads ColorMarker's Enabled state after frmEstimate.AdaptRibbon has run. F8 is
            ' allowed only when that command is enabled and exactly one row is selected.
            clArticleManagement.AllowF8 = (wbView.RangeSelection.RowCount = 1) AndAlso (ApplicationCommands.ColorMarker.Enabled)

            ' Called last because the context menu items copy their Enabled flags from the
            ' ApplicationCommands states set by the ribbon update.
            AdaptContextMenus()
        End Sub

        ''' <summary>
        ''' Turns profile permissions into restriction keys in ProfileInfo. "Edit", "Formatting" and
        ''' "EditAndFormatting" come from the chosen profile: the tab profile when Globally,
        ''' otherwise the column profile. "RowHandling", "EditGlobal" and "FormattingGlobal" always
        ''' come from the tab profile. Example: with Globally False and a column that is editable
        ''' but not formattable, "Formatting" and "EditAndFormatting" are added. Keys are appended
        ''' without checking whether they are already present.
        ''' </summary>
        Private Sub AdaptWithProfileInfo(ProfileInfo As List(Of String), Globally As Boolean)
            Dim profile, TabProfile As QDAPI.UserProfile.Profile
            TabProfile = frmEstimate.clUserProfile.GetTabProfile(TabID, False)
            If Globally Then
                profile = TabProfile
            Else
                profile = GetColumnProfile()
            End If

            If Not profile.Editable Then ProfileInfo.Add("Edit")
            If Not profile.Formatting Then ProfileInfo.Add("Formatting")
            If Not profile.Editable OrElse Not profile.Formatting Then ProfileInfo.Add("EditAndFormatting")
            If Not TabProfile.RowsAllowed Then ProfileInfo.Add("RowHandling")
            If Not TabProfile.Editable Then ProfileInfo.Add("EditGlobal")
            If Not TabProfile.Formatting Then ProfileInfo.Add("FormattingGlobal")
            ' AndAlso binds tighter than OrElse, so this reads (A and B both forbid rows) or M
            ' forbids rows. Example: A allows rows, B forbids them and M allows them, so nothing
            ' is added; if M forbids rows, "TaskHandling" is added whatever A and B say.
            If Not frmEstimate.clUserProfile.GetTabProfile("A", False).RowsAllowed AndAlso Not frmEstimate.clUserProfile.GetTabProfile("B", False).RowsAllowed OrElse Not frmEstimate.clUserProfile.GetTabProfile("M", False).RowsAllowed Then
                ProfileInfo.Add("TaskHandling")
            End If
        End Sub

        ''' <summary>
        ''' Sets the visibility, captions and Enabled flags of the tab-switching and context menu
        ''' items, then attaches the header or cell context menu to the workbook view according to
        ''' the selection type.
        ''' </summary>
        Private Sub AdaptContextMenus()
            Dim selectionType As TypeOfRange = RangeType(Nothing)
            ' In location "C1" the WBS, Gantt and Condensed items are hidden. Elsewhere WBS
            ' follows WBSFeature, Gantt is shown unless GanttFeature is None, and Condensed is
            ' always shown.
            Select Case frmEstimate.WhereAmI(True, False)
                Case "C1"
                    frmEstimate.WBSToolStripMenuItem5.Visible = False
                    frmEstimate.GanttToolStripMenuItem5.Visible = False
                    frmEstimate.CondensedToolStripMenuItem5.Visible = False
                Case Else
                    frmEstimate.WBSToolStripMenuItem5.Visible = estimate.WBSFeature
                    frmEstimate.GanttToolStripMenuItem5.Visible = Not estimate.GanttFeature = QDAPI.Common.DisplayMode.None
                    frmEstimate.CondensedToolStripMenuItem5.Visible = True
            End Select

            ' The " (F4)" suffix goes on different items in each view: in Nomenclatures on the
            ' expanded, condensed and BOQ items; in Planner only on the planner item; in WBS
            ' minutes only on the BOQ item.
            Select Case ViewType
                Case QDAPI.Estimate.ViewType.Nomenclatures
                    frmEstimate.BoQF4ToolStripMenuItem4.Text = If(estimate.WBSFeature, My.Resources.Resources.Estimate_Tab_ExpandedWBS, My.Resources.Resources.Estimate_Tab_ExpandedBoQ) & " (F4)"
                    frmEstimate.CondensedToolStripMenuItem5.Text = If(estimate.WBSFeature, My.Resources.Resources.Estimate_Tab_CondensedWBS, My.Resources.Resources.Estimate_Tab_CondensedBoQ) & " (F4)"

                    frmEstimate.NomenclaturesToolStripMenuItem4.Enabled = False 'Current tab
                    frmEstimate.WBSToolStripMenuItem5.Text = My.Resources.Resources.Estimate_Tab_BOQ & " (F4)"
                    frmEstimate.GanttToolStripMenuItem5.Text = My.Resources.Resources.Estimate_Tab_Planner
                Case QDAPI.Estimate.ViewType.Planner
                    frmEstimate.BoQF4ToolStripMenuItem4.Text = If(estimate.WBSFeature, My.Resources.Resources.Estimate_Tab_ExpandedWBS, My.Resources.Resources.Estimate_Tab_ExpandedBoQ)
                    frmEstimate.CondensedToolStripMenuItem5.Text = If(estimate.WBSFeature, My.Resources.Resources.Estimate_Tab_CondensedWBS, My.Resources.Resources.Estimate_Tab_CondensedBoQ)

                    ' The nomenclatures item is only enabled when a tab keyed "N" exists.
                    frmEstimate.NomenclaturesToolStripMenuItem4.Enabled = frmEstimate.Tabs.ContainsKey("N")
                    frmEstimate.WBSToolStripMenuItem5.Text = My.Resources.Resources.Estimate_Tab_BOQ
                    frmEstimate.GanttToolStripMenuItem5.Text = My.Resources.Resources.Estimate_Tab_Planner & " (F4)"
                Case QDAPI.Estimate.ViewType.WBSMinutesTab
                    frmEstimate.BoQF4ToolStripMenuItem4.Text = If(estimate.WBSFeature, My.Resources.Resources.Estimate_Tab_ExpandedWBS, My.Resources.Resources.Estimate_Tab_ExpandedBoQ)
                    frmEstimate.CondensedToolStripMenuItem5.Text = If(estimate.WBSFeature, My.Resources.Resources.Estimate_Tab_CondensedWBS, My.Resources.Resources.Estimate_Tab_CondensedBoQ)

                    frmEstimate.NomenclaturesToolStripMenuItem4.Enabled = frmEstimate.Tabs.ContainsKey("N")
                    frmEstimate.WBSToolStripMenuItem5.Text = My.Resources.Resources.Estimate_Tab_BOQ & " (F4)"
                    frmEstimate.GanttToolStripMenuItem5.Text = My.Resources.Resources.Estimate_Tab_Planner
            End Select

            ' Column and header-cell selections get the header menu, whose items mirror the
            ' matching ApplicationCommands. Width, cell formatting and properties additionally
            ' need a real column selection, not just a header cell.
            If selectionType = TypeOfRange.Columns OrElse selectionType = TypeOfRange.CellInHeader Then
                wbView.ContextMenuStrip = frmEstimate.ContextMenuMinuteHeaders

                frmEstimate.InsertColumnToolStripMenuItem.Enabled = ApplicationCommands.AddColumns.Enabled
                frmEstimate.InsertSetOfFieldsToolStripMenuItem.Enabled = ApplicationCommands.AddSetOfFields.Enabled
                frmEstimate.RemoveColumnToolStripMenuItem.Enabled = ApplicationCommands.DeleteSelectedColumns.Enabled
                frmEstimate.CutColumnToolStripMenuItem.Enabled = ApplicationCommands.CutSelectedColumns.Enabled

                frmEstimate.PasteColumnsToolStripMenuItem.Enabled = ApplicationCommands.PasteColumn.Enabled
                frmEstimate.MoveColumnLeftToolStripMenuItem.Enabled = ApplicationCommands.MoveSelectedColumnLeft.Enabled
                frmEstimate.MoveColumnRightToolStripMenuItem.Enabled = ApplicationCommands.MoveSelectedColumnRight.Enabled
                frmEstimate.FieldManagerToolStripMenuItem.Enabled = ApplicationCommands.FieldsManager.Enabled
                frmEstimate.DefaultColumnsToolStripMenuItem.Enabled = ApplicationCommands.DefaultLayout.Enabled
                frmEstimate.DefaultColumnTitlesToolStripMenuItem.Enabled = ApplicationCommands.DefaultColumnTitles.Enabled
                frmEstimate.SaveColumnLayoutToolStripMenuItem.Enabled = ApplicationCommands.SaveColumnLayout.Enabled
                frmEstimate.LoadColumnLayoutToolStripMenuItem.Enabled = ApplicationCommands.LoadColumnLayout.Enabled
                frmEstimate.ResetColumnLayoutForUsersToolStripMenuItem.Enabled = ApplicationCommands.ResetColumnLayout.Enabled
                frmEstimate.ColumnWidthToolStripMenuItem.Enabled = ApplicationCommands.ColumnWidth.Enabled AndAlso selectionType = TypeOfRange.Columns
                frmEstimate.FormatCellsToolStripMenuItem1.Enabled = ApplicationCommands.FormatCells.Enabled AndAlso selectionType = TypeOfRange.Columns
                frmEstimate.PropertiesToolStripMenuItem2.Enabled = selectionType = TypeOfRange.Columns

                ' This item is enabled unconditionally for header selections.
                frmEstimate.ShowColumnWhenColumnsAreCollapsedToolStripMenuItem.Enabled = True
            Else
                ' All other selections get the nomenclature cell menu. Copy-down is always
                ' disabled here, and go-to-column only works when exactly one row is selected.
                wbView.ContextMenuStrip = frmEstimate.ContextMenuNomen

                frmEstimate.CopyToolStripMenuItem1.Enabled = ApplicationCommands.CopyCells.Enabled
                frmEstimate.PasteToolStripMenuItem1.Enabled = ApplicationCommands.PasteCells.Enabled
                frmEstimate.CopyDownToolStripMenuItem.Enabled = False
                frmEstimate.GoToColumnToolStripMenuItem1.Enabled = wbView.RangeSelection.RowCount = 1
            End If
            ' The tree context menu is updated whichever menu was attached.
            frmEstimate.EnableContextMenuOfTree()
        End Sub
#End Region

#Region "Navigation"
        ''' <summary>
        ''' Moves the active cell one row up, or with Shift grows or shrinks the selection. Returns
        ''' True when the key was handled, including a refused move at the top, and False when Alt
        ''' or Control is held so other handling can run.
        ''' </summary>
        Friend Function ArrowUp(e As KeyEventArgs) As Boolean
            Dim sel As IRange = wbView.RangeSelection
            Try
                frmEstimate.UnprotectBOQ()
                If Not e.Alt And Not e.Control Then
                    If Not e.Shift Then
                        If wsheet.WindowInfo.ActiveCell.Row = 2 Then Return True
                    ElseIf GetLineNr(wbView.ActiveCell.Row) = 1 Then
                        Return True
                    End If

                    Dim AdaptedSelection As IRange = Nothing
                    Dim AdaptedCell As IRange = wsheet.Cells(wbView.ActiveCell.Row - 1, wbView.ActiveCell.Column)
                    ' If one row is selected, or the active cell is at the top of the selection,
                    ' the selection grows one row upward; otherwise it shrinks from the bottom.
                    ' Example: rows 5–8 with the active cell on 5 become 4–8; with the active cell
                    ' on 8 they become 5–7.
                    If (sel.RowCount = 1) Or (sel.Row = wbView.ActiveCell.Row) Then
                        AdaptedSelection = wsheet.Cells(sel.Row - 1, sel.Column, sel.Row + sel.RowCount - 1, sel.Column)
                    Else
                        AdaptedSelection = wsheet.Cells(sel.Row, sel.Column, sel.Row + sel.RowCount - 2, sel.Column)
                    End If
                    ' A selection spanning several columns is widened to every column from 0 to
                    ' MaxCol, keeping the adapted rows.
                    If wbView.RangeSelection.ColumnCount > 1 Then AdaptedSelection = wsheet.Cells(AdaptedSelection.Row, 0, AdaptedSelection.Row + AdaptedSelection.RowCount - 1, MaxCol)
                    ' Without Shift only the new cell is selected; with Shift the adapted range is
                    ' selected and the new cell becomes active.
                    If Not e.Shift Then
                        wsheet.WindowInfo.SetSelection(AdaptedCell, AdaptedCell, 0)
                    Else
                        wsheet.WindowInfo.SetSelection(AdaptedSelection, AdaptedCell, 0)
                    End If
                    ' Scrolls so the new position is visible, then repaints before reporting the
                    ' key as handled.
                    AdaptVerticalScrollPos()
                    wbView.Refresh()
                    Return True
                End If
                Return False
            Finally
                frmEstimate.ProtectBOQ()
            End Try
        End Function
        ''' <summary>
        ''' Mirror of ArrowUp downward. Without Shift it stops at LastRow; with Shift it stops when
        ''' GetLineNr returns -1 for the row below the active cell.
        ''' </summary>
        Friend Function ArrowDown(e As KeyEventArgs) As Boolean
            Dim sel As IRange = wbView.RangeSelection
            Try
                frmEstimate.UnprotectBOQ()
                If Not e.Alt And Not e.Control Then
                    If Not e.Shift Then
                        If wsheet.WindowInfo.ActiveCell.Row = LastRow Then Return True
                    ElseIf GetLineNr(wbView.ActiveCell.Row + 1) = -1 Then
                        Return True
                    End If

                    Dim AdaptedSelection As IRange = Nothing
                    ' Math.Max keeps the target row at 2 or below it, never above.
                    Dim AdaptedCell As IRange = wsheet.Cells(Math.Max(wbView.ActiveCell.Row + 1, 2), wbView.ActiveCell.Column) '2 first visible line
                    ' If one row is selected, or the active cell is at the bottom of the
                    ' selection, the selection grows one row downward; otherwise it shrinks from
                    ' the top. Example: rows 5–8 with the active cell on 8 become 5–9; with the
                    ' active cell on 5 they become 6–8.
                    If (sel.RowCount = 1) Or (sel.Row + sel.RowCount - 1 = wbView.ActiveCell.Row) Then
                        AdaptedSelection = wsheet.Cells(Math.Max(sel.Row, 2), sel.Column, sel.Row + sel.RowCount, sel.Column)
                    Else
                        AdaptedSelection = wsheet.Cells(Math.Max(sel.Row + 1, 2), sel.Column, sel.Row + sel.RowCount - 1, sel.Column)
                    End If
                    If wbView.RangeSelection.ColumnCount > 1 Then AdaptedSelection = wsheet.Cells(AdaptedSelection.Row, 0, AdaptedSelection.Row + AdaptedSelection.RowCount - 1, MaxCol)
                    If Not e.Shift Then
                        wsheet.WindowInfo.SetSelection(AdaptedCell, AdaptedCell, 0)
                    Else
                        wsheet.WindowInfo.SetSelection(AdaptedSelection, AdaptedCell, 0)
                    End If
                    AdaptVerticalScrollPos()
                    wbView.Refresh()
                    Return True
                End If
                Return False
            Finally
                frmEstimate.ProtectBOQ()
            End Try
        End Function
        ''' <summary>
        ''' Moves one column right; at MaxCol it returns True without moving. Unlike the vertical
        ''' moves it does not unprotect the sheet. With Shift the selection always covers columns 0
        ''' to MaxCol of the selected rows, so horizontal Shift-moves select whole rows.
        ''' </summary>
        Friend Function ArrowRight(e As KeyEventArgs) As Boolean
            Dim sel As IRange = wbView.RangeSelection
            If Not e.Alt And Not e.Control Then
                If wbView.ActiveCell.Column = MaxCol Then
                    ArrowRight = True
                Else
                    Dim AdaptedSelection As IRange = wsheet.Cells(sel.Row, 0, sel.Row + sel.RowCount - 1, MaxCol)
                    Dim AdaptedCell As IRange = wsheet.Cells(wbView.ActiveCell.Row, wbView.ActiveCell.Column + 1)
                    If Not e.Shift Then
                        wsheet.WindowInfo.SetSelection(AdaptedCell, AdaptedCell, 0)
                    Else
                        wsheet.WindowInfo.SetSelection(AdaptedSelection, AdaptedCell, 0)
                    End If
                    AdaptHorizontalScrollPos()
                    wbView.Refresh()
                    Return True
                End If
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Moves one column left, refusing (but still returning True) at FirstVisibleColumn, so
        ''' columns before it cannot be reached with the arrow keys. Shift selects whole rows, as in
        ''' ArrowRight.
        ''' </summary>
        Friend Function ArrowLeft(e As KeyEventArgs) As Boolean
            Dim sel As IRange = wbView.RangeSelection
            If Not e.Alt And Not e.Control Then
                If wbView.ActiveCell.Column = FirstVisibleColumn Then
                    ArrowLeft = True
                Else
                    Dim AdaptedSelection As IRange = wsheet.Cells(sel.Row, 0, sel.Row + sel.RowCount - 1, MaxCol)
                    Dim AdaptedCell As IRange = wsheet.Cells(wbView.ActiveCell.Row, wbView.ActiveCell.Column - 1)
                    If Not e.Shift Then
                        wsheet.WindowInfo.SetSelection(AdaptedCell, AdaptedCell, 0)
                    Else
                        wsheet.WindowInfo.SetSelection(AdaptedSelection, AdaptedCell, 0)
                    End If
                    AdaptHorizontalScrollPos()
                    wbView.Refresh()
                    Return True
                End If
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Jumps straight to MaxCol in the active row; when already there it returns True without
        ''' moving.
        ''' </summary>
        Friend Function ArrowEnd(e As KeyEventArgs) As Boolean
            Dim sel As IRange = wbView.RangeSelection
            If Not e.Alt And Not e.Control Then
                If wbView.ActiveCell.Column = MaxCol Then
                    ArrowEnd = True
                Else
                    Dim AdaptedSelection As IRange = wsheet.Cells(sel.Row, 0, sel.Row + sel.RowCount - 1, MaxCol)
                    Dim AdaptedCell As IRange = wsheet.Cells(wbView.ActiveCell.Row, MaxCol)
                    If Not e.Shift Then
                        wsheet.WindowInfo.SetSelection(AdaptedCell, AdaptedCell, 0)
                    Else
                        wsheet.WindowInfo.SetSelection(AdaptedSelection, AdaptedCell, 0)
                    End If
                    AdaptHorizontalScrollPos()
                    wbView.Refresh()
                    Return True
                End If
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Jumps straight to FirstVisibleColumn in the active row; when already there it returns
        ''' True without moving.
        ''' </summary>
        Friend Function ArrowHome(e As KeyEventArgs) As Boolean
            Dim sel As IRange = wbView.RangeSelection
            If Not e.Alt And Not e.Control Then
                If wbView.ActiveCell.Column = FirstVisibleColumn Then
                    ArrowHome = True
                Else
                    Dim AdaptedSelection As IRange = wsheet.Cells(sel.Row, 0, sel.Row + sel.RowCount - 1, MaxCol)
                    Dim AdaptedCell As IRange = wsheet.Cells(wbView.ActiveCell.Row, FirstVisibleColumn)
                    If Not e.Shift Then
                        wsheet.WindowInfo.SetSelection(AdaptedCell, AdaptedCell, 0)
                    Else
                        wsheet.WindowInfo.SetSelection(AdaptedSelection, AdaptedCell, 0)
                    End If
                    AdaptHorizontalScrollPos()
                    wbView.Refresh()
                    Return True
                End If
            Else
                Return False
            End If
        End Function


        ''' <summary>
        ''' Repeats ArrowUp for half the visible rows. CInt rounds half to even: 25 rows on screen
        ''' give 12.5, so 12 steps; 27 give 13.5, so 14 steps. Each ArrowUp call protects the sheet
        ''' again in its own Finally. The key's modifiers are passed through, so Shift+PageUp
        ''' extends the selection, and steps past row 2 just return True without moving.
        ''' </summary>
        Friend Function ArrowPageUp(e As KeyEventArgs) As Boolean
            frmEstimate.UnprotectBOQ()
            Try
                Dim NrOfRows As Integer = CInt(RowsOnScreen() / 2)
                If Not e.Alt And Not e.Control Then
                    For i As Integer = 0 To NrOfRows - 1
                        ArrowUp(e)
                    Next
                    Return True
                Else
                    Return False
                End If
            Finally
                frmEstimate.ProtectBOQ()
            End Try
        End Function
        ''' <summary>
        ''' Same as ArrowPageUp but calls ArrowDown; steps beyond LastRow or the last line return
        ''' True without moving.
        ''' </summary>
        Friend Function ArrowPageDown(e As KeyEventArgs) As Boolean
            frmEstimate.UnprotectBOQ()
            Try
                Dim NrOfRows As Integer = CInt(RowsOnScreen() / 2)
                If Not e.Alt And Not e.Control Then
                    For i As Integer = 0 To NrOfRows - 1
                        ArrowDown(e)
                    Next
                    Return True
                Else
                    Return False
                End If
            Finally
                frmEstimate.ProtectBOQ()
            End Try
        End Function

        ''' <summary>
        ''' Accepts a drop only when all of these hold: the data carries DragArticleRefs; the target
        ''' row's column 1003 equals RowType.GroupRow; tab "N" allows rows; the drag holds exactly
        ''' one article; its database name ends in ".qdb" in any letter case; and its Path is
        ''' greater than 0. PositionToDrop is only written when every check passes.
        ''' </summary>
        Friend Function OnDropableDestination(data As IDataObject,
                                  selection As SpreadsheetGear.IRange,
                                  ByRef PositionToDrop As MyWorkbookView.DropPosition) As Boolean

            If Not data.GetDataPresent(MelneRia.DragDrop.DragArticleRefs) OrElse selection Is Nothing OrElse Not (wsheet.Cells(selection.Row, 1003).Value = RowType.GroupRow) Then Return False
            If Not frmEstimate.clUserProfile.GetTabProfile("N", False).RowsAllowed Then Return False 'Do not accept new rows if not allowed
            Dim ArticlesImage As QDAPI.ArticleDatabase.ArticlesImage = CType(data.GetData(MelneRia.DragDrop.DragArticleRefs), QDAPI.ArticleDatabase.ArticlesImage)
            If ArticlesImage.Articles.Count <> 1 Then Return False
            Dim Article As QDAPI.ArticleDatabase.ArticlesImage.ArticlesImg = ArticlesImage.Articles.Item(0)
            If Not Article.DatabaseName.ToLower.EndsWith(".qdb") Then Return False
            If Article.Path <= 0 Then Return False
            PositionToDrop = MyWorkbookView.DropPosition.SelectedCell
            Return True
        End Function
        ''' <summary>
        ''' Returns False whatever range or mouse-button state it is given; neither parameter is
        ''' read.
        ''' </summary>
        Friend Function OnDragableObject(SelectedRange As IRange, MouseDown As Boolean) As Boolean

            Return False
        End Function
        ''' <summary>
        ''' The data object carries the workbook view itself, not cell values, registered under the
        ''' DragNomenclaturesCell format name, so a drop target must read the cells from that view.
        ''' </summary>
        Friend Function GetDragObject() As DataObject
            Dim dtObj As New DataObject
            Dim frmt As System.Windows.Forms.DataFormats.Format = DataFormats.GetFormat(MelneRia.DragDrop.DragNomenclaturesCell)
            dtObj.SetData(frmt.Name, wbView)
            Return dtObj
        End Function
#End Region

    End Class
End Namespace
