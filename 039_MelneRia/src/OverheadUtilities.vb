''' <summary>
''' Localizes, renames and shows or hides the sheets and columns of an estimate's overhead
''' SpreadsheetGear workbook. Native sheets are recognised by marker cells: IV2 holds the sheet
''' type, IV3 holds "NATIVE", and IV4 holds the set of fields or kind. Localize compares a stamp
''' kept on QDV_Names with the current UI culture and table size, renames native sheets in two
''' passes, and hands each non-user sheet to LocalizeWorksheet. LocalizeWorksheet writes the
''' address/text pairs of LocalizationTbl, turning "{0}" templates into formulas through
''' LocalizationReplace and LocalizeName. HideShowSheetsAndColumns applies user-profile visibility
''' through GetColumnProfile and then SetColumnsVisibility, which uses
''' PositionSelectionOnVisibleCell to keep the active cell out of hidden columns.
''' AdaptNamesAccordingToMnemonics renames sheets and rewrites header rows 5 and 6 from the
''' estimate's column definitions, and every sheet edit is wrapped in Unprotect("")/Protect("").
''' </summary>
Public Class OverheadUtilities

#Region "Tables and constants for Localization."
    '''Location in this table to search for Localization info.
    Private Const HC_S As String = "$H$1"
    '''"Number of Localizable names into tbl".
    Private Const HC_N As String = "$H$2"
    '''This table contains correspondance.
    Private Shared LocalizationTbl() As String = New String() {
          "SUMMARY!B2", My.Resources.OVHXLS_GLOBAL_SETTINGS,
          "SUMMARY!B4", My.Resources.OVHXLS_Calculating_Mode,
          "SUMMARY!B6", My.Resources.OVHXLS_Must_handle_target_value,
          "SUMMARY!B9", My.Resources.OVHXLS_GENERAL_BREAKDOWN,
          "SUMMARY!B11", My.Resources.OVHXLS_ITEM,
          "SUMMARY!C11", My.Resources.OVHXLS_COSTS,
          "SUMMARY!D11", My.Resources.OVHXLS_FACTOR,
          "SUMMARY!E11", My.Resources.OVHXLS_PCT_OF_SELLING_PRICE,
          "SUMMARY!F11", My.Resources.OVHXLS_SELLING_PRICE,
          "SUMMARY!G11", My.Resources.OVHXLS_REPARTITION__cost,
          "SUMMARY!H11", My.Resources.OVHXLS_REPARTITION__selling_price,
          "SUMMARY!B12", My.Resources.OVHXLS_Materials,
          "SUMMARY!B13", My.Resources.OVHXLS_Workforce,
          "SUMMARY!B14", My.Resources.OVHXLS_Columns_being_in_custom_list_boxes,
          "SUMMARY!B15", My.Resources.OVHXLS_Total,
          "SUMMARY!B17", My.Resources.OVHXLS_Custom_columns,
          "SUMMARY!E21", My.Resources.OVHXLS_Rounded_selling_price,
          "SUMMARY!B24", My.Resources.OVHXLS_COMPENSATION,
          "SUMMARY!B27", My.Resources.OVHXLS_With_forced_factors,
          "SUMMARY!B31", My.Resources.OVHXLS_Total_items_with_forced_factors,
          "SUMMARY!B32", My.Resources.OVHXLS_Without_forced_factors,
          "SUMMARY!B36", My.Resources.OVHXLS_Total_items_without_forced_factors,
          "SUMMARY!J2", My.Resources.OVHXLS_Summary01,
          "SUMMARY!J6", My.Resources.OVHXLS_Summary02,
          "SUMMARY!J12", My.Resources.OVHXLS_Summary03,
          "SUMMARY!J16", My.Resources.OVHXLS_Summary04,
          "SUMMARY!J20", My.Resources.OVHXLS_Summary07,
          "SUMMARY!J27", My.Resources.OVHXLS_Summary05,
          "SUMMARY!O4", My.Resources.OVHXLS_OverheadOnly,
          "SUMMARY!O5", My.Resources.OVHXLS_Overhead_Factors,
          "SUMMARY!O6", My.Resources.OVHXLS_FixedFactors,
          "SUMMARY!O7", My.Resources.OVHXLS_CalculatedFactors,
          "SUMMARY!Q4", My.Resources.OVHXLS_No,
          "SUMMARY!Q5", My.Resources.OVHXLS_Yes,
          "CURRENCIES!A1", My.Resources.OVHXLS_CURRENCIES,
          "CURRENCIES!E3", My.Resources.OVHXLS_Currency_of_the_estimate,
          "CURRENCIES!A5", My.Resources.OVHXLS_CURRENCY,
          "CURRENCIES!C6", My.Resources.OVHXLS_Currency_in_USD,
          "CURRENCIES!D6", My.Resources.OVHXLS_USD_in_currency,
          "CURRENCIES!E6", My.Resources.OVHXLS_Total_amount_in_currency,
          "CURRENCIES!F6", My.Resources.OVHXLS_Total_amount_in_USD,
          "CURRENCIES!G6", My.Resources.OVHXLS_Repartition,
          "MATERIAL!D3", My.Resources.OVHXLS_Material_kind_by_Default,
          "MATERIAL!A5", My.Resources.OVHXLS_MATERIAL_ITEM,
          "MATERIAL!C6", My.Resources.OVHXLS_Public_Cost__USD,
          "MATERIAL!D6", My.Resources.OVHXLS_Average_Rebate,
          "MATERIAL!E6", My.Resources.OVHXLS_Cost_after_Rebate__USD,
          "MATERIAL!F6", My.Resources.OVHXLS_Negotiation,
          "MATERIAL!G6", My.Resources.OVHXLS_Net_cost__USD,
          "MATERIAL!H6", My.Resources.OVHXLS_Repartition,
          "MATERIAL!I6", My.Resources.OVHXLS_Relative,
          "MATERIAL!J6", My.Resources.OVHXLS_Absolute,
          "MATERIAL!K6", My.Resources.OVHXLS_Selling_price__USD,
          "MATERIAL!L6", My.Resources.OVHXLS_Repartition,
          "MATERIAL!IK3", My.Resources.OVHXLS_NotFundingOfPrices,
          "MATERIAL!IK4", My.Resources.OVHXLS_FundingOfPrices,
          "MATERIAL!IJ3", My.Resources.OVHXLS_AllRows,
          "MATERIAL!IJ4", My.Resources.OVHXLS_RowsWithValues,
          "TIMEFRAMEM!I1", My.Resources.OVHXLS_StartDate,
          "TIMEFRAMEM!I2", My.Resources.OVHXLS_NrOfPeriods,
          "TIMEFRAMEM!I3", My.Resources.OVHXLS_Material_kind_by_Default,
          "TIMEFRAMEM!A5", My.Resources.OVHXLS_MATERIAL_ITEM,
          "TIMEFRAMEM!C6", My.Resources.OVHXLS_TotalCost__USD,
          "TIMEFRAMEM!D5", My.Resources.OVHXLS_CashFlow,
          "TIMEFRAMEM!D6", My.Resources.OVHXLS_TakeInCashFlowCurve,
          "TIMEFRAMEM!E6", My.Resources.OVHXLS_ShiftInPayment,
          "TIMEFRAMEM!ID1", My.Resources.OVHXLS_Cost__USD,
          "TIMEFRAMEM!IK3", My.Resources.OVHXLS_NotFundingOfPrices,
          "TIMEFRAMEM!IK4", My.Resources.OVHXLS_FundingOfPrices,
          "TIMEFRAMEM!IJ3", My.Resources.OVHXLS_AllRows,
          "TIMEFRAMEM!IJ4", My.Resources.OVHXLS_RowsWithValues,
          "WORKFORCE!D3", My.Resources.OVHXLS_Workforce_kind_by_Default,
          "WORKFORCE!H3", My.Resources.OVHXLS_Unit_of_the_list,
          "WORKFORCE!A5", My.Resources.OVHXLS_WORKFORCE_ITEM,
          "WORKFORCE!C6", My.Resources.OVHXLS_Unit,
          "WORKFORCE!D6", My.Resources.OVHXLS_Number_of_Hour_per_unit,
          "WORKFORCE!E6", My.Resources.OVHXLS_Rate,
          "WORKFORCE!F6", My.Resources.OVHXLS_Currency_lower,
          "WORKFORCE!G6", My.Resources.OVHXLS_Rate__USD,
          "WORKFORCE!H6", My.Resources.OVHXLS_Gross_time__Unit,
          "WORKFORCE!I6", My.Resources.OVHXLS_Gross_time__Hour,
          "WORKFORCE!J6", My.Resources.OVHXLS_Efficiency,
          "WORKFORCE!K6", My.Resources.OVHXLS_Net_time__Unit,
          "WORKFORCE!L6", My.Resources.OVHXLS_Net_time__Hour,
          "WORKFORCE!M6", My.Resources.OVHXLS_Repartition_of_times,
          "WORKFORCE!N6", My.Resources.OVHXLS_Net_cost__USD,
          "WORKFORCE!O6", My.Resources.OVHXLS_Repartition_of_costs,
          "WORKFORCE!P6", My.Resources.OVHXLS_Relative,
          "WORKFORCE!Q6", My.Resources.OVHXLS_Absolute,
          "WORKFORCE!R6", My.Resources.OVHXLS_Rate__USD,
          "WORKFORCE!S6", My.Resources.OVHXLS_Selling_price__USD,
          "WORKFORCE!T6", My.Resources.OVHXLS_Repartition,
          "WORKFORCE!IK3", My.Resources.OVHXLS_NotFundingOfPrices,
          "WORKFORCE!IK4", My.Resources.OVHXLS_FundingOfPrices,
          "WORKFORCE!IJ3", My.Resources.OVHXLS_AllRows,
          "WORKFORCE!IJ4", My.Resources.OVHXLS_RowsWithValues,
          "TIMEFRAMEW!D1", My.Resources.OVHXLS_StartDate,
          "TIMEFRAMEW!D2", My.Resources.OVHXLS_NrOfPeriods,
          "TIMEFRAMEW!D3", My.Resources.OVHXLS_Workforce_kind_by_Default,
          "TIMEFRAMEW!G3", My.Resources.OVHXLS_Unit_of_the_list,
          "TIMEFRAMEW!A5", My.Resources.OVHXLS_WORKFORCE_ITEM,
          "TIMEFRAMEW!C6", My.Resources.OVHXLS_Unit,
          "TIMEFRAMEW!D6", My.Resources.OVHXLS_Number_of_Hour_per_unit,
          "TIMEFRAMEW!E6", My.Resources.OVHXLS_Currency_lower,
          "TIMEFRAMEW!F6", My.Resources.OVHXLS_CostOnly,
          "TIMEFRAMEW!G6", My.Resources.OVHXLS_TotalTime__Hour,
          "TIMEFRAMEW!H6", My.Resources.OVHXLS_TotalCost__USD,
          "TIMEFRAMEW!I5", My.Resources.OVHXLS_CashFlow,
          "TIMEFRAMEW!I6", My.Resources.OVHXLS_TakeInCashFlowCurve,
          "TIMEFRAMEW!J6", My.Resources.OVHXLS_ShiftInPayment,
          "TIMEFRAMEW!K6", My.Resources.OVHXLS_ListTimesInCashFlow,
          "TIMEFRAMEW!L5", "",
          "TIMEFRAMEW!L6", My.Resources.OVHXLS_FixedRateOrFactor,
          "TIMEFRAMEW!ID1", My.Resources.OVHXLS_Rate,
          "TIMEFRAMEW!ID2", My.Resources.OVHXLS_Time__Hour,
          "TIMEFRAMEW!ID3", My.Resources.OVHXLS_Cost__USD,
          "TIMEFRAMEW!IK3", My.Resources.OVHXLS_NotFundingOfPrices,
          "TIMEFRAMEW!IK4", My.Resources.OVHXLS_FundingOfPrices,
          "TIMEFRAMEW!IJ3", My.Resources.OVHXLS_AllRows,
          "TIMEFRAMEW!IJ4", My.Resources.OVHXLS_RowsWithValues,
          "FAMILIES!A1", My.Resources.OVHXLS_FAMILIES,
          "FAMILIES!A5", My.Resources.OVHXLS_FAMILY_NAME,
          "PLANNER!A1", My.Resources.OVHXLS_PLANNER,
          "PLANNER!A5", My.Resources.OVHXLS_GANTT_TASK,
          "PLANNER!B5", My.Resources.OVHXLS_INFO,
          "PLANNER!B6", My.Resources.OVHXLS_StartDate,
          "PLANNER!C6", My.Resources.OVHXLS_Duration,
          "PLANNER!A11", My.Resources.OVHXLS_TakeInCashFlowCurve,
          "PLANNER!A12", My.Resources.OVHXLS_ShiftInPayment,
          "CASHDATA!B3", My.Resources.OVHXLS_CashFlowData,
          "CASHDATA!F3", My.Resources.OVHXLS_ConsolidationOfPlannerData,
          "CASHDATA!B4", My.Resources.OVHXLS_GanttTask,
          "CASHDATA!C4", My.Resources.OVHXLS_StartDate1,
          "CASHDATA!D4", My.Resources.OVHXLS_DurationInDays,
          "CASHDATA!E4", My.Resources.OVHXLS_EndDate,
          "CASHDATA!F4", My.Resources.OVHXLS_Core_Estimate,
          "CASHDATA!G4", My.Resources.OVHXLS_Overhead_Task,
          "CASHDATA!H4", My.Resources.OVHXLS_Optional_Area,
          "CASHDATA!B5", My.Resources.OVHXLS_Year,
          "CASHDATA!B6", My.Resources.OVHXLS_Month,
          "CASHDATA!B7", My.Resources.OVHXLS_StartDate1,
          "CASHDATA!B8", My.Resources.OVHXLS_EndDate,
          "CASHDATA!B9", My.Resources.OVHXLS_NumberDays,
          "MANUFACTURERS!A1", My.Resources.OVHXLS_MANUFACTURERS,
          "MANUFACTURERS!A5", My.Resources.OVHXLS_MANUFACTURER_NAME,
          "SUPPLIERS!A1", My.Resources.OVHXLS_SUPPLIERS,
          "SUPPLIERS!A5", My.Resources.OVHXLS_SUPPLIER_NAME,
          "USER DEFINED FIELDS!A1", My.Resources.OVHXLS_USER_DEFINED_FIELDS,
          "USER DEFINED FIELDS!A5", My.Resources.OVHXLS_USER_FIELD_NAME,
          "CUSTOM COLUMNS!A1", My.Resources.OVHXLS_Custom_columns_UPPER,
          "CUSTOM COLUMNS!A5", My.Resources.OVHXLS_COLUMN_ID,
          "CUSTOM COLUMNS!B5", My.Resources.OVHXLS_COLUMN_NAME,
          "CUSTOM COLUMNS!C5", My.Resources.OVHXLS_Is_Part_of_Cost,
          "CUSTOM COLUMNS!D5", My.Resources.OVHXLS_Is_Part_Of_Selling_Price,
          "CUSTOM COLUMNS!E5", My.Resources.OVHXLS_Value,
          "QDV_Names!A1", My.Resources.OVHXLS_Core_Estimate,
          "QDV_Names!A2", My.Resources.OVHXLS_Overhead_Task,
          "QDV_Names!A3", My.Resources.OVHXLS_Optional_Area,
          "QDV_Names!A4", My.Resources.OVHXLS_TOTAL_CORE_ESTIMATE,
          "QDV_Names!A5", My.Resources.OVHXLS_TOTAL_OVERHEAD_TASK,
          "QDV_Names!A6", My.Resources.OVHXLS_TOTAL_OPTIONAL_AREA,
          "QDV_Names!A7", My.Resources.OVHXLS_not_mentioned,
          "QDV_Names!A8", My.Resources.OVHXLS_This_list_is,
          "QDV_Names!A9", My.Resources.OVHXLS_ID,
          "QDV_Names!A10", My.Resources.OVHXLS_Name,
          "QDV_Names!A11", My.Resources.OVHXLS_COSTS,
          "QDV_Names!A12", My.Resources.OVHXLS_FACTORS,
          "QDV_Names!A13", My.Resources.OVHXLS_SELLING_PRICE,
          "QDV_Names!A14", My.Resources.OVHXLS_RATES,
          "QDV_Names!A15", My.Resources.OVHXLS_ReturnFactorsTo,
          "QDV_Names!A16", My.Resources.OVHXLS_TOTALS,
          "QDV_Names!A17", My.Resources.OVHXLS_SlaveList,
          "QDV_Names!A21", My.Resources.OVHXLS_Select_set_of_fields,
          "QDV_Names!G21", My.Resources.OVHXLS_Select_Column,
          "QDV_Names!A22", My.Resources.OVHXLS_Net_cost__USD,
          "QDV_Names!B22", My.Resources.OVHXLS_Repartition_of_costs,
          "QDV_Names!C22", My.Resources.OVHXLS_Selling_Price___Cost,
          "QDV_Names!D22", My.Resources.OVHXLS_Selling_price__USD,
          "QDV_Names!E22", My.Resources.OVHXLS_Repartition_of_Selling_Prices,
          "QDV_Names!F1", My.Resources.OVHXLS_Liabilities,
          "QDV_Names!F2", My.Resources.OVHXLS_TotalLiabilities,
          "QDV_Names!F3", My.Resources.OVHXLS_Outcome,
          "QDV_Names!F4", My.Resources.OVHXLS_TotalOutcome,
          "QDV_Names!F5", My.Resources.OVHXLS_CumulativeOutcome,
          "QDV_Names!F6", My.Resources.OVHXLS_CumulativeInvoicing,
          "QDV_Names!F7", My.Resources.OVHXLS_CumulativeIncome,
          "QDV_Names!F8", My.Resources.OVHXLS_CumulativeOutcome,
          "QDV_Names!F9", My.Resources.OVHXLS_CumulativeIncome,
          "QDV_Names!F10", My.Resources.OVHXLS_OverallCashFlow,
          "QDV_Names!F11", My.Resources.OVHXLS_Interest,
          "QDV_Names!F12", My.Resources.OVHXLS_FinancialCharges,
          "QDV_Names!F13", My.Resources.OVHXLS_InvoicingLiabilities,
          "QDV_Names!F14", My.Resources.OVHXLS_IncomeLiabilities,
          "QDV_Names!F15", My.Resources.OVHXLS_Rate1,
          "QDV_Names!L1", My.Resources.OVHXLS_AdditionalOverheadCosts,
          "QDV_Names!L2", My.Resources.OVHXLS_Invoicing,
          "QDV_Names!L3", My.Resources.OVHXLS_AmountToBeSpread,
          "QDV_Names!L4", My.Resources.OVHXLS_SartingPeriod,
          "QDV_Names!L5", My.Resources.OVHXLS_DurationMonths,
          "QDV_Names!L6", My.Resources.OVHXLS_Income,
          "QDV_Names!L7", My.Resources.OVHXLS_AdditionalLiabilities,
          "QDV_Names!L8", My.Resources.OVHXLS_CashFlowData,
          "QDV_Names!L9", My.Resources.OVHXLS_ConsolidationOfPlannerData,
          "QDV_Names!L10", My.Resources.OVHXLS_GanttTask,
          "QDV_Names!L11", My.Resources.OVHXLS_StartDate,
          "QDV_Names!L12", My.Resources.OVHXLS_DurationInDays,
          "QDV_Names!L13", My.Resources.OVHXLS_EndDate,
          "QDV_Names!L14", My.Resources.OVHXLS_CoreEstimate,
          "QDV_Names!L15", My.Resources.OVHXLS_Overhead_Task,
          "QDV_Names!L16", My.Resources.OVHXLS_Optional_Area,
          "QDV_Names!L17", My.Resources.OVHXLS_Year,
          "QDV_Names!L18", My.Resources.OVHXLS_Month,
          "QDV_Names!L21", My.Resources.OVHXLS_NumberDays,
          "QDV_Names!L22", My.Resources.OVHXLS_TotalAdditionalLiabilities,
          "QDV_Names!L23", My.Resources.OVHXLS_TotalAdditionalOutcome,
          "QDV_Names!L24", My.Resources.OVHXLS_TotalInvoicing,
          "QDV_Names!L25", My.Resources.OVHXLS_TotalIncome,
          "QDV_Names!L26", My.Resources.OVHXLS_CurveMnemonic,
          "QDV_Names!L27", My.Resources.OVHXLS_PaymentPeriod,
          "QDV_Names!L28", My.Resources.OVHXLS_OutcomeAdditionalLiabilities,
          "QDV_Names!L29", My.Resources.OVHXLS_IncomeInvoicing,
          "QDV_Names!L30", My.Resources.OVHXLS_ListedResources,
          "QDV_Names!L31", My.Resources.OVHXLS_Sum,
          "QDV_Names!I1", My.Resources.BoQXLS_Item,
          "QDV_Names!I2", My.Resources.BoQXLS_Description,
          "QDV_Names!I3", My.Resources.BoQXLS_Unit,
          "QDV_Names!I4", My.Resources.BoQXLS_Quantity,
          "QDV_Names!I5", My.Resources.OVHXLS_IsOption,
          "QDV_Names!I6", My.Resources.OVHXLS_Repartition,
          "QDV_Names!I7", My.Resources.OVHXLS_TaskDescription,
          "QDV_Names!I8", My.Resources.BoQXLS_Cost,
          "QDV_Names!I9", My.Resources.BoQXLS_SellingPriceBeforeCoeff
    }
    '''This table contains replacement to do into LocalizationTbl.
    Private Shared LocalizationReplace() As String = New String() {
          My.Resources.OVHXLS_Summary05, vbLf,
          My.Resources.OVHXLS_Currency_in_USD, "CURRENCIES!F3",
          My.Resources.OVHXLS_USD_in_currency, "CURRENCIES!F3",
          My.Resources.OVHXLS_Total_amount_in_USD, "CURRENCIES!F3",
          My.Resources.OVHXLS_Net_cost__USD, "CURRENCIES!F3",
          My.Resources.OVHXLS_Selling_price__USD, "CURRENCIES!F3",
          My.Resources.OVHXLS_Public_Cost__USD, "CURRENCIES!F3",
          My.Resources.OVHXLS_Cost_after_Rebate__USD, "CURRENCIES!F3",
          My.Resources.OVHXLS_Rate__USD, "CURRENCIES!F3",
          My.Resources.OVHXLS_TotalCost__USD, "CURRENCIES!$F$3",
          My.Resources.OVHXLS_Cost__USD, "CURRENCIES!$F$3",
          My.Resources.OVHXLS_Number_of_Hour_per_unit, "I3",
          My.Resources.OVHXLS_Gross_time__Hour, "I3",
          My.Resources.OVHXLS_Net_time__Hour, "I3",
          My.Resources.OVHXLS_TotalTime__Hour, "$H$3",
          My.Resources.OVHXLS_TotalTimeOrQuantity__Hour, "$H$3",
          My.Resources.OVHXLS_Time__Hour, "$H$3",
          My.Resources.OVHXLS_TimeOrQuantity__Hour, "$H$3"
    }
    '''Localize name in a formula.
    Private Shared Function LocalizeName(Name As String) As String
        ' Turns a table address into a formula reference by replacing each fixed sheet token with
        ' the quoted name that Utility.SheetName returns for that tab. For example,
        ' "CURRENCIES!F3" becomes "'<currencies name>'!F3", while a bare address such as "I3" or
        ' "$H$3" comes back unchanged and stays relative to the sheet that receives the formula.
        ' Each Replace works on the result of the previous one, so an inserted sheet name that
        ' contains a later token would be rewritten again.
        Name = Name.Replace("SUMMARY", "'" & Utility.SheetName(My.Resources.Overhead_Tab_Summary) & "'")
        Name = Name.Replace("CURRENCIES", "'" & Utility.SheetName(My.Resources.Overhead_Tab_Currencies) & "'")
        Name = Name.Replace("MATERIAL", "'" & Utility.SheetName(My.Resources.Overhead_Tab_Material) & "'") 'Have to be before "MATERIAL this WORKFORCE because of SHEET NAME!"
        Name = Name.Replace("WORKFORCE", "'" & Utility.SheetName(My.Resources.Overhead_Tab_Workforce) & "'")
        Name = Name.Replace("FAMILIES", "'" & Utility.SheetName(My.Resources.Overhead_Tab_Families) & "'")
        Name = Name.Replace("PLANNER", "'" & Utility.SheetName(My.Resources.Overhead_Tab_Planner) & "'")
        Name = Name.Replace("CASHDATA", "'" & Utility.SheetName(My.Resources.Overhead_Tab_CashData) & "'")
        Name = Name.Replace("MANUFACTURERS", "'" & Utility.SheetName(My.Resources.Overhead_Tab_Manufacturers) & "'")
        Name = Name.Replace("SUPPLIERS", "'" & Utility.SheetName(My.Resources.Overhead_Tab_Suppliers) & "'")
        Name = Name.Replace("USER DEFINED FIELDS", "'" & Utility.SheetName(My.Resources.Overhead_Tab_UserDefinedFields) & "'") '"Have to be before Customs columns because of SHEET NAME!"
        Name = Name.Replace("CUSTOM COLUMNS", "'" & Utility.SheetName(My.Resources.Overhead_Tab_CustomColumns) & "'")
        ' The LIST BOX token has no tab of its own here; it resolves to the custom columns tab
        ' name.
        Name = Name.Replace("LIST BOX", "'" & Utility.SheetName(My.Resources.Overhead_Tab_CustomColumns) & "'")
        Name = Name.Replace("WBS", "'" & Utility.SheetName(My.Resources.Overhead_Tab_WBS) & "'")
        Return Name
    End Function
