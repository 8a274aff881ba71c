Option Strict On
Option Explicit On

Imports System

Namespace My.Resources

    Partial Public Module Resources

        Public ReadOnly Property NoUndoPossibleForUpdate() As String
            Get
                Return ResourceManager.GetString("NoUndoPossibleForUpdate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoUpdateForLinkedTasks() As String
            Get
                Return ResourceManager.GetString("NoUpdateForLinkedTasks", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoValidColumnLayout() As String
            Get
                Return ResourceManager.GetString("NoValidColumnLayout", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoValidDate() As String
            Get
                Return ResourceManager.GetString("NoValidDate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoValidNumber() As String
            Get
                Return ResourceManager.GetString("NoValidNumber", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NoVisibleAndEditableColumn() As String
            Get
                Return ResourceManager.GetString("NoVisibleAndEditableColumn", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NrOfFields() As String
            Get
                Return ResourceManager.GetString("NrOfFields", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NrSets() As String
            Get
                Return ResourceManager.GetString("NrSets", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NumberOfDecimalsIsAutomaticallyAdapted() As String
            Get
                Return ResourceManager.GetString("NumberOfDecimalsIsAutomaticallyAdapted", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NumberOfFieldsToHigh() As String
            Get
                Return ResourceManager.GetString("NumberOfFieldsToHigh", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NumberOfFilesReduced() As String
            Get
                Return ResourceManager.GetString("NumberOfFilesReduced", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NumberOfInputFieldsLimitedTo1000() As String
            Get
                Return ResourceManager.GetString("NumberOfInputFieldsLimitedTo1000", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NumberOfRows() As String
            Get
                Return ResourceManager.GetString("NumberOfRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NumberOfSets() As String
            Get
                Return ResourceManager.GetString("NumberOfSets", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property NumberOfSharedFieldsLower60() As String
            Get
                Return ResourceManager.GetString("NumberOfSharedFieldsLower60", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Numbers() As String
            Get
                Return ResourceManager.GetString("Numbers", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ObsoletedStorageType() As String
            Get
                Return ResourceManager.GetString("ObsoletedStorageType", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OldProMoDatabase() As String
            Get
                Return ResourceManager.GetString("OldProMoDatabase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OldQuantity() As String
            Get
                Return ResourceManager.GetString("OldQuantity", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OneRowAdapted() As String
            Get
                Return ResourceManager.GetString("OneRowAdapted", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Only1SkillForAResource() As String
            Get
                Return ResourceManager.GetString("Only1SkillForAResource", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Only1UserSheetAllowed() As String
            Get
                Return ResourceManager.GetString("Only1UserSheetAllowed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Only250VersionsCanBeCreated() As String
            Get
                Return ResourceManager.GetString("Only250VersionsCanBeCreated", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OnlyAllowedForUserColumns() As String
            Get
                Return ResourceManager.GetString("OnlyAllowedForUserColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OnlyAllowedToPasteFormula() As String
            Get
                Return ResourceManager.GetString("OnlyAllowedToPasteFormula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OnlyCashListBreakdown() As String
            Get
                Return ResourceManager.GetString("OnlyCashListBreakdown", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OnlyFirstAndLastAreAccepted() As String
            Get
                Return ResourceManager.GetString("OnlyFirstAndLastAreAccepted", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OnlyFormulaAllowed() As String
            Get
                Return ResourceManager.GetString("OnlyFormulaAllowed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OnlyFormulaCanBeEntered() As String
            Get
                Return ResourceManager.GetString("OnlyFormulaCanBeEntered", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OnlyFormulasAllowed() As String
            Get
                Return ResourceManager.GetString("OnlyFormulasAllowed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OnlyImportFromDirectChildsAllowed() As String
            Get
                Return ResourceManager.GetString("OnlyImportFromDirectChildsAllowed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OnlyNumericValuesAllowed() As String
            Get
                Return ResourceManager.GetString("OnlyNumericValuesAllowed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OnlyPasteOnSingleCell() As String
            Get
                Return ResourceManager.GetString("OnlyPasteOnSingleCell", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OnlySingleTasks() As String
            Get
                Return ResourceManager.GetString("OnlySingleTasks", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OnlySumFieldsAllowed() As String
            Get
                Return ResourceManager.GetString("OnlySumFieldsAllowed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OnlyYesAndNoAllowed() As String
            Get
                Return ResourceManager.GetString("OnlyYesAndNoAllowed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OnOpenEstimateFailed() As String
            Get
                Return ResourceManager.GetString("OnOpenEstimateFailed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OpenComment() As String
            Get
                Return ResourceManager.GetString("OpenComment", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OpenDatabase() As String
            Get
                Return ResourceManager.GetString("OpenDatabase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OpenEstimate() As String
            Get
                Return ResourceManager.GetString("OpenEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OPENFILEDIALOG_ARTICLEDATABASE_FILTER() As String
            Get
                Return ResourceManager.GetString("OPENFILEDIALOG_ARTICLEDATABASE_FILTER", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OPENFILEDIALOG_ARTICLEDATABASE_TITLE() As String
            Get
                Return ResourceManager.GetString("OPENFILEDIALOG_ARTICLEDATABASE_TITLE", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OPENFILEDIALOG_OPENTREETABLE_TITLE() As String
            Get
                Return ResourceManager.GetString("OPENFILEDIALOG_OPENTREETABLE_TITLE", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OpenFileToImportFrom() As String
            Get
                Return ResourceManager.GetString("OpenFileToImportFrom", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OpeningEstimate() As String
            Get
                Return ResourceManager.GetString("OpeningEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OpenOverheadWorkbook() As String
            Get
                Return ResourceManager.GetString("OpenOverheadWorkbook", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OpenQDVMacro() As String
            Get
                Return ResourceManager.GetString("OpenQDVMacro", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OpenVersionA() As String
            Get
                Return ResourceManager.GetString("OpenVersionA", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OperationNotValidOnLocked() As String
            Get
                Return ResourceManager.GetString("OperationNotValidOnLocked", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OperationNotValidOnMerged() As String
            Get
                Return ResourceManager.GetString("OperationNotValidOnMerged", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OperationOnlyPossibleInEditMode() As String
            Get
                Return ResourceManager.GetString("OperationOnlyPossibleInEditMode", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OperationSucess() As String
            Get
                Return ResourceManager.GetString("OperationSucess", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OptionPageHeader() As String
            Get
                Return ResourceManager.GetString("OptionPageHeader", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_10() As String
            Get
                Return ResourceManager.GetString("Options_10", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_100() As String
            Get
                Return ResourceManager.GetString("Options_100", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_1000() As String
            Get
                Return ResourceManager.GetString("Options_1000", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_10000() As String
            Get
                Return ResourceManager.GetString("Options_10000", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_100000() As String
            Get
                Return ResourceManager.GetString("Options_100000", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_1000000() As String
            Get
                Return ResourceManager.GetString("Options_1000000", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_1of1() As String
            Get
                Return ResourceManager.GetString("Options_1of1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_1of10() As String
            Get
                Return ResourceManager.GetString("Options_1of10", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_1of100() As String
            Get
                Return ResourceManager.GetString("Options_1of100", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_1of1000() As String
            Get
                Return ResourceManager.GetString("Options_1of1000", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_1of10000() As String
            Get
                Return ResourceManager.GetString("Options_1of10000", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_ActivatedFeatures() As String
            Get
                Return ResourceManager.GetString("Options_ActivatedFeatures", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_AlignmentGroup() As String
            Get
                Return ResourceManager.GetString("Options_AlignmentGroup", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_AutoAdjust() As String
            Get
                Return ResourceManager.GetString("Options_AutoAdjust", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_BottomOfBoQ() As String
            Get
                Return ResourceManager.GetString("Options_BottomOfBoQ", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_Caption() As String
            Get
                Return ResourceManager.GetString("Options_Caption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_ColorOfBoQ() As String
            Get
                Return ResourceManager.GetString("Options_ColorOfBoQ", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_ColorOfHeader() As String
            Get
                Return ResourceManager.GetString("Options_ColorOfHeader", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_ColorOfPrices() As String
            Get
                Return ResourceManager.GetString("Options_ColorOfPrices", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_Features_Grouping() As String
            Get
                Return ResourceManager.GetString("Options_Features_Grouping", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_GroupsEditor() As String
            Get
                Return ResourceManager.GetString("Options_GroupsEditor", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_InsertGroupsAsSets() As String
            Get
                Return ResourceManager.GetString("Options_InsertGroupsAsSets", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_InsertGroupTitles() As String
            Get
                Return ResourceManager.GetString("Options_InsertGroupTitles", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_InsertSubGroupTitles() As String
            Get
                Return ResourceManager.GetString("Options_InsertSubGroupTitles", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_MarkImportedGroups() As String
            Get
                Return ResourceManager.GetString("Options_MarkImportedGroups", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_Msg_SizeMustBeNumeric() As String
            Get
                Return ResourceManager.GetString("Options_Msg_SizeMustBeNumeric", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_Msg_VatrateMustBeNumeric() As String
            Get
                Return ResourceManager.GetString("Options_Msg_VatrateMustBeNumeric", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_NoRound() As String
            Get
                Return ResourceManager.GetString("Options_NoRound", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_NoRoundInMinutes() As String
            Get
                Return ResourceManager.GetString("Options_NoRoundInMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_Qty1() As String
            Get
                Return ResourceManager.GetString("Options_Qty1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_Qty2() As String
            Get
                Return ResourceManager.GetString("Options_Qty2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_Qty3() As String
            Get
                Return ResourceManager.GetString("Options_Qty3", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_Qty4() As String
            Get
                Return ResourceManager.GetString("Options_Qty4", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_Qty5() As String
            Get
                Return ResourceManager.GetString("Options_Qty5", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_Qty6() As String
            Get
                Return ResourceManager.GetString("Options_Qty6", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_Qty7() As String
            Get
                Return ResourceManager.GetString("Options_Qty7", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_Quantities() As String
            Get
                Return ResourceManager.GetString("Options_Quantities", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_RoundingGroup() As String
            Get
                Return ResourceManager.GetString("Options_RoundingGroup", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_RoundingText() As String
            Get
                Return ResourceManager.GetString("Options_RoundingText", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_Sample() As String
            Get
                Return ResourceManager.GetString("Options_Sample", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_SellingPrice() As String
            Get
                Return ResourceManager.GetString("Options_SellingPrice", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_SetUp() As String
            Get
                Return ResourceManager.GetString("Options_SetUp", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_ShowVATAmounts() As String
            Get
                Return ResourceManager.GetString("Options_ShowVATAmounts", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_SizeOfFreeArea() As String
            Get
                Return ResourceManager.GetString("Options_SizeOfFreeArea", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_SP1() As String
            Get
                Return ResourceManager.GetString("Options_SP1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_SP1_10() As String
            Get
                Return ResourceManager.GetString("Options_SP1_10", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_SP1_100() As String
            Get
                Return ResourceManager.GetString("Options_SP1_100", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_SP10() As String
            Get
                Return ResourceManager.GetString("Options_SP10", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_SP100() As String
            Get
                Return ResourceManager.GetString("Options_SP100", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_SuggestedDirectories() As String
            Get
                Return ResourceManager.GetString("Options_SuggestedDirectories", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_Tab_Calculations() As String
            Get
                Return ResourceManager.GetString("Options_Tab_Calculations", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_Tab_Data() As String
            Get
                Return ResourceManager.GetString("Options_Tab_Data", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_Tab_Display() As String
            Get
                Return ResourceManager.GetString("Options_Tab_Display", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_Tab_Features() As String
            Get
                Return ResourceManager.GetString("Options_Tab_Features", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_Tab_Rounding() As String
            Get
                Return ResourceManager.GetString("Options_Tab_Rounding", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_Tab_Settings() As String
            Get
                Return ResourceManager.GetString("Options_Tab_Settings", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_Tab_TreeView() As String
            Get
                Return ResourceManager.GetString("Options_Tab_TreeView", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Options_VATRate() As String
            Get
                Return ResourceManager.GetString("Options_VATRate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OriginalBOQCorruptedTitle() As String
            Get
                Return ResourceManager.GetString("OriginalBOQCorruptedTitle", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OriginalBOQIsCorrupted() As String
            Get
                Return ResourceManager.GetString("OriginalBOQIsCorrupted", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OrWord() As String
            Get
                Return ResourceManager.GetString("OrWord", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OutlineNotConsistentWithPreviousRow() As String
            Get
                Return ResourceManager.GetString("OutlineNotConsistentWithPreviousRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OutlineNotValid() As String
            Get
                Return ResourceManager.GetString("OutlineNotValid", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OutlineOfFirstRowMustBeOne() As String
            Get
                Return ResourceManager.GetString("OutlineOfFirstRowMustBeOne", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OutlineOfLastRowNotConsistent() As String
            Get
                Return ResourceManager.GetString("OutlineOfLastRowNotConsistent", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_For() As String
            Get
                Return ResourceManager.GetString("Overhead_For", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_MSG_AddnMonthsaLatestExp() As String
            Get
                Return ResourceManager.GetString("Overhead_MSG_AddnMonthsaLatestExp", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_MSG_AddOneMonthsaLatestExp() As String
            Get
                Return ResourceManager.GetString("Overhead_MSG_AddOneMonthsaLatestExp", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_MSG_AddZeroMonthsaLatestExp() As String
            Get
                Return ResourceManager.GetString("Overhead_MSG_AddZeroMonthsaLatestExp", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_AllFactorsMayBeLost() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_AllFactorsMayBeLost", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_ApplyToChildMaterials() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_ApplyToChildMaterials", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_ApplyToChildWorkforces() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_ApplyToChildWorkforces", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_AreYouSureToReSetFactor() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_AreYouSureToReSetFactor", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_AreYouSureToSetFactor() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_AreYouSureToSetFactor", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_AreYouSureToSetPercent() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_AreYouSureToSetPercent", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_BreakdownFieldMustBeSelected() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_BreakdownFieldMustBeSelected", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_CannotAddRemoveColumns() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CannotAddRemoveColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_CannotAddRemoveOutsideEditingMode() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CannotAddRemoveOutsideEditingMode", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_CannotDeleteTimeUnit() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CannotDeleteTimeUnit", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_CannotEditRepartition() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CannotEditRepartition", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_CannotEditSheet() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CannotEditSheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_CannotExportInEditingMode() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CannotExportInEditingMode", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_CannotGetNbOfRows() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CannotGetNbOfRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_CannotInsertMoreThan200Sheets() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CannotInsertMoreThan200Sheets", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_CannotRemove() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CannotRemove", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_CannotRenameSheet() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CannotRenameSheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_CannotSetNbOfRows() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CannotSetNbOfRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_CanOnlyDeleteUserSheets() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CanOnlyDeleteUserSheets", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_CanOnlyInsertInListBoxes() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CanOnlyInsertInListBoxes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_CanOnlyRenameUserSheets() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CanOnlyRenameUserSheets", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_CompensateBoQQuantityNot1() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CompensateBoQQuantityNot1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_CompensateMultipleRows() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CompensateMultipleRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_CompensateOnForced() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CompensateOnForced", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_CompensateOnLinkedTask() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CompensateOnLinkedTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_CompensateOnOption() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CompensateOnOption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_CompensateOutsideRange() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CompensateOutsideRange", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_CompensateQuantityNot1() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CompensateQuantityNot1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_CompensateRoundings() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CompensateRoundings", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_Currency3Digits() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_Currency3Digits", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_Currency3DigitsImport() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_Currency3DigitsImport", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_CurrencyToLong() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CurrencyToLong", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_CurrencyToLongImport() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_CurrencyToLongImport", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_DefaultCurrency() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_DefaultCurrency", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_DefaultValueInvalid() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_DefaultValueInvalid", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_DefinedNameNotExisting() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_DefinedNameNotExisting", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_DeleteOnlyForSingleColumn() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_DeleteOnlyForSingleColumn", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_DeleteSheet() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_DeleteSheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_DoubleCurrencyMnemonic() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_DoubleCurrencyMnemonic", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_DoubleEntry() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_DoubleEntry", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_DoubleEntryImport() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_DoubleEntryImport", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_DoubleMaterialMnemonic() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_DoubleMaterialMnemonic", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_DoubleWorkforceMnemonic() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_DoubleWorkforceMnemonic", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_DoYouWishToDeleteSheet() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_DoYouWishToDeleteSheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_DoYouWishToRestoreFactors() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_DoYouWishToRestoreFactors", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_EnterNewName() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_EnterNewName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_FactorsMayBeLost() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_FactorsMayBeLost", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_FieldMustBeSelected() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_FieldMustBeSelected", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_HiddenWorksheetIsMissing() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_HiddenWorksheetIsMissing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_HowManyRows() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_HowManyRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_InvalidQtyPerTimeUnit() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_InvalidQtyPerTimeUnit", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_InvalidQtyPerTimeUnitImport() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_InvalidQtyPerTimeUnitImport", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_InvalidSlaveListValues() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_InvalidSlaveListValues", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_InvalidSlaveListValuesImport() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_InvalidSlaveListValuesImport", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_InvalidTimeUnit() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_InvalidTimeUnit", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_InvalidTimeUnitImport() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_InvalidTimeUnitImport", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_LayoutIsWrong() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_LayoutIsWrong", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_MaterialKindAlreadyExists() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_MaterialKindAlreadyExists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_MissingKinds() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_MissingKinds", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_MultipleAreasNotSupported() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_MultipleAreasNotSupported", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_MustLocateCursorOnColumndToDelete() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_MustLocateCursorOnColumndToDelete", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_NativeWorksheetIsMissing() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_NativeWorksheetIsMissing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_NoDeleteInMaterials() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_NoDeleteInMaterials", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_NoDeleteInWorkforces() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_NoDeleteInWorkforces", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_NoDeleteOfReservedAreas() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_NoDeleteOfReservedAreas", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_NoEditingAllowedFixed() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_NoEditingAllowedFixed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_NoExportedFileAvailable() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_NoExportedFileAvailable", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_NoInsertInMaterials() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_NoInsertInMaterials", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_NoInsertInWorkforces() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_NoInsertInWorkforces", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_NotAlphaNumeric() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_NotAlphaNumeric", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_NotAlphaNumericImport() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_NotAlphaNumericImport", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_NotCapitals() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_NotCapitals", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_NotCapitalsImport() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_NotCapitalsImport", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
