' Holds the ribbon command handlers of a report and the constructors that build it. Each option
' handler turns the command's Data into a ReportSettings flag and usually then calls SaveProfile
' and ReFill, in that order. Handlers guarded by MDIChildHandler.AdaptRibbonBusy do nothing while
' that flag is True. Some options exclude each other: TakeAllRowsRegardlessTheirQuantities is
' refused or cleared whenever row sorting or either CoC option is on, and the two CoC options
' clear each other and force BOQ-structure ignoring and sorting on, after which AdaptRibbonDelayed
' is called. FirstRowInExpanded caches the row of the <START_REPORT> marker in the expanded
' worksheet, and the form-based constructors run NewInit before ReportSettings is built.
Option Strict Off
Option Explicit On
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Linq
Imports SpreadsheetGear
Imports SpreadsheetGear.Data
Imports SpreadsheetGear.Drawing
Imports SpreadsheetGear.Shapes
Imports SpreadsheetGear.Windows.Forms
Imports Elegant.Ui
Imports Microsoft.Office.Interop
Imports LorsaTro.Data
Imports MelneRia

Namespace Quick_Devis.NET
    Partial Public MustInherit Class clReports
        Inherits clReportsBase
        Implements ISpecialCommands

#Region "Declarations"

        ''' <summary>
        ''' Keyed by Command, so each command holds at most one Executed handler;
        ''' DataChangedHandlers below does the same for DataChanged handlers, and both start empty.
        ''' </summary>
        Private ExecuteHandlers As New Dictionary(Of Command, CommandExecutedEventHandler)
        Private DataChangedHandlers As New Dictionary(Of Command, CommandDataEventHandler)
        Private Subscribed As Boolean = False
        ''' <summary>
        ''' Set only by the file-based constructors: the form-based one stores it only for a
        ''' non-empty path, while the MultiReport-based one stores whatever path it receives, empty
        ''' included.
        ''' </summary>
        Private GivenProfileFile As String = ""
        ''' <summary>
        ''' Starts at ClassState.Idle for every constructor, since none of them assigns it.
        ''' </summary>
        Protected State As ClassState = ClassState.Idle
        Protected MaxCol As Integer = 0
        Protected ColumnWidthMode As Boolean = False
        ''' <summary>
        ''' -1 means the start row is not known yet; the FirstRowInExpanded getter returns any value
        ''' that is not positive as is, so it searches only after a positive row has been stored.
        ''' </summary>
        Private _FirstRowInExpanded As Integer = -1
        Friend InvalidProfile As Boolean = False
        ''' <summary>
        ''' Created with the instance by every constructor; WithEvents lets Handles clauses bind to
        ''' its events.
        ''' </summary>
        Protected WithEvents EngineTimer As New Timer()
        Private _ProcessingBusy As Boolean = False

        Private StoreIsBusy As Boolean = False
        Private FirstChanged As Boolean = False
        Private NextChanged As Boolean = False
        Private OptionChanged As Boolean = False
        Private BottomChanged As Boolean = False
        Private WBSBottomChanged As Boolean = False
        Private SelectingHeader As Boolean = False
        Private AllowColumnWidth As Boolean = False
        Protected WizardBusy As Boolean = False
        Private IsScrolling As Boolean = False

#End Region

