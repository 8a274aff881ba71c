Option Strict On
Option Explicit On


Namespace My.Resources

    Partial Public Module Resources

        Public ReadOnly Property CannotOpenReferredDatabase() As String
            Get
                Return ResourceManager.GetString("CannotOpenReferredDatabase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotOpenWorkbook() As String
            Get
                Return ResourceManager.GetString("CannotOpenWorkbook", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotPaseDataFromExcel() As String
            Get
                Return ResourceManager.GetString("CannotPaseDataFromExcel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotPasteOnMultipleCellsFromBase() As String
            Get
                Return ResourceManager.GetString("CannotPasteOnMultipleCellsFromBase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotPasteToLockedCells() As String
            Get
                Return ResourceManager.GetString("CannotPasteToLockedCells", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotPasteToNonJuxtaosedCells() As String
            Get
                Return ResourceManager.GetString("CannotPasteToNonJuxtaosedCells", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotPasteToSelectedColumns() As String
            Get
                Return ResourceManager.GetString("CannotPasteToSelectedColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotPastToSelectedCells() As String
            Get
                Return ResourceManager.GetString("CannotPastToSelectedCells", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotPushDatabaseToDatabase() As String
            Get
                Return ResourceManager.GetString("CannotPushDatabaseToDatabase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotPushOverheadMinuteToDatabase() As String
            Get
                Return ResourceManager.GetString("CannotPushOverheadMinuteToDatabase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotReachGlobalVariableFromQDVBrowser() As String
            Get
                Return ResourceManager.GetString("CannotReachGlobalVariableFromQDVBrowser", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotReachGoal() As String
            Get
                Return ResourceManager.GetString("CannotReachGoal", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotReachPlannerTabInThisContext() As String
            Get
                Return ResourceManager.GetString("CannotReachPlannerTabInThisContext", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotReachWBSTaskFromQDVBrowser() As String
            Get
                Return ResourceManager.GetString("CannotReachWBSTaskFromQDVBrowser", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotReadBookmark() As String
            Get
                Return ResourceManager.GetString("CannotReadBookmark", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotReadDocument() As String
            Get
                Return ResourceManager.GetString("CannotReadDocument", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotReadDocumentError() As String
            Get
                Return ResourceManager.GetString("CannotReadDocumentError", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotReadFrom() As String
            Get
                Return ResourceManager.GetString("CannotReadFrom", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotReadFromSource() As String
            Get
                Return ResourceManager.GetString("CannotReadFromSource", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotReadFromSourceColumn() As String
            Get
                Return ResourceManager.GetString("CannotReadFromSourceColumn", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotRecordTPMap() As String
            Get
                Return ResourceManager.GetString("CannotRecordTPMap", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotRefresh() As String
            Get
                Return ResourceManager.GetString("CannotRefresh", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotRemFile() As String
            Get
                Return ResourceManager.GetString("CannotRemFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotRemoveLastColumn() As String
            Get
                Return ResourceManager.GetString("CannotRemoveLastColumn", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotRemoveMainBranch() As String
            Get
                Return ResourceManager.GetString("CannotRemoveMainBranch", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotRemovePasswords() As String
            Get
                Return ResourceManager.GetString("CannotRemovePasswords", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotRemoveVariables() As String
            Get
                Return ResourceManager.GetString("CannotRemoveVariables", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotReplaceCell() As String
            Get
                Return ResourceManager.GetString("CannotReplaceCell", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotReProtect() As String
            Get
                Return ResourceManager.GetString("CannotReProtect", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotRollbackOperation() As String
            Get
                Return ResourceManager.GetString("CannotRollbackOperation", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotRunMacro() As String
            Get
                Return ResourceManager.GetString("CannotRunMacro", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotSaveScenariosToEstimate() As String
            Get
                Return ResourceManager.GetString("CannotSaveScenariosToEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotSaveTo() As String
            Get
                Return ResourceManager.GetString("CannotSaveTo", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotSaveToOldFormat() As String
            Get
                Return ResourceManager.GetString("CannotSaveToOldFormat", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotSaveWorkbook() As String
            Get
                Return ResourceManager.GetString("CannotSaveWorkbook", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotSelectPlannerTaskFromQDVBrowser() As String
            Get
                Return ResourceManager.GetString("CannotSelectPlannerTaskFromQDVBrowser", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotSetByTotalWhenQty0() As String
            Get
                Return ResourceManager.GetString("CannotSetByTotalWhenQty0", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotSetMoreThan10Dbases() As String
            Get
                Return ResourceManager.GetString("CannotSetMoreThan10Dbases", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotSetRateToMaster() As String
            Get
                Return ResourceManager.GetString("CannotSetRateToMaster", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotStoreBookmark() As String
            Get
                Return ResourceManager.GetString("CannotStoreBookmark", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotTestThisDatabase() As String
            Get
                Return ResourceManager.GetString("CannotTestThisDatabase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotUnlockBecauseCalcErrors() As String
            Get
                Return ResourceManager.GetString("CannotUnlockBecauseCalcErrors", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotUnlockBecauseGlobalVar() As String
            Get
                Return ResourceManager.GetString("CannotUnlockBecauseGlobalVar", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotUnlockBecauseGlobalVars() As String
            Get
                Return ResourceManager.GetString("CannotUnlockBecauseGlobalVars", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotUnlockBecauseNoSync() As String
            Get
                Return ResourceManager.GetString("CannotUnlockBecauseNoSync", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotUnlockBecauseSignatures() As String
            Get
                Return ResourceManager.GetString("CannotUnlockBecauseSignatures", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotUpdateNonExistingArticle() As String
            Get
                Return ResourceManager.GetString("CannotUpdateNonExistingArticle", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotUseExcelToExport() As String
            Get
                Return ResourceManager.GetString("CannotUseExcelToExport", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotUseFieldManager() As String
            Get
                Return ResourceManager.GetString("CannotUseFieldManager", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotUseScenariosInThisContext() As String
            Get
                Return ResourceManager.GetString("CannotUseScenariosInThisContext", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotWriteToLocalMachine() As String
            Get
                Return ResourceManager.GetString("CannotWriteToLocalMachine", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotWriteToNativeSheets() As String
            Get
                Return ResourceManager.GetString("CannotWriteToNativeSheets", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CannotWriteToTarget() As String
            Get
                Return ResourceManager.GetString("CannotWriteToTarget", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CanOnlyImportToAFreeColumn() As String
            Get
                Return ResourceManager.GetString("CanOnlyImportToAFreeColumn", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CanotCopyBecauseCombination() As String
            Get
                Return ResourceManager.GetString("CanotCopyBecauseCombination", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CantFindBmk() As String
            Get
                Return ResourceManager.GetString("CantFindBmk", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CantManageInsertBMK() As String
            Get
                Return ResourceManager.GetString("CantManageInsertBMK", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CantManageShowHide() As String
            Get
                Return ResourceManager.GetString("CantManageShowHide", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CashCurveAlreadyExists() As String
            Get
                Return ResourceManager.GetString("CashCurveAlreadyExists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CashIsDamaged() As String
            Get
                Return ResourceManager.GetString("CashIsDamaged", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property cell_delete_16x16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("cell_delete_16x16", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Public ReadOnly Property cell_insert_16x16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("cell_insert_16x16", resourceCulture)
                Return CType(obj, System.Drawing.Icon)
            End Get
        End Property

        Public ReadOnly Property CellCannotBeDisplayed() As String
            Get
                Return ResourceManager.GetString("CellCannotBeDisplayed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CellHasNoMeaningAtTopOfASet() As String
            Get
                Return ResourceManager.GetString("CellHasNoMeaningAtTopOfASet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CellHasNoMeaningForARowOutsideASet() As String
            Get
                Return ResourceManager.GetString("CellHasNoMeaningForARowOutsideASet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CellHasNoMeaningForRowsOutsideSet() As String
            Get
                Return ResourceManager.GetString("CellHasNoMeaningForRowsOutsideSet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CellHasNoMeaningWhenThrougputHasNoValue() As String
            Get
                Return ResourceManager.GetString("CellHasNoMeaningWhenThrougputHasNoValue", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CellIsNoLongerAvailable() As String
            Get
                Return ResourceManager.GetString("CellIsNoLongerAvailable", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CellwNumberOfPeriods() As String
            Get
                Return ResourceManager.GetString("CellwNumberOfPeriods", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CellWStartDate() As String
            Get
                Return ResourceManager.GetString("CellWStartDate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CentralizedStorage() As String
            Get
                Return ResourceManager.GetString("CentralizedStorage", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CentralizedStorageNo() As String
            Get
                Return ResourceManager.GetString("CentralizedStorageNo", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CentralizedStorageYes() As String
            Get
                Return ResourceManager.GetString("CentralizedStorageYes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ChangeDone() As String
            Get
                Return ResourceManager.GetString("ChangeDone", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ChangedSets() As String
            Get
                Return ResourceManager.GetString("ChangedSets", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ChangedSheets() As String
            Get
                Return ResourceManager.GetString("ChangedSheets", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ChangingCellMustBeAValidCell() As String
            Get
                Return ResourceManager.GetString("ChangingCellMustBeAValidCell", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ChangingMustBeOneCellOnly() As String
            Get
                Return ResourceManager.GetString("ChangingMustBeOneCellOnly", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Chart() As String
            Get
                Return ResourceManager.GetString("Chart", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ChartExplorer() As String
            Get
                Return ResourceManager.GetString("ChartExplorer", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CheckBox() As String
            Get
                Return ResourceManager.GetString("CheckBox", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CheckFirstInEstimate() As String
            Get
                Return ResourceManager.GetString("CheckFirstInEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CheckForSumOfGroups() As String
            Get
                Return ResourceManager.GetString("CheckForSumOfGroups", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CheckIfFileIsNotInUse() As String
            Get
                Return ResourceManager.GetString("CheckIfFileIsNotInUse", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CheckValueBlankRowHeight() As String
            Get
                Return ResourceManager.GetString("CheckValueBlankRowHeight", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ChildEstimateInvalid() As String
            Get
                Return ResourceManager.GetString("ChildEstimateInvalid", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ChildEstimateIsLocked() As String
            Get
                Return ResourceManager.GetString("ChildEstimateIsLocked", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ChildEstimateMustBeCalculatedBeforeImport() As String
            Get
                Return ResourceManager.GetString("ChildEstimateMustBeCalculatedBeforeImport", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ChildEstimatesHaveBeenCreated() As String
            Get
                Return ResourceManager.GetString("ChildEstimatesHaveBeenCreated", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ChildIsNotRegistered() As String
            Get
                Return ResourceManager.GetString("ChildIsNotRegistered", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ChildsCannotBeCreated() As String
            Get
                Return ResourceManager.GetString("ChildsCannotBeCreated", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ChildSetsDoNotHaveTransferInputFields() As String
            Get
                Return ResourceManager.GetString("ChildSetsDoNotHaveTransferInputFields", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CircularReferencesInDB() As String
            Get
                Return ResourceManager.GetString("CircularReferencesInDB", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CircularReferenceWithinSets() As String
            Get
                Return ResourceManager.GetString("CircularReferenceWithinSets", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Clear() As String
            Get
                Return ResourceManager.GetString("Clear", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property clear_cells_content_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("clear_cells_content_16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property ClearAlsoFormats() As String
            Get
                Return ResourceManager.GetString("ClearAlsoFormats", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ClearAreaComment() As String
            Get
                Return ResourceManager.GetString("ClearAreaComment", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ClearPath() As String
            Get
                Return ResourceManager.GetString("ClearPath", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ClearProfileList() As String
            Get
                Return ResourceManager.GetString("ClearProfileList", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ClearValues() As String
            Get
                Return ResourceManager.GetString("ClearValues", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Close() As String
            Get
                Return ResourceManager.GetString("Close", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CloseComment() As String
            Get
                Return ResourceManager.GetString("CloseComment", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property COCAndAutomaticCompensation() As String
            Get
                Return ResourceManager.GetString("COCAndAutomaticCompensation", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property COCAndForcedPrices() As String
            Get
                Return ResourceManager.GetString("COCAndForcedPrices", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property COCAndLinkedTasks() As String
            Get
                Return ResourceManager.GetString("COCAndLinkedTasks", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property COCAndTargetHandling() As String
            Get
                Return ResourceManager.GetString("COCAndTargetHandling", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Code() As String
            Get
                Return ResourceManager.GetString("Code", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CoefficientsMustBeNumeric() As String
            Get
                Return ResourceManager.GetString("CoefficientsMustBeNumeric", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CollapsingNotAllowedWhenFindOpen() As String
            Get
                Return ResourceManager.GetString("CollapsingNotAllowedWhenFindOpen", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Color() As String
            Get
                Return ResourceManager.GetString("Color", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ColorIsTakenFromHeaderRow() As String
            Get
                Return ResourceManager.GetString("ColorIsTakenFromHeaderRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Column_NewFreeColumn() As String
            Get
                Return ResourceManager.GetString("Column_NewFreeColumn", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ColumnAlreadyExists() As String
            Get
                Return ResourceManager.GetString("ColumnAlreadyExists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ColumnHasBeenCopied() As String
            Get
                Return ResourceManager.GetString("ColumnHasBeenCopied", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ColumnHasValues() As String
            Get
                Return ResourceManager.GetString("ColumnHasValues", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ColumnIdDoesNotLongerExist() As String
            Get
                Return ResourceManager.GetString("ColumnIdDoesNotLongerExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ColumnIdentifierCannotBeEmpty() As String
            Get
                Return ResourceManager.GetString("ColumnIdentifierCannotBeEmpty", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ColumnIdentifierMustBeUnique() As String
            Get
                Return ResourceManager.GetString("ColumnIdentifierMustBeUnique", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ColumnIDNotValid() As String
            Get
                Return ResourceManager.GetString("ColumnIDNotValid", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ColumnIsMissing() As String
            Get
                Return ResourceManager.GetString("ColumnIsMissing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ColumnLayouts() As String
            Get
                Return ResourceManager.GetString("ColumnLayouts", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Columns() As String
            Get
                Return ResourceManager.GetString("Columns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ColumnsOutsideBoundaries() As String
            Get
                Return ResourceManager.GetString("ColumnsOutsideBoundaries", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ColumnWidth_ColumnWidth() As String
            Get
                Return ResourceManager.GetString("ColumnWidth_ColumnWidth", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ColumnWidth_Drag() As String
            Get
                Return ResourceManager.GetString("ColumnWidth_Drag", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ColumnWidth_DragText() As String
            Get
                Return ResourceManager.GetString("ColumnWidth_DragText", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ColumnWidth_Msg_MinimumWidth() As String
            Get
                Return ResourceManager.GetString("ColumnWidth_Msg_MinimumWidth", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ColumnWidthsCouldNotBeApplied() As String
            Get
                Return ResourceManager.GetString("ColumnWidthsCouldNotBeApplied", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ComboBox() As String
            Get
                Return ResourceManager.GetString("ComboBox", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CommandLineNotValid() As String
            Get
                Return ResourceManager.GetString("CommandLineNotValid", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Comment() As String
            Get
                Return ResourceManager.GetString("Comment", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CommentRemovedFromQtyColumn() As String
            Get
                Return ResourceManager.GetString("CommentRemovedFromQtyColumn", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CompactDatabase() As String
            Get
                Return ResourceManager.GetString("CompactDatabase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CompatibleWithVersion7_11() As String
            Get
                Return ResourceManager.GetString("CompatibleWithVersion7_11", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CompensateImmediatelyInWBS() As String
            Get
                Return ResourceManager.GetString("CompensateImmediatelyInWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CompiledAssemblyCouldntBeFound() As String
            Get
                Return ResourceManager.GetString("CompiledAssemblyCouldntBeFound", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CompleteDatabase() As String
            Get
                Return ResourceManager.GetString("CompleteDatabase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ComputeAll() As String
            Get
                Return ResourceManager.GetString("ComputeAll", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ComputeCosts() As String
            Get
                Return ResourceManager.GetString("ComputeCosts", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property CondensedWBS() As String
            Get
                Return ResourceManager.GetString("CondensedWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ConditionalFormatting() As String
            Get
                Return ResourceManager.GetString("ConditionalFormatting", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ConditionalRuleWithNr() As String
            Get
                Return ResourceManager.GetString("ConditionalRuleWithNr", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ConfiguredPathDoesNotExist() As String
            Get
                Return ResourceManager.GetString("ConfiguredPathDoesNotExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Confirm() As String
            Get
                Return ResourceManager.GetString("Confirm", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ConfirmNewPassword() As String
            Get
                Return ResourceManager.GetString("ConfirmNewPassword", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ConfirmPassword() As String
            Get
                Return ResourceManager.GetString("ConfirmPassword", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ConfirmRemoveDerogations() As String
            Get
                Return ResourceManager.GetString("ConfirmRemoveDerogations", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ConfirmRemoveTasksAndBranches() As String
            Get
                Return ResourceManager.GetString("ConfirmRemoveTasksAndBranches", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ConfirmYourChoice() As String
            Get
                Return ResourceManager.GetString("ConfirmYourChoice", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ConnectionTestWasSuccessFul() As String
            Get
                Return ResourceManager.GetString("ConnectionTestWasSuccessFul", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ConnectionToPMNotPossible() As String
            Get
                Return ResourceManager.GetString("ConnectionToPMNotPossible", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ConnectionToProjectNotPossible() As String
            Get
                Return ResourceManager.GetString("ConnectionToProjectNotPossible", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContainsNoReference() As String
            Get
                Return ResourceManager.GetString("ContainsNoReference", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContentAlreadyPushed() As String
            Get
                Return ResourceManager.GetString("ContentAlreadyPushed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContentComesFromBase() As String
            Get
                Return ResourceManager.GetString("ContentComesFromBase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContentsNotAllowedForSharedEstimates() As String
            Get
                Return ResourceManager.GetString("ContentsNotAllowedForSharedEstimates", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_CollapseAllBranches() As String
            Get
                Return ResourceManager.GetString("ContextMenu_CollapseAllBranches", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_ColumnWidth() As String
            Get
                Return ResourceManager.GetString("ContextMenu_ColumnWidth", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_CopyCell() As String
            Get
                Return ResourceManager.GetString("ContextMenu_CopyCell", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_CopyDown() As String
            Get
                Return ResourceManager.GetString("ContextMenu_CopyDown", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_CopyFirstRow() As String
            Get
                Return ResourceManager.GetString("ContextMenu_CopyFirstRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_CopyRows() As String
            Get
                Return ResourceManager.GetString("ContextMenu_CopyRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_CopyTask() As String
            Get
                Return ResourceManager.GetString("ContextMenu_CopyTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_CopyTasks() As String
            Get
                Return ResourceManager.GetString("ContextMenu_CopyTasks", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_CutColumns() As String
            Get
                Return ResourceManager.GetString("ContextMenu_CutColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_CutRows() As String
            Get
                Return ResourceManager.GetString("ContextMenu_CutRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_CutTask() As String
            Get
                Return ResourceManager.GetString("ContextMenu_CutTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_CutTasks() As String
            Get
                Return ResourceManager.GetString("ContextMenu_CutTasks", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_DataHandling() As String
            Get
                Return ResourceManager.GetString("ContextMenu_DataHandling", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_DecreaseDepth() As String
            Get
                Return ResourceManager.GetString("ContextMenu_DecreaseDepth", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_DefaultColumns() As String
            Get
                Return ResourceManager.GetString("ContextMenu_DefaultColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_DeleteSelectedFields() As String
            Get
                Return ResourceManager.GetString("ContextMenu_DeleteSelectedFields", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_DeleteTaskOrGroup() As String
            Get
                Return ResourceManager.GetString("ContextMenu_DeleteTaskOrGroup", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_DeleteUserSheet() As String
            Get
                Return ResourceManager.GetString("ContextMenu_DeleteUserSheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_EditTask() As String
            Get
                Return ResourceManager.GetString("ContextMenu_EditTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_ExpandAllBranches() As String
            Get
                Return ResourceManager.GetString("ContextMenu_ExpandAllBranches", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_Find() As String
            Get
                Return ResourceManager.GetString("ContextMenu_Find", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_FindCurrentRow() As String
            Get
                Return ResourceManager.GetString("ContextMenu_FindCurrentRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_FindNext() As String
            Get
                Return ResourceManager.GetString("ContextMenu_FindNext", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_GetNumberOfRows() As String
            Get
                Return ResourceManager.GetString("ContextMenu_GetNumberOfRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_GroupRows() As String
            Get
                Return ResourceManager.GetString("ContextMenu_GroupRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_HideColumns() As String
            Get
                Return ResourceManager.GetString("ContextMenu_HideColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_HideDetails() As String
            Get
                Return ResourceManager.GetString("ContextMenu_HideDetails", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_ImportBoQ() As String
            Get
                Return ResourceManager.GetString("ContextMenu_ImportBoQ", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_IncreaseDepth() As String
            Get
                Return ResourceManager.GetString("ContextMenu_IncreaseDepth", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_InsertBefore() As String
            Get
                Return ResourceManager.GetString("ContextMenu_InsertBefore", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_InsertColumns() As String
            Get
                Return ResourceManager.GetString("ContextMenu_InsertColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_InsertFreeColumns() As String
            Get
                Return ResourceManager.GetString("ContextMenu_InsertFreeColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_InsertGroup() As String
            Get
                Return ResourceManager.GetString("ContextMenu_InsertGroup", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_InsertReferences() As String
            Get
                Return ResourceManager.GetString("ContextMenu_InsertReferences", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_InsertRows() As String
            Get
                Return ResourceManager.GetString("ContextMenu_InsertRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_InsertSetOfFields() As String
            Get
                Return ResourceManager.GetString("ContextMenu_InsertSetOfFields", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_InsertSetOfFields1() As String
            Get
                Return ResourceManager.GetString("ContextMenu_InsertSetOfFields1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_InsertSingleColumn() As String
            Get
                Return ResourceManager.GetString("ContextMenu_InsertSingleColumn", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_InsertSingleColumnWithFactors() As String
            Get
                Return ResourceManager.GetString("ContextMenu_InsertSingleColumnWithFactors", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_InsertTask() As String
            Get
                Return ResourceManager.GetString("ContextMenu_InsertTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_InsertUserSheet() As String
            Get
                Return ResourceManager.GetString("ContextMenu_InsertUserSheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_InverseSelection() As String
            Get
                Return ResourceManager.GetString("ContextMenu_InverseSelection", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_MoveColumnLeft() As String
            Get
                Return ResourceManager.GetString("ContextMenu_MoveColumnLeft", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_MoveColumnRight() As String
            Get
                Return ResourceManager.GetString("ContextMenu_MoveColumnRight", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_NewSubTask() As String
            Get
                Return ResourceManager.GetString("ContextMenu_NewSubTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_NewTask() As String
            Get
                Return ResourceManager.GetString("ContextMenu_NewTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_PasteCell() As String
            Get
                Return ResourceManager.GetString("ContextMenu_PasteCell", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_PasteColumns() As String
            Get
                Return ResourceManager.GetString("ContextMenu_PasteColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_PasteRows() As String
            Get
                Return ResourceManager.GetString("ContextMenu_PasteRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_PasteSpecial() As String
            Get
                Return ResourceManager.GetString("ContextMenu_PasteSpecial", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ContextMenu_PasteTask() As String
            Get
                Return ResourceManager.GetString("ContextMenu_PasteTask", resourceCulture)
            End Get
        End Property

    End Module

End Namespace
