Option Strict On
Option Explicit On


Namespace My.Resources

    Partial Public Module Resources

        Public ReadOnly Property Profile_ReportingSettings() As String
            Get
                Return ResourceManager.GetString("Profile_ReportingSettings", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_ReportSettings() As String
            Get
                Return ResourceManager.GetString("Profile_ReportSettings", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_Roundings() As String
            Get
                Return ResourceManager.GetString("Profile_Roundings", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_RowHandling() As String
            Get
                Return ResourceManager.GetString("Profile_RowHandling", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_RunMacros() As String
            Get
                Return ResourceManager.GetString("Profile_RunMacros", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_RunRequests() As String
            Get
                Return ResourceManager.GetString("Profile_RunRequests", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_Scenarios() As String
            Get
                Return ResourceManager.GetString("Profile_Scenarios", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_Selling() As String
            Get
                Return ResourceManager.GetString("Profile_Selling", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_SellingFactor() As String
            Get
                Return ResourceManager.GetString("Profile_SellingFactor", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_SetAsOption() As String
            Get
                Return ResourceManager.GetString("Profile_SetAsOption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_SetByTotal() As String
            Get
                Return ResourceManager.GetString("Profile_SetByTotal", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_Sharing() As String
            Get
                Return ResourceManager.GetString("Profile_Sharing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_Sheet() As String
            Get
                Return ResourceManager.GetString("Profile_Sheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_ShowHide() As String
            Get
                Return ResourceManager.GetString("Profile_ShowHide", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_SlaveList() As String
            Get
                Return ResourceManager.GetString("Profile_SlaveList", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_StartDate() As String
            Get
                Return ResourceManager.GetString("Profile_StartDate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_StorePassword() As String
            Get
                Return ResourceManager.GetString("Profile_StorePassword", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_Tab() As String
            Get
                Return ResourceManager.GetString("Profile_Tab", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_TabsSheetsColumns() As String
            Get
                Return ResourceManager.GetString("Profile_TabsSheetsColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_TechDoc() As String
            Get
                Return ResourceManager.GetString("Profile_TechDoc", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_TechDocEditing() As String
            Get
                Return ResourceManager.GetString("Profile_TechDocEditing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_TruePlanning() As String
            Get
                Return ResourceManager.GetString("Profile_TruePlanning", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_UnitOfTheList() As String
            Get
                Return ResourceManager.GetString("Profile_UnitOfTheList", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_UserProfiles() As String
            Get
                Return ResourceManager.GetString("Profile_UserProfiles", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_VAT() As String
            Get
                Return ResourceManager.GetString("Profile_VAT", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_Versions() As String
            Get
                Return ResourceManager.GetString("Profile_Versions", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_Visible() As String
            Get
                Return ResourceManager.GetString("Profile_Visible", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProfileFullNameIsMandatory() As String
            Get
                Return ResourceManager.GetString("ProfileFullNameIsMandatory", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProfileIDIsMandatory() As String
            Get
                Return ResourceManager.GetString("ProfileIDIsMandatory", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProfileIDMayNotBeEmpty() As String
            Get
                Return ResourceManager.GetString("ProfileIDMayNotBeEmpty", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProfileIDsMustBeUnique() As String
            Get
                Return ResourceManager.GetString("ProfileIDsMustBeUnique", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProfileSettingsRemoved() As String
            Get
                Return ResourceManager.GetString("ProfileSettingsRemoved", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Progress() As String
            Get
                Return ResourceManager.GetString("Progress", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProgressAndByTotal() As String
            Get
                Return ResourceManager.GetString("ProgressAndByTotal", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProgressAndDeleting() As String
            Get
                Return ResourceManager.GetString("ProgressAndDeleting", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProgressAndLinks() As String
            Get
                Return ResourceManager.GetString("ProgressAndLinks", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProgressAndMoving() As String
            Get
                Return ResourceManager.GetString("ProgressAndMoving", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProgressAndOptions() As String
            Get
                Return ResourceManager.GetString("ProgressAndOptions", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProgressCalculateEmbeddedWorkbooks() As String
            Get
                Return ResourceManager.GetString("ProgressCalculateEmbeddedWorkbooks", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProgressCalculateMinutesRows() As String
            Get
                Return ResourceManager.GetString("ProgressCalculateMinutesRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProgressCalculateReadFromEstimate() As String
            Get
                Return ResourceManager.GetString("ProgressCalculateReadFromEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProgressCalculateTotalsOfMinute() As String
            Get
                Return ResourceManager.GetString("ProgressCalculateTotalsOfMinute", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProgressComputeCompensation() As String
            Get
                Return ResourceManager.GetString("ProgressComputeCompensation", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProgressComputeCustomerBoQ() As String
            Get
                Return ResourceManager.GetString("ProgressComputeCustomerBoQ", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProgressComputeMinutesRows() As String
            Get
                Return ResourceManager.GetString("ProgressComputeMinutesRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProgressComputeWBS() As String
            Get
                Return ResourceManager.GetString("ProgressComputeWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProgressLoadOverheadSheet() As String
            Get
                Return ResourceManager.GetString("ProgressLoadOverheadSheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProgressReadCoefficients() As String
            Get
                Return ResourceManager.GetString("ProgressReadCoefficients", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProjectAlreadyExists() As String
            Get
                Return ResourceManager.GetString("ProjectAlreadyExists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProjectCouldntBeFound() As String
            Get
                Return ResourceManager.GetString("ProjectCouldntBeFound", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProjectNoLongerExists() As String
            Get
                Return ResourceManager.GetString("ProjectNoLongerExists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProjectPlannerNotInstalled() As String
            Get
                Return ResourceManager.GetString("ProjectPlannerNotInstalled", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PromptUser() As String
            Get
                Return ResourceManager.GetString("PromptUser", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PropagateForcedOnLink() As String
            Get
                Return ResourceManager.GetString("PropagateForcedOnLink", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PropagateForcedOnLinkTitle() As String
            Get
                Return ResourceManager.GetString("PropagateForcedOnLinkTitle", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PropagateToGroupOnCostCalculation() As String
            Get
                Return ResourceManager.GetString("PropagateToGroupOnCostCalculation", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PropagateToGroupOnSellingCalculation() As String
            Get
                Return ResourceManager.GetString("PropagateToGroupOnSellingCalculation", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Proportional() As String
            Get
                Return ResourceManager.GetString("Proportional", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProtectedOwner() As String
            Get
                Return ResourceManager.GetString("ProtectedOwner", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProtectedWithInvalidPassword() As String
            Get
                Return ResourceManager.GetString("ProtectedWithInvalidPassword", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProtectedWithInvalidPassword2() As String
            Get
                Return ResourceManager.GetString("ProtectedWithInvalidPassword2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProtectionRemoved() As String
            Get
                Return ResourceManager.GetString("ProtectionRemoved", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProtectionWasRemoved() As String
            Get
                Return ResourceManager.GetString("ProtectionWasRemoved", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PublishData() As String
            Get
                Return ResourceManager.GetString("PublishData", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property QDVExtensionRequired() As String
            Get
                Return ResourceManager.GetString("QDVExtensionRequired", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property QDVMacroFiles() As String
            Get
                Return ResourceManager.GetString("QDVMacroFiles", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property QDVSettings() As String
            Get
                Return ResourceManager.GetString("QDVSettings", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property QDVVersion7() As String
            Get
                Return ResourceManager.GetString("QDVVersion7", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property QEvalIsAreservedWord() As String
            Get
                Return ResourceManager.GetString("QEvalIsAreservedWord", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property QEvalIsAreservedWordTitle() As String
            Get
                Return ResourceManager.GetString("QEvalIsAreservedWordTitle", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property QEvalMustBeNumeric() As String
            Get
                Return ResourceManager.GetString("QEvalMustBeNumeric", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property QEvalMustBENumericTitle() As String
            Get
                Return ResourceManager.GetString("QEvalMustBENumericTitle", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property QTEvalEquals() As String
            Get
                Return ResourceManager.GetString("QTEvalEquals", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property QTEvalWBSEquals() As String
            Get
                Return ResourceManager.GetString("QTEvalWBSEquals", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property QtyOfTaskOfCompensationRow() As String
            Get
                Return ResourceManager.GetString("QtyOfTaskOfCompensationRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property QuantitiesAppliedButNotAll() As String
            Get
                Return ResourceManager.GetString("QuantitiesAppliedButNotAll", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property QuantityCannotBeRemoved() As String
            Get
                Return ResourceManager.GetString("QuantityCannotBeRemoved", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property QuantityColumnWidth() As String
            Get
                Return ResourceManager.GetString("QuantityColumnWidth", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property QuantityOfCompensationRow() As String
            Get
                Return ResourceManager.GetString("QuantityOfCompensationRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property QuantityShouldNotBe0() As String
            Get
                Return ResourceManager.GetString("QuantityShouldNotBe0", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Quater() As String
            Get
                Return ResourceManager.GetString("Quater", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RangeIsNotValid() As String
            Get
                Return ResourceManager.GetString("RangeIsNotValid", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RangeMustMatchOneCell() As String
            Get
                Return ResourceManager.GetString("RangeMustMatchOneCell", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RangeToClear() As String
            Get
                Return ResourceManager.GetString("RangeToClear", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RapsodieInfIsMissing() As String
            Get
                Return ResourceManager.GetString("RapsodieInfIsMissing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RapsodieListOfRefs() As String
            Get
                Return ResourceManager.GetString("RapsodieListOfRefs", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RateIsWrong() As String
            Get
                Return ResourceManager.GetString("RateIsWrong", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RateOrFactor() As String
            Get
                Return ResourceManager.GetString("RateOrFactor", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Read() As String
            Get
                Return ResourceManager.GetString("Read", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReadonlyGlobalVariable() As String
            Get
                Return ResourceManager.GetString("ReadonlyGlobalVariable", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Reason() As String
            Get
                Return ResourceManager.GetString("Reason", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Rebate() As String
            Get
                Return ResourceManager.GetString("Rebate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RebateCode() As String
            Get
                Return ResourceManager.GetString("RebateCode", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RebateCodeAlreadyExists() As String
            Get
                Return ResourceManager.GetString("RebateCodeAlreadyExists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RebateComment() As String
            Get
                Return ResourceManager.GetString("RebateComment", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RebateLabel() As String
            Get
                Return ResourceManager.GetString("RebateLabel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RebatesManufacturerAlreadyExists() As String
            Get
                Return ResourceManager.GetString("RebatesManufacturerAlreadyExists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RebatesUpdated() As String
            Get
                Return ResourceManager.GetString("RebatesUpdated", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RebatesWorksheetMissing() As String
            Get
                Return ResourceManager.GetString("RebatesWorksheetMissing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RecentReportProfiles() As String
            Get
                Return ResourceManager.GetString("RecentReportProfiles", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RecommendedToLeaveAllCheckBoxesChecked() As String
            Get
                Return ResourceManager.GetString("RecommendedToLeaveAllCheckBoxesChecked", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Recover_FileAlreadyExists() As String
            Get
                Return ResourceManager.GetString("Recover_FileAlreadyExists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Recover_TabText1() As String
            Get
                Return ResourceManager.GetString("Recover_TabText1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Recover_TabText2() As String
            Get
                Return ResourceManager.GetString("Recover_TabText2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Redo() As String
            Get
                Return ResourceManager.GetString("Redo", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReduceCacheSize() As String
            Get
                Return ResourceManager.GetString("ReduceCacheSize", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReenterPassword() As String
            Get
                Return ResourceManager.GetString("ReenterPassword", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReferenceDoesNotLongerExist() As String
            Get
                Return ResourceManager.GetString("ReferenceDoesNotLongerExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReferenceFieldMissing() As String
            Get
                Return ResourceManager.GetString("ReferenceFieldMissing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReferenceRequiredForX() As String
            Get
                Return ResourceManager.GetString("ReferenceRequiredForX", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReferenceShouldNotBeEmpty() As String
            Get
                Return ResourceManager.GetString("ReferenceShouldNotBeEmpty", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReferencesToHiddenSheetsAndFieldsNotAllowedInOverHeadReportsForUsers() As String
            Get
                Return ResourceManager.GetString("ReferencesToHiddenSheetsAndFieldsNotAllowedInOverHeadReportsForUsers", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReferencesToNonExistingSheets() As String
            Get
                Return ResourceManager.GetString("ReferencesToNonExistingSheets", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReferenceToReadonlyVariable() As String
            Get
                Return ResourceManager.GetString("ReferenceToReadonlyVariable", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReferenceWasExcluded() As String
            Get
                Return ResourceManager.GetString("ReferenceWasExcluded", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReferredTaskDoesNotExist() As String
            Get
                Return ResourceManager.GetString("ReferredTaskDoesNotExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RefillWBSRow() As String
            Get
                Return ResourceManager.GetString("RefillWBSRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RefInCell() As String
            Get
                Return ResourceManager.GetString("RefInCell", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RefreshBusy() As String
            Get
                Return ResourceManager.GetString("RefreshBusy", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReindexBusy() As String
            Get
                Return ResourceManager.GetString("ReindexBusy", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Remark() As String
            Get
                Return ResourceManager.GetString("Remark", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RemoveAllCoefficients() As String
            Get
                Return ResourceManager.GetString("RemoveAllCoefficients", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RemoveAllForcedPrices() As String
            Get
                Return ResourceManager.GetString("RemoveAllForcedPrices", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RemoveArticles() As String
            Get
                Return ResourceManager.GetString("RemoveArticles", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RemoveData() As String
            Get
                Return ResourceManager.GetString("RemoveData", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RemoveDerogations() As String
            Get
                Return ResourceManager.GetString("RemoveDerogations", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RemoveForcedPricesPrompt() As String
            Get
                Return ResourceManager.GetString("RemoveForcedPricesPrompt", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RemoveMacro() As String
            Get
                Return ResourceManager.GetString("RemoveMacro", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RemoveMacroSettings() As String
            Get
                Return ResourceManager.GetString("RemoveMacroSettings", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RemoveTargetValue() As String
            Get
                Return ResourceManager.GetString("RemoveTargetValue", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RemoveTasksAndBranchesFromWBS() As String
            Get
                Return ResourceManager.GetString("RemoveTasksAndBranchesFromWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RemoveTemplateQuestion() As String
            Get
                Return ResourceManager.GetString("RemoveTemplateQuestion", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RemoveTPViewerInfo() As String
            Get
                Return ResourceManager.GetString("RemoveTPViewerInfo", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RemoveTPViewerInfoMessage() As String
            Get
                Return ResourceManager.GetString("RemoveTPViewerInfoMessage", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RemoveWorkbook() As String
            Get
                Return ResourceManager.GetString("RemoveWorkbook", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RemovingExistingHeaders() As String
            Get
                Return ResourceManager.GetString("RemovingExistingHeaders", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RenameSheetNotAllowedForNativeSheets() As String
            Get
                Return ResourceManager.GetString("RenameSheetNotAllowedForNativeSheets", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Repair_Caption() As String
            Get
                Return ResourceManager.GetString("Repair_Caption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Repair_DeleteBoQ() As String
            Get
                Return ResourceManager.GetString("Repair_DeleteBoQ", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Repair_DeleteOverhead() As String
            Get
                Return ResourceManager.GetString("Repair_DeleteOverhead", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Repair_ExportOverhead() As String
            Get
                Return ResourceManager.GetString("Repair_ExportOverhead", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Repair_Text1() As String
            Get
                Return ResourceManager.GetString("Repair_Text1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Repair_Text2() As String
            Get
                Return ResourceManager.GetString("Repair_Text2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Repair_Text3() As String
            Get
                Return ResourceManager.GetString("Repair_Text3", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Repair_Text4() As String
            Get
                Return ResourceManager.GetString("Repair_Text4", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Repair_Text5() As String
            Get
                Return ResourceManager.GetString("Repair_Text5", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceAllExistingTasks() As String
            Get
                Return ResourceManager.GetString("ReplaceAllExistingTasks", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Button1_DeleteExcel() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button1_DeleteExcel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Button1_DeleteWord() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button1_DeleteWord", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Button1_OverWriteExcel() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button1_OverWriteExcel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Button1_OverWriteWord() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button1_OverWriteWord", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Button1_RecordExcel() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button1_RecordExcel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Button1_RecordWord() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button1_RecordWord", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Button1_Replace() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button1_Replace", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Button2_OverWriteExcel() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button2_OverWriteExcel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Button2_OverWriteWord() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button2_OverWriteWord", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Button2_RecordExcel() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button2_RecordExcel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Button2_RecordWord() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button2_RecordWord", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Button2_Replace() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button2_Replace", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Button3_DeleteExcel() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button3_DeleteExcel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Button3_DeleteWord() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button3_DeleteWord", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Button3_OverWriteExcel() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button3_OverWriteExcel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Button3_OverWriteWord() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button3_OverWriteWord", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Button3_RecordExcel() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button3_RecordExcel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Button3_RecordWord() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button3_RecordWord", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Button3_Replace() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button3_Replace", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Button4_OverWriteExcel() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button4_OverWriteExcel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Button4_OverWriteWord() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button4_OverWriteWord", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Button4_RecordExcel() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button4_RecordExcel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Button4_RecordWord() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button4_RecordWord", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Button4_Replace() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Button4_Replace", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Caption_DeleteExcel() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Caption_DeleteExcel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Caption_DeleteWord() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Caption_DeleteWord", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Caption_OverwriteExcel() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Caption_OverwriteExcel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Caption_OverwriteWord() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Caption_OverwriteWord", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Caption_RecordExcel() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Caption_RecordExcel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Caption_RecordWord() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Caption_RecordWord", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Caption_Replace() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Caption_Replace", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Text_OverwriteExcel() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Text_OverwriteExcel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Text_OverwriteWord() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Text_OverwriteWord", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Text_RecordExcel() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Text_RecordExcel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Text_RecordWord() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Text_RecordWord", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceArticles_Text_Replace() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles_Text_Replace", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceEntireEstimate() As String
            Get
                Return ResourceManager.GetString("ReplaceEntireEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplacementFieldForQuantityMustBeExtendedField() As String
            Get
                Return ResourceManager.GetString("ReplacementFieldForQuantityMustBeExtendedField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplacementFieldIsMandatory() As String
            Get
                Return ResourceManager.GetString("ReplacementFieldIsMandatory", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplacementIsNotPossible() As String
            Get
                Return ResourceManager.GetString("ReplacementIsNotPossible", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplacementOnlyWhenValidRows() As String
            Get
                Return ResourceManager.GetString("ReplacementOnlyWhenValidRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplacementsForXFieldsNoUndo() As String
            Get
                Return ResourceManager.GetString("ReplacementsForXFieldsNoUndo", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReplaceNonExcelFormulas() As String
            Get
                Return ResourceManager.GetString("ReplaceNonExcelFormulas", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Report() As String
            Get
                Return ResourceManager.GetString("Report", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Report_BeforeCoeff() As String
            Get
                Return ResourceManager.GetString("Report_BeforeCoeff", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Report_Blank() As String
            Get
                Return ResourceManager.GetString("Report_Blank", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Report_CallOffContracts() As String
            Get
                Return ResourceManager.GetString("Report_CallOffContracts", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Report_GlobalTotal() As String
            Get
                Return ResourceManager.GetString("Report_GlobalTotal", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Report_Minute() As String
            Get
                Return ResourceManager.GetString("Report_Minute", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Report_Nomenclatures() As String
            Get
                Return ResourceManager.GetString("Report_Nomenclatures", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Report_Overhead() As String
            Get
                Return ResourceManager.GetString("Report_Overhead", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Report_Pivot() As String
            Get
                Return ResourceManager.GetString("Report_Pivot", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Report_TotalChapter() As String
            Get
                Return ResourceManager.GetString("Report_TotalChapter", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Report_TotalFamily() As String
            Get
                Return ResourceManager.GetString("Report_TotalFamily", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Report_WBS() As String
            Get
                Return ResourceManager.GetString("Report_WBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReportHeaderWorksheet() As String
            Get
                Return ResourceManager.GetString("ReportHeaderWorksheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReportIsRestrictedToLevel() As String
            Get
                Return ResourceManager.GetString("ReportIsRestrictedToLevel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReportProfiles() As String
            Get
                Return ResourceManager.GetString("ReportProfiles", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ReportProfilesPattern() As String
            Get
                Return ResourceManager.GetString("ReportProfilesPattern", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Reportsheet() As String
            Get
                Return ResourceManager.GetString("Reportsheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RepresentationInGlobal() As String
            Get
                Return ResourceManager.GetString("RepresentationInGlobal", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RequestedColumnDoesNotExist() As String
            Get
                Return ResourceManager.GetString("RequestedColumnDoesNotExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property RequireIdentificationWhenImportingSettings() As String
            Get
                Return ResourceManager.GetString("RequireIdentificationWhenImportingSettings", resourceCulture)
            End Get
        End Property

    End Module

End Namespace