#Region "Settings"

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportCurrenciesOnTotals_DataChanged
        ' Purpose   : Valid of report totals in currency
        '---------------------------------------------------------------------------------------
        '
        Private Sub ReportCurrenciesOnTotals_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)


            ' Changes made while MDIChildHandler.AdaptRibbonBusy is True are ignored, so only
            ' events raised outside that busy period update the settings; the same guard opens
            ' every DataChanged handler below.
            If Not MDIChildHandler.AdaptRibbonBusy Then

                ' Option Strict Off lets CBool convert the untyped Data late; a value it cannot
                ' convert throws InvalidCastException, which this handler does not catch.
                ReportSettings.ReportCurrenciesOnTotals = CBool(e.Command.Data)

                ' The flag is written to ReportSettings before SaveProfile and ReFill run, so both
                ' calls see the new value; most handlers below follow the same store, save, refill
                ' order.
                SaveProfile()
                ReFill()

            End If

        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportPricesPerUnit_DataChanged
        ' Purpose   : Valid of report prices per unit
        '---------------------------------------------------------------------------------------
        '
        Private Sub ReportPricesPerUnit_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)


            If Not MDIChildHandler.AdaptRibbonBusy Then

                ReportSettings.ReportPricesPerUnit = CBool(e.Command.Data)

                SaveProfile()
                ReFill()

            End If

        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportReferencesInColumnItem_DataChanged
        ' Purpose   : Valid of unit references in column item
        '---------------------------------------------------------------------------------------
        '
        Private Sub ReportReferencesInColumnItem_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)


            If Not MDIChildHandler.AdaptRibbonBusy Then

                ReportSettings.ReportReferencesInColumnItem = CBool(e.Command.Data)

                SaveProfile()
                ReFill()

            End If

        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : TakeAllRowsRegardlessTheirQuantities_DataChanged
        ' Purpose   : Valid of "Take all rows regardless theit quanitities"
        '---------------------------------------------------------------------------------------
        '
        Private Sub TakeAllRowsRegardlessTheirQuantities_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)


            If Not MDIChildHandler.AdaptRibbonBusy Then

                ' The new value is stored first and only then checked against the sorting options,
                ' so a refused change is briefly True in ReportSettings.
                ReportSettings.TakeAllRowsRegardlessTheirQuantities = CBool(e.Command.Data)

                If ReportSettings.TakeAllRowsRegardlessTheirQuantities Then

                    ' Any one of the three options is enough: for example, with
                    ' ReportSortAndGroupRows on and the other two off, ticking this option shows
                    ' the warning and is undone.
                    If ReportSettings.ReportCoCWithDatabase OrElse ReportSettings.ReportCoCWithTable OrElse ReportSettings.ReportSortAndGroupRows Then

                        MsgBox(My.Resources.Resources.CannotDisplayAllRowsSorted,
                           MsgBoxStyle.Exclamation, My.Resources.Resources.RowsAreSorted)

                        ' Reverting here and calling AdaptRibbonDelayed makes the ribbon show the
                        ' option unticked again.
                        ReportSettings.TakeAllRowsRegardlessTheirQuantities = False
                        AdaptRibbonDelayed()

                    End If

                End If

                ' Runs whether or not the change was refused, so a refused change is saved as
                ' False.
                SaveProfile()
                ReFill()

            End If

        End Sub


        '---------------------------------------------------------------------------------------
        ' Procedure : ReportNonSignificantZerosInReferences_DataChanged
        ' Purpose   : Valid of non significant  zeros in references
        '---------------------------------------------------------------------------------------
        '
        Private Sub ReportNonSignificantZerosInReferences_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)


            If Not MDIChildHandler.AdaptRibbonBusy Then

                ReportSettings.ReportNonSignificantZerosInReferences = CBool(e.Command.Data)

                MsgBox("Not supported so far!", MsgBoxStyle.Exclamation)


            End If

        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportGridLines_DataChanged
        ' Purpose   : Valid of display grid lines
        '---------------------------------------------------------------------------------------
        '
        Private Sub ReportGridLines_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)


            If Not MDIChildHandler.AdaptRibbonBusy Then

                ' Grid lines go straight to ShowGridlines; nothing is stored in ReportSettings and
                ' SaveProfile is not called, so this choice is not written to the profile here.
                ShowGridlines(CBool(e.Command.Data))

            End If

        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportColorGroups_DataChanged
        ' Purpose   : Valid of color lines of different groups
        '---------------------------------------------------------------------------------------
        '
        Private Sub ReportColorGroups_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)


            If Not MDIChildHandler.AdaptRibbonBusy Then

                ' Same store, save and refill sequence as the price and currency options above.
                ReportSettings.ReportColorGroups = CBool(e.Command.Data)

                SaveProfile()
                ReFill()

            End If

        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportColorBase_DataChanged
        ' Purpose   : Valid of colour lines of base items
        '---------------------------------------------------------------------------------------
        '
        Private Sub ReportColorBase_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)


            If Not MDIChildHandler.AdaptRibbonBusy Then

                ReportSettings.ReportColorBase = CBool(e.Command.Data)

                SaveProfile()
                ReFill()

            End If

        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportColorMakers_DataChanged
        ' Purpose   : Valid of colour lines of calculation makers
        '---------------------------------------------------------------------------------------
        '
        Private Sub ReportColorMakers_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)


            If Not MDIChildHandler.AdaptRibbonBusy Then

                ReportSettings.ReportColorMakers = CBool(e.Command.Data)

                SaveProfile()
                ReFill()

            End If

        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportNoHeadersInExport_DataChanged
        ' Purpose   : Valid of no header in exports
        '---------------------------------------------------------------------------------------
        '
        Private Sub ReportNoHeadersInExport_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)


            If Not MDIChildHandler.AdaptRibbonBusy Then

                ' Only SaveProfile runs; without a ReFill the displayed report is not rebuilt for
                ' this option.
                ReportSettings.ReportNoHeadersInExport = CBool(e.Command.Data)

                SaveProfile()

            End If

        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportCallOfContracts_Executed
        ' Purpose   : Edition of call of contract setup parameters
        '---------------------------------------------------------------------------------------
        '
        Private Sub ReportCallOfContracts_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)

            MsgBox("Not supported so far!", MsgBoxStyle.Exclamation)


        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportEditFamilyTable_Executed
        ' Purpose   : Edition of family table
        '---------------------------------------------------------------------------------------
        '
        Private Sub ReportEditFamilyTable_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)

            ' Any exception from the dialog or the copy is passed to Utility.MyError instead of
            ' leaving the handler.
            Try

                ' The dialog works on the shared TreeStructureSheet and the current bound and
                ' language; Using disposes it whether or not it returns OK.
                Using f As New frmEditTree(clPageBreak.TreeStructureSheet, ReportSettings.ReportTreeStructureBound, ReportSettings.ReportLanguage, False)
                If f.ShowDialog() = DialogResult.OK Then

                    ' The sheet is cleared before the paste so that cells outside the edited used
                    ' range do not survive from the previous table.
                    clPageBreak.TreeStructureSheet.Cells.ClearContents()
                    ' Copies the dialog's whole used range with PasteType.All to cell (0,0) of the
                    ' shared sheet, so the edited table always starts at its top-left cell.
                    f.ww.ActiveWorksheet.UsedRange.Copy(clPageBreak.TreeStructureSheet.Cells(0, 0), PasteType.All, PasteOperation.None, False, False)
                    ' The bound is taken from the dialog together with the cells, so SaveProfile
                    ' and ReFill below see a table and bound that match.
                    ReportSettings.ReportTreeStructureBound = f.TreeStructureBound

                    SaveProfile()
                    ReFill()

                End If
                End Using

            Catch ex As Exception

                Utility.MyError(ex, True)

            End Try

        End Sub


        '---------------------------------------------------------------------------------------
        ' Procedure : ReportMiscellaneous_Executed
        ' Purpose   : Edition of miscellaneous parameters
        '---------------------------------------------------------------------------------------
        '
        Private Sub ReportMiscellaneous_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)

            MsgBox("Not supported so far!", MsgBoxStyle.Exclamation)

        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportSubTotalsTitleColor_DataChanged
        ' Purpose   : Valid of sub totals title color
        '---------------------------------------------------------------------------------------
        '
        Private Sub ReportSubTotalsTitleColor_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)


            If Not MDIChildHandler.AdaptRibbonBusy Then

                ReportSettings.ReportSubTotalsTitleColor = CBool(e.Command.Data)

                SaveProfile()
                ReFill()


            End If

        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportDescriptionsOnSubTotals_DataChanged
        ' Purpose   : Valid of descriptions on sub totals
        '---------------------------------------------------------------------------------------
        '
        Private Sub ReportDescriptionsOnSubTotals_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)


            If Not MDIChildHandler.AdaptRibbonBusy Then

                ReportSettings.ReportDescriptionsOnSubTotals = CBool(e.Command.Data)

                SaveProfile()
                ReFill()

            End If

        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportIgnoreBOQStructure_DataChanged
        ' Purpose   : Valid of ignore BOQ structure
        '---------------------------------------------------------------------------------------
        '
        Private Sub ReportIgnoreBOQStructure_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)


            If Not MDIChildHandler.AdaptRibbonBusy Then

                ' The two CoC handlers below also force this option to True when they switch on.
                ReportSettings.ReportIgnoreBOQStructure = CBool(e.Command.Data)

                SaveProfile()
                ReFill()


            End If

        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportSortAndGroupRows_DataChanged
        ' Purpose   : Valid of sort and group rows
        '---------------------------------------------------------------------------------------
        '
        Private Sub ReportSortAndGroupRows_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)


            If Not MDIChildHandler.AdaptRibbonBusy Then

                ReportSettings.ReportSortAndGroupRows = CBool(e.Command.Data)

                ' Mirror of the rule in TakeAllRowsRegardlessTheirQuantities_DataChanged: sorting
                ' wins, so taking all rows is cleared silently here instead of refusing the sort.
                If ReportSettings.ReportSortAndGroupRows AndAlso ReportSettings.TakeAllRowsRegardlessTheirQuantities Then

                    ReportSettings.TakeAllRowsRegardlessTheirQuantities = False
                    AdaptRibbonDelayed()

                End If

                ' The message only informs; the setting is still saved and the report refilled in
                ' family-based IDIQ mode.
                If estimate.IdiqMode = QDAPI.Estimate.IdiqModeKind.iTypeFamily Then

                    MsgBox(My.Resources.Resources.NoEffectForFamilyBased, MsgBoxStyle.Information, My.Resources.Resources.General_Information)

                End If

                SaveProfile()
                ReFill()

            End If

        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportCoCWithDatabase_DataChanged
        '---------------------------------------------------------------------------------------
        '
        Private Sub ReportCoCWithDatabase_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)


            If Not MDIChildHandler.AdaptRibbonBusy Then

                ' Switching this option on sets four other flags below; switching it off leaves
                ' them as they are, so BOQ ignoring and sorting stay on.
                ReportSettings.ReportCoCWithDatabase = CBool(e.Command.Data)

                ' The two CoC sources exclude each other, and both need BOQ-structure ignoring and
                ' row sorting: for example, turning this on while CoCWithTable is True leaves
                ' CoCWithTable False, IgnoreBOQStructure True and SortAndGroupRows True.
                If ReportSettings.ReportCoCWithDatabase Then

                    ReportSettings.ReportCoCWithTable = False
                    ReportSettings.ReportIgnoreBOQStructure = True
                    ReportSettings.ReportSortAndGroupRows = True

                End If

                ' Taking all rows is cleared for the same reason as in
                ' ReportSortAndGroupRows_DataChanged, since sorting has just been forced on.
                If ReportSettings.ReportCoCWithDatabase Then

                    ReportSettings.TakeAllRowsRegardlessTheirQuantities = False

                End If

                ' Called even when the option was switched off, so the ribbon is always brought
                ' back in line with ReportSettings after this handler.
                AdaptRibbonDelayed()

                If estimate.IdiqMode = QDAPI.Estimate.IdiqModeKind.iTypeFamily Then

                    MsgBox(My.Resources.Resources.NoEffectForFamilyBased3, MsgBoxStyle.Information, My.Resources.Resources.General_Information)

                End If

                SaveProfile()
                ReFill()

            End If

        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportCoCWithTable_DataChanged
        '---------------------------------------------------------------------------------------
        '
        Private Sub ReportCoCWithTable_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)


            If Not MDIChildHandler.AdaptRibbonBusy Then

                ' Mirror of ReportCoCWithDatabase_DataChanged with the two CoC sources swapped:
                ' turning this on clears CoCWithDatabase and forces BOQ ignoring and sorting on.
                ReportSettings.ReportCoCWithTable = CBool(e.Command.Data)

                If ReportSettings.ReportCoCWithTable Then

                    ReportSettings.ReportCoCWithDatabase = False
                    ReportSettings.ReportIgnoreBOQStructure = True
                    ReportSettings.ReportSortAndGroupRows = True

                End If

                If ReportSettings.ReportCoCWithTable Then

                    ReportSettings.TakeAllRowsRegardlessTheirQuantities = False

                End If

                AdaptRibbonDelayed()


                If estimate.IdiqMode = QDAPI.Estimate.IdiqModeKind.iTypeFamily Then

                    MsgBox(My.Resources.Resources.NoEffectForFamilyBased3, MsgBoxStyle.Information, My.Resources.Resources.General_Information)

                End If

                SaveProfile()
                ReFill()


            End If

        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportPageBreakBeforeOptions_DataChanged
        ' Purpose   : Valid of ReportPageBreakBeforeOptions
        '---------------------------------------------------------------------------------------
        '
        Private Sub ReportPageBreakBeforeOptions_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)


            If Not MDIChildHandler.AdaptRibbonBusy Then

                ReportSettings.ReportPageBreakBeforeOptions = CBool(e.Command.Data)

                SaveProfile()
                ReFill()


            End If

        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportAccurateSellingPrices_DataChanged
        ' Purpose   : Valid of if accurate selling prices must be used
        '---------------------------------------------------------------------------------------
        '
        Private Sub ReportAccurateSellingPrices_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)


            If Not MDIChildHandler.AdaptRibbonBusy Then

                ReportSettings.ReportAccurateSellingPrices = CBool(e.Command.Data)

                SaveProfile()
                ReFill()

            End If


        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportSecurity_Executed
        ' Purpose   : Edition of report security parameters
        '---------------------------------------------------------------------------------------
        '
        Private Sub ReportSecurity_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)

            MsgBox("Not supported so far!", MsgBoxStyle.Exclamation)

        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportLockReport_DataChanged
        ' Purpose   : Edition of report locking parameters
        '---------------------------------------------------------------------------------------
        '
        Private Sub ReportLockReport_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)

            If Not MDIChildHandler.AdaptRibbonBusy Then

                ' The second argument passed here is True, while ReportAllowance_Executed passes
                ' the current ReportLocked value.
                Dim frmLock = New frmLockProfile(Me, True)
                If frmLock.ShowDialog() = DialogResult.OK Then
                    ' An immediate AdaptRibbon after OK, followed by AdaptRibbonDelayed in every
                    ' case, so the ribbon is refreshed even when the dialog is cancelled.
                    AdaptRibbon()
                End If
                frmLock.Dispose()
                AdaptRibbonDelayed()

            End If

        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportUnLockReport_DataChanged
        ' Purpose   : UnLocking of report locking parameters
        '---------------------------------------------------------------------------------------
        '
        Private Sub ReportUnLockReport_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)

            If Not MDIChildHandler.AdaptRibbonBusy Then

                ' Only a locked report is changed; an unlocked one still gets the delayed ribbon
                ' refresh below.
                If ReportSettings.ReportLocked Then

                    ReportSettings.ReportLocked = False

                    ' The unlocked state is shared with the other reports through
                    ' SynchronizeCommonSettings with ActionWhenChanged.None, and no SaveProfile or
                    ' ReFill runs here.
                    MultiReport.SynchronizeCommonSettings(Me.Guid, clMultiReports.ActionWhenChanged.None)
                    AdaptRibbon()

                End If

                AdaptRibbonDelayed()

            End If

        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportAllowance_Executed
        ' Purpose   : Allowance of locked profile
        '---------------------------------------------------------------------------------------
        '
        Private Sub ReportAllowance_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)

            ' Executed handlers have no AdaptRibbonBusy guard; the dialog receives the current
            ' lock state of the report.
            Dim frmLock = New frmLockProfile(Me, ReportSettings.ReportLocked)
            If frmLock.ShowDialog() = DialogResult.OK Then
                ' OK gets the immediate AdaptRibbon, and any other result gets AdaptRibbonDelayed
                ' instead.
                AdaptRibbon()
            Else
                AdaptRibbonDelayed()
            End If
            frmLock.Dispose()

        End Sub


