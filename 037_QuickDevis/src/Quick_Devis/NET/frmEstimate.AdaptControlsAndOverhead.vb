' Adapts the estimate window's controls to the selected tab and hands overhead worksheets to the
' print system. AdaptControlsToSelectedTab runs a fixed sequence of Adapt routines. Each routine
' reads the current tab code from WhereAmI or WhereAmI2 and then shows, hides or resizes one part
' of the UI. AdaptPrintables rebuilds MainForm's print list and registers
' GetOverheadSheetCallback, StorePageSettingsForOverhead and GetPageSettingsForOverhead as
' delegates for each listed overhead sheet. SetSplitterBusy is shared state: it is raised while
' splitters move and is restored to its previous value in Finally blocks. Before an overhead sheet
' is copied for printing, its values are brought up to date through ComputeAll and RefreshCash.
Imports SpreadsheetGear

Namespace Quick_Devis.NET

    Partial Public Class frmEstimate
        Inherits Form
        Implements MelneRia.IEstimateOptions, QDAPI.IMacrosFrmEstimate, QDVUserAPI.IExecutionContextProvider

        ''' <summary>
        ''' Copies the enabled state of each ribbon application command onto the matching tree
        ''' context menu item, so both menus offer the same actions. Nothing is computed here.
        ''' </summary>
        Friend Sub EnableContextMenuOfTree()
            CutATaskOrABranchToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.CutTaskOrBranch.Enabled
            CopyATaskOrABranchToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.CopyTaskOrBranch.Enabled
            PasteATaskOrABranchToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.PasteTaskOrBranchNextLevel.Enabled
            NewTaskToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.InsertTask.Enabled
            NewSubTaskToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.InsertSubTask.Enabled
            RemoveTaskOrBranchToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.DeleteTaskOrBranch.Enabled
            RenumberAllTasksToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.NumberEntireEstimate.Enabled
        End Sub

        ''' <summary>
        ''' Shows or collapses the lower overview pane for tabs M, N, C2 and P2, following that
        ''' tab's MainSettings flag. The pane is sized from the stored bottom height scaled by the
        ''' tab's zoom percentage. The previous SetSplitterBusy value is saved and restored, so a
        ''' call from AdaptControlsToSelectedTab does not clear the caller's flag.
        ''' </summary>
        Private Sub AdaptOverview()
            Dim OldSplitterBusy As Boolean = SetSplitterBusy
            Try
                SetSplitterBusy = True
                Dim NewDistance As Integer = 0
                Select Case WhereAmI2(False)
                    Case "M"
                        If MyAPI.MainSettings.OverviewInMinutes Then
                            BottomViewSplitter.Panel2Collapsed = False
                            ' Example: splitter height 600, MinutesBottomHeight 200 and
                            ' MinutesZoom 150 give 600 - 300 = 300 for the top pane. CInt rounds
                            ' any fractional result.
                            NewDistance = CInt(BottomViewSplitter.Height - MinutesBottomHeight * MinutesZoom / 100)
                        Else
                            BottomViewSplitter.Panel2Collapsed = True
                        End If
                        chkOverview.Visible = True
                    Case "N"
                        If MyAPI.MainSettings.OverviewInNomen Then
                            BottomViewSplitter.Panel2Collapsed = False
                            NewDistance = CInt(BottomViewSplitter.Height - NomenclaturesBottomHeight * NomenclaturesZoom / 100)
                        Else
                            BottomViewSplitter.Panel2Collapsed = True
                        End If
                        wbViewNomen.ShowCheckBox(True)
                    Case "C2"
                        If MyAPI.MainSettings.OverviewInWBSMinutes Then
                            BottomViewSplitter.Panel2Collapsed = False
                            NewDistance = CInt(BottomViewSplitter.Height - WBSMinutesBottomHeight * WBSMinutesZoom / 100)
                        Else
                            BottomViewSplitter.Panel2Collapsed = True
                        End If
                    Case "P2"
                        If MyAPI.MainSettings.OverviewInGantt Then
                            BottomViewSplitter.Panel2Collapsed = False
                            NewDistance = CInt(BottomViewSplitter.Height - GanttBottomHeight * GanttZoom / 100)
                        Else
                            BottomViewSplitter.Panel2Collapsed = True
                        End If
                    ' Tabs without an overview hide the pane, chkOverview and the nomenclature
                    ' checkbox. Branches M and N each show only their own checkbox.
                    Case Else
                        BottomViewSplitter.Panel2Collapsed = True
                        chkOverview.Visible = False
                        wbViewNomen.ShowCheckBox(False)
                End Select
                BottomViewSplitter.IsSplitterFixed = False
                ' NewDistance stays 0 when the pane is collapsed. The computed value is zero or
                ' negative when the scaled bottom height reaches the splitter height. In both
                ' cases the current splitter position is kept.
                If NewDistance > 0 Then
                    BottomViewSplitter.SplitterDistance = NewDistance
                End If
            Finally
                SetSplitterBusy = OldSplitterBusy
            End Try
        End Sub

        ''' <summary>
        ''' Hides Panel1 for tab codes P1, PRC, PR, PSK, P2, D and H, and shows it for every other
        ''' code.
        ''' </summary>
        Private Sub AdaptStructureLabel()
            Select Case WhereAmI(False, True)
                Case "P1", "PRC", "PR", "PSK", "P2", "D", "H"
                    Panel1.Visible = False
                Case Else
                    Panel1.Visible = True
            End Select
        End Sub

        ''' <summary>
        ''' Gives Panel2 a width of 17 only for non-embedded minutes views and for ordinary reports.
        ''' Embedded workbooks, header reports, overhead reports, pivot reports and every other tab
        ''' get width 0.
        ''' </summary>
        Private Sub AdaptVerticalScrollbar()
            Select Case WhereAmI2(False)
                Case "M", "C1M"
                    If clMinutes.IsEmbeddedWorkbook Then
                        Panel2.Width = 0
                    Else
                        Panel2.Width = 17
                    End If
                Case "R"
                    If clReports.IsHeader OrElse TypeOf clReports Is clReportsOverhead OrElse TypeOf clReports Is clReportsPivot Then
                        Panel2.Width = 0
                    Else
                        Panel2.Width = 17
                    End If
                Case Else
                    Panel2.Width = 0
            End Select
        End Sub

        ''' <summary>
        ''' The bar stays shown when tab M or tab B displays an embedded workbook. Otherwise it is
        ''' hidden if neither EditEnabled nor WBS editing is on. When editing is on and clBottom is
        ''' Nothing, it is hidden on tabs A, P1, PRC, PR, PSK, P2, N and C2, and on tab M without an
        ''' embedded workbook. All other cases show it.
        ''' </summary>
        Friend Sub AdaptFormulaBar()
            Dim ShowBar As Boolean = True
            If Not (WhereAmI(True, False) = "M" AndAlso clMinutes.IsEmbeddedWorkbook) Then
                If Not (WhereAmI(True, False) = "B" AndAlso clBoq.IsEmbeddedWorkbook) Then
                    If EditEnabled Or (clWBS IsNot Nothing AndAlso clWBS.IsEditEnabled()) Then
                        If clBottom Is Nothing Then
                            Select Case WhereAmI(True, False)
                                Case "A", "P1", "PRC", "PR", "PSK", "P2", "N", "C2"
                                    ShowBar = False
                                Case "M"
                                    If Not clMinutes.IsEmbeddedWorkbook Then
                                        ShowBar = False
                                    End If
                                ' Returning early leaves the formula bar in whatever state it
                                ' already had while tab O is active.
                                Case "O"
                                    Return
                            End Select
                        End If
                    Else
                        ShowBar = False
                    End If
                End If
            End If
            ShowFormulaBar1(ShowBar)
        End Sub

        ''' <summary>
        ''' Hiding sets the height to 0 as well as the visibility flag. Showing restores the
        ''' 27-pixel height and re-enables the bar, so a bar disabled elsewhere becomes usable
        ''' again.
        ''' </summary>
        Friend Sub ShowFormulaBar1(Show As Boolean)
            If Show Then
                FormulaBar2.Visible = True
                FormulaBar2.Enabled = True
                FormulaBar2.Height = 27
            Else
                FormulaBar2.Visible = False
                FormulaBar2.Height = 0
            End If
        End Sub

        ''' <summary>
        ''' Recomputes cash only when the estimate marks it as stale, so repeated calls cost little.
        ''' </summary>
        Public Sub RefreshCash() Implements QDAPI.IMacrosFrmEstimate.RefreshCash
            If MatchingEstimate.MustRefreshCash Then
                EstimateCalc.RefreshCash()
            End If
        End Sub

        ''' <summary>
        ''' Selling prices are recalculated first, when flagged, and cash is refreshed after.
        ''' GetOverheadSheetCallback uses the same order.
        ''' </summary>
        Public Sub EnsureCorrectOverhead() Implements QDAPI.IMacrosFrmEstimate.EnsureCorrectOverhead
            If MatchingEstimate.GetMightNeedRecalcSellingPrices() Then
                ComputeAll(False, False, True, Nothing)
            End If
            RefreshCash()
        End Sub

        ''' <summary>
        ''' Print callback that turns a print-object name back into an overhead sheet and returns a
        ''' standalone copy of it. AdaptPrintables builds the name as the Overheadsheet resource
        ''' prefix, then the sheet name, then an apostrophe. Here the prefix is removed and trailing
        ''' apostrophes are trimmed. Returns Nothing when the overhead workbook has no sheet of that
        ''' name.
        ''' </summary>
        Friend Function GetOverheadSheetCallback(Name As String, PageSettings As Elegant.Ui.QDV.OurPageSettings) As IWorksheet
            Name = Name.Replace(My.Resources.Resources.Overheadsheet, "").TrimEnd("'"c)
            Dim OverheadWorkbook As IWorkbook = MatchingEstimate.GetOverheadWorkbook()
            If OverheadWorkbook.Worksheets(Name) IsNot Nothing Then
                ' Brings overhead values up to date before copying, using the same steps as
                ' EnsureCorrectOverhead.
                If MatchingEstimate.GetMightNeedRecalcSellingPrices() Then
                    ComputeAll(False, False, True, Nothing)
                End If
                RefreshCash()
                Dim FullPath As String = MatchingEstimate.FullPathOnDisk
                ' A workbook already registered under the estimate's path in this workbook set is
                ' closed first, so the new workbook can take that FullName. This covers a copy
                ' left by an earlier call of this method.
                If OverheadWorkbook.WorkbookSet.Workbooks(FullPath) IsNot Nothing Then
                    OverheadWorkbook.WorkbookSet.Workbooks(FullPath).Close()
                End If
                Dim NewWorkbook As IWorkbook = OverheadWorkbook.WorkbookSet.Workbooks.Add()
                NewWorkbook.FullName = FullPath
                ' The copy is inserted before the new workbook's first sheet. The sheet that was
                ' at index 0 shifts to index 1 and is deleted next, which leaves the copy in
                ' front.
                Dim NewSheet As IWorksheet = CType(OverheadWorkbook.Worksheets(Name).CopyBefore(NewWorkbook.Worksheets(0)), IWorksheet)
                NewWorkbook.Worksheets(1).Delete()
                ' Sets the name explicitly so the copy carries the source sheet's name.
                NewSheet.Name = Name
                ' Print area and print titles are taken from the source sheet only when it has a
                ' PageSetup.
                If OverheadWorkbook.Worksheets(Name).PageSetup IsNot Nothing Then
                    NewSheet.PageSetup.PrintArea = OverheadWorkbook.Worksheets(Name).PageSetup.PrintArea
                    NewSheet.PageSetup.PrintTitleColumns = OverheadWorkbook.Worksheets(Name).PageSetup.PrintTitleColumns
                    NewSheet.PageSetup.PrintTitleRows = OverheadWorkbook.Worksheets(Name).PageSetup.PrintTitleRows
                End If
                NewSheet.Unprotect("")
                ' The source's used range is pasted again over the copy with the given paste type.
                ' The Unprotect call just before this lets the paste write into the sheet.
                OverheadWorkbook.Worksheets(Name).UsedRange.Copy(NewSheet.UsedRange, CType(8, PasteType), PasteOperation.None, False, False)
                ' When PageSettings is Nothing, the copy keeps only the print area and titles
                ' copied above.
                If PageSettings IsNot Nothing Then
                    PageSettings.SetPageSettings(NewSheet, "")
                End If
                Return NewSheet
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Removes the first {...} group from header text when that group starts after the &amp;F
        ''' code. Example: "Cost &amp;F {Scenario}" has &amp;F at 5, "{" at 8 and "}" at 17. Since 8
        ''' &gt; 7, the result is Substring(0, 7) plus Substring(18), which gives "Cost &amp;F". The
        ''' character just before "{" is dropped too. If the first "{" comes before &amp;F, no group
        ''' is removed, even when a later pair exists.
        ''' </summary>
        Private Function adaptHeaderWithScenario(HeaderText As String) As String
            If HeaderText.Contains("&F") Then
                Dim PosFile As Integer = HeaderText.IndexOf("&F")
                Dim PosOpen As Integer = -1
                Dim PosClose As Integer = -1
                ' Finds the first "{" in the text and the first "}" after it. Any later braces are
                ' ignored.
                For i As Integer = 0 To HeaderText.Length - 1
                    If HeaderText.Substring(i, 1) = "{" Then
                        If PosOpen = -1 Then
                            PosOpen = i
                        End If
                    ElseIf PosOpen > -1 AndAlso HeaderText.Substring(i, 1) = "}" AndAlso PosClose = -1 Then
                        PosClose = i
                    End If
                Next
                If PosOpen > PosFile + 2 AndAlso PosClose > PosOpen Then
                    Return HeaderText.Substring(0, PosOpen - 1) & HeaderText.Substring(PosClose + 1)
                End If
            End If
            Return HeaderText
        End Function

        ''' <summary>
        ''' Print callback for saving an overhead sheet's page settings. It sets mustrecord on the
        ''' estimate and applies the settings to the printed copy. When the user profile allows page
        ''' settings, it also applies them to the same-named sheet in the overhead workbook.
        ''' </summary>
        Friend Sub StorePageSettingsForOverhead(worksheet As IWorksheet, PageSettings As Elegant.Ui.QDV.OurPageSettings)
            MatchingEstimate.mustrecord = True
            PageSettings.SetPageSettings(worksheet, "")
            If clUserProfile.PageSettings Then
                Dim OverheadWorkbook As IWorkbook = MatchingEstimate.GetOverheadWorkbook()
                If OverheadWorkbook.Worksheets(worksheet.Name) IsNot Nothing Then
                    PageSettings.SetPageSettings(OverheadWorkbook.Worksheets(worksheet.Name), "")
                End If
            End If
        End Sub

        ''' <summary>
        ''' Reads settings from the overhead workbook's sheet that has the same name, not from the
        ''' copy passed in. Returns Nothing when no such sheet exists.
        ''' </summary>
        Friend Function GetPageSettingsForOverhead(worksheet As IWorksheet) As Elegant.Ui.QDV.OurPageSettings
            Dim OverheadWorkbook As IWorkbook = MatchingEstimate.GetOverheadWorkbook()
            If OverheadWorkbook.Worksheets(worksheet.Name) IsNot Nothing Then
                Return Elegant.Ui.QDV.OurPageSettings.GetPageSettings(OverheadWorkbook.Worksheets(worksheet.Name))
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Rebuilds the print list from scratch, and does nothing until the form is initialized and
        ''' attached to a MainForm. First it adds condensed and expanded WBS entries when their tab
        ''' profiles are visible. Next it adds each overhead sheet that is visible and allowed by
        ''' the sheet profile. Finally it adds tab-specific entries and selects the current tab's
        ''' entry by the same name string used when adding it.
        ''' </summary>
        Friend Sub AdaptPrintables()
            If Initialized AndAlso MainForm IsNot Nothing Then
                MainForm.RemoveAllPrintObjects()
                If clUserProfile.GetTabProfile("A", False).Visible Then
                    MainForm.AddPrintObject(My.Resources.Resources.CondensedWBS, MatchingEstimate, Nothing, New Elegant.Ui.MainForm.GetWorkSheet(AddressOf clBoq.GetWorksheet0), New Elegant.Ui.MainForm.StorePageSettings(AddressOf clBoq.StorePageSettings0), New Elegant.Ui.MainForm.GetPageSettings(AddressOf clBoq.GetPageSettings0), True, Nothing)
                End If
                If clUserProfile.GetTabProfile("B", False).Visible Then
                    MainForm.AddPrintObject(My.Resources.Resources.ExpandedWBS, MatchingEstimate, Nothing, New Elegant.Ui.MainForm.GetWorkSheet(AddressOf clBoq.GetWorksheet1), New Elegant.Ui.MainForm.StorePageSettings(AddressOf clBoq.StorePageSettings1), New Elegant.Ui.MainForm.GetPageSettings(AddressOf clBoq.GetPageSettings1), True, Nothing)
                End If
                Dim OverheadWorkbook As IWorkbook = MatchingEstimate.GetOverheadWorkbook()
                Dim OverheadSheet As IWorksheet
                For Each OverheadSheet In OverheadWorkbook.Worksheets
                    If OverheadSheet.Visible = SheetVisibility.Visible AndAlso clUserProfile.GetSheetProfile(OverheadSheet, False).Visible Then
                        ' This name (prefix, then sheet name, then apostrophe) is exactly what
                        ' GetOverheadSheetCallback strips. Changing one format requires changing
                        ' the other.
                        MainForm.AddPrintObject(My.Resources.Resources.Overheadsheet & OverheadSheet.Name & "'", MatchingEstimate, Nothing, New Elegant.Ui.MainForm.GetWorkSheet(AddressOf GetOverheadSheetCallback), New Elegant.Ui.MainForm.StorePageSettings(AddressOf StorePageSettingsForOverhead), New Elegant.Ui.MainForm.GetPageSettings(AddressOf GetPageSettingsForOverhead), False, Nothing)
                    End If
                Next
                Select Case WhereAmI(False, False)
                    Case "A"
                        MainForm.SelectCurrentPrintObject(My.Resources.Resources.CondensedWBS)
                    Case "B"
                        ' Embedded worksheets are passed as the sheet object itself with no
                        ' callbacks. The active embedded sheet is then selected instead of the
                        ' expanded WBS entry.
                        If clBoq.IsEmbeddedWorkbook Then
                            For Each EmbeddedSheet As IWorksheet In clBoq.clEmbed.WorkBook.Worksheets
                                If EmbeddedSheet.Visible = SheetVisibility.Visible Then
                                    MainForm.AddPrintObject(My.Resources.Resources.InRowWorksheet & EmbeddedSheet.Name & "'", MatchingEstimate, EmbeddedSheet, Nothing, Nothing, Nothing, True, Nothing)
                                End If
                            Next
                            If clBoq.clEmbed.WorkBook.ActiveWorksheet IsNot Nothing Then
                                MainForm.SelectCurrentPrintObject(My.Resources.Resources.InRowWorksheet & clBoq.clEmbed.WorkBook.ActiveWorksheet.Name & "'")
                            End If
                        Else
                            MainForm.SelectCurrentPrintObject(My.Resources.Resources.ExpandedWBS)
                        End If
                    Case "M"
                        MainForm.AddPrintObject(My.Resources.Resources.ActiveMinutes, MatchingEstimate, Nothing, New Elegant.Ui.MainForm.GetWorkSheet(AddressOf clMinutes.GetWorkSheetCallBack), New Elegant.Ui.MainForm.StorePageSettings(AddressOf clMinutes.StorePageSettings), New Elegant.Ui.MainForm.GetPageSettings(AddressOf clMinutes.GetPageSettings), True, New Elegant.Ui.MainForm.AutoPreviewAllowed(AddressOf clMinutes.AutoPreviewAllowedCallback))
                        ' Works like the embedded BOQ branch, but the minutes entry itself is
                        ' always added first.
                        If clMinutes.IsEmbeddedWorkbook Then
                            For Each EmbeddedSheet As IWorksheet In clMinutes.clEmbed.WorkBook.Worksheets
                                If EmbeddedSheet.Visible = SheetVisibility.Visible Then
                                    MainForm.AddPrintObject(My.Resources.Resources.InRowWorksheet & EmbeddedSheet.Name & "'", MatchingEstimate, EmbeddedSheet, Nothing, Nothing, Nothing, True, Nothing)
                                End If
                            Next
                            If clMinutes.clEmbed.WorkBook.ActiveWorksheet IsNot Nothing Then
                                MainForm.SelectCurrentPrintObject(My.Resources.Resources.InRowWorksheet & clMinutes.clEmbed.WorkBook.ActiveWorksheet.Name & "'")
                            End If
                        Else
                            MainForm.SelectCurrentPrintObject(My.Resources.Resources.ActiveMinutes)
                        End If
                    Case "N"
                        MainForm.AddPrintObject(My.Resources.Resources.Nomenclatures, MatchingEstimate, Nothing, New Elegant.Ui.MainForm.GetWorkSheet(AddressOf clNomen.GetWorkSheetCallBack), New Elegant.Ui.MainForm.StorePageSettings(AddressOf clNomen.StorePageSettings), New Elegant.Ui.MainForm.GetPageSettings(AddressOf clNomen.GetPageSettings), True, Nothing)
                        MainForm.SelectCurrentPrintObject(My.Resources.Resources.Nomenclatures)
                    ' No overhead entry is added here, because they were added above. A matching
                    ' entry exists only if the active sheet passed the visibility and profile
                    ' filter there.
                    Case "O"
                        If wbViewOverhead.ActiveWorksheet IsNot Nothing Then
                            MainForm.SelectCurrentPrintObject(My.Resources.Resources.Overheadsheet & wbViewOverhead.ActiveWorksheet.Name & "'")
                        End If
                    Case "C2"
                        If clWBSMinutes IsNot Nothing Then
                            MainForm.AddPrintObject(My.Resources.Resources.BoQTasks, MatchingEstimate, Nothing, New Elegant.Ui.MainForm.GetWorkSheet(AddressOf clWBSMinutes.GetWorkSheetCallBack), New Elegant.Ui.MainForm.StorePageSettings(AddressOf clWBSMinutes.StorePageSettings), New Elegant.Ui.MainForm.GetPageSettings(AddressOf clWBSMinutes.GetPageSettings), True, Nothing)
                            MainForm.SelectCurrentPrintObject(My.Resources.Resources.BoQTasks)
                        End If
                    Case "P1", "PRC", "PR", "PSK"
                        MainForm.SelectCurrentPrintObject(My.Resources.Resources.Planner)
                    Case "P2"
                        If clGantt IsNot Nothing Then
                            MainForm.AddPrintObject(My.Resources.Resources.PlannerTasks, MatchingEstimate, Nothing, New Elegant.Ui.MainForm.GetWorkSheet(AddressOf clGantt.GetWorkSheetCallBack), New Elegant.Ui.MainForm.StorePageSettings(AddressOf clGantt.StorePageSettings), New Elegant.Ui.MainForm.GetPageSettings(AddressOf clGantt.GetPageSettings), True, Nothing)
                            MainForm.SelectCurrentPrintObject(My.Resources.Resources.PlannerTasks)
                        End If
                End Select
                ' The planner's own print objects are added after the tab-specific selection
                ' above.
                If clPlanner IsNot Nothing Then
                    clPlanner.AddPrintable()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Entry point for bringing the whole window in line with the selected tab. SetSplitterBusy
        ''' stays raised across every step and is restored in Finally, even if one step throws. The
        ''' tree and splitters are adapted before AdaptOverview, which then sets its own splitter
        ''' distance. AdaptPrintables runs after the layout steps and rebuilds the print list for
        ''' the current tab.
        ''' </summary>
        Friend Sub AdaptControlsToSelectedTab()
            Dim OldSplitterBusy As Boolean = SetSplitterBusy
            Try
                SetSplitterBusy = True
                AdaptTreeView()
                AdaptTreeviewSplitter()
                AdaptViewSplitter()
                AdaptZoomSlider()
                AdaptArticleManagers()
                AdaptContextMenuOfTree()
                AdaptOverview()
                AdaptStructureLabel()
                AdaptVerticalScrollbar()
                AdaptFormulaBar()
                AdaptPrintables()
                AdaptManagerButtons()
            Finally
                SetSplitterBusy = OldSplitterBusy
            End Try
        End Sub

    End Class

End Namespace
