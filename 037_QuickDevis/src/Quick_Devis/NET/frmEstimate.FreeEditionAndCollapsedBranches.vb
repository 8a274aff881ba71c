' Holds part of the estimate form: free-edition localization of the sheet of sales, restoring the
' collapsed state of tree branches, a small tree view with nodes tagged Base and Hat, and default
' estimate options. LocalizeSheetOfSalesForFreeEdition first writes sheet and column profiles
' through clUserProfile on every call. It then rewrites named ranges and button captions only when
' the language code saved in cell IV7 differs from the current interface language, using
' KeepNamingPartOnly to strip sheet prefixes from range names. Both collapse routines read a
' comma-separated branch list from the estimate's information and pass it to
' clBoq.CollapseBranches; CollapseBranchesAsBefore rebuilds the tree first.
' InitializeGlobalOptionsInDbase seeds a fixed set of option keys through
' MatchingEstimate.SetInformation.
Imports System.Net.Mail
Imports System.IO
Imports LorsaTro.WorkbookView.LorsaTroWorkbookViewShared
Imports LorsaTro.Common
Imports LorsaTro.WorkbookView

Namespace Quick_Devis.NET
    Partial Public Class frmEstimate
        Inherits System.Windows.Forms.Form
        Implements MelneRia.IEstimateOptions, QDAPI.IMacrosFrmEstimate, QDVUserAPI.IExecutionContextProvider

