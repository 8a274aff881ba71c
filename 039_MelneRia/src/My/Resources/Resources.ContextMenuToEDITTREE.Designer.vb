Option Strict On
Option Explicit On

Namespace My.Resources

    Partial Public Module Resources

        Public ReadOnly Property ContextMenu_PasteTasks() As String
            Get
                Return ResourceManager.GetString("ContextMenu_PasteTasks", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_Properties() As String
            Get
                Return ResourceManager.GetString("ContextMenu_Properties", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_RecordArticlesInDatabase() As String
            Get
                Return ResourceManager.GetString("ContextMenu_RecordArticlesInDatabase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_RecordGroup() As String
            Get
                Return ResourceManager.GetString("ContextMenu_RecordGroup", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_RemoveColumns() As String
            Get
                Return ResourceManager.GetString("ContextMenu_RemoveColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_RemoveRows() As String
            Get
                Return ResourceManager.GetString("ContextMenu_RemoveRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_RemoveTask() As String
            Get
                Return ResourceManager.GetString("ContextMenu_RemoveTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_RenameCell() As String
            Get
                Return ResourceManager.GetString("ContextMenu_RenameCell", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_RenameUserSheet() As String
            Get
                Return ResourceManager.GetString("ContextMenu_RenameUserSheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_RenumberAllTasks() As String
            Get
                Return ResourceManager.GetString("ContextMenu_RenumberAllTasks", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_ReplaceByArticle() As String
            Get
                Return ResourceManager.GetString("ContextMenu_ReplaceByArticle", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_ResetCells() As String
            Get
                Return ResourceManager.GetString("ContextMenu_ResetCells", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_SaveBoQ() As String
            Get
                Return ResourceManager.GetString("ContextMenu_SaveBoQ", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_SaveBoQAs() As String
            Get
                Return ResourceManager.GetString("ContextMenu_SaveBoQAs", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_Search() As String
            Get
                Return ResourceManager.GetString("ContextMenu_Search", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_SelectAll() As String
            Get
                Return ResourceManager.GetString("ContextMenu_SelectAll", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_SetCellsFromMinutes() As String
            Get
                Return ResourceManager.GetString("ContextMenu_SetCellsFromMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_SetNumberOfRows() As String
            Get
                Return ResourceManager.GetString("ContextMenu_SetNumberOfRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_SetRepresentationValues() As String
            Get
                Return ResourceManager.GetString("ContextMenu_SetRepresentationValues", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_SetUpSearchingPrefixes() As String
            Get
                Return ResourceManager.GetString("ContextMenu_SetUpSearchingPrefixes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_ShowMinutesOfCell() As String
            Get
                Return ResourceManager.GetString("ContextMenu_ShowMinutesOfCell", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_ShowMinutesOfGantt() As String
            Get
                Return ResourceManager.GetString("ContextMenu_ShowMinutesOfGantt", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_ShowSource() As String
            Get
                Return ResourceManager.GetString("ContextMenu_ShowSource", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_StartEditEndEdit() As String
            Get
                Return ResourceManager.GetString("ContextMenu_StartEditEndEdit", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_Summary() As String
            Get
                Return ResourceManager.GetString("ContextMenu_Summary", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_UngroupRows() As String
            Get
                Return ResourceManager.GetString("ContextMenu_UngroupRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_UnHideColumns() As String
            Get
                Return ResourceManager.GetString("ContextMenu_UnHideColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_UpdateArticlesInDatabase() As String
            Get
                Return ResourceManager.GetString("ContextMenu_UpdateArticlesInDatabase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_UpdateRows() As String
            Get
                Return ResourceManager.GetString("ContextMenu_UpdateRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContinueAnyway() As String
            Get
                Return ResourceManager.GetString("ContinueAnyway", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContinueAnyway2() As String
            Get
                Return ResourceManager.GetString("ContinueAnyway2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContinueWithSettings() As String
            Get
                Return ResourceManager.GetString("ContinueWithSettings", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ControlledSets() As String
            Get
                Return ResourceManager.GetString("ControlledSets", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ControlledSheets() As String
            Get
                Return ResourceManager.GetString("ControlledSheets", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ControlsNotPossibleInFrozenEstimate() As String
            Get
                Return ResourceManager.GetString("ControlsNotPossibleInFrozenEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CopiedFieldFromOverhead() As String
            Get
                Return ResourceManager.GetString("CopiedFieldFromOverhead", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CopiedFieldFromWBS() As String
            Get
                Return ResourceManager.GetString("CopiedFieldFromWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CopyAllValuesToColumn() As String
            Get
                Return ResourceManager.GetString("CopyAllValuesToColumn", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CopyAlsoFormats() As String
            Get
                Return ResourceManager.GetString("CopyAlsoFormats", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CopyAndDelete() As String
            Get
                Return ResourceManager.GetString("CopyAndDelete", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CopyExternalFileOk() As String
            Get
                Return ResourceManager.GetString("CopyExternalFileOk", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CopyPasterValuesComment() As String
            Get
                Return ResourceManager.GetString("CopyPasterValuesComment", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CopyPasteValues() As String
            Get
                Return ResourceManager.GetString("CopyPasteValues", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CostAndTime() As String
            Get
                Return ResourceManager.GetString("CostAndTime", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CostAndTimeDetailsForTimeframes() As String
            Get
                Return ResourceManager.GetString("CostAndTimeDetailsForTimeframes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CostList() As String
            Get
                Return ResourceManager.GetString("CostList", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CostPerHour() As String
            Get
                Return ResourceManager.GetString("CostPerHour", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CostPerUnit() As String
            Get
                Return ResourceManager.GetString("CostPerUnit", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CostsNotMatching() As String
            Get
                Return ResourceManager.GetString("CostsNotMatching", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CouldNotCopyFromTempSheet() As String
            Get
                Return ResourceManager.GetString("CouldNotCopyFromTempSheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CreateArticleDatabase() As String
            Get
                Return ResourceManager.GetString("CreateArticleDatabase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CreateChildEstimateFor() As String
            Get
                Return ResourceManager.GetString("CreateChildEstimateFor", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CreateChildEstimates() As String
            Get
                Return ResourceManager.GetString("CreateChildEstimates", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CreateEstimateForParent() As String
            Get
                Return ResourceManager.GetString("CreateEstimateForParent", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CreateNewEstimate() As String
            Get
                Return ResourceManager.GetString("CreateNewEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CreateReport() As String
            Get
                Return ResourceManager.GetString("CreateReport", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CreateSetDatabase() As String
            Get
                Return ResourceManager.GetString("CreateSetDatabase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CreateTreeConfirmation() As String
            Get
                Return ResourceManager.GetString("CreateTreeConfirmation", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CreateWorkbook() As String
            Get
                Return ResourceManager.GetString("CreateWorkbook", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CreatingLinks() As String
            Get
                Return ResourceManager.GetString("CreatingLinks", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CreationDate() As String
            Get
                Return ResourceManager.GetString("CreationDate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CtrlWIsNotActived() As String
            Get
                Return ResourceManager.GetString("CtrlWIsNotActived", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CurRateShouldBeGraterThanZero() As String
            Get
                Return ResourceManager.GetString("CurRateShouldBeGraterThanZero", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CurrenciesAreDifferent() As String
            Get
                Return ResourceManager.GetString("CurrenciesAreDifferent", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CurrenciesMismatch() As String
            Get
                Return ResourceManager.GetString("CurrenciesMismatch", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CurrencyMismatchNonTransparent() As String
            Get
                Return ResourceManager.GetString("CurrencyMismatchNonTransparent", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CurrencyOfEstimate_Caption() As String
            Get
                Return ResourceManager.GetString("CurrencyOfEstimate_Caption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CurrencyOfEstimate_Caption1() As String
            Get
                Return ResourceManager.GetString("CurrencyOfEstimate_Caption1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CurrencyOfEstimate_Caption2() As String
            Get
                Return ResourceManager.GetString("CurrencyOfEstimate_Caption2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CurrencyOfEstimate_Caption3() As String
            Get
                Return ResourceManager.GetString("CurrencyOfEstimate_Caption3", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CurrencyOfEstimate_Group() As String
            Get
                Return ResourceManager.GetString("CurrencyOfEstimate_Group", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CurrencyOfEstimate_Group1() As String
            Get
                Return ResourceManager.GetString("CurrencyOfEstimate_Group1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CurrencyOfEstimate_Group2() As String
            Get
                Return ResourceManager.GetString("CurrencyOfEstimate_Group2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CurrencyOfEstimate_Group3() As String
            Get
                Return ResourceManager.GetString("CurrencyOfEstimate_Group3", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CurrentActiveVersion() As String
            Get
                Return ResourceManager.GetString("CurrentActiveVersion", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CurrentEstimateIsLinkedToPM() As String
            Get
                Return ResourceManager.GetString("CurrentEstimateIsLinkedToPM", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CurrentEstimateNeedsReIndex() As String
            Get
                Return ResourceManager.GetString("CurrentEstimateNeedsReIndex", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CurrentlyPaging() As String
            Get
                Return ResourceManager.GetString("CurrentlyPaging", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CurrentlyPagingPleaseWait() As String
            Get
                Return ResourceManager.GetString("CurrentlyPagingPleaseWait", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CurrentModeSetTo() As String
            Get
                Return ResourceManager.GetString("CurrentModeSetTo", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CurrentPage() As String
            Get
                Return ResourceManager.GetString("CurrentPage", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CurrentProgress() As String
            Get
                Return ResourceManager.GetString("CurrentProgress", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CurrentSelectedBanchDoesntMatch() As String
            Get
                Return ResourceManager.GetString("CurrentSelectedBanchDoesntMatch", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CurrentSelectionNotAllowed() As String
            Get
                Return ResourceManager.GetString("CurrentSelectionNotAllowed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CurrentTargetValueFlagSetTo() As String
            Get
                Return ResourceManager.GetString("CurrentTargetValueFlagSetTo", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CurrentVersion() As String
            Get
                Return ResourceManager.GetString("CurrentVersion", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Curve() As String
            Get
                Return ResourceManager.GetString("Curve", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CustomFunctions() As String
            Get
                Return ResourceManager.GetString("CustomFunctions", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CustomFunctionsComment() As String
            Get
                Return ResourceManager.GetString("CustomFunctionsComment", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CyclicReferencesDetectedInSets() As String
            Get
                Return ResourceManager.GetString("CyclicReferencesDetectedInSets", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DataAreReportedProtected() As String
            Get
                Return ResourceManager.GetString("DataAreReportedProtected", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Database() As String
            Get
                Return ResourceManager.GetString("Database", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DatabaseCompacted() As String
            Get
                Return ResourceManager.GetString("DatabaseCompacted", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DatabaseLanguage_all() As String
            Get
                Return ResourceManager.GetString("DatabaseLanguage_all", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DatabaseLanguage_native() As String
            Get
                Return ResourceManager.GetString("DatabaseLanguage_native", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DatabaseNotProperlyEncrypted() As String
            Get
                Return ResourceManager.GetString("DatabaseNotProperlyEncrypted", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DatabaseOfEstimateHasBeenUsedForOldProgress() As String
            Get
                Return ResourceManager.GetString("DatabaseOfEstimateHasBeenUsedForOldProgress", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DatabaseOfEstimateIncompatibleWithSharingFeature() As String
            Get
                Return ResourceManager.GetString("DatabaseOfEstimateIncompatibleWithSharingFeature", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DatabaseOfSetsCreatedWithHigherVersion() As String
            Get
                Return ResourceManager.GetString("DatabaseOfSetsCreatedWithHigherVersion", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DatabaseOfSetsCreatedWithHigherVersionCantOpen() As String
            Get
                Return ResourceManager.GetString("DatabaseOfSetsCreatedWithHigherVersionCantOpen", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DatabasePrefixExist() As String
            Get
                Return ResourceManager.GetString("DatabasePrefixExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DataBaseX() As String
            Get
                Return ResourceManager.GetString("DataBaseX", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DatabaseXHasBeenCreatedWithHigherVersion() As String
            Get
                Return ResourceManager.GetString("DatabaseXHasBeenCreatedWithHigherVersion", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DataHasBeenInserted() As String
            Get
                Return ResourceManager.GetString("DataHasBeenInserted", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DataLocatedInChildTaskWillBeRemoved() As String
            Get
                Return ResourceManager.GetString("DataLocatedInChildTaskWillBeRemoved", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Day() As String
            Get
                Return ResourceManager.GetString("Day", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Decade() As String
            Get
                Return ResourceManager.GetString("Decade", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DecreasingNrOfPeriods() As String
            Get
                Return ResourceManager.GetString("DecreasingNrOfPeriods", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DEFAULT_NEW_ARTICLE_VALUE() As String
            Get
                Return ResourceManager.GetString("DEFAULT_NEW_ARTICLE_VALUE", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DefaultProfileLoaded() As String
            Get
                Return ResourceManager.GetString("DefaultProfileLoaded", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DefinaAsOutputToRow() As String
            Get
                Return ResourceManager.GetString("DefinaAsOutputToRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Define_name_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Define_name_16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property DefineAsInputFromGlobals() As String
            Get
                Return ResourceManager.GetString("DefineAsInputFromGlobals", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DefineAsInputFromOverhead() As String
            Get
                Return ResourceManager.GetString("DefineAsInputFromOverhead", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DefineAsInputFromRow() As String
            Get
                Return ResourceManager.GetString("DefineAsInputFromRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DefineName() As String
            Get
                Return ResourceManager.GetString("DefineName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DefinitionsForList() As String
            Get
                Return ResourceManager.GetString("DefinitionsForList", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DefinitionsForSetOfField() As String
            Get
                Return ResourceManager.GetString("DefinitionsForSetOfField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DefinitionsOf() As String
            Get
                Return ResourceManager.GetString("DefinitionsOf", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Delete() As String
            Get
                Return ResourceManager.GetString("Delete", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DeleteAllInMinutes() As String
            Get
                Return ResourceManager.GetString("DeleteAllInMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DeleteColumnsNotPossible() As String
            Get
                Return ResourceManager.GetString("DeleteColumnsNotPossible", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DeleteDocument() As String
            Get
                Return ResourceManager.GetString("DeleteDocument", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DeleteFieldsHavingFormula() As String
            Get
                Return ResourceManager.GetString("DeleteFieldsHavingFormula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DeleteFieldsInMinutes() As String
            Get
                Return ResourceManager.GetString("DeleteFieldsInMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DeleteInEstimate() As String
            Get
                Return ResourceManager.GetString("DeleteInEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DeleteMacro2() As String
            Get
                Return ResourceManager.GetString("DeleteMacro2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DeleteMinutesWhenDraggingToWBS() As String
            Get
                Return ResourceManager.GetString("DeleteMinutesWhenDraggingToWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DeleteNObsoleteDatabases() As String
            Get
                Return ResourceManager.GetString("DeleteNObsoleteDatabases", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DeleteProfiles() As String
            Get
                Return ResourceManager.GetString("DeleteProfiles", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DeleteRevisionRestore() As String
            Get
                Return ResourceManager.GetString("DeleteRevisionRestore", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DeleteRevisionToActive() As String
            Get
                Return ResourceManager.GetString("DeleteRevisionToActive", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DeleteRowsNotPossible() As String
            Get
                Return ResourceManager.GetString("DeleteRowsNotPossible", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DeleteWorkbook() As String
            Get
                Return ResourceManager.GetString("DeleteWorkbook", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DeletionOnlyInEditMode() As String
            Get
                Return ResourceManager.GetString("DeletionOnlyInEditMode", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Depth() As String
            Get
                Return ResourceManager.GetString("Depth", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DerogateFileModified() As String
            Get
                Return ResourceManager.GetString("DerogateFileModified", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DerogationRebate() As String
            Get
                Return ResourceManager.GetString("DerogationRebate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DETAILS_VIEW_ARTICLENAME() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_ARTICLENAME", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DETAILS_VIEW_CREATING_DATE() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_CREATING_DATE", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DETAILS_VIEW_DESCRIPTION() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_DESCRIPTION", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DETAILS_VIEW_FAMILY() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_FAMILY", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DETAILS_VIEW_GROSS_PRICE() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_GROSS_PRICE", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DETAILS_VIEW_KINDOFMATERIAL() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_KINDOFMATERIAL", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DETAILS_VIEW_LST_CHG() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_LST_CHG", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DETAILS_VIEW_LST_CHG_DATE() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_LST_CHG_DATE", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DETAILS_VIEW_MANUFACTURER() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_MANUFACTURER", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DETAILS_VIEW_MT_KIND() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_MT_KIND", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DETAILS_VIEW_NET_PRICE() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_NET_PRICE", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DETAILS_VIEW_QUANTITY() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_QUANTITY", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DETAILS_VIEW_REBATE() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_REBATE", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DETAILS_VIEW_REFERENCE() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_REFERENCE", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DETAILS_VIEW_TIME() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_TIME", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DETAILS_VIEW_UNIT() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_UNIT", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DETAILS_VIEW_USERDEFINEDFIELD() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_USERDEFINEDFIELD", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DeviationForced() As String
            Get
                Return ResourceManager.GetString("DeviationForced", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DifferentOwnerTypes() As String
            Get
                Return ResourceManager.GetString("DifferentOwnerTypes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DisableImportMessage() As String
            Get
                Return ResourceManager.GetString("DisableImportMessage", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DisplayExcelList() As String
            Get
                Return ResourceManager.GetString("DisplayExcelList", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DisplayExcelListComment() As String
            Get
                Return ResourceManager.GetString("DisplayExcelListComment", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DisplayPlannerAsWBS() As String
            Get
                Return ResourceManager.GetString("DisplayPlannerAsWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DisplayTimesInPlanner() As String
            Get
                Return ResourceManager.GetString("DisplayTimesInPlanner", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DisplayTopDownColumns() As String
            Get
                Return ResourceManager.GetString("DisplayTopDownColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DocHasTOC() As String
            Get
                Return ResourceManager.GetString("DocHasTOC", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DocumentHasNoTable() As String
            Get
                Return ResourceManager.GetString("DocumentHasNoTable", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property doesnotexistinWBStemplate() As String
            Get
                Return ResourceManager.GetString("doesnotexistinWBStemplate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DontBringMessageWhenFormulaIsNotCompatibleWithLinksOfDb() As String
            Get
                Return ResourceManager.GetString("DontBringMessageWhenFormulaIsNotCompatibleWithLinksOfDb", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DoubleColumn() As String
            Get
                Return ResourceManager.GetString("DoubleColumn", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DoYouReallyWantToRemoveAllTasks() As String
            Get
                Return ResourceManager.GetString("DoYouReallyWantToRemoveAllTasks", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DoYouWantToClearThisPath() As String
            Get
                Return ResourceManager.GetString("DoYouWantToClearThisPath", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DoYouWantToImportExcelFile() As String
            Get
                Return ResourceManager.GetString("DoYouWantToImportExcelFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DoYouWantToImportMatchingTasks() As String
            Get
                Return ResourceManager.GetString("DoYouWantToImportMatchingTasks", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DoYouWantToImportOutdatedChild() As String
            Get
                Return ResourceManager.GetString("DoYouWantToImportOutdatedChild", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DoYouWantToPrevent() As String
            Get
                Return ResourceManager.GetString("DoYouWantToPrevent", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DoYouWantToPreventProMo() As String
            Get
                Return ResourceManager.GetString("DoYouWantToPreventProMo", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DoYouWantToRemoveGanttTask() As String
            Get
                Return ResourceManager.GetString("DoYouWantToRemoveGanttTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DoYouWantToRemoveLatestVersion() As String
            Get
                Return ResourceManager.GetString("DoYouWantToRemoveLatestVersion", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DoYouWantToRemoveReference() As String
            Get
                Return ResourceManager.GetString("DoYouWantToRemoveReference", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DoYouWantToShowStoredValues() As String
            Get
                Return ResourceManager.GetString("DoYouWantToShowStoredValues", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DoYouWishToCopyParent() As String
            Get
                Return ResourceManager.GetString("DoYouWishToCopyParent", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DoYouWishToIncludeCurvesFor() As String
            Get
                Return ResourceManager.GetString("DoYouWishToIncludeCurvesFor", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DoYouWishToKeepDataArticles() As String
            Get
                Return ResourceManager.GetString("DoYouWishToKeepDataArticles", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DoYouWishToKeepDataSerts() As String
            Get
                Return ResourceManager.GetString("DoYouWishToKeepDataSerts", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DoYouWishToRemoveTheSourceFromTheList() As String
            Get
                Return ResourceManager.GetString("DoYouWishToRemoveTheSourceFromTheList", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DragArticles() As String
            Get
                Return ResourceManager.GetString("DragArticles", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DueToFollowingError() As String
            Get
                Return ResourceManager.GetString("DueToFollowingError", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DummySheet() As String
            Get
                Return ResourceManager.GetString("DummySheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DuplicatedIdentifier() As String
            Get
                Return ResourceManager.GetString("DuplicatedIdentifier", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DuplicatedInWBS() As String
            Get
                Return ResourceManager.GetString("DuplicatedInWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Duration() As String
            Get
                Return ResourceManager.GetString("Duration", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property DurationOneCell() As String
            Get
                Return ResourceManager.GetString("DurationOneCell", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Edit() As String
            Get
                Return ResourceManager.GetString("Edit", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EditColumnX() As String
            Get
                Return ResourceManager.GetString("EditColumnX", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EditDatabaseOfEstimatesInMinutes() As String
            Get
                Return ResourceManager.GetString("EditDatabaseOfEstimatesInMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EditDocument() As String
            Get
                Return ResourceManager.GetString("EditDocument", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EditedSetDoesNotLongerExist() As String
            Get
                Return ResourceManager.GetString("EditedSetDoesNotLongerExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EditGuid() As String
            Get
                Return ResourceManager.GetString("EditGuid", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EditingExcelMacro() As String
            Get
                Return ResourceManager.GetString("EditingExcelMacro", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EditingNotAllowedForRow() As String
            Get
                Return ResourceManager.GetString("EditingNotAllowedForRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EditOwner() As String
            Get
                Return ResourceManager.GetString("EditOwner", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EditSelection() As String
            Get
                Return ResourceManager.GetString("EditSelection", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EDITTREE_EXPORT() As String
            Get
                Return ResourceManager.GetString("EDITTREE_EXPORT", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EDITTREE_FAMILYTEXT() As String
            Get
                Return ResourceManager.GetString("EDITTREE_FAMILYTEXT", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EDITTREE_FAMILYVALUE() As String
            Get
                Return ResourceManager.GetString("EDITTREE_FAMILYVALUE", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EDITTREE_FORM_TEXT() As String
            Get
                Return ResourceManager.GetString("EDITTREE_FORM_TEXT", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EDITTREE_IMPORT() As String
            Get
                Return ResourceManager.GetString("EDITTREE_IMPORT", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EDITTREE_STRUCTUREBOUND_GROUP() As String
            Get
                Return ResourceManager.GetString("EDITTREE_STRUCTUREBOUND_GROUP", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
