Namespace My.Resources

    Partial Public Module Resources

        '''<summary>
        '''  Looks up a localized string similar to Returned value to quantity of estimate.
        '''</summary>
        Public ReadOnly Property WbsFieldmanager_TitlesReturnValueToQuantityOfEstimate() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesReturnValueToQuantityOfEstimate", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Returned value to quantity of progress.
        '''</summary>
        Public ReadOnly Property WbsFieldmanager_TitlesReturnValueToQuantityOfProgress() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesReturnValueToQuantityOfProgress", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Show in total rows.
        '''</summary>
        Public ReadOnly Property WbsFieldmanager_TitlesShowInTotalRows() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesShowInTotalRows", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Shown field name.
        '''</summary>
        Public ReadOnly Property WbsFieldmanager_TitlesShownFieldName() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesShownFieldName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Subheader.
        '''</summary>
        Public ReadOnly Property WbsFieldmanager_TitlesSubHeader() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesSubHeader", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Visible in estimate.
        '''</summary>
        Public ReadOnly Property WbsFieldmanager_TitlesVisibleInEstimate() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesVisibleInEstimate", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Visible in progress.
        '''</summary>
        Public ReadOnly Property WbsFieldmanager_TitlesVisibleInProgress() As String
            Get
                Return ResourceManager.GetString("WbsFieldmanager_TitlesVisibleInProgress", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Whe ’wbs has been adapted.
        '''</summary>
        Public ReadOnly Property WBShas_BeenAdapted() As String
            Get
                Return ResourceManager.GetString("WBShas BeenAdapted", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to wbsHasWrongTotals.
        '''</summary>
        Public ReadOnly Property WbsHasWrongTotals() As String
            Get
                Return ResourceManager.GetString("WbsHasWrongTotals", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to WBS-item does not exist in DB.
        '''</summary>
        Public ReadOnly Property WBSItemDoesNotExist() As String
            Get
                Return ResourceManager.GetString("WBSItemDoesNotExist", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to WBS-item has been found more than once in DB.
        '''</summary>
        Public ReadOnly Property WBSItemExistsMoreThanOnce() As String
            Get
                Return ResourceManager.GetString("WBSItemExistsMoreThanOnce", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to WBS Variables for branch.
        '''</summary>
        Public ReadOnly Property WBSVariablesForBranch() As String
            Get
                Return ResourceManager.GetString("WBSVariablesForBranch", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to WBS Variables for task.
        '''</summary>
        Public ReadOnly Property WBSVariablesForTask() As String
            Get
                Return ResourceManager.GetString("WBSVariablesForTask", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Week.
        '''</summary>
        Public ReadOnly Property Week() As String
            Get
                Return ResourceManager.GetString("Week", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to We expect both, &apos;Article&apos; and &apos;Datasheet&apos; sheets..
        '''</summary>
        Public ReadOnly Property WeExpectArticleAndDataSheet() As String
            Get
                Return ResourceManager.GetString("WeExpectArticleAndDataSheet", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to When blank.
        '''</summary>
        Public ReadOnly Property WhenBlank() As String
            Get
                Return ResourceManager.GetString("WhenBlank", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to When closing the paging, the paging continues in background.
        '''</summary>
        Public ReadOnly Property WhenClosingThePagingContinuesInBackground() As String
            Get
                Return ResourceManager.GetString("WhenClosingThePagingContinuesInBackground", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to When unchecking, be sure this is what you want..
        '''</summary>
        Public ReadOnly Property WhenUncheckingBeSureThisIsWhatYouWant() As String
            Get
                Return ResourceManager.GetString("WhenUncheckingBeSureThisIsWhatYouWant", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to whole estimate.
        '''</summary>
        Public ReadOnly Property WholeEstimate() As String
            Get
                Return ResourceManager.GetString("WholeEstimate", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to whole estimate without base costs.
        '''</summary>
        Public ReadOnly Property WholeEstimateButBase() As String
            Get
                Return ResourceManager.GetString("WholeEstimateButBase", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to WindowName.
        '''</summary>
        Public ReadOnly Property WindowName() As String
            Get
                Return ResourceManager.GetString("WindowName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Workbook &quot;{0}&quot; does not contain article information..
        '''</summary>
        Public ReadOnly Property WorbooksContainsArticleInfo() As String
            Get
                Return ResourceManager.GetString("WorbooksContainsArticleInfo", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Workbook &apos;{0}&apos; contains native sheet names. Please rename that sheet name to eliminate the &apos;native:&apos; snippet.
        '''</summary>
        Public ReadOnly Property WorkbookContainsNativeSheetNames() As String
            Get
                Return ResourceManager.GetString("WorkbookContainsNativeSheetNames", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Workbook &quot;{0}&quot; contains algorithms or functions which cannot be interpreted correctly by QDV. You will find a list of all unknown formulas in the status bar.
        '''</summary>
        Public ReadOnly Property WorkbookContainsNotSupportedFormulas() As String
            Get
                Return ResourceManager.GetString("WorkbookContainsNotSupportedFormulas", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The selected workbook contains protected or hidden data..
        '''</summary>
        Public ReadOnly Property WorkbookHasProtectedData() As String
            Get
                Return ResourceManager.GetString("WorkbookHasProtectedData", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to ID of workbook required..
        '''</summary>
        Public ReadOnly Property WorkbookIDRequired() As String
            Get
                Return ResourceManager.GetString("WorkbookIDRequired", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Workbookset of selected WBS contains more than one workbook with same standard related direct cost. Expand the workbookset in this window to see them..
        '''</summary>
        Public ReadOnly Property WorkbooksetOfWBSContainsMoreThan1Workbook() As String
            Get
                Return ResourceManager.GetString("WorkbooksetOfWBSContainsMoreThan1Workbook", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Workbook &quot;{0}&quot; was protected..
        '''</summary>
        Public ReadOnly Property WorkbookWasProtected() As String
            Get
                Return ResourceManager.GetString("WorkbookWasProtected", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Wrong workbook structure..
        '''</summary>
        Public ReadOnly Property WorkbookWrongFormat() As String
            Get
                Return ResourceManager.GetString("WorkbookWrongFormat", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Workbook format error..
        '''</summary>
        Public ReadOnly Property WorkbookWrongFormatTitle() As String
            Get
                Return ResourceManager.GetString("WorkbookWrongFormatTitle", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Working environment successfully loaded..
        '''</summary>
        Public ReadOnly Property WorkingEnvironmentLoaded() As String
            Get
                Return ResourceManager.GetString("WorkingEnvironmentLoaded", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Working environment loaded..
        '''</summary>
        Public ReadOnly Property WorkingEnvironmentLoadedTitle() As String
            Get
                Return ResourceManager.GetString("WorkingEnvironmentLoadedTitle", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Working environment not loaded. Please do it manually..
        '''</summary>
        Public ReadOnly Property WorkingEnvironmentNotLoaded() As String
            Get
                Return ResourceManager.GetString("WorkingEnvironmentNotLoaded", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Working environment not loaded..
        '''</summary>
        Public ReadOnly Property WorkingEnvironmentNotLoadedTitle() As String
            Get
                Return ResourceManager.GetString("WorkingEnvironmentNotLoadedTitle", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Worksheet is not protected..
        '''</summary>
        Public ReadOnly Property WorksheetNotProtected() As String
            Get
                Return ResourceManager.GetString("WorksheetNotProtected", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to would lead to nested sets in the DB..
        '''</summary>
        Public ReadOnly Property WouldLeadToNestedSetsInDB() As String
            Get
                Return ResourceManager.GetString("WouldLeadToNestedSetsInDB", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to would lead to orphan branches in the DB..
        '''</summary>
        Public ReadOnly Property WouldLeadToOrphanBranches() As String
            Get
                Return ResourceManager.GetString("WouldLeadToOrphanBranches", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Write.
        '''</summary>
        Public ReadOnly Property Write() As String
            Get
                Return ResourceManager.GetString("Write", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Writing boolean to PM failed. Review correct format..
        '''</summary>
        Public ReadOnly Property WritingBooleanToPMFailed() As String
            Get
                Return ResourceManager.GetString("WritingBooleanToPMFailed", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Writing date to PM failed. Review correct format..
        '''</summary>
        Public ReadOnly Property WritingDateToPMFailed() As String
            Get
                Return ResourceManager.GetString("WritingDateToPMFailed", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to written from.
        '''</summary>
        Public ReadOnly Property WrittenFrom() As String
            Get
                Return ResourceManager.GetString("WrittenFrom", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Wrong alert style.
        '''</summary>
        Public ReadOnly Property WrongAlertStyle() As String
            Get
                Return ResourceManager.GetString("WrongAlertStyle", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Wrong data.
        '''</summary>
        Public ReadOnly Property WrongData() As String
            Get
                Return ResourceManager.GetString("WrongData", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Wrong file extension!
        '''</summary>
        Public ReadOnly Property WrongExcelExtension() As String
            Get
                Return ResourceManager.GetString("WrongExcelExtension", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Excel-File not found..
        '''</summary>
        Public ReadOnly Property WrongExcelFile() As String
            Get
                Return ResourceManager.GetString("WrongExcelFile", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Your formula for columns has been wrongly typed.
        '''</summary>
        Public ReadOnly Property WrongFormulaForColumns() As String
            Get
                Return ResourceManager.GetString("WrongFormulaForColumns", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The related direct cost contains invalid GUIDs..
        '''</summary>
        Public ReadOnly Property WrongGUIDs() As String
            Get
                Return ResourceManager.GetString("WrongGUIDs", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to wrong hex id.
        '''</summary>
        Public ReadOnly Property WrongHexID() As String
            Get
                Return ResourceManager.GetString("WrongHexID", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to invalid indentation.
        '''</summary>
        Public ReadOnly Property WrongIndentation() As String
            Get
                Return ResourceManager.GetString("WrongIndentation", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Wrong information.
        '''</summary>
        Public ReadOnly Property WrongInformation() As String
            Get
                Return ResourceManager.GetString("WrongInformation", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to wrong format of insert bookmark message.
        '''</summary>
        Public ReadOnly Property WrongInsertBookmarkPattern() As String
            Get
                Return ResourceManager.GetString("WrongInsertBookmarkPattern", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Wrong pattern for minutes string. Correct is e.g. &quot;20h&quot;.
        '''</summary>
        Public ReadOnly Property WrongMinutesPattern() As String
            Get
                Return ResourceManager.GetString("WrongMinutesPattern", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Wrong password!.
        '''</summary>
        Public ReadOnly Property WrongPassword() As String
            Get
                Return ResourceManager.GetString("WrongPassword", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Wrong file extension! The mpp-File is required.
        '''</summary>
        Public ReadOnly Property WrongPlannerExtension() As String
            Get
                Return ResourceManager.GetString("WrongPlannerExtension", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Wrong format of remove bookmark message.
        '''</summary>
        Public ReadOnly Property WrongRemoveBookmarkPattern() As String
            Get
                Return ResourceManager.GetString("WrongRemoveBookmarkPattern", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Wrong selection.
        '''</summary>
        Public ReadOnly Property WrongSelection() As String
            Get
                Return ResourceManager.GetString("WrongSelection", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Your QDV settings file was corrupted. QDV will therefore restart..
        '''</summary>
        Public ReadOnly Property WrongSettingsTable1() As String
            Get
                Return ResourceManager.GetString("WrongSettingsTable1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Important QDV settings were corrupted. Determining factors for the current price set may no longer work..
        '''</summary>
        Public ReadOnly Property WrongSettingsTable2() As String
            Get
                Return ResourceManager.GetString("WrongSettingsTable2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Your QDV settings file was corrupted. Determining factors for the current price set will therefore not work..
        '''</summary>
        Public ReadOnly Property WrongSettingsTable3() As String
            Get
                Return ResourceManager.GetString("WrongSettingsTable3", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Wrong pattern for source workbook. Correct is e.g. &quot;[ProjectFiles]\0410200AA200 - Quotations and specifications.xlsx&quot;
        '''</summary>
        Public ReadOnly Property WrongSourceWorkbookPattern() As String
            Get
                Return ResourceManager.GetString("WrongSourceWorkbookPattern", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Wrong target value mode.
        '''</summary>
        Public ReadOnly Property WrongTargetValueMode() As String
            Get
                Return ResourceManager.GetString("WrongTargetValueMode", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Wrong value for blank row height. Range 1..100 allowed..
        '''</summary>
        Public ReadOnly Property WrongValueBlankRowHeight() As String
            Get
                Return ResourceManager.GetString("WrongValueBlankRowHeight", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Wrong value for width of raw images. Range 1000..5000 allowed..
        '''</summary>
        Public ReadOnly Property WrongValueWidthOfRawImages() As String
            Get
                Return ResourceManager.GetString("WrongValueWidthOfRawImages", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Wrong pattern for WBS-string. Correct is e.g. &quot;04.02.010.AA&quot;.
        '''</summary>
        Public ReadOnly Property WrongWBSPattern() As String
            Get
                Return ResourceManager.GetString("WrongWBSPattern", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to XLPro-InformationObject is not available..
        '''</summary>
        Public ReadOnly Property XLProInfIsMissing() As String
            Get
                Return ResourceManager.GetString("XLProInfIsMissing", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Record in XLP-InformationObject array has no reference information..
        '''</summary>
        Public ReadOnly Property XLProListOfRefs() As String
            Get
                Return ResourceManager.GetString("XLProListOfRefs", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to QDV supported Excel-Files (XLSX XLS).
        '''</summary>
        Public ReadOnly Property XLS_Filter() As String
            Get
                Return ResourceManager.GetString("XLS_Filter", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to XLS, XLSX|*.xlsx;*.xls.
        '''</summary>
        Public ReadOnly Property XLS_XLSX_Filter() As String
            Get
                Return ResourceManager.GetString("XLS_XLSX_Filter", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Excel-Files (XLSX).
        '''</summary>
        Public ReadOnly Property XLSX_Filter() As String
            Get
                Return ResourceManager.GetString("XLSX_Filter", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to {0} occurrences of variables removed..
        '''</summary>
        Public ReadOnly Property XOccurrencesRemoved() As String
            Get
                Return ResourceManager.GetString("XOccurrencesRemoved", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to  {0} rows have been disconnected.
        '''</summary>
        Public ReadOnly Property XRowsHaveBeenDisconnected() As String
            Get
                Return ResourceManager.GetString("XRowsHaveBeenDisconnected", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to {0} variables removed..
        '''</summary>
        Public ReadOnly Property XVariablesRemoved() As String
            Get
                Return ResourceManager.GetString("XVariablesRemoved", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Year.
        '''</summary>
        Public ReadOnly Property Year() As String
            Get
                Return ResourceManager.GetString("Year", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to You can prevent a connection by right pressing on the related row , excluding the row membership..
        '''</summary>
        Public ReadOnly Property YouCanPreventConnection() As String
            Get
                Return ResourceManager.GetString("YouCanPreventConnection", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to You have changed a set&apos;s quantities. To make these changes valid for the related rows too you have to apply a WBS changer..
        '''</summary>
        Public ReadOnly Property YouHaveChangedASetQuantities() As String
            Get
                Return ResourceManager.GetString("YouHaveChangedASetQuantities", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to You have changed the user interface language..
        '''</summary>
        Public ReadOnly Property YouHaveChangedTheUserInterfaceLanguage() As String
            Get
                Return ResourceManager.GetString("YouHaveChangedTheUserInterfaceLanguage", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to You have merged two sets..
        '''</summary>
        Public ReadOnly Property YouHaveMergedTwoSets() As String
            Get
                Return ResourceManager.GetString("YouHaveMergedTwoSets", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to You have selected no warning message regarding {0}. 
        '''Be aware of the following error(s) ….
        '''</summary>
        Public ReadOnly Property YouHaveSelectedNoWarningMessage1() As String
            Get
                Return ResourceManager.GetString("YouHaveSelectedNoWarningMessage1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to You have selected no warning message regarding {0}. No further information will be shown..
        '''</summary>
        Public ReadOnly Property YouHaveSelectedNoWarningMessage2() As String
            Get
                Return ResourceManager.GetString("YouHaveSelectedNoWarningMessage2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to You must define a unique set ID.
        '''</summary>
        Public ReadOnly Property YouMustDefineAUniqueSetID() As String
            Get
                Return ResourceManager.GetString("YouMustDefineAUniqueSetID", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to You must enable planner features to perform this operation..
        '''</summary>
        Public ReadOnly Property YouMustEnablePlannerFeatures() As String
            Get
                Return ResourceManager.GetString("YouMustEnablePlannerFeatures", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Your QDV settings file was corrupted. QDV will restart..
        '''</summary>
        Public ReadOnly Property YourQDVSettingsFileWasCorrupted() As String
            Get
                Return ResourceManager.GetString("YourQDVSettingsFileWasCorrupted", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Your QDV settings file was corrupted. QDV will restart..
        '''</summary>
        Public ReadOnly Property YourQDVSettingsFileWasRestored() As String
            Get
                Return ResourceManager.GetString("YourQDVSettingsFileWasRestored", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The zoom factor has to be higher or equal to 10. .
        '''</summary>
        Public ReadOnly Property ZoomFactorLess10() As String
            Get
                Return ResourceManager.GetString("ZoomFactorLess10", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