#End Region

#Region "Display"

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportPart_DataChanged
        ' Purpose   : Part where next header sub total are applicable
        '---------------------------------------------------------------------------------------
        '
        Private Sub ReportPart_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)

            If Not MDIChildHandler.AdaptRibbonBusy Then
                ' Reports built by the MultiReport-based constructors below never assign
                ' frmEstimate, so for them the part selection is skipped here.
                If frmEstimate IsNot Nothing AndAlso MultiReport IsNot Nothing Then
                    ' The command's Data is read as the part's name and handed to
                    ' MultiReport.SelectPart.
                    MultiReport.SelectPart(CType(e.Command.Data, String))
                End If

            End If

        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportHeader_DataChanged
        ' Purpose   : First header display
        '---------------------------------------------------------------------------------------
        '
        Friend Sub ReportHeader_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)

            If Not MDIChildHandler.AdaptRibbonBusy Then

                ' Ticking selects the first header; unticking calls the same UnSelectHeader used
                ' by every header handler below, whichever header was selected.
                If CBool(e.Command.Data) Then

                    SelectHeader(EHeader.FirstHeader)

                Else

                    UnSelectHeader()

                End If

            End If

        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportPageHeader_DataChanged
        ' Purpose   : Next header, after a page break
        '---------------------------------------------------------------------------------------
        '
        Friend Sub ReportPageHeader_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)

            If Not MDIChildHandler.AdaptRibbonBusy Then

                If CBool(e.Command.Data) Then

                    ' Same pattern as ReportHeader_DataChanged, with EHeader.NextHeader.
                    SelectHeader(EHeader.NextHeader)

                Else

                    UnSelectHeader()

                End If

            End If

        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportOptionPage_DataChanged
        ' Purpose   : Option
        '---------------------------------------------------------------------------------------
        '
        Friend Sub ReportOptionPage_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)

            If Not MDIChildHandler.AdaptRibbonBusy Then

                If CBool(e.Command.Data) Then

                    ' Same pattern, with EHeader.OptionHeader.
                    SelectHeader(EHeader.OptionHeader)

                Else

                    UnSelectHeader()

                End If

            End If

        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportFooter_DataChanged
        ' Purpose   : Last header  display
        '---------------------------------------------------------------------------------------
        '
        Friend Sub ReportFooter_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)


            If Not MDIChildHandler.AdaptRibbonBusy Then

                If CBool(e.Command.Data) Then

                    ' Same pattern, with EHeader.BottomHeader.
                    SelectHeader(EHeader.BottomHeader)

                Else

                    UnSelectHeader()

                End If

            End If

        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportWBSBottom_DataChanged
        ' Purpose   : WBS Bottom Header display
        '---------------------------------------------------------------------------------------
        '
        Friend Sub ReportWBSBottom_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)

            If Not MDIChildHandler.AdaptRibbonBusy Then

                If CBool(e.Command.Data) Then

                    ' Same pattern, with EHeader.WBSBottomHeader.
                    SelectHeader(EHeader.WBSBottomHeader)

                Else

                    UnSelectHeader()

                End If

            End If

        End Sub


