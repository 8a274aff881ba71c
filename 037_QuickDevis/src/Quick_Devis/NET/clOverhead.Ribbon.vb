' Refreshes the enabled and visible state of the ribbon commands, main-form buttons and overhead
' context-menu items for the overhead workspace, based on the active worksheet and the current
' selection. The sheet kind is read from the text at IV2 (or the merge area at cIV2). That kind
' chooses a context for frmEstimate.AdaptRibbon and sets a group of local Enable flags. Those
' flags can only switch commands off, and the context menus then copy the resulting
' ApplicationCommands states. The method also shares LastNameCurve and MyListCurve with the curve
' combo box, so the curve list is refilled only when the relevant name changes.
Imports System.Windows.Forms
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports Elegant.Ui

Imports System.Collections.Generic
Imports System.Drawing
Imports System.Runtime.InteropServices

Imports QDC = MelneRia

Namespace Quick_Devis.NET
Partial Public Class clOverhead
#Region "Adapt Ribbon"
    ''' <summary>
    ''' Leaves the ribbon untouched when the view is missing or disposed, when no sheet is active or
    ''' when the main form is missing. It also returns when the estimate form does not report "O"
    ''' from WhereAmI. Otherwise it runs the full update. It may also reload overhead data and
    ''' reconnect the GUI connector as side effects.
    ''' </summary>
    Friend Sub AdaptRibbon()

        ' Every later step reads wbView.ActiveWorksheet, its RangeSelection and the main form, so
        ' any of these being absent or disposed ends the call before the first access.
        If Not Me.Initialized OrElse Me.wbView Is Nothing OrElse Me.wbView.IsDisposed OrElse Me.wbView.ActiveWorksheet Is Nothing OrElse MdlCommonQDV.Mainform Is Nothing Then Exit Sub

        ' The update runs when the API is used in GUI mode. It also runs when the estimate form is
        ' the active MDI child of its parent, so a background estimate window does not overwrite
        ' the ribbon of the visible one.
        If QDAPI.Common.UsageOfAPI = QDAPI.Common.Usage.Gui OrElse (Me.frmEstimate.MdiParent IsNot Nothing AndAlso Me.frmEstimate.MdiParent.ActiveMdiChild Is Me.frmEstimate) Then

            ' WhereAmI(True, False) must return "O" for this handler to own the ribbon. The same
            ' test is repeated before each frmEstimate.AdaptRibbon call below.
            If Me.frmEstimate.WhereAmI(True, False) <> "O" Then Exit Sub

            ' Reconnects the GUI connector only when it exists and reports itself disconnected, so
            ' repeated ribbon updates do not reconnect each time.
            If clGuiConnector IsNot Nothing AndAlso Not clGuiConnector.Connected Then
                Call clGuiConnector.ConnectAll(False)
            End If

            ' Copies the view and selection formatting into CurrentSettings. Font size is
            ' truncated to an integer by CInt, so 10.5 becomes 10 under banker's rounding. Colors
            ' are converted from SpreadsheetGear colors to System.Drawing colors.
            frmEstimate.CurrentSettings.FreezePanes = wbView.ActiveWorksheetWindowInfo.FreezePanes
            frmEstimate.CurrentSettings.Gridlines = wbView.ActiveWorksheetWindowInfo.DisplayGridlines
            frmEstimate.CurrentSettings.FontName = wbView.RangeSelection.Font.Name
            frmEstimate.CurrentSettings.FontSize = CInt(wbView.RangeSelection.Font.Size)
            frmEstimate.CurrentSettings.BackColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(wbView.RangeSelection.Interior.Color)
            frmEstimate.CurrentSettings.ForeColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(wbView.RangeSelection.Font.Color)
            ' Edit mode is reported only while editing and while DelayTimer is not running.
            ' Editing with the timer enabled therefore shows as not in edit mode.
            frmEstimate.CurrentSettings.EditMode = CurrentlyEditing And Not DelayTimer.Enabled

            ' Each flag starts permissive, except ApplyPolice, which starts off and is switched on
            ' only for a single unlocked cell in the list-type case. A True flag leaves its
            ' command as it was, and a False flag disables it in the block after the Select.
            Dim EnableInsertClass As Boolean = True
            Dim EnableOpenClass As Boolean = True
            Dim EnableInsertGroup As Boolean = True
            Dim EnableDeleteGroup As Boolean = True
            Dim EnableGroup As Boolean = True
            Dim EnableUngroup As Boolean = True
            Dim EnableArrangeItems As Boolean = True
            Dim EnableApplyPolice As Boolean = False
            Dim EnableManualSpreading As Boolean = True
            Dim EnableText As Boolean = True
            Dim EnableValue As Boolean = True
            Dim EnableAutomaticWithCurve As Boolean = True
            Dim EnablePropagateFormula As Boolean = True
            Dim EnableSpreadFromCurve As Boolean = True
            Dim EnableRemoveCurve As Boolean = True
            Dim EnableSetCurve As Boolean = True
            Dim EnableInsertCurveCash As Boolean = True

            Dim BOverheadSelectFromSheet As Boolean
            If wbView.ActiveWorksheet.Cells.Item("IV2").Text = "CASHDATA" Then
                BOverheadSelectFromSheet = True
            Else
                BOverheadSelectFromSheet = False
            End If

            ' Monthly and weekly time-frame sheets are both treated as time-frame detail sheets
            ' for the refresh test below.
            Dim bOverheadSelectTimeFrameDetails As Boolean
            If wbView.ActiveWorksheet.Cells.Item("IV2").Text = Qdc.clSheets.cTimeFrameM OrElse wbView.ActiveWorksheet.Cells.Item("IV2").Text = Qdc.clSheets.cTimeFrameW Then
                bOverheadSelectTimeFrameDetails = True
            Else
                bOverheadSelectTimeFrameDetails = False
            End If
            If Not BOverheadSelectFromSheet Then BOverheadSelectFromSheet = IsSheetWitCashCurve(wbView.ActiveWorksheet)

            Dim BOverheadSelectFromPlanner As Boolean = False
            ' A planner sheet takes part in the refresh test only when VarCols has the
            ' cTaskInGantt variable and that variable has a non-empty formula. The ContainsKey
            ' check comes first so the indexer is never hit with a missing key.
            If wbView.ActiveWorksheet.Cells.Item("IV2").Text = Qdc.clSheets.cPlanner AndAlso VarCols.ContainsKey(MdlCommonQDV.cTaskInGantt) Then
                If VarCols(MdlCommonQDV.cTaskInGantt).Formula <> "" Then
                    BOverheadSelectFromPlanner = True
                End If
            End If

            Dim bOverheadSelectFromUserSheet As Boolean = False
            ' User sheets carrying a cash curve are tracked separately so they share the cash-data
            ' refresh rule with cash data sheets.
            If IsUserSheet(wbView.ActiveWorksheet) AndAlso IsSheetWitCashCurve(wbView.ActiveWorksheet) Then
                bOverheadSelectFromUserSheet = True
            End If

            ' Collects the names of refresh controls and is handed to each frmEstimate.AdaptRibbon
            ' call below.
            Dim UpdatingList As New List(Of String)

            ' Data is stale when costs must be recalculated or overhead costs or selling must be
            ' reloaded, whatever sheet is active. It is also stale when the active sheet's own
            ' kind has a pending refresh (cash data, planner or time frame). When stale, data
            ' reloads only if the bUpdateOVH calculation flag is set. Otherwise the two refresh
            ' control names go into UpdatingList. For example, a planner sheet whose
            ' MustReFreshPlannerSheet is False, with no cost flags set, takes the Else branch.
            If estimate.GetMustRecalcCosts() OrElse estimate.MustReloadOverheadCosts OrElse estimate.MustReloadOverheadSelling _
            OrElse ((BOverheadSelectFromSheet OrElse bOverheadSelectFromUserSheet) AndAlso estimate.MustReFreshCashDataSheets) _
            OrElse (BOverheadSelectFromPlanner AndAlso estimate.MustReFreshPlannerSheet) _
            OrElse (bOverheadSelectTimeFrameDetails AndAlso estimate.MustRefreshTimeFrameDetails) Then
                'We have a cash data sheet selected or a timeframe data sheet in OVH sheet , so if data are not good we have to refresh data

                If estimate.CalculationFlags.GetFlag(QDAPI.clCalculationFlags.FL.bUpdateOVH) = True Then LoadData(False)
            Else
                ' Reached only when nothing is stale, so both refresh names are added together. A
                ' stale state with bUpdateOVH off adds neither.
                UpdatingList.Add(cPanelRefreshButton)
                UpdatingList.Add(cButtonRefreshData)
            End If

            ' Both default to hidden, so a sheet without the defined names shows neither headings
            ' nor a formula bar outside edit mode.
            Dim ShowHeader As Boolean = False
            Dim ShowFormulaBar As Boolean = False

            If wbView.ActiveWorksheet.Names.Item(QDC.clNames.cShowHeader) IsNot Nothing Then
                ' Only a RefersTo of exactly "=1" turns the option on. Any other value, such as
                ' "=0" or "=TRUE", leaves it off.
                ShowHeader = wbView.ActiveWorksheet.Names.Item(QDC.clNames.cShowHeader).RefersTo = "=1"
            End If

            If wbView.ActiveWorksheet.Names.Item(QDC.clNames.cShowFormulaBar) IsNot Nothing Then
                ShowFormulaBar = wbView.ActiveWorksheet.Names.Item(QDC.clNames.cShowFormulaBar).RefersTo = "=1"
            End If

            frmEstimate.CurrentSettings.ShowHeader = ShowHeader
            frmEstimate.CurrentSettings.ShowFormulaBar = ShowFormulaBar

            ' While editing, or when edit mode is entered automatically, headings and the formula
            ' bar are forced visible whatever the sheet's names say. Outside edit mode the sheet's
            ' own ShowHeader and ShowFormulaBar values apply. AdaptThumbNails runs in both
            ' branches after DisplayHeadings changes.
            If CurrentlyEditing Or AutoEnterEditMode Then
                wbView.ActiveWorksheet.WindowInfo.DisplayHeadings = True
                Call wbView.AdaptThumbNails()
                Call frmEstimate.ShowFormulaBar1(True)

            Else
                wbView.ActiveWorksheet.WindowInfo.DisplayHeadings = ShowHeader
                Call wbView.AdaptThumbNails()
                Call frmEstimate.ShowFormulaBar1(ShowFormulaBar)
            End If

            ' get profil info
            Dim profilinfo As List(Of String) = frmEstimate.clUserProfile.ProfileInfo
            ' Profile-based restrictions are applied only outside edit mode. While editing, the
            ' profile does not narrow the ribbon here.
            If Not CurrentlyEditing Then
                AdaptWithProfileInfo(profilinfo)
            End If

            ' Any exception from here on is reported through MyError, and the rest of the update
            ' is skipped. Commands set before the failure keep their new state, and later ones
            ' keep their old state.
            Try '(this is to trap some error maybe happening during initialisation

                ' Spreading, curve selection, Properties and row grouping start off on every
                ' sheet. Only the branches below that recognise a suitable sheet and selection
                ' turn them back on.
                EnableManualSpreading = False
                EnableSpreadFromCurve = False
                EnableSetCurve = False
                frmEstimate.PropertiesToolStripMenuItem1.Enabled = False
                Me.frmEstimate.GroupingOfRowsToolStripMenuItem.Visible = False

                ' User sheets take a fixed set of rules. Column-field insertion is always off, and
                ' field deletion and column insertion need edit mode plus a selection that is not
                ' entire rows. Row insert/delete keeps the permissive defaults, and cash curve
                ' insertion follows edit mode.
                If IsUserSheet(wbView.ActiveWorksheet) Then
                    If Me.frmEstimate.WhereAmI(True, False) = "O" Then
                        Me.frmEstimate.AdaptRibbon(wbView.RangeSelection, wbView.RangeSelection, If(CurrentlyEditing, QDAPI.Common.Context.ecUserEnabled, QDAPI.Common.Context.ecUser), UpdatingList, QDAPI.Common.Context.ecClass, profilinfo, "")
                    End If

                    frmEstimate.InsertSingleColumnToolStripMenuItem.Enabled = False
                    frmEstimate.InsertSingleColumnWithFactorsToolStripMenuItem.Enabled = False
                    frmEstimate.InsertFreeColumnToolStripMenuItem.Enabled = False
                    frmEstimate.InsertSlaveListToolStripMenuItem.Enabled = False ' ancien slave verticale
                    frmEstimate.InsertSetOfFieldsToolStripMenuItem1.Enabled = False
                    frmEstimate.DeleteSelectedFieldsToolStripMenuItem.Enabled = CurrentlyEditing AndAlso Not wbView.RangeSelection.IsEntireRows
                    frmEstimate.InsertColumnsToolStripMenuItem1.Enabled = CurrentlyEditing AndAlso Not wbView.RangeSelection.IsEntireRows

                    EnableInsertCurveCash = CurrentlyEditing

                    ' The formula editor opens only for a single cell, and only when the sheet is
                    ' unprotected or that cell is unlocked. A multi-cell selection or a locked
                    ' cell on a protected sheet disables it.
                    If wbView.RangeSelection.CellCount = 1 AndAlso (wbView.RangeSelection.Worksheet.ProtectContents = False OrElse wbView.RangeSelection.Locked = False) Then

                        Me.frmEstimate.FormulaEditorToolStripMenuItem1.Enabled = True
                    Else
                        Me.frmEstimate.FormulaEditorToolStripMenuItem1.Enabled = False
                    End If
                    Me.frmEstimate.InsertControlToolStripMenuItem.Enabled = CurrentlyEditing

                    'EXCEL - Print areas.
                    Me.frmEstimate.SetPrintAreaToolStripMenuItem.Enabled = CurrentlyEditing
                    Me.frmEstimate.ClearPrintAreaToolStripMenuItem.Enabled = CurrentlyEditing

                    ' User sheets never offer curve removal.
                    EnableRemoveCurve = False
                Else
                    ' Every non-user sheet starts with the formula editor, cash curve insertion,
                    ' controls, print areas and row insert/delete switched off. The Select on the
                    ' sheet marker below then re-enables what each kind allows.
                    Me.frmEstimate.FormulaEditorToolStripMenuItem1.Enabled = False
                    EnableInsertCurveCash = False
                    Me.frmEstimate.InsertControlToolStripMenuItem.Enabled = False

                    'EXCEL - Print areas.
                    Me.frmEstimate.SetPrintAreaToolStripMenuItem.Enabled = False
                    Me.frmEstimate.ClearPrintAreaToolStripMenuItem.Enabled = False

                    EnableInsertClass = False
                    EnableOpenClass = False

                    ' Properties needs edit mode and a sheet that accepts new columns. The
                    ' selection must start right of the last non-removable column, the active cell
                    ' must be at row index 6 or above, and the selection must be a single area. On
                    ' WBS sheets only a single measurement, numerical, combo box or subtotal
                    ' column qualifies.
                    If CurrentlyEditing AndAlso QDAPI.Estimate.CanAddColumns(Me.wbView.ActiveWorksheet) Then
                        Dim LastCol As Integer = QDAPI.Estimate.GetLastNonRemovableColumn(Me.wbView.ActiveWorksheet)
                        If wbView.RangeSelection.Column > LastCol AndAlso Me.wbView.ActiveCell.Row <= 6 AndAlso Me.wbView.RangeSelection.AreaCount = 1 Then
                            If Me.wbView.ActiveWorksheet.Cells.Item("IV2").Text = QDC.clSheets.cWBS Then
                                If wbView.RangeSelection.ColumnCount = 1 Then
                                    Select Case estimate.GetColumnKind(Me.wbView.ActiveWorksheet, Me.wbView.RangeSelection.Column)
                                        Case QDAPI.Estimate.SortOfColumn.Measurement_ColumnType, QDAPI.Estimate.SortOfColumn.Numerical_ColumnType, QDAPI.Estimate.SortOfColumn.ComboBox_ColumnType
                                            frmEstimate.PropertiesToolStripMenuItem1.Enabled = True
                                        Case QDAPI.Estimate.SortOfColumn.SubTotal_ColumnType
                                            frmEstimate.PropertiesToolStripMenuItem1.Enabled = True
                                    End Select
                                End If
                            Else
                                If wbView.RangeSelection.ColumnCount = 1 Then
                                    frmEstimate.PropertiesToolStripMenuItem1.Enabled = True
                                Else
                                    ' A multi-column selection qualifies only when it matches
                                    ' exactly the merged header at row index 4. For example, a
                                    ' selection starting at column index 12 and three columns wide
                                    ' passes if the merge area there also starts at 12 and spans
                                    ' 3. With a merge area two columns wide it fails.
                                    If wbView.RangeSelection.Column = Me.wbView.ActiveWorksheet.Cells(4, wbView.RangeSelection.Column).MergeArea.Column AndAlso wbView.RangeSelection.ColumnCount = Me.wbView.ActiveWorksheet.Cells(4, wbView.RangeSelection.Column).MergeArea.ColumnCount Then
                                        frmEstimate.PropertiesToolStripMenuItem1.Enabled = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' grouping
                    Dim WhatsThere As String = wbView.ActiveWorksheet.Range(cIV2).MergeArea.Text
                    Select Case WhatsThere
                        Case "LIST BOX", Qdc.clSheets.cMaterial, Qdc.clSheets.cWorkforce, Qdc.clSheets.cTimeframeM, Qdc.clSheets.cTimeframeW
                            ' listbox does not manage grouping nor row handling, we should get things from the card. Elsewhere no nested class anyway

                            ' test added 13 04 07 to get access to row handling on the drag and drop list
                            If wbView.ActiveWorksheet.Range(cIV2).MergeArea.Text = "LIST BOX" AndAlso wbView.ActiveWorksheet.Range(cIV5).Text <> "" Then

                                If Me.frmEstimate.WhereAmI(True, False) = "O" Then
                                    Me.frmEstimate.AdaptRibbon(wbView.RangeSelection, wbView.RangeSelection, If(CurrentlyEditing, QDAPI.Common.Context.ecOVHMacroEnabled, QDAPI.Common.Context.ecOVHMacro), UpdatingList, QDAPI.Common.Context.ecClass, profilinfo, "")
                                End If

                                EnableInsertClass = False
                                EnableOpenClass = False
                                frmEstimate.InsertSingleColumnToolStripMenuItem.Enabled = False
                                frmEstimate.InsertSingleColumnWithFactorsToolStripMenuItem.Enabled = False
                                frmEstimate.InsertFreeColumnToolStripMenuItem.Enabled = False
                                frmEstimate.InsertSlaveListToolStripMenuItem.Enabled = False 'ancien slave verticale
                                frmEstimate.InsertSetOfFieldsToolStripMenuItem1.Enabled = False
                                frmEstimate.DeleteSelectedFieldsToolStripMenuItem.Enabled = False
                                frmEstimate.InsertColumnsToolStripMenuItem1.Enabled = False

                            Else
                                If Me.frmEstimate.WhereAmI(True, False) = "O" Then
                                    Me.frmEstimate.AdaptRibbon(wbView.RangeSelection, wbView.RangeSelection, If(CurrentlyEditing, QDAPI.Common.Context.ecLineMacroEnabled, QDAPI.Common.Context.ecLineMacro), UpdatingList, QDAPI.Common.Context.ecClass, profilinfo, "")
                                End If

                                EnableInsertClass = CanInsertRows(CurrentlyEditing)
                                EnableOpenClass = CanDeleteRows(CurrentlyEditing)

                                frmEstimate.InsertSingleColumnToolStripMenuItem.Enabled = CurrentlyEditing
                                frmEstimate.InsertSingleColumnWithFactorsToolStripMenuItem.Enabled = CurrentlyEditing
                                frmEstimate.InsertFreeColumnToolStripMenuItem.Enabled = CurrentlyEditing
                                frmEstimate.InsertSlaveListToolStripMenuItem.Enabled = CurrentlyEditing 'ancien slave verticale
                                frmEstimate.InsertSetOfFieldsToolStripMenuItem1.Enabled = CurrentlyEditing
                                frmEstimate.DeleteSelectedFieldsToolStripMenuItem.Enabled = CurrentlyEditing
                                frmEstimate.InsertColumnsToolStripMenuItem1.Enabled = False
                            End If

                            ' insert /delete row
                            Dim canArrange As Boolean = False
                            Dim canInsertParent As Boolean = False
                            Dim canDeleteParent As Boolean = False
                            Dim canGroup As Boolean = False
                            Dim canUngroup As Boolean = False

                            CanBranch(canArrange, canInsertParent, canDeleteParent, canGroup, canUngroup)
                            ' menu creation
                            If canArrange = True Then
                                ' The row-grouping menu is made visible only when arranging is
                                ' allowed. It was hidden at the start of the Try.
                                Me.frmEstimate.GroupingOfRowsToolStripMenuItem.Visible = True
                            End If


                            EnableGroup = canGroup
                            EnableDeleteGroup = canDeleteParent
                            EnableInsertGroup = canInsertParent
                            EnableArrangeItems = canArrange
                            EnableUngroup = canUngroup

                            ' ApplyPolice is offered for a single cell at column index 0, or for
                            ' any selection starting at column index 1, provided the active cell
                            ' is unlocked.
                            If (wbView.RangeSelection.CellCount = 1 AndAlso wbView.RangeSelection.Column = 0) OrElse wbView.RangeSelection.Column = 1 Then
                                If Not wbView.ActiveCell.Locked Then EnableApplyPolice = True
                            End If

                            ' ApplyPolice is disabled here rather than in the flag block after the
                            ' Select, because its flag is only ever evaluated in this case.
                            If EnableApplyPolice = False Then
                                ApplicationCommands.ApplyPolice.Enabled = False
                                MdlCommonQDV.Mainform.ButtonApplyPolice.Enabled = False
                            End If

                        ' Currencies share the redefinition line macro context with the following
                        ' case. They differ in keeping row insert/delete under
                        ' CanInsertRows/CanDeleteRows.
                        Case Qdc.clSheets.cCurrencies
                            ' listbox does not manage grouping nor row handling, we should get things from the card. Elsewhere no nested class anyway

                            If Me.frmEstimate.WhereAmI(True, False) = "O" Then
                                Me.frmEstimate.AdaptRibbon(wbView.RangeSelection, wbView.RangeSelection, If(CurrentlyEditing, QDAPI.Common.Context.ecCRDRedefinitionLineMacroEnabled, QDAPI.Common.Context.ecCRDRedefinitionLineMacro), UpdatingList, QDAPI.Common.Context.ecClass, profilinfo, "")
                            End If

                            EnableInsertClass = CanInsertRows(CurrentlyEditing)
                            EnableOpenClass = CanDeleteRows(CurrentlyEditing)

                            frmEstimate.InsertSingleColumnToolStripMenuItem.Enabled = CurrentlyEditing
                            frmEstimate.InsertSingleColumnWithFactorsToolStripMenuItem.Enabled = False
                            frmEstimate.InsertFreeColumnToolStripMenuItem.Enabled = False
                            frmEstimate.InsertSlaveListToolStripMenuItem.Enabled = False 'ancien slave verticale
                            frmEstimate.InsertSetOfFieldsToolStripMenuItem1.Enabled = CurrentlyEditing
                            frmEstimate.DeleteSelectedFieldsToolStripMenuItem.Enabled = CurrentlyEditing
                            frmEstimate.InsertColumnsToolStripMenuItem1.Enabled = False

                        ' Families, manufacturers, suppliers, user-defined fields and the planner
                        ' block row insertion and deletion. Only single-column and set-of-fields
                        ' insertion and field deletion follow edit mode.
                        Case Qdc.clSheets.cFamilies, Qdc.clSheets.cManufacturers, Qdc.clSheets.cSuppliers,
                            "USER DEFINED FIELDS", Qdc.clSheets.cPlanner
                            ' listbox does not manage grouping nor row handling, we should get things from the card. Elsewhere no nested class anyway

                            If Me.frmEstimate.WhereAmI(True, False) = "O" Then
                                Me.frmEstimate.AdaptRibbon(wbView.RangeSelection, wbView.RangeSelection, If(CurrentlyEditing, QDAPI.Common.Context.ecCRDRedefinitionLineMacroEnabled, QDAPI.Common.Context.ecCRDRedefinitionLineMacro), UpdatingList, QDAPI.Common.Context.ecClass, profilinfo, "")
                            End If

                            EnableInsertClass = False
                            EnableOpenClass = False

                            frmEstimate.InsertSingleColumnToolStripMenuItem.Enabled = CurrentlyEditing
                            frmEstimate.InsertSingleColumnWithFactorsToolStripMenuItem.Enabled = False
                            frmEstimate.InsertFreeColumnToolStripMenuItem.Enabled = False
                            frmEstimate.InsertSlaveListToolStripMenuItem.Enabled = False 'ancien slave verticale
                            frmEstimate.InsertSetOfFieldsToolStripMenuItem1.Enabled = CurrentlyEditing
                            frmEstimate.DeleteSelectedFieldsToolStripMenuItem.Enabled = CurrentlyEditing
                            frmEstimate.InsertColumnsToolStripMenuItem1.Enabled = False

                            If wbView.ActiveWorksheet.Range(cIV2).MergeArea.Text = Qdc.clSheets.cPlanner Then

                                Dim hascomment As Boolean = False
                                ' Curve removal is allowed when at least one selected cell carries
                                ' a comment with a shape, and only in one of the two editing
                                ' modes. The loop stops at the first such cell.
                                If CurrentlyEditing = True Or CurrentlyEditingNonEdit = True Then
                                    For Each rng As SpreadsheetGear.IRange In wbView.RangeSelection
                                        If rng.Comment IsNot Nothing AndAlso rng.Comment.Shape IsNot Nothing Then
                                            hascomment = True
                                            Exit For
                                        End If
                                    Next
                                End If
                                EnableRemoveCurve = hascomment

                                ' Curve data lives from column index 3 onward. The label at row
                                ' index 10 of the active column must be cash, list or breakdown
                                ' for the curve combo to reflect the active cell.
                                If wbView.ActiveCell.Column >= 3 Then
                                    Dim variable As String = wbView.ActiveWorksheet.Cells(10, wbView.ActiveCell.Column).Text
                                    If variable = cCash OrElse variable = cList OrElse variable = cBreakdown Then
                                        Dim nbrowplanner As Integer = frmEstimate.EstimateCalc.GetNbRowsInPlannerDataSheet()
                                        Dim myComment As String = ""
                                        Dim concerned As Boolean = False


                                        If wbView.ActiveCell.Comment IsNot Nothing Then
                                            myComment = wbView.ActiveCell.Comment.ToString
                                        Else
                                            myComment = ""
                                        End If
                                        ' The planner data rows start at row index 13, and the row
                                        ' count comes from GetNbRowsInPlannerDataSheet. With 5
                                        ' rows, indices 13 to 17 are concerned, and 18 is not. Row
                                        ' index 10, the label row, also counts.
                                        If wbView.ActiveCell.Row >= 13 AndAlso wbView.ActiveCell.Row <= 13 + nbrowplanner - 1 Then
                                            concerned = True
                                        End If
                                        If wbView.ActiveCell.Row = 10 Then concerned = True
                                        If concerned Then
                                            EnableSpreadFromCurve = CurrentlyEditing Or CurrentlyEditingNonEdit

                                            ' LastNameCurve caches the curve name last loaded into
                                            ' MyListCurve, and it is shared with the cash data
                                            ' case. A new non-empty comment reloads the list. An
                                            ' empty comment always reloads and clears the cache,
                                            ' so a cell without a curve never keeps a stale
                                            ' selection.
                                            If myComment <> LastNameCurve And myComment <> "" Then
                                                frmEstimate.FillSelectCurve(MyListCurve, myComment)
                                                LastNameCurve = myComment
                                            ElseIf myComment = "" Then
                                                frmEstimate.FillSelectCurve(MyListCurve, myComment) ' situation 15 06 06 changement de condition c
                                                LastNameCurve = myComment
                                            End If

                                        Else
                                            frmEstimate.FillSelectCurve(MyListCurve, "")
                                            LastNameCurve = ""
                                        End If
                                    End If

                                    ' Spreading from a curve stays on only if every selected cell
                                    ' passes the checks. Each cell must be at column index 3 or
                                    ' beyond and sit in a cash, list or breakdown column. It must
                                    ' also be in the label row or a planner data row, and its row
                                    ' must not hold "x" at column index 247. The first failing
                                    ' cell turns the command off.
                                    If EnableSpreadFromCurve Then
                                        For Each ActiveCellComment As SpreadsheetGear.IRange In wbView.RangeSelection
                                            If ActiveCellComment.Column < 3 Then
                                                EnableSpreadFromCurve = False
                                                Exit For
                                            End If
                                            Dim cellVariable As String = wbView.ActiveWorksheet.Cells(10, ActiveCellComment.Column).Text

                                            If cellVariable = cCash OrElse cellVariable = cList OrElse cellVariable = cBreakdown Then
                                                Dim nbrowplanner As Integer = frmEstimate.EstimateCalc.GetNbRowsInPlannerDataSheet()
                                                Dim concerned As Boolean = False
                                                If ActiveCellComment.Row >= 13 AndAlso ActiveCellComment.Row <= 13 + nbrowplanner - 1 Then concerned = True
                                                If ActiveCellComment.Row = 10 Then concerned = True
                                                If concerned Then
                                                    If wbView.ActiveWorksheet.Cells(ActiveCellComment.Row, 247).Text = "x" Then
                                                        EnableSpreadFromCurve = False
                                                        Exit For
                                                    End If
                                                Else
                                                    EnableSpreadFromCurve = False
                                                    Exit For
                                                End If
                                            Else
                                                EnableSpreadFromCurve = False
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Else
                                    ' Outside the curve columns the combo is emptied and the cache
                                    ' cleared, so returning to a curve cell reloads its list.
                                    frmEstimate.FillSelectCurve(MyListCurve, "")
                                    LastNameCurve = ""
                                End If

                            End If
                            ' Setting a distribution curve is allowed whenever spreading from a
                            ' curve is. Otherwise it follows the curve-removal flag.
                            EnableSetCurve = If(EnableSpreadFromCurve, True, EnableRemoveCurve)

                        ' WBS sheets use the attached-sheets context. They allow single-column,
                        ' factor-column and free-column insertion and field deletion in edit mode,
                        ' and never row insertion or deletion.
                        Case Qdc.clSheets.cWBS
                            ' listbox does not manage grouping nor row handling, we should get things from the card. Elsewhere no nested class anyway

                            If Me.frmEstimate.WhereAmI(True, False) = "O" Then
                                Me.frmEstimate.AdaptRibbon(wbView.RangeSelection, wbView.RangeSelection, If(CurrentlyEditing, QDAPI.Common.Context.ecAttachedSheetsEnabled, QDAPI.Common.Context.ecAttachedSheets), UpdatingList, QDAPI.Common.Context.ecClass, profilinfo, "")
                            End If

                            EnableInsertClass = False
                            EnableOpenClass = False
                            frmEstimate.InsertSingleColumnToolStripMenuItem.Enabled = CurrentlyEditing
                            frmEstimate.InsertSingleColumnWithFactorsToolStripMenuItem.Enabled = CurrentlyEditing
                            frmEstimate.InsertFreeColumnToolStripMenuItem.Enabled = CurrentlyEditing
                            frmEstimate.InsertSlaveListToolStripMenuItem.Enabled = False 'ancien slave verticale
                            frmEstimate.InsertSetOfFieldsToolStripMenuItem1.Enabled = False
                            frmEstimate.DeleteSelectedFieldsToolStripMenuItem.Enabled = CurrentlyEditing
                            frmEstimate.InsertColumnsToolStripMenuItem1.Enabled = False

                        ' Cash data handling depends on CanInsertDeleteOrToggleRow, which fills
                        ' the five phase flags and the message. The first call only supplies the
                        ' message for frmEstimate.AdaptRibbon, and the locals stay False when the
                        ' sheet is neither in edit mode nor editable for the profile.
                        Case Qdc.clSheets.cCASHData

                            ' Phase data handling
                            Dim bDisplayCashCards As Boolean = False
                            Dim bWbsLevelingDrive As Boolean = False
                            Dim bOneCashCardRowPresent As Boolean = False
                            Dim bAllowPhaseHandling As Boolean = False
                            Dim bAllowDeleteInsertToggleCashData As Boolean = False


                            Dim msgbox As String = ""

                            If CurrentlyEditing Or frmEstimate.clUserProfile.GetSheetProfile(wbView.ActiveWorksheet, False).Editable Then
                                CanInsertDeleteOrToggleRow(wbView.RangeSelection, bDisplayCashCards, bWbsLevelingDrive, bOneCashCardRowPresent, bAllowPhaseHandling, bAllowDeleteInsertToggleCashData, msgbox)
                            End If

                            If Me.frmEstimate.WhereAmI(True, False) = "O" Then Me.frmEstimate.AdaptRibbon(wbView.RangeSelection, wbView.RangeSelection, If(CurrentlyEditing, QDAPI.Common.Context.ecCashDataEnabled, QDAPI.Common.Context.ecCashData), UpdatingList, QDAPI.Common.Context.ecClass, profilinfo, msgbox)

                            ' Column commands are all off on cash data sheets, and row commands
                            ' start off before the profile check below can re-enable them.
                            EnableInsertClass = False
                            EnableOpenClass = False
                            frmEstimate.InsertSingleColumnToolStripMenuItem.Enabled = False
                            frmEstimate.InsertSingleColumnWithFactorsToolStripMenuItem.Enabled = False
                            frmEstimate.InsertFreeColumnToolStripMenuItem.Enabled = False
                            frmEstimate.InsertSlaveListToolStripMenuItem.Enabled = False 'ancien slave verticale
                            frmEstimate.InsertSetOfFieldsToolStripMenuItem1.Enabled = False
                            frmEstimate.DeleteSelectedFieldsToolStripMenuItem.Enabled = False
                            frmEstimate.InsertColumnsToolStripMenuItem1.Enabled = False

                            ' A sheet that is neither being edited nor editable for the profile
                            ' keeps every spreading and curve flag from the start of the Try.
                            ' Text, value, automatic-with-curve and propagate-formula then keep
                            ' their True defaults.
                            If Not (CurrentlyEditing Or frmEstimate.clUserProfile.GetSheetProfile(wbView.ActiveWorksheet, False).Editable) Then Exit Select

                            ' Called again after the ribbon adaptation so the flags used below
                            ' reflect the state after frmEstimate.AdaptRibbon. The same selection
                            ' is passed both times.
                            CanInsertDeleteOrToggleRow(wbView.RangeSelection, bDisplayCashCards, bWbsLevelingDrive, bOneCashCardRowPresent, bAllowPhaseHandling, bAllowDeleteInsertToggleCashData, msgbox)

                            ' With row handling allowed, the cash card display decides row
                            ' insertion, and WBS leveling decides row deletion. Manual spreading
                            ' is enabled and Set Curve is disabled, though the cash card checks
                            ' below can change both.
                            If CurrentlyEditing Or frmEstimate.clUserProfile.GetSheetProfile(wbView.ActiveWorksheet, False).RowHandling Then
                                EnableInsertClass = bDisplayCashCards
                                EnableOpenClass = bWbsLevelingDrive

                                EnableManualSpreading = True
                                EnableSetCurve = False
                            End If

                            ' Without a cash card row in the selection, every spreading and curve
                            ' command is turned off. The spreading menu is hidden, and the method
                            ' leaves the case before the curve combo is touched.
                            If Not bOneCashCardRowPresent Then
                                EnableText = False
                                EnableValue = False
                                EnableAutomaticWithCurve = False
                                EnablePropagateFormula = False

                                frmEstimate.AutoManualSpreadingToolStripMenuItem.Visible = False
                                EnableManualSpreading = False
                                EnableSetCurve = False
                                EnableSpreadFromCurve = False
                                EnableRemoveCurve = False
                                Exit Select
                            Else
                                If Not bAllowPhaseHandling Then
                                    EnableSpreadFromCurve = False
                                Else
                                    EnableSetCurve = True
                                    EnableSpreadFromCurve = True
                                    EnableRemoveCurve = True
                                End If
                                If Not bAllowDeleteInsertToggleCashData Then EnableRemoveCurve = False
                            End If

                            ' The curve name sits at column index 9 of the active row. The combo
                            ' is reloaded only when that name differs from LastNameCurve, which
                            ' avoids refilling MyListCurve while the cursor moves within rows of
                            ' the same curve.
                            If wbView.ActiveWorksheet.Range(wbView.ActiveCell.Row, 9).Text = LastNameCurve Then Exit Select
                            frmEstimate.FillSelectCurve(MyListCurve, wbView.ActiveWorksheet.Range(wbView.ActiveCell.Row, 9).Text)
                            LastNameCurve = wbView.ActiveWorksheet.Range(wbView.ActiveCell.Row, 9).Text

                        ' Summary sheets use their own context and block every row and column
                        ' insertion or deletion.
                        Case Qdc.clSheets.cSummary
                            ' listbox does not manage grouping nor row handling, we should get things from the card. Elsewhere no nested class anyway

                            If Me.frmEstimate.WhereAmI(True, False) = "O" Then
                                Me.frmEstimate.AdaptRibbon(wbView.RangeSelection, wbView.RangeSelection, If(CurrentlyEditing, QDAPI.Common.Context.ecSummaryEnabled, QDAPI.Common.Context.ecSummary), UpdatingList, QDAPI.Common.Context.ecClass, profilinfo, "")
                            End If

                            EnableInsertClass = False
                            EnableOpenClass = False

                            frmEstimate.InsertSingleColumnToolStripMenuItem.Enabled = False
                            frmEstimate.InsertSingleColumnWithFactorsToolStripMenuItem.Enabled = False
                            frmEstimate.InsertFreeColumnToolStripMenuItem.Enabled = False
                            frmEstimate.InsertSlaveListToolStripMenuItem.Enabled = False 'ancien slave verticale
                            frmEstimate.InsertSetOfFieldsToolStripMenuItem1.Enabled = False
                            frmEstimate.DeleteSelectedFieldsToolStripMenuItem.Enabled = False
                            frmEstimate.InsertColumnsToolStripMenuItem1.Enabled = False

                        ' Custom-column sheets use their own context and block every row and
                        ' column insertion or deletion.
                        Case "CUSTOM COLUMNS"
                            ' listbox does not manage grouping nor row handling, we should get things from the card. Elsewhere no nested class anyway

                            If Me.frmEstimate.WhereAmI(True, False) = "O" Then
                                Me.frmEstimate.AdaptRibbon(wbView.RangeSelection, wbView.RangeSelection, If(CurrentlyEditing, QDAPI.Common.Context.ecCustomColumnsEnabled, QDAPI.Common.Context.ecCustomColumns), UpdatingList, QDAPI.Common.Context.ecClass, profilinfo, "")
                            End If

                            EnableInsertClass = False
                            EnableOpenClass = False
                            frmEstimate.InsertSingleColumnToolStripMenuItem.Enabled = False
                            frmEstimate.InsertSingleColumnWithFactorsToolStripMenuItem.Enabled = False
                            frmEstimate.InsertFreeColumnToolStripMenuItem.Enabled = False
                            frmEstimate.InsertSlaveListToolStripMenuItem.Enabled = False 'ancien slave verticale
                            frmEstimate.InsertSetOfFieldsToolStripMenuItem1.Enabled = False
                            frmEstimate.DeleteSelectedFieldsToolStripMenuItem.Enabled = False
                            frmEstimate.InsertColumnsToolStripMenuItem1.Enabled = False
                    End Select

                End If

                'EXCEL MODIFICATION

                If estimate.MyAPI.Mainform.Version < 40 Then
                    EnableInsertCurveCash = False
                    Me.frmEstimate.InsertCashCurveToolStripMenuItem.Visible = False
                    Me.frmEstimate.InsertCashDataSheetToolStripMenuItem.Visible = False
                End If
                If estimate.MyAPI.Mainform.Version < 30 Then
                    Me.frmEstimate.GroupingOfRowsToolStripMenuItem.Visible = False
                    Me.frmEstimate.InsertUserSheetToolStripMenuItem.Visible = False
                    Me.frmEstimate.DeleteUserSheetToolStripMenuItem.Visible = False
                    Me.frmEstimate.InsertSingleColumnWithFactorsToolStripMenuItem.Visible = False
                    Me.frmEstimate.FormulaEditorToolStripMenuItem1.Visible = False
                End If
                If estimate.MyAPI.Mainform.Version < 20 Then
                    Me.frmEstimate.PropertiesToolStripMenuItem1.Visible = False
                    Me.frmEstimate.ToolStripSeparator48.Visible = False
                    Me.frmEstimate.InsertRowsOVHToolStripMenuItem.Visible = False
                    Me.frmEstimate.DeleteRowsOVHToolStripMenuItem.Visible = False
                    Me.frmEstimate.ToolStripSeparator22.Visible = False
                    Me.frmEstimate.InsertSingleColumnToolStripMenuItem.Visible = False
                    Me.frmEstimate.InsertSetOfFieldsToolStripMenuItem1.Visible = False
                    Me.frmEstimate.DeleteSelectedFieldsToolStripMenuItem.Visible = False
                    Me.frmEstimate.InsertColumnsToolStripMenuItem1.Visible = False
                    Me.frmEstimate.ToolStripSeparator23.Visible = False
                    Me.frmEstimate.RenameUserSheetToolStripMenuItem.Visible = False
                    Me.frmEstimate.ToolStripSeparator16.Visible = False
                    Me.frmEstimate.InsertControlToolStripMenuItem.Visible = False
                    Me.frmEstimate.ToolStripSeparator46.Visible = False
                End If

                ' Each block below only disables. A flag left True keeps the command's existing
                ' state, which the frmEstimate.AdaptRibbon call above may already have set. The
                ' ribbon command and the matching main-form button are switched off together.
                If EnableInsertClass = False Then
                    ApplicationCommands.InsertRowBefore.Enabled = False
                    MdlCommonQDV.Mainform.ButtonInsertRowBefore.Enabled = False
                End If
                If EnableOpenClass = False Then
                    ApplicationCommands.DeleteRows.Enabled = False
                    MdlCommonQDV.Mainform.ButtonDeleteRows.Enabled = False
                End If
                If EnableInsertGroup = False Then
                    ApplicationCommands.InsertParent.Enabled = False
                    MdlCommonQDV.Mainform.ButtonInsertParent.Enabled = False
                    MdlCommonQDV.Mainform.ButtonInsertParent2.Enabled = False
                End If
                If EnableDeleteGroup = False Then
                    ApplicationCommands.DeleteParent.Enabled = False
                    MdlCommonQDV.Mainform.ButtonDeleteParent.Enabled = False
                    MdlCommonQDV.Mainform.ButtonDeleteParent2.Enabled = False
                End If
                If EnableArrangeItems = False Then
                    ApplicationCommands.ArrangeItems.Enabled = False
                    MdlCommonQDV.Mainform.ButtonArrangeItems.Enabled = False
                End If
                If EnableManualSpreading = False Then
                    ApplicationCommands.SpreadingOfAmounts.Enabled = False
                End If
                If EnableText = False Then
                    ApplicationCommands.Manual.Enabled = False
                End If
                If EnableValue = False Then
                    ApplicationCommands.ManualAided.Enabled = False
                End If
                If EnableAutomaticWithCurve = False Then
                    ApplicationCommands.AutomaticWithCurve.Enabled = False
                End If
                If EnablePropagateFormula = False Then
                    ApplicationCommands.PropagateFormula.Enabled = False
                End If
                If EnableSetCurve = False Then
                    ApplicationCommands.SetDistributionCurve.Enabled = False
                End If
                ' Spreading from a curve controls the set-curve command, the curve selector, its
                ' label, and the main form's button and combo box as one group.
                If EnableSpreadFromCurve = False Then
                    ApplicationCommands.SetCurve.Enabled = False
                    ApplicationCommands.SelectCurve.Enabled = False
                    ApplicationCommands.LabelSelectCurve.Enabled = False
                    MdlCommonQDV.Mainform.ButtonSetCurve.Enabled = False
                    MdlCommonQDV.Mainform.ComboBoxSelectCurve.Enabled = False
                End If
                If EnableRemoveCurve = False Then
                    ApplicationCommands.RemoveCurve.Enabled = False
                    MdlCommonQDV.Mainform.ButtonRemoveCurve.Enabled = False
                End If
                If EnableInsertCurveCash = False Then
                    ApplicationCommands.CashFlowCurve.Enabled = False
                    MdlCommonQDV.Mainform.ButtonCashFlowCurve.Enabled = False
                End If
                ' The curve picture is shown exactly when curve removal is allowed. It is assigned
                ' only when its visibility differs, so an unchanged state is not set again.
                If MdlCommonQDV.Mainform.PictureBoxCurve.Visible <> EnableRemoveCurve Then
                    MdlCommonQDV.Mainform.PictureBoxCurve.Visible = EnableRemoveCurve
                End If


                ' if insert sheet enabled then insertusersheet in OVH sheein shortcut menu too
                Me.frmEstimate.InsertUserSheetToolStripMenuItem.Enabled = ApplicationCommands.InsertSheet.Enabled
                Me.frmEstimate.InsertCashDataSheetToolStripMenuItem.Enabled = ApplicationCommands.InsertSheet.Enabled
                Me.frmEstimate.DeleteUserSheetToolStripMenuItem.Enabled = ApplicationCommands.DeleteSheet.Enabled
                Me.frmEstimate.RenameUserSheetToolStripMenuItem.Enabled = ApplicationCommands.RenameSheet.Enabled
                Me.frmEstimate.StartEditEndEditToolStripMenuItem.Enabled = ApplicationCommands.EditMode.Enabled

                ' gestion menu contextuel
                Me.frmEstimate.ContextMenuOverheadCopy.Enabled = ApplicationCommands.CopyCells.Enabled
                Me.frmEstimate.ContextMenuOverheadCut.Enabled = ApplicationCommands.CutCells.Enabled
                Me.frmEstimate.ContextMenuOverheadPaste.Enabled = ApplicationCommands.PasteCells.Enabled
                Me.frmEstimate.ContextMenuOverheadPasteSpecial.Enabled = ApplicationCommands.PasteCells.Enabled
                Me.frmEstimate.ContextMenuOverheadErase.Enabled = ApplicationCommands.ClearCellsContent.Enabled
                ' Row insertion and deletion in the context menu also need a selection that is not
                ' entire columns, even when the ribbon command is enabled.
                Me.frmEstimate.InsertRowsOVHToolStripMenuItem.Enabled = ApplicationCommands.InsertRowBefore.Enabled AndAlso Not wbView.RangeSelection.IsEntireColumns
                Me.frmEstimate.DeleteRowsOVHToolStripMenuItem.Enabled = ApplicationCommands.DeleteRows.Enabled AndAlso Not wbView.RangeSelection.IsEntireColumns

                ' menu groupes lignes
                Me.frmEstimate.CreateABranchToolStripMenuItem.Enabled = ApplicationCommands.InsertParent.Enabled
                Me.frmEstimate.RemoveBranchToolStripMenuItem.Enabled = ApplicationCommands.DeleteParent.Enabled
                ' Joining and leaving a group take the CanBranch results directly, because no
                ' ribbon command mirrors them here.
                Me.frmEstimate.AppendToAboveGroupToolStripMenuItem.Enabled = EnableGroup
                Me.frmEstimate.RemoveFromGroupToolStripMenuItem.Enabled = EnableUngroup
                Me.frmEstimate.ArrangeItemsToolStripMenuItem.Enabled = ApplicationCommands.ArrangeItems.Enabled

                ' menu methode saisie
                Me.frmEstimate.AutoManualSpreadingToolStripMenuItem.Visible = ApplicationCommands.SpreadingOfAmounts.Enabled
                Me.frmEstimate.FullyManualToolStripMenuItem.Enabled = ApplicationCommands.Manual.Enabled
                Me.frmEstimate.ManualWithInstructionToolStripMenuItem.Enabled = ApplicationCommands.ManualAided.Enabled
                Me.frmEstimate.AutomaticWithCurveToolStripMenuItem.Enabled = ApplicationCommands.AutomaticWithCurve.Enabled
                Me.frmEstimate.PropagateFormulaToolStripMenuItem.Enabled = ApplicationCommands.PropagateFormula.Enabled

                ' menu courbe
                Me.frmEstimate.RepartitionCurveToolStripMenuItem.Visible = ApplicationCommands.SetDistributionCurve.Enabled
                Me.frmEstimate.SetDistributionCurveToolStripMenuItem.Enabled = ApplicationCommands.SetCurve.Enabled
                Me.frmEstimate.RemoveDistributionCurveToolStripMenuItem.Enabled = ApplicationCommands.RemoveCurve.Enabled
                Me.frmEstimate.AutoManualSpreadingToolStripMenuItem.Enabled = ApplicationCommands.Manual.Enabled
                Me.frmEstimate.InsertCashCurveToolStripMenuItem.Enabled = ApplicationCommands.CashFlowCurve.Enabled

            Catch ex As Exception

                ' The error is reported with MyError's second argument set to True. The method
                ' then ends without rethrowing.
                MdlCommonQDV.MyError(ex, True)

            End Try

        End If

    End Sub
#End Region


End Class
End Namespace
