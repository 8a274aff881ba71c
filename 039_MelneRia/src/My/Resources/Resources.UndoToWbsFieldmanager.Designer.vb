Namespace My.Resources

    Partial Public Module Resources

        Public ReadOnly Property Undo_GanttPaste() As String
            Get
                Return ResourceManager.GetString("Undo_GanttPaste", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_GanttSetAsap() As String
            Get
                Return ResourceManager.GetString("Undo_GanttSetAsap", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_GanttSettings() As String
            Get
                Return ResourceManager.GetString("Undo_GanttSettings", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_InsertArticles() As String
            Get
                Return ResourceManager.GetString("Undo_InsertArticles", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_InsertCells() As String
            Get
                Return ResourceManager.GetString("Undo_InsertCells", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_InsertColumns() As String
            Get
                Return ResourceManager.GetString("Undo_InsertColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_InsertForeignTask() As String
            Get
                Return ResourceManager.GetString("Undo_InsertForeignTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_InsertRow() As String
            Get
                Return ResourceManager.GetString("Undo_InsertRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_InsertSheet() As String
            Get
                Return ResourceManager.GetString("Undo_InsertSheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_Merge() As String
            Get
                Return ResourceManager.GetString("Undo_Merge", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_MergeAndCenter() As String
            Get
                Return ResourceManager.GetString("Undo_MergeAndCenter", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_MoveTask() As String
            Get
                Return ResourceManager.GetString("Undo_MoveTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_Msg_RedoNotCompleted() As String
            Get
                Return ResourceManager.GetString("Undo_Msg_RedoNotCompleted", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_Msg_RedoNotPossible() As String
            Get
                Return ResourceManager.GetString("Undo_Msg_RedoNotPossible", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_Msg_UndoNotCompleted() As String
            Get
                Return ResourceManager.GetString("Undo_Msg_UndoNotCompleted", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_Msg_UndoNotPossible() As String
            Get
                Return ResourceManager.GetString("Undo_Msg_UndoNotPossible", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_PasteArticles() As String
            Get
                Return ResourceManager.GetString("Undo_PasteArticles", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_PasteGroups() As String
            Get
                Return ResourceManager.GetString("Undo_PasteGroups", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_PasteTask() As String
            Get
                Return ResourceManager.GetString("Undo_PasteTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_RemoveVisibleArea() As String
            Get
                Return ResourceManager.GetString("Undo_RemoveVisibleArea", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_RenumberTask() As String
            Get
                Return ResourceManager.GetString("Undo_RenumberTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_SetResetTargetRow() As String
            Get
                Return ResourceManager.GetString("Undo_SetResetTargetRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_SetVisibleArea() As String
            Get
                Return ResourceManager.GetString("Undo_SetVisibleArea", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Undo_Unmerge() As String
            Get
                Return ResourceManager.GetString("Undo_Unmerge", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UndoAddResource() As String
            Get
                Return ResourceManager.GetString("UndoAddResource", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UndoAddSkill() As String
            Get
                Return ResourceManager.GetString("UndoAddSkill", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UndoAdjustResources() As String
            Get
                Return ResourceManager.GetString("UndoAdjustResources", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UndoDeleteResources() As String
            Get
                Return ResourceManager.GetString("UndoDeleteResources", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UndoDeleteSkills() As String
            Get
                Return ResourceManager.GetString("UndoDeleteSkills", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UndoEditResource() As String
            Get
                Return ResourceManager.GetString("UndoEditResource", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UndoResourceEntry() As String
            Get
                Return ResourceManager.GetString("UndoResourceEntry", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UndoSkillEntry() As String
            Get
                Return ResourceManager.GetString("UndoSkillEntry", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UnitsMismatch() As String
            Get
                Return ResourceManager.GetString("UnitsMismatch", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UnitsMismatch2() As String
            Get
                Return ResourceManager.GetString("UnitsMismatch2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UnmergeCells() As String
            Get
                Return ResourceManager.GetString("UnmergeCells", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UnMergeHead() As String
            Get
                Return ResourceManager.GetString("UnMergeHead", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UnmergeHeadings() As String
            Get
                Return ResourceManager.GetString("UnmergeHeadings", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UpdateForAllRows() As String
            Get
                Return ResourceManager.GetString("UpdateForAllRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UpdateOfSetsHasRemarks() As String
            Get
                Return ResourceManager.GetString("UpdateOfSetsHasRemarks", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UpdateRows_ArticleDoesNotExist() As String
            Get
                Return ResourceManager.GetString("UpdateRows_ArticleDoesNotExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UpdateRows_ArticlesMatch() As String
            Get
                Return ResourceManager.GetString("UpdateRows_ArticlesMatch", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UpdateRows_Caption() As String
            Get
                Return ResourceManager.GetString("UpdateRows_Caption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UpdateRows_ContinueWithNextRow() As String
            Get
                Return ResourceManager.GetString("UpdateRows_ContinueWithNextRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UpdateRows_DatabaseCannotBeOpened() As String
            Get
                Return ResourceManager.GetString("UpdateRows_DatabaseCannotBeOpened", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UpdateRows_DatabaseCannotBeOpenedTxt() As String
            Get
                Return ResourceManager.GetString("UpdateRows_DatabaseCannotBeOpenedTxt", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UpdateRows_DatabaseDoesNotExist() As String
            Get
                Return ResourceManager.GetString("UpdateRows_DatabaseDoesNotExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UpdateRows_DatabaseDoesNotExistTxt() As String
            Get
                Return ResourceManager.GetString("UpdateRows_DatabaseDoesNotExistTxt", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UpdateRows_Databases() As String
            Get
                Return ResourceManager.GetString("UpdateRows_Databases", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UpdateRows_FollowingArticleDoesNotExist() As String
            Get
                Return ResourceManager.GetString("UpdateRows_FollowingArticleDoesNotExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UpdateRows_MsgAtLeastOneCompareField() As String
            Get
                Return ResourceManager.GetString("UpdateRows_MsgAtLeastOneCompareField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UpdateRows_MsgAtLeastOneUpdateField() As String
            Get
                Return ResourceManager.GetString("UpdateRows_MsgAtLeastOneUpdateField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UpdateRows_NoReference() As String
            Get
                Return ResourceManager.GetString("UpdateRows_NoReference", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UpdateRows_NoReferencesTxt() As String
            Get
                Return ResourceManager.GetString("UpdateRows_NoReferencesTxt", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UpdateRows_NoReferenceTxt() As String
            Get
                Return ResourceManager.GetString("UpdateRows_NoReferenceTxt", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UpdateRows_PricePerUnit() As String
            Get
                Return ResourceManager.GetString("UpdateRows_PricePerUnit", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UpdateRows_SameFields() As String
            Get
                Return ResourceManager.GetString("UpdateRows_SameFields", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UpdateRows_UpdateAlso() As String
            Get
                Return ResourceManager.GetString("UpdateRows_UpdateAlso", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UpdateRows_UpdateFields() As String
            Get
                Return ResourceManager.GetString("UpdateRows_UpdateFields", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UpdateRows_WrongReferenceFields() As String
            Get
                Return ResourceManager.GetString("UpdateRows_WrongReferenceFields", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UpgradeTheFile() As String
            Get
                Return ResourceManager.GetString("UpgradeTheFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UpgradeToOfficialRelease() As String
            Get
                Return ResourceManager.GetString("UpgradeToOfficialRelease", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UseCalculatedPricesPrompt() As String
            Get
                Return ResourceManager.GetString("UseCalculatedPricesPrompt", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UseForcedPricesPrompt() As String
            Get
                Return ResourceManager.GetString("UseForcedPricesPrompt", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UsePredefinedMinuteWorkbooks() As String
            Get
                Return ResourceManager.GetString("UsePredefinedMinuteWorkbooks", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UserColumn_ConsolidationCols() As String
            Get
                Return ResourceManager.GetString("UserColumn_ConsolidationCols", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UserColumns_Caption() As String
            Get
                Return ResourceManager.GetString("UserColumns_Caption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UserColumns_Formula() As String
            Get
                Return ResourceManager.GetString("UserColumns_Formula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UserColumns_SumFormula() As String
            Get
                Return ResourceManager.GetString("UserColumns_SumFormula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UserDoesNotExist() As String
            Get
                Return ResourceManager.GetString("UserDoesNotExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UserName() As String
            Get
                Return ResourceManager.GetString("UserName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UserNamesMustBeUnique() As String
            Get
                Return ResourceManager.GetString("UserNamesMustBeUnique", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UserPath() As String
            Get
                Return ResourceManager.GetString("UserPath", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UserSheetxx() As String
            Get
                Return ResourceManager.GetString("UserSheetxx", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property useTargetValue() As String
            Get
                Return ResourceManager.GetString("useTargetValue", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UseTotalModeByDefaultInWBS() As String
            Get
                Return ResourceManager.GetString("UseTotalModeByDefaultInWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UseUnitFieldInReports() As String
            Get
                Return ResourceManager.GetString("UseUnitFieldInReports", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UseUserDefinedFieldInsteadOfReference() As String
            Get
                Return ResourceManager.GetString("UseUserDefinedFieldInsteadOfReference", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UsingOldXLSFormat() As String
            Get
                Return ResourceManager.GetString("UsingOldXLSFormat", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UsingReferencesToTheOverhead() As String
            Get
                Return ResourceManager.GetString("UsingReferencesToTheOverhead", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UsingReferencesToTheOverhead2() As String
            Get
                Return ResourceManager.GetString("UsingReferencesToTheOverhead2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property UsingXLSFilesNotRecommended() As String
            Get
                Return ResourceManager.GetString("UsingXLSFilesNotRecommended", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ValExpected() As String
            Get
                Return ResourceManager.GetString("ValExpected", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ValidationDate() As String
            Get
                Return ResourceManager.GetString("ValidationDate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Validator() As String
            Get
                Return ResourceManager.GetString("Validator", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ValidLicense() As String
            Get
                Return ResourceManager.GetString("ValidLicense", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ValidTypeMustBeProvided() As String
            Get
                Return ResourceManager.GetString("ValidTypeMustBeProvided", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Value() As String
            Get
                Return ResourceManager.GetString("Value", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ValueExpectedInLine() As String
            Get
                Return ResourceManager.GetString("ValueExpectedInLine", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ValueInCell() As String
            Get
                Return ResourceManager.GetString("ValueInCell", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Values() As String
            Get
                Return ResourceManager.GetString("Values", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Variable() As String
            Get
                Return ResourceManager.GetString("Variable", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Version() As String
            Get
                Return ResourceManager.GetString("Version", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property VeryHighRowFound() As String
            Get
                Return ResourceManager.GetString("VeryHighRowFound", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property VsVersionCouldNotBeFoundOrStarted() As String
            Get
                Return ResourceManager.GetString("VsVersionCouldNotBeFoundOrStarted", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Wait_Caption() As String
            Get
                Return ResourceManager.GetString("Wait_Caption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Wait_Msg_RowsMustBeAdapted() As String
            Get
                Return ResourceManager.GetString("Wait_Msg_RowsMustBeAdapted", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WaitPDFForPaging() As String
            Get
                Return ResourceManager.GetString("WaitPDFForPaging", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WantToCompletelyRemoveWorkbook() As String
            Get
                Return ResourceManager.GetString("WantToCompletelyRemoveWorkbook", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WantToDoThis() As String
            Get
                Return ResourceManager.GetString("WantToDoThis", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WantToInstallRightNow() As String
            Get
                Return ResourceManager.GetString("WantToInstallRightNow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WantToOpenFile() As String
            Get
                Return ResourceManager.GetString("WantToOpenFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WantToOverwriteIt() As String
            Get
                Return ResourceManager.GetString("WantToOverwriteIt", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WantToProceed() As String
            Get
                Return ResourceManager.GetString("WantToProceed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WantToRemoveMacro() As String
            Get
                Return ResourceManager.GetString("WantToRemoveMacro", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WantToRemoveTemplate() As String
            Get
                Return ResourceManager.GetString("WantToRemoveTemplate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WantToSaveChanges() As String
            Get
                Return ResourceManager.GetString("WantToSaveChanges", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WantToSaveToOlderFormat() As String
            Get
                Return ResourceManager.GetString("WantToSaveToOlderFormat", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WantToViewWebSite() As String
            Get
                Return ResourceManager.GetString("WantToViewWebSite", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Warning() As String
            Get
                Return ResourceManager.GetString("Warning", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WarningColumnHasAnything() As String
            Get
                Return ResourceManager.GetString("WarningColumnHasAnything", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WarningColumnSetToAnything() As String
            Get
                Return ResourceManager.GetString("WarningColumnSetToAnything", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WarningForCompatiblityFlag() As String
            Get
                Return ResourceManager.GetString("WarningForCompatiblityFlag", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WasCreatedSuccessfully() As String
            Get
                Return ResourceManager.GetString("WasCreatedSuccessfully", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WasntUnprotected() As String
            Get
                Return ResourceManager.GetString("WasntUnprotected", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WBS_All() As String
            Get
                Return ResourceManager.GetString("WBS_All", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WBS_InitUndoStack() As String
            Get
                Return ResourceManager.GetString("WBS_InitUndoStack", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WBS_JustWBS() As String
            Get
                Return ResourceManager.GetString("WBS_JustWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WBS_Msg_DataFromBase() As String
            Get
                Return ResourceManager.GetString("WBS_Msg_DataFromBase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WBS_Msg_EnterEditMode() As String
            Get
                Return ResourceManager.GetString("WBS_Msg_EnterEditMode", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WBS_Msg_ExcelNotPossible() As String
            Get
                Return ResourceManager.GetString("WBS_Msg_ExcelNotPossible", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WBS_Msg_FileInUse() As String
            Get
                Return ResourceManager.GetString("WBS_Msg_FileInUse", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WBS_Msg_ReimportBoQFile() As String
            Get
                Return ResourceManager.GetString("WBS_Msg_ReimportBoQFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WBS_OpenCustomerBoq() As String
            Get
                Return ResourceManager.GetString("WBS_OpenCustomerBoq", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WBS_Percentage() As String
            Get
                Return ResourceManager.GetString("WBS_Percentage", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WBS_RemoveConfirmation() As String
            Get
                Return ResourceManager.GetString("WBS_RemoveConfirmation", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WBS_RemoveConfirmation1() As String
            Get
                Return ResourceManager.GetString("WBS_RemoveConfirmation1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WBS_Representation() As String
            Get
                Return ResourceManager.GetString("WBS_Representation", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WBSAssign_Caption() As String
            Get
                Return ResourceManager.GetString("WBSAssign_Caption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldManager_AllowedBranches() As String
            Get
                Return ResourceManager.GetString("WbsFieldManager_AllowedBranches", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldManager_AllowedMinutes() As String
            Get
                Return ResourceManager.GetString("WbsFieldManager_AllowedMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldManager_AllowedSharedEstimates() As String
            Get
                Return ResourceManager.GetString("WbsFieldManager_AllowedSharedEstimates", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldManager_AllowedTotals() As String
            Get
                Return ResourceManager.GetString("WbsFieldManager_AllowedTotals", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldManager_BreakdownField() As String
            Get
                Return ResourceManager.GetString("WbsFieldManager_BreakdownField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_CommentsAllowed() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_CommentsAllowed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_CommentsAllowEntry() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_CommentsAllowEntry", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_CommentsBreakdownOptions() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_CommentsBreakdownOptions", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_CommentsComment() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_CommentsComment", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_CommentsConditionalFormula() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_CommentsConditionalFormula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_CommentsFieldType() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_CommentsFieldType", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_CommentsFormula() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_CommentsFormula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_CommentsHasFormula() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_CommentsHasFormula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_CommentsMnemonic() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_CommentsMnemonic", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_CommentsNumericID() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_CommentsNumericID", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_CommentsProgressField() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_CommentsProgressField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_CommentsProgressLevel() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_CommentsProgressLevel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_CommentsReturnValueToQuantityOfEstimate() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_CommentsReturnValueToQuantityOfEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_CommentsReturnValueToQuantityOfProgress() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_CommentsReturnValueToQuantityOfProgress", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_CommentsShowInTotalRows() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_CommentsShowInTotalRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_CommentsShownFieldName() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_CommentsShownFieldName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_CommentsSubHeader() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_CommentsSubHeader", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_CommentsVisibleInEstimate() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_CommentsVisibleInEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_CommentsVisibleInProgress() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_CommentsVisibleInProgress", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldManager_EditBreakdownOptions() As String
            Get
                Return ResourceManager.GetString("WbsFieldManager_EditBreakdownOptions", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldManager_FieldTypeAny() As String
            Get
                Return ResourceManager.GetString("WbsFieldManager_FieldTypeAny", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldManager_FieldTypeDate() As String
            Get
                Return ResourceManager.GetString("WbsFieldManager_FieldTypeDate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldManager_FieldTypeNumeric() As String
            Get
                Return ResourceManager.GetString("WbsFieldManager_FieldTypeNumeric", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldManager_FieldTypeText() As String
            Get
                Return ResourceManager.GetString("WbsFieldManager_FieldTypeText", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldManager_FreeField() As String
            Get
                Return ResourceManager.GetString("WbsFieldManager_FreeField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_Msg_BreakdownByFieldDoesntExist() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_Msg_BreakdownByFieldDoesntExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_Msg_BreakdownCannotSetUseUnitAndAlsoShowTotals() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_Msg_BreakdownCannotSetUseUnitAndAlsoShowTotals", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_Msg_BreakdownDiscreteValueMissing() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_Msg_BreakdownDiscreteValueMissing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_Msg_BreakdownDiscreteValueNotAllowed() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_Msg_BreakdownDiscreteValueNotAllowed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_Msg_BreakdownInvalidDiscreteValue() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_Msg_BreakdownInvalidDiscreteValue", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_Msg_BreakdownMainFieldDoesntExist() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_Msg_BreakdownMainFieldDoesntExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_Msg_BreakdownMainFieldNotDefined() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_Msg_BreakdownMainFieldNotDefined", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_Msg_BreakdownMultipleColumnsNotAllowedForNativeCurrency() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_Msg_BreakdownMultipleColumnsNotAllowedForNativeCurrency", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_Msg_BreakdownWithNativeCurrencyNotPossible() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_Msg_BreakdownWithNativeCurrencyNotPossible", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_Msg_FormulaContainsInvalidReference() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_Msg_FormulaContainsInvalidReference", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_Msg_FormulaContainsInvalidReferenceToDeletedField() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_Msg_FormulaContainsInvalidReferenceToDeletedField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_Msg_MnemonicFromMinutesField() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_Msg_MnemonicFromMinutesField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_Msg_ProgressFieldPointsToInvalidField() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_Msg_ProgressFieldPointsToInvalidField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_Msg_TooManyFields() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_Msg_TooManyFields", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldManager_NativeField() As String
            Get
                Return ResourceManager.GetString("WbsFieldManager_NativeField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldManager_ProgressField() As String
            Get
                Return ResourceManager.GetString("WbsFieldManager_ProgressField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldManager_SpecialField() As String
            Get
                Return ResourceManager.GetString("WbsFieldManager_SpecialField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_TabBreakdownFields() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TabBreakdownFields", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_TabFreeFields() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TabFreeFields", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_TabNativeFields() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TabNativeFields", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_TitlesAllowance() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesAllowance", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_TitlesAllowed() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesAllowed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_TitlesAllowEntry() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesAllowEntry", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_TitlesBreakdown() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesBreakdown", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_TitlesBreakdownOptions() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesBreakdownOptions", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_TitlesComment() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesComment", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_TitlesConditionalFormula() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesConditionalFormula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_TitlesFieldType() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesFieldType", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_TitlesFormula() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesFormula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_TitlesGeneral() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesGeneral", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_TitlesHasFormula() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesHasFormula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_TitlesMnemonic() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesMnemonic", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_TitlesNumericID() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesNumericID", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_TitlesProgress() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesProgress", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_TitlesProgressField() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesProgressField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property WbsFieldmanager_TitlesProgressLevel() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesProgressLevel", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