#End Region

#Region "Language"

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportSetLanguage_Executed
        ' Purpose   : Language selection
        '---------------------------------------------------------------------------------------
        '
        Private Sub ReportSetLanguage_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)

            ' The selector opens at the mouse cursor and starts on the report's current language;
            ' cancelling changes nothing.
            Dim f As New frmLanguageSelector(Cursor.Position, estimate)
            f.Language = ReportSettings.ReportLanguage
            If f.ShowDialog = DialogResult.OK Then

                ReportSettings.ReportLanguage = f.Language
                ' The language is also stored in the estimate as the global variable
                ' SYS_LANG_REPORT of type GVTEstimate.
                estimate.WriteGlobalVariable("SYS_LANG_REPORT",
                                             QDAPI.Estimate.EGlobalVarType.GVTEstimate,
                                             ReportSettings.ReportLanguage)

                ' Refill is asked for when the common settings are synchronised, unlike the None
                ' action used when unlocking.
                MultiReport.SynchronizeCommonSettings(Me.Guid, clMultiReports.ActionWhenChanged.Refill)

            End If
            f.Dispose()

        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : ReportAmountsInWords_Executed
        ' Purpose   : Edition of amounts in words parameters
        '---------------------------------------------------------------------------------------
        '
        Private Sub ReportAmountsInWords_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)

            MsgBox("Not supported so far!", MsgBoxStyle.Exclamation)

        End Sub


