Option Strict On
Option Explicit On


Namespace My.Resources

    Partial Public Module Resources

        Public ReadOnly Property Minutes_Msg_SelectedLinesMustBeMinutes() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_SelectedLinesMustBeMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_SelectedRowHasNoDbase() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_SelectedRowHasNoDbase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_TryToUpdateRows() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_TryToUpdateRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_TryToUpdateRowsTxt() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_TryToUpdateRowsTxt", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_UpdateArticlesRequiresRowsInMinutes() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_UpdateArticlesRequiresRowsInMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_WorksOnlyOnSingleRow() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_WorksOnlyOnSingleRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_TotalForTask() As String
            Get
                Return ResourceManager.GetString("Minutes_TotalForTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MinutesWorkbook() As String
            Get
                Return ResourceManager.GetString("MinutesWorkbook", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MissingAdditionalSoftware() As String
            Get
                Return ResourceManager.GetString("MissingAdditionalSoftware", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MissingExcelFile() As String
            Get
                Return ResourceManager.GetString("MissingExcelFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MissingFileContainingMacros() As String
            Get
                Return ResourceManager.GetString("MissingFileContainingMacros", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MissingItems() As String
            Get
                Return ResourceManager.GetString("MissingItems", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MissingName() As String
            Get
                Return ResourceManager.GetString("MissingName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MissingRowsFromMinutes() As String
            Get
                Return ResourceManager.GetString("MissingRowsFromMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MissingTasksInEstimate() As String
            Get
                Return ResourceManager.GetString("MissingTasksInEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MissingTasksInFile() As String
            Get
                Return ResourceManager.GetString("MissingTasksInFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MissingVSIXPackage() As String
            Get
                Return ResourceManager.GetString("MissingVSIXPackage", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MnemonicCollidesWithTreeStructure() As String
            Get
                Return ResourceManager.GetString("MnemonicCollidesWithTreeStructure", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MnemonicIsAReservedName() As String
            Get
                Return ResourceManager.GetString("MnemonicIsAReservedName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MnemonicIsNotValid() As String
            Get
                Return ResourceManager.GetString("MnemonicIsNotValid", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MnemonicIsNotValidMinOfWBS() As String
            Get
                Return ResourceManager.GetString("MnemonicIsNotValidMinOfWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MnemonicShouldNotContainWBS_() As String
            Get
                Return ResourceManager.GetString("MnemonicShouldNotContainWBS_", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MnemonicsInWordDocs() As String
            Get
                Return ResourceManager.GetString("MnemonicsInWordDocs", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ModifiedCells() As String
            Get
                Return ResourceManager.GetString("ModifiedCells", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ModifiedSettings() As String
            Get
                Return ResourceManager.GetString("ModifiedSettings", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Month() As String
            Get
                Return ResourceManager.GetString("Month", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MoreRecentVersionInCache() As String
            Get
                Return ResourceManager.GetString("MoreRecentVersionInCache", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MoreThan10InputFieldsContainFormula() As String
            Get
                Return ResourceManager.GetString("MoreThan10InputFieldsContainFormula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MoveCursorDown() As String
            Get
                Return ResourceManager.GetString("MoveCursorDown", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MoveCursorDownWBS() As String
            Get
                Return ResourceManager.GetString("MoveCursorDownWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MoveCursorRight() As String
            Get
                Return ResourceManager.GetString("MoveCursorRight", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MoveCursorRightWBS() As String
            Get
                Return ResourceManager.GetString("MoveCursorRightWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MoveEntireTaskToBase() As String
            Get
                Return ResourceManager.GetString("MoveEntireTaskToBase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MoveEntireTaskToBaseTitle() As String
            Get
                Return ResourceManager.GetString("MoveEntireTaskToBaseTitle", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MoveToDatabaseOfEstimate() As String
            Get
                Return ResourceManager.GetString("MoveToDatabaseOfEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MsgBox_CreateRebateFile() As String
            Get
                Return ResourceManager.GetString("MsgBox_CreateRebateFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MsgBox_DeleteDerogationRebates() As String
            Get
                Return ResourceManager.GetString("MsgBox_DeleteDerogationRebates", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MsgBox_DeletePrivateManufacturerAndRebates() As String
            Get
                Return ResourceManager.GetString("MsgBox_DeletePrivateManufacturerAndRebates", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MsgBox_FileAlreadyExists() As String
            Get
                Return ResourceManager.GetString("MsgBox_FileAlreadyExists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MSGBOX_FILTER_NO_ARTICLES() As String
            Get
                Return ResourceManager.GetString("MSGBOX_FILTER_NO_ARTICLES", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MSGBOX_FILTER_NO_ARTICLES_TITLE() As String
            Get
                Return ResourceManager.GetString("MSGBOX_FILTER_NO_ARTICLES_TITLE", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MSGBOX_FILTER_NO_Sets() As String
            Get
                Return ResourceManager.GetString("MSGBOX_FILTER_NO_Sets", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MSGBOX_FILTER_NO_Sets_Title() As String
            Get
                Return ResourceManager.GetString("MSGBOX_FILTER_NO_Sets_Title", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MSGBOX_REFRECFLAG_ALL() As String
            Get
                Return ResourceManager.GetString("MSGBOX_REFRECFLAG_ALL", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MSGBOX_REFRECFLAG_ONLY() As String
            Get
                Return ResourceManager.GetString("MSGBOX_REFRECFLAG_ONLY", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MsgBox_RenameSelectedDatabase() As String
            Get
                Return ResourceManager.GetString("MsgBox_RenameSelectedDatabase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MsgBox_RenameSelectedDatabase_Title() As String
            Get
                Return ResourceManager.GetString("MsgBox_RenameSelectedDatabase_Title", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MsgBox_SaveChanges() As String
            Get
                Return ResourceManager.GetString("MsgBox_SaveChanges", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MSGBOX_SELECT_ARTICLES() As String
            Get
                Return ResourceManager.GetString("MSGBOX_SELECT_ARTICLES", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MSGBOX_SELECT_ARTICLES_TITLE() As String
            Get
                Return ResourceManager.GetString("MSGBOX_SELECT_ARTICLES_TITLE", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MSGBOX_TITLE_INFORMATION() As String
            Get
                Return ResourceManager.GetString("MSGBOX_TITLE_INFORMATION", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MsgBoxDatabaseIsReadOnly() As String
            Get
                Return ResourceManager.GetString("MsgBoxDatabaseIsReadOnly", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MultiLanguage_Code() As String
            Get
                Return ResourceManager.GetString("MultiLanguage_Code", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MultiLanguage_For() As String
            Get
                Return ResourceManager.GetString("MultiLanguage_For", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MultiLanguage_Language() As String
            Get
                Return ResourceManager.GetString("MultiLanguage_Language", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Multilanguage_NotDefined() As String
            Get
                Return ResourceManager.GetString("Multilanguage_NotDefined", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MultipleDefinitionsOf() As String
            Get
                Return ResourceManager.GetString("MultipleDefinitionsOf", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MultipleReferencesToDatabases() As String
            Get
                Return ResourceManager.GetString("MultipleReferencesToDatabases", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MultipleSheets() As String
            Get
                Return ResourceManager.GetString("MultipleSheets", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MultiReportInMultiReport() As String
            Get
                Return ResourceManager.GetString("MultiReportInMultiReport", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MustApplyFormulas() As String
            Get
                Return ResourceManager.GetString("MustApplyFormulas", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MustBeBetween1And10() As String
            Get
                Return ResourceManager.GetString("MustBeBetween1And10", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MustBeNumeric() As String
            Get
                Return ResourceManager.GetString("MustBeNumeric", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MustCompileFirst() As String
            Get
                Return ResourceManager.GetString("MustCompileFirst", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MustEditBranch() As String
            Get
                Return ResourceManager.GetString("MustEditBranch", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MustHaveCashData() As String
            Get
                Return ResourceManager.GetString("MustHaveCashData", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MustHaveTwoSections() As String
            Get
                Return ResourceManager.GetString("MustHaveTwoSections", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MustInstallVSIXFirst() As String
            Get
                Return ResourceManager.GetString("MustInstallVSIXFirst", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MustKeepOneColumnForWBS() As String
            Get
                Return ResourceManager.GetString("MustKeepOneColumnForWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MustProvideFileForMacro() As String
            Get
                Return ResourceManager.GetString("MustProvideFileForMacro", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MustProvideFileNameForInsertBmk() As String
            Get
                Return ResourceManager.GetString("MustProvideFileNameForInsertBmk", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MustProvideMacroName() As String
            Get
                Return ResourceManager.GetString("MustProvideMacroName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MustProvideValidDateAndDuration() As String
            Get
                Return ResourceManager.GetString("MustProvideValidDateAndDuration", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MustProvideValidFileName() As String
            Get
                Return ResourceManager.GetString("MustProvideValidFileName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MustSelectACell() As String
            Get
                Return ResourceManager.GetString("MustSelectACell", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MustSelectMacroFirst() As String
            Get
                Return ResourceManager.GetString("MustSelectMacroFirst", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MustSelectMacroToDelete() As String
            Get
                Return ResourceManager.GetString("MustSelectMacroToDelete", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MustSelectOneAndOnlyOne() As String
            Get
                Return ResourceManager.GetString("MustSelectOneAndOnlyOne", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MustSelectOneCellOnly() As String
            Get
                Return ResourceManager.GetString("MustSelectOneCellOnly", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MustSelectValidArea() As String
            Get
                Return ResourceManager.GetString("MustSelectValidArea", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return ResourceManager.GetString("Name", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Name_Comment() As String
            Get
                Return ResourceManager.GetString("Name_Comment", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Name_Name() As String
            Get
                Return ResourceManager.GetString("Name_Name", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Name_RefersTo() As String
            Get
                Return ResourceManager.GetString("Name_RefersTo", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NameAlreadyExists() As String
            Get
                Return ResourceManager.GetString("NameAlreadyExists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NameAlreadyExistsInBase() As String
            Get
                Return ResourceManager.GetString("NameAlreadyExistsInBase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NameManager() As String
            Get
                Return ResourceManager.GetString("NameManager", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NameOrReferenceInvalid() As String
            Get
                Return ResourceManager.GetString("NameOrReferenceInvalid", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Native() As String
            Get
                Return ResourceManager.GetString("Native", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NeededJoins() As String
            Get
                Return ResourceManager.GetString("NeededJoins", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NeedSingleLineOrConsistentSet() As String
            Get
                Return ResourceManager.GetString("NeedSingleLineOrConsistentSet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NeedValidLicense() As String
            Get
                Return ResourceManager.GetString("NeedValidLicense", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NeedValidPathAndDBName() As String
            Get
                Return ResourceManager.GetString("NeedValidPathAndDBName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NegotiationAsPercent() As String
            Get
                Return ResourceManager.GetString("NegotiationAsPercent", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NeitherVisibleNorEditableColumn() As String
            Get
                Return ResourceManager.GetString("NeitherVisibleNorEditableColumn", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NeverEmptyCache() As String
            Get
                Return ResourceManager.GetString("NeverEmptyCache", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NewerVsixExists() As String
            Get
                Return ResourceManager.GetString("NewerVsixExists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NewModeForFixedDuration() As String
            Get
                Return ResourceManager.GetString("NewModeForFixedDuration", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NewModeForFixedDuration1() As String
            Get
                Return ResourceManager.GetString("NewModeForFixedDuration1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NewNameAlreadyExists() As String
            Get
                Return ResourceManager.GetString("NewNameAlreadyExists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NewNameMustStartWithWBS() As String
            Get
                Return ResourceManager.GetString("NewNameMustStartWithWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NewPassword() As String
            Get
                Return ResourceManager.GetString("NewPassword", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NewPasswordDiffersFromConfirmation() As String
            Get
                Return ResourceManager.GetString("NewPasswordDiffersFromConfirmation", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NewQuantity() As String
            Get
                Return ResourceManager.GetString("NewQuantity", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NewRebateCode() As String
            Get
                Return ResourceManager.GetString("NewRebateCode", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NewResource() As String
            Get
                Return ResourceManager.GetString("NewResource", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NewSettingsNextTime() As String
            Get
                Return ResourceManager.GetString("NewSettingsNextTime", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NewSkill() As String
            Get
                Return ResourceManager.GetString("NewSkill", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NextPageHeader() As String
            Get
                Return ResourceManager.GetString("NextPageHeader", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property No_In_16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("No_In_16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property No_Out() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("No_Out", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property NoAlertStyle() As String
            Get
                Return ResourceManager.GetString("NoAlertStyle", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoAutomaticRefreshOfNomenclatures() As String
            Get
                Return ResourceManager.GetString("NoAutomaticRefreshOfNomenclatures", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoBranchOfTaskToRemove() As String
            Get
                Return ResourceManager.GetString("NoBranchOfTaskToRemove", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoCalculationWhenEditingInNomenclatures() As String
            Get
                Return ResourceManager.GetString("NoCalculationWhenEditingInNomenclatures", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoCashDataSheet() As String
            Get
                Return ResourceManager.GetString("NoCashDataSheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoChildSetsAvailable() As String
            Get
                Return ResourceManager.GetString("NoChildSetsAvailable", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoCollapsing() As String
            Get
                Return ResourceManager.GetString("NoCollapsing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoCompensationRowDefined() As String
            Get
                Return ResourceManager.GetString("NoCompensationRowDefined", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoCorrespondingBranch() As String
            Get
                Return ResourceManager.GetString("NoCorrespondingBranch", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoDefinedScenario() As String
            Get
                Return ResourceManager.GetString("NoDefinedScenario", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoEffectForFamilyBased() As String
            Get
                Return ResourceManager.GetString("NoEffectForFamilyBased", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoEffectForFamilyBased2() As String
            Get
                Return ResourceManager.GetString("NoEffectForFamilyBased2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoEffectForFamilyBased3() As String
            Get
                Return ResourceManager.GetString("NoEffectForFamilyBased3", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoEstimateIsOpen() As String
            Get
                Return ResourceManager.GetString("NoEstimateIsOpen", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoEstimateOpen() As String
            Get
                Return ResourceManager.GetString("NoEstimateOpen", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoEstimateOpenNow() As String
            Get
                Return ResourceManager.GetString("NoEstimateOpenNow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoFilter() As String
            Get
                Return ResourceManager.GetString("NoFilter", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoForcingWhenGlobalVarsInError() As String
            Get
                Return ResourceManager.GetString("NoForcingWhenGlobalVarsInError", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoGlobalVariablesAvailable() As String
            Get
                Return ResourceManager.GetString("NoGlobalVariablesAvailable", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoInsertAfterEndOfHeader() As String
            Get
                Return ResourceManager.GetString("NoInsertAfterEndOfHeader", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoIsNotAllowedForField() As String
            Get
                Return ResourceManager.GetString("NoIsNotAllowedForField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoLanguage() As String
            Get
                Return ResourceManager.GetString("NoLanguage", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoLocalVarsInDbOfEstimate() As String
            Get
                Return ResourceManager.GetString("NoLocalVarsInDbOfEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoMatchingCellFound() As String
            Get
                Return ResourceManager.GetString("NoMatchingCellFound", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoMatchingResults() As String
            Get
                Return ResourceManager.GetString("NoMatchingResults", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Nomen_GrandTotalRow() As String
            Get
                Return ResourceManager.GetString("Nomen_GrandTotalRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Nomen_Msg_NomenclaturesWillBeRepainted() As String
            Get
                Return ResourceManager.GetString("Nomen_Msg_NomenclaturesWillBeRepainted", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Nomen_Msg_UndoViewNotOK() As String
            Get
                Return ResourceManager.GetString("Nomen_Msg_UndoViewNotOK", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Nomen_TotalRow() As String
            Get
                Return ResourceManager.GetString("Nomen_TotalRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Nomenclatures() As String
            Get
                Return ResourceManager.GetString("Nomenclatures", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoMergingOnPageBreaks() As String
            Get
                Return ResourceManager.GetString("NoMergingOnPageBreaks", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoMinutesTable() As String
            Get
                Return ResourceManager.GetString("NoMinutesTable", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoMsgWhenEditingNegoAndEfficiency() As String
            Get
                Return ResourceManager.GetString("NoMsgWhenEditingNegoAndEfficiency", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property None() As String
            Get
                Return ResourceManager.GetString("None", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NonFixedDriveIsNotRecommended() As String
            Get
                Return ResourceManager.GetString("NonFixedDriveIsNotRecommended", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoObsoleteDatabasesDeleted() As String
            Get
                Return ResourceManager.GetString("NoObsoleteDatabasesDeleted", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoPermissionToEditColumn() As String
            Get
                Return ResourceManager.GetString("NoPermissionToEditColumn", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoPlannerSheet() As String
            Get
                Return ResourceManager.GetString("NoPlannerSheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoProfileAllowed() As String
            Get
                Return ResourceManager.GetString("NoProfileAllowed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoReferencesToDatabases() As String
            Get
                Return ResourceManager.GetString("NoReferencesToDatabases", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoRightsToMoveBranchOrMinute() As String
            Get
                Return ResourceManager.GetString("NoRightsToMoveBranchOrMinute", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoRowAdapted() As String
            Get
                Return ResourceManager.GetString("NoRowAdapted", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoRowsToDisconnect() As String
            Get
                Return ResourceManager.GetString("NoRowsToDisconnect", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoScenarioDefined() As String
            Get
                Return ResourceManager.GetString("NoScenarioDefined", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoScenarioFoundInEstimate() As String
            Get
                Return ResourceManager.GetString("NoScenarioFoundInEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoSelection() As String
            Get
                Return ResourceManager.GetString("NoSelection", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoSetsSelected() As String
            Get
                Return ResourceManager.GetString("NoSetsSelected", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoSharingFieldsAvailable() As String
            Get
                Return ResourceManager.GetString("NoSharingFieldsAvailable", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotAbleToSaveToOldFormat() As String
            Get
                Return ResourceManager.GetString("NotAbleToSaveToOldFormat", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotAllowedBecauseOfParentRights() As String
            Get
                Return ResourceManager.GetString("NotAllowedBecauseOfParentRights", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotAllowedForLinkedTasks() As String
            Get
                Return ResourceManager.GetString("NotAllowedForLinkedTasks", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotAllowedForMinutesWorkbook() As String
            Get
                Return ResourceManager.GetString("NotAllowedForMinutesWorkbook", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotAllowedForNotOwnedItems() As String
            Get
                Return ResourceManager.GetString("NotAllowedForNotOwnedItems", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotAllowedInSharedLists() As String
            Get
                Return ResourceManager.GetString("NotAllowedInSharedLists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotAllowedToAssignGanttGroupToWBSTask() As String
            Get
                Return ResourceManager.GetString("NotAllowedToAssignGanttGroupToWBSTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotAllowedToChangeGuid() As String
            Get
                Return ResourceManager.GetString("NotAllowedToChangeGuid", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotAllowedToChangeOwner() As String
            Get
                Return ResourceManager.GetString("NotAllowedToChangeOwner", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotAllowedToEditForcePricesForSharedRow() As String
            Get
                Return ResourceManager.GetString("NotAllowedToEditForcePricesForSharedRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotAllowedToEditIndividualValues() As String
            Get
                Return ResourceManager.GetString("NotAllowedToEditIndividualValues", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotAllowedToEditQuantityForSharedRows() As String
            Get
                Return ResourceManager.GetString("NotAllowedToEditQuantityForSharedRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotAllowedToEditQuantityForThisRow() As String
            Get
                Return ResourceManager.GetString("NotAllowedToEditQuantityForThisRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotAllowedToInsertOrDeleteRowsForThisTask() As String
            Get
                Return ResourceManager.GetString("NotAllowedToInsertOrDeleteRowsForThisTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotAllowedToMoveOrPasteHere() As String
            Get
                Return ResourceManager.GetString("NotAllowedToMoveOrPasteHere", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotAllowedToMoveOrPasteToThisBranch() As String
            Get
                Return ResourceManager.GetString("NotAllowedToMoveOrPasteToThisBranch", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotAllowedToPasteABranch() As String
            Get
                Return ResourceManager.GetString("NotAllowedToPasteABranch", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotAllowedToPasteARow() As String
            Get
                Return ResourceManager.GetString("NotAllowedToPasteARow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotAllowedToRemoveEndOfHeader() As String
            Get
                Return ResourceManager.GetString("NotAllowedToRemoveEndOfHeader", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotAllowedWhenCoCActivated() As String
            Get
                Return ResourceManager.GetString("NotAllowedWhenCoCActivated", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotAllValuesCanBeShown() As String
            Get
                Return ResourceManager.GetString("NotAllValuesCanBeShown", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotASharedEstimate() As String
            Get
                Return ResourceManager.GetString("NotASharedEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotAuthorized() As String
            Get
                Return ResourceManager.GetString("NotAuthorized", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotAValidPath() As String
            Get
                Return ResourceManager.GetString("NotAValidPath", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotConsistentColumns() As String
            Get
                Return ResourceManager.GetString("NotConsistentColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotDefined() As String
            Get
                Return ResourceManager.GetString("NotDefined", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotEveryRequestedImportWereCarriedOut() As String
            Get
                Return ResourceManager.GetString("NotEveryRequestedImportWereCarriedOut", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NothingToCopy() As String
            Get
                Return ResourceManager.GetString("NothingToCopy", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NothingToRemove() As String
            Get
                Return ResourceManager.GetString("NothingToRemove", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoticeThatBranchIsNotInAllVersions() As String
            Get
                Return ResourceManager.GetString("NoticeThatBranchIsNotInAllVersions", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotInDomain() As String
            Get
                Return ResourceManager.GetString("NotInDomain", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotNamed() As String
            Get
                Return ResourceManager.GetString("NotNamed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotNTGroupForAdmin() As String
            Get
                Return ResourceManager.GetString("NotNTGroupForAdmin", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotPossibleForCreateDirectory() As String
            Get
                Return ResourceManager.GetString("NotPossibleForCreateDirectory", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotPossibleForEntireColumns() As String
            Get
                Return ResourceManager.GetString("NotPossibleForEntireColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotPossibleForQuantity0() As String
            Get
                Return ResourceManager.GetString("NotPossibleForQuantity0", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotPossibleToCreatePDFReport() As String
            Get
                Return ResourceManager.GetString("NotPossibleToCreatePDFReport", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotPossibleToDisconnectAllReferences() As String
            Get
                Return ResourceManager.GetString("NotPossibleToDisconnectAllReferences", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotPossibleToPasteToRange() As String
            Get
                Return ResourceManager.GetString("NotPossibleToPasteToRange", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotPossibleToUpgradeFile() As String
            Get
                Return ResourceManager.GetString("NotPossibleToUpgradeFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotPossibleWhenCostIsZero() As String
            Get
                Return ResourceManager.GetString("NotPossibleWhenCostIsZero", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotPossibleWhenInternalQtyIsZero() As String
            Get
                Return ResourceManager.GetString("NotPossibleWhenInternalQtyIsZero", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotPossibleWhenQtyIsZero() As String
            Get
                Return ResourceManager.GetString("NotPossibleWhenQtyIsZero", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NotUniqueGuidIsFound() As String
            Get
                Return ResourceManager.GetString("NotUniqueGuidIsFound", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoUndoForBreakingTheLink() As String
            Get
                Return ResourceManager.GetString("NoUndoForBreakingTheLink", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoUndoPossible() As String
            Get
                Return ResourceManager.GetString("NoUndoPossible", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoUndoPossibleContinue() As String
            Get
                Return ResourceManager.GetString("NoUndoPossibleContinue", resourceCulture)
            End Get
        End Property

    End Module
End Namespace
