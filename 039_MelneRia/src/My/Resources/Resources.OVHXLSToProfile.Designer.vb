Namespace My.Resources

    Partial Public Module Resources

        Public ReadOnly Property OVHXLS_Summary03() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Summary03", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Summary04() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Summary04", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Summary05() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Summary05", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Summary07() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Summary07", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_SUPPLIER_NAME() As String
            Get
                Return ResourceManager.GetString("OVHXLS_SUPPLIER_NAME", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_SUPPLIERS() As String
            Get
                Return ResourceManager.GetString("OVHXLS_SUPPLIERS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_TakeInCashFlowCurve() As String
            Get
                Return ResourceManager.GetString("OVHXLS_TakeInCashFlowCurve", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_TaskDescription() As String
            Get
                Return ResourceManager.GetString("OVHXLS_TaskDescription", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_This_list_is() As String
            Get
                Return ResourceManager.GetString("OVHXLS_This_list_is", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Time__Hour() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Time__Hour", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_TimeOrQuantity__Hour() As String
            Get
                Return ResourceManager.GetString("OVHXLS_TimeOrQuantity__Hour", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Total() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Total", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Total_amount_in_currency() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Total_amount_in_currency", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Total_amount_in_USD() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Total_amount_in_USD", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_TOTAL_CORE_ESTIMATE() As String
            Get
                Return ResourceManager.GetString("OVHXLS_TOTAL_CORE_ESTIMATE", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Total_items_with_forced_factors() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Total_items_with_forced_factors", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Total_items_without_forced_factors() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Total_items_without_forced_factors", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_TOTAL_OPTIONAL_AREA() As String
            Get
                Return ResourceManager.GetString("OVHXLS_TOTAL_OPTIONAL_AREA", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_TOTAL_OVERHEAD_TASK() As String
            Get
                Return ResourceManager.GetString("OVHXLS_TOTAL_OVERHEAD_TASK", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_TotalAdditionalLiabilities() As String
            Get
                Return ResourceManager.GetString("OVHXLS_TotalAdditionalLiabilities", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_TotalAdditionalOutcome() As String
            Get
                Return ResourceManager.GetString("OVHXLS_TotalAdditionalOutcome", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_TotalCost__USD() As String
            Get
                Return ResourceManager.GetString("OVHXLS_TotalCost__USD", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_TotalIncome() As String
            Get
                Return ResourceManager.GetString("OVHXLS_TotalIncome", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_TotalInvoicing() As String
            Get
                Return ResourceManager.GetString("OVHXLS_TotalInvoicing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_TotalLiabilities() As String
            Get
                Return ResourceManager.GetString("OVHXLS_TotalLiabilities", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_TotalOutcome() As String
            Get
                Return ResourceManager.GetString("OVHXLS_TotalOutcome", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_TOTALS() As String
            Get
                Return ResourceManager.GetString("OVHXLS_TOTALS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_TotalTime__Hour() As String
            Get
                Return ResourceManager.GetString("OVHXLS_TotalTime__Hour", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_TotalTimeOrQuantity__Hour() As String
            Get
                Return ResourceManager.GetString("OVHXLS_TotalTimeOrQuantity__Hour", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Unit() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Unit", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Unit_of_the_list() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Unit_of_the_list", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_USD_in_currency() As String
            Get
                Return ResourceManager.GetString("OVHXLS_USD_in_currency", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_USER_DEFINED_FIELDS() As String
            Get
                Return ResourceManager.GetString("OVHXLS_USER_DEFINED_FIELDS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_USER_FIELD_NAME() As String
            Get
                Return ResourceManager.GetString("OVHXLS_USER_FIELD_NAME", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Value() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Value", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_With_forced_factors() As String
            Get
                Return ResourceManager.GetString("OVHXLS_With_forced_factors", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Without_forced_factors() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Without_forced_factors", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Workforce() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Workforce", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_WORKFORCE_ITEM() As String
            Get
                Return ResourceManager.GetString("OVHXLS_WORKFORCE_ITEM", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Workforce_kind_by_Default() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Workforce_kind_by_Default", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_WORKFORCE_UPPER() As String
            Get
                Return ResourceManager.GetString("OVHXLS_WORKFORCE_UPPER", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Year() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Year", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OVHXLS_Yes() As String
            Get
                Return ResourceManager.GetString("OVHXLS_Yes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OwnerOfGuidHasBeenChanged() As String
            Get
                Return ResourceManager.GetString("OwnerOfGuidHasBeenChanged", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property OwnersInUse() As String
            Get
                Return ResourceManager.GetString("OwnersInUse", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PageXOfN() As String
            Get
                Return ResourceManager.GetString("PageXOfN", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PaintInPink() As String
            Get
                Return ResourceManager.GetString("PaintInPink", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ParentEstimateMustBeSavedBeforeChildCreation() As String
            Get
                Return ResourceManager.GetString("ParentEstimateMustBeSavedBeforeChildCreation", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ParentName() As String
            Get
                Return ResourceManager.GetString("ParentName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PasswordIsNotCorrect() As String
            Get
                Return ResourceManager.GetString("PasswordIsNotCorrect", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PasswordIsRequired() As String
            Get
                Return ResourceManager.GetString("PasswordIsRequired", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PasswordNotIdentical() As String
            Get
                Return ResourceManager.GetString("PasswordNotIdentical", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Paste() As String
            Get
                Return ResourceManager.GetString("Paste", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property paste_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("paste_16x16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property paste_variable_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("paste_variable_16", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property PasteAreaContainsOutlineInfo() As String
            Get
                Return ResourceManager.GetString("PasteAreaContainsOutlineInfo", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PasteBranch_Caption() As String
            Get
                Return ResourceManager.GetString("PasteBranch_Caption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PasteBranch_NextLevel() As String
            Get
                Return ResourceManager.GetString("PasteBranch_NextLevel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PasteBranch_Question() As String
            Get
                Return ResourceManager.GetString("PasteBranch_Question", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PasteBranch_SameLevel() As String
            Get
                Return ResourceManager.GetString("PasteBranch_SameLevel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PasteName() As String
            Get
                Return ResourceManager.GetString("PasteName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PasteNameOnlyAllowedInFreeAreas() As String
            Get
                Return ResourceManager.GetString("PasteNameOnlyAllowedInFreeAreas", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PasteValues() As String
            Get
                Return ResourceManager.GetString("PasteValues", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PastingRowsNotAllowed() As String
            Get
                Return ResourceManager.GetString("PastingRowsNotAllowed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Path() As String
            Get
                Return ResourceManager.GetString("Path", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PathX() As String
            Get
                Return ResourceManager.GetString("PathX", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PatternForXLMacros() As String
            Get
                Return ResourceManager.GetString("PatternForXLMacros", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PatternMinutesRemoveBordersWrong() As String
            Get
                Return ResourceManager.GetString("PatternMinutesRemoveBordersWrong", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PatternWBSAreaWrong() As String
            Get
                Return ResourceManager.GetString("PatternWBSAreaWrong", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PatternWBSIncludeDocumentsWrong() As String
            Get
                Return ResourceManager.GetString("PatternWBSIncludeDocumentsWrong", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PatternWBSRemoveBordersWrong() As String
            Get
                Return ResourceManager.GetString("PatternWBSRemoveBordersWrong", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PDFDocumentBuilt() As String
            Get
                Return ResourceManager.GetString("PDFDocumentBuilt", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Period() As String
            Get
                Return ResourceManager.GetString("Period", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PeriodDays() As String
            Get
                Return ResourceManager.GetString("PeriodDays", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PeriodDecades() As String
            Get
                Return ResourceManager.GetString("PeriodDecades", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PeriodMonths() As String
            Get
                Return ResourceManager.GetString("PeriodMonths", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PeriodQuaters() As String
            Get
                Return ResourceManager.GetString("PeriodQuaters", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Periods() As String
            Get
                Return ResourceManager.GetString("Periods", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PeriodWeeks() As String
            Get
                Return ResourceManager.GetString("PeriodWeeks", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PeriodYears() As String
            Get
                Return ResourceManager.GetString("PeriodYears", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PictureBox1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PictureBox1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property PinkMarksWillBeRemoved() As String
            Get
                Return ResourceManager.GetString("PinkMarksWillBeRemoved", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PivotReportInMultiReport() As String
            Get
                Return ResourceManager.GetString("PivotReportInMultiReport", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PlaceAllGanttTasksUnderThisGroup() As String
            Get
                Return ResourceManager.GetString("PlaceAllGanttTasksUnderThisGroup", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PlaceCursorInTheMinute() As String
            Get
                Return ResourceManager.GetString("PlaceCursorInTheMinute", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Planner() As String
            Get
                Return ResourceManager.GetString("Planner", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PlannerDataCannotBeLoaded() As String
            Get
                Return ResourceManager.GetString("PlannerDataCannotBeLoaded", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PlannerDataNotInSharedEstimate() As String
            Get
                Return ResourceManager.GetString("PlannerDataNotInSharedEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PlannerHeadingAsap() As String
            Get
                Return ResourceManager.GetString("PlannerHeadingAsap", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PlannerHeadingDone() As String
            Get
                Return ResourceManager.GetString("PlannerHeadingDone", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PlannerHeadingDuration() As String
            Get
                Return ResourceManager.GetString("PlannerHeadingDuration", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PlannerHeadingEndDate() As String
            Get
                Return ResourceManager.GetString("PlannerHeadingEndDate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PlannerHeadingEndTime() As String
            Get
                Return ResourceManager.GetString("PlannerHeadingEndTime", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PlannerHeadingKey() As String
            Get
                Return ResourceManager.GetString("PlannerHeadingKey", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PlannerHeadingMilestone() As String
            Get
                Return ResourceManager.GetString("PlannerHeadingMilestone", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PlannerHeadingOwner() As String
            Get
                Return ResourceManager.GetString("PlannerHeadingOwner", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PlannerHeadingStartDate() As String
            Get
                Return ResourceManager.GetString("PlannerHeadingStartDate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PlannerHeadingStartTime() As String
            Get
                Return ResourceManager.GetString("PlannerHeadingStartTime", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PlannerHeadingTask() As String
            Get
                Return ResourceManager.GetString("PlannerHeadingTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PlannerHeadingTaskDuration() As String
            Get
                Return ResourceManager.GetString("PlannerHeadingTaskDuration", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PlannerHeadingTaskType() As String
            Get
                Return ResourceManager.GetString("PlannerHeadingTaskType", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PlannerTaskFromQDVBrowserNoLongerExists() As String
            Get
                Return ResourceManager.GetString("PlannerTaskFromQDVBrowserNoLongerExists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PlannerTasks() As String
            Get
                Return ResourceManager.GetString("PlannerTasks", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PleaseCorrectDuplicateGuids() As String
            Get
                Return ResourceManager.GetString("PleaseCorrectDuplicateGuids", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PleaseDragToWBS() As String
            Get
                Return ResourceManager.GetString("PleaseDragToWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PleaseNoticeText() As String
            Get
                Return ResourceManager.GetString("PleaseNoticeText", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PleaseOpenMacro() As String
            Get
                Return ResourceManager.GetString("PleaseOpenMacro", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PleaseReindexWBS() As String
            Get
                Return ResourceManager.GetString("PleaseReindexWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PleaseRepairVisualStudio() As String
            Get
                Return ResourceManager.GetString("PleaseRepairVisualStudio", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PleaseSelectAnAction() As String
            Get
                Return ResourceManager.GetString("PleaseSelectAnAction", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PleaseSelectOneColumn() As String
            Get
                Return ResourceManager.GetString("PleaseSelectOneColumn", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PleaseTypeAValidNumber() As String
            Get
                Return ResourceManager.GetString("PleaseTypeAValidNumber", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PleaseWaitTillPagingIsFinishedBeforePrint() As String
            Get
                Return ResourceManager.GetString("PleaseWaitTillPagingIsFinishedBeforePrint", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PlusCurrency() As String
            Get
                Return ResourceManager.GetString("PlusCurrency", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PossibleChangesLost() As String
            Get
                Return ResourceManager.GetString("PossibleChangesLost", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PreferentialDatabaseNeeded() As String
            Get
                Return ResourceManager.GetString("PreferentialDatabaseNeeded", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Prefix_btnAddPrefix() As String
            Get
                Return ResourceManager.GetString("Prefix_btnAddPrefix", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Prefix_btnRemovePrefix() As String
            Get
                Return ResourceManager.GetString("Prefix_btnRemovePrefix", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Prefix_ChkGeneral() As String
            Get
                Return ResourceManager.GetString("Prefix_ChkGeneral", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Prefix_Create() As String
            Get
                Return ResourceManager.GetString("Prefix_Create", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Prefix_Delete() As String
            Get
                Return ResourceManager.GetString("Prefix_Delete", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Prefix_Fusion() As String
            Get
                Return ResourceManager.GetString("Prefix_Fusion", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Prefix_General() As String
            Get
                Return ResourceManager.GetString("Prefix_General", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Prefix_LblPrefix() As String
            Get
                Return ResourceManager.GetString("Prefix_LblPrefix", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Prefix_LblPrefixGeneral() As String
            Get
                Return ResourceManager.GetString("Prefix_LblPrefixGeneral", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Prefix_Personal() As String
            Get
                Return ResourceManager.GetString("Prefix_Personal", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Prefix_Save() As String
            Get
                Return ResourceManager.GetString("Prefix_Save", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Prefix_SaveFile() As String
            Get
                Return ResourceManager.GetString("Prefix_SaveFile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Prefix_Show() As String
            Get
                Return ResourceManager.GetString("Prefix_Show", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Prefix_Update() As String
            Get
                Return ResourceManager.GetString("Prefix_Update", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Prefix_Update1() As String
            Get
                Return ResourceManager.GetString("Prefix_Update1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Prefix_UpdateDistant() As String
            Get
                Return ResourceManager.GetString("Prefix_UpdateDistant", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PreparingPrintDocumentPleseWait() As String
            Get
                Return ResourceManager.GetString("PreparingPrintDocumentPleseWait", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PreparingTheExport() As String
            Get
                Return ResourceManager.GetString("PreparingTheExport", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PresetInside() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PresetInside", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property PresetNone() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PresetNone", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property PresetOutline() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PresetOutline", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property PressF3ForOccurences() As String
            Get
                Return ResourceManager.GetString("PressF3ForOccurences", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PreviewImpossible() As String
            Get
                Return ResourceManager.GetString("PreviewImpossible", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PrimarySorting() As String
            Get
                Return ResourceManager.GetString("PrimarySorting", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Print_CondensedReport() As String
            Get
                Return ResourceManager.GetString("Print_CondensedReport", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Print_FooterCenter() As String
            Get
                Return ResourceManager.GetString("Print_FooterCenter", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Print_FooterRight() As String
            Get
                Return ResourceManager.GetString("Print_FooterRight", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Print_MinutesTask() As String
            Get
                Return ResourceManager.GetString("Print_MinutesTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Print_Nomenclatures() As String
            Get
                Return ResourceManager.GetString("Print_Nomenclatures", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PrintBoQ_Caption() As String
            Get
                Return ResourceManager.GetString("PrintBoQ_Caption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PrintBoQ_ListEntry1() As String
            Get
                Return ResourceManager.GetString("PrintBoQ_ListEntry1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PrintBoQ_ListEntry2() As String
            Get
                Return ResourceManager.GetString("PrintBoQ_ListEntry2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PrintBoQ_ListEntry3() As String
            Get
                Return ResourceManager.GetString("PrintBoQ_ListEntry3", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PrintBoQ_ListEntry4() As String
            Get
                Return ResourceManager.GetString("PrintBoQ_ListEntry4", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PrinterDoesNotSupportPapersize() As String
            Get
                Return ResourceManager.GetString("PrinterDoesNotSupportPapersize", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PrinterNotAvailable() As String
            Get
                Return ResourceManager.GetString("PrinterNotAvailable", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PrintOrientation_Caption() As String
            Get
                Return ResourceManager.GetString("PrintOrientation_Caption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PrintOrientation_PrintLandscape() As String
            Get
                Return ResourceManager.GetString("PrintOrientation_PrintLandscape", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property PrintOrientation_PrintPortrait() As String
            Get
                Return ResourceManager.GetString("PrintOrientation_PrintPortrait", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Priority() As String
            Get
                Return ResourceManager.GetString("Priority", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProblemWritingChanges() As String
            Get
                Return ResourceManager.GetString("ProblemWritingChanges", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ProceedWithoutReference() As String
            Get
                Return ResourceManager.GetString("ProceedWithoutReference", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_Admin() As String
            Get
                Return ResourceManager.GetString("Profile_Admin", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_Breakdown() As String
            Get
                Return ResourceManager.GetString("Profile_Breakdown", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_BuiltInFunctions() As String
            Get
                Return ResourceManager.GetString("Profile_BuiltInFunctions", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_Column() As String
            Get
                Return ResourceManager.GetString("Profile_Column", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_CostFactor() As String
            Get
                Return ResourceManager.GetString("Profile_CostFactor", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_Costs() As String
            Get
                Return ResourceManager.GetString("Profile_Costs", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_CreateAndEditCashCurves() As String
            Get
                Return ResourceManager.GetString("Profile_CreateAndEditCashCurves", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_CreateCurves() As String
            Get
                Return ResourceManager.GetString("Profile_CreateCurves", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_DbaseSettings() As String
            Get
                Return ResourceManager.GetString("Profile_DbaseSettings", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_Defaults() As String
            Get
                Return ResourceManager.GetString("Profile_Defaults", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_Definition() As String
            Get
                Return ResourceManager.GetString("Profile_Definition", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_DisplayOptions() As String
            Get
                Return ResourceManager.GetString("Profile_DisplayOptions", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_Editable() As String
            Get
                Return ResourceManager.GetString("Profile_Editable", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_EditAnalyticalReportsAndDataSources() As String
            Get
                Return ResourceManager.GetString("Profile_EditAnalyticalReportsAndDataSources", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_EditEvents() As String
            Get
                Return ResourceManager.GetString("Profile_EditEvents", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_EditingOptions() As String
            Get
                Return ResourceManager.GetString("Profile_EditingOptions", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_EditMacros() As String
            Get
                Return ResourceManager.GetString("Profile_EditMacros", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_EditReport() As String
            Get
                Return ResourceManager.GetString("Profile_EditReport", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_EditReports() As String
            Get
                Return ResourceManager.GetString("Profile_EditReports", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_EditRequests() As String
            Get
                Return ResourceManager.GetString("Profile_EditRequests", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_EditUserProfile() As String
            Get
                Return ResourceManager.GetString("Profile_EditUserProfile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_Efficiency() As String
            Get
                Return ResourceManager.GetString("Profile_Efficiency", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_ExcelMacros() As String
            Get
                Return ResourceManager.GetString("Profile_ExcelMacros", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_ExportOverheadWithFormulas() As String
            Get
                Return ResourceManager.GetString("Profile_ExportOverheadWithFormulas", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_ForcedSellingMinutes() As String
            Get
                Return ResourceManager.GetString("Profile_ForcedSellingMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_ForcedSellingWBS() As String
            Get
                Return ResourceManager.GetString("Profile_ForcedSellingWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_Formatting() As String
            Get
                Return ResourceManager.GetString("Profile_Formatting", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_FreeBottomArea() As String
            Get
                Return ResourceManager.GetString("Profile_FreeBottomArea", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_FullName() As String
            Get
                Return ResourceManager.GetString("Profile_FullName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_General() As String
            Get
                Return ResourceManager.GetString("Profile_General", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_GeneralSettings() As String
            Get
                Return ResourceManager.GetString("Profile_GeneralSettings", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_GlobalVariables() As String
            Get
                Return ResourceManager.GetString("Profile_GlobalVariables", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_ImportOverheadSheets() As String
            Get
                Return ResourceManager.GetString("Profile_ImportOverheadSheets", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_Languages() As String
            Get
                Return ResourceManager.GetString("Profile_Languages", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_Links() As String
            Get
                Return ResourceManager.GetString("Profile_Links", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_Macros() As String
            Get
                Return ResourceManager.GetString("Profile_Macros", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_Mnemonics() As String
            Get
                Return ResourceManager.GetString("Profile_Mnemonics", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_model() As String
            Get
                Return ResourceManager.GetString("Profile_model", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_Negotiation() As String
            Get
                Return ResourceManager.GetString("Profile_Negotiation", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_NrOfPeriods() As String
            Get
                Return ResourceManager.GetString("Profile_NrOfPeriods", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_NTGroup() As String
            Get
                Return ResourceManager.GetString("Profile_NTGroup", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_Numbering() As String
            Get
                Return ResourceManager.GetString("Profile_Numbering", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_PageSettings() As String
            Get
                Return ResourceManager.GetString("Profile_PageSettings", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_PartnerApplications() As String
            Get
                Return ResourceManager.GetString("Profile_PartnerApplications", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_Permissions() As String
            Get
                Return ResourceManager.GetString("Profile_Permissions", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_PermissionsPerTab() As String
            Get
                Return ResourceManager.GetString("Profile_PermissionsPerTab", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_Prefix() As String
            Get
                Return ResourceManager.GetString("Profile_Prefix", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_ProfileID() As String
            Get
                Return ResourceManager.GetString("Profile_ProfileID", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_ProfileInfo() As String
            Get
                Return ResourceManager.GetString("Profile_ProfileInfo", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_ProjectData() As String
            Get
                Return ResourceManager.GetString("Profile_ProjectData", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Profile_Rates() As String
            Get
                Return ResourceManager.GetString("Profile_Rates", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