#Region "Free Version"
        ''' <summary>
        ''' Runs in two phases: it always writes the profile entries, but touches the workbook only
        ''' when its stored language tag is out of date, so reopening in the same language leaves
        ''' the sheet unchanged and unmarked.
        ''' </summary>
        Private Sub LocalizeSheetOfSalesForFreeEdition(ByRef SheetOfSales As SpreadsheetGear.IWorksheet)
            Dim PR As QDAPI.UserProfile.Profile
            ' One Profile instance is reused for every entry; each block resets all its fields, so
            ' a field left over from an earlier block cannot leak into the next one.
            PR = New QDAPI.UserProfile.Profile
            PR.TabID = "O"
            PR.SheetID1 = "SUMMARY"
            PR.SheetID2 = ""
            PR.SheetID3 = "NATIVE"
            PR.ColumnID1 = ""
            PR.ColumnID2 = ""
            PR.ColumnID3 = ""
            PR.Editable = False
            PR.Formatting = False
            PR.Visible = False
            PR.RowHandling = False
            ' Only this first entry is a sheet-level profile, with Editable, Visible and the other
            ' flags all False; every later block is a column-level entry.
            clUserProfile.SetSheetProfile(PR)
            ' Store is called after each block, so each group of profile settings is stored before
            ' the next block reuses the instance.
            clUserProfile.Store()

            PR.TabID = "O"
            PR.SheetID1 = "MATERIAL"
            PR.SheetID2 = "MATERIAL"
            PR.SheetID3 = ""
            PR.ColumnID1 = "Mnemonics"
            PR.ColumnID2 = ""
            PR.ColumnID3 = ""
            PR.Editable = True
            PR.Formatting = False
            PR.Visible = True
            PR.RowHandling = False
            clUserProfile.SetColumnProfile(PR)
            ' Only ColumnID1 changes between these calls, so each column in the group gets the
            ' same sheet IDs and flags as the Mnemonics entry above.
            PR.ColumnID1 = "Definition"
            clUserProfile.SetColumnProfile(PR)
            PR.ColumnID1 = "Negotiation"
            clUserProfile.SetColumnProfile(PR)
            clUserProfile.Store()

            PR.TabID = "O"
            PR.SheetID1 = "WORKFORCE"
            PR.SheetID2 = "WORKFORCE"
            PR.SheetID3 = ""
            PR.ColumnID1 = "Mnemonics"
            PR.ColumnID2 = ""
            PR.ColumnID3 = ""
            PR.Editable = True
            PR.Formatting = False
            PR.Visible = True
            PR.RowHandling = False
            ' The WORKFORCE groups get four columns (Mnemonics, Definition, Efficiency, Rates),
            ' where the MATERIAL groups get three, with Negotiation instead of Efficiency and
            ' Rates.
            clUserProfile.SetColumnProfile(PR)
            PR.ColumnID1 = "Definition"
            clUserProfile.SetColumnProfile(PR)
            PR.ColumnID1 = "Efficiency"
            clUserProfile.SetColumnProfile(PR)
            PR.ColumnID1 = "Rates"
            clUserProfile.SetColumnProfile(PR)
            clUserProfile.Store()

            PR.TabID = "O"
            ' This group repeats the MATERIAL columns with SheetID2 set to SUBCONTRACTINGMT
            ' instead of MATERIAL; the next group does the same for WORKFORCE with
            ' SUBCONTRACTINGWF.
            PR.SheetID1 = "MATERIAL"
            PR.SheetID2 = "SUBCONTRACTINGMT"
            PR.SheetID3 = ""
            PR.ColumnID1 = "Mnemonics"
            PR.ColumnID2 = ""
            PR.ColumnID3 = ""
            PR.Editable = True
            PR.Formatting = False
            PR.Visible = True
            PR.RowHandling = False
            clUserProfile.SetColumnProfile(PR)
            PR.ColumnID1 = "Definition"
            clUserProfile.SetColumnProfile(PR)
            PR.ColumnID1 = "Negotiation"
            clUserProfile.SetColumnProfile(PR)
            clUserProfile.Store()

            PR.TabID = "O"
            PR.SheetID1 = "WORKFORCE"
            PR.SheetID2 = "SUBCONTRACTINGWF"
            PR.SheetID3 = ""
            PR.ColumnID1 = "Mnemonics"
            PR.ColumnID2 = ""
            PR.ColumnID3 = ""
            PR.Editable = True
            PR.Formatting = False
            PR.Visible = True
            PR.RowHandling = False
            clUserProfile.SetColumnProfile(PR)
            PR.ColumnID1 = "Definition"
            clUserProfile.SetColumnProfile(PR)
            PR.ColumnID1 = "Efficiency"
            clUserProfile.SetColumnProfile(PR)
            PR.ColumnID1 = "Rates"
            clUserProfile.SetColumnProfile(PR)
            clUserProfile.Store()

            ' The CURRENCIES entry leaves SheetID2 empty and sets only the Mnemonics and
            ' Definition columns.
            PR.TabID = "O"
            PR.SheetID1 = "CURRENCIES"
            PR.SheetID2 = ""
            PR.SheetID3 = ""
            PR.ColumnID1 = "Mnemonics"
            PR.ColumnID2 = ""
            PR.ColumnID3 = ""
            PR.Editable = True
            PR.Formatting = False
            PR.Visible = True
            PR.RowHandling = False
            clUserProfile.SetColumnProfile(PR)
            PR.ColumnID1 = "Definition"
            clUserProfile.SetColumnProfile(PR)
            clUserProfile.Store()
            'Use a locked cell in order to store the language of the localized file 
            If SheetOfSales.Cells("IV7").Text <> MyAPI.CommonSettings.UserInterfaceLanguageCode Then
                ' Reached only when the text in IV7 differs from the interface language code; the
                ' sheet is unprotected so its names, shapes and the tag cell can be rewritten, and
                ' protection is restored after the tag is written.
                SheetOfSales.Unprotect("")
                ' Each workbook name on the sheet is compared case-insensitively: the sheet prefix
                ' is removed and both sides are lowercased, so "Sheet1!FREE_COST" matches the
                ' Free_Cost case. Names not in the list are left as they are.
                For Each RN As SpreadsheetGear.IName In SheetOfSales.Names
                    ' For example "Sales!Free_Unit" becomes "Free_Unit" and then "free_unit",
                    ' which selects the Free_Unit case below.
                    Dim FullName As String = KeepNamingPartOnly(RN.Name).ToLower
                    Select Case FullName
                        ' Each case assigns a localized resource string to RefersTo, replacing
                        ' what the name pointed to before.
                        Case "Free_AppliedFactor".ToLower
                            RN.RefersTo = My.Resources.Resources.FreeAppliedFactor
                        Case "Free_Cost".ToLower
                            RN.RefersTo = My.Resources.Resources.FreeCost
                        Case "Free_CostPerUnit".ToLower
                            RN.RefersTo = My.Resources.Resources.FreeCostperunit
                        Case "Free_Description".ToLower
                            RN.RefersTo = My.Resources.Resources.FreeDescription
                        Case "Free_Efficiency".ToLower
                            RN.RefersTo = My.Resources.Resources.FreeEfficiency
                        Case "Free_Item".ToLower
                            RN.RefersTo = My.Resources.Resources.FreeItem
                        Case "Free_Negotiation".ToLower
                            RN.RefersTo = My.Resources.Resources.FreeNegotiation
                        Case "Free_NetCost".ToLower
                            RN.RefersTo = My.Resources.Resources.FreeNetCost
                        Case "Free_Overhead".ToLower
                            RN.RefersTo = My.Resources.Resources.FreeOVERHEAD
                        Case "Free_PublicCost".ToLower
                            RN.RefersTo = My.Resources.Resources.FreePublicCost
                        Case "Free_Quantity".ToLower
                            RN.RefersTo = My.Resources.Resources.FreeQuantity
                        Case "Free_Rate".ToLower
                            RN.RefersTo = My.Resources.Resources.FreeRate
                        ' The lowercase "free_" spelling makes no difference here, because both
                        ' the case label and the incoming name are lowercased before comparison.
                        Case "free_RatesIn".ToLower
                            RN.RefersTo = My.Resources.Resources.FreeFreeRatesIn
                        Case "Free_Rebate".ToLower
                            RN.RefersTo = My.Resources.Resources.FreeRebate
                        Case "Free_RelativePercent".ToLower
                            RN.RefersTo = My.Resources.Resources.FreeRelativePercent
                        Case "Free_ResultingFactor".ToLower
                            RN.RefersTo = My.Resources.Resources.FreeResultingFactor
                        Case "Free_ResultingPercent".ToLower
                            RN.RefersTo = My.Resources.Resources.FreeResultingPercent
                        Case "Free_SellingFactor".ToLower
                            RN.RefersTo = My.Resources.Resources.FreeSellingFactor
                        Case "Free_SellingPrice".ToLower
                            RN.RefersTo = My.Resources.Resources.FreeSellingPrice
                        Case "FREE_SheetOfSales".ToLower
                            RN.RefersTo = My.Resources.Resources.FreeSheetOfSales
                        Case "Free_SpreadOn".ToLower
                            RN.RefersTo = My.Resources.Resources.FreeSpreadOn
                        Case "Free_Time".ToLower
                            RN.RefersTo = My.Resources.Resources.FreeTime
                        Case "Free_TotalCost".ToLower
                            RN.RefersTo = My.Resources.Resources.FreeTotalCost
                        Case "Free_TotalOverhead".ToLower
                            RN.RefersTo = My.Resources.Resources.FreeTOTALOVERHEAD
                        Case "Free_Unit".ToLower
                            RN.RefersTo = My.Resources.Resources.FreeUnit
                    End Select
                Next
                ' Only form-control buttons are considered, and a caption is replaced only when
                ' its lowercased text is exactly one of the English labels below.
                For Each SH As SpreadsheetGear.Shapes.IShape In SheetOfSales.Shapes
                    If SH.Type = SpreadsheetGear.Shapes.ShapeType.FormControl Then
                        If SH.FormControlType = SpreadsheetGear.Shapes.FormControlType.Button Then
                            ' Once a caption has been translated it no longer matches these
                            ' English labels, so later passes with another language leave it
                            ' unchanged.
                            Select Case SH.TextFrame.Characters.Text.ToLower
                                Case "use overhead"
                                    SH.TextFrame.Characters.Text = My.Resources.Resources.Free_UseOverhead
                                Case "show all rows"
                                    SH.TextFrame.Characters.Text = My.Resources.Resources.Free_ShowAllRows
                            End Select
                        End If
                    End If
                Next
                ' Writing the current language code into IV7 makes the test above false on the
                ' next call in the same language, so the rewrite runs once per language change.
                SheetOfSales.Cells("IV7").Value = MyAPI.CommonSettings.UserInterfaceLanguageCode
                SheetOfSales.Protect("")
                ' Flags the estimate as changed, because the workbook contents were modified.
                MatchingEstimate.MustBeSaved = True
            End If
        End Sub
#End Region

        ''' <summary>
        ''' Returns the part of a workbook name after the first "!", or the whole name if there is
        ''' none. For example "Sheet1!Free_Cost" gives "Free_Cost", and "Free_Cost" is returned
        ''' unchanged.
        ''' </summary>
        Private Function KeepNamingPartOnly(FullName As String) As String
            If InStr(FullName, "!") > 0 Then
                ' InStr is 1-based, so Mid from the index after "!" starts at the first character
                ' of the name itself.
                KeepNamingPartOnly = Mid(FullName, InStr(FullName, "!") + 1)
            Else
                KeepNamingPartOnly = FullName
            End If
        End Function

        ''' <summary>
        ''' Restores the main tree's collapsed branches from the "CollapsedBranches" text saved with
        ''' the estimate, rebuilding the tree view before collapsing the BoQ branches.
        ''' </summary>
        Friend Sub CollapseBranchesAsBefore()
            'Collapse or expand branches that were collapsed or expanded when the estimate was closed
            Dim Branches As String = ""
            ' Any failure while reading the saved text is ignored and Branches stays empty.
            ' Splitting an empty string then gives a list with one empty entry rather than an
            ' empty list.
            Try
                Branches = MatchingEstimate.GetInformationText("CollapsedBranches", False)
            Catch ex As Exception

            End Try
            'Collapse branches that were collapsed
            Dim BranchesList As List(Of String) = Branches.Split(","c).ToList
            ' The waiting bar wraps the rebuild, which can take time on large estimates;
            ' StopProcess is called once both the repaint and the collapse have finished.
            QDAPI.clGuiWrapper.MainWaitingBar.StartProcess(My.Resources.Resources.BuildTree, 100, True, False)
            ' The task key passed for selection is "001" right-padded with zeros to 24 characters,
            ' that is "001" followed by 21 zeros. The branch list is also passed so the repaint
            ' can take it into account.
            RepaintTreeViewAndSelectTask("001".PadRight(24, "0"c), MatchingEstimate.AutoNumbering, BranchesList)
            Me.clBoq.CollapseBranches(BranchesList)
            QDAPI.clGuiWrapper.MainWaitingBar.StopProcess()
        End Sub

        ''' <summary>
        ''' Same as CollapseBranchesAsBefore, but reads the "CollapsedTreeview3Branches" text and
        ''' only collapses the BoQ branches, without repainting the tree or showing a waiting bar.
        ''' </summary>
        Friend Sub CollapseTreeview3BranchesAsBefore()
            'Collapse or expand branches that were collapsed or expanded when the estimate was closed
            Dim Branches As String = ""
            ' A read failure is swallowed here as well, leaving a single empty entry in the list
            ' passed on.
            Try
                Branches = MatchingEstimate.GetInformationText("CollapsedTreeview3Branches", False)
            Catch ex As Exception

            End Try
            'Collapse branches that were collapsed
            Dim BranchesList As List(Of String) = Branches.Split(","c).ToList
            Me.clBoq.CollapseBranches(BranchesList)
        End Sub

        ''' <summary>
        ''' Rebuilds the given tree view with up to two root nodes and sizes the control to fit
        ''' them: 36 pixels high for two nodes, 22 for one, and 0 when there are none.
        ''' </summary>
        Friend Sub ViewTreeView2(TreeView As TreeView)
            With TreeView
                .ImageList = Me.ImageList1
                ' Clearing first makes repeated calls rebuild the nodes instead of adding
                ' duplicates.
                .Nodes.Clear()
                ' The database node uses image 1 when unselected and image 0 when selected; the
                ' Hat node below uses images 3 and 2.
                If MatchingEstimate.DatabaseOfEstimate = True Then
                    Dim RootNode As TreeNode = .Nodes.Add(My.Resources.Resources.Estimate_Database)
                    RootNode.Tag = "Base"
                    RootNode.ImageIndex = 1
                    RootNode.SelectedImageIndex = 0
                End If

                If MatchingEstimate.Hat = True Then
                    Dim RootNode As TreeNode = .Nodes.Add(My.Resources.Resources.Estimate_Overhead)
                    RootNode.Tag = "Hat"
                    RootNode.ImageIndex = 3
                    RootNode.SelectedImageIndex = 2
                End If

                ' With both nodes present, the control is moved and given the taller height, then
                ' the routine exits so the single-node branch below cannot shrink it back to 22.
                If MatchingEstimate.DatabaseOfEstimate = True AndAlso
                    MatchingEstimate.Hat = True Then
                    .Location = New Point(0, 16)
                    .Height = 36
                    Exit Sub
                End If

                If MatchingEstimate.DatabaseOfEstimate = True Or
                    MatchingEstimate.Hat = True Then
                    .Location = New Point(0, 16)
                    .Height = 22
                Else
                    ' With neither node the height drops to 0 and Location is left unchanged.
                    .Height = 0
                End If

            End With

        End Sub

