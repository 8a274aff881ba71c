Option Strict On
Option Explicit On

Imports System

Namespace My.Resources

    Partial Public Module Resources

        Public ReadOnly Property ResetColumnLayout1() As String
            Get
                Return ResourceManager.GetString("ResetColumnLayout1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ResetColumnLayout2() As String
            Get
                Return ResourceManager.GetString("ResetColumnLayout2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ResetForced() As String
            Get
                Return ResourceManager.GetString("ResetForced", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Resource() As String
            Get
                Return ResourceManager.GetString("Resource", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ResourcesCreated() As String
            Get
                Return ResourceManager.GetString("ResourcesCreated", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RestituedOK() As String
            Get
                Return ResourceManager.GetString("RestituedOK", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RestoreFactorsHavingFormulasOnly() As String
            Get
                Return ResourceManager.GetString("RestoreFactorsHavingFormulasOnly", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RestoreOldFactors() As String
            Get
                Return ResourceManager.GetString("RestoreOldFactors", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RestorePasswords() As String
            Get
                Return ResourceManager.GetString("RestorePasswords", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReturnFactorsNotAllowed() As String
            Get
                Return ResourceManager.GetString("ReturnFactorsNotAllowed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RowsAdapted() As String
            Get
                Return ResourceManager.GetString("RowsAdapted", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RowsAreSorted() As String
            Get
                Return ResourceManager.GetString("RowsAreSorted", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RowsNotComingFromDatabases() As String
            Get
                Return ResourceManager.GetString("RowsNotComingFromDatabases", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RowsNotComingFromDatabases1() As String
            Get
                Return ResourceManager.GetString("RowsNotComingFromDatabases1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RowsOutsideBoundaries() As String
            Get
                Return ResourceManager.GetString("RowsOutsideBoundaries", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RunMacro() As String
            Get
                Return ResourceManager.GetString("RunMacro", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RunMacroComment() As String
            Get
                Return ResourceManager.GetString("RunMacroComment", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property safe_16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("safe_16", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Public ReadOnly Property safe_open_16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("safe_open_16", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Public ReadOnly Property SameNames() As String
            Get
                Return ResourceManager.GetString("SameNames", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Save() As String
            Get
                Return ResourceManager.GetString("Save", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property save___close_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("save___close_16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property SaveAndClose() As String
            Get
                Return ResourceManager.GetString("SaveAndClose", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SaveAs() As String
            Get
                Return ResourceManager.GetString("SaveAs", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SaveChanges() As String
            Get
                Return ResourceManager.GetString("SaveChanges", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SaveChangesTitle() As String
            Get
                Return ResourceManager.GetString("SaveChangesTitle", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SaveColumnLayout() As String
            Get
                Return ResourceManager.GetString("SaveColumnLayout", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SaveDocumentAs() As String
            Get
                Return ResourceManager.GetString("SaveDocumentAs", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SaveEstimate() As String
            Get
                Return ResourceManager.GetString("SaveEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SaveEstimateAs() As String
            Get
                Return ResourceManager.GetString("SaveEstimateAs", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SaveEstimateFirst() As String
            Get
                Return ResourceManager.GetString("SaveEstimateFirst", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SaveEstimatePrompt() As String
            Get
                Return ResourceManager.GetString("SaveEstimatePrompt", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SAVEFILEDIALOG_EXPORT_TITLE() As String
            Get
                Return ResourceManager.GetString("SAVEFILEDIALOG_EXPORT_TITLE", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SaveInEstimate() As String
            Get
                Return ResourceManager.GetString("SaveInEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SaveOutside() As String
            Get
                Return ResourceManager.GetString("SaveOutside", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SaveIXDAZAMacro() As String
            Get
                Return ResourceManager.GetString("SaveIXDAZAMacro", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SaveQuestion() As String
            Get
                Return ResourceManager.GetString("SaveQuestion", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SaveReportProfile() As String
            Get
                Return ResourceManager.GetString("SaveReportProfile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SaveToCurrentFormatFirst() As String
            Get
                Return ResourceManager.GetString("SaveToCurrentFormatFirst", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SaveToOlderFormat() As String
            Get
                Return ResourceManager.GetString("SaveToOlderFormat", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SaveYourChanges() As String
            Get
                Return ResourceManager.GetString("SaveYourChanges", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SavingTimeInvalid() As String
            Get
                Return ResourceManager.GetString("SavingTimeInvalid", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SceanriosHaveBeenModified() As String
            Get
                Return ResourceManager.GetString("SceanriosHaveBeenModified", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ScenarioApplied() As String
            Get
                Return ResourceManager.GetString("ScenarioApplied", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ScenarioHasBeenApplied() As String
            Get
                Return ResourceManager.GetString("ScenarioHasBeenApplied", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ScenarioID() As String
            Get
                Return ResourceManager.GetString("ScenarioID", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ScenarioName() As String
            Get
                Return ResourceManager.GetString("ScenarioName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ScenarioNameAlreadyExists() As String
            Get
                Return ResourceManager.GetString("ScenarioNameAlreadyExists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ScenariosManager() As String
            Get
                Return ResourceManager.GetString("ScenariosManager", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ScenariosWontWorkInThisContext() As String
            Get
                Return ResourceManager.GetString("ScenariosWontWorkInThisContext", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Scope1() As String
            Get
                Return ResourceManager.GetString("Scope1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Scope2() As String
            Get
                Return ResourceManager.GetString("Scope2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Scope3() As String
            Get
                Return ResourceManager.GetString("Scope3", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Scope4() As String
            Get
                Return ResourceManager.GetString("Scope4", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Scope5() As String
            Get
                Return ResourceManager.GetString("Scope5", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Scope6() As String
            Get
                Return ResourceManager.GetString("Scope6", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Scope7() As String
            Get
                Return ResourceManager.GetString("Scope7", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ScopeBranch() As String
            Get
                Return ResourceManager.GetString("ScopeBranch", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ScopeDBOfEstimate1() As String
            Get
                Return ResourceManager.GetString("ScopeDBOfEstimate1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ScopeDBOfEstimate2() As String
            Get
                Return ResourceManager.GetString("ScopeDBOfEstimate2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ScopeNomenclatures() As String
            Get
                Return ResourceManager.GetString("ScopeNomenclatures", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ScopeOverheadMinute1() As String
            Get
                Return ResourceManager.GetString("ScopeOverheadMinute1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ScopeOverheadMinute2() As String
            Get
                Return ResourceManager.GetString("ScopeOverheadMinute2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ScopeTask1() As String
            Get
                Return ResourceManager.GetString("ScopeTask1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ScopeTask2() As String
            Get
                Return ResourceManager.GetString("ScopeTask2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ScrollBar() As String
            Get
                Return ResourceManager.GetString("ScrollBar", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Search_FindAndReplaceInMinutes() As String
            Get
                Return ResourceManager.GetString("Search_FindAndReplaceInMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Search_FindAndReplaceInNomenclature() As String
            Get
                Return ResourceManager.GetString("Search_FindAndReplaceInNomenclature", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Search_FindAndReplaceInWBS() As String
            Get
                Return ResourceManager.GetString("Search_FindAndReplaceInWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Search_FindInMinutes() As String
            Get
                Return ResourceManager.GetString("Search_FindInMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Search_FindInNomenclature() As String
            Get
                Return ResourceManager.GetString("Search_FindInNomenclature", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Search_FindInWBS() As String
            Get
                Return ResourceManager.GetString("Search_FindInWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Search_MaxOptions() As String
            Get
                Return ResourceManager.GetString("Search_MaxOptions", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Search_MinOptions() As String
            Get
                Return ResourceManager.GetString("Search_MinOptions", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SecondarySorting() As String
            Get
                Return ResourceManager.GetString("SecondarySorting", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectAction() As String
            Get
                Return ResourceManager.GetString("SelectAction", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectANodeFirst() As String
            Get
                Return ResourceManager.GetString("SelectANodeFirst", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectAScenarioToApply() As String
            Get
                Return ResourceManager.GetString("SelectAScenarioToApply", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectAVariableToFeed() As String
            Get
                Return ResourceManager.GetString("SelectAVariableToFeed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectBranchInSteadOfMinute() As String
            Get
                Return ResourceManager.GetString("SelectBranchInSteadOfMinute", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectDatabase_Filter_AllArticles() As String
            Get
                Return ResourceManager.GetString("SelectDatabase_Filter_AllArticles", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectDatabase_Filter_AllSets() As String
            Get
                Return ResourceManager.GetString("SelectDatabase_Filter_AllSets", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SELECTDATABASE_MSGBOX_ALREADY_OPEN() As String
            Get
                Return ResourceManager.GetString("SELECTDATABASE_MSGBOX_ALREADY_OPEN", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SELECTDATABASE_MSGBOX_ALREADY_OPEN_TITLE() As String
            Get
                Return ResourceManager.GetString("SELECTDATABASE_MSGBOX_ALREADY_OPEN_TITLE", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SELECTDATABASE_MSGBOX_OPEN_CUR_WND() As String
            Get
                Return ResourceManager.GetString("SELECTDATABASE_MSGBOX_OPEN_CUR_WND", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectedDatabaseAlreadyExists() As String
            Get
                Return ResourceManager.GetString("SelectedDatabaseAlreadyExists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectedFileIsFromWrongUser() As String
            Get
                Return ResourceManager.GetString("SelectedFileIsFromWrongUser", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectedLineWrong() As String
            Get
                Return ResourceManager.GetString("SelectedLineWrong", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectedPaperSizeIsInvalid() As String
            Get
                Return ResourceManager.GetString("SelectedPaperSizeIsInvalid", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectedRowNotHeader() As String
            Get
                Return ResourceManager.GetString("SelectedRowNotHeader", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectedSetDoesNotLongerExist() As String
            Get
                Return ResourceManager.GetString("SelectedSetDoesNotLongerExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectEstimateToImport() As String
            Get
                Return ResourceManager.GetString("SelectEstimateToImport", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectFields_CaptionGlobals() As String
            Get
                Return ResourceManager.GetString("SelectFields_CaptionGlobals", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectFields_CaptionInput() As String
            Get
                Return ResourceManager.GetString("SelectFields_CaptionInput", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectFields_CaptionOutput() As String
            Get
                Return ResourceManager.GetString("SelectFields_CaptionOutput", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectFields_CaptionOverhead() As String
            Get
                Return ResourceManager.GetString("SelectFields_CaptionOverhead", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectFields_InputFields() As String
            Get
                Return ResourceManager.GetString("SelectFields_InputFields", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectFields_NotExistingInputVariablesDeleted() As String
            Get
                Return ResourceManager.GetString("SelectFields_NotExistingInputVariablesDeleted", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectFields_NotExistingReturnVariablesDeleted() As String
            Get
                Return ResourceManager.GetString("SelectFields_NotExistingReturnVariablesDeleted", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectFileContainingMacros() As String
            Get
                Return ResourceManager.GetString("SelectFileContainingMacros", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectFileExcelMacroSettings() As String
            Get
                Return ResourceManager.GetString("SelectFileExcelMacroSettings", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectFileToUpdate() As String
            Get
                Return ResourceManager.GetString("SelectFileToUpdate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectionHasReferencesToBoq() As String
            Get
                Return ResourceManager.GetString("SelectionHasReferencesToBoq", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectionHasReferencesToBoqForCut() As String
            Get
                Return ResourceManager.GetString("SelectionHasReferencesToBoqForCut", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectionTooLarge() As String
            Get
                Return ResourceManager.GetString("SelectionTooLarge", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectOnlyOneRowToRemoveBranch() As String
            Get
                Return ResourceManager.GetString("SelectOnlyOneRowToRemoveBranch", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectReportProfile() As String
            Get
                Return ResourceManager.GetString("SelectReportProfile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectRequestFirst() As String
            Get
                Return ResourceManager.GetString("SelectRequestFirst", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectResultingFile() As String
            Get
                Return ResourceManager.GetString("SelectResultingFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SelectTaskOrGroup() As String
            Get
                Return ResourceManager.GetString("SelectTaskOrGroup", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SellingPriceColumnsMissing() As String
            Get
                Return ResourceManager.GetString("SellingPriceColumnsMissing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SellingPricesNotMatching() As String
            Get
                Return ResourceManager.GetString("SellingPricesNotMatching", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ServerDatabaseNotAccessible() As String
            Get
                Return ResourceManager.GetString("ServerDatabaseNotAccessible", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Set_JustSet() As String
            Get
                Return ResourceManager.GetString("Set_JustSet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SetAlreadyExistsReplace() As String
            Get
                Return ResourceManager.GetString("SetAlreadyExistsReplace", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SetCalculatonComment() As String
            Get
                Return ResourceManager.GetString("SetCalculatonComment", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SetCompensation() As String
            Get
                Return ResourceManager.GetString("SetCompensation", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SetCompensationComment() As String
            Get
                Return ResourceManager.GetString("SetCompensationComment", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SetCurrencyComment() As String
            Get
                Return ResourceManager.GetString("SetCurrencyComment", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SetDatabasePathDialogDesc() As String
            Get
                Return ResourceManager.GetString("SetDatabasePathDialogDesc", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SetDatabaseWasCreatedSuccessfully() As String
            Get
                Return ResourceManager.GetString("SetDatabaseWasCreatedSuccessfully", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SetID() As String
            Get
                Return ResourceManager.GetString("SetID", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SetNotUpdated() As String
            Get
                Return ResourceManager.GetString("SetNotUpdated", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SetOfFieldsNotFunding() As String
            Get
                Return ResourceManager.GetString("SetOfFieldsNotFunding", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SetOffieldsNotFundingWarning() As String
            Get
                Return ResourceManager.GetString("SetOffieldsNotFundingWarning", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SetResetOption() As String
            Get
                Return ResourceManager.GetString("SetResetOption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SetResetTotal() As String
            Get
                Return ResourceManager.GetString("SetResetTotal", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SetTargetValueFlag() As String
            Get
                Return ResourceManager.GetString("SetTargetValueFlag", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SetTargetValueFunction() As String
            Get
                Return ResourceManager.GetString("SetTargetValueFunction", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SetTimeFrameComment() As String
            Get
                Return ResourceManager.GetString("SetTimeFrameComment", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Settings() As String
            Get
                Return ResourceManager.GetString("Settings", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SettingsAccuratePriceWrong() As String
            Get
                Return ResourceManager.GetString("SettingsAccuratePriceWrong", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SettingsApplication() As String
            Get
                Return ResourceManager.GetString("SettingsApplication", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SettingsAreImposedToPartners() As String
            Get
                Return ResourceManager.GetString("SettingsAreImposedToPartners", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SettingsButton() As String
            Get
                Return ResourceManager.GetString("SettingsButton", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SettingsCommandWrong() As String
            Get
                Return ResourceManager.GetString("SettingsCommandWrong", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SettingsIncludeDocumentsWrong() As String
            Get
                Return ResourceManager.GetString("SettingsIncludeDocumentsWrong", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SettingsIncludeMinutesWrong() As String
            Get
                Return ResourceManager.GetString("SettingsIncludeMinutesWrong", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SetWithSameReferenceAlreadyExist() As String
            Get
                Return ResourceManager.GetString("SetWithSameReferenceAlreadyExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SetWithSameReferenceFieldsAlreadyExist() As String
            Get
                Return ResourceManager.GetString("SetWithSameReferenceFieldsAlreadyExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SetWithTheseReferenceFieldsAlreadyExists() As String
            Get
                Return ResourceManager.GetString("SetWithTheseReferenceFieldsAlreadyExists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SetWithThisReferenceAlreadyExists() As String
            Get
                Return ResourceManager.GetString("SetWithThisReferenceAlreadyExists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ShapeExplorer() As String
            Get
                Return ResourceManager.GetString("ShapeExplorer", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SharedFieldsNeedFormula() As String
            Get
                Return ResourceManager.GetString("SharedFieldsNeedFormula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SharedGuidDoesNotLongerExist() As String
            Get
                Return ResourceManager.GetString("SharedGuidDoesNotLongerExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SheetAppearsDamaged() As String
            Get
                Return ResourceManager.GetString("SheetAppearsDamaged", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SheetNameArticles() As String
            Get
                Return ResourceManager.GetString("SheetNameArticles", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SheetNameData() As String
            Get
                Return ResourceManager.GetString("SheetNameData", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SheetNameIsNotValid() As String
            Get
                Return ResourceManager.GetString("SheetNameIsNotValid", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SheetNamesChanged() As String
            Get
                Return ResourceManager.GetString("SheetNamesChanged", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SheetWasNotFound() As String
            Get
                Return ResourceManager.GetString("SheetWasNotFound", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SheetWithNameAlreadyExists() As String
            Get
                Return ResourceManager.GetString("SheetWithNameAlreadyExists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ShiftInDaysIsWrong() As String
            Get
                Return ResourceManager.GetString("ShiftInDaysIsWrong", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ShiftInDaysMustBeInRange() As String
            Get
                Return ResourceManager.GetString("ShiftInDaysMustBeInRange", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ShortName() As String
            Get
                Return ResourceManager.GetString("ShortName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ShortNameInDb() As String
            Get
                Return ResourceManager.GetString("ShortNameInDb", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ShowIdsInTimeframeReportsRow2() As String
            Get
                Return ResourceManager.GetString("ShowIdsInTimeframeReportsRow2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ShowListOfDescriptions() As String
            Get
                Return ResourceManager.GetString("ShowListOfDescriptions", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ShowListOfReferences() As String
            Get
                Return ResourceManager.GetString("ShowListOfReferences", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ShowListOfReferencesWithCheck() As String
            Get
                Return ResourceManager.GetString("ShowListOfReferencesWithCheck", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ShowSharingColumns() As String
            Get
                Return ResourceManager.GetString("ShowSharingColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ShowValuesIn() As String
            Get
                Return ResourceManager.GetString("ShowValuesIn", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ShowWarningMessagesWhenEditing() As String
            Get
                Return ResourceManager.GetString("ShowWarningMessagesWhenEditing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Similar() As String
            Get
                Return ResourceManager.GetString("Similar", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SizeCouldBeReduced() As String
            Get
                Return ResourceManager.GetString("SizeCouldBeReduced", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Skill() As String
            Get
                Return ResourceManager.GetString("Skill", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SomeAppendixesMayMissing() As String
            Get
                Return ResourceManager.GetString("SomeAppendixesMayMissing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SomeCellsWereLocked() As String
            Get
                Return ResourceManager.GetString("SomeCellsWereLocked", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SomeErrorsWereEncountred() As String
            Get
                Return ResourceManager.GetString("SomeErrorsWereEncountred", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SomeFiguresReturnedErrors() As String
            Get
                Return ResourceManager.GetString("SomeFiguresReturnedErrors", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SomeNotInEstimate() As String
            Get
                Return ResourceManager.GetString("SomeNotInEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SomeSetsAreInNewerDatabase() As String
            Get
                Return ResourceManager.GetString("SomeSetsAreInNewerDatabase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SomeSortFieldsMissing() As String
            Get
                Return ResourceManager.GetString("SomeSortFieldsMissing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SomethingWentWrong() As String
            Get
                Return ResourceManager.GetString("SomethingWentWrong", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SourceRange() As String
            Get
                Return ResourceManager.GetString("SourceRange", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SourceShouldHave2Columns() As String
            Get
                Return ResourceManager.GetString("SourceShouldHave2Columns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SpecialColumnAlreadyExists() As String
            Get
                Return ResourceManager.GetString("SpecialColumnAlreadyExists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SpecialColumnsOnlyWhenSingleColumnSelected() As String
            Get
                Return ResourceManager.GetString("SpecialColumnsOnlyWhenSingleColumnSelected", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Spinner() As String
            Get
                Return ResourceManager.GetString("Spinner", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property stabilo_rouge_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stabilo_rouge_16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property stabilo_vert_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stabilo_vert_16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property StandardProfiles() As String
            Get
                Return ResourceManager.GetString("StandardProfiles", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property StartChaptersMustMatch() As String
            Get
                Return ResourceManager.GetString("StartChaptersMustMatch", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property StartdateFollowsPlanner() As String
            Get
                Return ResourceManager.GetString("StartdateFollowsPlanner", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property StartDateOneCell() As String
            Get
                Return ResourceManager.GetString("StartDateOneCell", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property StartPagingProcess() As String
            Get
                Return ResourceManager.GetString("StartPagingProcess", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property StartPeriod() As String
            Get
                Return ResourceManager.GetString("StartPeriod", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property StartWizardForMergedCells() As String
            Get
                Return ResourceManager.GetString("StartWizardForMergedCells", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property StoreChangesOfWorkbook() As String
            Get
                Return ResourceManager.GetString("StoreChangesOfWorkbook", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property StoredToEstimate() As String
            Get
                Return ResourceManager.GetString("StoredToEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property String1() As String
            Get
                Return ResourceManager.GetString("String1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SubtasksWhereCreatedAndNotAllowed() As String
            Get
                Return ResourceManager.GetString("SubtasksWhereCreatedAndNotAllowed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SumfieldDoesNotLongerExist() As String
            Get
                Return ResourceManager.GetString("SumfieldDoesNotLongerExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Summary() As String
            Get
                Return ResourceManager.GetString("Summary", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Summary_AmountInCurrency() As String
            Get
                Return ResourceManager.GetString("Summary_AmountInCurrency", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Summary_BoQTask() As String
            Get
                Return ResourceManager.GetString("Summary_BoQTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Summary_Chapter() As String
            Get
                Return ResourceManager.GetString("Summary_Chapter", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Summary_CumulativeQuantities() As String
            Get
                Return ResourceManager.GetString("Summary_CumulativeQuantities", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Summary_CustomColumnsCost() As String
            Get
                Return ResourceManager.GetString("Summary_CustomColumnsCost", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Summary_DisplaySubChapters() As String
            Get
                Return ResourceManager.GetString("Summary_DisplaySubChapters", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Summary_FullEstimate() As String
            Get
                Return ResourceManager.GetString("Summary_FullEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Summary_GanttTask() As String
            Get
                Return ResourceManager.GetString("Summary_GanttTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Summary_HideSubChapters() As String
            Get
                Return ResourceManager.GetString("Summary_HideSubChapters", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Summary_KindOfMaterialNotMentioned() As String
            Get
                Return ResourceManager.GetString("Summary_KindOfMaterialNotMentioned", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Summary_Material() As String
            Get
                Return ResourceManager.GetString("Summary_Material", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Summary_MaterialShortcut() As String
            Get
                Return ResourceManager.GetString("Summary_MaterialShortcut", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Summary_OtherCustomColumns() As String
            Get
                Return ResourceManager.GetString("Summary_OtherCustomColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Summary_Task1() As String
            Get
                Return ResourceManager.GetString("Summary_Task1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Summary_Task2() As String
            Get
                Return ResourceManager.GetString("Summary_Task2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Summary_TimeInHours() As String
            Get
                Return ResourceManager.GetString("Summary_TimeInHours", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Summary_TimeInMentionedUnit() As String
            Get
                Return ResourceManager.GetString("Summary_TimeInMentionedUnit", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Summary_TotalCostInCurrency() As String
            Get
                Return ResourceManager.GetString("Summary_TotalCostInCurrency", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Summary_TotalCustomColumns() As String
            Get
                Return ResourceManager.GetString("Summary_TotalCustomColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Summary_TotalMaterial() As String
            Get
                Return ResourceManager.GetString("Summary_TotalMaterial", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Summary_TotalSetOfField() As String
            Get
                Return ResourceManager.GetString("Summary_TotalSetOfField", resourceCulture)
            End Get
        End Property

    End Module
End Namespace
