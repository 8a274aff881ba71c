' Loads the estimate form's global options: it fills two lookup tables of fallback defaults
' (numbers and text), then reads every option from the matching estimate's information store into
' the form's fields. GetGlobalOptionValue and GetGlobalOptionText try the estimate first. If that
' read throws, they take the table default and write it back to the estimate, so the next read
' finds a stored entry. Because of that fallback, both tables must be filled before any option is
' read, which is why the defaults come first in InitializeGlobalOptions. A separate property and
' method track, through a stored flag, whether settings were already loaded into a non-transparent
' estimate.
Imports PdfLibrary
Imports QDAPI
Imports QDAPI.Estimate
Imports QDAPI.Engine
Imports QDAPI.Analytics
Imports QdvMsProject
Imports QDVUserAPI
Imports Ixdaza.DynamicCompilation

Imports System.Drawing.Printing
Imports PrintAPI
Imports Ixdaza.CommonApi
Imports Ixdaza
Imports Qdv.Editor.Interop
Imports Qdv.Editor
Imports Ixdaza.Macro
Imports MelneRia

Imports SpreadsheetGear

Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Inherits Form
    Implements IEstimateOptions, IMacrosFrmEstimate, IExecutionContextProvider

#Region "Variables"
    'These declarations work for setting default values only

    Friend Sub InitializeGlobalOptions()
        ' Clearing both tables first lets InitializeGlobalOptions run more than once; otherwise
        ' the Add calls below would fail on keys already present.
        DefaultGlobalOptionValues.Clear()
        DefaultGlobalOptionText.Clear()

        ' Keys are upper-cased because the getters look defaults up with UCase(Label), so a label
        ' in any casing finds its default. Boolean options are stored as -1 for True and 0 for
        ' False, VB's numeric form of a Boolean; the readers below turn them back with Not (x =
        ' 0), so any nonzero value reads as True.
        DefaultGlobalOptionValues.Add(("BoQFreezePanes").ToUpper, -1)
        DefaultGlobalOptionValues.Add(("BoQSplitColumns").ToUpper, 0)
        ' Colors are kept as ARGB integers through ToArgb so they fit the numeric store next to
        ' the other values.
        DefaultGlobalOptionValues.Add(("BoQHeaderColor").ToUpper, Drawing.Color.LightGray.ToArgb)
        DefaultGlobalOptionValues.Add(("BoQPriceColor").ToUpper, Drawing.Color.Yellow.ToArgb)
        DefaultGlobalOptionValues.Add(("BoQSpacing").ToUpper, 4)
        DefaultGlobalOptionValues.Add(("BoQZoomA").ToUpper, 100)
        DefaultGlobalOptionValues.Add(("BoQZoomB").ToUpper, 100)
        ' An empty default means "nothing saved yet"; code that reads these layout strings gets ""
        ' on a first load.
        DefaultGlobalOptionText.Add(("BoQFonts").ToUpper, "")
        DefaultGlobalOptionText.Add(("BoQFontsRows").ToUpper, "")
        DefaultGlobalOptionText.Add(("BoQColumnWidth0").ToUpper, "")
        DefaultGlobalOptionText.Add(("BoQColumnWidth1").ToUpper, "")
        DefaultGlobalOptionText.Add(("BoQColumnHidden0").ToUpper, "")
        DefaultGlobalOptionText.Add(("BoQCollapsedCols").ToUpper, "")
        DefaultGlobalOptionText.Add(("BoQShowColsWhenCollapsed").ToUpper, "")
        DefaultGlobalOptionValues.Add(("BoQGridlines").ToUpper, -1)
        DefaultGlobalOptionValues.Add(("BoQFontsMinuteMode").ToUpper, 0)
        DefaultGlobalOptionValues.Add(("ShowDescription").ToUpper, 0)

        DefaultGlobalOptionValues.Add(("MinutesFontSize").ToUpper, 11)
        DefaultGlobalOptionValues.Add(("MinutesFreezePanes").ToUpper, 0)
        DefaultGlobalOptionValues.Add(("MinutesSplitColumns").ToUpper, 1)
        DefaultGlobalOptionValues.Add(("MinutesGridlines").ToUpper, -1)
        DefaultGlobalOptionValues.Add(("MinutesShowAll").ToUpper, 0)
        DefaultGlobalOptionValues.Add(("MinutesShowFirstRow").ToUpper, -1)
        DefaultGlobalOptionValues.Add(("MinutesShowTotal").ToUpper, -1)
        DefaultGlobalOptionValues.Add(("MinutesTaskColor").ToUpper, Drawing.Color.LightGreen.ToArgb)
        DefaultGlobalOptionValues.Add(("MinutesZoom").ToUpper, 100)
        DefaultGlobalOptionValues.Add(("MinutesGrouped").ToUpper, 0)

        ' Every bottom-pane height starts at 160, and each is read back below with the profile
        ' flag set to True.
        DefaultGlobalOptionValues.Add(("MinutesBottomHeight").ToUpper, 160)
        DefaultGlobalOptionValues.Add(("NomenclaturesBottomHeight").ToUpper, 160)
        DefaultGlobalOptionValues.Add(("WBSMinutesBottomHeight").ToUpper, 160)
        DefaultGlobalOptionValues.Add(("GanttBottomHeight").ToUpper, 160)

        DefaultGlobalOptionText.Add(("MinutesFontName").ToUpper, "Calibri")
        DefaultGlobalOptionValues.Add(("NomenclaturesFontSize").ToUpper, 11)
        DefaultGlobalOptionValues.Add(("NomenclaturesFreezePanes").ToUpper, 0)
        DefaultGlobalOptionValues.Add(("NomenclaturesSplitColumns").ToUpper, 1)
        DefaultGlobalOptionValues.Add(("NomenclaturesGridlines").ToUpper, -1)
        DefaultGlobalOptionValues.Add(("NomenclaturesTaskColor").ToUpper, Drawing.Color.LightGreen.ToArgb)
        DefaultGlobalOptionValues.Add(("NomenclaturesZoom").ToUpper, 100)
        ' Enum defaults are stored as their underlying numbers and come back as Doubles from
        ' GetGlobalOptionValue.
        DefaultGlobalOptionValues.Add(("NomenclaturesFilter1").ToUpper, NomenFilterIDs.FilterOnArts)
        DefaultGlobalOptionValues.Add(("NomenclaturesMode").ToUpper, NomenModeIds.NoGrouping)
        DefaultGlobalOptionValues.Add(("NomenclaturesIncludeHat").ToUpper, 0)
        DefaultGlobalOptionText.Add(("NomenclaturesFontName").ToUpper, "Calibri")
        DefaultGlobalOptionText.Add(("NomenclaturesGroupBy").ToUpper, "Manufacturer")
        DefaultGlobalOptionText.Add(("NomenclaturesSortBy").ToUpper, "")

        DefaultGlobalOptionValues.Add(("GanttFontSize").ToUpper, 11)
        DefaultGlobalOptionValues.Add(("GanttFreezePanes").ToUpper, 0)
        DefaultGlobalOptionValues.Add(("GanttSplitColumns").ToUpper, 1)
        DefaultGlobalOptionValues.Add(("GanttGridlines").ToUpper, -1)
        DefaultGlobalOptionValues.Add(("GanttTaskColor").ToUpper, Drawing.Color.LightGreen.ToArgb)
        DefaultGlobalOptionValues.Add(("GanttZoom").ToUpper, 100)
        DefaultGlobalOptionValues.Add(("GanttFilter1").ToUpper, NomenFilterIDs.FilterOnWbs)
        DefaultGlobalOptionText.Add(("GanttFontName").ToUpper, "Calibri")

        DefaultGlobalOptionValues.Add(("WBSMinutesFontSize").ToUpper, 11)
        DefaultGlobalOptionValues.Add(("WBSMinutesFreezePanes").ToUpper, 0)
        DefaultGlobalOptionValues.Add(("WBSMinutesSplitColumns").ToUpper, 1)
        DefaultGlobalOptionValues.Add(("WBSMinutesGridlines").ToUpper, -1)
        DefaultGlobalOptionValues.Add(("WBSMinutesTaskColor").ToUpper, Drawing.Color.LightGreen.ToArgb)
        DefaultGlobalOptionValues.Add(("WBSMinutesZoom").ToUpper, 100)
        DefaultGlobalOptionValues.Add(("WBSMinutesFilter1").ToUpper, NomenFilterIDs.FilterOnWbs)
        DefaultGlobalOptionText.Add(("WBSMinutesFontName").ToUpper, "Calibri")

        DefaultGlobalOptionValues.Add(("PricesAlignment").ToUpper, ColumnHalign.Center)
        DefaultGlobalOptionValues.Add(("QuantitiesAlignment").ToUpper, ColumnHalign.Right)
        DefaultGlobalOptionValues.Add(("QuantitiesAutoAdjust").ToUpper, -1)
        DefaultGlobalOptionValues.Add(("QuantitiesDecimals").ToUpper, 2)
        DefaultGlobalOptionValues.Add(("QuantitiesRounding").ToUpper, 6)
        DefaultGlobalOptionValues.Add(("VATEnabled").ToUpper, 0)
        DefaultGlobalOptionValues.Add(("VATRate").ToUpper, 21)
        ' The tax label default comes from a localized resource; the label is later reduced to one
        ' language for TaxLabelSmall.
        DefaultGlobalOptionText.Add(("TaxLabel").ToUpper, My.Resources.BoQXLS_VAT)

        DefaultGlobalOptionValues.Add(("FreeAreaSize").ToUpper, 1)

        DefaultGlobalOptionText.Add(("CustomColorBackground").ToUpper, "")
        DefaultGlobalOptionText.Add(("CustomColorForeground").ToUpper, "")

        DefaultGlobalOptionValues.Add(("Feature_Grouping").ToUpper, 0)
        ' FastOpenDbases is saved as a single "|"-separated string and split into a list when
        ' loaded.
        DefaultGlobalOptionText.Add(("FastOpenDbases").ToUpper, "")
        DefaultGlobalOptionValues.Add(("InsertAsSet").ToUpper, -1)
        DefaultGlobalOptionValues.Add(("MarkImportedGroup").ToUpper, -1)
        DefaultGlobalOptionValues.Add(("InsertGroupTitle").ToUpper, -1)
        DefaultGlobalOptionValues.Add(("InsertSubGroupTitle").ToUpper, -1)
        DefaultGlobalOptionValues.Add(("BlankRowsBetweenSets").ToUpper, 0)

        DefaultGlobalOptionText.Add(("UpdateFields").ToUpper, "")
        DefaultGlobalOptionText.Add(("MatchingFields").ToUpper, "")
        DefaultGlobalOptionText.Add(("UpdateAlsoFields").ToUpper, "")
        DefaultGlobalOptionText.Add(("UpdateFieldsCtrlK").ToUpper, "")
        DefaultGlobalOptionText.Add(("MatchingFieldsCtrlK").ToUpper, "")
        DefaultGlobalOptionText.Add(("UpdateAlsoFieldsCtrlK").ToUpper, "")

        DefaultGlobalOptionValues.Add(("QuantityEnabled").ToUpper, -1)
        DefaultGlobalOptionValues.Add(("AllInParentEnabled").ToUpper, 0)
        DefaultGlobalOptionValues.Add(("ForcedEnabled").ToUpper, -1)
        DefaultGlobalOptionValues.Add(("OnlyOwned").ToUpper, -1)
        DefaultGlobalOptionValues.Add(("ShareBranches").ToUpper, -1)
        DefaultGlobalOptionValues.Add(("CanEditDbOfEstimate").ToUpper, 0)
        DefaultGlobalOptionValues.Add(("SubtasksEnabled").ToUpper, -1)
        DefaultGlobalOptionValues.Add(("WordDocumentEnabled").ToUpper, -1)
        DefaultGlobalOptionValues.Add(("WorkbookEnabled").ToUpper, -1)
        DefaultGlobalOptionValues.Add(("ConsolidatedEstimate").ToUpper, 0)
        DefaultGlobalOptionValues.Add(("PlannerEditingEnabled").ToUpper, -1)
        ' The creation date is stored as an OLE Automation date number. The default -1 converts,
        ' through Date.FromOADate, to the day before that format's zero date.
        DefaultGlobalOptionValues.Add(("CreationDate").ToUpper, -1)
        DefaultGlobalOptionText.Add(("CreationComment").ToUpper, "")
        DefaultGlobalOptionText.Add(("ValidUser").ToUpper, "")

        DefaultGlobalOptionValues.Add(("ShowColorMarks").ToUpper, -1)

        ' The tree-binding default is an index-field member of the database API, stored as its
        ' numeric value.
        DefaultGlobalOptionValues.Add(("DbaseTreeBound").ToUpper, QDAPI.QDVDatabase.IndexFields.sTransport0_None)

        '-------------------------------------------------------------------------------
        'load global settings

        MinutesZoom = GetGlobalOptionValue("MinutesZoom", True)
        ' The second argument, UseProfile, is forwarded unchanged to both the read and any
        ' fallback write-back. A default created here is therefore stored under the same flag it
        ' is read with.
        MinutesBottomHeight = GetGlobalOptionValue("MinutesBottomHeight", True)
        NomenclaturesBottomHeight = GetGlobalOptionValue("NomenclaturesBottomHeight", True)
        WBSMinutesBottomHeight = GetGlobalOptionValue("WBSMinutesBottomHeight", True)
        GanttBottomHeight = GetGlobalOptionValue("GanttBottomHeight", True)

        ' The -1/0 flags become Booleans through Not (x = 0): a stored -1 gives True and a stored
        ' 0 gives False.
        BoQFreezePanes = Not (GetGlobalOptionValue("BoQFreezePanes", True) = 0)
        BoQSplitColumns = GetGlobalOptionValue("BoQSplitColumns", True)
        BoQGridlines = Not (GetGlobalOptionValue("BoQGridlines", True) = 0)
        BoQHeaderColor = GetGlobalOptionValue("BoQHeaderColor", False)
        BoQPriceColor = GetGlobalOptionValue("BoQPriceColor", False)
        BoQSpacing = GetGlobalOptionValue("BoQSpacing", True)
        BoQZoomA = GetGlobalOptionValue("BoQZoomA", True)
        BoQZoomB = GetGlobalOptionValue("BoQZoomB", True)
        BoQFonts = GetGlobalOptionText("BoQFonts", False)
        BoQFontsRows = GetGlobalOptionText("BoQFontsRows", False)
        BoQColumnWidth0 = GetGlobalOptionText("BoQColumnWidth0", False)
        BoQColumnWidth1 = GetGlobalOptionText("BoQColumnWidth1", False)
        BoQColumnHidden0 = GetGlobalOptionText("BoQColumnHidden0", False)
        BoQCollapsedCols = GetGlobalOptionText("BoQCollapsedCols", True)
        BoQShowColsWhenCollapsed = GetGlobalOptionText("BoQShowColsWhenCollapsed", True)
        ' BoQFontsMinuteMode defaults to 0, so it loads as False until a nonzero value is stored.
        BoQFontsMinuteMode = Not (GetGlobalOptionValue("BoQFontsMinuteMode", False) = 0)

        ShowDescriptionTree = Not (GetGlobalOptionValue("ShowDescription", True) = 0)
        NomenclaturesFontSize = GetGlobalOptionValue("NomenclaturesFontSize", True)
        NomenclaturesFreezePanes = Not (GetGlobalOptionValue("NomenclaturesFreezePanes", True) = 0)
        NomenclaturesSplitColumns = GetGlobalOptionValue("NomenclaturesSplitColumns", True)
        NomenclaturesGridlines = Not (GetGlobalOptionValue("NomenclaturesGridlines", True) = 0)
        NomenclaturesIncludeHat = Not (GetGlobalOptionValue("NomenclaturesIncludeHat", True) = 0)
        NomenclaturesTaskColor = GetGlobalOptionValue("NomenclaturesTaskColor", True)
        NomenclaturesZoom = GetGlobalOptionValue("NomenclaturesZoom", True)
        NomenclaturesFilter1 = GetGlobalOptionValue("NomenclaturesFilter1", True)
        NomenclaturesMode = GetGlobalOptionValue("NomenclaturesMode", True)
        NomenclaturesFontName = GetGlobalOptionText("NomenclaturesFontName", True)
        NomenclaturesGroupBy = GetGlobalOptionText("NomenclaturesGroupBy", True)
        NomenclaturesSortBy = GetGlobalOptionText("NomenclaturesSortBy", True)

        GanttFontSize = GetGlobalOptionValue("GanttFontSize", True)
        GanttFreezePanes = Not (GetGlobalOptionValue("GanttFreezePanes", True) = 0)
        GanttSplitColumns = GetGlobalOptionValue("GanttSplitColumns", True)
        GanttGridlines = Not (GetGlobalOptionValue("GanttGridlines", True) = 0)
        GanttTaskColor = GetGlobalOptionValue("GanttTaskColor", True)
        GanttZoom = GetGlobalOptionValue("GanttZoom", True)
        GanttFilter1 = GetGlobalOptionValue("GanttFilter1", True)
        GanttFontName = GetGlobalOptionText("GanttFontName", True)

        WBSMinutesFontSize = GetGlobalOptionValue("WBSMinutesFontSize", True)
        WBSMinutesFreezePanes = Not (GetGlobalOptionValue("WBSMinutesFreezePanes", True) = 0)
        WBSMinutesSplitColumns = GetGlobalOptionValue("WBSMinutesSplitColumns", True)
        WBSMinutesGridlines = Not (GetGlobalOptionValue("WBSMinutesGridlines", True) = 0)
        WBSMinutesTaskColor = GetGlobalOptionValue("WBSMinutesTaskColor", True)
        WBSMinutesZoom = GetGlobalOptionValue("WBSMinutesZoom", True)
        WBSMinutesFilter1 = GetGlobalOptionValue("WBSMinutesFilter1", True)
        WBSMinutesFontName = GetGlobalOptionText("WBSMinutesFontName", True)

        PricesAlignment = GetGlobalOptionValue("PricesAlignment", False)
        QuantitiesAlignment = GetGlobalOptionValue("QuantitiesAlignment", False)
        QuantitiesAutoAdjust = Not (GetGlobalOptionValue("QuantitiesAutoAdjust", False) = 0)
        QuantitiesDecimals = GetGlobalOptionValue("QuantitiesDecimals", False)
        QuantitiesRounding = GetGlobalOptionValue("QuantitiesRounding", False)
        VATEnabled = Not (GetGlobalOptionValue("VATEnabled", False) = 0)
        VATRate = GetGlobalOptionValue("VATRate", False)
        TaxLabel = GetGlobalOptionText("TaxLabel", False)
        ' This must follow the TaxLabel read: it extracts the text for the current interface
        ' language from the possibly multi-language TaxLabel string.
        TaxLabelSmall = QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(TaxLabel, MyAPI.CommonSettings.UserInterfaceLanguageCode)

        FreeAreaSize = GetGlobalOptionValue("FreeAreaSize", False)
        CustomColorBackground = GetGlobalOptionText("CustomColorBackground", True)
        CustomColorForeground = GetGlobalOptionText("CustomColorForeground", True)

        ' InsertAsSet is set to True directly and does not consult the stored value or its
        ' default.
        InsertAsSet = True
        MarkImportedGroup = Not (GetGlobalOptionValue("MarkImportedGroup", False) = 0)
        InsertGroupTitle = Not (GetGlobalOptionValue("InsertGroupTitle", False) = 0)
        InsertSubGroupTitle = Not (GetGlobalOptionValue("InsertSubGroupTitle", False) = 0)
        BlankRowsBetweenSets = Not (GetGlobalOptionValue("BlankRowsBetweenSets", False) = 0)

        ' Split always returns at least one element. For example, "A|B" gives ["A", "B"], while an
        ' empty saved string gives a single "" element.
        FastOpenDbases = GetGlobalOptionText("FastOpenDbases", False).Split("|").ToList()
        ' This turns the single blank element from an empty string into an empty list, so callers
        ' see zero databases rather than one unnamed entry.
        If FastOpenDbases.Item(0) = "" Then FastOpenDbases.Clear()

        UpdateFields = GetGlobalOptionText("UpdateFields", True)
        MatchingFields = GetGlobalOptionText("MatchingFields", True)
        UpdateAlsoFields = GetGlobalOptionText("UpdateAlsoFields", True)
        UpdateFieldsCtrlK = GetGlobalOptionText("UpdateFieldsCtrlK", True)
        MatchingFieldsCtrlK = GetGlobalOptionText("MatchingFieldsCtrlK", True)
        UpdateAlsoFieldsCtrlK = GetGlobalOptionText("UpdateAlsoFieldsCtrlK", True)

        QuantityEnabled = Not (GetGlobalOptionValue("QuantityEnabled", False) = 0)
        AllInParentEnabled = Not (GetGlobalOptionValue("AllInParentEnabled", False) = 0)
        ForcedEnabled = Not (GetGlobalOptionValue("ForcedEnabled", False) = 0)
        OnlyOwned = Not (GetGlobalOptionValue("OnlyOwned", False) = 0)
        ShareBranches = Not (GetGlobalOptionValue("ShareBranches", False) = 0)
        SubtasksEnabled = Not (GetGlobalOptionValue("SubtasksEnabled", False) = 0)
        CanEditDbOfEstimate = Not (GetGlobalOptionValue("CanEditDbOfEstimate", False) = 0)
        WorkbookEnabled = Not (GetGlobalOptionValue("WorkbookEnabled", False) = 0)
        WordDocumentEnabled = Not (GetGlobalOptionValue("WordDocumentEnabled", False) = 0)
        ConsolidatedEstimate = Not (GetGlobalOptionValue("ConsolidatedEstimate", False) = 0)
        PlannerEditingEnabled = Not (GetGlobalOptionValue("PlannerEditingEnabled", False) = 0)

        ' The stored number is read as an OLE Automation date. With the -1 default, an estimate
        ' that never saved a date gets the day before that format's zero date.
        CreationDate = Date.FromOADate(GetGlobalOptionValue("CreationDate", False))
        CreationComment = GetGlobalOptionText("CreationComment", False)
        ValidUser = GetGlobalOptionText("ValidUser", False)

        ShowColorMarks = Not (GetGlobalOptionValue("ShowColorMarks", True) = 0)

        ' The label is already upper-cased here; the getter applies UCase again, which changes
        ' nothing.
        DbaseTreeBound = GetGlobalOptionValue("DbaseTreeBound".ToUpper, False)
    End Sub

    ''' <summary>
    ''' This is True only when the estimate is not transparent and has not been flagged as having
    ''' settings loaded. Example: Transparency = False with no flag stored gives True; once
    ''' flagSettingsAsLoadedInNonTransparentChild has run on that estimate, it gives False. A
    ''' transparent estimate always gives False.
    ''' </summary>
    Friend ReadOnly Property isChildInAjustableTransparencyAndNeedsSettings() As Boolean
        Get
            ' The flag starts as False so that a failed read below counts as "not yet loaded".
            Dim SettingsFlaggedAsLoadedInNonTransparentChild As Boolean = False
            Try
                ' The read uses UseProfile False, the same flag the setter writes with, so both
                ' reach the same stored entry. Any exception, such as a missing entry, is
                ' swallowed and leaves the flag False.
                SettingsFlaggedAsLoadedInNonTransparentChild = Not (MatchingEstimate.GetInformationValue("SettingsLoadedInNonTransparentChild", False) = 0)
            Catch

            End Try
            ' Both conditions must hold. A transparent estimate returns False here whatever the
            ' stored flag says.
            If Not SettingsFlaggedAsLoadedInNonTransparentChild And Not MatchingEstimate.Transparency Then Return True
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The flag is recorded as the estimate's current non-transparency, not unconditionally as
    ''' True.
    ''' </summary>
    Friend Sub flagSettingsAsLoadedInNonTransparentChild()
        Dim isNonTransparentChild As Boolean = False
        If MatchingEstimate.Transparency = False Then isNonTransparentChild = True
        ' CDbl(True) is -1 in VB, so a non-transparent estimate stores -1 and a transparent one
        ' stores 0. The property reads this back with Not (x = 0).
        MatchingEstimate.SetInformation("SettingsLoadedInNonTransparentChild", CDbl(isNonTransparentChild), "", False, True)
    End Sub

    ''' <summary>
    ''' Returns the stored number for Label. A failed read is treated as "option not set yet" and
    ''' answered from DefaultGlobalOptionValues.
    ''' </summary>
    Friend Function GetGlobalOptionValue(Label As String, UseProfile As Boolean) As Double
        Try
            ' The label is upper-cased for the store as well as for the defaults, so callers may
            ' pass any casing.
            Return MatchingEstimate.GetInformationValue(UCase(Label), UseProfile)
        Catch ex As Exception
            If DefaultGlobalOptionValues.ContainsKey(UCase(Label)) Then
                ' Assigning to the function name sets the return value. Execution then leaves the
                ' Catch and the function returns this default.
                GetGlobalOptionValue = DefaultGlobalOptionValues.Item(UCase(Label))
                ' Writing the default back means the next call for this label succeeds in the Try
                ' and skips the fallback.
                MatchingEstimate.SetInformation(UCase(Label), GetGlobalOptionValue, "", UseProfile, True)

            Else
                ' With no default, nothing is written back, so every later call for this label
                ' fails again, shows this message again and returns 0.
                MsgBox("No default value defined for global option: " & Label, vbExclamation)
                Return 0
            End If
        End Try
    End Function

    ''' <summary>
    ''' This mirrors GetGlobalOptionValue for text options: read from the estimate, and on any
    ''' exception fall back to DefaultGlobalOptionText and store that default.
    ''' </summary>
    Friend Function GetGlobalOptionText(Label As String, UseProfile As Boolean) As String
        Try
            Return MatchingEstimate.GetInformationText(UCase(Label), UseProfile)
        Catch ex As Exception
            If DefaultGlobalOptionText.ContainsKey(UCase(Label)) Then
                GetGlobalOptionText = DefaultGlobalOptionText.Item(UCase(Label))
                ' The text default is written with 0 as the numeric part, so that the entry exists
                ' for later reads.
                MatchingEstimate.SetInformation(UCase(Label), 0, GetGlobalOptionText, UseProfile, True)

            Else
                ' As with numbers, a label missing from the text table is never stored. The
                ' warning repeats on each call, and "" is returned.
                MsgBox("No default text defined for global option: " & Label, vbExclamation)
                Return ""
            End If
        End Try
    End Function

#End Region

End Class
End Namespace
