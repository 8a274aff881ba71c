Option Strict On
Option Explicit On

Imports System

Namespace My.Resources

    Partial Public Module Resources

        Public ReadOnly Property FiltersInputFromRow() As String
            Get
                Return ResourceManager.GetString("FiltersInputFromRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FiltersLinkedToControl() As String
            Get
                Return ResourceManager.GetString("FiltersLinkedToControl", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FiltersOutputFields() As String
            Get
                Return ResourceManager.GetString("FiltersOutputFields", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FiltersOutputToPM() As String
            Get
                Return ResourceManager.GetString("FiltersOutputToPM", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FiltersOutputToRow() As String
            Get
                Return ResourceManager.GetString("FiltersOutputToRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FiltersPredefinedForSet() As String
            Get
                Return ResourceManager.GetString("FiltersPredefinedForSet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FiltersProtectedNames() As String
            Get
                Return ResourceManager.GetString("FiltersProtectedNames", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FiltersSystemFields() As String
            Get
                Return ResourceManager.GetString("FiltersSystemFields", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FiltersUserDefined() As String
            Get
                Return ResourceManager.GetString("FiltersUserDefined", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FindIsOpen() As String
            Get
                Return ResourceManager.GetString("FindIsOpen", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FindOut() As String
            Get
                Return ResourceManager.GetString("FindOut", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FirstPageHeader() As String
            Get
                Return ResourceManager.GetString("FirstPageHeader", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FirstRowComesFromTheBaseYet() As String
            Get
                Return ResourceManager.GetString("FirstRowComesFromTheBaseYet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FirstRowMustHaveOutlineLevel1() As String
            Get
                Return ResourceManager.GetString("FirstRowMustHaveOutlineLevel1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FirstTimeChildIsOpened() As String
            Get
                Return ResourceManager.GetString("FirstTimeChildIsOpened", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FixedFactors() As String
            Get
                Return ResourceManager.GetString("FixedFactors", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FM_FormulaFieldNotSupported() As String
            Get
                Return ResourceManager.GetString("FM_FormulaFieldNotSupported", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FM_UpgradeDatabaseAddFormulaField() As String
            Get
                Return ResourceManager.GetString("FM_UpgradeDatabaseAddFormulaField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FollowingFieldsAreHostingOriented() As String
            Get
                Return ResourceManager.GetString("FollowingFieldsAreHostingOriented", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FollowingInputFieldsContainFormula() As String
            Get
                Return ResourceManager.GetString("FollowingInputFieldsContainFormula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fonts_Basic() As String
            Get
                Return ResourceManager.GetString("Fonts_Basic", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fonts_Caption() As String
            Get
                Return ResourceManager.GetString("Fonts_Caption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fonts_Description() As String
            Get
                Return ResourceManager.GetString("Fonts_Description", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fonts_IDName() As String
            Get
                Return ResourceManager.GetString("Fonts_IDName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fonts_lastTask() As String
            Get
                Return ResourceManager.GetString("Fonts_lastTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fonts_MainTotal() As String
            Get
                Return ResourceManager.GetString("Fonts_MainTotal", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fonts_SubTotal() As String
            Get
                Return ResourceManager.GetString("Fonts_SubTotal", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fonts_TextBasic() As String
            Get
                Return ResourceManager.GetString("Fonts_TextBasic", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fonts_TextlastTask() As String
            Get
                Return ResourceManager.GetString("Fonts_TextlastTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fonts_TextLeaves() As String
            Get
                Return ResourceManager.GetString("Fonts_TextLeaves", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fonts_TextLevel() As String
            Get
                Return ResourceManager.GetString("Fonts_TextLevel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fonts_TextMainTotal() As String
            Get
                Return ResourceManager.GetString("Fonts_TextMainTotal", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fonts_TextMinutes() As String
            Get
                Return ResourceManager.GetString("Fonts_TextMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fonts_TextSubTotal() As String
            Get
                Return ResourceManager.GetString("Fonts_TextSubTotal", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FontSizeMustBeInRange() As String
            Get
                Return ResourceManager.GetString("FontSizeMustBeInRange", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ForceAllCoefficients() As String
            Get
                Return ResourceManager.GetString("ForceAllCoefficients", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ForceAllPrices() As String
            Get
                Return ResourceManager.GetString("ForceAllPrices", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ForceAllPricesQuestion() As String
            Get
                Return ResourceManager.GetString("ForceAllPricesQuestion", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ForcedSellingPricesInUse() As String
            Get
                Return ResourceManager.GetString("ForcedSellingPricesInUse", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ForceQtyTo1ForBranches() As String
            Get
                Return ResourceManager.GetString("ForceQtyTo1ForBranches", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ForceQtyTo1ForTasks() As String
            Get
                Return ResourceManager.GetString("ForceQtyTo1ForTasks", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ForceSP4EachRow() As String
            Get
                Return ResourceManager.GetString("ForceSP4EachRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ForceSPAlsoInGroups() As String
            Get
                Return ResourceManager.GetString("ForceSPAlsoInGroups", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ForceToZeroPrompt() As String
            Get
                Return ResourceManager.GetString("ForceToZeroPrompt", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FORM_TEXT() As String
            Get
                Return ResourceManager.GetString("FORM_TEXT", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FormatBorder() As String
            Get
                Return ResourceManager.GetString("FormatBorder", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FormatCells() As String
            Get
                Return ResourceManager.GetString("FormatCells", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FormatsDontMatch() As String
            Get
                Return ResourceManager.GetString("FormatsDontMatch", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FormatsMismatch() As String
            Get
                Return ResourceManager.GetString("FormatsMismatch", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Formatting_AutofitColumnWidth() As String
            Get
                Return ResourceManager.GetString("Formatting_AutofitColumnWidth", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Formatting_AutofitRowHeight() As String
            Get
                Return ResourceManager.GetString("Formatting_AutofitRowHeight", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Formatting_ColumnWidth() As String
            Get
                Return ResourceManager.GetString("Formatting_ColumnWidth", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Formatting_DefaultWidth() As String
            Get
                Return ResourceManager.GetString("Formatting_DefaultWidth", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Formatting_HideColumns() As String
            Get
                Return ResourceManager.GetString("Formatting_HideColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Formatting_HideRows() As String
            Get
                Return ResourceManager.GetString("Formatting_HideRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Formatting_HideSheet() As String
            Get
                Return ResourceManager.GetString("Formatting_HideSheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Formatting_LockCells() As String
            Get
                Return ResourceManager.GetString("Formatting_LockCells", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Formatting_Move() As String
            Get
                Return ResourceManager.GetString("Formatting_Move", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Formatting_MoveSheetBefore() As String
            Get
                Return ResourceManager.GetString("Formatting_MoveSheetBefore", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Formatting_MoveToEnd() As String
            Get
                Return ResourceManager.GetString("Formatting_MoveToEnd", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Formatting_RowHeight() As String
            Get
                Return ResourceManager.GetString("Formatting_RowHeight", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Formatting_Unhide() As String
            Get
                Return ResourceManager.GetString("Formatting_Unhide", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Formatting_UnhideColumns() As String
            Get
                Return ResourceManager.GetString("Formatting_UnhideColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Formatting_UnhideRows() As String
            Get
                Return ResourceManager.GetString("Formatting_UnhideRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Formatting_UnhideSheet() As String
            Get
                Return ResourceManager.GetString("Formatting_UnhideSheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FormattingOfWBSRow() As String
            Get
                Return ResourceManager.GetString("FormattingOfWBSRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FormTextReadOnly() As String
            Get
                Return ResourceManager.GetString("FormTextReadOnly", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Formula() As String
            Get
                Return ResourceManager.GetString("Formula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FormulaEditor_Caption() As String
            Get
                Return ResourceManager.GetString("FormulaEditor_Caption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FormulaEditor_Text() As String
            Get
                Return ResourceManager.GetString("FormulaEditor_Text", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FormulaInShownFieldNotAdapted() As String
            Get
                Return ResourceManager.GetString("FormulaInShownFieldNotAdapted", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FormulaMayContainRefsToActualRowOnly() As String
            Get
                Return ResourceManager.GetString("FormulaMayContainRefsToActualRowOnly", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FormulaNotAdapted() As String
            Get
                Return ResourceManager.GetString("FormulaNotAdapted", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FormulaRefersToOtherRows() As String
            Get
                Return ResourceManager.GetString("FormulaRefersToOtherRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Free_ShowAllRows() As String
            Get
                Return ResourceManager.GetString("Free_ShowAllRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Free_UseOverhead() As String
            Get
                Return ResourceManager.GetString("Free_UseOverhead", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FreeAppliedFactor() As String
            Get
                Return ResourceManager.GetString("FreeAppliedFactor", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FreeCost() As String
            Get
                Return ResourceManager.GetString("FreeCost", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FreeCostperunit() As String
            Get
                Return ResourceManager.GetString("FreeCostperunit", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FreeDescription() As String
            Get
                Return ResourceManager.GetString("FreeDescription", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FreeEfficiency() As String
            Get
                Return ResourceManager.GetString("FreeEfficiency", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FreeFreeRatesIn() As String
            Get
                Return ResourceManager.GetString("FreeFreeRatesIn", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FreeItem() As String
            Get
                Return ResourceManager.GetString("FreeItem", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FreeNegotiation() As String
            Get
                Return ResourceManager.GetString("FreeNegotiation", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FreeNetCost() As String
            Get
                Return ResourceManager.GetString("FreeNetCost", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FreeOVERHEAD() As String
            Get
                Return ResourceManager.GetString("FreeOVERHEAD", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FreePublicCost() As String
            Get
                Return ResourceManager.GetString("FreePublicCost", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FreeQuantity() As String
            Get
                Return ResourceManager.GetString("FreeQuantity", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FreeRate() As String
            Get
                Return ResourceManager.GetString("FreeRate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FreeRebate() As String
            Get
                Return ResourceManager.GetString("FreeRebate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FreeRelativePercent() As String
            Get
                Return ResourceManager.GetString("FreeRelativePercent", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FreeResultingFactor() As String
            Get
                Return ResourceManager.GetString("FreeResultingFactor", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FreeResultingPercent() As String
            Get
                Return ResourceManager.GetString("FreeResultingPercent", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FreeSellingFactor() As String
            Get
                Return ResourceManager.GetString("FreeSellingFactor", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FreeSellingPrice() As String
            Get
                Return ResourceManager.GetString("FreeSellingPrice", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FreeSheetOfSales() As String
            Get
                Return ResourceManager.GetString("FreeSheetOfSales", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FreeSpreadOn() As String
            Get
                Return ResourceManager.GetString("FreeSpreadOn", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FreeTime() As String
            Get
                Return ResourceManager.GetString("FreeTime", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FreeTotalCost() As String
            Get
                Return ResourceManager.GetString("FreeTotalCost", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FreeTOTALOVERHEAD() As String
            Get
                Return ResourceManager.GetString("FreeTOTALOVERHEAD", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FreeUnit() As String
            Get
                Return ResourceManager.GetString("FreeUnit", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FreeUserSheetsNotAllowed() As String
            Get
                Return ResourceManager.GetString("FreeUserSheetsNotAllowed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FreewareFromKS() As String
            Get
                Return ResourceManager.GetString("FreewareFromKS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FreezeCurrentVersion() As String
            Get
                Return ResourceManager.GetString("FreezeCurrentVersion", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FromAndToPageCannotBeZero() As String
            Get
                Return ResourceManager.GetString("FromAndToPageCannotBeZero", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FromLineNumberMinToMax() As String
            Get
                Return ResourceManager.GetString("FromLineNumberMinToMax", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Frozen() As String
            Get
                Return ResourceManager.GetString("Frozen", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FullEstimate() As String
            Get
                Return ResourceManager.GetString("FullEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FUllName() As String
            Get
                Return ResourceManager.GetString("FUllName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FullPath() As String
            Get
                Return ResourceManager.GetString("FullPath", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FullWorkbookStoredInEstimate() As String
            Get
                Return ResourceManager.GetString("FullWorkbookStoredInEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Function_Name() As String
            Get
                Return ResourceManager.GetString("Function_Name", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FunctionName() As String
            Get
                Return ResourceManager.GetString("FunctionName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property G_INFO() As String
            Get
                Return ResourceManager.GetString("G_INFO", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Gantt_DoYouWantToDelete() As String
            Get
                Return ResourceManager.GetString("Gantt_DoYouWantToDelete", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Gantt_DoYouWantToDeleteX() As String
            Get
                Return ResourceManager.GetString("Gantt_DoYouWantToDeleteX", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Gantt_EstimateWillBeClosed() As String
            Get
                Return ResourceManager.GetString("Gantt_EstimateWillBeClosed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Gantt_ExportAsImage() As String
            Get
                Return ResourceManager.GetString("Gantt_ExportAsImage", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Gantt_Images() As String
            Get
                Return ResourceManager.GetString("Gantt_Images", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Gantt_Multiple() As String
            Get
                Return ResourceManager.GetString("Gantt_Multiple", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Gantt_PercentLimits() As String
            Get
                Return ResourceManager.GetString("Gantt_PercentLimits", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Gantt_SelectionContains1AssignedTask() As String
            Get
                Return ResourceManager.GetString("Gantt_SelectionContains1AssignedTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Gantt_SelectionContainsxAssignedTasks() As String
            Get
                Return ResourceManager.GetString("Gantt_SelectionContainsxAssignedTasks", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Gantt_TaskMustMatch() As String
            Get
                Return ResourceManager.GetString("Gantt_TaskMustMatch", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property GanttAssign_Caption() As String
            Get
                Return ResourceManager.GetString("GanttAssign_Caption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property GanttControlledByMinutes() As String
            Get
                Return ResourceManager.GetString("GanttControlledByMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property GanttControlledByMinutesNoHost() As String
            Get
                Return ResourceManager.GetString("GanttControlledByMinutesNoHost", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property GanttControlledByMinutesOrFormula() As String
            Get
                Return ResourceManager.GetString("GanttControlledByMinutesOrFormula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property GanttControlledByWBS() As String
            Get
                Return ResourceManager.GetString("GanttControlledByWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property GanttControlledByWBSAndMinutes() As String
            Get
                Return ResourceManager.GetString("GanttControlledByWBSAndMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property GanttMinutes() As String
            Get
                Return ResourceManager.GetString("GanttMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property GanttNoGantt() As String
            Get
                Return ResourceManager.GetString("GanttNoGantt", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Add() As String
            Get
                Return ResourceManager.GetString("General_Add", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_All() As String
            Get
                Return ResourceManager.GetString("General_All", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_AllRows() As String
            Get
                Return ResourceManager.GetString("General_AllRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Apply() As String
            Get
                Return ResourceManager.GetString("General_Apply", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Cancel() As String
            Get
                Return ResourceManager.GetString("General_Cancel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Clone() As String
            Get
                Return ResourceManager.GetString("General_Clone", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Confirmation() As String
            Get
                Return ResourceManager.GetString("General_Confirmation", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Continue() As String
            Get
                Return ResourceManager.GetString("General_Continue", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Copy() As String
            Get
                Return ResourceManager.GetString("General_Copy", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Cut() As String
            Get
                Return ResourceManager.GetString("General_Cut", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Delete() As String
            Get
                Return ResourceManager.GetString("General_Delete", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Description() As String
            Get
                Return ResourceManager.GetString("General_Description", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Edit() As String
            Get
                Return ResourceManager.GetString("General_Edit", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Erase() As String
            Get
                Return ResourceManager.GetString("General_Erase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Error() As String
            Get
                Return ResourceManager.GetString("General_Error", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Find() As String
            Get
                Return ResourceManager.GetString("General_Find", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_FindNext() As String
            Get
                Return ResourceManager.GetString("General_FindNext", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Identifier() As String
            Get
                Return ResourceManager.GetString("General_Identifier", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Information() As String
            Get
                Return ResourceManager.GetString("General_Information", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Insert() As String
            Get
                Return ResourceManager.GetString("General_Insert", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Load() As String
            Get
                Return ResourceManager.GetString("General_Load", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Lock() As String
            Get
                Return ResourceManager.GetString("General_Lock", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Msg_AreYouSure() As String
            Get
                Return ResourceManager.GetString("General_Msg_AreYouSure", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Msg_FileInUse() As String
            Get
                Return ResourceManager.GetString("General_Msg_FileInUse", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Msg_NoFormulaAllowedHere() As String
            Get
                Return ResourceManager.GetString("General_Msg_NoFormulaAllowedHere", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Msg_NoValidInfoInClipboard() As String
            Get
                Return ResourceManager.GetString("General_Msg_NoValidInfoInClipboard", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Msg_OnlyNumericAllowed() As String
            Get
                Return ResourceManager.GetString("General_Msg_OnlyNumericAllowed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Msg_Proceed() As String
            Get
                Return ResourceManager.GetString("General_Msg_Proceed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_New() As String
            Get
                Return ResourceManager.GetString("General_New", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Next() As String
            Get
                Return ResourceManager.GetString("General_Next", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_No() As String
            Get
                Return ResourceManager.GetString("General_No", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_NoCorrespondingData() As String
            Get
                Return ResourceManager.GetString("General_NoCorrespondingData", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_None() As String
            Get
                Return ResourceManager.GetString("General_None", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_OK() As String
            Get
                Return ResourceManager.GetString("General_OK", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_PageSetup() As String
            Get
                Return ResourceManager.GetString("General_PageSetup", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Password() As String
            Get
                Return ResourceManager.GetString("General_Password", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Paste() As String
            Get
                Return ResourceManager.GetString("General_Paste", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Preview() As String
            Get
                Return ResourceManager.GetString("General_Preview", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Print() As String
            Get
                Return ResourceManager.GetString("General_Print", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Question() As String
            Get
                Return ResourceManager.GetString("General_Question", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Reference() As String
            Get
                Return ResourceManager.GetString("General_Reference", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Repair() As String
            Get
                Return ResourceManager.GetString("General_Repair", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Search() As String
            Get
                Return ResourceManager.GetString("General_Search", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_SelectAll() As String
            Get
                Return ResourceManager.GetString("General_SelectAll", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_SymbolError() As String
            Get
                Return ResourceManager.GetString("General_SymbolError", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_SymbolMinus() As String
            Get
                Return ResourceManager.GetString("General_SymbolMinus", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_SymbolNA() As String
            Get
                Return ResourceManager.GetString("General_SymbolNA", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_SymbolNumber() As String
            Get
                Return ResourceManager.GetString("General_SymbolNumber", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_SymbolPlus() As String
            Get
                Return ResourceManager.GetString("General_SymbolPlus", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_TOTAL() As String
            Get
                Return ResourceManager.GetString("General_TOTAL", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Undefined() As String
            Get
                Return ResourceManager.GetString("General_Undefined", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Unlock() As String
            Get
                Return ResourceManager.GetString("General_Unlock", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Update() As String
            Get
                Return ResourceManager.GetString("General_Update", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Value() As String
            Get
                Return ResourceManager.GetString("General_Value", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_ValueOutsideRange() As String
            Get
                Return ResourceManager.GetString("General_ValueOutsideRange", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Warning() As String
            Get
                Return ResourceManager.GetString("General_Warning", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property General_Yes() As String
            Get
                Return ResourceManager.GetString("General_Yes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property GenericError() As String
            Get
                Return ResourceManager.GetString("GenericError", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property GiveAShortName() As String
            Get
                Return ResourceManager.GetString("GiveAShortName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property GlobalVariablesInError() As String
            Get
                Return ResourceManager.GetString("GlobalVariablesInError", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property GlobalVars_Access() As String
            Get
                Return ResourceManager.GetString("GlobalVars_Access", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property GlobalVars_BelongsTo() As String
            Get
                Return ResourceManager.GetString("GlobalVars_BelongsTo", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property GlobalVars_Caption() As String
            Get
                Return ResourceManager.GetString("GlobalVars_Caption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Globalvars_Management() As String
            Get
                Return ResourceManager.GetString("Globalvars_Management", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property GlobalVars_Name() As String
            Get
                Return ResourceManager.GetString("GlobalVars_Name", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property GlobalVars_NamesMustBeUnique() As String
            Get
                Return ResourceManager.GetString("GlobalVars_NamesMustBeUnique", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Globalvars_Read() As String
            Get
                Return ResourceManager.GetString("Globalvars_Read", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Globalvars_ReadWrite() As String
            Get
                Return ResourceManager.GetString("Globalvars_ReadWrite", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Globalvars_System() As String
            Get
                Return ResourceManager.GetString("Globalvars_System", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property GlobalVars_Type() As String
            Get
                Return ResourceManager.GetString("GlobalVars_Type", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Globalvars_UserDefined() As String
            Get
                Return ResourceManager.GetString("Globalvars_UserDefined", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property GlobalVars_Value() As String
            Get
                Return ResourceManager.GetString("GlobalVars_Value", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Globalvars_Write() As String
            Get
                Return ResourceManager.GetString("Globalvars_Write", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property GlobalVars_WrittenFrom() As String
            Get
                Return ResourceManager.GetString("GlobalVars_WrittenFrom", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property GlobalVars_WrittenFromWorkbook() As String
            Get
                Return ResourceManager.GetString("GlobalVars_WrittenFromWorkbook", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Glossary_AvailableGlossaries() As String
            Get
                Return ResourceManager.GetString("Glossary_AvailableGlossaries", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Glossary_BOQ() As String
            Get
                Return ResourceManager.GetString("Glossary_BOQ", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Glossary_Caption() As String
            Get
                Return ResourceManager.GetString("Glossary_Caption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Glossary_Dlg_FilterGlossaries() As String
            Get
                Return ResourceManager.GetString("Glossary_Dlg_FilterGlossaries", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Glossary_Dlg_TitleRemoveGlossary() As String
            Get
                Return ResourceManager.GetString("Glossary_Dlg_TitleRemoveGlossary", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Glossary_Dlg_TitleSaveGlossary() As String
            Get
                Return ResourceManager.GetString("Glossary_Dlg_TitleSaveGlossary", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Glossary_Glossary() As String
            Get
                Return ResourceManager.GetString("Glossary_Glossary", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Glossary_InsertFromGlossary() As String
            Get
                Return ResourceManager.GetString("Glossary_InsertFromGlossary", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Glossary_InsertInEstimate() As String
            Get
                Return ResourceManager.GetString("Glossary_InsertInEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Glossary_Minute() As String
            Get
                Return ResourceManager.GetString("Glossary_Minute", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Glossary_ModeRead() As String
            Get
                Return ResourceManager.GetString("Glossary_ModeRead", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Glossary_ModeWrite() As String
            Get
                Return ResourceManager.GetString("Glossary_ModeWrite", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Glossary_Msg_NotAllowedToChangeDir() As String
            Get
                Return ResourceManager.GetString("Glossary_Msg_NotAllowedToChangeDir", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Glossary_NextLevel() As String
            Get
                Return ResourceManager.GetString("Glossary_NextLevel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Glossary_ReadFromBoQ() As String
            Get
                Return ResourceManager.GetString("Glossary_ReadFromBoQ", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Glossary_ReadFromMinutes() As String
            Get
                Return ResourceManager.GetString("Glossary_ReadFromMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Glossary_RecordInGlossary() As String
            Get
                Return ResourceManager.GetString("Glossary_RecordInGlossary", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Glossary_Remove() As String
            Get
                Return ResourceManager.GetString("Glossary_Remove", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Glossary_RemoveFromGlossary() As String
            Get
                Return ResourceManager.GetString("Glossary_RemoveFromGlossary", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Glossary_SameLevel() As String
            Get
                Return ResourceManager.GetString("Glossary_SameLevel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Glossary_SaveAs() As String
            Get
                Return ResourceManager.GetString("Glossary_SaveAs", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Glossary_Sens1() As String
            Get
                Return ResourceManager.GetString("Glossary_Sens1", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