#End Region

#Region "Common reports routines"

        '---------------------------------------------------------------------------------------
        ' Procedure : FirstRowInExpanded
        ' Purpose   : Find begining of the report
        '---------------------------------------------------------------------------------------
        '
        Protected Property FirstRowInExpanded As Integer
            Get

                ' Checks only a cached positive row; with the starting value of -1 or a value of
                ' 0, the getter returns it without searching.
                If _FirstRowInExpanded > 0 And ExpandedWorksheet IsNot Nothing Then

                    ' Cells is zero-based, so column index 10 is the eleventh column; if the
                    ' marker is still at the cached row, no search is needed.
                    If ExpandedWorksheet.Cells(_FirstRowInExpanded, 10).Text = "<START_REPORT>" Then

                        FirstRowInExpanded = _FirstRowInExpanded
                        Return _FirstRowInExpanded

                    Else

                        ' Scans column index 10 from row index 10 to the last used row
                        ' (UsedRange.Row + RowCount - 1). For example, with a cached row of 25 and
                        ' the marker moved to row 30, the scan finds 30 and caches it.
                        For R = 10 To ExpandedWorksheet.UsedRange.Row + ExpandedWorksheet.UsedRange.RowCount - 1

                            If ExpandedWorksheet.Cells(R, 10).Text = "<START_REPORT>" Then

                                _FirstRowInExpanded = R
                                FirstRowInExpanded = _FirstRowInExpanded
                                Return _FirstRowInExpanded

                            End If

                        Next
                        ' When no marker is found, the old cached row is returned unchanged.
                        Return _FirstRowInExpanded
                    End If
                Else

                    Return _FirstRowInExpanded

                End If
            End Get
            Set(value As Integer)
                ' The setter only stores the value; the marker check happens on the next read.
                _FirstRowInExpanded = value
            End Set
        End Property

        '---------------------------------------------------------------------------------------
        ' Procedure : GetWorkbookWithFormulas
        ' Purpose   : Workbook of the report with its formulas
        '---------------------------------------------------------------------------------------
        '
        Protected Overrides Function GetWorkbookWithFormulas(ByRef UseXls As Boolean) As IWorkbook

            ' Delegates to GetExportWorkbook with fixed flags False and True; UseXls is passed
            ' ByRef, so a value set by GetExportWorkbook reaches the caller.
            Return GetExportWorkbook(False, True, UseXls)

        End Function


