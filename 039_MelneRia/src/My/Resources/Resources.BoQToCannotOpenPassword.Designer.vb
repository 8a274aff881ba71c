Namespace My.Resources

    Partial Public Module Resources

        Public ReadOnly Property BoQ_TotalIncludingVAT() As String
            Get
                Return ResourceManager.GetString("BoQ_TotalIncludingVAT", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_VATRate() As String
            Get
                Return ResourceManager.GetString("BoQ_VATRate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BOQCannotBeLoaded() As String
            Get
                Return ResourceManager.GetString("BOQCannotBeLoaded", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoqHasReferencesToThisSet() As String
            Get
                Return ResourceManager.GetString("BoqHasReferencesToThisSet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQMinutes() As String
            Get
                Return ResourceManager.GetString("BoQMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQReferencesDestroyed() As String
            Get
                Return ResourceManager.GetString("BoQReferencesDestroyed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQSpacing_Caption() As String
            Get
                Return ResourceManager.GetString("BoQSpacing_Caption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQSpacing_GroupText() As String
            Get
                Return ResourceManager.GetString("BoQSpacing_GroupText", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQSpacing_Height0() As String
            Get
                Return ResourceManager.GetString("BoQSpacing_Height0", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQSpacing_Height1() As String
            Get
                Return ResourceManager.GetString("BoQSpacing_Height1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQSpacing_Height2() As String
            Get
                Return ResourceManager.GetString("BoQSpacing_Height2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQSpacing_Height4() As String
            Get
                Return ResourceManager.GetString("BoQSpacing_Height4", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQSpacing_Height8() As String
            Get
                Return ResourceManager.GetString("BoQSpacing_Height8", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQTasks() As String
            Get
                Return ResourceManager.GetString("BoQTasks", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_Allocate() As String
            Get
                Return ResourceManager.GetString("BoQXLS_Allocate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_CalculatedIncidence() As String
            Get
                Return ResourceManager.GetString("BoQXLS_CalculatedIncidence", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_CalculatedSellingPrice() As String
            Get
                Return ResourceManager.GetString("BoQXLS_CalculatedSellingPrice", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_Cost() As String
            Get
                Return ResourceManager.GetString("BoQXLS_Cost", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_Description() As String
            Get
                Return ResourceManager.GetString("BoQXLS_Description", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_Document() As String
            Get
                Return ResourceManager.GetString("BoQXLS_Document", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_Estimate() As String
            Get
                Return ResourceManager.GetString("BoQXLS_Estimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_GrandTotal() As String
            Get
                Return ResourceManager.GetString("BoQXLS_GrandTotal", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_HasWBSVariables() As String
            Get
                Return ResourceManager.GetString("BoQXLS_HasWBSVariables", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_Incidence() As String
            Get
                Return ResourceManager.GetString("BoQXLS_Incidence", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_Item() As String
            Get
                Return ResourceManager.GetString("BoQXLS_Item", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_MarketCoefficient() As String
            Get
                Return ResourceManager.GetString("BoQXLS_MarketCoefficient", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_MergeID() As String
            Get
                Return ResourceManager.GetString("BoQXLS_MergeID", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_MergingDate() As String
            Get
                Return ResourceManager.GetString("BoQXLS_MergingDate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_MergingVersion() As String
            Get
                Return ResourceManager.GetString("BoQXLS_MergingVersion", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_Owner() As String
            Get
                Return ResourceManager.GetString("BoQXLS_Owner", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_PerUnit() As String
            Get
                Return ResourceManager.GetString("BoQXLS_PerUnit", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_Progress() As String
            Get
                Return ResourceManager.GetString("BoQXLS_Progress", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_Quantity() As String
            Get
                Return ResourceManager.GetString("BoQXLS_Quantity", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_ResultingFactor() As String
            Get
                Return ResourceManager.GetString("BoQXLS_ResultingFactor", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_SellingPrice() As String
            Get
                Return ResourceManager.GetString("BoQXLS_SellingPrice", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_SellingPriceBeforeCoeff() As String
            Get
                Return ResourceManager.GetString("BoQXLS_SellingPriceBeforeCoeff", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_SourceFile() As String
            Get
                Return ResourceManager.GetString("BoQXLS_SourceFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_TopDown() As String
            Get
                Return ResourceManager.GetString("BoQXLS_TopDown", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_TopDownCostOfLabor() As String
            Get
                Return ResourceManager.GetString("BoQXLS_TopDownCostOfLabor", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_TopDownCostOfNonLabor() As String
            Get
                Return ResourceManager.GetString("BoQXLS_TopDownCostOfNonLabor", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_TopDownHours() As String
            Get
                Return ResourceManager.GetString("BoQXLS_TopDownHours", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_TopDownTotalCost() As String
            Get
                Return ResourceManager.GetString("BoQXLS_TopDownTotalCost", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_Total() As String
            Get
                Return ResourceManager.GetString("BoQXLS_Total", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_Unit() As String
            Get
                Return ResourceManager.GetString("BoQXLS_Unit", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_VariablesWorkbook() As String
            Get
                Return ResourceManager.GetString("BoQXLS_VariablesWorkbook", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_VAT() As String
            Get
                Return ResourceManager.GetString("BoQXLS_VAT", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQXLS_Workbook() As String
            Get
                Return ResourceManager.GetString("BoQXLS_Workbook", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BorderBottom() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BorderBottom", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property BorderCross1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BorderCross1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property BorderCross2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BorderCross2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property BorderInsideHorizontal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BorderInsideHorizontal", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property BorderInsideVertical() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BorderInsideVertical", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property BorderLeft() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BorderLeft", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property BorderRight() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BorderRight", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property BorderTop() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BorderTop", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property BottomPages() As String
            Get
                Return ResourceManager.GetString("BottomPages", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BranchesOnly() As String
            Get
                Return ResourceManager.GetString("BranchesOnly", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BranchWouldBecomeOrphan() As String
            Get
                Return ResourceManager.GetString("BranchWouldBecomeOrphan", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BreakdownExtraDimension() As String
            Get
                Return ResourceManager.GetString("BreakdownExtraDimension", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BreakdownSheetsCannotBeHidden() As String
            Get
                Return ResourceManager.GetString("BreakdownSheetsCannotBeHidden", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BreakdownWithNativeCurrency1() As String
            Get
                Return ResourceManager.GetString("BreakdownWithNativeCurrency1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BreakdownWithNativeCurrency2() As String
            Get
                Return ResourceManager.GetString("BreakdownWithNativeCurrency2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BuildingPage() As String
            Get
                Return ResourceManager.GetString("BuildingPage", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BuildingPDFFile() As String
            Get
                Return ResourceManager.GetString("BuildingPDFFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BuildTree() As String
            Get
                Return ResourceManager.GetString("BuildTree", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Button() As String
            Get
                Return ResourceManager.GetString("Button", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BUTTON_BROWSE() As String
            Get
                Return ResourceManager.GetString("BUTTON_BROWSE", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property button_buildin_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("button_buildin_16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property BUTTON_CANCEL() As String
            Get
                Return ResourceManager.GetString("BUTTON_CANCEL", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BUTTON_DELETE() As String
            Get
                Return ResourceManager.GetString("BUTTON_DELETE", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BUTTON_OK() As String
            Get
                Return ResourceManager.GetString("BUTTON_OK", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ButtonFunction() As String
            Get
                Return ResourceManager.GetString("ButtonFunction", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ButtonWithFunction() As String
            Get
                Return ResourceManager.GetString("ButtonWithFunction", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CalcModeUnknown() As String
            Get
                Return ResourceManager.GetString("CalcModeUnknown", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CalculateAfterEditingInMinutes() As String
            Get
                Return ResourceManager.GetString("CalculateAfterEditingInMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CalculateAfterInsertDeleteRowsInMinutes() As String
            Get
                Return ResourceManager.GetString("CalculateAfterInsertDeleteRowsInMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CalculateAllAfterEveryChange() As String
            Get
                Return ResourceManager.GetString("CalculateAllAfterEveryChange", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CalculatedFactors() As String
            Get
                Return ResourceManager.GetString("CalculatedFactors", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CalculationMismatch() As String
            Get
                Return ResourceManager.GetString("CalculationMismatch", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CalculationMode() As String
            Get
                Return ResourceManager.GetString("CalculationMode", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CalculationProblemsOnFreeze() As String
            Get
                Return ResourceManager.GetString("CalculationProblemsOnFreeze", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CandidateNotAllowed() As String
            Get
                Return ResourceManager.GetString("CandidateNotAllowed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Cannot_Create_File() As String
            Get
                Return ResourceManager.GetString("Cannot_Create_File", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Cannot_paste_the_name() As String
            Get
                Return ResourceManager.GetString("Cannot_paste_the_name", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotAccessFile() As String
            Get
                Return ResourceManager.GetString("CannotAccessFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotAccessFile2() As String
            Get
                Return ResourceManager.GetString("CannotAccessFile2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotAccessInRowDoc() As String
            Get
                Return ResourceManager.GetString("CannotAccessInRowDoc", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotAdaptColumns() As String
            Get
                Return ResourceManager.GetString("CannotAdaptColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotAdaptShowHideBookmarks() As String
            Get
                Return ResourceManager.GetString("CannotAdaptShowHideBookmarks", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotBreakLinkForSetsExceedingMaxDepth() As String
            Get
                Return ResourceManager.GetString("CannotBreakLinkForSetsExceedingMaxDepth", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotChangeAtSameTime() As String
            Get
                Return ResourceManager.GetString("CannotChangeAtSameTime", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotClearCells() As String
            Get
                Return ResourceManager.GetString("CannotClearCells", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotClearEntireColumn() As String
            Get
                Return ResourceManager.GetString("CannotClearEntireColumn", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotClearTempDir() As String
            Get
                Return ResourceManager.GetString("CannotClearTempDir", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCloneInconsistentSet() As String
            Get
                Return ResourceManager.GetString("CannotCloneInconsistentSet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCloneSetWhichIsEdited() As String
            Get
                Return ResourceManager.GetString("CannotCloneSetWhichIsEdited", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCloseDialogWithInvalidReferences() As String
            Get
                Return ResourceManager.GetString("CannotCloseDialogWithInvalidReferences", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCollapseBranches() As String
            Get
                Return ResourceManager.GetString("CannotCollapseBranches", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCompressThisToThat() As String
            Get
                Return ResourceManager.GetString("CannotCompressThisToThat", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotConnect() As String
            Get
                Return ResourceManager.GetString("CannotConnect", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotConnectProMoDbase() As String
            Get
                Return ResourceManager.GetString("CannotConnectProMoDbase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotConnectQDVManagementDbase() As String
            Get
                Return ResourceManager.GetString("CannotConnectQDVManagementDbase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCopy() As String
            Get
                Return ResourceManager.GetString("CannotCopy", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCopyBecauseSource() As String
            Get
                Return ResourceManager.GetString("CannotCopyBecauseSource", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCopyBecauseTarget() As String
            Get
                Return ResourceManager.GetString("CannotCopyBecauseTarget", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCopyCells() As String
            Get
                Return ResourceManager.GetString("CannotCopyCells", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCopyDifferentExtension() As String
            Get
                Return ResourceManager.GetString("CannotCopyDifferentExtension", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCopyDownInAreaFromBase() As String
            Get
                Return ResourceManager.GetString("CannotCopyDownInAreaFromBase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCopyFileTo() As String
            Get
                Return ResourceManager.GetString("CannotCopyFileTo", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCopyNonJuxtaosedCells() As String
            Get
                Return ResourceManager.GetString("CannotCopyNonJuxtaosedCells", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCopySampleFile() As String
            Get
                Return ResourceManager.GetString("CannotCopySampleFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCopyThisToThat() As String
            Get
                Return ResourceManager.GetString("CannotCopyThisToThat", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCopyToTarget() As String
            Get
                Return ResourceManager.GetString("CannotCopyToTarget", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCreateBOQ() As String
            Get
                Return ResourceManager.GetString("CannotCreateBOQ", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCreateCostsAreWrong() As String
            Get
                Return ResourceManager.GetString("CannotCreateCostsAreWrong", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCreateCurrentMinute() As String
            Get
                Return ResourceManager.GetString("CannotCreateCurrentMinute", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCreateFile() As String
            Get
                Return ResourceManager.GetString("CannotCreateFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCreateGLVWorkbook() As String
            Get
                Return ResourceManager.GetString("CannotCreateGLVWorkbook", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCreateMacroFile() As String
            Get
                Return ResourceManager.GetString("CannotCreateMacroFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCreateMinutesWorkbook() As String
            Get
                Return ResourceManager.GetString("CannotCreateMinutesWorkbook", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCreateMoreThanMaxConditionalRules() As String
            Get
                Return ResourceManager.GetString("CannotCreateMoreThanMaxConditionalRules", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCreateNomenclatures() As String
            Get
                Return ResourceManager.GetString("CannotCreateNomenclatures", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCreateOverheadWorkbook() As String
            Get
                Return ResourceManager.GetString("CannotCreateOverheadWorkbook", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCreateProfileReport() As String
            Get
                Return ResourceManager.GetString("CannotCreateProfileReport", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCreateReport() As String
            Get
                Return ResourceManager.GetString("CannotCreateReport", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCreateSellingPricesAreWrong() As String
            Get
                Return ResourceManager.GetString("CannotCreateSellingPricesAreWrong", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCreateTemporaryDirectory() As String
            Get
                Return ResourceManager.GetString("CannotCreateTemporaryDirectory", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCreateWBS() As String
            Get
                Return ResourceManager.GetString("CannotCreateWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCustomizeOverhead() As String
            Get
                Return ResourceManager.GetString("CannotCustomizeOverhead", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotCustomizeOverheadTitle() As String
            Get
                Return ResourceManager.GetString("CannotCustomizeOverheadTitle", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotDefineWBSVariablesHere() As String
            Get
                Return ResourceManager.GetString("CannotDefineWBSVariablesHere", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotDeleteArticleOrDataSheet() As String
            Get
                Return ResourceManager.GetString("CannotDeleteArticleOrDataSheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotDeleteCurrencyOfEstimateRow() As String
            Get
                Return ResourceManager.GetString("CannotDeleteCurrencyOfEstimateRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotDeleteFile() As String
            Get
                Return ResourceManager.GetString("CannotDeleteFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotDeleteFile0() As String
            Get
                Return ResourceManager.GetString("CannotDeleteFile0", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotDeleteFirstColumn() As String
            Get
                Return ResourceManager.GetString("CannotDeleteFirstColumn", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotDeleteFolder() As String
            Get
                Return ResourceManager.GetString("CannotDeleteFolder", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotDeleteInEstimate() As String
            Get
                Return ResourceManager.GetString("CannotDeleteInEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotDeleteMacro() As String
            Get
                Return ResourceManager.GetString("CannotDeleteMacro", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotDeleteRows() As String
            Get
                Return ResourceManager.GetString("CannotDeleteRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotDeleteSpecifiedFile() As String
            Get
                Return ResourceManager.GetString("CannotDeleteSpecifiedFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotDeleteThisfile() As String
            Get
                Return ResourceManager.GetString("CannotDeleteThisfile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotDeleteWorkbook() As String
            Get
                Return ResourceManager.GetString("CannotDeleteWorkbook", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotDisplayAllRowsSorted() As String
            Get
                Return ResourceManager.GetString("CannotDisplayAllRowsSorted", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotDoActionBecauseCircularReference() As String
            Get
                Return ResourceManager.GetString("CannotDoActionBecauseCircularReference", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotDuplicateFile() As String
            Get
                Return ResourceManager.GetString("CannotDuplicateFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotEditLocalVarsForNotOwnedBranches() As String
            Get
                Return ResourceManager.GetString("CannotEditLocalVarsForNotOwnedBranches", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotEditMacroInQdv() As String
            Get
                Return ResourceManager.GetString("CannotEditMacroInQdv", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotEditNowOwnedLocalVars() As String
            Get
                Return ResourceManager.GetString("CannotEditNowOwnedLocalVars", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotEditSelectionInAreaFromBase() As String
            Get
                Return ResourceManager.GetString("CannotEditSelectionInAreaFromBase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotEditWBSVariablesWorkbooks() As String
            Get
                Return ResourceManager.GetString("CannotEditWBSVariablesWorkbooks", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotEvaluate() As String
            Get
                Return ResourceManager.GetString("CannotEvaluate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotExpandThisToThat() As String
            Get
                Return ResourceManager.GetString("CannotExpandThisToThat", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotExportFromOutsideMV() As String
            Get
                Return ResourceManager.GetString("CannotExportFromOutsideMV", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotExportPlanner() As String
            Get
                Return ResourceManager.GetString("CannotExportPlanner", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotExportProtectedDb() As String
            Get
                Return ResourceManager.GetString("CannotExportProtectedDb", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotExportWBS() As String
            Get
                Return ResourceManager.GetString("CannotExportWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotFind() As String
            Get
                Return ResourceManager.GetString("CannotFind", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotFindArticleInEstimate() As String
            Get
                Return ResourceManager.GetString("CannotFindArticleInEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotFindCurrencySheet() As String
            Get
                Return ResourceManager.GetString("CannotFindCurrencySheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotFindDocument() As String
            Get
                Return ResourceManager.GetString("CannotFindDocument", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotFindExcelMacro() As String
            Get
                Return ResourceManager.GetString("CannotFindExcelMacro", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotFindFile() As String
            Get
                Return ResourceManager.GetString("CannotFindFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotFindManagementModule() As String
            Get
                Return ResourceManager.GetString("CannotFindManagementModule", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotFindProjectPlanner() As String
            Get
                Return ResourceManager.GetString("CannotFindProjectPlanner", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotFindRequestedSheet() As String
            Get
                Return ResourceManager.GetString("CannotFindRequestedSheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotFindTimeFrame() As String
            Get
                Return ResourceManager.GetString("CannotFindTimeFrame", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotFindVariableToFocusOn() As String
            Get
                Return ResourceManager.GetString("CannotFindVariableToFocusOn", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotGetBookmarkOnSelectedRow() As String
            Get
                Return ResourceManager.GetString("CannotGetBookmarkOnSelectedRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotHideOutsideVisibleArea() As String
            Get
                Return ResourceManager.GetString("CannotHideOutsideVisibleArea", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotImplementNonExcelFormulas() As String
            Get
                Return ResourceManager.GetString("CannotImplementNonExcelFormulas", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotImportFromColumnX() As String
            Get
                Return ResourceManager.GetString("CannotImportFromColumnX", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotImportFromUser() As String
            Get
                Return ResourceManager.GetString("CannotImportFromUser", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotImportHere() As String
            Get
                Return ResourceManager.GetString("CannotImportHere", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotImportSet() As String
            Get
                Return ResourceManager.GetString("CannotImportSet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotImportToSelectedColumn() As String
            Get
                Return ResourceManager.GetString("CannotImportToSelectedColumn", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotImportValues() As String
            Get
                Return ResourceManager.GetString("CannotImportValues", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotIncreaseSetDepthBecauseMaxReached() As String
            Get
                Return ResourceManager.GetString("CannotIncreaseSetDepthBecauseMaxReached", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotInsert100Rows() As String
            Get
                Return ResourceManager.GetString("CannotInsert100Rows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotInsertBecauseCircularReference() As String
            Get
                Return ResourceManager.GetString("CannotInsertBecauseCircularReference", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotInsertBecauseSetDepthToDeep() As String
            Get
                Return ResourceManager.GetString("CannotInsertBecauseSetDepthToDeep", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotInsertCashCurve() As String
            Get
                Return ResourceManager.GetString("CannotInsertCashCurve", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotInsertColumnInsideHeader() As String
            Get
                Return ResourceManager.GetString("CannotInsertColumnInsideHeader", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotInsertDocument() As String
            Get
                Return ResourceManager.GetString("CannotInsertDocument", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotInsertFormulasWhenFormulaForQuantityColumn() As String
            Get
                Return ResourceManager.GetString("CannotInsertFormulasWhenFormulaForQuantityColumn", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotInsertFreeFields() As String
            Get
                Return ResourceManager.GetString("CannotInsertFreeFields", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotInsertInSelectedArea() As String
            Get
                Return ResourceManager.GetString("CannotInsertInSelectedArea", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotInsertRowsAfterTotalRow() As String
            Get
                Return ResourceManager.GetString("CannotInsertRowsAfterTotalRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotLinkToOwnTask() As String
            Get
                Return ResourceManager.GetString("CannotLinkToOwnTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotLockOrUnLockCellsInArticleSheet() As String
            Get
                Return ResourceManager.GetString("CannotLockOrUnLockCellsInArticleSheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotMerge() As String
            Get
                Return ResourceManager.GetString("CannotMerge", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotModifyVariables() As String
            Get
                Return ResourceManager.GetString("CannotModifyVariables", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotMoveArticleOrDataSheet() As String
            Get
                Return ResourceManager.GetString("CannotMoveArticleOrDataSheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotMoveRowsToBase() As String
            Get
                Return ResourceManager.GetString("CannotMoveRowsToBase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotNonTrasnparentFromNonTransparent() As String
            Get
                Return ResourceManager.GetString("CannotNonTrasnparentFromNonTransparent", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotNonTrasnparentFromNonTransparentTitle() As String
            Get
                Return ResourceManager.GetString("CannotNonTrasnparentFromNonTransparentTitle", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotOpenDatabaseConnection() As String
            Get
                Return ResourceManager.GetString("CannotOpenDatabaseConnection", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotOpenExcel() As String
            Get
                Return ResourceManager.GetString("CannotOpenExcel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotOpenFile() As String
            Get
                Return ResourceManager.GetString("CannotOpenFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotOpenFromExcel() As String
            Get
                Return ResourceManager.GetString("CannotOpenFromExcel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotOpenInEditMode() As String
            Get
                Return ResourceManager.GetString("CannotOpenInEditMode", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotOpenMacroSettings() As String
            Get
                Return ResourceManager.GetString("CannotOpenMacroSettings", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotOpenPassword() As String
            Get
                Return ResourceManager.GetString("CannotOpenPassword", resourceCulture)
            End Get
        End Property

    End Module
End Namespace