#Region "Initialize Options"
        ''' <summary>
        ''' Writes the default value for each option key, passing the value as a number and, where
        ''' the option needs text, as a string. Values of -1 and 0 match VB's integer forms of True
        ''' and False.
        ''' </summary>
        Friend Sub InitializeGlobalOptionsInDbase()

            ' The trailing False, True arguments are the same on every call in this routine.
            MatchingEstimate.SetInformation("BoQFreezePanes", -1, "", False, True)
            MatchingEstimate.SetInformation("BoQSplitColumns", 0, "", False, True)
            MatchingEstimate.SetInformation("BoQGridlines", -1, "", False, True)

            ' Colors are stored as ARGB integers from ToArgb, so a color can be rebuilt from the
            ' stored number.
            MatchingEstimate.SetInformation("BoQHeaderColor", System.Drawing.Color.LightGray.ToArgb, "", False, True)
            MatchingEstimate.SetInformation("BoQPriceColor", System.Drawing.Color.LightYellow.ToArgb, "", False, True)
            MatchingEstimate.SetInformation("BoQSpacing", 4, "", False, True)
            MatchingEstimate.SetInformation("BoQZoomA", 100, "", False, True)
            MatchingEstimate.SetInformation("BoQZoomB", 100, "", False, True)

            MatchingEstimate.SetInformation("BoQFonts", 0, "", False, True)
            MatchingEstimate.SetInformation("BoQFontsRows", 0, "", False, True)

            MatchingEstimate.SetInformation("BoQColumnWidth0", 0, "", False, True)
            MatchingEstimate.SetInformation("BoQColumnWidth1", 0, "", False, True)
            MatchingEstimate.SetInformation("BoQColumnHidden0", 0, "", False, True)

            MatchingEstimate.SetInformation("BoQFontsMinuteMode", 0, "", False, True)
            MatchingEstimate.SetInformation("BoQCollapsedCols", 0, "", False, True)
            MatchingEstimate.SetInformation("BoQShowColsWhenCollapsed", 0, "", False, True)

            MatchingEstimate.SetInformation("ShowDescription", 0, "", False, True)

            MatchingEstimate.SetInformation("MinutesFontSize", 11, "", False, True)
            MatchingEstimate.SetInformation("MinutesFreezePanes", 0, "", False, True)
            MatchingEstimate.SetInformation("MinutesSplitColumns", 1, "", False, True)
            MatchingEstimate.SetInformation("MinutesGridlines", -1, "", False, True)
            MatchingEstimate.SetInformation("MinutesShowAll", 0, "", False, True)
            MatchingEstimate.SetInformation("MinutesShowFirstRow", -1, "", False, True)
            MatchingEstimate.SetInformation("MinutesShowTotal", -1, "", False, True)
            ' This default copies the current BackColor of a tab page on the form; the
            ' Nomenclatures, Gantt and WBSMinutes task colors below do the same with other
            ' controls.
            MatchingEstimate.SetInformation("MinutesTaskColor", TabPage3.BackColor.ToArgb, "", False, True)
            MatchingEstimate.SetInformation("MinutesZoom", 100, "", False, True)
            MatchingEstimate.SetInformation("MinutesGrouped", 0, "", False, True)

            MatchingEstimate.SetInformation("MinutesBottomHeight", 160, "", False, True)
            MatchingEstimate.SetInformation("NomenclaturesBottomHeight", 160, "", False, True)
            MatchingEstimate.SetInformation("WBSMinutesBottomHeight", 160, "", False, True)
            MatchingEstimate.SetInformation("GanttBottomHeight", 160, "", False, True)

            ' For font names the numeric value is 0 and the name travels in the text argument;
            ' NomenclaturesGroupBy and TaxLabel use the same pattern.
            MatchingEstimate.SetInformation("MinutesFontName", 0, "Calibri", False, True)

            MatchingEstimate.SetInformation("NomenclaturesFontSize", 11, "", False, True)
            MatchingEstimate.SetInformation("NomenclaturesFreezePanes", 0, "", False, True)
            MatchingEstimate.SetInformation("NomenclaturesSplitColumns", 1, "", False, True)
            MatchingEstimate.SetInformation("NomenclaturesGridlines", -1, "", False, True)
            MatchingEstimate.SetInformation("NomenclaturesTaskColor", TabPage4.BackColor.ToArgb, "", False, True)
            MatchingEstimate.SetInformation("NomenclaturesZoom", 100, "", False, True)
            MatchingEstimate.SetInformation("NomenclaturesFilter1", 3, "", False, True)
            MatchingEstimate.SetInformation("NomenclaturesMode", 3, "", False, True)
            MatchingEstimate.SetInformation("NomenclaturesIncludeHat", 0, "", False, True)

            MatchingEstimate.SetInformation("NomenclaturesFontName", 0, "Calibri", False, True)
            MatchingEstimate.SetInformation("NomenclaturesGroupBy", 0, "Manufacturer", False, True)
            MatchingEstimate.SetInformation("NomenclaturesSortBy", 0, "", False, True)

            MatchingEstimate.SetInformation("GanttFontSize", 11, "", False, True)
            MatchingEstimate.SetInformation("GanttFreezePanes", 0, "", False, True)
            MatchingEstimate.SetInformation("GanttSplitColumns", 1, "", False, True)
            MatchingEstimate.SetInformation("GanttGridlines", -1, "", False, True)
            MatchingEstimate.SetInformation("GanttTaskColor", TabRightPlannerMinutes.BackColor.ToArgb, "", False, True)
            MatchingEstimate.SetInformation("GanttZoom", 100, "", False, True)
            MatchingEstimate.SetInformation("GanttFilter1", 8, "", False, True)

            MatchingEstimate.SetInformation("GanttFontName", 0, "Calibri", False, True)

            MatchingEstimate.SetInformation("WBSMinutesFontSize", 11, "", False, True)
            MatchingEstimate.SetInformation("WBSMinutesFreezePanes", 0, "", False, True)
            MatchingEstimate.SetInformation("WBSMinutesSplitColumns", 1, "", False, True)
            MatchingEstimate.SetInformation("WBSMinutesGridlines", -1, "", False, True)
            MatchingEstimate.SetInformation("WBSMinutesTaskColor", TabLeftMinutes.BackColor.ToArgb, "", False, True)
            MatchingEstimate.SetInformation("WBSMinutesZoom", 100, "", False, True)
            MatchingEstimate.SetInformation("WBSMinutesFilter1", 8, "", False, True)
            MatchingEstimate.SetInformation("WBSMinutesFontName", 0, "Calibri", False, True)

            MatchingEstimate.SetInformation("PricesAlignment", 3, "", False, True)
            MatchingEstimate.SetInformation("QuantitiesAlignment", 2, "", False, True)
            MatchingEstimate.SetInformation("QuantitiesAutoAdjust", -1, "", False, True)
            MatchingEstimate.SetInformation("QuantitiesDecimals", 2, "", False, True)
            MatchingEstimate.SetInformation("QuantitiesRounding", 6, "", False, True)

            MatchingEstimate.SetInformation("VATEnabled", 0, "", False, True)
            MatchingEstimate.SetInformation("VATRate", 21, "", False, True)
            ' The tax label default comes from a localized resource, so its text depends on the
            ' interface language when the defaults are written.
            MatchingEstimate.SetInformation("TaxLabel", 0, My.Resources.Resources.BoQXLS_VAT, False, True)
            MatchingEstimate.SetInformation("FreeAreaSize", 1, "", False, True)

            MatchingEstimate.SetInformation("CustomColorBackground", 0, "", False, True)
            MatchingEstimate.SetInformation("CustomColorForeground", 0, "", False, True)

            MatchingEstimate.SetInformation("Feature_Grouping", 0, "", False, True)

            MatchingEstimate.SetInformation("FastOpenDbases", 0, "", False, True)

            MatchingEstimate.SetInformation("InsertAsSet", -1, "", False, True)
            MatchingEstimate.SetInformation("MarkImportedGroup", -1, "", False, True)
            MatchingEstimate.SetInformation("InsertGroupTitle", -1, "", False, True)
            MatchingEstimate.SetInformation("InsertSubGroupTitle", -1, "", False, True)
            MatchingEstimate.SetInformation("BlankRowsBetweenSets", 0, "", False, True)

            MatchingEstimate.SetInformation("QuantityEnabled", -1, "", False, True)
            MatchingEstimate.SetInformation("AllInParentEnabled", 0, "", False, True)
            MatchingEstimate.SetInformation("ForcedEnabled", -1, "", False, True)
            MatchingEstimate.SetInformation("OnlyOwned", -1, "", False, True)
            MatchingEstimate.SetInformation("ShareBranches", -1, "", False, True)
            MatchingEstimate.SetInformation("SubtasksEnabled", -1, "", False, True)
            MatchingEstimate.SetInformation("CanEditDbOfEstimate", -1, "", False, True)
            MatchingEstimate.SetInformation("WordDocumentEnabled", -1, "", False, True)
            MatchingEstimate.SetInformation("WorkbookEnabled", -1, "", False, True)
            MatchingEstimate.SetInformation("ConsolidatedEstimate", 0, "", False, True)
            MatchingEstimate.SetInformation("PlannerEditingEnabled", -1, "", False, True)

            ' CreationDate is seeded with -1 and CreationComment with 0, the same numeric defaults
            ' used for the other options.
            MatchingEstimate.SetInformation("CreationDate", -1, "", False, True)
            MatchingEstimate.SetInformation("CreationComment", 0, "", False, True)

            ' ValidUser is the last default written, with a value of 0.
            MatchingEstimate.SetInformation("ValidUser", 0, "", False, True)
        End Sub
#End Region


    End Class

End Namespace
