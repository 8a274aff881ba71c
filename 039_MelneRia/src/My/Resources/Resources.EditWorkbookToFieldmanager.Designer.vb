Namespace My.Resources

    Partial Public Module Resources

        Public ReadOnly Property EditWorkbook() As String
            Get
                Return ResourceManager.GetString("EditWorkbook", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EfficiencyAsPercent() As String
            Get
                Return ResourceManager.GetString("EfficiencyAsPercent", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property eleccalcListOfRef() As String
            Get
                Return ResourceManager.GetString("eleccalcListOfRef", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ElecCalcNotConfiguredProperly() As String
            Get
                Return ResourceManager.GetString("ElecCalcNotConfiguredProperly", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ElecCalcNotFound() As String
            Get
                Return ResourceManager.GetString("ElecCalcNotFound", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ElecCalcNotFoundTitle() As String
            Get
                Return ResourceManager.GetString("ElecCalcNotFoundTitle", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EmbeddedWorkbook_ImportExcel() As String
            Get
                Return ResourceManager.GetString("EmbeddedWorkbook_ImportExcel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EndOfSearchReached() As String
            Get
                Return ResourceManager.GetString("EndOfSearchReached", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property enregistrer_article() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("enregistrer_article", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Public ReadOnly Property enregistrer_un_groupe() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("enregistrer_un_groupe", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Public ReadOnly Property EnterCommentForNewVersion() As String
            Get
                Return ResourceManager.GetString("EnterCommentForNewVersion", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EnterCostColumn_Caption() As String
            Get
                Return ResourceManager.GetString("EnterCostColumn_Caption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EnterCostColumn_Caption2() As String
            Get
                Return ResourceManager.GetString("EnterCostColumn_Caption2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EnterCostColumn_Group() As String
            Get
                Return ResourceManager.GetString("EnterCostColumn_Group", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EnterCostColumn_Group2() As String
            Get
                Return ResourceManager.GetString("EnterCostColumn_Group2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EnteredNameNotValid() As String
            Get
                Return ResourceManager.GetString("EnteredNameNotValid", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EnteredValueIsNotValidDate() As String
            Get
                Return ResourceManager.GetString("EnteredValueIsNotValidDate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EnterField_Caption() As String
            Get
                Return ResourceManager.GetString("EnterField_Caption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EnterFileNameForMacros() As String
            Get
                Return ResourceManager.GetString("EnterFileNameForMacros", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EnterNewNameForCell() As String
            Get
                Return ResourceManager.GetString("EnterNewNameForCell", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EnterSetOfField_Caption() As String
            Get
                Return ResourceManager.GetString("EnterSetOfField_Caption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EnterSetOfField_Group() As String
            Get
                Return ResourceManager.GetString("EnterSetOfField_Group", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EnterTextToSearchFor() As String
            Get
                Return ResourceManager.GetString("EnterTextToSearchFor", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EntireBranch() As String
            Get
                Return ResourceManager.GetString("EntireBranch", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EntireColumnsMustBeSelected() As String
            Get
                Return ResourceManager.GetString("EntireColumnsMustBeSelected", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EntireTask() As String
            Get
                Return ResourceManager.GetString("EntireTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property eraser() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("eraser", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property ErroredGlobalVars() As String
            Get
                Return ResourceManager.GetString("ErroredGlobalVars", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ErrorExclamation() As String
            Get
                Return ResourceManager.GetString("ErrorExclamation", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ErrorExecutingMacro() As String
            Get
                Return ResourceManager.GetString("ErrorExecutingMacro", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ErrorHappenedDuringLoadingOfReport() As String
            Get
                Return ResourceManager.GetString("ErrorHappenedDuringLoadingOfReport", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ErrorInVeryHiddenSheet() As String
            Get
                Return ResourceManager.GetString("ErrorInVeryHiddenSheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ErrorRunningMacro() As String
            Get
                Return ResourceManager.GetString("ErrorRunningMacro", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ErrorsReportedMacro() As String
            Get
                Return ResourceManager.GetString("ErrorsReportedMacro", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ErrorWhileCompressing() As String
            Get
                Return ResourceManager.GetString("ErrorWhileCompressing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Database() As String
            Get
                Return ResourceManager.GetString("Estimate_Database", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_Anomaly() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_Anomaly", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_AutoRenumberingIsSet() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_AutoRenumberingIsSet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_CannotCreateAtRoot() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_CannotCreateAtRoot", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_CannotCutLastBranch() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_CannotCutLastBranch", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_CannotCutMainBranch() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_CannotCutMainBranch", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_CannotDeleteLastBranch() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_CannotDeleteLastBranch", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_CannotDeleteMainBranch() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_CannotDeleteMainBranch", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_CannotEdit() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_CannotEdit", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_CopyArticlesOnlyInMinutesView() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_CopyArticlesOnlyInMinutesView", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_DeleteConfirmation1() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_DeleteConfirmation1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_DepthLevelMax() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_DepthLevelMax", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_MoveTask1() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_MoveTask1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_MoveTask2() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_MoveTask2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_NoEstimateCurrentlyOpened() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_NoEstimateCurrentlyOpened", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_OnlyOneMainLevel() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_OnlyOneMainLevel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_PastingToNextLevel() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_PastingToNextLevel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_PleaseReindex() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_PleaseReindex", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_PleaseRepair() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_PleaseRepair", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_RecordChanges() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_RecordChanges", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_RecordChangesSamples() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_RecordChangesSamples", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_ReferencesDouble() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_ReferencesDouble", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_ReferencesMissing() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_ReferencesMissing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_ReferencesMissing2() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_ReferencesMissing2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_RenumberAll() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_RenumberAll", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_RenumberBranch() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_RenumberBranch", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_SameLevel() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_SameLevel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_SelectATaskFirst() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_SelectATaskFirst", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_UnableToMove() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_UnableToMove", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Msg_UnableToMoveToChild() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_UnableToMoveToChild", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Overhead() As String
            Get
                Return ResourceManager.GetString("Estimate_Overhead", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_RefreshRequested() As String
            Get
                Return ResourceManager.GetString("Estimate_RefreshRequested", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Structure() As String
            Get
                Return ResourceManager.GetString("Estimate_Structure", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Tab_BOQ() As String
            Get
                Return ResourceManager.GetString("Estimate_Tab_BOQ", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Tab_CondensedBoQ() As String
            Get
                Return ResourceManager.GetString("Estimate_Tab_CondensedBoQ", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Tab_CondensedWBS() As String
            Get
                Return ResourceManager.GetString("Estimate_Tab_CondensedWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Tab_Database() As String
            Get
                Return ResourceManager.GetString("Estimate_Tab_Database", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Tab_ExpandedBoQ() As String
            Get
                Return ResourceManager.GetString("Estimate_Tab_ExpandedBoQ", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Tab_ExpandedWBS() As String
            Get
                Return ResourceManager.GetString("Estimate_Tab_ExpandedWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Tab_Minutes() As String
            Get
                Return ResourceManager.GetString("Estimate_Tab_Minutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Tab_Nomenclatures() As String
            Get
                Return ResourceManager.GetString("Estimate_Tab_Nomenclatures", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Tab_OverHeadMinute() As String
            Get
                Return ResourceManager.GetString("Estimate_Tab_OverHeadMinute", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Tab_OverheadSheet() As String
            Get
                Return ResourceManager.GetString("Estimate_Tab_OverheadSheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Tab_Planner() As String
            Get
                Return ResourceManager.GetString("Estimate_Tab_Planner", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Estimate_Tab_Reports() As String
            Get
                Return ResourceManager.GetString("Estimate_Tab_Reports", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateAlreadyOpened() As String
            Get
                Return ResourceManager.GetString("EstimateAlreadyOpened", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateCannotBeSavedAs() As String
            Get
                Return ResourceManager.GetString("EstimateCannotBeSavedAs", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateContains1TaskByTotal() As String
            Get
                Return ResourceManager.GetString("EstimateContains1TaskByTotal", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateContainsInfoToProMoProject() As String
            Get
                Return ResourceManager.GetString("EstimateContainsInfoToProMoProject", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateContainsSetsWithNotAllowedDepth() As String
            Get
                Return ResourceManager.GetString("EstimateContainsSetsWithNotAllowedDepth", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateContainsxLinkedTasks() As String
            Get
                Return ResourceManager.GetString("EstimateContainsxLinkedTasks", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateContainsxTasksByTotal() As String
            Get
                Return ResourceManager.GetString("EstimateContainsxTasksByTotal", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateCouldNotBeMadeBecausePreviousError() As String
            Get
                Return ResourceManager.GetString("EstimateCouldNotBeMadeBecausePreviousError", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateForUserCannotBeCreated() As String
            Get
                Return ResourceManager.GetString("EstimateForUserCannotBeCreated", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateHasnoBOQ() As String
            Get
                Return ResourceManager.GetString("EstimateHasnoBOQ", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateHasnoGantt() As String
            Get
                Return ResourceManager.GetString("EstimateHasnoGantt", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateHasWrongFormat() As String
            Get
                Return ResourceManager.GetString("EstimateHasWrongFormat", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateInTempDir() As String
            Get
                Return ResourceManager.GetString("EstimateInTempDir", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateMustBeCalculatedBeforeCreationOfParentFile() As String
            Get
                Return ResourceManager.GetString("EstimateMustBeCalculatedBeforeCreationOfParentFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateMustBeSavedForDisplay() As String
            Get
                Return ResourceManager.GetString("EstimateMustBeSavedForDisplay", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateNeedsToBeClosed() As String
            Get
                Return ResourceManager.GetString("EstimateNeedsToBeClosed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateNeedsUpgrade() As String
            Get
                Return ResourceManager.GetString("EstimateNeedsUpgrade", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateNotLinkedToProject() As String
            Get
                Return ResourceManager.GetString("EstimateNotLinkedToProject", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateNotRegisteredAndNoConnection() As String
            Get
                Return ResourceManager.GetString("EstimateNotRegisteredAndNoConnection", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateSelect_AssociatedFile() As String
            Get
                Return ResourceManager.GetString("EstimateSelect_AssociatedFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateSelect_Caption() As String
            Get
                Return ResourceManager.GetString("EstimateSelect_Caption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateSelect_MasterEstimate() As String
            Get
                Return ResourceManager.GetString("EstimateSelect_MasterEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateSelect_Msg_SelectMaster() As String
            Get
                Return ResourceManager.GetString("EstimateSelect_Msg_SelectMaster", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateSelect_SelectedMasterOrMyEstimate() As String
            Get
                Return ResourceManager.GetString("EstimateSelect_SelectedMasterOrMyEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateSelect_SelectMyEstimate() As String
            Get
                Return ResourceManager.GetString("EstimateSelect_SelectMyEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateSelect_UseBasic() As String
            Get
                Return ResourceManager.GetString("EstimateSelect_UseBasic", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateSelect_UseSelected() As String
            Get
                Return ResourceManager.GetString("EstimateSelect_UseSelected", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateSettings_AppendFile() As String
            Get
                Return ResourceManager.GetString("EstimateSettings_AppendFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateSettings_Caption() As String
            Get
                Return ResourceManager.GetString("EstimateSettings_Caption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateSettings_DefaultSettings() As String
            Get
                Return ResourceManager.GetString("EstimateSettings_DefaultSettings", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateSettings_Dlg_Filter1() As String
            Get
                Return ResourceManager.GetString("EstimateSettings_Dlg_Filter1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateSettings_Dlg_Filter1_2() As String
            Get
                Return ResourceManager.GetString("EstimateSettings_Dlg_Filter1_2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateSettings_Dlg_Filter1_3() As String
            Get
                Return ResourceManager.GetString("EstimateSettings_Dlg_Filter1_3", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateSettings_Dlg_Filter2() As String
            Get
                Return ResourceManager.GetString("EstimateSettings_Dlg_Filter2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateSettings_Dlg_Filter3() As String
            Get
                Return ResourceManager.GetString("EstimateSettings_Dlg_Filter3", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateSettings_Dlg_Title() As String
            Get
                Return ResourceManager.GetString("EstimateSettings_Dlg_Title", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateSettings_RemoveFile() As String
            Get
                Return ResourceManager.GetString("EstimateSettings_RemoveFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateWillBeClosedNonTransparency() As String
            Get
                Return ResourceManager.GetString("EstimateWillBeClosedNonTransparency", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateWillBeSaved() As String
            Get
                Return ResourceManager.GetString("EstimateWillBeSaved", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property EstimateWillNowClose() As String
            Get
                Return ResourceManager.GetString("EstimateWillNowClose", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExcelFileContainsWrongData() As String
            Get
                Return ResourceManager.GetString("ExcelFileContainsWrongData", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExcelFiles() As String
            Get
                Return ResourceManager.GetString("ExcelFiles", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExcelIsNotInstalledOrOld() As String
            Get
                Return ResourceManager.GetString("ExcelIsNotInstalledOrOld", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExcelList() As String
            Get
                Return ResourceManager.GetString("ExcelList", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExcelMacroAlreadyExists() As String
            Get
                Return ResourceManager.GetString("ExcelMacroAlreadyExists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExcelMacroFiles() As String
            Get
                Return ResourceManager.GetString("ExcelMacroFiles", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExcelMacroFilesExtended() As String
            Get
                Return ResourceManager.GetString("ExcelMacroFilesExtended", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExcelWorkbook() As String
            Get
                Return ResourceManager.GetString("ExcelWorkbook", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExpandAll() As String
            Get
                Return ResourceManager.GetString("ExpandAll", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExpandedWBS() As String
            Get
                Return ResourceManager.GetString("ExpandedWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExpandedWBSDamaged() As String
            Get
                Return ResourceManager.GetString("ExpandedWBSDamaged", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExpandGroups() As String
            Get
                Return ResourceManager.GetString("ExpandGroups", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExpandingGroupsAndRounding() As String
            Get
                Return ResourceManager.GetString("ExpandingGroupsAndRounding", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExpectedCostOfLabor() As String
            Get
                Return ResourceManager.GetString("ExpectedCostOfLabor", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExpectedCostOfNonLabor() As String
            Get
                Return ResourceManager.GetString("ExpectedCostOfNonLabor", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExpectedEndPage() As String
            Get
                Return ResourceManager.GetString("ExpectedEndPage", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExpectedFileNotFound() As String
            Get
                Return ResourceManager.GetString("ExpectedFileNotFound", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExpectedTotalCost() As String
            Get
                Return ResourceManager.GetString("ExpectedTotalCost", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExportBOQTo() As String
            Get
                Return ResourceManager.GetString("ExportBOQTo", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExportGLVTo() As String
            Get
                Return ResourceManager.GetString("ExportGLVTo", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExportKSXML() As String
            Get
                Return ResourceManager.GetString("ExportKSXML", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExportMinuteTo() As String
            Get
                Return ResourceManager.GetString("ExportMinuteTo", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExportNomsTo() As String
            Get
                Return ResourceManager.GetString("ExportNomsTo", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExportOverheadTo() As String
            Get
                Return ResourceManager.GetString("ExportOverheadTo", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExportPlannerTo() As String
            Get
                Return ResourceManager.GetString("ExportPlannerTo", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExportReportTo() As String
            Get
                Return ResourceManager.GetString("ExportReportTo", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExportSuccessful() As String
            Get
                Return ResourceManager.GetString("ExportSuccessful", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExportSuccessfull() As String
            Get
                Return ResourceManager.GetString("ExportSuccessfull", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExportToProjectPlanner() As String
            Get
                Return ResourceManager.GetString("ExportToProjectPlanner", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExportToTruePlanning() As String
            Get
                Return ResourceManager.GetString("ExportToTruePlanning", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExportWBSTo() As String
            Get
                Return ResourceManager.GetString("ExportWBSTo", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExpressedInCurrency() As String
            Get
                Return ResourceManager.GetString("ExpressedInCurrency", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExtensionDisabled() As String
            Get
                Return ResourceManager.GetString("ExtensionDisabled", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExtensionDoesntMatchInMacro() As String
            Get
                Return ResourceManager.GetString("ExtensionDoesntMatchInMacro", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExternalDllsNeedToBeCopied() As String
            Get
                Return ResourceManager.GetString("ExternalDllsNeedToBeCopied", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExternalDllsNeedToBeCopiedTitle() As String
            Get
                Return ResourceManager.GetString("ExternalDllsNeedToBeCopiedTitle", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExternalFileStillOnDisk() As String
            Get
                Return ResourceManager.GetString("ExternalFileStillOnDisk", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ExternalLinks() As String
            Get
                Return ResourceManager.GetString("ExternalLinks", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Factors() As String
            Get
                Return ResourceManager.GetString("Factors", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FeatureCannotBeActivatedInChildEstimate() As String
            Get
                Return ResourceManager.GetString("FeatureCannotBeActivatedInChildEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldInWBSAndFieldManager() As String
            Get
                Return ResourceManager.GetString("FieldInWBSAndFieldManager", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_AllowedBoth() As String
            Get
                Return ResourceManager.GetString("FieldManager_AllowedBoth", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_AllowedMinutes() As String
            Get
                Return ResourceManager.GetString("FieldManager_AllowedMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_AllowedNomenclatures() As String
            Get
                Return ResourceManager.GetString("FieldManager_AllowedNomenclatures", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_AllowedNone() As String
            Get
                Return ResourceManager.GetString("FieldManager_AllowedNone", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_AllowedReports() As String
            Get
                Return ResourceManager.GetString("FieldManager_AllowedReports", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_AllowedWBS() As String
            Get
                Return ResourceManager.GetString("FieldManager_AllowedWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_AllowedWBSAndMinutes() As String
            Get
                Return ResourceManager.GetString("FieldManager_AllowedWBSAndMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_AllowedWBSAndMinutesNoPropagation() As String
            Get
                Return ResourceManager.GetString("FieldManager_AllowedWBSAndMinutesNoPropagation", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_AllowedWBSAndMinutesPriority() As String
            Get
                Return ResourceManager.GetString("FieldManager_AllowedWBSAndMinutesPriority", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_AllowedWBSAndMinutesPriorityNoPropagation() As String
            Get
                Return ResourceManager.GetString("FieldManager_AllowedWBSAndMinutesPriorityNoPropagation", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_AllowedWBSNoPropagation() As String
            Get
                Return ResourceManager.GetString("FieldManager_AllowedWBSNoPropagation", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property FieldManager_Caption() As String
            Get
                Return ResourceManager.GetString("FieldManager_Caption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsAllowed() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsAllowed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsAllowEntry() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsAllowEntry", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsAllowFormatting() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsAllowFormatting", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsComment() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsComment", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsConditionalFormula() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsConditionalFormula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsCopyAccrossGroup() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsCopyAccrossGroup", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsCopyAccrossSet() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsCopyAccrossSet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsDefaultValue() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsDefaultValue", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsDifferentiatorForArticles() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsDifferentiatorForArticles", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsFieldEditing() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsFieldEditing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsFieldType() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsFieldType", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsFormula() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsFormula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsFormulaWhenGrouped() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsFormulaWhenGrouped", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsForNomenOnly() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsForNomenOnly", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsGrouping() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsGrouping", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsIsPartOf() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsIsPartOf", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsListboxData() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsListboxData", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsMnemonic() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsMnemonic", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsNomenclatures() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsNomenclatures", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsParentName() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsParentName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsProgress() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsProgress", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Fieldmanager_CommentsProgressField() As String
            Get
                Return ResourceManager.GetString("Fieldmanager_CommentsProgressField", resourceCulture)
            End Get
        End Property

    End Module
End Namespace
