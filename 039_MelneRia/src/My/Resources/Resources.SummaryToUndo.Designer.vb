Option Strict On
Option Explicit On

Namespace My.Resources

    Partial Public Module Resources

        Public ReadOnly Property Summary_TotalWorkforce() As String
            Get
                Return ResourceManager.GetString("Summary_TotalWorkforce", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Summary_UsedUnit() As String
            Get
                Return ResourceManager.GetString("Summary_UsedUnit", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Summary_Workforce() As String
            Get
                Return ResourceManager.GetString("Summary_Workforce", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Summary_WorkforceNotMentioned() As String
            Get
                Return ResourceManager.GetString("Summary_WorkforceNotMentioned", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Summary_WorkforceShortcut() As String
            Get
                Return ResourceManager.GetString("Summary_WorkforceShortcut", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SummaryTotalCost() As String
            Get
                Return ResourceManager.GetString("SummaryTotalCost", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SummaryTotalCost1() As String
            Get
                Return ResourceManager.GetString("SummaryTotalCost1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SummaryTotalMaterialCost() As String
            Get
                Return ResourceManager.GetString("SummaryTotalMaterialCost", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SummaryTotalMaterialCost1() As String
            Get
                Return ResourceManager.GetString("SummaryTotalMaterialCost1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SummaryTotalQuantity() As String
            Get
                Return ResourceManager.GetString("SummaryTotalQuantity", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SummaryTotalQuantity1() As String
            Get
                Return ResourceManager.GetString("SummaryTotalQuantity1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SummaryTotalTime() As String
            Get
                Return ResourceManager.GetString("SummaryTotalTime", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SummaryTotalTime1() As String
            Get
                Return ResourceManager.GetString("SummaryTotalTime1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SummaryTotalWorkforceCost() As String
            Get
                Return ResourceManager.GetString("SummaryTotalWorkforceCost", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SummaryTotalWorkforceCost1() As String
            Get
                Return ResourceManager.GetString("SummaryTotalWorkforceCost1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SureToRemoveVariables() As String
            Get
                Return ResourceManager.GetString("SureToRemoveVariables", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SwitchingDataType() As String
            Get
                Return ResourceManager.GetString("SwitchingDataType", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SynchronisationSuccessfull() As String
            Get
                Return ResourceManager.GetString("SynchronisationSuccessfull", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SynchronizeUniqueFieldsForAllRows() As String
            Get
                Return ResourceManager.GetString("SynchronizeUniqueFieldsForAllRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SynchroWithPMNotPossbile() As String
            Get
                Return ResourceManager.GetString("SynchroWithPMNotPossbile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property SyntaxForMergeColumnIsWrong() As String
            Get
                Return ResourceManager.GetString("SyntaxForMergeColumnIsWrong", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TABPOS_Currencies() As String
            Get
                Return ResourceManager.GetString("TABPOS_Currencies", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TABPOS_Families() As String
            Get
                Return ResourceManager.GetString("TABPOS_Families", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TABPOS_Material() As String
            Get
                Return ResourceManager.GetString("TABPOS_Material", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TABPOS_Overhead() As String
            Get
                Return ResourceManager.GetString("TABPOS_Overhead", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TABPOS_Workforce() As String
            Get
                Return ResourceManager.GetString("TABPOS_Workforce", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Tag_Blue() As String
            Get
                Return ResourceManager.GetString("Tag_Blue", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Tag_Bold() As String
            Get
                Return ResourceManager.GetString("Tag_Bold", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Tag_Green() As String
            Get
                Return ResourceManager.GetString("Tag_Green", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Tag_Italic() As String
            Get
                Return ResourceManager.GetString("Tag_Italic", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Tag_Orange() As String
            Get
                Return ResourceManager.GetString("Tag_Orange", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Tag_Pink() As String
            Get
                Return ResourceManager.GetString("Tag_Pink", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Tag_Purple() As String
            Get
                Return ResourceManager.GetString("Tag_Purple", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Tag_Red() As String
            Get
                Return ResourceManager.GetString("Tag_Red", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Tag_Strikeout() As String
            Get
                Return ResourceManager.GetString("Tag_Strikeout", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Tag_Underline() As String
            Get
                Return ResourceManager.GetString("Tag_Underline", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Tag_White() As String
            Get
                Return ResourceManager.GetString("Tag_White", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Tag_Yellow() As String
            Get
                Return ResourceManager.GetString("Tag_Yellow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TakeAlsoUserDefinedFieldsIntoAccount() As String
            Get
                Return ResourceManager.GetString("TakeAlsoUserDefinedFieldsIntoAccount", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TakeCollapsedFromDatabase() As String
            Get
                Return ResourceManager.GetString("TakeCollapsedFromDatabase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TakeDurationInsteadOfEnddate() As String
            Get
                Return ResourceManager.GetString("TakeDurationInsteadOfEnddate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TargetCellIsLocked() As String
            Get
                Return ResourceManager.GetString("TargetCellIsLocked", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TargetFlWasntCreated() As String
            Get
                Return ResourceManager.GetString("TargetFlWasntCreated", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TargetMustBeOneCellOnly() As String
            Get
                Return ResourceManager.GetString("TargetMustBeOneCellOnly", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TargetMustContainAFormula() As String
            Get
                Return ResourceManager.GetString("TargetMustContainAFormula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TargetRange() As String
            Get
                Return ResourceManager.GetString("TargetRange", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TargetValMustBeANumber() As String
            Get
                Return ResourceManager.GetString("TargetValMustBeANumber", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TargetValMustBeAValidCell() As String
            Get
                Return ResourceManager.GetString("TargetValMustBeAValidCell", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TargetValueFlagComment() As String
            Get
                Return ResourceManager.GetString("TargetValueFlagComment", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TaskBranch() As String
            Get
                Return ResourceManager.GetString("TaskBranch", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TaskInGanttCalculationErrored() As String
            Get
                Return ResourceManager.GetString("TaskInGanttCalculationErrored", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TasksLimitedTo1024() As String
            Get
                Return ResourceManager.GetString("TasksLimitedTo1024", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TasksLimitedTo256() As String
            Get
                Return ResourceManager.GetString("TasksLimitedTo256", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TasksNotInFile() As String
            Get
                Return ResourceManager.GetString("TasksNotInFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TaskWithGuidDoesNotExist() As String
            Get
                Return ResourceManager.GetString("TaskWithGuidDoesNotExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TechDocEditingNotPossible() As String
            Get
                Return ResourceManager.GetString("TechDocEditingNotPossible", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TechnicalDocument_Dlg_Title() As String
            Get
                Return ResourceManager.GetString("TechnicalDocument_Dlg_Title", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TemplateDoesNotExist() As String
            Get
                Return ResourceManager.GetString("TemplateDoesNotExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TemplateFileDoesNotExist() As String
            Get
                Return ResourceManager.GetString("TemplateFileDoesNotExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TemplateMissingCommandLine() As String
            Get
                Return ResourceManager.GetString("TemplateMissingCommandLine", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TemplateReferencesMissing() As String
            Get
                Return ResourceManager.GetString("TemplateReferencesMissing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TemplateRequireChapters() As String
            Get
                Return ResourceManager.GetString("TemplateRequireChapters", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TestConnection() As String
            Get
                Return ResourceManager.GetString("TestConnection", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TestingConnection() As String
            Get
                Return ResourceManager.GetString("TestingConnection", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Text() As String
            Get
                Return ResourceManager.GetString("Text", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheDatabaseAlreadyExists() As String
            Get
                Return ResourceManager.GetString("TheDatabaseAlreadyExists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheDatabaseCannotBeOpened() As String
            Get
                Return ResourceManager.GetString("TheDatabaseCannotBeOpened", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheDatabaseDoesNotExit() As String
            Get
                Return ResourceManager.GetString("TheDatabaseDoesNotExit", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheEstimateCouldNotBeSaved() As String
            Get
                Return ResourceManager.GetString("TheEstimateCouldNotBeSaved", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheEstimateWillBeSavedForCompacting() As String
            Get
                Return ResourceManager.GetString("TheEstimateWillBeSavedForCompacting", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheExistingFormulaIsNotLongerValid() As String
            Get
                Return ResourceManager.GetString("TheExistingFormulaIsNotLongerValid", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheExistingReplacementFieldIsNotLongerValid() As String
            Get
                Return ResourceManager.GetString("TheExistingReplacementFieldIsNotLongerValid", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheFileMustBeUpdated() As String
            Get
                Return ResourceManager.GetString("TheFileMustBeUpdated", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheFromAndToMustBeNumeric() As String
            Get
                Return ResourceManager.GetString("TheFromAndToMustBeNumeric", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheGuidMustBeUnique() As String
            Get
                Return ResourceManager.GetString("TheGuidMustBeUnique", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheLanguageIsNotSupported() As String
            Get
                Return ResourceManager.GetString("TheLanguageIsNotSupported", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheLayoutIsWrongPleaseRebuild() As String
            Get
                Return ResourceManager.GetString("TheLayoutIsWrongPleaseRebuild", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheLineColorIsCalculatedByFormula() As String
            Get
                Return ResourceManager.GetString("TheLineColorIsCalculatedByFormula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheNameContainsXCells() As String
            Get
                Return ResourceManager.GetString("TheNameContainsXCells", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheNameInDbAlreadyExist() As String
            Get
                Return ResourceManager.GetString("TheNameInDbAlreadyExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheNumberOfCopiesMustBeNumeric() As String
            Get
                Return ResourceManager.GetString("TheNumberOfCopiesMustBeNumeric", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheParentHasChangedATaskToABranch() As String
            Get
                Return ResourceManager.GetString("TheParentHasChangedATaskToABranch", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ThePathIsNotAccessible() As String
            Get
                Return ResourceManager.GetString("ThePathIsNotAccessible", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheReferenceCouldNotBeFound() As String
            Get
                Return ResourceManager.GetString("TheReferenceCouldNotBeFound", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheReferenceHasNotBeenFound() As String
            Get
                Return ResourceManager.GetString("TheReferenceHasNotBeenFound", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheReferenceNeedsInput() As String
            Get
                Return ResourceManager.GetString("TheReferenceNeedsInput", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ThereIsNothingToPrint() As String
            Get
                Return ResourceManager.GetString("ThereIsNothingToPrint", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ThereMustBe1ColumnLeft() As String
            Get
                Return ResourceManager.GetString("ThereMustBe1ColumnLeft", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ThereWereAlreadySetsSelected() As String
            Get
                Return ResourceManager.GetString("ThereWereAlreadySetsSelected", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheScenarioWasNotFound() As String
            Get
                Return ResourceManager.GetString("TheScenarioWasNotFound", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheSelectedFileDoesNotLongerExist() As String
            Get
                Return ResourceManager.GetString("TheSelectedFileDoesNotLongerExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheSelectedMasterDoesNotExist() As String
            Get
                Return ResourceManager.GetString("TheSelectedMasterDoesNotExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheSelectedMasterDoesNotExistPromo() As String
            Get
                Return ResourceManager.GetString("TheSelectedMasterDoesNotExistPromo", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheShownArticleCannotbeImported() As String
            Get
                Return ResourceManager.GetString("TheShownArticleCannotbeImported", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheShownArticleDoesNotExist() As String
            Get
                Return ResourceManager.GetString("TheShownArticleDoesNotExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheShownArticleMustContainAtLeast1Reference() As String
            Get
                Return ResourceManager.GetString("TheShownArticleMustContainAtLeast1Reference", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheShownArticleMustContainReferenceField() As String
            Get
                Return ResourceManager.GetString("TheShownArticleMustContainReferenceField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheShownSetCannotBeImported() As String
            Get
                Return ResourceManager.GetString("TheShownSetCannotBeImported", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheShownSetDoesNotExist() As String
            Get
                Return ResourceManager.GetString("TheShownSetDoesNotExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheShownSetMustContainAtLeast1Reference() As String
            Get
                Return ResourceManager.GetString("TheShownSetMustContainAtLeast1Reference", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheShownSetMustContainReferenceField() As String
            Get
                Return ResourceManager.GetString("TheShownSetMustContainReferenceField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheSortingKey() As String
            Get
                Return ResourceManager.GetString("TheSortingKey", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheUserWithNameHasNotBeenChanged() As String
            Get
                Return ResourceManager.GetString("TheUserWithNameHasNotBeenChanged", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TheWBS() As String
            Get
                Return ResourceManager.GetString("TheWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ThisColumnReferstoExpandedWBS() As String
            Get
                Return ResourceManager.GetString("ThisColumnReferstoExpandedWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ThisDatabaseOdSetsAlreadyOpen() As String
            Get
                Return ResourceManager.GetString("ThisDatabaseOdSetsAlreadyOpen", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ThisDirectory() As String
            Get
                Return ResourceManager.GetString("ThisDirectory", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ThisFontStyleNameDoesNotExist() As String
            Get
                Return ResourceManager.GetString("ThisFontStyleNameDoesNotExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ThisWillAlsoOverwriteXLSFile() As String
            Get
                Return ResourceManager.GetString("ThisWillAlsoOverwriteXLSFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ThisWillDoAFullCalculation() As String
            Get
                Return ResourceManager.GetString("ThisWillDoAFullCalculation", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ThisWillLoadAllColumnDefinitions() As String
            Get
                Return ResourceManager.GetString("ThisWillLoadAllColumnDefinitions", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ThisWillMakeNewCurrentVersion1() As String
            Get
                Return ResourceManager.GetString("ThisWillMakeNewCurrentVersion1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ThisWillMakeNewCurrentVersion2() As String
            Get
                Return ResourceManager.GetString("ThisWillMakeNewCurrentVersion2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ThisWillRemoveForcedPrices() As String
            Get
                Return ResourceManager.GetString("ThisWillRemoveForcedPrices", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ThisWontRemoveTheFile() As String
            Get
                Return ResourceManager.GetString("ThisWontRemoveTheFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ThroughputEqual() As String
            Get
                Return ResourceManager.GetString("ThroughputEqual", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ThroughputEqual1() As String
            Get
                Return ResourceManager.GetString("ThroughputEqual1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Time_Frame() As String
            Get
                Return ResourceManager.GetString("Time_Frame", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TimeframeSheetsNeverPartOfSellingPrices() As String
            Get
                Return ResourceManager.GetString("TimeframeSheetsNeverPartOfSellingPrices", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TimeList() As String
            Get
                Return ResourceManager.GetString("TimeList", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TimeOrCostPerUnit() As String
            Get
                Return ResourceManager.GetString("TimeOrCostPerUnit", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TimePerUnit() As String
            Get
                Return ResourceManager.GetString("TimePerUnit", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TimeRate() As String
            Get
                Return ResourceManager.GetString("TimeRate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TimesForSheet() As String
            Get
                Return ResourceManager.GetString("TimesForSheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TimesFromTimeFrame() As String
            Get
                Return ResourceManager.GetString("TimesFromTimeFrame", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TitleBOQ() As String
            Get
                Return ResourceManager.GetString("TitleBOQ", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TitleMinutes() As String
            Get
                Return ResourceManager.GetString("TitleMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TitleMiscellaneous() As String
            Get
                Return ResourceManager.GetString("TitleMiscellaneous", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TitleNomenclature() As String
            Get
                Return ResourceManager.GetString("TitleNomenclature", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TitleOverhead() As String
            Get
                Return ResourceManager.GetString("TitleOverhead", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TitlePlanner() As String
            Get
                Return ResourceManager.GetString("TitlePlanner", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TitleWBS() As String
            Get
                Return ResourceManager.GetString("TitleWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TmesQuantitiesOrCosts() As String
            Get
                Return ResourceManager.GetString("TmesQuantitiesOrCosts", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TooManyColumns() As String
            Get
                Return ResourceManager.GetString("TooManyColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ToPageMustBeHigherThanFromPage() As String
            Get
                Return ResourceManager.GetString("ToPageMustBeHigherThanFromPage", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TopDownColsAlreadyShown() As String
            Get
                Return ResourceManager.GetString("TopDownColsAlreadyShown", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TopDownColumns() As String
            Get
                Return ResourceManager.GetString("TopDownColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TotalCost() As String
            Get
                Return ResourceManager.GetString("TotalCost", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TotalCostForTime() As String
            Get
                Return ResourceManager.GetString("TotalCostForTime", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TotalCostInWBSNotANumber() As String
            Get
                Return ResourceManager.GetString("TotalCostInWBSNotANumber", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TotalFam() As String
            Get
                Return ResourceManager.GetString("TotalFam", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TotalSellingPriceInWBSNotANumber() As String
            Get
                Return ResourceManager.GetString("TotalSellingPriceInWBSNotANumber", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TotalTime() As String
            Get
                Return ResourceManager.GetString("TotalTime", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TPQDVFiles() As String
            Get
                Return ResourceManager.GetString("TPQDVFiles", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TPViewerRemoved() As String
            Get
                Return ResourceManager.GetString("TPViewerRemoved", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TPVmustHaveXLSX() As String
            Get
                Return ResourceManager.GetString("TPVmustHaveXLSX", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TPVNotInstalled() As String
            Get
                Return ResourceManager.GetString("TPVNotInstalled", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TransferingData() As String
            Get
                Return ResourceManager.GetString("TransferingData", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TreeStructureCollidesWithOtherField() As String
            Get
                Return ResourceManager.GetString("TreeStructureCollidesWithOtherField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TreeStructureCollidesWithWBSField() As String
            Get
                Return ResourceManager.GetString("TreeStructureCollidesWithWBSField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TruePlanningNotInstalled() As String
            Get
                Return ResourceManager.GetString("TruePlanningNotInstalled", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property TruePlanningSuccess() As String
            Get
                Return ResourceManager.GetString("TruePlanningSuccess", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UDTTocQuestion() As String
            Get
                Return ResourceManager.GetString("UDTTocQuestion", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UnableToDisplayAllColumns() As String
            Get
                Return ResourceManager.GetString("UnableToDisplayAllColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UnableToExtractMacro() As String
            Get
                Return ResourceManager.GetString("UnableToExtractMacro", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UnableToFindFile() As String
            Get
                Return ResourceManager.GetString("UnableToFindFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UnableToFindInfoForFunction() As String
            Get
                Return ResourceManager.GetString("UnableToFindInfoForFunction", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UnableToFindMacroFile() As String
            Get
                Return ResourceManager.GetString("UnableToFindMacroFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UnableToGetFile() As String
            Get
                Return ResourceManager.GetString("UnableToGetFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UnableToGetXLMacro() As String
            Get
                Return ResourceManager.GetString("UnableToGetXLMacro", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UnableToReachMinute() As String
            Get
                Return ResourceManager.GetString("UnableToReachMinute", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UnableToReadFrom() As String
            Get
                Return ResourceManager.GetString("UnableToReadFrom", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UnableToRemoveMacroFromEstimate() As String
            Get
                Return ResourceManager.GetString("UnableToRemoveMacroFromEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UnableToRenameMacroInEstimate() As String
            Get
                Return ResourceManager.GetString("UnableToRenameMacroInEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UnableToSaveMacroToEstimate() As String
            Get
                Return ResourceManager.GetString("UnableToSaveMacroToEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UndefineAsInputField() As String
            Get
                Return ResourceManager.GetString("UndefineAsInputField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UndefineAsOutputField() As String
            Get
                Return ResourceManager.GetString("UndefineAsOutputField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UndefinedError() As String
            Get
                Return ResourceManager.GetString("UndefinedError", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UnderlineYN() As String
            Get
                Return ResourceManager.GetString("UnderlineYN", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo() As String
            Get
                Return ResourceManager.GetString("Undo", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_AdaptEfficiency() As String
            Get
                Return ResourceManager.GetString("Undo_AdaptEfficiency", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_AdaptNegotiation() As String
            Get
                Return ResourceManager.GetString("Undo_AdaptNegotiation", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_Alignment() As String
            Get
                Return ResourceManager.GetString("Undo_Alignment", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_ApplyFonts() As String
            Get
                Return ResourceManager.GetString("Undo_ApplyFonts", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_BackgroundColor() As String
            Get
                Return ResourceManager.GetString("Undo_BackgroundColor", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_Borders() As String
            Get
                Return ResourceManager.GetString("Undo_Borders", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_CenterAcross() As String
            Get
                Return ResourceManager.GetString("Undo_CenterAcross", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_ClearAll() As String
            Get
                Return ResourceManager.GetString("Undo_ClearAll", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_ClearContents() As String
            Get
                Return ResourceManager.GetString("Undo_ClearContents", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_ClearFormats() As String
            Get
                Return ResourceManager.GetString("Undo_ClearFormats", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_Color() As String
            Get
                Return ResourceManager.GetString("Undo_Color", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_CopyFromGlossary() As String
            Get
                Return ResourceManager.GetString("Undo_CopyFromGlossary", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_CreateNewSubTask() As String
            Get
                Return ResourceManager.GetString("Undo_CreateNewSubTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_CreateNewTask() As String
            Get
                Return ResourceManager.GetString("Undo_CreateNewTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_CutTask() As String
            Get
                Return ResourceManager.GetString("Undo_CutTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_DefaultCurrency() As String
            Get
                Return ResourceManager.GetString("Undo_DefaultCurrency", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_DefaultWidth() As String
            Get
                Return ResourceManager.GetString("Undo_DefaultWidth", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_Delete() As String
            Get
                Return ResourceManager.GetString("Undo_Delete", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_DeleteCells() As String
            Get
                Return ResourceManager.GetString("Undo_DeleteCells", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_DeleteColumns() As String
            Get
                Return ResourceManager.GetString("Undo_DeleteColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_DeleteFactor() As String
            Get
                Return ResourceManager.GetString("Undo_DeleteFactor", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_DeleteRow() As String
            Get
                Return ResourceManager.GetString("Undo_DeleteRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_DeleteRows() As String
            Get
                Return ResourceManager.GetString("Undo_DeleteRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_DeleteSheet() As String
            Get
                Return ResourceManager.GetString("Undo_DeleteSheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_DeleteTask() As String
            Get
                Return ResourceManager.GetString("Undo_DeleteTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_DropArticles() As String
            Get
                Return ResourceManager.GetString("Undo_DropArticles", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_DropBoQCell() As String
            Get
                Return ResourceManager.GetString("Undo_DropBoQCell", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_DropGroups() As String
            Get
                Return ResourceManager.GetString("Undo_DropGroups", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_DropMinutes() As String
            Get
                Return ResourceManager.GetString("Undo_DropMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_Entry() As String
            Get
                Return ResourceManager.GetString("Undo_Entry", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_EntryInCurrency() As String
            Get
                Return ResourceManager.GetString("Undo_EntryInCurrency", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_EntryInMaterial() As String
            Get
                Return ResourceManager.GetString("Undo_EntryInMaterial", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_EntryInWorkforce() As String
            Get
                Return ResourceManager.GetString("Undo_EntryInWorkforce", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_Font() As String
            Get
                Return ResourceManager.GetString("Undo_Font", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_Fontsize() As String
            Get
                Return ResourceManager.GetString("Undo_Fontsize", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_FormatCells() As String
            Get
                Return ResourceManager.GetString("Undo_FormatCells", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_GanttCalendar() As String
            Get
                Return ResourceManager.GetString("Undo_GanttCalendar", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_GanttChanged() As String
            Get
                Return ResourceManager.GetString("Undo_GanttChanged", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_GanttEditItem() As String
            Get
                Return ResourceManager.GetString("Undo_GanttEditItem", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_GanttInsertGroup() As String
            Get
                Return ResourceManager.GetString("Undo_GanttInsertGroup", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_GanttInsertTask() As String
            Get
                Return ResourceManager.GetString("Undo_GanttInsertTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_GanttItemsAdd() As String
            Get
                Return ResourceManager.GetString("Undo_GanttItemsAdd", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_GanttItemsDelete() As String
            Get
                Return ResourceManager.GetString("Undo_GanttItemsDelete", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_GanttItemsMoved() As String
            Get
                Return ResourceManager.GetString("Undo_GanttItemsMoved", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_GanttItemsResized() As String
            Get
                Return ResourceManager.GetString("Undo_GanttItemsResized", resourceCulture)
            End Get
        End Property

    End Module
End Namespace
