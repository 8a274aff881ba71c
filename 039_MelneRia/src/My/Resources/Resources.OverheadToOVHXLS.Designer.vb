Option Strict On
Option Explicit On

Namespace My.Resources

    Partial Public Module Resources

        Public ReadOnly Property Overhead_Msg_NotPossibleToAddRows() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_NotPossibleToAddRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_PasteNotPossibleOnLockedCells() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_PasteNotPossibleOnLockedCells", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_PasteOnlyInSingleColumn() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_PasteOnlyInSingleColumn", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_PasteOnlySingleCell() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_PasteOnlySingleCell", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_PleaseEnterMnemonicFirst() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_PleaseEnterMnemonicFirst", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_ProtectedUserSheet() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_ProtectedUserSheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_ReimportOverheadFile() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_ReimportOverheadFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_RenameSheet() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_RenameSheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_ReSetFactorsOnAllRwos() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_ReSetFactorsOnAllRwos", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_RestoreFactors() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_RestoreFactors", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_SetFactorsOnAllRwos() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_SetFactorsOnAllRwos", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_StartsOrEndsWithBlank() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_StartsOrEndsWithBlank", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_StartsWithNumber() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_StartsWithNumber", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_StartsWithNumberImport() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_StartsWithNumberImport", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_ToLong() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_ToLong", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_ToLongImport() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_ToLongImport", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_TooManyColumns() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_TooManyColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_ValueMustRange2_1000() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_ValueMustRange2_1000", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_ValueMustRangeCoeff() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_ValueMustRangeCoeff", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_ValueMustRangePct() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_ValueMustRangePct", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_WorkforceKindAlreadyExists() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_WorkforceKindAlreadyExists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_WorksheetIsDuplicate() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_WorksheetIsDuplicate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_WorksheetIsMissing() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_WorksheetIsMissing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Msg_WrongInput() As String
            Get
                Return ResourceManager.GetString("Overhead_Msg_WrongInput", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_MSS_IncludeOptionalArea() As String
            Get
                Return ResourceManager.GetString("Overhead_MSS_IncludeOptionalArea", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Tab_CashData() As String
            Get
                Return ResourceManager.GetString("Overhead_Tab_CashData", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Tab_Currencies() As String
            Get
                Return ResourceManager.GetString("Overhead_Tab_Currencies", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Tab_CustomColumns() As String
            Get
                Return ResourceManager.GetString("Overhead_Tab_CustomColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Tab_Families() As String
            Get
                Return ResourceManager.GetString("Overhead_Tab_Families", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Tab_ListBox() As String
            Get
                Return ResourceManager.GetString("Overhead_Tab_ListBox", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Tab_Manufacturers() As String
            Get
                Return ResourceManager.GetString("Overhead_Tab_Manufacturers", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Tab_Material() As String
            Get
                Return ResourceManager.GetString("Overhead_Tab_Material", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Tab_Planner() As String
            Get
                Return ResourceManager.GetString("Overhead_Tab_Planner", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Tab_Summary() As String
            Get
                Return ResourceManager.GetString("Overhead_Tab_Summary", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Tab_Suppliers() As String
            Get
                Return ResourceManager.GetString("Overhead_Tab_Suppliers", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Tab_UserDefinedFields() As String
            Get
                Return ResourceManager.GetString("Overhead_Tab_UserDefinedFields", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Tab_WBS() As String
            Get
                Return ResourceManager.GetString("Overhead_Tab_WBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Tab_Workforce() As String
            Get
                Return ResourceManager.GetString("Overhead_Tab_Workforce", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Time_0() As String
            Get
                Return ResourceManager.GetString("Overhead_Time_0", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Time_1() As String
            Get
                Return ResourceManager.GetString("Overhead_Time_1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Time_2() As String
            Get
                Return ResourceManager.GetString("Overhead_Time_2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Time_3() As String
            Get
                Return ResourceManager.GetString("Overhead_Time_3", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Time_4() As String
            Get
                Return ResourceManager.GetString("Overhead_Time_4", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Time_5() As String
            Get
                Return ResourceManager.GetString("Overhead_Time_5", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Time_6() As String
            Get
                Return ResourceManager.GetString("Overhead_Time_6", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Time_7() As String
            Get
                Return ResourceManager.GetString("Overhead_Time_7", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overhead_Time_8() As String
            Get
                Return ResourceManager.GetString("Overhead_Time_8", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OverheadFactors() As String
            Get
                Return ResourceManager.GetString("OverheadFactors", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OverheadFormulaMessage() As String
            Get
                Return ResourceManager.GetString("OverheadFormulaMessage", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OverheadHasErrors() As String
            Get
                Return ResourceManager.GetString("OverheadHasErrors", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OverheadOnly() As String
            Get
                Return ResourceManager.GetString("OverheadOnly", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OverheadReportInMultiReport() As String
            Get
                Return ResourceManager.GetString("OverheadReportInMultiReport", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OverheadScreenTipText() As String
            Get
                Return ResourceManager.GetString("OverheadScreenTipText", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OverheadScreenTipTextForUserSheets() As String
            Get
                Return ResourceManager.GetString("OverheadScreenTipTextForUserSheets", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overheadsheet() As String
            Get
                Return ResourceManager.GetString("Overheadsheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OverheadTask() As String
            Get
                Return ResourceManager.GetString("OverheadTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overview_Hours() As String
            Get
                Return ResourceManager.GetString("Overview_Hours", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overview_RowNumber() As String
            Get
                Return ResourceManager.GetString("Overview_RowNumber", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overview_SortingKey() As String
            Get
                Return ResourceManager.GetString("Overview_SortingKey", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Overview_TaskQuantity() As String
            Get
                Return ResourceManager.GetString("Overview_TaskQuantity", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OverwriteExistingFile() As String
            Get
                Return ResourceManager.GetString("OverwriteExistingFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OverwriteExistingFormula() As String
            Get
                Return ResourceManager.GetString("OverwriteExistingFormula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OverwriteFormulaInBoQ() As String
            Get
                Return ResourceManager.GetString("OverwriteFormulaInBoQ", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OverwriteFormulas() As String
            Get
                Return ResourceManager.GetString("OverwriteFormulas", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OverwriteOldFactors() As String
            Get
                Return ResourceManager.GetString("OverwriteOldFactors", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OverWriteValuesWithFormulas() As String
            Get
                Return ResourceManager.GetString("OverWriteValuesWithFormulas", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Absolute() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Absolute", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_AdditionalLiabilities() As String
            Get
                Return ResourceManager.GetString("OVHXLS_AdditionalLiabilities", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_AdditionalOverheadCosts() As String
            Get
                Return ResourceManager.GetString("OVHXLS_AdditionalOverheadCosts", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_AllRows() As String
            Get
                Return ResourceManager.GetString("OVHXLS_AllRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_AmountToBeSpread() As String
            Get
                Return ResourceManager.GetString("OVHXLS_AmountToBeSpread", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Average_Rebate() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Average_Rebate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_CalculatedFactors() As String
            Get
                Return ResourceManager.GetString("OVHXLS_CalculatedFactors", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Calculating_Mode() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Calculating_Mode", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Cash() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Cash", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_CashFlow() As String
            Get
                Return ResourceManager.GetString("OVHXLS_CashFlow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_CashFlowData() As String
            Get
                Return ResourceManager.GetString("OVHXLS_CashFlowData", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_COLUMN_ID() As String
            Get
                Return ResourceManager.GetString("OVHXLS_COLUMN_ID", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_COLUMN_NAME() As String
            Get
                Return ResourceManager.GetString("OVHXLS_COLUMN_NAME", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Columns_being_in_custom_list_boxes() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Columns_being_in_custom_list_boxes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_COMPENSATION() As String
            Get
                Return ResourceManager.GetString("OVHXLS_COMPENSATION", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_ConsolidationOfPlannerData() As String
            Get
                Return ResourceManager.GetString("OVHXLS_ConsolidationOfPlannerData", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Core_Estimate() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Core_Estimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_CoreEstimate() As String
            Get
                Return ResourceManager.GetString("OVHXLS_CoreEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Cost__USD() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Cost__USD", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Cost_after_Rebate__USD() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Cost_after_Rebate__USD", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_CostOnly() As String
            Get
                Return ResourceManager.GetString("OVHXLS_CostOnly", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_COSTS() As String
            Get
                Return ResourceManager.GetString("OVHXLS_COSTS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_CumulativeIncome() As String
            Get
                Return ResourceManager.GetString("OVHXLS_CumulativeIncome", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_CumulativeInvoicing() As String
            Get
                Return ResourceManager.GetString("OVHXLS_CumulativeInvoicing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_CumulativeOutcome() As String
            Get
                Return ResourceManager.GetString("OVHXLS_CumulativeOutcome", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_CURRENCIES() As String
            Get
                Return ResourceManager.GetString("OVHXLS_CURRENCIES", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_CURRENCY() As String
            Get
                Return ResourceManager.GetString("OVHXLS_CURRENCY", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Currency_in_USD() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Currency_in_USD", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Currency_lower() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Currency_lower", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Currency_of_the_estimate() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Currency_of_the_estimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_CurveMnemonic() As String
            Get
                Return ResourceManager.GetString("OVHXLS_CurveMnemonic", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Custom_columns() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Custom_columns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Custom_columns_UPPER() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Custom_columns_UPPER", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Duration() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Duration", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_DurationInDays() As String
            Get
                Return ResourceManager.GetString("OVHXLS_DurationInDays", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_DurationMonths() As String
            Get
                Return ResourceManager.GetString("OVHXLS_DurationMonths", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Efficiency() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Efficiency", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_EfficiencyPct() As String
            Get
                Return ResourceManager.GetString("OVHXLS_EfficiencyPct", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_EndDate() As String
            Get
                Return ResourceManager.GetString("OVHXLS_EndDate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_FACTOR() As String
            Get
                Return ResourceManager.GetString("OVHXLS_FACTOR", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_FACTORS() As String
            Get
                Return ResourceManager.GetString("OVHXLS_FACTORS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_FAMILIES() As String
            Get
                Return ResourceManager.GetString("OVHXLS_FAMILIES", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_FAMILY_NAME() As String
            Get
                Return ResourceManager.GetString("OVHXLS_FAMILY_NAME", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_FinancialCharges() As String
            Get
                Return ResourceManager.GetString("OVHXLS_FinancialCharges", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_FixedFactors() As String
            Get
                Return ResourceManager.GetString("OVHXLS_FixedFactors", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_FixedRateOrFactor() As String
            Get
                Return ResourceManager.GetString("OVHXLS_FixedRateOrFactor", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_FundingOfPrices() As String
            Get
                Return ResourceManager.GetString("OVHXLS_FundingOfPrices", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_GANTT_TASK() As String
            Get
                Return ResourceManager.GetString("OVHXLS_GANTT_TASK", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_GanttTask() As String
            Get
                Return ResourceManager.GetString("OVHXLS_GanttTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_GENERAL_BREAKDOWN() As String
            Get
                Return ResourceManager.GetString("OVHXLS_GENERAL_BREAKDOWN", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_GLOBAL_SETTINGS() As String
            Get
                Return ResourceManager.GetString("OVHXLS_GLOBAL_SETTINGS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Gross_time__Hour() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Gross_time__Hour", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Gross_time__Unit() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Gross_time__Unit", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_ID() As String
            Get
                Return ResourceManager.GetString("OVHXLS_ID", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Income() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Income", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_IncomeInvoicing() As String
            Get
                Return ResourceManager.GetString("OVHXLS_IncomeInvoicing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_IncomeLiabilities() As String
            Get
                Return ResourceManager.GetString("OVHXLS_IncomeLiabilities", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_INFO() As String
            Get
                Return ResourceManager.GetString("OVHXLS_INFO", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Interest() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Interest", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Invoicing() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Invoicing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_InvoicingLiabilities() As String
            Get
                Return ResourceManager.GetString("OVHXLS_InvoicingLiabilities", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Is_Part_of_Cost() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Is_Part_of_Cost", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Is_Part_Of_Selling_Price() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Is_Part_Of_Selling_Price", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_IsOption() As String
            Get
                Return ResourceManager.GetString("OVHXLS_IsOption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_ITEM() As String
            Get
                Return ResourceManager.GetString("OVHXLS_ITEM", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Liabilities() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Liabilities", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_LIST_BOX() As String
            Get
                Return ResourceManager.GetString("OVHXLS_LIST_BOX", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_LIST_BOX_ITEM() As String
            Get
                Return ResourceManager.GetString("OVHXLS_LIST_BOX_ITEM", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_ListedResources() As String
            Get
                Return ResourceManager.GetString("OVHXLS_ListedResources", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_ListTimesInCashFlow() As String
            Get
                Return ResourceManager.GetString("OVHXLS_ListTimesInCashFlow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_MANUFACTURER_NAME() As String
            Get
                Return ResourceManager.GetString("OVHXLS_MANUFACTURER_NAME", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_MANUFACTURERS() As String
            Get
                Return ResourceManager.GetString("OVHXLS_MANUFACTURERS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_MATERIAL() As String
            Get
                Return ResourceManager.GetString("OVHXLS_MATERIAL", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_MATERIAL_ITEM() As String
            Get
                Return ResourceManager.GetString("OVHXLS_MATERIAL_ITEM", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Material_kind_by_Default() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Material_kind_by_Default", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Materials() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Materials", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Month() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Month", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Months() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Months", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Must_handle_target_value() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Must_handle_target_value", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Name() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Name", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Negotiation() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Negotiation", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_NegotiationPct() As String
            Get
                Return ResourceManager.GetString("OVHXLS_NegotiationPct", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Net_cost__USD() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Net_cost__USD", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Net_time__Hour() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Net_time__Hour", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Net_time__Unit() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Net_time__Unit", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_No() As String
            Get
                Return ResourceManager.GetString("OVHXLS_No", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_not_mentioned() As String
            Get
                Return ResourceManager.GetString("OVHXLS_not_mentioned", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_NotFundingOfPrices() As String
            Get
                Return ResourceManager.GetString("OVHXLS_NotFundingOfPrices", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_NrOfPeriods() As String
            Get
                Return ResourceManager.GetString("OVHXLS_NrOfPeriods", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Number_of_Hour_per_unit() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Number_of_Hour_per_unit", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_NumberDays() As String
            Get
                Return ResourceManager.GetString("OVHXLS_NumberDays", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Optional_Area() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Optional_Area", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Outcome() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Outcome", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_OutcomeAdditionalLiabilities() As String
            Get
                Return ResourceManager.GetString("OVHXLS_OutcomeAdditionalLiabilities", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_OutcomeIncome() As String
            Get
                Return ResourceManager.GetString("OVHXLS_OutcomeIncome", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_OverallCashFlow() As String
            Get
                Return ResourceManager.GetString("OVHXLS_OverallCashFlow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Overhead_Factors() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Overhead_Factors", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Overhead_Task() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Overhead_Task", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_OverheadOnly() As String
            Get
                Return ResourceManager.GetString("OVHXLS_OverheadOnly", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_PaymentPeriod() As String
            Get
                Return ResourceManager.GetString("OVHXLS_PaymentPeriod", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_PCT_OF_SELLING_PRICE() As String
            Get
                Return ResourceManager.GetString("OVHXLS_PCT_OF_SELLING_PRICE", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_PLANNER() As String
            Get
                Return ResourceManager.GetString("OVHXLS_PLANNER", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Public_Cost__USD() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Public_Cost__USD", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Rate() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Rate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Rate__USD() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Rate__USD", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Rate1() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Rate1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_RateOrFactor() As String
            Get
                Return ResourceManager.GetString("OVHXLS_RateOrFactor", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_RATES() As String
            Get
                Return ResourceManager.GetString("OVHXLS_RATES", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Relative() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Relative", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Repartition() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Repartition", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_REPARTITION__cost() As String
            Get
                Return ResourceManager.GetString("OVHXLS_REPARTITION__cost", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_REPARTITION__selling_price() As String
            Get
                Return ResourceManager.GetString("OVHXLS_REPARTITION__selling_price", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Repartition_of_costs() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Repartition_of_costs", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Repartition_of_Selling_Prices() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Repartition_of_Selling_Prices", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Repartition_of_times() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Repartition_of_times", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_ReturnFactorsTo() As String
            Get
                Return ResourceManager.GetString("OVHXLS_ReturnFactorsTo", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Rounded_selling_price() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Rounded_selling_price", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_RowsWithValues() As String
            Get
                Return ResourceManager.GetString("OVHXLS_RowsWithValues", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_SartingPeriod() As String
            Get
                Return ResourceManager.GetString("OVHXLS_SartingPeriod", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Select_Column() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Select_Column", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Select_set_of_fields() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Select_set_of_fields", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_SELLING_PRICE() As String
            Get
                Return ResourceManager.GetString("OVHXLS_SELLING_PRICE", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Selling_Price___Cost() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Selling_Price___Cost", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Selling_price__USD() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Selling_price__USD", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_ShiftInPayment() As String
            Get
                Return ResourceManager.GetString("OVHXLS_ShiftInPayment", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_SlaveList() As String
            Get
                Return ResourceManager.GetString("OVHXLS_SlaveList", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_StartDate() As String
            Get
                Return ResourceManager.GetString("OVHXLS_StartDate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_StartDate1() As String
            Get
                Return ResourceManager.GetString("OVHXLS_StartDate1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Sum() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Sum", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Summary01() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Summary01", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Summary02() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Summary02", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