#End Region
    'Translate the Overhead Workbook.
    'MUST BE CALLED ONLY AFTER OVERHEAD WORKBOOK HAS BEEN CREATED OR TRANSFERED FROM DISK TO AVOID INFINITY LOOP!
    Public Shared Sub Localize(estimate As QDAPI.Estimate, workbook As SpreadsheetGear.IWorkbook)

        ' Without QDV_Names there is no place to read or store the localization stamp, so the
        ' workbook is left untouched.
        If workbook.Worksheets("QDV_Names") Is Nothing Then Exit Sub
        Dim ToLocalize As Boolean
        ' H1 holds the UI culture name and H2 the table length recorded by the last completed run.
        ' A missing or non-numeric H2 counts as 0, which cannot equal the length of the non-empty
        ' table, so localization then runs.
        Dim To_Tbl_S As String = workbook.Worksheets("QDV_Names").Cells(HC_S).Text
        Dim To_Tbl_N As Integer = 0
        If IsNothing(workbook.Worksheets("QDV_Names").Cells(HC_N).Value) = False Then
            If IsNumeric(workbook.Worksheets("QDV_Names").Cells(HC_N).Value) Then
                To_Tbl_N = CInt(workbook.Worksheets("QDV_Names").Cells(HC_N).Value)
            End If
        End If

        'Checks if localization is required.
        If Not (Threading.Thread.CurrentThread.CurrentUICulture.Name = To_Tbl_S) Or Not (To_Tbl_N = LocalizationTbl.Length) Then
            ' The pass runs again when the culture changed or LocalizationTbl changed size. Length
            ' counts both halves of every pair, so adding one address/text pair raises it by 2;
            ' for example, a stored 460 against a current 462 forces a full pass even under the
            ' same culture.
            ToLocalize = True
        Else
            ToLocalize = False
        End If

        ' The stamp is written only after every rename and localization step below. If any of them
        ' throws, the old stamp stays and the next call retries the whole pass.
        If ToLocalize Then
            'Rename all worksheets native QD sheets so that we can use virtualy the same names than those of the table.
            For Each Sheet As SpreadsheetGear.IWorksheet In workbook.Worksheets()
                ' The first pass moves native sheets to temporary names "QDV_Sheet_" plus their
                ' index, so the final names chosen in the second pass cannot collide with a name
                ' another native sheet still holds, as when two languages swap tab names. CASHDATA
                ' sheets keep their current name throughout. A failed rename only shows a warning;
                ' the sheet is re-protected and the loop goes on.
                If Sheet.Cells("IV3").Text = "NATIVE" AndAlso Not Sheet.Cells("IV2").Text = "CASHDATA" Then
                    Sheet.Unprotect("")
                    Try
                        Sheet.Name = "QDV_Sheet_" & Sheet.Index
                    Catch ex As Exception
                        MsgBox("Cannot give temporary name '" & "QDV_Sheet_" & Sheet.Index & "'", MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                    End Try
                    Sheet.Protect("")
                End If
            Next

            'Rename these worksheets to the good name
            For Each Sheet As SpreadsheetGear.IWorksheet In workbook.Worksheets()
                ' The second pass picks the final localized name from the IV2 type and applies it
                ' through the estimate, so the estimate handles the actual rename.
                If Sheet.Cells("IV3").Text = "NATIVE" Then
                    Dim NewName As String = ""
                    Select Case Sheet.Cells("IV2").Text
                        Case "SUMMARY"
                            NewName = Utility.SheetName(My.Resources.Overhead_Tab_Summary)
                        Case "CURRENCIES"
                            NewName = Utility.SheetName(My.Resources.Overhead_Tab_Currencies)
                        Case "MATERIAL"
                            ' Only the material sheet whose IV4 set of fields is itself "MATERIAL"
                            ' gets the tab name; material sheets of other kinds are skipped here,
                            ' and the workforce case follows the same rule.
                            If Sheet.Cells("IV4").Text <> "MATERIAL" Then Continue For
                            NewName = Utility.SheetName(My.Resources.Overhead_Tab_Material)
                        Case "WORKFORCE"
                            If Sheet.Cells("IV4").Text <> "WORKFORCE" Then Continue For
                            NewName = Utility.SheetName(My.Resources.Overhead_Tab_Workforce)
                        Case "FAMILIES"
                            NewName = Utility.SheetName(My.Resources.Overhead_Tab_Families)
                        Case "PLANNER"
                            NewName = Utility.SheetName(My.Resources.Overhead_Tab_Planner)
                        ' CASHDATA, LIST BOX and unlisted types such as TIMEFRAMEM and TIMEFRAMEW
                        ' leave NewName empty, so this pass does not rename them.
                        ' AdaptNamesAccordingToMnemonics is the method in this class that names
                        ' material, workforce, timeframe and list box sheets from their
                        ' definitions.
                        Case "CASHDATA"
                        Case "MANUFACTURERS"
                            NewName = Utility.SheetName(My.Resources.Overhead_Tab_Manufacturers)
                        Case "SUPPLIERS"
                            NewName = Utility.SheetName(My.Resources.Overhead_Tab_Suppliers)
                        Case "USER DEFINED FIELDS"
                            NewName = Utility.SheetName(My.Resources.Overhead_Tab_UserDefinedFields)
                        Case "CUSTOM COLUMNS"
                            NewName = Utility.SheetName(My.Resources.Overhead_Tab_CustomColumns)
                        Case "LIST BOX"
                        Case "WBS"
                            NewName = Utility.SheetName(My.Resources.Overhead_Tab_WBS)
                        Case Else
                    End Select
                    If NewName <> "" Then
                        estimate.ChangeOverheadSheetName(Sheet, NewName, True, "", False)
                    End If
                End If
            Next

            'Localize all the worksheet for whitch we may localize
            For Each Sheet As SpreadsheetGear.IWorksheet In workbook.Worksheets()
                ' User sheets are never localized. Every other sheet, including QDV_Names, goes to
                ' LocalizeWorksheet, which does nothing for a sheet whose type resolves to empty.
                If Not QDAPI.Estimate.IsUserSheet(Sheet) Then LocalizeWorksheet(Sheet, estimate)
            Next

            'Memorize current UI Culture.Name and the size of the table
            With workbook.Worksheets("QDV_Names")
                .Unprotect("")
                ' Records the culture and table size that the check above compares against on the
                ' next call.
                .Cells(HC_S).Value = Threading.Thread.CurrentThread.CurrentUICulture.Name
                .Cells(HC_N).Value = LocalizationTbl.Length
                .Protect("")
            End With

        End If
    End Sub

    '''Localize worksheet.
    Public Shared Sub LocalizeWorksheet(worksheet As SpreadsheetGear.IWorksheet, estimate As QDAPI.Estimate)

        worksheet.Unprotect("")
        Dim SheetType As String = ""
        ' QDV_Names is identified by its name rather than by an IV2 tag, because its table entries
        ' are prefixed "QDV_Names!".
        If worksheet.Name = "QDV_Names" Then
            SheetType = worksheet.Name
        Else
            SheetType = worksheet.Cells("IV2").Text
        End If

        If Not SheetType = "" Then
            'Translate fields in workbook thanks to the table.
            For i As Integer = 0 To LocalizationTbl.Length - 2 Step 2
                Dim Address As String = LocalizationTbl(i)           'Where we have to put the translation.
                ' For SheetType "MATERIAL", "MATERIAL!D3" passes the prefix test and the Replace
                ' leaves "D3", the cell on this worksheet that receives the text.
                If Address.StartsWith(SheetType) Then
                    Address = Address.Replace(SheetType & "!", "")
                    Dim FieldName As String = LocalizationTbl(i + 1)     'The translation of the name.
                    'Select the special Sheets.
                    Select Case FieldName
                        Case My.Resources.OVHXLS_Rate
                            ' Cells(0, 5) is column F, which the table labels through
                            ' "TIMEFRAMEW!F6". When that column is shown, the rate, total time and
                            ' time headings switch to their "or factor" and "or quantity"
                            ' wordings. HideShowSheetsAndColumns sets that column's visibility.
                            If (SheetType = "TIMEFRAMEW") AndAlso Not (worksheet.Cells(0, 5).EntireColumn.Hidden) Then
                                FieldName = My.Resources.OVHXLS_RateOrFactor
                            End If
                        Case My.Resources.OVHXLS_TotalTime__Hour
                            If (SheetType = "TIMEFRAMEW") AndAlso Not (worksheet.Cells(0, 5).EntireColumn.Hidden) Then
                                FieldName = My.Resources.OVHXLS_TotalTimeOrQuantity__Hour
                            End If
                        Case My.Resources.OVHXLS_Time__Hour
                            If (SheetType = "TIMEFRAMEW") AndAlso Not (worksheet.Cells(0, 5).EntireColumn.Hidden) Then
                                FieldName = My.Resources.OVHXLS_TimeOrQuantity__Hour
                            End If
                        Case My.Resources.OVHXLS_Negotiation
                            ' Estimate display flags decide whether the negotiation and efficiency
                            ' headings use their percentage wording.
                            If estimate.DisplayOptions.GetFlag(QDAPI.clDisplayOptions.FL.ShowRebateColumn) Then
                                FieldName = My.Resources.OVHXLS_NegotiationPct
                            End If
                        Case My.Resources.OVHXLS_Efficiency
                            If estimate.DisplayOptions.GetFlag(QDAPI.clDisplayOptions.FL.ShowEfficiencyColumn) Then
                                FieldName = My.Resources.OVHXLS_EfficiencyPct
                            End If
                        Case Else
                    End Select
                    Dim ReplaceStr As String = ""    'The replacement.
                    ' Only texts containing "{0}" are looked up in LocalizationReplace, by exact
                    ' match, and the first match wins. An unmatched template keeps ReplaceStr as
                    ' "", so the formulas built below would reference nothing.
                    If FieldName.Contains("{0}") Then
                        For r As Integer = 0 To LocalizationReplace.Length - 2 Step 2
                            If LocalizationReplace(r) = FieldName Then
                                ReplaceStr = LocalizeName(LocalizationReplace(r + 1))
                                ' On TIMEFRAMEW the hours-per-unit heading points at H3 instead of
                                ' the I3 used on WORKFORCE, in line with the table placing the
                                ' unit-of-list label at G3 there and at H3 on WORKFORCE.
                                If FieldName = My.Resources.OVHXLS_Number_of_Hour_per_unit Then
                                    If SheetType = "TIMEFRAMEW" Then
                                        ReplaceStr = LocalizeName("H3")
                                    End If
                                End If
                                Exit For
                            End If
                        Next r
                    End If
                    ' LocalizeName leaves vbLf unchanged, so this template gets a real line break
                    ' inline. The result no longer contains "{0}", so none of the formula branches
                    ' below apply and it is stored as a plain value.
                    If ReplaceStr = vbLf Then
                        FieldName = String.Format(FieldName, ReplaceStr)
                    End If
                    If FieldName IsNot Nothing Then
                        ' Builds a string formula around the localized reference R. "{0} x"
                        ' becomes =R & " x", "y {0}" becomes ="y "& R, and "y {0} x" becomes ="y
                        ' "& R & " x". The quotes added around String.Format close the literal
                        ' parts.
                        If FieldName.StartsWith("{0}") Then
                            FieldName = "=" & String.Format(FieldName, ReplaceStr & " & """) & """"
                        ElseIf FieldName.EndsWith("{0}") Then
                            FieldName = "=""" & String.Format(FieldName, """& " & ReplaceStr)
                        ElseIf FieldName.Contains("{0}") Then
                            FieldName = "=""" & String.Format(FieldName, """& " & ReplaceStr & " & """) & """"
                        End If
                    End If
                    ' Any text beginning with "=" is written as a formula and everything else as a
                    ' value, so a resource text that itself starts with "=" would also be treated
                    ' as a formula.
                    If FieldName.StartsWith("=") Then
                        worksheet.Cells(Address).Formula = FieldName
                    Else
                        worksheet.Cells(Address).Value = FieldName
                    End If
                End If
            Next i

            'Put the sheet names of where they have to be.
            'WARNING! It must be AFTER LOCALIZATION performance because A1 starts with sheet name in english!
            If (SheetType = "MATERIAL") OrElse (SheetType = "WORKFORCE") _
            OrElse (SheetType = "TIMEFRAMEM") OrElse (SheetType = "TIMEFRAMEW") OrElse (SheetType = "LIST BOX") OrElse (SheetType = "WBS") _
            Then
                ' A1 shows the sheet's current, possibly localized, name in upper case; for
                ' example, a sheet named "Material" gets "MATERIAL", which replaces any text the
                ' table loop put there.
                worksheet.Cells("A1").Value = worksheet.Name.ToUpper
            End If

            'Treat some specifics
            Select Case SheetType
                ' Timeframe sheets in the Hidden state are skipped. Visible and VeryHidden ones
                ' are passed to AdaptTimeFrameSheet together with the set of fields named in IV4.
                Case "TIMEFRAMEM"
                    If worksheet.Visible = SpreadsheetGear.SheetVisibility.Hidden Then
                        'In a template no more line of code to perform
                    Else
                        estimate.AdaptTimeFrameSheet(worksheet.Cells("IV4").Text, "", estimate.GetSetOfFieldInfo(worksheet.Cells("IV4").Text))
                    End If
                Case "TIMEFRAMEW"
                    If Not worksheet.Visible = SpreadsheetGear.SheetVisibility.Hidden Then
                        estimate.AdaptTimeFrameSheet(worksheet.Cells("IV4").Text, "", estimate.GetSetOfFieldInfo(worksheet.Cells("IV4").Text))
                    End If
                Case Else
            End Select
            worksheet.Protect("")
        End If
    End Sub

    '''Gets the column profile.
    '''Generaly used to hide or not a column.
    '''If worksheet is user, getting column profile is different from if worksheet is listbox or native.
    '''Parameters ColumnID2 and ColumnID3 are used only for user defined columns and essentially for listbox columns.
    '''Therefore, NONE of ColumnID2 and ColumnID3 is used for WBS.
    '''Parameters Column is here only for Summary purpose and is usefuly only when dealing with summary.
    Public Shared Function GetColumnProfile(ByVal estimate As QDAPI.Estimate,
                                            ByVal sheet As SpreadsheetGear.IWorksheet,
                                            ByVal ColumnID1 As String,
                                            Optional ByVal ColumnID2 As String = "",
                                            Optional ByVal ColumnID3 As String = "",
                                            Optional ByVal Column As Integer = 0) As QDAPI.UserProfile.Profile
        Dim SheetName As String = ""
        Dim SetOfFields As String = ""
        Dim TabType As String = ""
        ' A user sheet is keyed by its own name with tab type "USER" and an empty set of fields.
        ' Native and list sheets are described by their IV2, IV3 and IV4 marker cells instead.
        If QDAPI.Estimate.IsUserSheet(sheet) Then
            SheetName = sheet.Name
            TabType = "USER"
        Else
            SheetName = sheet.Cells("IV2").Text
            SetOfFields = sheet.Cells("IV4").Text
            TabType = sheet.Cells("IV3").Text
        End If

        Dim CID1 As String = ColumnID1
        ' Outside WBS, numbered column ids share one profile; for example, "Rates2" and
        ' "Definition5" are looked up as "Rates" and "Definition". WBS ids are used exactly as
        ' given.
        If Not SheetName = "WBS" Then
            If CID1.StartsWith("Definition") Then CID1 = "Definition"
            If CID1.StartsWith("Rates") Then CID1 = "Rates"
        End If
        ' A SellingFactor column is looked up as CostFactor when its header id in row 8 (index 7)
        ' names one of the estimate's cost fields. With the default Column of 0 this check is
        ' skipped, so callers that pass no column always get the SellingFactor profile.
        If CID1 = "SellingFactor" Then
            If Column > 0 Then
                Dim CostFieldName As String = sheet.Cells(7, Column).Text
                If estimate.CostFields.Contains(CostFieldName) Then CID1 = "CostFactor"
            End If
        End If

        GetColumnProfile = estimate.UserProfile.GetColumnProfile("O", SheetName, SetOfFields, TabType, CID1, ColumnID2, ColumnID3)
        If Not SheetName = "WBS" Then
            ' Only the exact ids "Definition" and "Rates" are forced read-only, because the test
            ' uses the original ColumnID1. A suffixed id such as "Rates2" keeps the Editable value
            ' from the profile.
            If ColumnID1 = "Definition" Then GetColumnProfile.Editable = False
            If ColumnID1 = "Rates" Then GetColumnProfile.Editable = False
        End If
    End Function

    '''Read sheet profiles and hide or show sheets in Overhead Workbook.
    Public Shared Function HideShowSheetsAndColumns(ByVal estimate As QDAPI.Estimate) As Boolean
        Dim Success As Boolean = True
        '''Unhide some not hideable worksheets
        For Each sheet As SpreadsheetGear.IWorksheet In estimate.GetOverheadWorkbook.Worksheets
            ' Sheets in the Hidden state are left alone. A VeryHidden sheet is made Visible again
            ' when its profile allows it, which undoes hiding done by the second loop of an
            ' earlier call.
            If Not sheet.Visible = SpreadsheetGear.SheetVisibility.Hidden Then
                If estimate.UserProfile.GetSheetProfile(sheet, False).Visible Then
                    'This line has to be on top level, not into an inclusion to avoid many treatements.
                    sheet.Visible = SpreadsheetGear.SheetVisibility.Visible
                    If Not QDAPI.Estimate.IsUserSheet(sheet) Then
                        Dim SheetBusyness As String = sheet.Cells("IV2").Text
                        ' These three sheet types get their sheet visibility from the profile, but
                        ' their columns are not changed here.
                        If (SheetBusyness = "CUSTOM COLUMNS") OrElse
                           (SheetBusyness = "CASHDATA") OrElse
                           (SheetBusyness = "SUMMARY") _
                        Then
                            Continue For
                        End If
                        '''If gantt office things
                        If SheetBusyness = "WBS" Then
                            ' WBS column ids sit in row 8 (index 7), and a "#FreeField#" column
                            ' takes its second id from row 9 (index 8).
                            sheet.Unprotect("")
                            For j As Integer = 0 To QDAPI.Estimate.GetLastColumn(sheet)
                                Dim ColumnID1 As String = sheet.Cells(7, j).Text
                                Dim ColumnID2 As String = If(ColumnID1 = "#FreeField#", sheet.Cells(8, j).Text, "")
                                Dim ColumnID3 As String = ""
                                sheet.Cells(0, j).EntireColumn.Hidden = Not (GetColumnProfile(estimate, sheet, ColumnID1, ColumnID2, ColumnID3).Visible)
                            Next j
                            sheet.Protect("")
                        Else
                            sheet.Unprotect("")
                            ' On the other sheets, column ids are read from a row below the data.
                            ' For example, a last data row index of 40 means the ids are read from
                            ' index 49, which is Excel row 50.
                            Dim lastRow As Integer = QDAPI.Estimate.GetLastRow(sheet)
                            For j As Integer = 0 To QDAPI.Estimate.GetLastColumn(sheet)
                                '''For Material, Workforce, Timeframe with timing TM
                                If (j >= 5) AndAlso (j <= 7) AndAlso (sheet.Cells("IV2").Text = "TIMEFRAMEM") Then
                                    sheet.Cells(0, j).EntireColumn.Hidden = True
                                    Continue For
                                End If

                                '''For timeframe with timing TW
                                If ((j = 5) OrElse (j = 11)) AndAlso (sheet.Cells("IV2").Text = "TIMEFRAMEW") Then
                                    ' On TIMEFRAMEW, columns F and L can only appear when the
                                    ' sheet's set of fields is numeric, and then only if their
                                    ' profile allows. These are the columns whose visibility
                                    ' LocalizeWorksheet checks when choosing headings.
                                    If estimate.GetSetOfFieldInfo(sheet.Cells("IV4").Text).DataType = QDAPI.Common.EDataType.Numeric Then
                                        Dim CID1 As String = sheet.Cells(lastRow + 9, j).Text
                                        sheet.Cells(0, j).EntireColumn.Hidden = Not (GetColumnProfile(estimate, sheet, CID1, , , j).Visible)
                                    Else
                                        sheet.Cells(0, j).EntireColumn.Hidden = True
                                    End If
                                    Continue For
                                End If

                                Dim ColumnID1 As String = sheet.Cells(lastRow + 9, j).Text
                                sheet.Cells(0, j).EntireColumn.Hidden = Not (GetColumnProfile(estimate, sheet, ColumnID1, , , j).Visible)
                            Next j
                            sheet.Protect("")
                        End If
                    End If
                End If
            End If
        Next sheet

        'Now hiding not wanted sheets.
        For Each sheet As SpreadsheetGear.IWorksheet In estimate.GetOverheadWorkbook.Worksheets
            ' The second loop hides sheets whose profile is invisible, limited to those the
            ' estimate reports as hideable. If a sheet cannot be hidden, the exception is
            ' absorbed, the method returns False, and the remaining sheets are still processed.
            If QDAPI.Estimate.IsHideableSheet(sheet) Then
                'sheet hiding part
                If Not estimate.UserProfile.GetSheetProfile(sheet, False).Visible Then
                    Try
                        sheet.Visible = SpreadsheetGear.SheetVisibility.VeryHidden
                    Catch ex As Exception
                        Success = False
                    End Try
                End If
            End If
        Next sheet

        ' Runs after the profile pass so that its summary-mode rules take precedence over profile
        ' visibility on material and workforce sheets.
        SetColumnsVisibility(estimate)

        Return Success
    End Function

    ''' <summary>
    ''' Sets the selling-factor and selling-price columns of material and workforce sheets from
    ''' their profiles, then hides more of them according to the mode in O3 of the summary sheet and
    ''' the value in IK1. Profile visibility is applied first and the mode rules after it; in the
    ''' other order, the profile could show columns the mode hides. If several sheets are typed
    ''' SUMMARY, the last one found is used.
    ''' </summary>
    Public Shared Sub SetColumnsVisibility(ByVal estimate As QDAPI.Estimate)
        Dim Sheet As SpreadsheetGear.IWorksheet = Nothing
        Dim SummarySheetName As String = ""
        For Each SheetWB As SpreadsheetGear.IWorksheet In estimate.GetOverheadWorkbook.Worksheets
            Dim SheetType As String = SheetWB.Cells("IV2").Text
            If SheetType = "SUMMARY" Then SummarySheetName = SheetWB.Name
        Next

        For Each Sheet In estimate.GetOverheadWorkbook.Worksheets
            ' Reads the type through the merge area, so a value in a merged block that includes
            ' IV2 is still found.
            Dim SheetType As String = Sheet.Range("IV2").MergeArea.Text
            'Material???
            If SheetType = "MATERIAL" Then
                Dim Mode As Object = estimate.GetOverheadWorkbook.Worksheets(SummarySheetName).Range("O3").Value
                If Mode = 2 Then
                    Sheet.Unprotect("")
                    Sheet.Range("I:J").EntireColumn.Hidden = Not (GetColumnProfile(estimate, Sheet, "SellingFactor").Visible)
                    Sheet.Range("K:L").EntireColumn.Hidden = Not (GetColumnProfile(estimate, Sheet, "Selling").Visible)
                    If Not (Sheet.Range("IK1").Value = 2) Then
                        Sheet.Range("I:L").EntireColumn.Hidden = True
                    End If
                    PositionSelectionOnVisibleCell(Sheet, True)
                    Sheet.Protect("")
                ElseIf (Mode = 3) OrElse (Mode = 4) Then
                    Sheet.Unprotect("")
                    Sheet.Range("I:J").EntireColumn.Hidden = Not (GetColumnProfile(estimate, Sheet, "SellingFactor").Visible)
                    Sheet.Range("K:L").EntireColumn.Hidden = Not (GetColumnProfile(estimate, Sheet, "Selling").Visible)
                    Sheet.Range("I:I").EntireColumn.Hidden = True
                    If Not (Sheet.Range("IK1").Value = 2) Then
                        Sheet.Range("I:L").EntireColumn.Hidden = True
                    End If
                    PositionSelectionOnVisibleCell(Sheet, True)
                    Sheet.Protect("")
                Else
                    ' Modes other than 2, 3 and 4 hide both factor columns I:J, keeping at most
                    ' the selling-price columns K:L.
                    Sheet.Unprotect("")
                    Sheet.Range("I:J").EntireColumn.Hidden = Not (GetColumnProfile(estimate, Sheet, "SellingFactor").Visible)
                    Sheet.Range("K:L").EntireColumn.Hidden = Not (GetColumnProfile(estimate, Sheet, "Selling").Visible)
                    Sheet.Range("I:J").EntireColumn.Hidden = True
                    If Not (Sheet.Range("IK1").Value = 2) Then
                        Sheet.Range("I:L").EntireColumn.Hidden = True
                    End If
                    PositionSelectionOnVisibleCell(Sheet, True)
                    Sheet.Protect("")
                End If

                'Workforce???
            ElseIf SheetType = "WORKFORCE" Then
                ' Workforce sheets follow the same scheme one block further right: P:Q are the
                ' factor columns, R:T the selling-price columns, and P:T the whole block.
                Dim Mode As Object = estimate.GetOverheadWorkbook.Worksheets(SummarySheetName).Range("O3").Value
                If Mode = 2 Then
                    Sheet.Unprotect("")
                    Sheet.Range("P:Q").EntireColumn.Hidden = Not (GetColumnProfile(estimate, Sheet, "SellingFactor").Visible)
                    Sheet.Range("R:T").EntireColumn.Hidden = Not (GetColumnProfile(estimate, Sheet, "Selling").Visible)
                    If Not (Sheet.Range("IK1").Value = 2) Then
                        Sheet.Range("P:T").EntireColumn.Hidden = True
                    End If
                    PositionSelectionOnVisibleCell(Sheet, True)
                    Sheet.Protect("")
                ElseIf (Mode = 3) OrElse (Mode = 4) Then
                    Sheet.Unprotect("")
                    Sheet.Range("P:Q").EntireColumn.Hidden = Not (GetColumnProfile(estimate, Sheet, "SellingFactor").Visible)
                    Sheet.Range("R:T").EntireColumn.Hidden = Not (GetColumnProfile(estimate, Sheet, "Selling").Visible)
                    Sheet.Range("P:P").EntireColumn.Hidden = True
                    If Not (Sheet.Range("IK1").Value = 2) Then
                        Sheet.Range("P:T").EntireColumn.Hidden = True
                    End If
                    PositionSelectionOnVisibleCell(Sheet, True)
                    Sheet.Protect("")
                Else
                    Sheet.Unprotect("")
                    Sheet.Range("P:Q").EntireColumn.Hidden = Not (GetColumnProfile(estimate, Sheet, "SellingFactor").Visible)
                    Sheet.Range("R:T").EntireColumn.Hidden = Not (GetColumnProfile(estimate, Sheet, "Selling").Visible)
                    Sheet.Range("P:Q").EntireColumn.Hidden = True
                    If Not (Sheet.Range("IK1").Value = 2) Then
                        Sheet.Range("P:T").EntireColumn.Hidden = True
                    End If
                    PositionSelectionOnVisibleCell(Sheet, True)
                    Sheet.Protect("")
                End If
            End If
        Next Sheet

    End Sub

    '''On return, Sheet's selected cell is on a not hidden cell
    Public Shared Sub PositionSelectionOnVisibleCell(Sheet As SpreadsheetGear.IWorksheet, StayOnRowInsteadOfColumn As Boolean)
        'Stay on LineInsteadOfColumn = TRUE
        Dim rng As SpreadsheetGear.IRange = Sheet.WindowInfo.ActiveCell
        ' With StayOnRowInsteadOfColumn, the search walks left from the active column to the first
        ' column that is not hidden and has a width above 0, then activates it on the same row.
        ' For example, with the active cell in K and I:L hidden, columns 10, 9 and 8 are skipped
        ' and H is selected. If nothing is found down to column A, the selection does not change.
        Dim lin As Integer = rng.Row
        Dim col As Integer = rng.Column
        Dim w As Integer = 0
        If StayOnRowInsteadOfColumn Then
            w = col
            Do While w >= 0
                If Not (Sheet.Range(0, w, 0, w).EntireColumn.Hidden) And (Sheet.Range(0, w, 0, w).EntireColumn.Width > 0) Then
                    Sheet.Range(lin, w, lin, w).Activate()
                    Exit Sub
                End If
                w -= 1
            Loop
        Else        'Stay on LineInsteadOfColumn = FALSE
            ' Otherwise the search walks upward over rows that are hidden or have zero height,
            ' keeping the same column.
            w = lin
            Do While w >= 0
                If Not (Sheet.Range(w, 0, w, 0).EntireRow.Hidden) And (Sheet.Range(w, 0, w, 0).EntireRow.Height > 0) Then
                    Sheet.Range(w, col, w, col).Activate()
                    Exit Sub
                End If
                w -= 1
            Loop
        End If
    End Sub

    '''Adapt the names according to the mnemonics.
    Public Shared Sub AdaptNamesAccordingToMnemonics(estimate As QDAPI.Estimate)

        ' One definition map, keyed by column id, supplies every sheet name and header rewritten
        ' in this method.
        Dim map As Dictionary(Of String, QDAPI.ColumnDefiner) = estimate.GetColumnDefinitionMap()

        For Each Sheet As SpreadsheetGear.IWorksheet In estimate.GetOverheadWorkbook.Worksheets
            ' Only sheets in the Visible state are renamed or relabelled; Hidden and VeryHidden
            ' sheets are skipped.
            If Sheet.Visible = SpreadsheetGear.SheetVisibility.Visible Then
                Dim lin As Integer = 0
                ' lin is the row just below the data, and a non-empty cell there (or in lin + 1)
                ' stops the matching header in row 5 (or row 6) from being rewritten. Sheets that
                ' CanSetRowsInSheet rejects use lin = 0, so the check reads rows 1 and 2 instead.
                If CanSetRowsInSheet(Sheet) Then
                    lin = QDAPI.Estimate.GetLastRow(Sheet) + 6
                End If
                'Changes sheet names
                Select Case Sheet.Cells("IV2").Text  'According to Sheet type.
                    Case "MATERIAL", "WORKFORCE", "TIMEFRAMEM", "TIMEFRAMEW"
                        Dim Kind As String = Sheet.Cells("IV4").Text
                        If Kind = "" Then Exit Select
                        ' Kind sheets are looked up by their IV4 kind plus "_KindID"; for example,
                        ' kind "X" uses key "X_KindID", and a kind missing from the map keeps the
                        ' current sheet name.
                        Dim ID As String = Kind & "_" & "KindID"
                        If map.ContainsKey(ID) Then
                            estimate.ChangeOverheadSheetName(Sheet, map(ID).SetOfFieldNameL(""), False, Kind, True)
                        End If
                    Case "LIST BOX"
                        Dim ListColumnID = Sheet.Cells("IV4").Text
                        If ListColumnID <> "" AndAlso map.ContainsKey(ListColumnID) Then
                            Dim ColumnDefiner As QDAPI.ColumnDefiner = map(ListColumnID)
                            Dim ShownName As String = ColumnDefiner.ShownFieldNameL("")

                            'Check if there's any change regarding the Lender/Borrower name: if so, adapt the sheetname accordingly
                            If Sheet.Cells("IV5").Text <> "" Then
                                ShownName = ShownName & "_" & (Sheet.Cells("IV6").Text)
                                estimate.ChangeOverheadSheetName(Sheet, ShownName, False, "", False)
                            Else
                                estimate.ChangeOverheadSheetName(Sheet, ShownName, False, ListColumnID, False)
                            End If
                        End If

                        '''WBS
                    Case "WBS"
                        Sheet.Unprotect("")
                        ' WBS sheets get outline symbols shown, with summary rows placed above
                        ' their detail rows.
                        Sheet.WindowInfo.DisplayOutline = True
                        Sheet.Outline.SummaryRow = SpreadsheetGear.SummaryRow.Above
                        Sheet.Protect("")
                End Select

                Dim SheetType As String = Sheet.Cells("IV2").Text

                'Change sheet column names for
                Select Case SheetType
                    ' Only these sheet types get their column headers rewritten; every other type
                    ' moves on to the next sheet.
                    Case "CURRENCIES",
                         "MATERIAL",
                         "WORKFORCE",
                         "TIMEFRAMEM",
                         "TIMEFRAMEW",
                         "FAMILIES",
                         "PLANNER",
                         "MANUFACTURERS",
                         "SUPPLIERS",
                         "USER DEFINED FIELDS",
                         "CUSTOM COLUMNS",
                         "LIST BOX"
                        'Keep working
                    Case Else
                        'We go to next Sheet
                        Continue For
                End Select

                Dim lastCC As Integer = QDAPI.Estimate.GetLastColumn(Sheet)
                ' Header rewriting starts at column C, or at column B for the four name-list sheet
                ' types.
                Dim cc0 As Integer = 2
                If (SheetType = "MANUFACTURERS") OrElse (SheetType = "FAMILIES") OrElse (SheetType = "SUPPLIERS") OrElse (SheetType = "USER DEFINED FIELDS") Then
                    cc0 = 1
                End If
                For cc As Integer = cc0 To lastCC
                    ' Protection is lifted and restored once per column, so the sheet is protected
                    ' again after each column's writes.
                    Sheet.Unprotect("")

                    'Case of Total column
                    Dim CleanColNam As String = Sheet.Cells(7, cc).Text
                    If Not CleanColNam = "" Then
                        If map.ContainsKey(CleanColNam) Then
                            Dim ColumnDefiner As QDAPI.ColumnDefiner = map(CleanColNam)
                            Dim DoIt As Boolean = False
                            Select Case estimate.GetColumnKind(Sheet, cc)
                                Case QDAPI.Estimate.SortOfColumn.Total
                                    'Write total column name
                                    If (Not ColumnDefiner.SetOfFieldNameL("") = "") And (Sheet.Cells(lin, cc).Text = "") Then
                                        Sheet.Cells(4, cc).Value = ColumnDefiner.SetOfFieldNameL("")
                                    End If
                                    Select Case ColumnDefiner.HardColumnName
                                        Case "CoefficientMT", "CoefficientMTPct",
                                             "CoefficientWF", "CoefficientWFPct",
                                             "Rebate",
                                             "PublicCost", "CostAfterRebate",
                                             "GrossTime", "TotalTime"
                                            DoIt = True
                                    End Select
                                Case QDAPI.Estimate.SortOfColumn.Quantity,
                                     QDAPI.Estimate.SortOfColumn.MaterialPrice, QDAPI.Estimate.SortOfColumn.TimeFramePrice, QDAPI.Estimate.SortOfColumn.PhasePrice
                                    'Sub title
                                    If Sheet.Cells(lin, cc).Text = "" Then
                                        Sheet.Cells(4, cc).Value = ColumnDefiner.ParentNameL("")
                                    End If
                                    DoIt = True
                            End Select
                            If DoIt Then
                                ' Row 6 holds the same headings that LocalizationTbl writes for
                                ' entries such as "MATERIAL!C6", so whichever of the two methods
                                ' runs later decides the text.
                                If (Sheet.Cells(lin + 1, cc).Text = "") Then
                                    Sheet.Cells(5, cc).Value = ColumnDefiner.ShownFieldNameL("")
                                End If
                                ' Row 9 (index 8) may name a second column, with hashes removed
                                ' before the lookup; for example, "#ABC" looks up "ABC". When it
                                ' is found and row lin + 1 is empty, the heading gets the "for"
                                ' text and that column's name, plus the currency text if a hash
                                ' was present.
                                Dim St As String = Sheet.Cells(8, cc).Text       'may include IterationString
                                Dim Col As String = St.Replace("#", "")      'Remove hash to get real ColumnID
                                If (Not Col = "") AndAlso (map.ContainsKey(Col) And (Sheet.Cells(lin + 1, cc).Text = "")) Then
                                    Dim ColumnDefiner2 As QDAPI.ColumnDefiner = map(Col)
                                    If St.Contains("#") Then
                                        Sheet.Cells(5, cc).Value = ColumnDefiner.ShownFieldNameL("") & " " & My.Resources.Overhead_For & " " & ColumnDefiner2.ShownName("") & " " & My.Resources.ExpressedInCurrency
                                    Else
                                        Sheet.Cells(5, cc).Value = ColumnDefiner.ShownFieldNameL("") & " " & My.Resources.Overhead_For & " " & ColumnDefiner2.ShownName("")
                                    End If
                                End If
                            End If
                        End If
                    End If
                    Sheet.Protect("")
                Next cc
            End If
        Next Sheet
    End Sub

    '''Return True if we can add a row in the sheet in HideShowSheetsAndColumns procedure.
    Public Shared Function CanSetRowsInSheet(Sheet As SpreadsheetGear.IWorksheet) As Boolean
        ' In this class, the result is used by AdaptNamesAccordingToMnemonics to decide whether
        ' lin comes from the last data row. Types not listed here, such as SUMMARY, WBS and
        ' QDV_Names, fall through with False, the same as CASHDATA and CUSTOM COLUMNS.
        Dim CanSet As Boolean = False
        Select Case Sheet.Range("IV2").MergeArea.Text
            Case "MATERIAL" : CanSet = True
            Case "WORKFORCE" : CanSet = True
            Case "TIMEFRAMEM" : CanSet = True
            Case "TIMEFRAMEW" : CanSet = True
            Case "LIST BOX" : CanSet = True
            Case "CURRENCIES" : CanSet = True
            Case "FAMILIES" : CanSet = True
            Case "PLANNER" : CanSet = True
            Case "CASHDATA" : CanSet = False
            Case "MANUFACTURERS" : CanSet = True
            Case "SUPPLIERS" : CanSet = True
            Case "USER DEFINED FIELDS" : CanSet = True
            Case "CUSTOM COLUMNS" : CanSet = False
        End Select
        Return CanSet
    End Function
End Class