#End Region

#Region "Init"

        '---------------------------------------------------------------------------------------
        ' Procedure : NewInit
        ' Purpose   : Common part of initialisation
        '---------------------------------------------------------------------------------------
        '
        Private Sub NewInit(frmEstimate As frmEstimate, ByVal WantedReportType As clReportSettings.ReportTypes)

            ' Shared by the two form-based constructors; fills the fields from the form before
            ' those constructors build ReportSettings with Me.
            Me.frmEstimate = frmEstimate
            MultiReport = frmEstimate.clMultiReports

            estimate = frmEstimate.MatchingEstimate
            clUndo = frmEstimate.clUndo

            ' The view is built with every explorer, the designer and the edit commands switched
            ' off, and it is bound to the form's FormulaBar2.
            wbView = New MyWorkbookView
            With wbView
                .AllowChartExplorer = False
                .AllowEditCommands = False
                .AllowRangeExplorer = False
                .AllowShapeExplorer = False
                .AllowWorkbookDesigner = False
                .AllowWorkbookExplorer = False
                .ExtraColor = System.Drawing.Color.LightSteelBlue

                .FormulaBar = frmEstimate.FormulaBar2
                .BackgroundCalculation = False

                ' Any workbooks already open in the view's workbook set are closed, so the view
                ' starts empty.
                .ActiveWorkbookSet.Workbooks.Close()

            End With

            MyContextMenuMain = New frmContextMenuReportMain(Me)
            Me.WantedReportType = WantedReportType

            ' Runs last, after the form, estimate, view, context menu and WantedReportType have
            ' all been set.
            InitializeEventTables()

        End Sub

        '---------------------------------------------------------------------------------------
        ' Procedure : New
        ' Purpose   : Creation of an identity for this report (Smart constructor)
        '---------------------------------------------------------------------------------------
        '
        Friend Sub New(frmEstimate As frmEstimate, ByVal WantedReportType As clReportSettings.ReportTypes, ByVal ProfileFile As String)
            ' NewInit runs before ReportSettings is created, so the settings constructor gets a
            ' report whose estimate and form are already assigned.
            MyBase.New(frmEstimate.MyAPI)

            NewInit(frmEstimate, WantedReportType)

            ' An empty path builds settings from "" and leaves GivenProfileFile at its initial
            ' empty value.
            If ProfileFile = "" Then
                ReportSettings = New clReportSettings(frmEstimate, Me, WantedReportType, "", True)
            Else
                ReportSettings = New clReportSettings(frmEstimate, Me, WantedReportType, ProfileFile, True)
                GivenProfileFile = ProfileFile
            End If

        End Sub

        ''' <summary>
        ''' Same as the file-based constructor, but the profile comes from a byte array; Nothing is
        ''' treated like an empty path.
        ''' </summary>
        Friend Sub New(frmEstimate As frmEstimate, ByVal WantedReportType As clReportSettings.ReportTypes, ByVal ProfileBlob As Byte())
            MyBase.New(frmEstimate.MyAPI)

            NewInit(frmEstimate, WantedReportType)

            If ProfileBlob Is Nothing Then
                ReportSettings = New clReportSettings(frmEstimate, Me, WantedReportType, "", True)
            Else
                ReportSettings = New clReportSettings(frmEstimate, Me, WantedReportType, ProfileBlob, True, "")
                GivenProfileBlob = ProfileBlob
            End If

        End Sub

        ''' <summary>
        ''' No form is involved: NewInit is not called, so no context menu, undo object or
        ''' InitializeEventTables call is set up, and the report type is NotDefined until the
        ''' settings decide it.
        ''' </summary>
        Friend Sub New(MultiReport As clMultiReports, estimate As QDAPI.Estimate, ProfileFile As String, _
                       Optional ProfileInfo As Dictionary(Of String, Object) = Nothing)
            MyBase.New(estimate.MyAPI)

            Me.MultiReport = MultiReport
            Me.estimate = estimate

            GivenProfileFile = ProfileFile

            ' The optional ProfileInfo dictionary is passed through to the settings and may be
            ' Nothing.
            ReportSettings = New clReportSettings(estimate, Me, clReportSettings.ReportTypes.NotDefined, ProfileFile, ProfileInfo, True)

            ' The view only has background calculation switched off; its other options keep their
            ' defaults, unlike the view built by NewInit.
            wbView = New MyWorkbookView
            With wbView
                .BackgroundCalculation = False
            End With

        End Sub

        ''' <summary>
        ''' Blob-based twin of the constructor above; GivenProfileBlob is stored even when the array
        ''' is Nothing.
        ''' </summary>
        Friend Sub New(MultiReport As clMultiReports, estimate As QDAPI.Estimate, ProfileBlob As Byte(),
                       Optional ProfileInfo As Dictionary(Of String, Object) = Nothing)
            MyBase.New(estimate.MyAPI)

            Me.MultiReport = MultiReport
            Me.estimate = estimate

            GivenProfileBlob = ProfileBlob

            ReportSettings = New clReportSettings(estimate, Me, clReportSettings.ReportTypes.NotDefined, ProfileBlob, ProfileInfo, True, "")

            wbView = New MyWorkbookView
            With wbView
                .BackgroundCalculation = False
            End With

        End Sub

#End Region

    End Class

End Namespace
