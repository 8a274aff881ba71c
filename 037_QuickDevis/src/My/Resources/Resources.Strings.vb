Namespace My.Resources

    ''' <summary>
    ''' Resources the estimate windows read that the generated resource module does not declare; their
    ''' values are in Resources.resx beside it.
    ''' </summary>
    Partial Friend Module Resources

        Friend ReadOnly Property ActionNotAllowedInDatabaseOfEstimate() As String
            Get
                Return ResourceManager.GetString("ActionNotAllowedInDatabaseOfEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActivatingCallOffContract() As String
            Get
                Return ResourceManager.GetString("ActivatingCallOffContract", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActiveMinutes() As String
            Get
                Return ResourceManager.GetString("ActiveMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActiveVersion() As String
            Get
                Return ResourceManager.GetString("ActiveVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AddNativeSheets() As String
            Get
                Return ResourceManager.GetString("AddNativeSheets", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AddNewTaskToGroup() As String
            Get
                Return ResourceManager.GetString("AddNewTaskToGroup", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AdjustQuantities() As String
            Get
                Return ResourceManager.GetString("AdjustQuantities", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AdministratorPassword() As String
            Get
                Return ResourceManager.GetString("AdministratorPassword", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AllFiles_Filter() As String
            Get
                Return ResourceManager.GetString("AllFiles_Filter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AllOptionalTasksWillBecomeNotOptional() As String
            Get
                Return ResourceManager.GetString("AllOptionalTasksWillBecomeNotOptional", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AllowDeletionOfMissingKinds() As String
            Get
                Return ResourceManager.GetString("AllowDeletionOfMissingKinds", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AllowHammockTasksInGantt() As String
            Get
                Return ResourceManager.GetString("AllowHammockTasksInGantt", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AllOwners() As String
            Get
                Return ResourceManager.GetString("AllOwners", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AllowUsersToSeeAllFieldsInReports() As String
            Get
                Return ResourceManager.GetString("AllowUsersToSeeAllFieldsInReports", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AllPlannerFiles() As String
            Get
                Return ResourceManager.GetString("AllPlannerFiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AllRatesWillBeUpdated() As String
            Get
                Return ResourceManager.GetString("AllRatesWillBeUpdated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AllReferencesToInternalArticlesMustBeRemoved() As String
            Get
                Return ResourceManager.GetString("AllReferencesToInternalArticlesMustBeRemoved", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AllSpecificSettingsWillBeRemoved() As String
            Get
                Return ResourceManager.GetString("AllSpecificSettingsWillBeRemoved", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AllSpecificSettingsWillBeRemoved2() As String
            Get
                Return ResourceManager.GetString("AllSpecificSettingsWillBeRemoved2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AlreadyImportedSet() As String
            Get
                Return ResourceManager.GetString("AlreadyImportedSet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AlwaysCalculateBoQ() As String
            Get
                Return ResourceManager.GetString("AlwaysCalculateBoQ", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AlwaysCalculateEmbeddedWorkbooks() As String
            Get
                Return ResourceManager.GetString("AlwaysCalculateEmbeddedWorkbooks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AlwaysLoadWBSSheet() As String
            Get
                Return ResourceManager.GetString("AlwaysLoadWBSSheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ANewVersionWasCreated() As String
            Get
                Return ResourceManager.GetString("ANewVersionWasCreated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ANewVersionWasCreated1() As String
            Get
                Return ResourceManager.GetString("ANewVersionWasCreated1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ANewVersionWasCreated2() As String
            Get
                Return ResourceManager.GetString("ANewVersionWasCreated2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Anything() As String
            Get
                Return ResourceManager.GetString("Anything", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property API_CurrenciesMissing() As String
            Get
                Return ResourceManager.GetString("API_CurrenciesMissing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property API_MaterialKindsMissing() As String
            Get
                Return ResourceManager.GetString("API_MaterialKindsMissing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property API_WorkforceKindsMissing() As String
            Get
                Return ResourceManager.GetString("API_WorkforceKindsMissing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ApplicationProperlyConfigured() As String
            Get
                Return ResourceManager.GetString("ApplicationProperlyConfigured", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ApplyFont() As String
            Get
                Return ResourceManager.GetString("ApplyFont", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ApplyFontMinutes() As String
            Get
                Return ResourceManager.GetString("ApplyFontMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ArticleDatabaseCouldNotBeOpened() As String
            Get
                Return ResourceManager.GetString("ArticleDatabaseCouldNotBeOpened", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ArticleDoesntExist() As String
            Get
                Return ResourceManager.GetString("ArticleDoesntExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Articles() As String
            Get
                Return ResourceManager.GetString("Articles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ArticlesCouldNotBeInserted() As String
            Get
                Return ResourceManager.GetString("ArticlesCouldNotBeInserted", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AscenarioMustHaveAName() As String
            Get
                Return ResourceManager.GetString("AscenarioMustHaveAName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AssignGanttTask() As String
            Get
                Return ResourceManager.GetString("AssignGanttTask", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AutoCadINFIsMissing() As String
            Get
                Return ResourceManager.GetString("AutoCadINFIsMissing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AutocadListOfRef() As String
            Get
                Return ResourceManager.GetString("AutocadListOfRef", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AutoCompensateWhenForcedPricesInMinutes() As String
            Get
                Return ResourceManager.GetString("AutoCompensateWhenForcedPricesInMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AutoCompensateWhenForcedPricesInWBS() As String
            Get
                Return ResourceManager.GetString("AutoCompensateWhenForcedPricesInWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AutomaticallyRefreshOverhead() As String
            Get
                Return ResourceManager.GetString("AutomaticallyRefreshOverhead", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Autonumbering_Msg_AutoRenumberWillHappen() As String
            Get
                Return ResourceManager.GetString("Autonumbering_Msg_AutoRenumberWillHappen", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Autonumbering_Msg_CannotRenumber() As String
            Get
                Return ResourceManager.GetString("Autonumbering_Msg_CannotRenumber", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Autonumbering_Msg_ConfirmRenumbering() As String
            Get
                Return ResourceManager.GetString("Autonumbering_Msg_ConfirmRenumbering", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Autonumbering_Msg_EntireEstimateWillBeRenumbered() As String
            Get
                Return ResourceManager.GetString("Autonumbering_Msg_EntireEstimateWillBeRenumbered", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Autonumbering_Msg_SelectedBranchWillBeRenumbered() As String
            Get
                Return ResourceManager.GetString("Autonumbering_Msg_SelectedBranchWillBeRenumbered", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BackgroundColorNotAllowed() As String
            Get
                Return ResourceManager.GetString("BackgroundColorNotAllowed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BadLanguageString() As String
            Get
                Return ResourceManager.GetString("BadLanguageString", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BaseTask() As String
            Get
                Return ResourceManager.GetString("BaseTask", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BlankDescription() As String
            Get
                Return ResourceManager.GetString("BlankDescription", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BookmarkIsWrong() As String
            Get
                Return ResourceManager.GetString("BookmarkIsWrong", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BookmarkName() As String
            Get
                Return ResourceManager.GetString("BookmarkName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BookmarkName2() As String
            Get
                Return ResourceManager.GetString("BookmarkName2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BookmarkNoLongerAvailable() As String
            Get
                Return ResourceManager.GetString("BookmarkNoLongerAvailable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BookmarkNotSetInWBS() As String
            Get
                Return ResourceManager.GetString("BookmarkNotSetInWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BookmarkNotValid() As String
            Get
                Return ResourceManager.GetString("BookmarkNotValid", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BookmarkOfWBSNotFound() As String
            Get
                Return ResourceManager.GetString("BookmarkOfWBSNotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_ActionNotAllowedOnBranches() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_ActionNotAllowedOnBranches", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_Anomaly() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_Anomaly", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_AutonumberingIsSet() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_AutonumberingIsSet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_CannotCreateNewTask() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CannotCreateNewTask", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_CannotDeleteAcrossTasks() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CannotDeleteAcrossTasks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_CannotDeleteFirstRow() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CannotDeleteFirstRow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_CannotDeleteHere() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CannotDeleteHere", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_CannotInsertAtFirstRow() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CannotInsertAtFirstRow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_CannotInsertBetweenTotals() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CannotInsertBetweenTotals", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_CannotInsertMoreThen100() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CannotInsertMoreThen100", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_CannotResetOption() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CannotResetOption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_CannotSetEstimateAsOption() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CannotSetEstimateAsOption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_CopyNotInMultipleAreas() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CopyNotInMultipleAreas", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_CopyNotInMultipleCells() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CopyNotInMultipleCells", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_CopyNotOnLockedCells() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CopyNotOnLockedCells", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_CutNotOnLockedCells() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CutNotOnLockedCells", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_CutNotOnMultipleCells() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CutNotOnMultipleCells", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_CutNotOnMultipleColumns() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CutNotOnMultipleColumns", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_CutOnlyForSingleArea() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CutOnlyForSingleArea", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_ForceAPrice() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_ForceAPrice", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_FormulaEditMode() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_FormulaEditMode", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_GlobalVariableInFormula() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_GlobalVariableInFormula", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_InvalidFormula() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_InvalidFormula", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_InvalidPricePerUnit() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_InvalidPricePerUnit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_InvalidTotalPrice() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_InvalidTotalPrice", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_NoFormulaAllowed() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_NoFormulaAllowed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_NumberOfColumnsIsLimited() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_NumberOfColumnsIsLimited", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_PosOnScreen() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_PosOnScreen", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_ShouldTheFormula() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_ShouldTheFormula", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_ThisCellMustRemainBlank() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_ThisCellMustRemainBlank", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Options() As String
            Get
                Return ResourceManager.GetString("BoQ_Options", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_TotalAmount() As String
            Get
                Return ResourceManager.GetString("BoQ_TotalAmount", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_TotalChapter() As String
            Get
                Return ResourceManager.GetString("BoQ_TotalChapter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_TotalExcludingVAT() As String
            Get
                Return ResourceManager.GetString("BoQ_TotalExcludingVAT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_TotalIncludingVAT() As String
            Get
                Return ResourceManager.GetString("BoQ_TotalIncludingVAT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_VATRate() As String
            Get
                Return ResourceManager.GetString("BoQ_VATRate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BOQCannotBeLoaded() As String
            Get
                Return ResourceManager.GetString("BOQCannotBeLoaded", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoqHasReferencesToThisSet() As String
            Get
                Return ResourceManager.GetString("BoqHasReferencesToThisSet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQMinutes() As String
            Get
                Return ResourceManager.GetString("BoQMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQReferencesDestroyed() As String
            Get
                Return ResourceManager.GetString("BoQReferencesDestroyed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQTasks() As String
            Get
                Return ResourceManager.GetString("BoQTasks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQXLS_Allocate() As String
            Get
                Return ResourceManager.GetString("BoQXLS_Allocate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQXLS_Document() As String
            Get
                Return ResourceManager.GetString("BoQXLS_Document", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQXLS_Estimate() As String
            Get
                Return ResourceManager.GetString("BoQXLS_Estimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQXLS_HasWBSVariables() As String
            Get
                Return ResourceManager.GetString("BoQXLS_HasWBSVariables", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQXLS_MergeID() As String
            Get
                Return ResourceManager.GetString("BoQXLS_MergeID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQXLS_MergingDate() As String
            Get
                Return ResourceManager.GetString("BoQXLS_MergingDate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQXLS_MergingVersion() As String
            Get
                Return ResourceManager.GetString("BoQXLS_MergingVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQXLS_Owner() As String
            Get
                Return ResourceManager.GetString("BoQXLS_Owner", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQXLS_Progress() As String
            Get
                Return ResourceManager.GetString("BoQXLS_Progress", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQXLS_SourceFile() As String
            Get
                Return ResourceManager.GetString("BoQXLS_SourceFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQXLS_TopDown() As String
            Get
                Return ResourceManager.GetString("BoQXLS_TopDown", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQXLS_TopDownCostOfLabor() As String
            Get
                Return ResourceManager.GetString("BoQXLS_TopDownCostOfLabor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQXLS_TopDownCostOfNonLabor() As String
            Get
                Return ResourceManager.GetString("BoQXLS_TopDownCostOfNonLabor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQXLS_TopDownHours() As String
            Get
                Return ResourceManager.GetString("BoQXLS_TopDownHours", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQXLS_TopDownTotalCost() As String
            Get
                Return ResourceManager.GetString("BoQXLS_TopDownTotalCost", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQXLS_VariablesWorkbook() As String
            Get
                Return ResourceManager.GetString("BoQXLS_VariablesWorkbook", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQXLS_VAT() As String
            Get
                Return ResourceManager.GetString("BoQXLS_VAT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQXLS_Workbook() As String
            Get
                Return ResourceManager.GetString("BoQXLS_Workbook", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BranchesOnly() As String
            Get
                Return ResourceManager.GetString("BranchesOnly", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BranchWouldBecomeOrphan() As String
            Get
                Return ResourceManager.GetString("BranchWouldBecomeOrphan", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BreakdownExtraDimension() As String
            Get
                Return ResourceManager.GetString("BreakdownExtraDimension", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BreakdownSheetsCannotBeHidden() As String
            Get
                Return ResourceManager.GetString("BreakdownSheetsCannotBeHidden", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BreakdownWithNativeCurrency1() As String
            Get
                Return ResourceManager.GetString("BreakdownWithNativeCurrency1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BreakdownWithNativeCurrency2() As String
            Get
                Return ResourceManager.GetString("BreakdownWithNativeCurrency2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BuildingPage() As String
            Get
                Return ResourceManager.GetString("BuildingPage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BuildingPDFFile() As String
            Get
                Return ResourceManager.GetString("BuildingPDFFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BuildTree() As String
            Get
                Return ResourceManager.GetString("BuildTree", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CalculateAfterEditingInMinutes() As String
            Get
                Return ResourceManager.GetString("CalculateAfterEditingInMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CalculateAfterInsertDeleteRowsInMinutes() As String
            Get
                Return ResourceManager.GetString("CalculateAfterInsertDeleteRowsInMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CalculateAllAfterEveryChange() As String
            Get
                Return ResourceManager.GetString("CalculateAllAfterEveryChange", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CalculationProblemsOnFreeze() As String
            Get
                Return ResourceManager.GetString("CalculationProblemsOnFreeze", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Cannot_Create_File() As String
            Get
                Return ResourceManager.GetString("Cannot_Create_File", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotAccessFile() As String
            Get
                Return ResourceManager.GetString("CannotAccessFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotAccessInRowDoc() As String
            Get
                Return ResourceManager.GetString("CannotAccessInRowDoc", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotAdaptShowHideBookmarks() As String
            Get
                Return ResourceManager.GetString("CannotAdaptShowHideBookmarks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotBreakLinkForSetsExceedingMaxDepth() As String
            Get
                Return ResourceManager.GetString("CannotBreakLinkForSetsExceedingMaxDepth", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotChangeAtSameTime() As String
            Get
                Return ResourceManager.GetString("CannotChangeAtSameTime", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotClearCells() As String
            Get
                Return ResourceManager.GetString("CannotClearCells", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotClearEntireColumn() As String
            Get
                Return ResourceManager.GetString("CannotClearEntireColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotClearTempDir() As String
            Get
                Return ResourceManager.GetString("CannotClearTempDir", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCloseDialogWithInvalidReferences() As String
            Get
                Return ResourceManager.GetString("CannotCloseDialogWithInvalidReferences", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCopyBecauseSource() As String
            Get
                Return ResourceManager.GetString("CannotCopyBecauseSource", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCopyBecauseTarget() As String
            Get
                Return ResourceManager.GetString("CannotCopyBecauseTarget", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCopyCells() As String
            Get
                Return ResourceManager.GetString("CannotCopyCells", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCopyDifferentExtension() As String
            Get
                Return ResourceManager.GetString("CannotCopyDifferentExtension", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCopyDownInAreaFromBase() As String
            Get
                Return ResourceManager.GetString("CannotCopyDownInAreaFromBase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCopyFileTo() As String
            Get
                Return ResourceManager.GetString("CannotCopyFileTo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCopyNonJuxtaosedCells() As String
            Get
                Return ResourceManager.GetString("CannotCopyNonJuxtaosedCells", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCopyToTarget() As String
            Get
                Return ResourceManager.GetString("CannotCopyToTarget", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCreateBOQ() As String
            Get
                Return ResourceManager.GetString("CannotCreateBOQ", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCreateCostsAreWrong() As String
            Get
                Return ResourceManager.GetString("CannotCreateCostsAreWrong", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCreateCurrentMinute() As String
            Get
                Return ResourceManager.GetString("CannotCreateCurrentMinute", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCreateFile() As String
            Get
                Return ResourceManager.GetString("CannotCreateFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCreateGLVWorkbook() As String
            Get
                Return ResourceManager.GetString("CannotCreateGLVWorkbook", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCreateMacroFile() As String
            Get
                Return ResourceManager.GetString("CannotCreateMacroFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCreateMinutesWorkbook() As String
            Get
                Return ResourceManager.GetString("CannotCreateMinutesWorkbook", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCreateNomenclatures() As String
            Get
                Return ResourceManager.GetString("CannotCreateNomenclatures", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCreateOverheadWorkbook() As String
            Get
                Return ResourceManager.GetString("CannotCreateOverheadWorkbook", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCreateProfileReport() As String
            Get
                Return ResourceManager.GetString("CannotCreateProfileReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCreateReport() As String
            Get
                Return ResourceManager.GetString("CannotCreateReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCreateSellingPricesAreWrong() As String
            Get
                Return ResourceManager.GetString("CannotCreateSellingPricesAreWrong", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCreateWBS() As String
            Get
                Return ResourceManager.GetString("CannotCreateWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCustomizeOverhead() As String
            Get
                Return ResourceManager.GetString("CannotCustomizeOverhead", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCustomizeOverheadTitle() As String
            Get
                Return ResourceManager.GetString("CannotCustomizeOverheadTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotDefineWBSVariablesHere() As String
            Get
                Return ResourceManager.GetString("CannotDefineWBSVariablesHere", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotDeleteCurrencyOfEstimateRow() As String
            Get
                Return ResourceManager.GetString("CannotDeleteCurrencyOfEstimateRow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotDeleteFirstColumn() As String
            Get
                Return ResourceManager.GetString("CannotDeleteFirstColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotDeleteRows() As String
            Get
                Return ResourceManager.GetString("CannotDeleteRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotDeleteSpecifiedFile() As String
            Get
                Return ResourceManager.GetString("CannotDeleteSpecifiedFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotDeleteThisfile() As String
            Get
                Return ResourceManager.GetString("CannotDeleteThisfile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotDisplayAllRowsSorted() As String
            Get
                Return ResourceManager.GetString("CannotDisplayAllRowsSorted", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotDoActionBecauseCircularReference() As String
            Get
                Return ResourceManager.GetString("CannotDoActionBecauseCircularReference", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotDuplicateFile() As String
            Get
                Return ResourceManager.GetString("CannotDuplicateFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotEditSelectionInAreaFromBase() As String
            Get
                Return ResourceManager.GetString("CannotEditSelectionInAreaFromBase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotEditWBSVariablesWorkbooks() As String
            Get
                Return ResourceManager.GetString("CannotEditWBSVariablesWorkbooks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotExportFromOutsideMV() As String
            Get
                Return ResourceManager.GetString("CannotExportFromOutsideMV", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotExportPlanner() As String
            Get
                Return ResourceManager.GetString("CannotExportPlanner", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotExportWBS() As String
            Get
                Return ResourceManager.GetString("CannotExportWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotFindArticleInEstimate() As String
            Get
                Return ResourceManager.GetString("CannotFindArticleInEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotFindExcelMacro() As String
            Get
                Return ResourceManager.GetString("CannotFindExcelMacro", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotFindManagementModule() As String
            Get
                Return ResourceManager.GetString("CannotFindManagementModule", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotFindProjectPlanner() As String
            Get
                Return ResourceManager.GetString("CannotFindProjectPlanner", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotFindRequestedSheet() As String
            Get
                Return ResourceManager.GetString("CannotFindRequestedSheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotGetBookmarkOnSelectedRow() As String
            Get
                Return ResourceManager.GetString("CannotGetBookmarkOnSelectedRow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotHideOutsideVisibleArea() As String
            Get
                Return ResourceManager.GetString("CannotHideOutsideVisibleArea", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotImportFromColumnX() As String
            Get
                Return ResourceManager.GetString("CannotImportFromColumnX", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotImportFromUser() As String
            Get
                Return ResourceManager.GetString("CannotImportFromUser", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotImportHere() As String
            Get
                Return ResourceManager.GetString("CannotImportHere", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotImportToSelectedColumn() As String
            Get
                Return ResourceManager.GetString("CannotImportToSelectedColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotImportValues() As String
            Get
                Return ResourceManager.GetString("CannotImportValues", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotIncreaseSetDepthBecauseMaxReached() As String
            Get
                Return ResourceManager.GetString("CannotIncreaseSetDepthBecauseMaxReached", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotInsert100Rows() As String
            Get
                Return ResourceManager.GetString("CannotInsert100Rows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotInsertFormulasWhenFormulaForQuantityColumn() As String
            Get
                Return ResourceManager.GetString("CannotInsertFormulasWhenFormulaForQuantityColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotInsertFreeFields() As String
            Get
                Return ResourceManager.GetString("CannotInsertFreeFields", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotInsertInSelectedArea() As String
            Get
                Return ResourceManager.GetString("CannotInsertInSelectedArea", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotInsertRowsAfterTotalRow() As String
            Get
                Return ResourceManager.GetString("CannotInsertRowsAfterTotalRow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotLinkToOwnTask() As String
            Get
                Return ResourceManager.GetString("CannotLinkToOwnTask", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotMerge() As String
            Get
                Return ResourceManager.GetString("CannotMerge", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotMoveRowsToBase() As String
            Get
                Return ResourceManager.GetString("CannotMoveRowsToBase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotNonTrasnparentFromNonTransparent() As String
            Get
                Return ResourceManager.GetString("CannotNonTrasnparentFromNonTransparent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotNonTrasnparentFromNonTransparentTitle() As String
            Get
                Return ResourceManager.GetString("CannotNonTrasnparentFromNonTransparentTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotOpenDatabaseConnection() As String
            Get
                Return ResourceManager.GetString("CannotOpenDatabaseConnection", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotOpenExcel() As String
            Get
                Return ResourceManager.GetString("CannotOpenExcel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotOpenFile() As String
            Get
                Return ResourceManager.GetString("CannotOpenFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotOpenMacroSettings() As String
            Get
                Return ResourceManager.GetString("CannotOpenMacroSettings", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotOpenReferredDatabase() As String
            Get
                Return ResourceManager.GetString("CannotOpenReferredDatabase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotPaseDataFromExcel() As String
            Get
                Return ResourceManager.GetString("CannotPaseDataFromExcel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotPasteOnMultipleCellsFromBase() As String
            Get
                Return ResourceManager.GetString("CannotPasteOnMultipleCellsFromBase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotPasteToLockedCells() As String
            Get
                Return ResourceManager.GetString("CannotPasteToLockedCells", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotPasteToNonJuxtaosedCells() As String
            Get
                Return ResourceManager.GetString("CannotPasteToNonJuxtaosedCells", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotPasteToSelectedColumns() As String
            Get
                Return ResourceManager.GetString("CannotPasteToSelectedColumns", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotPastToSelectedCells() As String
            Get
                Return ResourceManager.GetString("CannotPastToSelectedCells", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotPushDatabaseToDatabase() As String
            Get
                Return ResourceManager.GetString("CannotPushDatabaseToDatabase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotPushOverheadMinuteToDatabase() As String
            Get
                Return ResourceManager.GetString("CannotPushOverheadMinuteToDatabase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotReachGlobalVariableFromQDVBrowser() As String
            Get
                Return ResourceManager.GetString("CannotReachGlobalVariableFromQDVBrowser", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotReachGoal() As String
            Get
                Return ResourceManager.GetString("CannotReachGoal", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotReachPlannerTabInThisContext() As String
            Get
                Return ResourceManager.GetString("CannotReachPlannerTabInThisContext", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotReachWBSTaskFromQDVBrowser() As String
            Get
                Return ResourceManager.GetString("CannotReachWBSTaskFromQDVBrowser", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotReadBookmark() As String
            Get
                Return ResourceManager.GetString("CannotReadBookmark", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotReadDocument() As String
            Get
                Return ResourceManager.GetString("CannotReadDocument", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotReadDocumentError() As String
            Get
                Return ResourceManager.GetString("CannotReadDocumentError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotReadFrom() As String
            Get
                Return ResourceManager.GetString("CannotReadFrom", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotReadFromSource() As String
            Get
                Return ResourceManager.GetString("CannotReadFromSource", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotReadFromSourceColumn() As String
            Get
                Return ResourceManager.GetString("CannotReadFromSourceColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotRecordTPMap() As String
            Get
                Return ResourceManager.GetString("CannotRecordTPMap", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotRefresh() As String
            Get
                Return ResourceManager.GetString("CannotRefresh", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotRemFile() As String
            Get
                Return ResourceManager.GetString("CannotRemFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotRemoveMainBranch() As String
            Get
                Return ResourceManager.GetString("CannotRemoveMainBranch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotRemoveVariables() As String
            Get
                Return ResourceManager.GetString("CannotRemoveVariables", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotRollbackOperation() As String
            Get
                Return ResourceManager.GetString("CannotRollbackOperation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotRunMacro() As String
            Get
                Return ResourceManager.GetString("CannotRunMacro", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotSaveScenariosToEstimate() As String
            Get
                Return ResourceManager.GetString("CannotSaveScenariosToEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotSaveTo() As String
            Get
                Return ResourceManager.GetString("CannotSaveTo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotSaveToOldFormat() As String
            Get
                Return ResourceManager.GetString("CannotSaveToOldFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotSelectPlannerTaskFromQDVBrowser() As String
            Get
                Return ResourceManager.GetString("CannotSelectPlannerTaskFromQDVBrowser", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotSetByTotalWhenQty0() As String
            Get
                Return ResourceManager.GetString("CannotSetByTotalWhenQty0", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotStoreBookmark() As String
            Get
                Return ResourceManager.GetString("CannotStoreBookmark", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotUnlockBecauseCalcErrors() As String
            Get
                Return ResourceManager.GetString("CannotUnlockBecauseCalcErrors", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotUnlockBecauseGlobalVar() As String
            Get
                Return ResourceManager.GetString("CannotUnlockBecauseGlobalVar", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotUnlockBecauseGlobalVars() As String
            Get
                Return ResourceManager.GetString("CannotUnlockBecauseGlobalVars", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotUnlockBecauseNoSync() As String
            Get
                Return ResourceManager.GetString("CannotUnlockBecauseNoSync", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotUnlockBecauseSignatures() As String
            Get
                Return ResourceManager.GetString("CannotUnlockBecauseSignatures", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotUpdateNonExistingArticle() As String
            Get
                Return ResourceManager.GetString("CannotUpdateNonExistingArticle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotUseFieldManager() As String
            Get
                Return ResourceManager.GetString("CannotUseFieldManager", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotUseScenariosInThisContext() As String
            Get
                Return ResourceManager.GetString("CannotUseScenariosInThisContext", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotWriteToLocalMachine() As String
            Get
                Return ResourceManager.GetString("CannotWriteToLocalMachine", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotWriteToTarget() As String
            Get
                Return ResourceManager.GetString("CannotWriteToTarget", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CanOnlyImportToAFreeColumn() As String
            Get
                Return ResourceManager.GetString("CanOnlyImportToAFreeColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CanotCopyBecauseCombination() As String
            Get
                Return ResourceManager.GetString("CanotCopyBecauseCombination", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CantFindBmk() As String
            Get
                Return ResourceManager.GetString("CantFindBmk", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CantManageInsertBMK() As String
            Get
                Return ResourceManager.GetString("CantManageInsertBMK", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CellHasNoMeaningAtTopOfASet() As String
            Get
                Return ResourceManager.GetString("CellHasNoMeaningAtTopOfASet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CellHasNoMeaningForARowOutsideASet() As String
            Get
                Return ResourceManager.GetString("CellHasNoMeaningForARowOutsideASet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CellHasNoMeaningForRowsOutsideSet() As String
            Get
                Return ResourceManager.GetString("CellHasNoMeaningForRowsOutsideSet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CellHasNoMeaningWhenThrougputHasNoValue() As String
            Get
                Return ResourceManager.GetString("CellHasNoMeaningWhenThrougputHasNoValue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CentralizedStorage() As String
            Get
                Return ResourceManager.GetString("CentralizedStorage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ChangeDone() As String
            Get
                Return ResourceManager.GetString("ChangeDone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ChangingCellMustBeAValidCell() As String
            Get
                Return ResourceManager.GetString("ChangingCellMustBeAValidCell", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ChangingMustBeOneCellOnly() As String
            Get
                Return ResourceManager.GetString("ChangingMustBeOneCellOnly", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CheckFirstInEstimate() As String
            Get
                Return ResourceManager.GetString("CheckFirstInEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CheckForSumOfGroups() As String
            Get
                Return ResourceManager.GetString("CheckForSumOfGroups", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CheckIfFileIsNotInUse() As String
            Get
                Return ResourceManager.GetString("CheckIfFileIsNotInUse", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CheckValueBlankRowHeight() As String
            Get
                Return ResourceManager.GetString("CheckValueBlankRowHeight", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ChildEstimateInvalid() As String
            Get
                Return ResourceManager.GetString("ChildEstimateInvalid", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ChildEstimateIsLocked() As String
            Get
                Return ResourceManager.GetString("ChildEstimateIsLocked", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ChildEstimateMustBeCalculatedBeforeImport() As String
            Get
                Return ResourceManager.GetString("ChildEstimateMustBeCalculatedBeforeImport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ChildEstimatesHaveBeenCreated() As String
            Get
                Return ResourceManager.GetString("ChildEstimatesHaveBeenCreated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ChildIsNotRegistered() As String
            Get
                Return ResourceManager.GetString("ChildIsNotRegistered", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ChildsCannotBeCreated() As String
            Get
                Return ResourceManager.GetString("ChildsCannotBeCreated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CircularReferencesInDB() As String
            Get
                Return ResourceManager.GetString("CircularReferencesInDB", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Clear() As String
            Get
                Return ResourceManager.GetString("Clear", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ClearProfileList() As String
            Get
                Return ResourceManager.GetString("ClearProfileList", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CloseComment() As String
            Get
                Return ResourceManager.GetString("CloseComment", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property COCAndAutomaticCompensation() As String
            Get
                Return ResourceManager.GetString("COCAndAutomaticCompensation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property COCAndForcedPrices() As String
            Get
                Return ResourceManager.GetString("COCAndForcedPrices", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property COCAndLinkedTasks() As String
            Get
                Return ResourceManager.GetString("COCAndLinkedTasks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property COCAndTargetHandling() As String
            Get
                Return ResourceManager.GetString("COCAndTargetHandling", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CoefficientsMustBeNumeric() As String
            Get
                Return ResourceManager.GetString("CoefficientsMustBeNumeric", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CollapsingNotAllowedWhenFindOpen() As String
            Get
                Return ResourceManager.GetString("CollapsingNotAllowedWhenFindOpen", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ColorIsTakenFromHeaderRow() As String
            Get
                Return ResourceManager.GetString("ColorIsTakenFromHeaderRow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Column_NewFreeColumn() As String
            Get
                Return ResourceManager.GetString("Column_NewFreeColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ColumnHasBeenCopied() As String
            Get
                Return ResourceManager.GetString("ColumnHasBeenCopied", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ColumnIdDoesNotLongerExist() As String
            Get
                Return ResourceManager.GetString("ColumnIdDoesNotLongerExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ColumnIdentifierCannotBeEmpty() As String
            Get
                Return ResourceManager.GetString("ColumnIdentifierCannotBeEmpty", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ColumnIdentifierMustBeUnique() As String
            Get
                Return ResourceManager.GetString("ColumnIdentifierMustBeUnique", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ColumnIDNotValid() As String
            Get
                Return ResourceManager.GetString("ColumnIDNotValid", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ColumnIsMissing() As String
            Get
                Return ResourceManager.GetString("ColumnIsMissing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ColumnsOutsideBoundaries() As String
            Get
                Return ResourceManager.GetString("ColumnsOutsideBoundaries", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ColumnWidthsCouldNotBeApplied() As String
            Get
                Return ResourceManager.GetString("ColumnWidthsCouldNotBeApplied", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CompatibleWithVersion7_11() As String
            Get
                Return ResourceManager.GetString("CompatibleWithVersion7_11", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CompensateImmediatelyInWBS() As String
            Get
                Return ResourceManager.GetString("CompensateImmediatelyInWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ComputeAll() As String
            Get
                Return ResourceManager.GetString("ComputeAll", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ComputeCosts() As String
            Get
                Return ResourceManager.GetString("ComputeCosts", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CondensedWBS() As String
            Get
                Return ResourceManager.GetString("CondensedWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConfiguredPathDoesNotExist() As String
            Get
                Return ResourceManager.GetString("ConfiguredPathDoesNotExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConfirmNewPassword() As String
            Get
                Return ResourceManager.GetString("ConfirmNewPassword", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConfirmRemoveDerogations() As String
            Get
                Return ResourceManager.GetString("ConfirmRemoveDerogations", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConfirmRemoveTasksAndBranches() As String
            Get
                Return ResourceManager.GetString("ConfirmRemoveTasksAndBranches", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConnectionToPMNotPossible() As String
            Get
                Return ResourceManager.GetString("ConnectionToPMNotPossible", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContainsNoReference() As String
            Get
                Return ResourceManager.GetString("ContainsNoReference", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContentAlreadyPushed() As String
            Get
                Return ResourceManager.GetString("ContentAlreadyPushed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContentComesFromBase() As String
            Get
                Return ResourceManager.GetString("ContentComesFromBase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContentsNotAllowedForSharedEstimates() As String
            Get
                Return ResourceManager.GetString("ContentsNotAllowedForSharedEstimates", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContextMenu_CopyDown() As String
            Get
                Return ResourceManager.GetString("ContextMenu_CopyDown", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContextMenu_CopyFirstRow() As String
            Get
                Return ResourceManager.GetString("ContextMenu_CopyFirstRow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContextMenu_CutRows() As String
            Get
                Return ResourceManager.GetString("ContextMenu_CutRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContextMenu_DecreaseDepth() As String
            Get
                Return ResourceManager.GetString("ContextMenu_DecreaseDepth", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContextMenu_GroupRows() As String
            Get
                Return ResourceManager.GetString("ContextMenu_GroupRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContextMenu_IncreaseDepth() As String
            Get
                Return ResourceManager.GetString("ContextMenu_IncreaseDepth", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContextMenu_InsertBefore() As String
            Get
                Return ResourceManager.GetString("ContextMenu_InsertBefore", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContextMenu_InsertReferences() As String
            Get
                Return ResourceManager.GetString("ContextMenu_InsertReferences", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContextMenu_InsertRows() As String
            Get
                Return ResourceManager.GetString("ContextMenu_InsertRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContextMenu_MoveColumnLeft() As String
            Get
                Return ResourceManager.GetString("ContextMenu_MoveColumnLeft", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContextMenu_MoveColumnRight() As String
            Get
                Return ResourceManager.GetString("ContextMenu_MoveColumnRight", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContextMenu_PasteCell() As String
            Get
                Return ResourceManager.GetString("ContextMenu_PasteCell", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContextMenu_PasteRows() As String
            Get
                Return ResourceManager.GetString("ContextMenu_PasteRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContextMenu_RemoveRows() As String
            Get
                Return ResourceManager.GetString("ContextMenu_RemoveRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContextMenu_RenumberAllTasks() As String
            Get
                Return ResourceManager.GetString("ContextMenu_RenumberAllTasks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContextMenu_Summary() As String
            Get
                Return ResourceManager.GetString("ContextMenu_Summary", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContextMenu_UngroupRows() As String
            Get
                Return ResourceManager.GetString("ContextMenu_UngroupRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContextMenu_UpdateRows() As String
            Get
                Return ResourceManager.GetString("ContextMenu_UpdateRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContinueAnyway() As String
            Get
                Return ResourceManager.GetString("ContinueAnyway", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContinueAnyway2() As String
            Get
                Return ResourceManager.GetString("ContinueAnyway2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ContinueWithSettings() As String
            Get
                Return ResourceManager.GetString("ContinueWithSettings", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ControlsNotPossibleInFrozenEstimate() As String
            Get
                Return ResourceManager.GetString("ControlsNotPossibleInFrozenEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CopyAllValuesToColumn() As String
            Get
                Return ResourceManager.GetString("CopyAllValuesToColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CopyExternalFileOk() As String
            Get
                Return ResourceManager.GetString("CopyExternalFileOk", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CostAndTimeDetailsForTimeframes() As String
            Get
                Return ResourceManager.GetString("CostAndTimeDetailsForTimeframes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CostPerHour() As String
            Get
                Return ResourceManager.GetString("CostPerHour", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CouldNotCopyFromTempSheet() As String
            Get
                Return ResourceManager.GetString("CouldNotCopyFromTempSheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CreateChildEstimateFor() As String
            Get
                Return ResourceManager.GetString("CreateChildEstimateFor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CreateChildEstimates() As String
            Get
                Return ResourceManager.GetString("CreateChildEstimates", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CreateEstimateForParent() As String
            Get
                Return ResourceManager.GetString("CreateEstimateForParent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CreateNewEstimate() As String
            Get
                Return ResourceManager.GetString("CreateNewEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CreateReport() As String
            Get
                Return ResourceManager.GetString("CreateReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CreateTreeConfirmation() As String
            Get
                Return ResourceManager.GetString("CreateTreeConfirmation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CreateWorkbook() As String
            Get
                Return ResourceManager.GetString("CreateWorkbook", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CreatingLinks() As String
            Get
                Return ResourceManager.GetString("CreatingLinks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CreationDate() As String
            Get
                Return ResourceManager.GetString("CreationDate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CtrlWIsNotActived() As String
            Get
                Return ResourceManager.GetString("CtrlWIsNotActived", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CurrenciesAreDifferent() As String
            Get
                Return ResourceManager.GetString("CurrenciesAreDifferent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CurrenciesMismatch() As String
            Get
                Return ResourceManager.GetString("CurrenciesMismatch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CurrencyMismatchNonTransparent() As String
            Get
                Return ResourceManager.GetString("CurrencyMismatchNonTransparent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CurrentActiveVersion() As String
            Get
                Return ResourceManager.GetString("CurrentActiveVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CurrentEstimateIsLinkedToPM() As String
            Get
                Return ResourceManager.GetString("CurrentEstimateIsLinkedToPM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CurrentEstimateNeedsReIndex() As String
            Get
                Return ResourceManager.GetString("CurrentEstimateNeedsReIndex", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CurrentlyPaging() As String
            Get
                Return ResourceManager.GetString("CurrentlyPaging", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CurrentlyPagingPleaseWait() As String
            Get
                Return ResourceManager.GetString("CurrentlyPagingPleaseWait", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CurrentPage() As String
            Get
                Return ResourceManager.GetString("CurrentPage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CurrentSelectedBanchDoesntMatch() As String
            Get
                Return ResourceManager.GetString("CurrentSelectedBanchDoesntMatch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CurrentSelectionNotAllowed() As String
            Get
                Return ResourceManager.GetString("CurrentSelectionNotAllowed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CurrentVersion() As String
            Get
                Return ResourceManager.GetString("CurrentVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CyclicReferencesInSets() As String
            Get
                Return ResourceManager.GetString("CyclicReferencesInSets", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Database() As String
            Get
                Return ResourceManager.GetString("Database", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DatabaseCompacted() As String
            Get
                Return ResourceManager.GetString("DatabaseCompacted", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DatabaseOfEstimateHasBeenUsedForOldProgress() As String
            Get
                Return ResourceManager.GetString("DatabaseOfEstimateHasBeenUsedForOldProgress", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataHasBeenInserted() As String
            Get
                Return ResourceManager.GetString("DataHasBeenInserted", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataLocatedInChildTaskWillBeRemoved() As String
            Get
                Return ResourceManager.GetString("DataLocatedInChildTaskWillBeRemoved", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DbaseMain() As String
            Get
                Return ResourceManager.GetString("DbaseMain", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DecreasingNrOfPeriods() As String
            Get
                Return ResourceManager.GetString("DecreasingNrOfPeriods", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DefaultProfileLoaded() As String
            Get
                Return ResourceManager.GetString("DefaultProfileLoaded", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DefinitionsForList() As String
            Get
                Return ResourceManager.GetString("DefinitionsForList", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DefinitionsForSetOfField() As String
            Get
                Return ResourceManager.GetString("DefinitionsForSetOfField", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DefinitionsOf() As String
            Get
                Return ResourceManager.GetString("DefinitionsOf", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DeleteAllInMinutes() As String
            Get
                Return ResourceManager.GetString("DeleteAllInMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DeleteDocument() As String
            Get
                Return ResourceManager.GetString("DeleteDocument", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DeleteFieldsHavingFormula() As String
            Get
                Return ResourceManager.GetString("DeleteFieldsHavingFormula", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DeleteMacro2() As String
            Get
                Return ResourceManager.GetString("DeleteMacro2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DeleteMinutesWhenDraggingToWBS() As String
            Get
                Return ResourceManager.GetString("DeleteMinutesWhenDraggingToWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DeleteProfiles() As String
            Get
                Return ResourceManager.GetString("DeleteProfiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DeleteWorkbook() As String
            Get
                Return ResourceManager.GetString("DeleteWorkbook", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DeletionOnlyInEditMode() As String
            Get
                Return ResourceManager.GetString("DeletionOnlyInEditMode", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Depth() As String
            Get
                Return ResourceManager.GetString("Depth", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DeviationForced() As String
            Get
                Return ResourceManager.GetString("DeviationForced", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DifferentOwnerTypes() As String
            Get
                Return ResourceManager.GetString("DifferentOwnerTypes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DisplayPlannerAsWBS() As String
            Get
                Return ResourceManager.GetString("DisplayPlannerAsWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DisplayTopDownColumns() As String
            Get
                Return ResourceManager.GetString("DisplayTopDownColumns", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DocHasTOC() As String
            Get
                Return ResourceManager.GetString("DocHasTOC", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DocumentHasNoTable() As String
            Get
                Return ResourceManager.GetString("DocumentHasNoTable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property doesnotexistinWBStemplate() As String
            Get
                Return ResourceManager.GetString("doesnotexistinWBStemplate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DontBringMessageWhenFormulaIsNotCompatibleWithLinksOfDb() As String
            Get
                Return ResourceManager.GetString("DontBringMessageWhenFormulaIsNotCompatibleWithLinksOfDb", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DoubleColumn() As String
            Get
                Return ResourceManager.GetString("DoubleColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DoYouReallyWantToRemoveAllTasks() As String
            Get
                Return ResourceManager.GetString("DoYouReallyWantToRemoveAllTasks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DoYouWantToImportExcelFile() As String
            Get
                Return ResourceManager.GetString("DoYouWantToImportExcelFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DoYouWantToImportMatchingTasks() As String
            Get
                Return ResourceManager.GetString("DoYouWantToImportMatchingTasks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DoYouWantToImportOutdatedChild() As String
            Get
                Return ResourceManager.GetString("DoYouWantToImportOutdatedChild", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DoYouWantToRemoveGanttTask() As String
            Get
                Return ResourceManager.GetString("DoYouWantToRemoveGanttTask", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DoYouWantToShowStoredValues() As String
            Get
                Return ResourceManager.GetString("DoYouWantToShowStoredValues", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DoYouWishToCopyParent() As String
            Get
                Return ResourceManager.GetString("DoYouWishToCopyParent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DoYouWishToIncludeCurvesFor() As String
            Get
                Return ResourceManager.GetString("DoYouWishToIncludeCurvesFor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DoYouWishToKeepDataArticles() As String
            Get
                Return ResourceManager.GetString("DoYouWishToKeepDataArticles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DoYouWishToKeepDataSerts() As String
            Get
                Return ResourceManager.GetString("DoYouWishToKeepDataSerts", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DoYouWishToRemoveTheSourceFromTheList() As String
            Get
                Return ResourceManager.GetString("DoYouWishToRemoveTheSourceFromTheList", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DummySheet() As String
            Get
                Return ResourceManager.GetString("DummySheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DuplicatedIdentifier() As String
            Get
                Return ResourceManager.GetString("DuplicatedIdentifier", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DuplicatedInWBS() As String
            Get
                Return ResourceManager.GetString("DuplicatedInWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Edit() As String
            Get
                Return ResourceManager.GetString("Edit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EditColumnX() As String
            Get
                Return ResourceManager.GetString("EditColumnX", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EditDatabaseOfEstimatesInMinutes() As String
            Get
                Return ResourceManager.GetString("EditDatabaseOfEstimatesInMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EditDocument() As String
            Get
                Return ResourceManager.GetString("EditDocument", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EditGuid() As String
            Get
                Return ResourceManager.GetString("EditGuid", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EditingExcelMacro() As String
            Get
                Return ResourceManager.GetString("EditingExcelMacro", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EditingNotAllowedForRow() As String
            Get
                Return ResourceManager.GetString("EditingNotAllowedForRow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EditOwner() As String
            Get
                Return ResourceManager.GetString("EditOwner", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EditSelection() As String
            Get
                Return ResourceManager.GetString("EditSelection", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EditWorkbook() As String
            Get
                Return ResourceManager.GetString("EditWorkbook", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EfficiencyAsPercent() As String
            Get
                Return ResourceManager.GetString("EfficiencyAsPercent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property eleccalcListOfRef() As String
            Get
                Return ResourceManager.GetString("eleccalcListOfRef", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ElecCalcNotConfiguredProperly() As String
            Get
                Return ResourceManager.GetString("ElecCalcNotConfiguredProperly", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ElecCalcNotFound() As String
            Get
                Return ResourceManager.GetString("ElecCalcNotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ElecCalcNotFoundTitle() As String
            Get
                Return ResourceManager.GetString("ElecCalcNotFoundTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EndOfSearchReached() As String
            Get
                Return ResourceManager.GetString("EndOfSearchReached", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EnterCostColumn_Caption2() As String
            Get
                Return ResourceManager.GetString("EnterCostColumn_Caption2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EnterCostColumn_Group2() As String
            Get
                Return ResourceManager.GetString("EnterCostColumn_Group2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EnteredValueIsNotValidDate() As String
            Get
                Return ResourceManager.GetString("EnteredValueIsNotValidDate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EnterFileNameForMacros() As String
            Get
                Return ResourceManager.GetString("EnterFileNameForMacros", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EnterSetOfField_Caption() As String
            Get
                Return ResourceManager.GetString("EnterSetOfField_Caption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EntireColumnsMustBeSelected() As String
            Get
                Return ResourceManager.GetString("EntireColumnsMustBeSelected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErroredGlobalVars() As String
            Get
                Return ResourceManager.GetString("ErroredGlobalVars", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorExecutingMacro() As String
            Get
                Return ResourceManager.GetString("ErrorExecutingMacro", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorHappenedDuringLoadingOfReport() As String
            Get
                Return ResourceManager.GetString("ErrorHappenedDuringLoadingOfReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorInVeryHiddenSheet() As String
            Get
                Return ResourceManager.GetString("ErrorInVeryHiddenSheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorWhileCompressing() As String
            Get
                Return ResourceManager.GetString("ErrorWhileCompressing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Database() As String
            Get
                Return ResourceManager.GetString("Estimate_Database", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Msg_Anomaly() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_Anomaly", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Msg_AutoRenumberingIsSet() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_AutoRenumberingIsSet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Msg_CannotCreateAtRoot() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_CannotCreateAtRoot", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Msg_CannotCutLastBranch() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_CannotCutLastBranch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Msg_CannotCutMainBranch() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_CannotCutMainBranch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Msg_CannotDeleteLastBranch() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_CannotDeleteLastBranch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Msg_CannotDeleteMainBranch() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_CannotDeleteMainBranch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Msg_CannotEdit() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_CannotEdit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Msg_CopyArticlesOnlyInMinutesView() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_CopyArticlesOnlyInMinutesView", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Msg_DeleteConfirmation1() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_DeleteConfirmation1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Msg_DepthLevelMax() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_DepthLevelMax", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Msg_MoveTask1() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_MoveTask1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Msg_MoveTask2() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_MoveTask2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Msg_PastingToNextLevel() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_PastingToNextLevel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Msg_PleaseReindex() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_PleaseReindex", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Msg_PleaseRepair() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_PleaseRepair", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Msg_RecordChanges() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_RecordChanges", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Msg_RecordChangesSamples() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_RecordChangesSamples", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Msg_RenumberAll() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_RenumberAll", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Msg_RenumberBranch() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_RenumberBranch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Msg_SameLevel() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_SameLevel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Msg_SelectATaskFirst() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_SelectATaskFirst", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Msg_UnableToMove() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_UnableToMove", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Msg_UnableToMoveToChild() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_UnableToMoveToChild", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Overhead() As String
            Get
                Return ResourceManager.GetString("Estimate_Overhead", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Tab_BOQ() As String
            Get
                Return ResourceManager.GetString("Estimate_Tab_BOQ", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Tab_CondensedBoQ() As String
            Get
                Return ResourceManager.GetString("Estimate_Tab_CondensedBoQ", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Tab_CondensedWBS() As String
            Get
                Return ResourceManager.GetString("Estimate_Tab_CondensedWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Tab_Database() As String
            Get
                Return ResourceManager.GetString("Estimate_Tab_Database", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Tab_ExpandedBoQ() As String
            Get
                Return ResourceManager.GetString("Estimate_Tab_ExpandedBoQ", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Tab_ExpandedWBS() As String
            Get
                Return ResourceManager.GetString("Estimate_Tab_ExpandedWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Tab_Minutes() As String
            Get
                Return ResourceManager.GetString("Estimate_Tab_Minutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Tab_Nomenclatures() As String
            Get
                Return ResourceManager.GetString("Estimate_Tab_Nomenclatures", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Tab_OverHeadMinute() As String
            Get
                Return ResourceManager.GetString("Estimate_Tab_OverHeadMinute", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Tab_OverheadSheet() As String
            Get
                Return ResourceManager.GetString("Estimate_Tab_OverheadSheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Tab_Planner() As String
            Get
                Return ResourceManager.GetString("Estimate_Tab_Planner", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Tab_Reports() As String
            Get
                Return ResourceManager.GetString("Estimate_Tab_Reports", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EstimateAlreadyOpened() As String
            Get
                Return ResourceManager.GetString("EstimateAlreadyOpened", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EstimateCannotBeSavedAs() As String
            Get
                Return ResourceManager.GetString("EstimateCannotBeSavedAs", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EstimateContains1TaskByTotal() As String
            Get
                Return ResourceManager.GetString("EstimateContains1TaskByTotal", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EstimateContainsxTasksByTotal() As String
            Get
                Return ResourceManager.GetString("EstimateContainsxTasksByTotal", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EstimateCouldNotBeMadeBecausePreviousError() As String
            Get
                Return ResourceManager.GetString("EstimateCouldNotBeMadeBecausePreviousError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EstimateForUserCannotBeCreated() As String
            Get
                Return ResourceManager.GetString("EstimateForUserCannotBeCreated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EstimateHasnoBOQ() As String
            Get
                Return ResourceManager.GetString("EstimateHasnoBOQ", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EstimateHasnoGantt() As String
            Get
                Return ResourceManager.GetString("EstimateHasnoGantt", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EstimateMustBeCalculatedBeforeCreationOfParentFile() As String
            Get
                Return ResourceManager.GetString("EstimateMustBeCalculatedBeforeCreationOfParentFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EstimateMustBeSavedForDisplay() As String
            Get
                Return ResourceManager.GetString("EstimateMustBeSavedForDisplay", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EstimateNeedsToBeClosed() As String
            Get
                Return ResourceManager.GetString("EstimateNeedsToBeClosed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EstimateNeedsUpgrade() As String
            Get
                Return ResourceManager.GetString("EstimateNeedsUpgrade", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EstimateSettings_Dlg_Filter1() As String
            Get
                Return ResourceManager.GetString("EstimateSettings_Dlg_Filter1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EstimateSettings_Dlg_Filter1_2() As String
            Get
                Return ResourceManager.GetString("EstimateSettings_Dlg_Filter1_2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EstimateSettings_Dlg_Filter1_3() As String
            Get
                Return ResourceManager.GetString("EstimateSettings_Dlg_Filter1_3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EstimateSettings_Dlg_Filter2() As String
            Get
                Return ResourceManager.GetString("EstimateSettings_Dlg_Filter2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EstimateSettings_Dlg_Title() As String
            Get
                Return ResourceManager.GetString("EstimateSettings_Dlg_Title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EstimateWillBeClosedNonTransparency() As String
            Get
                Return ResourceManager.GetString("EstimateWillBeClosedNonTransparency", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EstimateWillBeSaved() As String
            Get
                Return ResourceManager.GetString("EstimateWillBeSaved", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EstimateWillNowClose() As String
            Get
                Return ResourceManager.GetString("EstimateWillNowClose", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExcelFileContainsWrongData() As String
            Get
                Return ResourceManager.GetString("ExcelFileContainsWrongData", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExcelFiles() As String
            Get
                Return ResourceManager.GetString("ExcelFiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExcelIsNotInstalledOrOld() As String
            Get
                Return ResourceManager.GetString("ExcelIsNotInstalledOrOld", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExcelMacroAlreadyExists() As String
            Get
                Return ResourceManager.GetString("ExcelMacroAlreadyExists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExcelMacroFiles() As String
            Get
                Return ResourceManager.GetString("ExcelMacroFiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExcelMacroFilesExtended() As String
            Get
                Return ResourceManager.GetString("ExcelMacroFilesExtended", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExcelWorkbook() As String
            Get
                Return ResourceManager.GetString("ExcelWorkbook", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExpandAll() As String
            Get
                Return ResourceManager.GetString("ExpandAll", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExpandedWBS() As String
            Get
                Return ResourceManager.GetString("ExpandedWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExpandedWBSDamaged() As String
            Get
                Return ResourceManager.GetString("ExpandedWBSDamaged", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExpandGroups() As String
            Get
                Return ResourceManager.GetString("ExpandGroups", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExpandingGroupsAndRounding() As String
            Get
                Return ResourceManager.GetString("ExpandingGroupsAndRounding", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExpectedCostOfLabor() As String
            Get
                Return ResourceManager.GetString("ExpectedCostOfLabor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExpectedCostOfNonLabor() As String
            Get
                Return ResourceManager.GetString("ExpectedCostOfNonLabor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExpectedEndPage() As String
            Get
                Return ResourceManager.GetString("ExpectedEndPage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExpectedFileNotFound() As String
            Get
                Return ResourceManager.GetString("ExpectedFileNotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExportBOQTo() As String
            Get
                Return ResourceManager.GetString("ExportBOQTo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExportGLVTo() As String
            Get
                Return ResourceManager.GetString("ExportGLVTo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExportKSXML() As String
            Get
                Return ResourceManager.GetString("ExportKSXML", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExportMinuteTo() As String
            Get
                Return ResourceManager.GetString("ExportMinuteTo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExportNomsTo() As String
            Get
                Return ResourceManager.GetString("ExportNomsTo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExportOverheadTo() As String
            Get
                Return ResourceManager.GetString("ExportOverheadTo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExportPlannerTo() As String
            Get
                Return ResourceManager.GetString("ExportPlannerTo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExportReportTo() As String
            Get
                Return ResourceManager.GetString("ExportReportTo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExportSuccessful() As String
            Get
                Return ResourceManager.GetString("ExportSuccessful", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExportSuccessfull() As String
            Get
                Return ResourceManager.GetString("ExportSuccessfull", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExportToProjectPlanner() As String
            Get
                Return ResourceManager.GetString("ExportToProjectPlanner", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExportToTruePlanning() As String
            Get
                Return ResourceManager.GetString("ExportToTruePlanning", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExportWBSTo() As String
            Get
                Return ResourceManager.GetString("ExportWBSTo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExpressedInCurrency() As String
            Get
                Return ResourceManager.GetString("ExpressedInCurrency", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExternalFileStillOnDisk() As String
            Get
                Return ResourceManager.GetString("ExternalFileStillOnDisk", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExternalLinks() As String
            Get
                Return ResourceManager.GetString("ExternalLinks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FeatureCannotBeActivatedInChildEstimate() As String
            Get
                Return ResourceManager.GetString("FeatureCannotBeActivatedInChildEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Field_Description() As String
            Get
                Return ResourceManager.GetString("Field_Description", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Field_Family() As String
            Get
                Return ResourceManager.GetString("Field_Family", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Field_LineNumber() As String
            Get
                Return ResourceManager.GetString("Field_LineNumber", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Field_Manufacturer() As String
            Get
                Return ResourceManager.GetString("Field_Manufacturer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Field_Quantity() As String
            Get
                Return ResourceManager.GetString("Field_Quantity", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Field_QuantityPerUnit() As String
            Get
                Return ResourceManager.GetString("Field_QuantityPerUnit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Field_Reference() As String
            Get
                Return ResourceManager.GetString("Field_Reference", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Field_TaskInGantt() As String
            Get
                Return ResourceManager.GetString("Field_TaskInGantt", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Field_UserDefinedField() As String
            Get
                Return ResourceManager.GetString("Field_UserDefinedField", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Field_WBS_Item() As String
            Get
                Return ResourceManager.GetString("Field_WBS_Item", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_AllowedBoth() As String
            Get
                Return ResourceManager.GetString("FieldManager_AllowedBoth", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_AllowedMinutes() As String
            Get
                Return ResourceManager.GetString("FieldManager_AllowedMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_AllowedNomenclatures() As String
            Get
                Return ResourceManager.GetString("FieldManager_AllowedNomenclatures", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_AllowedNone() As String
            Get
                Return ResourceManager.GetString("FieldManager_AllowedNone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_AllowedReports() As String
            Get
                Return ResourceManager.GetString("FieldManager_AllowedReports", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_AllowedWBS() As String
            Get
                Return ResourceManager.GetString("FieldManager_AllowedWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_AllowedWBSAndMinutes() As String
            Get
                Return ResourceManager.GetString("FieldManager_AllowedWBSAndMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_AllowedWBSAndMinutesNoPropagation() As String
            Get
                Return ResourceManager.GetString("FieldManager_AllowedWBSAndMinutesNoPropagation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_AllowedWBSAndMinutesPriority() As String
            Get
                Return ResourceManager.GetString("FieldManager_AllowedWBSAndMinutesPriority", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_AllowedWBSAndMinutesPriorityNoPropagation() As String
            Get
                Return ResourceManager.GetString("FieldManager_AllowedWBSAndMinutesPriorityNoPropagation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_AllowedWBSNoPropagation() As String
            Get
                Return ResourceManager.GetString("FieldManager_AllowedWBSNoPropagation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_ColumnIdentifier() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_ColumnIdentifier", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_ColumnSubTitle() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_ColumnSubTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_FieldTypeDate() As String
            Get
                Return ResourceManager.GetString("FieldManager_FieldTypeDate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_FieldTypeDouble() As String
            Get
                Return ResourceManager.GetString("FieldManager_FieldTypeDouble", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_FieldTypeInteger() As String
            Get
                Return ResourceManager.GetString("FieldManager_FieldTypeInteger", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_FieldTypeList() As String
            Get
                Return ResourceManager.GetString("FieldManager_FieldTypeList", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_FieldTypeList_KindName() As String
            Get
                Return ResourceManager.GetString("FieldManager_FieldTypeList_KindName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_FieldTypeList_NameKind() As String
            Get
                Return ResourceManager.GetString("FieldManager_FieldTypeList_NameKind", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_FieldTypeList_NameOnly() As String
            Get
                Return ResourceManager.GetString("FieldManager_FieldTypeList_NameOnly", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_FieldTypeText() As String
            Get
                Return ResourceManager.GetString("FieldManager_FieldTypeText", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_GroupFormula() As String
            Get
                Return ResourceManager.GetString("FieldManager_GroupFormula", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_GroupNothing() As String
            Get
                Return ResourceManager.GetString("FieldManager_GroupNothing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_GroupShowAndEditValue() As String
            Get
                Return ResourceManager.GetString("FieldManager_GroupShowAndEditValue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_GroupShowValue() As String
            Get
                Return ResourceManager.GetString("FieldManager_GroupShowValue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_GroupSpecialFormula() As String
            Get
                Return ResourceManager.GetString("FieldManager_GroupSpecialFormula", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_GroupSum() As String
            Get
                Return ResourceManager.GetString("FieldManager_GroupSum", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_IsPartOfCost() As String
            Get
                Return ResourceManager.GetString("FieldManager_IsPartOfCost", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_IsPartOfNothing() As String
            Get
                Return ResourceManager.GetString("FieldManager_IsPartOfNothing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_IsPartOfSelling() As String
            Get
                Return ResourceManager.GetString("FieldManager_IsPartOfSelling", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_Msg_MnemonicNotAlphaNumeric() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_MnemonicNotAlphaNumeric", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_Msg_MnemonicStartsWithNumber() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_Msg_MnemonicStartsWithNumber", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_Position() As String
            Get
                Return ResourceManager.GetString("FieldManager_Position", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_TabFreeFields() As String
            Get
                Return ResourceManager.GetString("FieldManager_TabFreeFields", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_TabNativeFields() As String
            Get
                Return ResourceManager.GetString("FieldManager_TabNativeFields", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_TitlesAllowed() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesAllowed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_TitlesAllowEntry() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesAllowEntry", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_TitlesCopyAccrossGroup() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesCopyAccrossGroup", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_TitlesDefaultValue() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesDefaultValue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_TitlesDifferentiatorForArticles() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesDifferentiatorForArticles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_TitlesFieldType() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesFieldType", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_TitlesFormula() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesFormula", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_TitlesFormulaWhenGrouped() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesFormulaWhenGrouped", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_TitlesForNomenOnly() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesForNomenOnly", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_TitlesIsPartOf() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesIsPartOf", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_TitlesListboxData() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesListboxData", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_TitlesMnemonic() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesMnemonic", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_TitlesParentName() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesParentName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_TitlesReplacement() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesReplacement", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_TitlesReplaceWhenUpdating() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesReplaceWhenUpdating", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_TitlesSharedField() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesSharedField", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_TitlesShowDefaultValue() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesShowDefaultValue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_TitlesShowInGroupRows() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesShowInGroupRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_TitlesShowInTotalRows() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesShowInTotalRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_TitlesShownFieldName() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesShownFieldName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_TitlesVisibleInCore() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesVisibleInCore", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_TitlesVisibleInDatabaseOfEstimate() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesVisibleInDatabaseOfEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_TitlesVisibleInEstimate() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesVisibleInEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_TitlesVisibleInOverheadMinute() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesVisibleInOverheadMinute", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fieldmanager_TitlesVisibleInProgress() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_TitlesVisibleInProgress", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_TotalFormula() As String
            Get
                Return ResourceManager.GetString("FieldManager_TotalFormula", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_TotalNothing() As String
            Get
                Return ResourceManager.GetString("FieldManager_TotalNothing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldManager_TotalSum() As String
            Get
                Return ResourceManager.GetString("FieldManager_TotalSum", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldsAreSynchronized() As String
            Get
                Return ResourceManager.GetString("FieldsAreSynchronized", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldsHaveNoEffectForReferenceOnlyDatabases() As String
            Get
                Return ResourceManager.GetString("FieldsHaveNoEffectForReferenceOnlyDatabases", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileAlreadyExists() As String
            Get
                Return ResourceManager.GetString("FileAlreadyExists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileAlreadyExistsOverwrite() As String
            Get
                Return ResourceManager.GetString("FileAlreadyExistsOverwrite", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileAlreadyInUse() As String
            Get
                Return ResourceManager.GetString("FileAlreadyInUse", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileCannotBeOpenedForEditing() As String
            Get
                Return ResourceManager.GetString("FileCannotBeOpenedForEditing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FILEDIALOG_WORD_FILTER() As String
            Get
                Return ResourceManager.GetString("FILEDIALOG_WORD_FILTER", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FILEDIALOG_WORD_FILTER_MACRO() As String
            Get
                Return ResourceManager.GetString("FILEDIALOG_WORD_FILTER_MACRO", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileDoesNotExist() As String
            Get
                Return ResourceManager.GetString("FileDoesNotExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileDoesntExist() As String
            Get
                Return ResourceManager.GetString("FileDoesntExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileForParentCreated() As String
            Get
                Return ResourceManager.GetString("FileForParentCreated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileIsCreated() As String
            Get
                Return ResourceManager.GetString("FileIsCreated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileIsFromAParentNonTransparent() As String
            Get
                Return ResourceManager.GetString("FileIsFromAParentNonTransparent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileIsNotTruePlanning() As String
            Get
                Return ResourceManager.GetString("FileIsNotTruePlanning", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileIsReadonly() As String
            Get
                Return ResourceManager.GetString("FileIsReadonly", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileNameIs() As String
            Get
                Return ResourceManager.GetString("FileNameIs", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileNoLongerExists() As String
            Get
                Return ResourceManager.GetString("FileNoLongerExists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileNoLongerExistsTitle() As String
            Get
                Return ResourceManager.GetString("FileNoLongerExistsTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FilePDFSaved() As String
            Get
                Return ResourceManager.GetString("FilePDFSaved", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FilesToCopyMacroTo() As String
            Get
                Return ResourceManager.GetString("FilesToCopyMacroTo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FileWasCreatedSuccess() As String
            Get
                Return ResourceManager.GetString("FileWasCreatedSuccess", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Filter_ArticleDatabases() As String
            Get
                Return ResourceManager.GetString("Filter_ArticleDatabases", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Filter_SetDatabases() As String
            Get
                Return ResourceManager.GetString("Filter_SetDatabases", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FilterActive() As String
            Get
                Return ResourceManager.GetString("FilterActive", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FiltersAll() As String
            Get
                Return ResourceManager.GetString("FiltersAll", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FindIsOpen() As String
            Get
                Return ResourceManager.GetString("FindIsOpen", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FirstRowComesFromTheBaseYet() As String
            Get
                Return ResourceManager.GetString("FirstRowComesFromTheBaseYet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FirstRowMustHaveOutlineLevel1() As String
            Get
                Return ResourceManager.GetString("FirstRowMustHaveOutlineLevel1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fixed_Duration() As String
            Get
                Return ResourceManager.GetString("Fixed_Duration", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fixed_Units() As String
            Get
                Return ResourceManager.GetString("Fixed_Units", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fixed_Work() As String
            Get
                Return ResourceManager.GetString("Fixed_Work", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FollowingFieldsAreHostingOriented() As String
            Get
                Return ResourceManager.GetString("FollowingFieldsAreHostingOriented", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fonts_Basic() As String
            Get
                Return ResourceManager.GetString("Fonts_Basic", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fonts_Description() As String
            Get
                Return ResourceManager.GetString("Fonts_Description", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fonts_IDName() As String
            Get
                Return ResourceManager.GetString("Fonts_IDName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fonts_MainTotal() As String
            Get
                Return ResourceManager.GetString("Fonts_MainTotal", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fonts_SubTotal() As String
            Get
                Return ResourceManager.GetString("Fonts_SubTotal", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fonts_TextBasic() As String
            Get
                Return ResourceManager.GetString("Fonts_TextBasic", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fonts_TextLeaves() As String
            Get
                Return ResourceManager.GetString("Fonts_TextLeaves", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fonts_TextLevel() As String
            Get
                Return ResourceManager.GetString("Fonts_TextLevel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fonts_TextMainTotal() As String
            Get
                Return ResourceManager.GetString("Fonts_TextMainTotal", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fonts_TextMinutes() As String
            Get
                Return ResourceManager.GetString("Fonts_TextMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Fonts_TextSubTotal() As String
            Get
                Return ResourceManager.GetString("Fonts_TextSubTotal", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ForceAllCoefficients() As String
            Get
                Return ResourceManager.GetString("ForceAllCoefficients", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ForceAllPrices() As String
            Get
                Return ResourceManager.GetString("ForceAllPrices", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ForceAllPricesQuestion() As String
            Get
                Return ResourceManager.GetString("ForceAllPricesQuestion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ForcedSellingPricesInUse() As String
            Get
                Return ResourceManager.GetString("ForcedSellingPricesInUse", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ForceQtyTo1ForBranches() As String
            Get
                Return ResourceManager.GetString("ForceQtyTo1ForBranches", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ForceQtyTo1ForTasks() As String
            Get
                Return ResourceManager.GetString("ForceQtyTo1ForTasks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ForceToZeroPrompt() As String
            Get
                Return ResourceManager.GetString("ForceToZeroPrompt", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FormatBorder() As String
            Get
                Return ResourceManager.GetString("FormatBorder", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FormatCells() As String
            Get
                Return ResourceManager.GetString("FormatCells", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Formatting_AutofitColumnWidth() As String
            Get
                Return ResourceManager.GetString("Formatting_AutofitColumnWidth", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Formatting_AutofitRowHeight() As String
            Get
                Return ResourceManager.GetString("Formatting_AutofitRowHeight", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Formatting_DefaultWidth() As String
            Get
                Return ResourceManager.GetString("Formatting_DefaultWidth", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Formatting_HideColumns() As String
            Get
                Return ResourceManager.GetString("Formatting_HideColumns", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Formatting_HideRows() As String
            Get
                Return ResourceManager.GetString("Formatting_HideRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Formatting_LockCells() As String
            Get
                Return ResourceManager.GetString("Formatting_LockCells", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Formatting_UnhideColumns() As String
            Get
                Return ResourceManager.GetString("Formatting_UnhideColumns", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Formatting_UnhideRows() As String
            Get
                Return ResourceManager.GetString("Formatting_UnhideRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FormattingOfWBSRow() As String
            Get
                Return ResourceManager.GetString("FormattingOfWBSRow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Formula() As String
            Get
                Return ResourceManager.GetString("Formula", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FormulaInShownFieldNotAdapted() As String
            Get
                Return ResourceManager.GetString("FormulaInShownFieldNotAdapted", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FormulaRefersToOtherRows() As String
            Get
                Return ResourceManager.GetString("FormulaRefersToOtherRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Free_ShowAllRows() As String
            Get
                Return ResourceManager.GetString("Free_ShowAllRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Free_UseOverhead() As String
            Get
                Return ResourceManager.GetString("Free_UseOverhead", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FreeAppliedFactor() As String
            Get
                Return ResourceManager.GetString("FreeAppliedFactor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FreeCost() As String
            Get
                Return ResourceManager.GetString("FreeCost", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FreeCostperunit() As String
            Get
                Return ResourceManager.GetString("FreeCostperunit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FreeDescription() As String
            Get
                Return ResourceManager.GetString("FreeDescription", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FreeEfficiency() As String
            Get
                Return ResourceManager.GetString("FreeEfficiency", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FreeFreeRatesIn() As String
            Get
                Return ResourceManager.GetString("FreeFreeRatesIn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FreeItem() As String
            Get
                Return ResourceManager.GetString("FreeItem", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FreeNegotiation() As String
            Get
                Return ResourceManager.GetString("FreeNegotiation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FreeNetCost() As String
            Get
                Return ResourceManager.GetString("FreeNetCost", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FreeOVERHEAD() As String
            Get
                Return ResourceManager.GetString("FreeOVERHEAD", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FreePublicCost() As String
            Get
                Return ResourceManager.GetString("FreePublicCost", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FreeQuantity() As String
            Get
                Return ResourceManager.GetString("FreeQuantity", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FreeRate() As String
            Get
                Return ResourceManager.GetString("FreeRate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FreeRebate() As String
            Get
                Return ResourceManager.GetString("FreeRebate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FreeRelativePercent() As String
            Get
                Return ResourceManager.GetString("FreeRelativePercent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FreeResultingFactor() As String
            Get
                Return ResourceManager.GetString("FreeResultingFactor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FreeResultingPercent() As String
            Get
                Return ResourceManager.GetString("FreeResultingPercent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FreeSellingFactor() As String
            Get
                Return ResourceManager.GetString("FreeSellingFactor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FreeSellingPrice() As String
            Get
                Return ResourceManager.GetString("FreeSellingPrice", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FreeSheetOfSales() As String
            Get
                Return ResourceManager.GetString("FreeSheetOfSales", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FreeSpreadOn() As String
            Get
                Return ResourceManager.GetString("FreeSpreadOn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FreeTime() As String
            Get
                Return ResourceManager.GetString("FreeTime", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FreeTotalCost() As String
            Get
                Return ResourceManager.GetString("FreeTotalCost", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FreeTOTALOVERHEAD() As String
            Get
                Return ResourceManager.GetString("FreeTOTALOVERHEAD", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FreeUnit() As String
            Get
                Return ResourceManager.GetString("FreeUnit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FreeUserSheetsNotAllowed() As String
            Get
                Return ResourceManager.GetString("FreeUserSheetsNotAllowed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FreewareFromKS() As String
            Get
                Return ResourceManager.GetString("FreewareFromKS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FreezeCurrentVersion() As String
            Get
                Return ResourceManager.GetString("FreezeCurrentVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FromAndToPageCannotBeZero() As String
            Get
                Return ResourceManager.GetString("FromAndToPageCannotBeZero", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FromLineNumberMinToMax() As String
            Get
                Return ResourceManager.GetString("FromLineNumberMinToMax", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Frozen() As String
            Get
                Return ResourceManager.GetString("Frozen", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FullEstimate() As String
            Get
                Return ResourceManager.GetString("FullEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FullPath() As String
            Get
                Return ResourceManager.GetString("FullPath", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Gantt_DoYouWantToDelete() As String
            Get
                Return ResourceManager.GetString("Gantt_DoYouWantToDelete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Gantt_DoYouWantToDeleteX() As String
            Get
                Return ResourceManager.GetString("Gantt_DoYouWantToDeleteX", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Gantt_ExportAsImage() As String
            Get
                Return ResourceManager.GetString("Gantt_ExportAsImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Gantt_Images() As String
            Get
                Return ResourceManager.GetString("Gantt_Images", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Gantt_Multiple() As String
            Get
                Return ResourceManager.GetString("Gantt_Multiple", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Gantt_PercentLimits() As String
            Get
                Return ResourceManager.GetString("Gantt_PercentLimits", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Gantt_SelectionContains1AssignedTask() As String
            Get
                Return ResourceManager.GetString("Gantt_SelectionContains1AssignedTask", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Gantt_SelectionContainsxAssignedTasks() As String
            Get
                Return ResourceManager.GetString("Gantt_SelectionContainsxAssignedTasks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Gantt_TaskMustMatch() As String
            Get
                Return ResourceManager.GetString("Gantt_TaskMustMatch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GanttAssign_Caption() As String
            Get
                Return ResourceManager.GetString("GanttAssign_Caption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GanttControlledByMinutes() As String
            Get
                Return ResourceManager.GetString("GanttControlledByMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GanttControlledByMinutesNoHost() As String
            Get
                Return ResourceManager.GetString("GanttControlledByMinutesNoHost", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GanttControlledByMinutesOrFormula() As String
            Get
                Return ResourceManager.GetString("GanttControlledByMinutesOrFormula", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GanttControlledByWBS() As String
            Get
                Return ResourceManager.GetString("GanttControlledByWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GanttControlledByWBSAndMinutes() As String
            Get
                Return ResourceManager.GetString("GanttControlledByWBSAndMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GanttMinutes() As String
            Get
                Return ResourceManager.GetString("GanttMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GanttNoGantt() As String
            Get
                Return ResourceManager.GetString("GanttNoGantt", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Add() As String
            Get
                Return ResourceManager.GetString("General_Add", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_All() As String
            Get
                Return ResourceManager.GetString("General_All", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_AllRows() As String
            Get
                Return ResourceManager.GetString("General_AllRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Apply() As String
            Get
                Return ResourceManager.GetString("General_Apply", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Cancel() As String
            Get
                Return ResourceManager.GetString("General_Cancel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Clone() As String
            Get
                Return ResourceManager.GetString("General_Clone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Confirmation() As String
            Get
                Return ResourceManager.GetString("General_Confirmation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Cut() As String
            Get
                Return ResourceManager.GetString("General_Cut", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Delete() As String
            Get
                Return ResourceManager.GetString("General_Delete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Description() As String
            Get
                Return ResourceManager.GetString("General_Description", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Edit() As String
            Get
                Return ResourceManager.GetString("General_Edit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Erase() As String
            Get
                Return ResourceManager.GetString("General_Erase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Error() As String
            Get
                Return ResourceManager.GetString("General_Error", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Information() As String
            Get
                Return ResourceManager.GetString("General_Information", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Load() As String
            Get
                Return ResourceManager.GetString("General_Load", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Msg_AreYouSure() As String
            Get
                Return ResourceManager.GetString("General_Msg_AreYouSure", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Msg_FileInUse() As String
            Get
                Return ResourceManager.GetString("General_Msg_FileInUse", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Msg_NoValidInfoInClipboard() As String
            Get
                Return ResourceManager.GetString("General_Msg_NoValidInfoInClipboard", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Msg_Proceed() As String
            Get
                Return ResourceManager.GetString("General_Msg_Proceed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_New() As String
            Get
                Return ResourceManager.GetString("General_New", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Next() As String
            Get
                Return ResourceManager.GetString("General_Next", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_No() As String
            Get
                Return ResourceManager.GetString("General_No", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_NoCorrespondingData() As String
            Get
                Return ResourceManager.GetString("General_NoCorrespondingData", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_None() As String
            Get
                Return ResourceManager.GetString("General_None", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_OK() As String
            Get
                Return ResourceManager.GetString("General_OK", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Password() As String
            Get
                Return ResourceManager.GetString("General_Password", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Paste() As String
            Get
                Return ResourceManager.GetString("General_Paste", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Preview() As String
            Get
                Return ResourceManager.GetString("General_Preview", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Print() As String
            Get
                Return ResourceManager.GetString("General_Print", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Question() As String
            Get
                Return ResourceManager.GetString("General_Question", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Reference() As String
            Get
                Return ResourceManager.GetString("General_Reference", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Repair() As String
            Get
                Return ResourceManager.GetString("General_Repair", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Search() As String
            Get
                Return ResourceManager.GetString("General_Search", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_SelectAll() As String
            Get
                Return ResourceManager.GetString("General_SelectAll", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_SymbolError() As String
            Get
                Return ResourceManager.GetString("General_SymbolError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_SymbolMinus() As String
            Get
                Return ResourceManager.GetString("General_SymbolMinus", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_SymbolNA() As String
            Get
                Return ResourceManager.GetString("General_SymbolNA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_SymbolNumber() As String
            Get
                Return ResourceManager.GetString("General_SymbolNumber", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_SymbolPlus() As String
            Get
                Return ResourceManager.GetString("General_SymbolPlus", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_TOTAL() As String
            Get
                Return ResourceManager.GetString("General_TOTAL", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Undefined() As String
            Get
                Return ResourceManager.GetString("General_Undefined", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Value() As String
            Get
                Return ResourceManager.GetString("General_Value", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Warning() As String
            Get
                Return ResourceManager.GetString("General_Warning", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Yes() As String
            Get
                Return ResourceManager.GetString("General_Yes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GiveAShortName() As String
            Get
                Return ResourceManager.GetString("GiveAShortName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GlobalVariablesInError() As String
            Get
                Return ResourceManager.GetString("GlobalVariablesInError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Glossary_BOQ() As String
            Get
                Return ResourceManager.GetString("Glossary_BOQ", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Glossary_Dlg_FilterGlossaries() As String
            Get
                Return ResourceManager.GetString("Glossary_Dlg_FilterGlossaries", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Glossary_Dlg_TitleRemoveGlossary() As String
            Get
                Return ResourceManager.GetString("Glossary_Dlg_TitleRemoveGlossary", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Glossary_Dlg_TitleSaveGlossary() As String
            Get
                Return ResourceManager.GetString("Glossary_Dlg_TitleSaveGlossary", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Glossary_Glossary() As String
            Get
                Return ResourceManager.GetString("Glossary_Glossary", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Glossary_Minute() As String
            Get
                Return ResourceManager.GetString("Glossary_Minute", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Glossary_Msg_NotAllowedToChangeDir() As String
            Get
                Return ResourceManager.GetString("Glossary_Msg_NotAllowedToChangeDir", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Glossary_NextLevel() As String
            Get
                Return ResourceManager.GetString("Glossary_NextLevel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Glossary_ReadFromBoQ() As String
            Get
                Return ResourceManager.GetString("Glossary_ReadFromBoQ", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Glossary_ReadFromMinutes() As String
            Get
                Return ResourceManager.GetString("Glossary_ReadFromMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Glossary_SameLevel() As String
            Get
                Return ResourceManager.GetString("Glossary_SameLevel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Glossary_Sens1() As String
            Get
                Return ResourceManager.GetString("Glossary_Sens1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Glossary_Sens2() As String
            Get
                Return ResourceManager.GetString("Glossary_Sens2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Glossary_UseButtons() As String
            Get
                Return ResourceManager.GetString("Glossary_UseButtons", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Glossary_WriteToBoQNextLevel() As String
            Get
                Return ResourceManager.GetString("Glossary_WriteToBoQNextLevel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Glossary_WriteToBoQSameLevel() As String
            Get
                Return ResourceManager.GetString("Glossary_WriteToBoQSameLevel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Glossary_WriteToMinutes() As String
            Get
                Return ResourceManager.GetString("Glossary_WriteToMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GlossaryCannotBeUpgraded() As String
            Get
                Return ResourceManager.GetString("GlossaryCannotBeUpgraded", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GoalReached() As String
            Get
                Return ResourceManager.GetString("GoalReached", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Grouped() As String
            Get
                Return ResourceManager.GetString("Grouped", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GroupHasReferencesToBase() As String
            Get
                Return ResourceManager.GetString("GroupHasReferencesToBase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Hammock_Task() As String
            Get
                Return ResourceManager.GetString("Hammock_Task", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property HammockTasksNoImport() As String
            Get
                Return ResourceManager.GetString("HammockTasksNoImport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property HandleRepFieldsOfForcedPricesAsNative() As String
            Get
                Return ResourceManager.GetString("HandleRepFieldsOfForcedPricesAsNative", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property HatMain() As String
            Get
                Return ResourceManager.GetString("HatMain", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IgnoreWBSStructureNotAllowed() As String
            Get
                Return ResourceManager.GetString("IgnoreWBSStructureNotAllowed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImplementTopDownColumns() As String
            Get
                Return ResourceManager.GetString("ImplementTopDownColumns", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportedFromUserOnDate() As String
            Get
                Return ResourceManager.GetString("ImportedFromUserOnDate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportFile() As String
            Get
                Return ResourceManager.GetString("ImportFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportFromAutocad() As String
            Get
                Return ResourceManager.GetString("ImportFromAutocad", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportFromeleccalc() As String
            Get
                Return ResourceManager.GetString("ImportFromeleccalc", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportFromExcel() As String
            Get
                Return ResourceManager.GetString("ImportFromExcel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportFromRapsodie() As String
            Get
                Return ResourceManager.GetString("ImportFromRapsodie", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportFromTruePlanning() As String
            Get
                Return ResourceManager.GetString("ImportFromTruePlanning", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportFromXLPro() As String
            Get
                Return ResourceManager.GetString("ImportFromXLPro", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportingUserSheets() As String
            Get
                Return ResourceManager.GetString("ImportingUserSheets", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportOfEstimateSuccessFull() As String
            Get
                Return ResourceManager.GetString("ImportOfEstimateSuccessFull", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportSetsCollapsed() As String
            Get
                Return ResourceManager.GetString("ImportSetsCollapsed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportSucceded() As String
            Get
                Return ResourceManager.GetString("ImportSucceded", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportTPData() As String
            Get
                Return ResourceManager.GetString("ImportTPData", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportTPVData() As String
            Get
                Return ResourceManager.GetString("ImportTPVData", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportWorkingEnvironmentNow() As String
            Get
                Return ResourceManager.GetString("ImportWorkingEnvironmentNow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImposedSettingsPartners() As String
            Get
                Return ResourceManager.GetString("ImposedSettingsPartners", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IncludeLiabilities() As String
            Get
                Return ResourceManager.GetString("IncludeLiabilities", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Information() As String
            Get
                Return ResourceManager.GetString("Information", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InitializeEstimate() As String
            Get
                Return ResourceManager.GetString("InitializeEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InMultipleSheets() As String
            Get
                Return ResourceManager.GetString("InMultipleSheets", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InOptionsFlagForPrefDbasesMustBeSet() As String
            Get
                Return ResourceManager.GetString("InOptionsFlagForPrefDbasesMustBeSet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InOrderToCreateProgress() As String
            Get
                Return ResourceManager.GetString("InOrderToCreateProgress", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InputAFormula1() As String
            Get
                Return ResourceManager.GetString("InputAFormula1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InputFormulaForCalculatedQuantity() As String
            Get
                Return ResourceManager.GetString("InputFormulaForCalculatedQuantity", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InputTheThroughput() As String
            Get
                Return ResourceManager.GetString("InputTheThroughput", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InputUnitsOfThroughput() As String
            Get
                Return ResourceManager.GetString("InputUnitsOfThroughput", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InputVariablesSeparatedBuSemicolon() As String
            Get
                Return ResourceManager.GetString("InputVariablesSeparatedBuSemicolon", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InputX123() As String
            Get
                Return ResourceManager.GetString("InputX123", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InputXCalculatedForQuantity() As String
            Get
                Return ResourceManager.GetString("InputXCalculatedForQuantity", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InputXFor12345() As String
            Get
                Return ResourceManager.GetString("InputXFor12345", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InputXFor1of2() As String
            Get
                Return ResourceManager.GetString("InputXFor1of2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InputXOf() As String
            Get
                Return ResourceManager.GetString("InputXOf", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InputXTimesX() As String
            Get
                Return ResourceManager.GetString("InputXTimesX", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InRowWorkbook() As String
            Get
                Return ResourceManager.GetString("InRowWorkbook", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InRowWorksheet() As String
            Get
                Return ResourceManager.GetString("InRowWorksheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InsertingBranchWouldLeadTo8Levels() As String
            Get
                Return ResourceManager.GetString("InsertingBranchWouldLeadTo8Levels", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InsertionOnlyInEditMode() As String
            Get
                Return ResourceManager.GetString("InsertionOnlyInEditMode", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InsertNotPossibleOnColumnWithPartialMergedCell_Report() As String
            Get
                Return ResourceManager.GetString("InsertNotPossibleOnColumnWithPartialMergedCell_Report", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InsertRows() As String
            Get
                Return ResourceManager.GetString("InsertRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InsertSetsFromBaseCollapsed() As String
            Get
                Return ResourceManager.GetString("InsertSetsFromBaseCollapsed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InsertWordDocument() As String
            Get
                Return ResourceManager.GetString("InsertWordDocument", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InThisSheet() As String
            Get
                Return ResourceManager.GetString("InThisSheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidConditionalFormat() As String
            Get
                Return ResourceManager.GetString("InvalidConditionalFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidConditionalFormatWbs() As String
            Get
                Return ResourceManager.GetString("InvalidConditionalFormatWbs", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidExtension() As String
            Get
                Return ResourceManager.GetString("InvalidExtension", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidFile() As String
            Get
                Return ResourceManager.GetString("InvalidFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidFileName() As String
            Get
                Return ResourceManager.GetString("InvalidFileName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidFormula() As String
            Get
                Return ResourceManager.GetString("InvalidFormula", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidIdentifier() As String
            Get
                Return ResourceManager.GetString("InvalidIdentifier", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidInEstimate() As String
            Get
                Return ResourceManager.GetString("InvalidInEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidLinksForSharing() As String
            Get
                Return ResourceManager.GetString("InvalidLinksForSharing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidLinksInParent() As String
            Get
                Return ResourceManager.GetString("InvalidLinksInParent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidOutlineAtRow() As String
            Get
                Return ResourceManager.GetString("InvalidOutlineAtRow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidOverheadWorkbook() As String
            Get
                Return ResourceManager.GetString("InvalidOverheadWorkbook", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidParentSlaveCombinations() As String
            Get
                Return ResourceManager.GetString("InvalidParentSlaveCombinations", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidPassword() As String
            Get
                Return ResourceManager.GetString("InvalidPassword", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidPathNumber() As String
            Get
                Return ResourceManager.GetString("InvalidPathNumber", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidQuantityForReference() As String
            Get
                Return ResourceManager.GetString("InvalidQuantityForReference", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidReportProfile() As String
            Get
                Return ResourceManager.GetString("InvalidReportProfile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IsABranch() As String
            Get
                Return ResourceManager.GetString("IsABranch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IsChapter() As String
            Get
                Return ResourceManager.GetString("IsChapter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property KeyProperties() As String
            Get
                Return ResourceManager.GetString("KeyProperties", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property KSFiles() As String
            Get
                Return ResourceManager.GetString("KSFiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property KSNotFound() As String
            Get
                Return ResourceManager.GetString("KSNotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LastUsedProfile() As String
            Get
                Return ResourceManager.GetString("LastUsedProfile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LastUserReportIsWrong() As String
            Get
                Return ResourceManager.GetString("LastUserReportIsWrong", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LatestVersionRemoved() As String
            Get
                Return ResourceManager.GetString("LatestVersionRemoved", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LeaveItRightMouse() As String
            Get
                Return ResourceManager.GetString("LeaveItRightMouse", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LevelX() As String
            Get
                Return ResourceManager.GetString("LevelX", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LinkedCellDoesNotExist() As String
            Get
                Return ResourceManager.GetString("LinkedCellDoesNotExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LinkedDataSerieDoesNotExist() As String
            Get
                Return ResourceManager.GetString("LinkedDataSerieDoesNotExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LinkedListDoesNotExist() As String
            Get
                Return ResourceManager.GetString("LinkedListDoesNotExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LinkedTaskCannotBeCompensationRow() As String
            Get
                Return ResourceManager.GetString("LinkedTaskCannotBeCompensationRow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LinkTasks() As String
            Get
                Return ResourceManager.GetString("LinkTasks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LinkTasksConfirmation() As String
            Get
                Return ResourceManager.GetString("LinkTasksConfirmation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LoadedProfileIsInvalid() As String
            Get
                Return ResourceManager.GetString("LoadedProfileIsInvalid", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LoadingContentsOfMinutesLoadsAlsoContentsOfWBS() As String
            Get
                Return ResourceManager.GetString("LoadingContentsOfMinutesLoadsAlsoContentsOfWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LoadingContentsOfWBSWillReplaceEveryTask() As String
            Get
                Return ResourceManager.GetString("LoadingContentsOfWBSWillReplaceEveryTask", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LoadingTableOfCurrenciesWithoutLoadingOverhead() As String
            Get
                Return ResourceManager.GetString("LoadingTableOfCurrenciesWithoutLoadingOverhead", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LoadingTableOfSetOfFieldsWithoutLoadingOverhead() As String
            Get
                Return ResourceManager.GetString("LoadingTableOfSetOfFieldsWithoutLoadingOverhead", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LoadNomenclatures() As String
            Get
                Return ResourceManager.GetString("LoadNomenclatures", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LoadReport() As String
            Get
                Return ResourceManager.GetString("LoadReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LoadReportProfile() As String
            Get
                Return ResourceManager.GetString("LoadReportProfile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LockedCannotBeChanged() As String
            Get
                Return ResourceManager.GetString("LockedCannotBeChanged", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LowerIndentLevel() As String
            Get
                Return ResourceManager.GetString("LowerIndentLevel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MacroAlreadyExists() As String
            Get
                Return ResourceManager.GetString("MacroAlreadyExists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MacroDoesntExist() As String
            Get
                Return ResourceManager.GetString("MacroDoesntExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MacroHasBeenExported() As String
            Get
                Return ResourceManager.GetString("MacroHasBeenExported", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MacroNotFound() As String
            Get
                Return ResourceManager.GetString("MacroNotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MacroStoredToEstimate() As String
            Get
                Return ResourceManager.GetString("MacroStoredToEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MacroWontBeTriggered() As String
            Get
                Return ResourceManager.GetString("MacroWontBeTriggered", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MainBranchCannotBeRemoved() As String
            Get
                Return ResourceManager.GetString("MainBranchCannotBeRemoved", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manage_ManagFilter() As String
            Get
                Return ResourceManager.GetString("Manage_ManagFilter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ManageInsertBmk() As String
            Get
                Return ResourceManager.GetString("ManageInsertBmk", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ManageShowHideBmk() As String
            Get
                Return ResourceManager.GetString("ManageShowHideBmk", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Manual() As String
            Get
                Return ResourceManager.GetString("Manual", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MatchingFieldsInfo() As String
            Get
                Return ResourceManager.GetString("MatchingFieldsInfo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MaxCacheFilesPerUser() As String
            Get
                Return ResourceManager.GetString("MaxCacheFilesPerUser", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MaxColToFreeze() As String
            Get
                Return ResourceManager.GetString("MaxColToFreeze", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MaxRowToFreeze() As String
            Get
                Return ResourceManager.GetString("MaxRowToFreeze", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MDI_CompressEstimate() As String
            Get
                Return ResourceManager.GetString("MDI_CompressEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MDI_CreateEstimate() As String
            Get
                Return ResourceManager.GetString("MDI_CreateEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MDI_DeleteEstimateOrDatabase() As String
            Get
                Return ResourceManager.GetString("MDI_DeleteEstimateOrDatabase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MDI_EstimateSaveAs() As String
            Get
                Return ResourceManager.GetString("MDI_EstimateSaveAs", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MDI_ExpandEstimate() As String
            Get
                Return ResourceManager.GetString("MDI_ExpandEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MDI_Msg_AreYouSureToDelete() As String
            Get
                Return ResourceManager.GetString("MDI_Msg_AreYouSureToDelete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MDI_Msg_AreYouSureToDeleteAll() As String
            Get
                Return ResourceManager.GetString("MDI_Msg_AreYouSureToDeleteAll", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MDI_Msg_CannotDeleteRowsInCondensed() As String
            Get
                Return ResourceManager.GetString("MDI_Msg_CannotDeleteRowsInCondensed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MDI_Msg_CannotInsertRowsInCondensed() As String
            Get
                Return ResourceManager.GetString("MDI_Msg_CannotInsertRowsInCondensed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MDI_Msg_CompressNotPossible() As String
            Get
                Return ResourceManager.GetString("MDI_Msg_CompressNotPossible", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MDI_Msg_EstimateCannotBeOpened() As String
            Get
                Return ResourceManager.GetString("MDI_Msg_EstimateCannotBeOpened", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MDI_Msg_ExpandNotPossible() As String
            Get
                Return ResourceManager.GetString("MDI_Msg_ExpandNotPossible", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MDI_Msg_MoreThan20Estimates() As String
            Get
                Return ResourceManager.GetString("MDI_Msg_MoreThan20Estimates", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MDI_OpenEstimate() As String
            Get
                Return ResourceManager.GetString("MDI_OpenEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MDI_QDVFiles() As String
            Get
                Return ResourceManager.GetString("MDI_QDVFiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MDI_RepairEstimate() As String
            Get
                Return ResourceManager.GetString("MDI_RepairEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MergeAcross() As String
            Get
                Return ResourceManager.GetString("MergeAcross", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MergeAndCenter() As String
            Get
                Return ResourceManager.GetString("MergeAndCenter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MergeCells() As String
            Get
                Return ResourceManager.GetString("MergeCells", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MergedFieldMissing() As String
            Get
                Return ResourceManager.GetString("MergedFieldMissing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MergeHeadings() As String
            Get
                Return ResourceManager.GetString("MergeHeadings", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MergeNotPossible() As String
            Get
                Return ResourceManager.GetString("MergeNotPossible", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MergingAllPages() As String
            Get
                Return ResourceManager.GetString("MergingAllPages", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MessageError() As String
            Get
                Return ResourceManager.GetString("MessageError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Color_Blue() As String
            Get
                Return ResourceManager.GetString("Minutes_Color_Blue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Color_Green() As String
            Get
                Return ResourceManager.GetString("Minutes_Color_Green", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Color_Orange() As String
            Get
                Return ResourceManager.GetString("Minutes_Color_Orange", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Color_Pink() As String
            Get
                Return ResourceManager.GetString("Minutes_Color_Pink", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Color_Purple() As String
            Get
                Return ResourceManager.GetString("Minutes_Color_Purple", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Color_Red() As String
            Get
                Return ResourceManager.GetString("Minutes_Color_Red", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Color_Yellow() As String
            Get
                Return ResourceManager.GetString("Minutes_Color_Yellow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_EndOfSheet() As String
            Get
                Return ResourceManager.GetString("Minutes_EndOfSheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_IsTruncated() As String
            Get
                Return ResourceManager.GetString("Minutes_IsTruncated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Msg_AdjustQtyPerUnit() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_AdjustQtyPerUnit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Msg_CannotBeFoundInEstimate() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_CannotBeFoundInEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Msg_CannotBeFoundInTask() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_CannotBeFoundInTask", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Msg_CannotDeleteOrPasteLockedCells() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_CannotDeleteOrPasteLockedCells", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Msg_DatabaseDoesNotExist() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_DatabaseDoesNotExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Msg_EnteredTextNotValid() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_EnteredTextNotValid", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Msg_FindCurrentRow() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_FindCurrentRow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Msg_ImposeSchemeToDB() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_ImposeSchemeToDB", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Msg_InsertRowOnlyOnSingleRow() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_InsertRowOnlyOnSingleRow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Msg_MoveColumnsOnSingleColumn() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_MoveColumnsOnSingleColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Msg_MustBeFixedLength() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_MustBeFixedLength", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Msg_MustBeInRange() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_MustBeInRange", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Msg_MustBeNumeric() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_MustBeNumeric", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Msg_NoDeletePossible() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_NoDeletePossible", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Msg_NoGroupingInBase() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_NoGroupingInBase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Msg_NoInsertPossible() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_NoInsertPossible", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Msg_NotAllowedOnRowsFromBase() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_NotAllowedOnRowsFromBase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Msg_NotAllowedOnSetsFromBase() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_NotAllowedOnSetsFromBase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Msg_OnlyAllowedOnExpandedRows() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_OnlyAllowedOnExpandedRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Msg_RecordArticlesRequiresDatabase() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_RecordArticlesRequiresDatabase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Msg_RecordArticlesRequiresRowsInMinutes() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_RecordArticlesRequiresRowsInMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Msg_ResetQtyPerUnit() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_ResetQtyPerUnit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Msg_SelectedLinesMustBeMinutes() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_SelectedLinesMustBeMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Msg_SelectedRowHasNoDbase() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_SelectedRowHasNoDbase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_Msg_WorksOnlyOnSingleRow() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_WorksOnlyOnSingleRow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Minutes_TotalForTask() As String
            Get
                Return ResourceManager.GetString("Minutes_TotalForTask", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MinutesWorkbook() As String
            Get
                Return ResourceManager.GetString("MinutesWorkbook", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MissingAdditionalSoftware() As String
            Get
                Return ResourceManager.GetString("MissingAdditionalSoftware", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MissingExcelFile() As String
            Get
                Return ResourceManager.GetString("MissingExcelFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MissingFileContainingMacros() As String
            Get
                Return ResourceManager.GetString("MissingFileContainingMacros", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MissingItems() As String
            Get
                Return ResourceManager.GetString("MissingItems", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MissingName() As String
            Get
                Return ResourceManager.GetString("MissingName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MissingRowsFromMinutes() As String
            Get
                Return ResourceManager.GetString("MissingRowsFromMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MissingTasksInEstimate() As String
            Get
                Return ResourceManager.GetString("MissingTasksInEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MissingTasksInFile() As String
            Get
                Return ResourceManager.GetString("MissingTasksInFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MnemonicIsNotValid() As String
            Get
                Return ResourceManager.GetString("MnemonicIsNotValid", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MnemonicIsNotValidMinOfWBS() As String
            Get
                Return ResourceManager.GetString("MnemonicIsNotValidMinOfWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MnemonicsInWordDocs() As String
            Get
                Return ResourceManager.GetString("MnemonicsInWordDocs", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MoreRecentVersionInCache() As String
            Get
                Return ResourceManager.GetString("MoreRecentVersionInCache", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MoveCursorDown() As String
            Get
                Return ResourceManager.GetString("MoveCursorDown", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MoveCursorDownWBS() As String
            Get
                Return ResourceManager.GetString("MoveCursorDownWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MoveCursorRight() As String
            Get
                Return ResourceManager.GetString("MoveCursorRight", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MoveCursorRightWBS() As String
            Get
                Return ResourceManager.GetString("MoveCursorRightWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MoveEntireTaskToBase() As String
            Get
                Return ResourceManager.GetString("MoveEntireTaskToBase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MoveEntireTaskToBaseTitle() As String
            Get
                Return ResourceManager.GetString("MoveEntireTaskToBaseTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MoveToDatabaseOfEstimate() As String
            Get
                Return ResourceManager.GetString("MoveToDatabaseOfEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MultiLanguage_For() As String
            Get
                Return ResourceManager.GetString("MultiLanguage_For", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MultipleDefinitionsOf() As String
            Get
                Return ResourceManager.GetString("MultipleDefinitionsOf", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MultipleReferencesToDatabases() As String
            Get
                Return ResourceManager.GetString("MultipleReferencesToDatabases", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MultipleSheets() As String
            Get
                Return ResourceManager.GetString("MultipleSheets", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MultiReportInMultiReport() As String
            Get
                Return ResourceManager.GetString("MultiReportInMultiReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MustBeBetween1And10() As String
            Get
                Return ResourceManager.GetString("MustBeBetween1And10", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MustBeNumeric() As String
            Get
                Return ResourceManager.GetString("MustBeNumeric", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MustHaveCashData() As String
            Get
                Return ResourceManager.GetString("MustHaveCashData", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MustHaveTwoSections() As String
            Get
                Return ResourceManager.GetString("MustHaveTwoSections", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MustKeepOneColumnForWBS() As String
            Get
                Return ResourceManager.GetString("MustKeepOneColumnForWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MustProvideFileForMacro() As String
            Get
                Return ResourceManager.GetString("MustProvideFileForMacro", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MustProvideFileNameForInsertBmk() As String
            Get
                Return ResourceManager.GetString("MustProvideFileNameForInsertBmk", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MustProvideMacroName() As String
            Get
                Return ResourceManager.GetString("MustProvideMacroName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MustProvideValidFileName() As String
            Get
                Return ResourceManager.GetString("MustProvideValidFileName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MustSelectMacroToDelete() As String
            Get
                Return ResourceManager.GetString("MustSelectMacroToDelete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MustSelectOneAndOnlyOne() As String
            Get
                Return ResourceManager.GetString("MustSelectOneAndOnlyOne", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MustSelectValidArea() As String
            Get
                Return ResourceManager.GetString("MustSelectValidArea", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NameAlreadyExistsInBase() As String
            Get
                Return ResourceManager.GetString("NameAlreadyExistsInBase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Native() As String
            Get
                Return ResourceManager.GetString("Native", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NeededJoins() As String
            Get
                Return ResourceManager.GetString("NeededJoins", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NeedSingleLineOrConsistentSet() As String
            Get
                Return ResourceManager.GetString("NeedSingleLineOrConsistentSet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NeedValidPathAndDBName() As String
            Get
                Return ResourceManager.GetString("NeedValidPathAndDBName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NegotiationAsPercent() As String
            Get
                Return ResourceManager.GetString("NegotiationAsPercent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NeitherVisibleNorEditableColumn() As String
            Get
                Return ResourceManager.GetString("NeitherVisibleNorEditableColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NeverEmptyCache() As String
            Get
                Return ResourceManager.GetString("NeverEmptyCache", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NewModeForFixedDuration() As String
            Get
                Return ResourceManager.GetString("NewModeForFixedDuration", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NewModeForFixedDuration1() As String
            Get
                Return ResourceManager.GetString("NewModeForFixedDuration1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NewPassword() As String
            Get
                Return ResourceManager.GetString("NewPassword", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NewPasswordDiffersFromConfirmation() As String
            Get
                Return ResourceManager.GetString("NewPasswordDiffersFromConfirmation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NewResource() As String
            Get
                Return ResourceManager.GetString("NewResource", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NewSettingsNextTime() As String
            Get
                Return ResourceManager.GetString("NewSettingsNextTime", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NewSkill() As String
            Get
                Return ResourceManager.GetString("NewSkill", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoAlertStyle() As String
            Get
                Return ResourceManager.GetString("NoAlertStyle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoAutomaticRefreshOfNomenclatures() As String
            Get
                Return ResourceManager.GetString("NoAutomaticRefreshOfNomenclatures", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoBranchOfTaskToRemove() As String
            Get
                Return ResourceManager.GetString("NoBranchOfTaskToRemove", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoCalculationWhenEditingInNomenclatures() As String
            Get
                Return ResourceManager.GetString("NoCalculationWhenEditingInNomenclatures", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoCashDataSheet() As String
            Get
                Return ResourceManager.GetString("NoCashDataSheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoCompensationRowDefined() As String
            Get
                Return ResourceManager.GetString("NoCompensationRowDefined", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoCorrespondingBranch() As String
            Get
                Return ResourceManager.GetString("NoCorrespondingBranch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoDefinedScenario() As String
            Get
                Return ResourceManager.GetString("NoDefinedScenario", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoEffectForFamilyBased() As String
            Get
                Return ResourceManager.GetString("NoEffectForFamilyBased", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoEffectForFamilyBased2() As String
            Get
                Return ResourceManager.GetString("NoEffectForFamilyBased2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoEffectForFamilyBased3() As String
            Get
                Return ResourceManager.GetString("NoEffectForFamilyBased3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoFilter() As String
            Get
                Return ResourceManager.GetString("NoFilter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoForcingWhenGlobalVarsInError() As String
            Get
                Return ResourceManager.GetString("NoForcingWhenGlobalVarsInError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoGlobalVariablesAvailable() As String
            Get
                Return ResourceManager.GetString("NoGlobalVariablesAvailable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoInsertAfterEndOfHeader() As String
            Get
                Return ResourceManager.GetString("NoInsertAfterEndOfHeader", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoLocalVarsInDbOfEstimate() As String
            Get
                Return ResourceManager.GetString("NoLocalVarsInDbOfEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoMatchingCellFound() As String
            Get
                Return ResourceManager.GetString("NoMatchingCellFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Nomen_Filter1_AllRowsWithValuesAndQuantities() As String
            Get
                Return ResourceManager.GetString("Nomen_Filter1_AllRowsWithValuesAndQuantities", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Nomen_GrandTotalRow() As String
            Get
                Return ResourceManager.GetString("Nomen_GrandTotalRow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Nomen_Mode_GroupedRows() As String
            Get
                Return ResourceManager.GetString("Nomen_Mode_GroupedRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Nomen_Msg_NomenclaturesWillBeRepainted() As String
            Get
                Return ResourceManager.GetString("Nomen_Msg_NomenclaturesWillBeRepainted", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Nomen_TotalRow() As String
            Get
                Return ResourceManager.GetString("Nomen_TotalRow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Nomenclatures() As String
            Get
                Return ResourceManager.GetString("Nomenclatures", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoMergingOnPageBreaks() As String
            Get
                Return ResourceManager.GetString("NoMergingOnPageBreaks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoMinutesTable() As String
            Get
                Return ResourceManager.GetString("NoMinutesTable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoMsgWhenEditingNegoAndEfficiency() As String
            Get
                Return ResourceManager.GetString("NoMsgWhenEditingNegoAndEfficiency", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NonFixedDriveIsNotRecommended() As String
            Get
                Return ResourceManager.GetString("NonFixedDriveIsNotRecommended", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoPermissionToEditColumn() As String
            Get
                Return ResourceManager.GetString("NoPermissionToEditColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoPlannerSheet() As String
            Get
                Return ResourceManager.GetString("NoPlannerSheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoProfileAllowed() As String
            Get
                Return ResourceManager.GetString("NoProfileAllowed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoReferencesToDatabases() As String
            Get
                Return ResourceManager.GetString("NoReferencesToDatabases", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoRightsToMoveBranchOrMinute() As String
            Get
                Return ResourceManager.GetString("NoRightsToMoveBranchOrMinute", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoRowAdapted() As String
            Get
                Return ResourceManager.GetString("NoRowAdapted", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoRowsToDisconnect() As String
            Get
                Return ResourceManager.GetString("NoRowsToDisconnect", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoScenarioDefined() As String
            Get
                Return ResourceManager.GetString("NoScenarioDefined", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoScenarioFoundInEstimate() As String
            Get
                Return ResourceManager.GetString("NoScenarioFoundInEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoSelection() As String
            Get
                Return ResourceManager.GetString("NoSelection", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoSetsSelected() As String
            Get
                Return ResourceManager.GetString("NoSetsSelected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoSharingFieldsAvailable() As String
            Get
                Return ResourceManager.GetString("NoSharingFieldsAvailable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotAbleToSaveToOldFormat() As String
            Get
                Return ResourceManager.GetString("NotAbleToSaveToOldFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotAllowedBecauseOfParentRights() As String
            Get
                Return ResourceManager.GetString("NotAllowedBecauseOfParentRights", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotAllowedForLinkedTasks() As String
            Get
                Return ResourceManager.GetString("NotAllowedForLinkedTasks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotAllowedForNotOwnedItems() As String
            Get
                Return ResourceManager.GetString("NotAllowedForNotOwnedItems", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotAllowedInSharedLists() As String
            Get
                Return ResourceManager.GetString("NotAllowedInSharedLists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotAllowedToAssignGanttGroupToWBSTask() As String
            Get
                Return ResourceManager.GetString("NotAllowedToAssignGanttGroupToWBSTask", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotAllowedToChangeGuid() As String
            Get
                Return ResourceManager.GetString("NotAllowedToChangeGuid", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotAllowedToChangeOwner() As String
            Get
                Return ResourceManager.GetString("NotAllowedToChangeOwner", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotAllowedToEditForcePricesForSharedRow() As String
            Get
                Return ResourceManager.GetString("NotAllowedToEditForcePricesForSharedRow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotAllowedToEditIndividualValues() As String
            Get
                Return ResourceManager.GetString("NotAllowedToEditIndividualValues", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotAllowedToEditQuantityForSharedRows() As String
            Get
                Return ResourceManager.GetString("NotAllowedToEditQuantityForSharedRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotAllowedToEditQuantityForThisRow() As String
            Get
                Return ResourceManager.GetString("NotAllowedToEditQuantityForThisRow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotAllowedToInsertOrDeleteRowsForThisTask() As String
            Get
                Return ResourceManager.GetString("NotAllowedToInsertOrDeleteRowsForThisTask", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotAllowedToMoveOrPasteHere() As String
            Get
                Return ResourceManager.GetString("NotAllowedToMoveOrPasteHere", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotAllowedToMoveOrPasteToThisBranch() As String
            Get
                Return ResourceManager.GetString("NotAllowedToMoveOrPasteToThisBranch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotAllowedToPasteABranch() As String
            Get
                Return ResourceManager.GetString("NotAllowedToPasteABranch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotAllowedToPasteARow() As String
            Get
                Return ResourceManager.GetString("NotAllowedToPasteARow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotAllowedToRemoveEndOfHeader() As String
            Get
                Return ResourceManager.GetString("NotAllowedToRemoveEndOfHeader", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotAllowedWhenCoCActivated() As String
            Get
                Return ResourceManager.GetString("NotAllowedWhenCoCActivated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotASharedEstimate() As String
            Get
                Return ResourceManager.GetString("NotASharedEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotAuthorized() As String
            Get
                Return ResourceManager.GetString("NotAuthorized", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotConsistentColumns() As String
            Get
                Return ResourceManager.GetString("NotConsistentColumns", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotDefined() As String
            Get
                Return ResourceManager.GetString("NotDefined", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NothingToCopy() As String
            Get
                Return ResourceManager.GetString("NothingToCopy", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NothingToRemove() As String
            Get
                Return ResourceManager.GetString("NothingToRemove", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoticeThatBranchIsNotInAllVersions() As String
            Get
                Return ResourceManager.GetString("NoticeThatBranchIsNotInAllVersions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotInDomain() As String
            Get
                Return ResourceManager.GetString("NotInDomain", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotNamed() As String
            Get
                Return ResourceManager.GetString("NotNamed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotNTGroupForAdmin() As String
            Get
                Return ResourceManager.GetString("NotNTGroupForAdmin", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotPossibleForCreateDirectory() As String
            Get
                Return ResourceManager.GetString("NotPossibleForCreateDirectory", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotPossibleForEntireColumns() As String
            Get
                Return ResourceManager.GetString("NotPossibleForEntireColumns", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotPossibleForQuantity0() As String
            Get
                Return ResourceManager.GetString("NotPossibleForQuantity0", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotPossibleToCreatePDFReport() As String
            Get
                Return ResourceManager.GetString("NotPossibleToCreatePDFReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotPossibleToDisconnectAllReferences() As String
            Get
                Return ResourceManager.GetString("NotPossibleToDisconnectAllReferences", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotPossibleToPasteToRange() As String
            Get
                Return ResourceManager.GetString("NotPossibleToPasteToRange", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotPossibleToUpgradeFile() As String
            Get
                Return ResourceManager.GetString("NotPossibleToUpgradeFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotPossibleWhenCostIsZero() As String
            Get
                Return ResourceManager.GetString("NotPossibleWhenCostIsZero", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotPossibleWhenInternalQtyIsZero() As String
            Get
                Return ResourceManager.GetString("NotPossibleWhenInternalQtyIsZero", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotPossibleWhenQtyIsZero() As String
            Get
                Return ResourceManager.GetString("NotPossibleWhenQtyIsZero", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoUndoForBreakingTheLink() As String
            Get
                Return ResourceManager.GetString("NoUndoForBreakingTheLink", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoUndoPossible() As String
            Get
                Return ResourceManager.GetString("NoUndoPossible", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoUndoPossibleContinue() As String
            Get
                Return ResourceManager.GetString("NoUndoPossibleContinue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoUndoPossibleForUpdate() As String
            Get
                Return ResourceManager.GetString("NoUndoPossibleForUpdate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoUpdateForLinkedTasks() As String
            Get
                Return ResourceManager.GetString("NoUpdateForLinkedTasks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoVisibleAndEditableColumn() As String
            Get
                Return ResourceManager.GetString("NoVisibleAndEditableColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NumberOfDecimalsIsAutomaticallyAdapted() As String
            Get
                Return ResourceManager.GetString("NumberOfDecimalsIsAutomaticallyAdapted", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NumberOfFilesReduced() As String
            Get
                Return ResourceManager.GetString("NumberOfFilesReduced", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NumberOfRows() As String
            Get
                Return ResourceManager.GetString("NumberOfRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NumberOfSharedFieldsLower60() As String
            Get
                Return ResourceManager.GetString("NumberOfSharedFieldsLower60", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OldProMoDatabase() As String
            Get
                Return ResourceManager.GetString("OldProMoDatabase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OneRowAdapted() As String
            Get
                Return ResourceManager.GetString("OneRowAdapted", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Only1UserSheetAllowed() As String
            Get
                Return ResourceManager.GetString("Only1UserSheetAllowed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Only250VersionsCanBeCreated() As String
            Get
                Return ResourceManager.GetString("Only250VersionsCanBeCreated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OnlyAllowedForUserColumns() As String
            Get
                Return ResourceManager.GetString("OnlyAllowedForUserColumns", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OnlyAllowedToPasteFormula() As String
            Get
                Return ResourceManager.GetString("OnlyAllowedToPasteFormula", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OnlyCashListBreakdown() As String
            Get
                Return ResourceManager.GetString("OnlyCashListBreakdown", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OnlyFirstAndLastAreAccepted() As String
            Get
                Return ResourceManager.GetString("OnlyFirstAndLastAreAccepted", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OnlyFormulaAllowed() As String
            Get
                Return ResourceManager.GetString("OnlyFormulaAllowed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OnlyFormulaCanBeEntered() As String
            Get
                Return ResourceManager.GetString("OnlyFormulaCanBeEntered", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OnlyFormulasAllowed() As String
            Get
                Return ResourceManager.GetString("OnlyFormulasAllowed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OnlyImportFromDirectChildsAllowed() As String
            Get
                Return ResourceManager.GetString("OnlyImportFromDirectChildsAllowed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OnlyNumericValuesAllowed() As String
            Get
                Return ResourceManager.GetString("OnlyNumericValuesAllowed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OnlyPasteOnSingleCell() As String
            Get
                Return ResourceManager.GetString("OnlyPasteOnSingleCell", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OnlySingleTasks() As String
            Get
                Return ResourceManager.GetString("OnlySingleTasks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OnlySumFieldsAllowed() As String
            Get
                Return ResourceManager.GetString("OnlySumFieldsAllowed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OnOpenEstimateFailed() As String
            Get
                Return ResourceManager.GetString("OnOpenEstimateFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OpenComment() As String
            Get
                Return ResourceManager.GetString("OpenComment", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OpenDatabase() As String
            Get
                Return ResourceManager.GetString("OpenDatabase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OpenEstimate() As String
            Get
                Return ResourceManager.GetString("OpenEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OpenFileToImportFrom() As String
            Get
                Return ResourceManager.GetString("OpenFileToImportFrom", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OpeningEstimate() As String
            Get
                Return ResourceManager.GetString("OpeningEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OpenOverheadWorkbook() As String
            Get
                Return ResourceManager.GetString("OpenOverheadWorkbook", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OpenVersionA() As String
            Get
                Return ResourceManager.GetString("OpenVersionA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OperationNotValidOnLocked() As String
            Get
                Return ResourceManager.GetString("OperationNotValidOnLocked", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OperationNotValidOnMerged() As String
            Get
                Return ResourceManager.GetString("OperationNotValidOnMerged", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OperationOnlyPossibleInEditMode() As String
            Get
                Return ResourceManager.GetString("OperationOnlyPossibleInEditMode", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OperationSucess() As String
            Get
                Return ResourceManager.GetString("OperationSucess", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_10() As String
            Get
                Return ResourceManager.GetString("Options_10", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_100() As String
            Get
                Return ResourceManager.GetString("Options_100", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_1000() As String
            Get
                Return ResourceManager.GetString("Options_1000", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_10000() As String
            Get
                Return ResourceManager.GetString("Options_10000", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_100000() As String
            Get
                Return ResourceManager.GetString("Options_100000", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_1000000() As String
            Get
                Return ResourceManager.GetString("Options_1000000", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_1of1() As String
            Get
                Return ResourceManager.GetString("Options_1of1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_1of10() As String
            Get
                Return ResourceManager.GetString("Options_1of10", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_1of100() As String
            Get
                Return ResourceManager.GetString("Options_1of100", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_1of1000() As String
            Get
                Return ResourceManager.GetString("Options_1of1000", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_1of10000() As String
            Get
                Return ResourceManager.GetString("Options_1of10000", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_BottomOfBoQ() As String
            Get
                Return ResourceManager.GetString("Options_BottomOfBoQ", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_Caption() As String
            Get
                Return ResourceManager.GetString("Options_Caption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_ColorOfBoQ() As String
            Get
                Return ResourceManager.GetString("Options_ColorOfBoQ", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_ColorOfHeader() As String
            Get
                Return ResourceManager.GetString("Options_ColorOfHeader", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_ColorOfPrices() As String
            Get
                Return ResourceManager.GetString("Options_ColorOfPrices", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_Msg_VatrateMustBeNumeric() As String
            Get
                Return ResourceManager.GetString("Options_Msg_VatrateMustBeNumeric", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_NoRound() As String
            Get
                Return ResourceManager.GetString("Options_NoRound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_SetUp() As String
            Get
                Return ResourceManager.GetString("Options_SetUp", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_ShowVATAmounts() As String
            Get
                Return ResourceManager.GetString("Options_ShowVATAmounts", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_SuggestedDirectories() As String
            Get
                Return ResourceManager.GetString("Options_SuggestedDirectories", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_Tab_Calculations() As String
            Get
                Return ResourceManager.GetString("Options_Tab_Calculations", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_Tab_Display() As String
            Get
                Return ResourceManager.GetString("Options_Tab_Display", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_Tab_Rounding() As String
            Get
                Return ResourceManager.GetString("Options_Tab_Rounding", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_Tab_Settings() As String
            Get
                Return ResourceManager.GetString("Options_Tab_Settings", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Options_VATRate() As String
            Get
                Return ResourceManager.GetString("Options_VATRate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OutlineNotConsistentWithPreviousRow() As String
            Get
                Return ResourceManager.GetString("OutlineNotConsistentWithPreviousRow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OutlineNotValid() As String
            Get
                Return ResourceManager.GetString("OutlineNotValid", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OutlineOfFirstRowMustBeOne() As String
            Get
                Return ResourceManager.GetString("OutlineOfFirstRowMustBeOne", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OutlineOfLastRowNotConsistent() As String
            Get
                Return ResourceManager.GetString("OutlineOfLastRowNotConsistent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_For() As String
            Get
                Return ResourceManager.GetString("Overhead_For", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_AllFactorsMayBeLost() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_AllFactorsMayBeLost", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_AreYouSureToReSetFactor() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_AreYouSureToReSetFactor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_AreYouSureToSetFactor() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_AreYouSureToSetFactor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_AreYouSureToSetPercent() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_AreYouSureToSetPercent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_BreakdownFieldMustBeSelected() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_BreakdownFieldMustBeSelected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_CannotAddRemoveColumns() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CannotAddRemoveColumns", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_CannotAddRemoveOutsideEditingMode() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CannotAddRemoveOutsideEditingMode", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_CannotInsertMoreThan200Sheets() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CannotInsertMoreThan200Sheets", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_CannotRemove() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CannotRemove", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_CannotSetNbOfRows() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CannotSetNbOfRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_CanOnlyInsertInListBoxes() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CanOnlyInsertInListBoxes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_DeleteSheet() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_DeleteSheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_DoYouWishToDeleteSheet() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_DoYouWishToDeleteSheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_DoYouWishToRestoreFactors() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_DoYouWishToRestoreFactors", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_FactorsMayBeLost() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_FactorsMayBeLost", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_FieldMustBeSelected() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_FieldMustBeSelected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_HiddenWorksheetIsMissing() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_HiddenWorksheetIsMissing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_MustLocateCursorOnColumndToDelete() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_MustLocateCursorOnColumndToDelete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_NativeWorksheetIsMissing() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_NativeWorksheetIsMissing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_NoExportedFileAvailable() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_NoExportedFileAvailable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_PasteNotPossibleOnLockedCells() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_PasteNotPossibleOnLockedCells", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_PasteOnlyInSingleColumn() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_PasteOnlyInSingleColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_PasteOnlySingleCell() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_PasteOnlySingleCell", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_ProtectedUserSheet() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_ProtectedUserSheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_ReSetFactorsOnAllRwos() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_ReSetFactorsOnAllRwos", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_RestoreFactors() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_RestoreFactors", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_SetFactorsOnAllRwos() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_SetFactorsOnAllRwos", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_TooManyColumns() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_TooManyColumns", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_ValueMustRangeCoeff() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_ValueMustRangeCoeff", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_ValueMustRangePct() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_ValueMustRangePct", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Msg_WorksheetIsDuplicate() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_WorksheetIsDuplicate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Tab_Currencies() As String
            Get
                Return ResourceManager.GetString("Overhead_Tab_Currencies", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Tab_CustomColumns() As String
            Get
                Return ResourceManager.GetString("Overhead_Tab_CustomColumns", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Tab_Families() As String
            Get
                Return ResourceManager.GetString("Overhead_Tab_Families", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Tab_Manufacturers() As String
            Get
                Return ResourceManager.GetString("Overhead_Tab_Manufacturers", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Tab_Planner() As String
            Get
                Return ResourceManager.GetString("Overhead_Tab_Planner", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Tab_Summary() As String
            Get
                Return ResourceManager.GetString("Overhead_Tab_Summary", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Tab_Suppliers() As String
            Get
                Return ResourceManager.GetString("Overhead_Tab_Suppliers", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Tab_UserDefinedFields() As String
            Get
                Return ResourceManager.GetString("Overhead_Tab_UserDefinedFields", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overhead_Tab_WBS() As String
            Get
                Return ResourceManager.GetString("Overhead_Tab_WBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OverheadFormulaMessage() As String
            Get
                Return ResourceManager.GetString("OverheadFormulaMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OverheadHasErrors() As String
            Get
                Return ResourceManager.GetString("OverheadHasErrors", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OverheadReportInMultiReport() As String
            Get
                Return ResourceManager.GetString("OverheadReportInMultiReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OverheadScreenTipText() As String
            Get
                Return ResourceManager.GetString("OverheadScreenTipText", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OverheadScreenTipTextForUserSheets() As String
            Get
                Return ResourceManager.GetString("OverheadScreenTipTextForUserSheets", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Overheadsheet() As String
            Get
                Return ResourceManager.GetString("Overheadsheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OverheadTask() As String
            Get
                Return ResourceManager.GetString("OverheadTask", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OverwriteExistingFormula() As String
            Get
                Return ResourceManager.GetString("OverwriteExistingFormula", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OverwriteFormulaInBoQ() As String
            Get
                Return ResourceManager.GetString("OverwriteFormulaInBoQ", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OverwriteFormulas() As String
            Get
                Return ResourceManager.GetString("OverwriteFormulas", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OVHXLS_AllRows() As String
            Get
                Return ResourceManager.GetString("OVHXLS_AllRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OVHXLS_Cash() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Cash", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OVHXLS_CashFlow() As String
            Get
                Return ResourceManager.GetString("OVHXLS_CashFlow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OVHXLS_Months() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Months", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OVHXLS_not_mentioned() As String
            Get
                Return ResourceManager.GetString("OVHXLS_not_mentioned", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OVHXLS_OutcomeIncome() As String
            Get
                Return ResourceManager.GetString("OVHXLS_OutcomeIncome", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OVHXLS_RowsWithValues() As String
            Get
                Return ResourceManager.GetString("OVHXLS_RowsWithValues", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OVHXLS_SlaveList() As String
            Get
                Return ResourceManager.GetString("OVHXLS_SlaveList", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OwnerOfGuidHasBeenChanged() As String
            Get
                Return ResourceManager.GetString("OwnerOfGuidHasBeenChanged", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PageXOfN() As String
            Get
                Return ResourceManager.GetString("PageXOfN", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PaintInPink() As String
            Get
                Return ResourceManager.GetString("PaintInPink", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ParentEstimateMustBeSavedBeforeChildCreation() As String
            Get
                Return ResourceManager.GetString("ParentEstimateMustBeSavedBeforeChildCreation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PasswordIsRequired() As String
            Get
                Return ResourceManager.GetString("PasswordIsRequired", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Paste() As String
            Get
                Return ResourceManager.GetString("Paste", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PasteAreaContainsOutlineInfo() As String
            Get
                Return ResourceManager.GetString("PasteAreaContainsOutlineInfo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PasteNameOnlyAllowedInFreeAreas() As String
            Get
                Return ResourceManager.GetString("PasteNameOnlyAllowedInFreeAreas", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PasteValues() As String
            Get
                Return ResourceManager.GetString("PasteValues", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Path() As String
            Get
                Return ResourceManager.GetString("Path", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PatternForXLMacros() As String
            Get
                Return ResourceManager.GetString("PatternForXLMacros", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PatternWBSAreaWrong() As String
            Get
                Return ResourceManager.GetString("PatternWBSAreaWrong", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PatternWBSIncludeDocumentsWrong() As String
            Get
                Return ResourceManager.GetString("PatternWBSIncludeDocumentsWrong", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PDFDocumentBuilt() As String
            Get
                Return ResourceManager.GetString("PDFDocumentBuilt", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PinkMarksWillBeRemoved() As String
            Get
                Return ResourceManager.GetString("PinkMarksWillBeRemoved", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PivotReportInMultiReport() As String
            Get
                Return ResourceManager.GetString("PivotReportInMultiReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PlaceAllGanttTasksUnderThisGroup() As String
            Get
                Return ResourceManager.GetString("PlaceAllGanttTasksUnderThisGroup", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PlaceCursorInTheMinute() As String
            Get
                Return ResourceManager.GetString("PlaceCursorInTheMinute", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Planner() As String
            Get
                Return ResourceManager.GetString("Planner", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PlannerDataCannotBeLoaded() As String
            Get
                Return ResourceManager.GetString("PlannerDataCannotBeLoaded", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PlannerDataNotInSharedEstimate() As String
            Get
                Return ResourceManager.GetString("PlannerDataNotInSharedEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PlannerHeadingAsap() As String
            Get
                Return ResourceManager.GetString("PlannerHeadingAsap", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PlannerHeadingDone() As String
            Get
                Return ResourceManager.GetString("PlannerHeadingDone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PlannerHeadingDuration() As String
            Get
                Return ResourceManager.GetString("PlannerHeadingDuration", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PlannerHeadingEndDate() As String
            Get
                Return ResourceManager.GetString("PlannerHeadingEndDate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PlannerHeadingEndTime() As String
            Get
                Return ResourceManager.GetString("PlannerHeadingEndTime", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PlannerHeadingKey() As String
            Get
                Return ResourceManager.GetString("PlannerHeadingKey", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PlannerHeadingMilestone() As String
            Get
                Return ResourceManager.GetString("PlannerHeadingMilestone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PlannerHeadingOwner() As String
            Get
                Return ResourceManager.GetString("PlannerHeadingOwner", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PlannerHeadingStartDate() As String
            Get
                Return ResourceManager.GetString("PlannerHeadingStartDate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PlannerHeadingStartTime() As String
            Get
                Return ResourceManager.GetString("PlannerHeadingStartTime", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PlannerHeadingTask() As String
            Get
                Return ResourceManager.GetString("PlannerHeadingTask", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PlannerHeadingTaskDuration() As String
            Get
                Return ResourceManager.GetString("PlannerHeadingTaskDuration", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PlannerHeadingTaskType() As String
            Get
                Return ResourceManager.GetString("PlannerHeadingTaskType", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PlannerTaskFromQDVBrowserNoLongerExists() As String
            Get
                Return ResourceManager.GetString("PlannerTaskFromQDVBrowserNoLongerExists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PlannerTasks() As String
            Get
                Return ResourceManager.GetString("PlannerTasks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PleaseReindexWBS() As String
            Get
                Return ResourceManager.GetString("PleaseReindexWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PleaseSelectOneColumn() As String
            Get
                Return ResourceManager.GetString("PleaseSelectOneColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PleaseWaitTillPagingIsFinishedBeforePrint() As String
            Get
                Return ResourceManager.GetString("PleaseWaitTillPagingIsFinishedBeforePrint", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PlusCurrency() As String
            Get
                Return ResourceManager.GetString("PlusCurrency", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PreparingPrintDocumentPleseWait() As String
            Get
                Return ResourceManager.GetString("PreparingPrintDocumentPleseWait", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PreparingTheExport() As String
            Get
                Return ResourceManager.GetString("PreparingTheExport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PreviewImpossible() As String
            Get
                Return ResourceManager.GetString("PreviewImpossible", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Print_CondensedReport() As String
            Get
                Return ResourceManager.GetString("Print_CondensedReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Print_FooterCenter() As String
            Get
                Return ResourceManager.GetString("Print_FooterCenter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Print_FooterRight() As String
            Get
                Return ResourceManager.GetString("Print_FooterRight", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Print_MinutesTask() As String
            Get
                Return ResourceManager.GetString("Print_MinutesTask", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Print_Nomenclatures() As String
            Get
                Return ResourceManager.GetString("Print_Nomenclatures", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PrinterDoesNotSupportPapersize() As String
            Get
                Return ResourceManager.GetString("PrinterDoesNotSupportPapersize", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PrintOrientation_Caption() As String
            Get
                Return ResourceManager.GetString("PrintOrientation_Caption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PrintOrientation_PrintLandscape() As String
            Get
                Return ResourceManager.GetString("PrintOrientation_PrintLandscape", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PrintOrientation_PrintPortrait() As String
            Get
                Return ResourceManager.GetString("PrintOrientation_PrintPortrait", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Priority() As String
            Get
                Return ResourceManager.GetString("Priority", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProceedWithoutReference() As String
            Get
                Return ResourceManager.GetString("ProceedWithoutReference", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_Admin() As String
            Get
                Return ResourceManager.GetString("Profile_Admin", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_Breakdown() As String
            Get
                Return ResourceManager.GetString("Profile_Breakdown", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_BuiltInFunctions() As String
            Get
                Return ResourceManager.GetString("Profile_BuiltInFunctions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_Column() As String
            Get
                Return ResourceManager.GetString("Profile_Column", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_CreateAndEditCashCurves() As String
            Get
                Return ResourceManager.GetString("Profile_CreateAndEditCashCurves", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_CreateCurves() As String
            Get
                Return ResourceManager.GetString("Profile_CreateCurves", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_DbaseSettings() As String
            Get
                Return ResourceManager.GetString("Profile_DbaseSettings", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_DisplayOptions() As String
            Get
                Return ResourceManager.GetString("Profile_DisplayOptions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_Editable() As String
            Get
                Return ResourceManager.GetString("Profile_Editable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_EditAnalyticalReportsAndDataSources() As String
            Get
                Return ResourceManager.GetString("Profile_EditAnalyticalReportsAndDataSources", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_EditEvents() As String
            Get
                Return ResourceManager.GetString("Profile_EditEvents", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_EditingOptions() As String
            Get
                Return ResourceManager.GetString("Profile_EditingOptions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_EditMacros() As String
            Get
                Return ResourceManager.GetString("Profile_EditMacros", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_EditReports() As String
            Get
                Return ResourceManager.GetString("Profile_EditReports", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_EditRequests() As String
            Get
                Return ResourceManager.GetString("Profile_EditRequests", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_EditUserProfile() As String
            Get
                Return ResourceManager.GetString("Profile_EditUserProfile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_ExcelMacros() As String
            Get
                Return ResourceManager.GetString("Profile_ExcelMacros", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_ExportOverheadWithFormulas() As String
            Get
                Return ResourceManager.GetString("Profile_ExportOverheadWithFormulas", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_ForcedSellingMinutes() As String
            Get
                Return ResourceManager.GetString("Profile_ForcedSellingMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_ForcedSellingWBS() As String
            Get
                Return ResourceManager.GetString("Profile_ForcedSellingWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_Formatting() As String
            Get
                Return ResourceManager.GetString("Profile_Formatting", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_FreeBottomArea() As String
            Get
                Return ResourceManager.GetString("Profile_FreeBottomArea", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_FullName() As String
            Get
                Return ResourceManager.GetString("Profile_FullName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_General() As String
            Get
                Return ResourceManager.GetString("Profile_General", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_GeneralSettings() As String
            Get
                Return ResourceManager.GetString("Profile_GeneralSettings", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_GlobalVariables() As String
            Get
                Return ResourceManager.GetString("Profile_GlobalVariables", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_ImportOverheadSheets() As String
            Get
                Return ResourceManager.GetString("Profile_ImportOverheadSheets", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_Languages() As String
            Get
                Return ResourceManager.GetString("Profile_Languages", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_Links() As String
            Get
                Return ResourceManager.GetString("Profile_Links", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_model() As String
            Get
                Return ResourceManager.GetString("Profile_model", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_NTGroup() As String
            Get
                Return ResourceManager.GetString("Profile_NTGroup", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_Numbering() As String
            Get
                Return ResourceManager.GetString("Profile_Numbering", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_PageSettings() As String
            Get
                Return ResourceManager.GetString("Profile_PageSettings", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_PartnerApplications() As String
            Get
                Return ResourceManager.GetString("Profile_PartnerApplications", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_Permissions() As String
            Get
                Return ResourceManager.GetString("Profile_Permissions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_PermissionsPerTab() As String
            Get
                Return ResourceManager.GetString("Profile_PermissionsPerTab", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_Prefix() As String
            Get
                Return ResourceManager.GetString("Profile_Prefix", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_ProfileID() As String
            Get
                Return ResourceManager.GetString("Profile_ProfileID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_ProfileInfo() As String
            Get
                Return ResourceManager.GetString("Profile_ProfileInfo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_ProjectData() As String
            Get
                Return ResourceManager.GetString("Profile_ProjectData", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_ReportingSettings() As String
            Get
                Return ResourceManager.GetString("Profile_ReportingSettings", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_Roundings() As String
            Get
                Return ResourceManager.GetString("Profile_Roundings", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_RowHandling() As String
            Get
                Return ResourceManager.GetString("Profile_RowHandling", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_RunMacros() As String
            Get
                Return ResourceManager.GetString("Profile_RunMacros", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_RunRequests() As String
            Get
                Return ResourceManager.GetString("Profile_RunRequests", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_Scenarios() As String
            Get
                Return ResourceManager.GetString("Profile_Scenarios", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_SetAsOption() As String
            Get
                Return ResourceManager.GetString("Profile_SetAsOption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_SetByTotal() As String
            Get
                Return ResourceManager.GetString("Profile_SetByTotal", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_Sharing() As String
            Get
                Return ResourceManager.GetString("Profile_Sharing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_Sheet() As String
            Get
                Return ResourceManager.GetString("Profile_Sheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_ShowHide() As String
            Get
                Return ResourceManager.GetString("Profile_ShowHide", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_StorePassword() As String
            Get
                Return ResourceManager.GetString("Profile_StorePassword", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_Tab() As String
            Get
                Return ResourceManager.GetString("Profile_Tab", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_TabsSheetsColumns() As String
            Get
                Return ResourceManager.GetString("Profile_TabsSheetsColumns", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_TechDoc() As String
            Get
                Return ResourceManager.GetString("Profile_TechDoc", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_TechDocEditing() As String
            Get
                Return ResourceManager.GetString("Profile_TechDocEditing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_UserProfiles() As String
            Get
                Return ResourceManager.GetString("Profile_UserProfiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_VAT() As String
            Get
                Return ResourceManager.GetString("Profile_VAT", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_Versions() As String
            Get
                Return ResourceManager.GetString("Profile_Versions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Profile_Visible() As String
            Get
                Return ResourceManager.GetString("Profile_Visible", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProfileFullNameIsMandatory() As String
            Get
                Return ResourceManager.GetString("ProfileFullNameIsMandatory", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProfileIDIsMandatory() As String
            Get
                Return ResourceManager.GetString("ProfileIDIsMandatory", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProfileIDMayNotBeEmpty() As String
            Get
                Return ResourceManager.GetString("ProfileIDMayNotBeEmpty", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProfileIDsMustBeUnique() As String
            Get
                Return ResourceManager.GetString("ProfileIDsMustBeUnique", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProfileSettingsRemoved() As String
            Get
                Return ResourceManager.GetString("ProfileSettingsRemoved", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Progress() As String
            Get
                Return ResourceManager.GetString("Progress", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProgressAndByTotal() As String
            Get
                Return ResourceManager.GetString("ProgressAndByTotal", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProgressAndDeleting() As String
            Get
                Return ResourceManager.GetString("ProgressAndDeleting", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProgressAndLinks() As String
            Get
                Return ResourceManager.GetString("ProgressAndLinks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProgressAndMoving() As String
            Get
                Return ResourceManager.GetString("ProgressAndMoving", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProgressAndOptions() As String
            Get
                Return ResourceManager.GetString("ProgressAndOptions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProgressCalculateEmbeddedWorkbooks() As String
            Get
                Return ResourceManager.GetString("ProgressCalculateEmbeddedWorkbooks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProgressCalculateMinutesRows() As String
            Get
                Return ResourceManager.GetString("ProgressCalculateMinutesRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProgressCalculateReadFromEstimate() As String
            Get
                Return ResourceManager.GetString("ProgressCalculateReadFromEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProgressCalculateTotalsOfMinute() As String
            Get
                Return ResourceManager.GetString("ProgressCalculateTotalsOfMinute", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProgressComputeCompensation() As String
            Get
                Return ResourceManager.GetString("ProgressComputeCompensation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProgressComputeCustomerBoQ() As String
            Get
                Return ResourceManager.GetString("ProgressComputeCustomerBoQ", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProgressComputeMinutesRows() As String
            Get
                Return ResourceManager.GetString("ProgressComputeMinutesRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProgressComputeWBS() As String
            Get
                Return ResourceManager.GetString("ProgressComputeWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProgressLoadOverheadSheet() As String
            Get
                Return ResourceManager.GetString("ProgressLoadOverheadSheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProgressReadCoefficients() As String
            Get
                Return ResourceManager.GetString("ProgressReadCoefficients", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProjectPlannerNotInstalled() As String
            Get
                Return ResourceManager.GetString("ProjectPlannerNotInstalled", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropagateForcedOnLink() As String
            Get
                Return ResourceManager.GetString("PropagateForcedOnLink", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropagateForcedOnLinkTitle() As String
            Get
                Return ResourceManager.GetString("PropagateForcedOnLinkTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropagateToGroupOnCostCalculation() As String
            Get
                Return ResourceManager.GetString("PropagateToGroupOnCostCalculation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PropagateToGroupOnSellingCalculation() As String
            Get
                Return ResourceManager.GetString("PropagateToGroupOnSellingCalculation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Proportional() As String
            Get
                Return ResourceManager.GetString("Proportional", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProtectedWithInvalidPassword() As String
            Get
                Return ResourceManager.GetString("ProtectedWithInvalidPassword", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProtectedWithInvalidPassword2() As String
            Get
                Return ResourceManager.GetString("ProtectedWithInvalidPassword2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QDVVersion7() As String
            Get
                Return ResourceManager.GetString("QDVVersion7", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QTEvalEquals() As String
            Get
                Return ResourceManager.GetString("QTEvalEquals", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QTEvalWBSEquals() As String
            Get
                Return ResourceManager.GetString("QTEvalWBSEquals", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QtyOfTaskOfCompensationRow() As String
            Get
                Return ResourceManager.GetString("QtyOfTaskOfCompensationRow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QuantitiesAppliedButNotAll() As String
            Get
                Return ResourceManager.GetString("QuantitiesAppliedButNotAll", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QuantityCannotBeRemoved() As String
            Get
                Return ResourceManager.GetString("QuantityCannotBeRemoved", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QuantityOfCompensationRow() As String
            Get
                Return ResourceManager.GetString("QuantityOfCompensationRow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QuantityShouldNotBe0() As String
            Get
                Return ResourceManager.GetString("QuantityShouldNotBe0", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RapsodieInfIsMissing() As String
            Get
                Return ResourceManager.GetString("RapsodieInfIsMissing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RapsodieListOfRefs() As String
            Get
                Return ResourceManager.GetString("RapsodieListOfRefs", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RecentReportProfiles() As String
            Get
                Return ResourceManager.GetString("RecentReportProfiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RecommendedToLeaveAllCheckBoxesChecked() As String
            Get
                Return ResourceManager.GetString("RecommendedToLeaveAllCheckBoxesChecked", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Recover_TabText1() As String
            Get
                Return ResourceManager.GetString("Recover_TabText1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Recover_TabText2() As String
            Get
                Return ResourceManager.GetString("Recover_TabText2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReduceCacheSize() As String
            Get
                Return ResourceManager.GetString("ReduceCacheSize", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReferenceDoesNotLongerExist() As String
            Get
                Return ResourceManager.GetString("ReferenceDoesNotLongerExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReferenceFieldMissing() As String
            Get
                Return ResourceManager.GetString("ReferenceFieldMissing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReferencesToHiddenSheetsAndFieldsNotAllowedInOverHeadReportsForUsers() As String
            Get
                Return ResourceManager.GetString("ReferencesToHiddenSheetsAndFieldsNotAllowedInOverHeadReportsForUsers", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReferenceWasExcluded() As String
            Get
                Return ResourceManager.GetString("ReferenceWasExcluded", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReferredTaskDoesNotExist() As String
            Get
                Return ResourceManager.GetString("ReferredTaskDoesNotExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RefillWBSRow() As String
            Get
                Return ResourceManager.GetString("RefillWBSRow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RefreshBusy() As String
            Get
                Return ResourceManager.GetString("RefreshBusy", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReindexBusy() As String
            Get
                Return ResourceManager.GetString("ReindexBusy", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RemoveAllCoefficients() As String
            Get
                Return ResourceManager.GetString("RemoveAllCoefficients", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RemoveAllForcedPrices() As String
            Get
                Return ResourceManager.GetString("RemoveAllForcedPrices", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RemoveData() As String
            Get
                Return ResourceManager.GetString("RemoveData", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RemoveDerogations() As String
            Get
                Return ResourceManager.GetString("RemoveDerogations", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RemoveForcedPricesPrompt() As String
            Get
                Return ResourceManager.GetString("RemoveForcedPricesPrompt", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RemoveMacro() As String
            Get
                Return ResourceManager.GetString("RemoveMacro", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RemoveMacroSettings() As String
            Get
                Return ResourceManager.GetString("RemoveMacroSettings", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RemoveTargetValue() As String
            Get
                Return ResourceManager.GetString("RemoveTargetValue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RemoveTasksAndBranchesFromWBS() As String
            Get
                Return ResourceManager.GetString("RemoveTasksAndBranchesFromWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RemoveTemplateQuestion() As String
            Get
                Return ResourceManager.GetString("RemoveTemplateQuestion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RemoveTPViewerInfo() As String
            Get
                Return ResourceManager.GetString("RemoveTPViewerInfo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RemoveTPViewerInfoMessage() As String
            Get
                Return ResourceManager.GetString("RemoveTPViewerInfoMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RenameSheetNotAllowedForNativeSheets() As String
            Get
                Return ResourceManager.GetString("RenameSheetNotAllowedForNativeSheets", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Repair_Caption() As String
            Get
                Return ResourceManager.GetString("Repair_Caption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Repair_DeleteBoQ() As String
            Get
                Return ResourceManager.GetString("Repair_DeleteBoQ", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Repair_DeleteOverhead() As String
            Get
                Return ResourceManager.GetString("Repair_DeleteOverhead", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Repair_ExportOverhead() As String
            Get
                Return ResourceManager.GetString("Repair_ExportOverhead", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Repair_Text1() As String
            Get
                Return ResourceManager.GetString("Repair_Text1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Repair_Text2() As String
            Get
                Return ResourceManager.GetString("Repair_Text2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Repair_Text3() As String
            Get
                Return ResourceManager.GetString("Repair_Text3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Repair_Text4() As String
            Get
                Return ResourceManager.GetString("Repair_Text4", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Repair_Text5() As String
            Get
                Return ResourceManager.GetString("Repair_Text5", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceAllExistingTasks() As String
            Get
                Return ResourceManager.GetString("ReplaceAllExistingTasks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceArticles_Button1_DeleteExcel() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button1_DeleteExcel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceArticles_Button1_DeleteWord() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button1_DeleteWord", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceArticles_Button1_OverWriteExcel() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button1_OverWriteExcel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceArticles_Button1_OverWriteWord() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button1_OverWriteWord", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceArticles_Button1_RecordExcel() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button1_RecordExcel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceArticles_Button1_RecordWord() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button1_RecordWord", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceArticles_Button1_Replace() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button1_Replace", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceArticles_Button3_DeleteExcel() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button3_DeleteExcel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceArticles_Button3_DeleteWord() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button3_DeleteWord", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceArticles_Button3_OverWriteExcel() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button3_OverWriteExcel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceArticles_Button3_OverWriteWord() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button3_OverWriteWord", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceArticles_Button3_RecordExcel() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button3_RecordExcel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceArticles_Button3_RecordWord() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button3_RecordWord", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceArticles_Button3_Replace() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button3_Replace", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceArticles_Caption_DeleteExcel() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Caption_DeleteExcel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceArticles_Caption_DeleteWord() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Caption_DeleteWord", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceArticles_Caption_OverwriteExcel() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Caption_OverwriteExcel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceArticles_Caption_OverwriteWord() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Caption_OverwriteWord", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceArticles_Caption_RecordExcel() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Caption_RecordExcel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceArticles_Caption_RecordWord() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Caption_RecordWord", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceArticles_Caption_Replace() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Caption_Replace", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceArticles_Text_OverwriteExcel() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Text_OverwriteExcel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceArticles_Text_OverwriteWord() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Text_OverwriteWord", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceArticles_Text_RecordExcel() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Text_RecordExcel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceArticles_Text_RecordWord() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Text_RecordWord", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceArticles_Text_Replace() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Text_Replace", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceEntireEstimate() As String
            Get
                Return ResourceManager.GetString("ReplaceEntireEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplacementsForXFieldsNoUndo() As String
            Get
                Return ResourceManager.GetString("ReplacementsForXFieldsNoUndo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Report_CallOffContracts() As String
            Get
                Return ResourceManager.GetString("Report_CallOffContracts", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Report_Minute() As String
            Get
                Return ResourceManager.GetString("Report_Minute", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Report_Nomenclatures() As String
            Get
                Return ResourceManager.GetString("Report_Nomenclatures", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Report_Overhead() As String
            Get
                Return ResourceManager.GetString("Report_Overhead", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Report_Pivot() As String
            Get
                Return ResourceManager.GetString("Report_Pivot", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Report_WBS() As String
            Get
                Return ResourceManager.GetString("Report_WBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportHeaderWorksheet() As String
            Get
                Return ResourceManager.GetString("ReportHeaderWorksheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportIsRestrictedToLevel() As String
            Get
                Return ResourceManager.GetString("ReportIsRestrictedToLevel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportProfiles() As String
            Get
                Return ResourceManager.GetString("ReportProfiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportProfilesPattern() As String
            Get
                Return ResourceManager.GetString("ReportProfilesPattern", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Reportsheet() As String
            Get
                Return ResourceManager.GetString("Reportsheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RequestedColumnDoesNotExist() As String
            Get
                Return ResourceManager.GetString("RequestedColumnDoesNotExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RequireIdentificationWhenImportingSettings() As String
            Get
                Return ResourceManager.GetString("RequireIdentificationWhenImportingSettings", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ResetColumnLayout1() As String
            Get
                Return ResourceManager.GetString("ResetColumnLayout1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ResetColumnLayout2() As String
            Get
                Return ResourceManager.GetString("ResetColumnLayout2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ResetForced() As String
            Get
                Return ResourceManager.GetString("ResetForced", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Resource() As String
            Get
                Return ResourceManager.GetString("Resource", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ResourcesCreated() As String
            Get
                Return ResourceManager.GetString("ResourcesCreated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RestituedOK() As String
            Get
                Return ResourceManager.GetString("RestituedOK", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RowsAdapted() As String
            Get
                Return ResourceManager.GetString("RowsAdapted", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RowsAreSorted() As String
            Get
                Return ResourceManager.GetString("RowsAreSorted", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RowsOutsideBoundaries() As String
            Get
                Return ResourceManager.GetString("RowsOutsideBoundaries", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property safe_16() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("safe_16", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property safe_open_16() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("safe_open_16", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property SameNames() As String
            Get
                Return ResourceManager.GetString("SameNames", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SaveAs() As String
            Get
                Return ResourceManager.GetString("SaveAs", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SaveDocumentAs() As String
            Get
                Return ResourceManager.GetString("SaveDocumentAs", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SaveEstimate() As String
            Get
                Return ResourceManager.GetString("SaveEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SaveEstimateAs() As String
            Get
                Return ResourceManager.GetString("SaveEstimateAs", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SaveEstimateFirst() As String
            Get
                Return ResourceManager.GetString("SaveEstimateFirst", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SaveQuestion() As String
            Get
                Return ResourceManager.GetString("SaveQuestion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SaveReportProfile() As String
            Get
                Return ResourceManager.GetString("SaveReportProfile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SaveToCurrentFormatFirst() As String
            Get
                Return ResourceManager.GetString("SaveToCurrentFormatFirst", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SaveToOlderFormat() As String
            Get
                Return ResourceManager.GetString("SaveToOlderFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SaveYourChanges() As String
            Get
                Return ResourceManager.GetString("SaveYourChanges", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SavingTimeInvalid() As String
            Get
                Return ResourceManager.GetString("SavingTimeInvalid", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SceanriosHaveBeenModified() As String
            Get
                Return ResourceManager.GetString("SceanriosHaveBeenModified", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ScenarioApplied() As String
            Get
                Return ResourceManager.GetString("ScenarioApplied", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ScenarioHasBeenApplied() As String
            Get
                Return ResourceManager.GetString("ScenarioHasBeenApplied", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ScenarioNameAlreadyExists() As String
            Get
                Return ResourceManager.GetString("ScenarioNameAlreadyExists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ScenariosManager() As String
            Get
                Return ResourceManager.GetString("ScenariosManager", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ScenariosWontWorkInThisContext() As String
            Get
                Return ResourceManager.GetString("ScenariosWontWorkInThisContext", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Scope1() As String
            Get
                Return ResourceManager.GetString("Scope1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Scope2() As String
            Get
                Return ResourceManager.GetString("Scope2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Scope3() As String
            Get
                Return ResourceManager.GetString("Scope3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Scope4() As String
            Get
                Return ResourceManager.GetString("Scope4", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Scope5() As String
            Get
                Return ResourceManager.GetString("Scope5", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Scope6() As String
            Get
                Return ResourceManager.GetString("Scope6", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Scope7() As String
            Get
                Return ResourceManager.GetString("Scope7", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ScopeBranch() As String
            Get
                Return ResourceManager.GetString("ScopeBranch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ScopeDBOfEstimate1() As String
            Get
                Return ResourceManager.GetString("ScopeDBOfEstimate1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ScopeDBOfEstimate2() As String
            Get
                Return ResourceManager.GetString("ScopeDBOfEstimate2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ScopeNomenclatures() As String
            Get
                Return ResourceManager.GetString("ScopeNomenclatures", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ScopeOverheadMinute1() As String
            Get
                Return ResourceManager.GetString("ScopeOverheadMinute1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ScopeOverheadMinute2() As String
            Get
                Return ResourceManager.GetString("ScopeOverheadMinute2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ScopeTask1() As String
            Get
                Return ResourceManager.GetString("ScopeTask1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ScopeTask2() As String
            Get
                Return ResourceManager.GetString("ScopeTask2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Search_FindAndReplaceInMinutes() As String
            Get
                Return ResourceManager.GetString("Search_FindAndReplaceInMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Search_FindAndReplaceInNomenclature() As String
            Get
                Return ResourceManager.GetString("Search_FindAndReplaceInNomenclature", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Search_FindAndReplaceInWBS() As String
            Get
                Return ResourceManager.GetString("Search_FindAndReplaceInWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Search_FindInMinutes() As String
            Get
                Return ResourceManager.GetString("Search_FindInMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Search_FindInNomenclature() As String
            Get
                Return ResourceManager.GetString("Search_FindInNomenclature", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Search_FindInWBS() As String
            Get
                Return ResourceManager.GetString("Search_FindInWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Search_MaxOptions() As String
            Get
                Return ResourceManager.GetString("Search_MaxOptions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Search_MinOptions() As String
            Get
                Return ResourceManager.GetString("Search_MinOptions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectedFileIsFromWrongUser() As String
            Get
                Return ResourceManager.GetString("SelectedFileIsFromWrongUser", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectedLineWrong() As String
            Get
                Return ResourceManager.GetString("SelectedLineWrong", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectedPaperSize() As String
            Get
                Return ResourceManager.GetString("SelectedPaperSize", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectedPaperSizeIsInvalid() As String
            Get
                Return ResourceManager.GetString("SelectedPaperSizeIsInvalid", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectedRowNotHeader() As String
            Get
                Return ResourceManager.GetString("SelectedRowNotHeader", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectEstimateToImport() As String
            Get
                Return ResourceManager.GetString("SelectEstimateToImport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectFileContainingMacros() As String
            Get
                Return ResourceManager.GetString("SelectFileContainingMacros", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectFileExcelMacroSettings() As String
            Get
                Return ResourceManager.GetString("SelectFileExcelMacroSettings", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectionHasReferencesToBoq() As String
            Get
                Return ResourceManager.GetString("SelectionHasReferencesToBoq", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectionHasReferencesToBoqForCut() As String
            Get
                Return ResourceManager.GetString("SelectionHasReferencesToBoqForCut", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectionTooLarge() As String
            Get
                Return ResourceManager.GetString("SelectionTooLarge", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectOnlyOneRowToRemoveBranch() As String
            Get
                Return ResourceManager.GetString("SelectOnlyOneRowToRemoveBranch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectReportProfile() As String
            Get
                Return ResourceManager.GetString("SelectReportProfile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectResultingFile() As String
            Get
                Return ResourceManager.GetString("SelectResultingFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectTaskOrGroup() As String
            Get
                Return ResourceManager.GetString("SelectTaskOrGroup", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SellingPriceColumnsMissing() As String
            Get
                Return ResourceManager.GetString("SellingPriceColumnsMissing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SetNotUpdated() As String
            Get
                Return ResourceManager.GetString("SetNotUpdated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SetOffieldsNotFundingWarning() As String
            Get
                Return ResourceManager.GetString("SetOffieldsNotFundingWarning", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SetResetOption() As String
            Get
                Return ResourceManager.GetString("SetResetOption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SetResetTotal() As String
            Get
                Return ResourceManager.GetString("SetResetTotal", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SetTargetValueFunction() As String
            Get
                Return ResourceManager.GetString("SetTargetValueFunction", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SettingsAccuratePriceWrong() As String
            Get
                Return ResourceManager.GetString("SettingsAccuratePriceWrong", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SettingsApplication() As String
            Get
                Return ResourceManager.GetString("SettingsApplication", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SettingsAreImposedToPartners() As String
            Get
                Return ResourceManager.GetString("SettingsAreImposedToPartners", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SettingsCommandWrong() As String
            Get
                Return ResourceManager.GetString("SettingsCommandWrong", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SettingsIncludeDocumentsWrong() As String
            Get
                Return ResourceManager.GetString("SettingsIncludeDocumentsWrong", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SettingsIncludeMinutesWrong() As String
            Get
                Return ResourceManager.GetString("SettingsIncludeMinutesWrong", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SharedFieldsNeedFormula() As String
            Get
                Return ResourceManager.GetString("SharedFieldsNeedFormula", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SharedGuidDoesNotLongerExist() As String
            Get
                Return ResourceManager.GetString("SharedGuidDoesNotLongerExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SheetAppearsDamaged() As String
            Get
                Return ResourceManager.GetString("SheetAppearsDamaged", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SheetNameIsNotValid() As String
            Get
                Return ResourceManager.GetString("SheetNameIsNotValid", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SheetWithNameAlreadyExists() As String
            Get
                Return ResourceManager.GetString("SheetWithNameAlreadyExists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ShortNameInDb() As String
            Get
                Return ResourceManager.GetString("ShortNameInDb", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ShowListOfDescriptions() As String
            Get
                Return ResourceManager.GetString("ShowListOfDescriptions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ShowListOfReferences() As String
            Get
                Return ResourceManager.GetString("ShowListOfReferences", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ShowListOfReferencesWithCheck() As String
            Get
                Return ResourceManager.GetString("ShowListOfReferencesWithCheck", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ShowValuesIn() As String
            Get
                Return ResourceManager.GetString("ShowValuesIn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ShowWarningMessagesWhenEditing() As String
            Get
                Return ResourceManager.GetString("ShowWarningMessagesWhenEditing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Similar() As String
            Get
                Return ResourceManager.GetString("Similar", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SizeCouldBeReduced() As String
            Get
                Return ResourceManager.GetString("SizeCouldBeReduced", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Skill() As String
            Get
                Return ResourceManager.GetString("Skill", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SomeAppendixesMayMissing() As String
            Get
                Return ResourceManager.GetString("SomeAppendixesMayMissing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SomeErrorsWereEncountred() As String
            Get
                Return ResourceManager.GetString("SomeErrorsWereEncountred", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SomeFiguresReturnedErrors() As String
            Get
                Return ResourceManager.GetString("SomeFiguresReturnedErrors", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SomeNotInEstimate() As String
            Get
                Return ResourceManager.GetString("SomeNotInEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SomeSetsAreInNewerDatabase() As String
            Get
                Return ResourceManager.GetString("SomeSetsAreInNewerDatabase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SomeSortFieldsMissing() As String
            Get
                Return ResourceManager.GetString("SomeSortFieldsMissing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SpecialColumnAlreadyExists() As String
            Get
                Return ResourceManager.GetString("SpecialColumnAlreadyExists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SpecialColumnsOnlyWhenSingleColumnSelected() As String
            Get
                Return ResourceManager.GetString("SpecialColumnsOnlyWhenSingleColumnSelected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StandardProfiles() As String
            Get
                Return ResourceManager.GetString("StandardProfiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StartChaptersMustMatch() As String
            Get
                Return ResourceManager.GetString("StartChaptersMustMatch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StartdateFollowsPlanner() As String
            Get
                Return ResourceManager.GetString("StartdateFollowsPlanner", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StartPagingProcess() As String
            Get
                Return ResourceManager.GetString("StartPagingProcess", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Static_Task() As String
            Get
                Return ResourceManager.GetString("Static_Task", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StoreChangesOfWorkbook() As String
            Get
                Return ResourceManager.GetString("StoreChangesOfWorkbook", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SubtasksWhereCreatedAndNotAllowed() As String
            Get
                Return ResourceManager.GetString("SubtasksWhereCreatedAndNotAllowed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SumfieldDoesNotLongerExist() As String
            Get
                Return ResourceManager.GetString("SumfieldDoesNotLongerExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Summary_AmountInCurrency() As String
            Get
                Return ResourceManager.GetString("Summary_AmountInCurrency", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Summary_Chapter() As String
            Get
                Return ResourceManager.GetString("Summary_Chapter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Summary_CumulativeQuantities() As String
            Get
                Return ResourceManager.GetString("Summary_CumulativeQuantities", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Summary_CustomColumnsCost() As String
            Get
                Return ResourceManager.GetString("Summary_CustomColumnsCost", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Summary_FullEstimate() As String
            Get
                Return ResourceManager.GetString("Summary_FullEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Summary_GanttTask() As String
            Get
                Return ResourceManager.GetString("Summary_GanttTask", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Summary_KindOfMaterialNotMentioned() As String
            Get
                Return ResourceManager.GetString("Summary_KindOfMaterialNotMentioned", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Summary_OtherCustomColumns() As String
            Get
                Return ResourceManager.GetString("Summary_OtherCustomColumns", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Summary_Task1() As String
            Get
                Return ResourceManager.GetString("Summary_Task1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Summary_Task2() As String
            Get
                Return ResourceManager.GetString("Summary_Task2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Summary_TimeInHours() As String
            Get
                Return ResourceManager.GetString("Summary_TimeInHours", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Summary_TimeInMentionedUnit() As String
            Get
                Return ResourceManager.GetString("Summary_TimeInMentionedUnit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Summary_TotalCostInCurrency() As String
            Get
                Return ResourceManager.GetString("Summary_TotalCostInCurrency", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Summary_TotalCustomColumns() As String
            Get
                Return ResourceManager.GetString("Summary_TotalCustomColumns", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Summary_TotalSetOfField() As String
            Get
                Return ResourceManager.GetString("Summary_TotalSetOfField", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Summary_UsedUnit() As String
            Get
                Return ResourceManager.GetString("Summary_UsedUnit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Summary_WorkforceNotMentioned() As String
            Get
                Return ResourceManager.GetString("Summary_WorkforceNotMentioned", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SummaryTotalCost() As String
            Get
                Return ResourceManager.GetString("SummaryTotalCost", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SummaryTotalCost1() As String
            Get
                Return ResourceManager.GetString("SummaryTotalCost1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SummaryTotalMaterialCost() As String
            Get
                Return ResourceManager.GetString("SummaryTotalMaterialCost", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SummaryTotalMaterialCost1() As String
            Get
                Return ResourceManager.GetString("SummaryTotalMaterialCost1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SummaryTotalQuantity() As String
            Get
                Return ResourceManager.GetString("SummaryTotalQuantity", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SummaryTotalQuantity1() As String
            Get
                Return ResourceManager.GetString("SummaryTotalQuantity1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SummaryTotalTime() As String
            Get
                Return ResourceManager.GetString("SummaryTotalTime", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SummaryTotalTime1() As String
            Get
                Return ResourceManager.GetString("SummaryTotalTime1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SummaryTotalWorkforceCost() As String
            Get
                Return ResourceManager.GetString("SummaryTotalWorkforceCost", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SummaryTotalWorkforceCost1() As String
            Get
                Return ResourceManager.GetString("SummaryTotalWorkforceCost1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SureToRemoveVariables() As String
            Get
                Return ResourceManager.GetString("SureToRemoveVariables", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SynchronizeUniqueFieldsForAllRows() As String
            Get
                Return ResourceManager.GetString("SynchronizeUniqueFieldsForAllRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SynchroWithPMNotPossbile() As String
            Get
                Return ResourceManager.GetString("SynchroWithPMNotPossbile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SyntaxForMergeColumnIsWrong() As String
            Get
                Return ResourceManager.GetString("SyntaxForMergeColumnIsWrong", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TakeCollapsedFromDatabase() As String
            Get
                Return ResourceManager.GetString("TakeCollapsedFromDatabase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TargetCellIsLocked() As String
            Get
                Return ResourceManager.GetString("TargetCellIsLocked", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TargetFlWasntCreated() As String
            Get
                Return ResourceManager.GetString("TargetFlWasntCreated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TargetMustBeOneCellOnly() As String
            Get
                Return ResourceManager.GetString("TargetMustBeOneCellOnly", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TargetMustContainAFormula() As String
            Get
                Return ResourceManager.GetString("TargetMustContainAFormula", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TargetValMustBeANumber() As String
            Get
                Return ResourceManager.GetString("TargetValMustBeANumber", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TargetValMustBeAValidCell() As String
            Get
                Return ResourceManager.GetString("TargetValMustBeAValidCell", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TasksLimitedTo1024() As String
            Get
                Return ResourceManager.GetString("TasksLimitedTo1024", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TasksLimitedTo256() As String
            Get
                Return ResourceManager.GetString("TasksLimitedTo256", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TasksNotInFile() As String
            Get
                Return ResourceManager.GetString("TasksNotInFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TaskWithGuidDoesNotExist() As String
            Get
                Return ResourceManager.GetString("TaskWithGuidDoesNotExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TechDocEditingNotPossible() As String
            Get
                Return ResourceManager.GetString("TechDocEditingNotPossible", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TechnicalDocument_Dlg_Title() As String
            Get
                Return ResourceManager.GetString("TechnicalDocument_Dlg_Title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TemplateReferencesMissing() As String
            Get
                Return ResourceManager.GetString("TemplateReferencesMissing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TemplateRequireChapters() As String
            Get
                Return ResourceManager.GetString("TemplateRequireChapters", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheDatabaseCannotBeOpened() As String
            Get
                Return ResourceManager.GetString("TheDatabaseCannotBeOpened", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheDatabaseDoesNotExit() As String
            Get
                Return ResourceManager.GetString("TheDatabaseDoesNotExit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheEstimateCouldNotBeSaved() As String
            Get
                Return ResourceManager.GetString("TheEstimateCouldNotBeSaved", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheEstimateWillBeSavedForCompacting() As String
            Get
                Return ResourceManager.GetString("TheEstimateWillBeSavedForCompacting", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheFileMustBeUpdated() As String
            Get
                Return ResourceManager.GetString("TheFileMustBeUpdated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheFromAndToMustBeNumeric() As String
            Get
                Return ResourceManager.GetString("TheFromAndToMustBeNumeric", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheGuidMustBeUnique() As String
            Get
                Return ResourceManager.GetString("TheGuidMustBeUnique", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheLineColorIsCalculatedByFormula() As String
            Get
                Return ResourceManager.GetString("TheLineColorIsCalculatedByFormula", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheNameInDbAlreadyExist() As String
            Get
                Return ResourceManager.GetString("TheNameInDbAlreadyExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheNumberOfCopiesMustBeNumeric() As String
            Get
                Return ResourceManager.GetString("TheNumberOfCopiesMustBeNumeric", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheParentHasChangedATaskToABranch() As String
            Get
                Return ResourceManager.GetString("TheParentHasChangedATaskToABranch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheReferenceCouldNotBeFound() As String
            Get
                Return ResourceManager.GetString("TheReferenceCouldNotBeFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheReferenceHasNotBeenFound() As String
            Get
                Return ResourceManager.GetString("TheReferenceHasNotBeenFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheReferenceNeedsInput() As String
            Get
                Return ResourceManager.GetString("TheReferenceNeedsInput", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ThereIsNothingToPrint() As String
            Get
                Return ResourceManager.GetString("ThereIsNothingToPrint", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheScenarioWasNotFound() As String
            Get
                Return ResourceManager.GetString("TheScenarioWasNotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheSelectedFileDoesNotLongerExist() As String
            Get
                Return ResourceManager.GetString("TheSelectedFileDoesNotLongerExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheShownArticleCannotbeImported() As String
            Get
                Return ResourceManager.GetString("TheShownArticleCannotbeImported", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheShownArticleDoesNotExist() As String
            Get
                Return ResourceManager.GetString("TheShownArticleDoesNotExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheShownArticleMustContainAtLeast1Reference() As String
            Get
                Return ResourceManager.GetString("TheShownArticleMustContainAtLeast1Reference", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheShownArticleMustContainReferenceField() As String
            Get
                Return ResourceManager.GetString("TheShownArticleMustContainReferenceField", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheShownSetCannotBeImported() As String
            Get
                Return ResourceManager.GetString("TheShownSetCannotBeImported", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheShownSetDoesNotExist() As String
            Get
                Return ResourceManager.GetString("TheShownSetDoesNotExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheShownSetMustContainAtLeast1Reference() As String
            Get
                Return ResourceManager.GetString("TheShownSetMustContainAtLeast1Reference", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheShownSetMustContainReferenceField() As String
            Get
                Return ResourceManager.GetString("TheShownSetMustContainReferenceField", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheSortingKey() As String
            Get
                Return ResourceManager.GetString("TheSortingKey", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheWBS() As String
            Get
                Return ResourceManager.GetString("TheWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ThisColumnReferstoExpandedWBS() As String
            Get
                Return ResourceManager.GetString("ThisColumnReferstoExpandedWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ThisWillDoAFullCalculation() As String
            Get
                Return ResourceManager.GetString("ThisWillDoAFullCalculation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ThisWillLoadAllColumnDefinitions() As String
            Get
                Return ResourceManager.GetString("ThisWillLoadAllColumnDefinitions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ThisWillMakeNewCurrentVersion1() As String
            Get
                Return ResourceManager.GetString("ThisWillMakeNewCurrentVersion1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ThisWillMakeNewCurrentVersion2() As String
            Get
                Return ResourceManager.GetString("ThisWillMakeNewCurrentVersion2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ThisWillRemoveForcedPrices() As String
            Get
                Return ResourceManager.GetString("ThisWillRemoveForcedPrices", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ThisWontRemoveTheFile() As String
            Get
                Return ResourceManager.GetString("ThisWontRemoveTheFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ThroughputEqual() As String
            Get
                Return ResourceManager.GetString("ThroughputEqual", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ThroughputEqual1() As String
            Get
                Return ResourceManager.GetString("ThroughputEqual1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TimeframeSheetsNeverPartOfSellingPrices() As String
            Get
                Return ResourceManager.GetString("TimeframeSheetsNeverPartOfSellingPrices", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TitleBOQ() As String
            Get
                Return ResourceManager.GetString("TitleBOQ", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TitleMinutes() As String
            Get
                Return ResourceManager.GetString("TitleMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TitleMiscellaneous() As String
            Get
                Return ResourceManager.GetString("TitleMiscellaneous", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TitleNomenclature() As String
            Get
                Return ResourceManager.GetString("TitleNomenclature", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TitleOverhead() As String
            Get
                Return ResourceManager.GetString("TitleOverhead", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TitlePlanner() As String
            Get
                Return ResourceManager.GetString("TitlePlanner", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TitleWBS() As String
            Get
                Return ResourceManager.GetString("TitleWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ToPageMustBeHigherThanFromPage() As String
            Get
                Return ResourceManager.GetString("ToPageMustBeHigherThanFromPage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TopDownColsAlreadyShown() As String
            Get
                Return ResourceManager.GetString("TopDownColsAlreadyShown", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TopDownColumns() As String
            Get
                Return ResourceManager.GetString("TopDownColumns", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TPQDVFiles() As String
            Get
                Return ResourceManager.GetString("TPQDVFiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TPViewerRemoved() As String
            Get
                Return ResourceManager.GetString("TPViewerRemoved", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TPVmustHaveXLSX() As String
            Get
                Return ResourceManager.GetString("TPVmustHaveXLSX", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TPVNotInstalled() As String
            Get
                Return ResourceManager.GetString("TPVNotInstalled", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TransferingData() As String
            Get
                Return ResourceManager.GetString("TransferingData", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TruePlanningNotInstalled() As String
            Get
                Return ResourceManager.GetString("TruePlanningNotInstalled", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TruePlanningSuccess() As String
            Get
                Return ResourceManager.GetString("TruePlanningSuccess", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UDTTocQuestion() As String
            Get
                Return ResourceManager.GetString("UDTTocQuestion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnableToFindInfoForFunction() As String
            Get
                Return ResourceManager.GetString("UnableToFindInfoForFunction", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnableToFindMacroFile() As String
            Get
                Return ResourceManager.GetString("UnableToFindMacroFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnableToGetFile() As String
            Get
                Return ResourceManager.GetString("UnableToGetFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnableToGetXLMacro() As String
            Get
                Return ResourceManager.GetString("UnableToGetXLMacro", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnableToReachMinute() As String
            Get
                Return ResourceManager.GetString("UnableToReachMinute", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnableToRemoveMacroFromEstimate() As String
            Get
                Return ResourceManager.GetString("UnableToRemoveMacroFromEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnableToRenameMacroInEstimate() As String
            Get
                Return ResourceManager.GetString("UnableToRenameMacroInEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnableToSaveMacroToEstimate() As String
            Get
                Return ResourceManager.GetString("UnableToSaveMacroToEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UndefinedError() As String
            Get
                Return ResourceManager.GetString("UndefinedError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo() As String
            Get
                Return ResourceManager.GetString("Undo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_AdaptEfficiency() As String
            Get
                Return ResourceManager.GetString("Undo_AdaptEfficiency", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_AdaptNegotiation() As String
            Get
                Return ResourceManager.GetString("Undo_AdaptNegotiation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_Alignment() As String
            Get
                Return ResourceManager.GetString("Undo_Alignment", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_ApplyFonts() As String
            Get
                Return ResourceManager.GetString("Undo_ApplyFonts", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_BackgroundColor() As String
            Get
                Return ResourceManager.GetString("Undo_BackgroundColor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_Color() As String
            Get
                Return ResourceManager.GetString("Undo_Color", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_CreateNewSubTask() As String
            Get
                Return ResourceManager.GetString("Undo_CreateNewSubTask", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_CreateNewTask() As String
            Get
                Return ResourceManager.GetString("Undo_CreateNewTask", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_CutTask() As String
            Get
                Return ResourceManager.GetString("Undo_CutTask", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_Delete() As String
            Get
                Return ResourceManager.GetString("Undo_Delete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_DeleteCells() As String
            Get
                Return ResourceManager.GetString("Undo_DeleteCells", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_DeleteFactor() As String
            Get
                Return ResourceManager.GetString("Undo_DeleteFactor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_DeleteRow() As String
            Get
                Return ResourceManager.GetString("Undo_DeleteRow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_DeleteTask() As String
            Get
                Return ResourceManager.GetString("Undo_DeleteTask", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_DropArticles() As String
            Get
                Return ResourceManager.GetString("Undo_DropArticles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_DropGroups() As String
            Get
                Return ResourceManager.GetString("Undo_DropGroups", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_DropMinutes() As String
            Get
                Return ResourceManager.GetString("Undo_DropMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_Entry() As String
            Get
                Return ResourceManager.GetString("Undo_Entry", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_Font() As String
            Get
                Return ResourceManager.GetString("Undo_Font", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_Fontsize() As String
            Get
                Return ResourceManager.GetString("Undo_Fontsize", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_GanttCalendar() As String
            Get
                Return ResourceManager.GetString("Undo_GanttCalendar", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_GanttChanged() As String
            Get
                Return ResourceManager.GetString("Undo_GanttChanged", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_GanttEditItem() As String
            Get
                Return ResourceManager.GetString("Undo_GanttEditItem", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_GanttInsertGroup() As String
            Get
                Return ResourceManager.GetString("Undo_GanttInsertGroup", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_GanttInsertTask() As String
            Get
                Return ResourceManager.GetString("Undo_GanttInsertTask", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_GanttItemsAdd() As String
            Get
                Return ResourceManager.GetString("Undo_GanttItemsAdd", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_GanttItemsDelete() As String
            Get
                Return ResourceManager.GetString("Undo_GanttItemsDelete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_GanttItemsMoved() As String
            Get
                Return ResourceManager.GetString("Undo_GanttItemsMoved", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_GanttItemsResized() As String
            Get
                Return ResourceManager.GetString("Undo_GanttItemsResized", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_GanttPaste() As String
            Get
                Return ResourceManager.GetString("Undo_GanttPaste", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_GanttSetAsap() As String
            Get
                Return ResourceManager.GetString("Undo_GanttSetAsap", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_GanttSettings() As String
            Get
                Return ResourceManager.GetString("Undo_GanttSettings", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_InsertArticles() As String
            Get
                Return ResourceManager.GetString("Undo_InsertArticles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_InsertCells() As String
            Get
                Return ResourceManager.GetString("Undo_InsertCells", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_InsertForeignTask() As String
            Get
                Return ResourceManager.GetString("Undo_InsertForeignTask", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_InsertRow() As String
            Get
                Return ResourceManager.GetString("Undo_InsertRow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_MoveTask() As String
            Get
                Return ResourceManager.GetString("Undo_MoveTask", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_PasteGroups() As String
            Get
                Return ResourceManager.GetString("Undo_PasteGroups", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_PasteTask() As String
            Get
                Return ResourceManager.GetString("Undo_PasteTask", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_RenumberTask() As String
            Get
                Return ResourceManager.GetString("Undo_RenumberTask", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_SetResetTargetRow() As String
            Get
                Return ResourceManager.GetString("Undo_SetResetTargetRow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UndoAddResource() As String
            Get
                Return ResourceManager.GetString("UndoAddResource", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UndoAddSkill() As String
            Get
                Return ResourceManager.GetString("UndoAddSkill", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UndoAdjustResources() As String
            Get
                Return ResourceManager.GetString("UndoAdjustResources", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UndoDeleteResources() As String
            Get
                Return ResourceManager.GetString("UndoDeleteResources", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UndoDeleteSkills() As String
            Get
                Return ResourceManager.GetString("UndoDeleteSkills", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UndoEditResource() As String
            Get
                Return ResourceManager.GetString("UndoEditResource", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UndoResourceEntry() As String
            Get
                Return ResourceManager.GetString("UndoResourceEntry", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UndoSkillEntry() As String
            Get
                Return ResourceManager.GetString("UndoSkillEntry", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnitsMismatch() As String
            Get
                Return ResourceManager.GetString("UnitsMismatch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnitsMismatch2() As String
            Get
                Return ResourceManager.GetString("UnitsMismatch2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnmergeCells() As String
            Get
                Return ResourceManager.GetString("UnmergeCells", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnmergeHeadings() As String
            Get
                Return ResourceManager.GetString("UnmergeHeadings", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UpdateOfSetsHasRemarks() As String
            Get
                Return ResourceManager.GetString("UpdateOfSetsHasRemarks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UpdateRows_ArticleDoesNotExist() As String
            Get
                Return ResourceManager.GetString("UpdateRows_ArticleDoesNotExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UpdateRows_ContinueWithNextRow() As String
            Get
                Return ResourceManager.GetString("UpdateRows_ContinueWithNextRow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UpdateRows_DatabaseCannotBeOpened() As String
            Get
                Return ResourceManager.GetString("UpdateRows_DatabaseCannotBeOpened", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UpdateRows_DatabaseCannotBeOpenedTxt() As String
            Get
                Return ResourceManager.GetString("UpdateRows_DatabaseCannotBeOpenedTxt", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UpdateRows_DatabaseDoesNotExist() As String
            Get
                Return ResourceManager.GetString("UpdateRows_DatabaseDoesNotExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UpdateRows_DatabaseDoesNotExistTxt() As String
            Get
                Return ResourceManager.GetString("UpdateRows_DatabaseDoesNotExistTxt", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UpdateRows_FollowingArticleDoesNotExist() As String
            Get
                Return ResourceManager.GetString("UpdateRows_FollowingArticleDoesNotExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UpdateRows_MsgAtLeastOneCompareField() As String
            Get
                Return ResourceManager.GetString("UpdateRows_MsgAtLeastOneCompareField", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UpdateRows_MsgAtLeastOneUpdateField() As String
            Get
                Return ResourceManager.GetString("UpdateRows_MsgAtLeastOneUpdateField", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UpdateRows_NoReference() As String
            Get
                Return ResourceManager.GetString("UpdateRows_NoReference", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UpdateRows_NoReferencesTxt() As String
            Get
                Return ResourceManager.GetString("UpdateRows_NoReferencesTxt", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UpdateRows_NoReferenceTxt() As String
            Get
                Return ResourceManager.GetString("UpdateRows_NoReferenceTxt", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UpdateRows_WrongReferenceFields() As String
            Get
                Return ResourceManager.GetString("UpdateRows_WrongReferenceFields", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UpgradeTheFile() As String
            Get
                Return ResourceManager.GetString("UpgradeTheFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UseCalculatedPricesPrompt() As String
            Get
                Return ResourceManager.GetString("UseCalculatedPricesPrompt", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UseForcedPricesPrompt() As String
            Get
                Return ResourceManager.GetString("UseForcedPricesPrompt", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UsePredefinedMinuteWorkbooks() As String
            Get
                Return ResourceManager.GetString("UsePredefinedMinuteWorkbooks", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UserSheetxx() As String
            Get
                Return ResourceManager.GetString("UserSheetxx", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UseTotalModeByDefaultInWBS() As String
            Get
                Return ResourceManager.GetString("UseTotalModeByDefaultInWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UseUnitFieldInReports() As String
            Get
                Return ResourceManager.GetString("UseUnitFieldInReports", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ValExpected() As String
            Get
                Return ResourceManager.GetString("ValExpected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ValidationDate() As String
            Get
                Return ResourceManager.GetString("ValidationDate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Validator() As String
            Get
                Return ResourceManager.GetString("Validator", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ValueExpectedInLine() As String
            Get
                Return ResourceManager.GetString("ValueExpectedInLine", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Values() As String
            Get
                Return ResourceManager.GetString("Values", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Version() As String
            Get
                Return ResourceManager.GetString("Version", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property VeryHighRowFound() As String
            Get
                Return ResourceManager.GetString("VeryHighRowFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WantToOpenFile() As String
            Get
                Return ResourceManager.GetString("WantToOpenFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WantToProceed() As String
            Get
                Return ResourceManager.GetString("WantToProceed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WantToRemoveMacro() As String
            Get
                Return ResourceManager.GetString("WantToRemoveMacro", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WantToRemoveTemplate() As String
            Get
                Return ResourceManager.GetString("WantToRemoveTemplate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WantToSaveToOlderFormat() As String
            Get
                Return ResourceManager.GetString("WantToSaveToOlderFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WantToViewWebSite() As String
            Get
                Return ResourceManager.GetString("WantToViewWebSite", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Warning() As String
            Get
                Return ResourceManager.GetString("Warning", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WarningColumnHasAnything() As String
            Get
                Return ResourceManager.GetString("WarningColumnHasAnything", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WarningColumnSetToAnything() As String
            Get
                Return ResourceManager.GetString("WarningColumnSetToAnything", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WarningForCompatiblityFlag() As String
            Get
                Return ResourceManager.GetString("WarningForCompatiblityFlag", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WasCreatedSuccessfully() As String
            Get
                Return ResourceManager.GetString("WasCreatedSuccessfully", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldManager_AllowedBranches() As String
            Get
                Return ResourceManager.GetString("WbsFieldManager_AllowedBranches", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldManager_AllowedMinutes() As String
            Get
                Return ResourceManager.GetString("WbsFieldManager_AllowedMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldManager_AllowedSharedEstimates() As String
            Get
                Return ResourceManager.GetString("WbsFieldManager_AllowedSharedEstimates", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldManager_AllowedTotals() As String
            Get
                Return ResourceManager.GetString("WbsFieldManager_AllowedTotals", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldManager_BreakdownField() As String
            Get
                Return ResourceManager.GetString("WbsFieldManager_BreakdownField", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldManager_FieldTypeAny() As String
            Get
                Return ResourceManager.GetString("WbsFieldManager_FieldTypeAny", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldManager_FieldTypeDate() As String
            Get
                Return ResourceManager.GetString("WbsFieldManager_FieldTypeDate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldManager_FieldTypeNumeric() As String
            Get
                Return ResourceManager.GetString("WbsFieldManager_FieldTypeNumeric", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldManager_FieldTypeText() As String
            Get
                Return ResourceManager.GetString("WbsFieldManager_FieldTypeText", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldManager_FreeField() As String
            Get
                Return ResourceManager.GetString("WbsFieldManager_FreeField", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldManager_NativeField() As String
            Get
                Return ResourceManager.GetString("WbsFieldManager_NativeField", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldManager_ProgressField() As String
            Get
                Return ResourceManager.GetString("WbsFieldManager_ProgressField", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldManager_SpecialField() As String
            Get
                Return ResourceManager.GetString("WbsFieldManager_SpecialField", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldmanager_TitlesAllowance() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesAllowance", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldmanager_TitlesAllowed() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesAllowed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldmanager_TitlesAllowEntry() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesAllowEntry", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldmanager_TitlesBreakdownOptions() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesBreakdownOptions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldmanager_TitlesComment() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesComment", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldmanager_TitlesFieldType() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesFieldType", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldmanager_TitlesFormula() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesFormula", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldmanager_TitlesGeneral() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesGeneral", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldmanager_TitlesHasFormula() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesHasFormula", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldmanager_TitlesMnemonic() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesMnemonic", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldmanager_TitlesNumericID() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesNumericID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldmanager_TitlesProgress() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesProgress", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldmanager_TitlesProgressField() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesProgressField", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldmanager_TitlesProgressLevel() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesProgressLevel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldmanager_TitlesReturnValueToQuantityOfEstimate() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesReturnValueToQuantityOfEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldmanager_TitlesReturnValueToQuantityOfProgress() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesReturnValueToQuantityOfProgress", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldmanager_TitlesShowInTotalRows() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesShowInTotalRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldmanager_TitlesShownFieldName() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesShownFieldName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldmanager_TitlesSubHeader() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesSubHeader", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldmanager_TitlesVisibleInEstimate() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesVisibleInEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsFieldmanager_TitlesVisibleInProgress() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesVisibleInProgress", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WBShas_BeenAdapted() As String
            Get
                Return ResourceManager.GetString("WBShas_BeenAdapted", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WbsHasWrongTotals() As String
            Get
                Return ResourceManager.GetString("WbsHasWrongTotals", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhenBlank() As String
            Get
                Return ResourceManager.GetString("WhenBlank", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhenClosingThePagingContinuesInBackground() As String
            Get
                Return ResourceManager.GetString("WhenClosingThePagingContinuesInBackground", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WhenUncheckingBeSureThisIsWhatYouWant() As String
            Get
                Return ResourceManager.GetString("WhenUncheckingBeSureThisIsWhatYouWant", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WorkbookContainsNativeSheetNames() As String
            Get
                Return ResourceManager.GetString("WorkbookContainsNativeSheetNames", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WorkbooksetOfWBSContainsMoreThan1Workbook() As String
            Get
                Return ResourceManager.GetString("WorkbooksetOfWBSContainsMoreThan1Workbook", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WorkingEnvironmentLoaded() As String
            Get
                Return ResourceManager.GetString("WorkingEnvironmentLoaded", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WorkingEnvironmentLoadedTitle() As String
            Get
                Return ResourceManager.GetString("WorkingEnvironmentLoadedTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WorkingEnvironmentNotLoaded() As String
            Get
                Return ResourceManager.GetString("WorkingEnvironmentNotLoaded", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WorkingEnvironmentNotLoadedTitle() As String
            Get
                Return ResourceManager.GetString("WorkingEnvironmentNotLoadedTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WorksheetNotProtected() As String
            Get
                Return ResourceManager.GetString("WorksheetNotProtected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WouldLeadToNestedSetsInDB() As String
            Get
                Return ResourceManager.GetString("WouldLeadToNestedSetsInDB", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WouldLeadToOrphanBranches() As String
            Get
                Return ResourceManager.GetString("WouldLeadToOrphanBranches", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WrongAlertStyle() As String
            Get
                Return ResourceManager.GetString("WrongAlertStyle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WrongExcelExtension() As String
            Get
                Return ResourceManager.GetString("WrongExcelExtension", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WrongExcelFile() As String
            Get
                Return ResourceManager.GetString("WrongExcelFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WrongFormulaForColumns() As String
            Get
                Return ResourceManager.GetString("WrongFormulaForColumns", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WrongGUIDs() As String
            Get
                Return ResourceManager.GetString("WrongGUIDs", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WrongHexID() As String
            Get
                Return ResourceManager.GetString("WrongHexID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WrongIndentation() As String
            Get
                Return ResourceManager.GetString("WrongIndentation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WrongInformation() As String
            Get
                Return ResourceManager.GetString("WrongInformation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WrongInsertBookmarkPattern() As String
            Get
                Return ResourceManager.GetString("WrongInsertBookmarkPattern", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WrongMinutesPattern() As String
            Get
                Return ResourceManager.GetString("WrongMinutesPattern", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WrongPassword() As String
            Get
                Return ResourceManager.GetString("WrongPassword", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WrongPlannerExtension() As String
            Get
                Return ResourceManager.GetString("WrongPlannerExtension", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WrongRemoveBookmarkPattern() As String
            Get
                Return ResourceManager.GetString("WrongRemoveBookmarkPattern", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WrongSelection() As String
            Get
                Return ResourceManager.GetString("WrongSelection", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WrongSettingsTable1() As String
            Get
                Return ResourceManager.GetString("WrongSettingsTable1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WrongSettingsTable2() As String
            Get
                Return ResourceManager.GetString("WrongSettingsTable2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WrongSettingsTable3() As String
            Get
                Return ResourceManager.GetString("WrongSettingsTable3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WrongSourceWorkbookPattern() As String
            Get
                Return ResourceManager.GetString("WrongSourceWorkbookPattern", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WrongValueBlankRowHeight() As String
            Get
                Return ResourceManager.GetString("WrongValueBlankRowHeight", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WrongValueWidthOfRawImages() As String
            Get
                Return ResourceManager.GetString("WrongValueWidthOfRawImages", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WrongWBSPattern() As String
            Get
                Return ResourceManager.GetString("WrongWBSPattern", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property XLProInfIsMissing() As String
            Get
                Return ResourceManager.GetString("XLProInfIsMissing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property XLProListOfRefs() As String
            Get
                Return ResourceManager.GetString("XLProListOfRefs", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property XLS_XLSX_Filter() As String
            Get
                Return ResourceManager.GetString("XLS_XLSX_Filter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property XOccurrencesRemoved() As String
            Get
                Return ResourceManager.GetString("XOccurrencesRemoved", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property XRowsHaveBeenDisconnected() As String
            Get
                Return ResourceManager.GetString("XRowsHaveBeenDisconnected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property XVariablesRemoved() As String
            Get
                Return ResourceManager.GetString("XVariablesRemoved", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property YouHaveChangedASetQuantities() As String
            Get
                Return ResourceManager.GetString("YouHaveChangedASetQuantities", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property YouHaveChangedTheUserInterfaceLanguage() As String
            Get
                Return ResourceManager.GetString("YouHaveChangedTheUserInterfaceLanguage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property YouHaveMergedTwoSets() As String
            Get
                Return ResourceManager.GetString("YouHaveMergedTwoSets", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property YouHaveSelectedNoWarningMessage1() As String
            Get
                Return ResourceManager.GetString("YouHaveSelectedNoWarningMessage1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property YouHaveSelectedNoWarningMessage2() As String
            Get
                Return ResourceManager.GetString("YouHaveSelectedNoWarningMessage2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property YouMustEnablePlannerFeatures() As String
            Get
                Return ResourceManager.GetString("YouMustEnablePlannerFeatures", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ZoomFactorLess10() As String
            Get
                Return ResourceManager.GetString("ZoomFactorLess10", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Reason() As String
            Get
                Return ResourceManager.GetString("Reason", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Remark() As String
            Get
                Return ResourceManager.GetString("Remark", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WBSItemDoesNotExist() As String
            Get
                Return ResourceManager.GetString("WBSItemDoesNotExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WBSItemExistsMoreThanOnce() As String
            Get
                Return ResourceManager.GetString("WBSItemExistsMoreThanOnce", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotAllowedForMinutesWorkbook() As String
            Get
                Return ResourceManager.GetString("NotAllowedForMinutesWorkbook", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_CopyFromGlossary() As String
            Get
                Return ResourceManager.GetString("Undo_CopyFromGlossary", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EntireTask() As String
            Get
                Return ResourceManager.GetString("EntireTask", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EntireBranch() As String
            Get
                Return ResourceManager.GetString("EntireBranch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Level1() As String
            Get
                Return ResourceManager.GetString("Level1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Level2() As String
            Get
                Return ResourceManager.GetString("Level2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Level3() As String
            Get
                Return ResourceManager.GetString("Level3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Level4() As String
            Get
                Return ResourceManager.GetString("Level4", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Level5() As String
            Get
                Return ResourceManager.GetString("Level5", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Level6() As String
            Get
                Return ResourceManager.GetString("Level6", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Level7() As String
            Get
                Return ResourceManager.GetString("Level7", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Level8() As String
            Get
                Return ResourceManager.GetString("Level8", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoCollapsing() As String
            Get
                Return ResourceManager.GetString("NoCollapsing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WholeEstimateButBase() As String
            Get
                Return ResourceManager.GetString("WholeEstimateButBase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WholeEstimate() As String
            Get
                Return ResourceManager.GetString("WholeEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotInsertDocument() As String
            Get
                Return ResourceManager.GetString("CannotInsertDocument", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotFindDocument() As String
            Get
                Return ResourceManager.GetString("CannotFindDocument", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property KeepAll() As String
            Get
                Return ResourceManager.GetString("KeepAll", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property KeepOnlyQuantities() As String
            Get
                Return ResourceManager.GetString("KeepOnlyQuantities", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceAll() As String
            Get
                Return ResourceManager.GetString("ReplaceAll", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Spacing() As String
            Get
                Return ResourceManager.GetString("Spacing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AllVersions() As String
            Get
                Return ResourceManager.GetString("AllVersions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PrintBoQ_Caption() As String
            Get
                Return ResourceManager.GetString("PrintBoQ_Caption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PrintBoQ_Complete() As String
            Get
                Return ResourceManager.GetString("PrintBoQ_Complete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PrintBoQ_WithoutPrices() As String
            Get
                Return ResourceManager.GetString("PrintBoQ_WithoutPrices", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PrintBoQ_WithoutQuantities() As String
            Get
                Return ResourceManager.GetString("PrintBoQ_WithoutQuantities", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ListOfWBSColumns() As String
            Get
                Return ResourceManager.GetString("ListOfWBSColumns", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ListOfScenarios() As String
            Get
                Return ResourceManager.GetString("ListOfScenarios", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ForceSellingPrices_Caption() As String
            Get
                Return ResourceManager.GetString("ForceSellingPrices_Caption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ForceSellingPrices_AllRows() As String
            Get
                Return ResourceManager.GetString("ForceSellingPrices_AllRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ForceSellingPrices_GroupFashion() As String
            Get
                Return ResourceManager.GetString("ForceSellingPrices_GroupFashion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DeleteVersion_Caption() As String
            Get
                Return ResourceManager.GetString("DeleteVersion_Caption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DeleteVersion_Delete() As String
            Get
                Return ResourceManager.GetString("DeleteVersion_Delete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DeleteVersion_DeleteAndRestore() As String
            Get
                Return ResourceManager.GetString("DeleteVersion_DeleteAndRestore", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AdjustQuantities_Text() As String
            Get
                Return ResourceManager.GetString("AdjustQuantities_Text", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UpdateFromExcel_Caption() As String
            Get
                Return ResourceManager.GetString("UpdateFromExcel_Caption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UpdateFromExcel_ColumnsToUpdate() As String
            Get
                Return ResourceManager.GetString("UpdateFromExcel_ColumnsToUpdate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UpdateFromExcel_NoReferenceColumn() As String
            Get
                Return ResourceManager.GetString("UpdateFromExcel_NoReferenceColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UpdateFromExcel_CellsUpdated() As String
            Get
                Return ResourceManager.GetString("UpdateFromExcel_CellsUpdated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectNTGroup_Caption() As String
            Get
                Return ResourceManager.GetString("SelectNTGroup_Caption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectNTGroup_Search() As String
            Get
                Return ResourceManager.GetString("SelectNTGroup_Search", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Encrypt_Caption() As String
            Get
                Return ResourceManager.GetString("Encrypt_Caption", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Encrypt_CurrentPassword() As String
            Get
                Return ResourceManager.GetString("Encrypt_CurrentPassword", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Encrypt_Remark() As String
            Get
                Return ResourceManager.GetString("Encrypt_Remark", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TreeViewLinks_Caption() As String
            Get
                Return ResourceManager.GetString("TreeViewLinks_Caption", resourceCulture)
            End Get
        End Property

    End Module

End Namespace
