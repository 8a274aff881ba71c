Option Strict On
Option Explicit On

Namespace My.Resources

    Partial Public Module Resources

        Public ReadOnly Property LoadSettings_RoundingQuantities() As String
            Get
                Return ResourceManager.GetString("LoadSettings_RoundingQuantities", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property LoadSettings_SortingNomen() As String
            Get
                Return ResourceManager.GetString("LoadSettings_SortingNomen", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property LoadSettings_WorkforceRates() As String
            Get
                Return ResourceManager.GetString("LoadSettings_WorkforceRates", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property LoadSettings_YouWantToLoad() As String
            Get
                Return ResourceManager.GetString("LoadSettings_YouWantToLoad", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property LockedCannotBeChanged() As String
            Get
                Return ResourceManager.GetString("LockedCannotBeChanged", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property LowerIndentLevel() As String
            Get
                Return ResourceManager.GetString("LowerIndentLevel", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MacroAlreadyExists() As String
            Get
                Return ResourceManager.GetString("MacroAlreadyExists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MacroDoesntExist() As String
            Get
                Return ResourceManager.GetString("MacroDoesntExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MacroHasBeenExported() As String
            Get
                Return ResourceManager.GetString("MacroHasBeenExported", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MacroNotFound() As String
            Get
                Return ResourceManager.GetString("MacroNotFound", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MacroRun() As String
            Get
                Return ResourceManager.GetString("MacroRun", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MacroStoredToEstimate() As String
            Get
                Return ResourceManager.GetString("MacroStoredToEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MacroWasntCompiled() As String
            Get
                Return ResourceManager.GetString("MacroWasntCompiled", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MacroWillNotBeEditableInQdv() As String
            Get
                Return ResourceManager.GetString("MacroWillNotBeEditableInQdv", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MacroWillNotBeEditableInQdvTitle() As String
            Get
                Return ResourceManager.GetString("MacroWillNotBeEditableInQdvTitle", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MacroWontBeTriggered() As String
            Get
                Return ResourceManager.GetString("MacroWontBeTriggered", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MainBranchCannotBeRemoved() As String
            Get
                Return ResourceManager.GetString("MainBranchCannotBeRemoved", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MakeSureNoArrays() As String
            Get
                Return ResourceManager.GetString("MakeSureNoArrays", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_Address() As String
            Get
                Return ResourceManager.GetString("Manage_Address", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_AddVariables() As String
            Get
                Return ResourceManager.GetString("Manage_AddVariables", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_AndUsedChild() As String
            Get
                Return ResourceManager.GetString("Manage_AndUsedChild", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_AnotherEstimate() As String
            Get
                Return ResourceManager.GetString("Manage_AnotherEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_BackupNotExist() As String
            Get
                Return ResourceManager.GetString("Manage_BackupNotExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_BackupSaved() As String
            Get
                Return ResourceManager.GetString("Manage_BackupSaved", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_BoundDateTime() As String
            Get
                Return ResourceManager.GetString("Manage_BoundDateTime", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_CancelChanges() As String
            Get
                Return ResourceManager.GetString("Manage_CancelChanges", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_CantCreateANewEstimate() As String
            Get
                Return ResourceManager.GetString("Manage_CantCreateANewEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_CantCreateANewRow() As String
            Get
                Return ResourceManager.GetString("Manage_CantCreateANewRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_City() As String
            Get
                Return ResourceManager.GetString("Manage_City", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_Company() As String
            Get
                Return ResourceManager.GetString("Manage_Company", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_ContactNr() As String
            Get
                Return ResourceManager.GetString("Manage_ContactNr", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_CostAccountant() As String
            Get
                Return ResourceManager.GetString("Manage_CostAccountant", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_Country() As String
            Get
                Return ResourceManager.GetString("Manage_Country", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_Customer() As String
            Get
                Return ResourceManager.GetString("Manage_Customer", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_CustomerNr() As String
            Get
                Return ResourceManager.GetString("Manage_CustomerNr", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_DeletedTabs() As String
            Get
                Return ResourceManager.GetString("Manage_DeletedTabs", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_DeleteFilter() As String
            Get
                Return ResourceManager.GetString("Manage_DeleteFilter", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_DeleteRow() As String
            Get
                Return ResourceManager.GetString("Manage_DeleteRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_deleteRow1() As String
            Get
                Return ResourceManager.GetString("Manage_deleteRow1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_DeleteRowChild() As String
            Get
                Return ResourceManager.GetString("Manage_DeleteRowChild", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_DeleteRowChildren() As String
            Get
                Return ResourceManager.GetString("Manage_DeleteRowChildren", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_DeleteThisTab() As String
            Get
                Return ResourceManager.GetString("Manage_DeleteThisTab", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_Email() As String
            Get
                Return ResourceManager.GetString("Manage_Email", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_Estimate() As String
            Get
                Return ResourceManager.GetString("Manage_Estimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_EstimatedAmount() As String
            Get
                Return ResourceManager.GetString("Manage_EstimatedAmount", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_EstimatedPrice() As String
            Get
                Return ResourceManager.GetString("Manage_EstimatedPrice", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_EstimatedPriceCurrency() As String
            Get
                Return ResourceManager.GetString("Manage_EstimatedPriceCurrency", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_EstimateExist() As String
            Get
                Return ResourceManager.GetString("Manage_EstimateExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_EstimateNumber() As String
            Get
                Return ResourceManager.GetString("Manage_EstimateNumber", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_EstimateNumberHasChanged() As String
            Get
                Return ResourceManager.GetString("Manage_EstimateNumberHasChanged", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_Fax() As String
            Get
                Return ResourceManager.GetString("Manage_Fax", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_FileDoesntExist() As String
            Get
                Return ResourceManager.GetString("Manage_FileDoesntExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_FileDoesntExistTitle() As String
            Get
                Return ResourceManager.GetString("Manage_FileDoesntExistTitle", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_FileInUse() As String
            Get
                Return ResourceManager.GetString("Manage_FileInUse", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_FileInUseTitle() As String
            Get
                Return ResourceManager.GetString("Manage_FileInUseTitle", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_FirstName() As String
            Get
                Return ResourceManager.GetString("Manage_FirstName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_FirstSelectParent() As String
            Get
                Return ResourceManager.GetString("Manage_FirstSelectParent", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_Gender() As String
            Get
                Return ResourceManager.GetString("Manage_Gender", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_ID() As String
            Get
                Return ResourceManager.GetString("Manage_ID", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_InTheParentTab() As String
            Get
                Return ResourceManager.GetString("Manage_InTheParentTab", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_LastName() As String
            Get
                Return ResourceManager.GetString("Manage_LastName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_LayerHasBeenPushed() As String
            Get
                Return ResourceManager.GetString("Manage_LayerHasBeenPushed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_LimitDate() As String
            Get
                Return ResourceManager.GetString("Manage_LimitDate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_ManagFilter() As String
            Get
                Return ResourceManager.GetString("Manage_ManagFilter", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_ModifyOldLayer() As String
            Get
                Return ResourceManager.GetString("Manage_ModifyOldLayer", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_MrMsSir() As String
            Get
                Return ResourceManager.GetString("Manage_MrMsSir", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property manage_name_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("manage_name_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property Manage_NewTabs() As String
            Get
                Return ResourceManager.GetString("Manage_NewTabs", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_NewVersion() As String
            Get
                Return ResourceManager.GetString("Manage_NewVersion", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_NoDatabaseRows() As String
            Get
                Return ResourceManager.GetString("Manage_NoDatabaseRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_NoExistPath() As String
            Get
                Return ResourceManager.GetString("Manage_NoExistPath", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_NoNodeSelected() As String
            Get
                Return ResourceManager.GetString("Manage_NoNodeSelected", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_NoParent() As String
            Get
                Return ResourceManager.GetString("Manage_NoParent", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_NoRowSelected() As String
            Get
                Return ResourceManager.GetString("Manage_NoRowSelected", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_NoTable() As String
            Get
                Return ResourceManager.GetString("Manage_NoTable", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_ParentInvalid() As String
            Get
                Return ResourceManager.GetString("Manage_ParentInvalid", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_Phone() As String
            Get
                Return ResourceManager.GetString("Manage_Phone", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_Price() As String
            Get
                Return ResourceManager.GetString("Manage_Price", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_PrimarySubFilter() As String
            Get
                Return ResourceManager.GetString("Manage_PrimarySubFilter", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_ProjectKind() As String
            Get
                Return ResourceManager.GetString("Manage_ProjectKind", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_ProjectManager() As String
            Get
                Return ResourceManager.GetString("Manage_ProjectManager", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_QDVPath() As String
            Get
                Return ResourceManager.GetString("Manage_QDVPath", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_ReplacementError() As String
            Get
                Return ResourceManager.GetString("Manage_ReplacementError", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_Result() As String
            Get
                Return ResourceManager.GetString("Manage_Result", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_Revision() As String
            Get
                Return ResourceManager.GetString("Manage_Revision", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_RowNoParent() As String
            Get
                Return ResourceManager.GetString("Manage_RowNoParent", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_SaveChanges() As String
            Get
                Return ResourceManager.GetString("Manage_SaveChanges", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_Saved() As String
            Get
                Return ResourceManager.GetString("Manage_Saved", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_SelectAParent() As String
            Get
                Return ResourceManager.GetString("Manage_SelectAParent", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_ShowRow() As String
            Get
                Return ResourceManager.GetString("Manage_ShowRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_SubCustomer() As String
            Get
                Return ResourceManager.GetString("Manage_SubCustomer", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_SuccessfullyBackuped() As String
            Get
                Return ResourceManager.GetString("Manage_SuccessfullyBackuped", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_SureCancelChanges() As String
            Get
                Return ResourceManager.GetString("Manage_SureCancelChanges", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_TheFilepathIsAlready() As String
            Get
                Return ResourceManager.GetString("Manage_TheFilepathIsAlready", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_TheNumberIsNotCompleted() As String
            Get
                Return ResourceManager.GetString("Manage_TheNumberIsNotCompleted", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_TheNumberIsNotValid() As String
            Get
                Return ResourceManager.GetString("Manage_TheNumberIsNotValid", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_TheTitleIsAlready() As String
            Get
                Return ResourceManager.GetString("Manage_TheTitleIsAlready", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_TimeTracking() As String
            Get
                Return ResourceManager.GetString("Manage_TimeTracking", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_Title() As String
            Get
                Return ResourceManager.GetString("Manage_Title", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_TitleModule() As String
            Get
                Return ResourceManager.GetString("Manage_TitleModule", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_UniqueIdentifier() As String
            Get
                Return ResourceManager.GetString("Manage_UniqueIdentifier", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_UpdatedTabs() As String
            Get
                Return ResourceManager.GetString("Manage_UpdatedTabs", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_UsedByEstimate() As String
            Get
                Return ResourceManager.GetString("Manage_UsedByEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manage_ZipCode() As String
            Get
                Return ResourceManager.GetString("Manage_ZipCode", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ManageInsertBmk() As String
            Get
                Return ResourceManager.GetString("ManageInsertBmk", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ManageShowHideBmk() As String
            Get
                Return ResourceManager.GetString("ManageShowHideBmk", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Manual() As String
            Get
                Return ResourceManager.GetString("Manual", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ManufacturerCode() As String
            Get
                Return ResourceManager.GetString("ManufacturerCode", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MatchingFieldsInfo() As String
            Get
                Return ResourceManager.GetString("MatchingFieldsInfo", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MaxCacheFilesPerUser() As String
            Get
                Return ResourceManager.GetString("MaxCacheFilesPerUser", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MaxColToFreeze() As String
            Get
                Return ResourceManager.GetString("MaxColToFreeze", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MaxRowToFreeze() As String
            Get
                Return ResourceManager.GetString("MaxRowToFreeze", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MDI_ArticleDatabaseSaveAs() As String
            Get
                Return ResourceManager.GetString("MDI_ArticleDatabaseSaveAs", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MDI_CompressEstimate() As String
            Get
                Return ResourceManager.GetString("MDI_CompressEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MDI_CreateEstimate() As String
            Get
                Return ResourceManager.GetString("MDI_CreateEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MDI_DeleteEstimateOrDatabase() As String
            Get
                Return ResourceManager.GetString("MDI_DeleteEstimateOrDatabase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MDI_EstimateSaveAs() As String
            Get
                Return ResourceManager.GetString("MDI_EstimateSaveAs", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MDI_ExpandEstimate() As String
            Get
                Return ResourceManager.GetString("MDI_ExpandEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MDI_Msg_AreYouSureToDelete() As String
            Get
                Return ResourceManager.GetString("MDI_Msg_AreYouSureToDelete", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MDI_Msg_AreYouSureToDeleteAll() As String
            Get
                Return ResourceManager.GetString("MDI_Msg_AreYouSureToDeleteAll", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MDI_Msg_CannotDeleteRowsInCondensed() As String
            Get
                Return ResourceManager.GetString("MDI_Msg_CannotDeleteRowsInCondensed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MDI_Msg_CannotInsertRowsInCondensed() As String
            Get
                Return ResourceManager.GetString("MDI_Msg_CannotInsertRowsInCondensed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MDI_Msg_CompressNotPossible() As String
            Get
                Return ResourceManager.GetString("MDI_Msg_CompressNotPossible", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MDI_Msg_DatabaseAlreadyOnScreen() As String
            Get
                Return ResourceManager.GetString("MDI_Msg_DatabaseAlreadyOnScreen", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MDI_Msg_EstimateCannotBeOpened() As String
            Get
                Return ResourceManager.GetString("MDI_Msg_EstimateCannotBeOpened", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MDI_Msg_ExpandNotPossible() As String
            Get
                Return ResourceManager.GetString("MDI_Msg_ExpandNotPossible", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MDI_Msg_FileAlreadyExists() As String
            Get
                Return ResourceManager.GetString("MDI_Msg_FileAlreadyExists", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MDI_Msg_MoreRecentCopy() As String
            Get
                Return ResourceManager.GetString("MDI_Msg_MoreRecentCopy", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MDI_Msg_MoreThan20Estimates() As String
            Get
                Return ResourceManager.GetString("MDI_Msg_MoreThan20Estimates", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MDI_Msg_OldFunctionality() As String
            Get
                Return ResourceManager.GetString("MDI_Msg_OldFunctionality", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MDI_OpenEstimate() As String
            Get
                Return ResourceManager.GetString("MDI_OpenEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MDI_QDVFiles() As String
            Get
                Return ResourceManager.GetString("MDI_QDVFiles", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MDI_RepairEstimate() As String
            Get
                Return ResourceManager.GetString("MDI_RepairEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MDI_SetDatabaseSaveAs() As String
            Get
                Return ResourceManager.GetString("MDI_SetDatabaseSaveAs", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MENU_ADD_ARTICLE_DESC() As String
            Get
                Return ResourceManager.GetString("MENU_ADD_ARTICLE_DESC", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MENU_ADD_ARTICLE_TEXT() As String
            Get
                Return ResourceManager.GetString("MENU_ADD_ARTICLE_TEXT", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MENU_ARTICLE_IDENTIFICATION_DESC() As String
            Get
                Return ResourceManager.GetString("MENU_ARTICLE_IDENTIFICATION_DESC", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MENU_ARTICLE_IDENTIFICATION_TEXT() As String
            Get
                Return ResourceManager.GetString("MENU_ARTICLE_IDENTIFICATION_TEXT", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MENU_CANCEL_SEL_TT_DN() As String
            Get
                Return ResourceManager.GetString("MENU_CANCEL_SEL_TT_DN", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MENU_CANCEL_SEL_TT_FN() As String
            Get
                Return ResourceManager.GetString("MENU_CANCEL_SEL_TT_FN", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MENU_EDIT_TREE_VIEW_DESC() As String
            Get
                Return ResourceManager.GetString("MENU_EDIT_TREE_VIEW_DESC", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MENU_EDIT_TREE_VIEW_TEXT() As String
            Get
                Return ResourceManager.GetString("MENU_EDIT_TREE_VIEW_TEXT", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MENU_EDITING_VIEW_DESC() As String
            Get
                Return ResourceManager.GetString("MENU_EDITING_VIEW_DESC", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MENU_EDITING_VIEW_TEXT() As String
            Get
                Return ResourceManager.GetString("MENU_EDITING_VIEW_TEXT", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MENU_EXPORT_TO_XLS_DESC() As String
            Get
                Return ResourceManager.GetString("MENU_EXPORT_TO_XLS_DESC", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MENU_EXPORT_TO_XLS_TEXT() As String
            Get
                Return ResourceManager.GetString("MENU_EXPORT_TO_XLS_TEXT", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MENU_REMOVE_ARTICLE_DESC() As String
            Get
                Return ResourceManager.GetString("MENU_REMOVE_ARTICLE_DESC", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MENU_REMOVE_ARTICLE_TEXT() As String
            Get
                Return ResourceManager.GetString("MENU_REMOVE_ARTICLE_TEXT", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MENU_SELECT_DB_TT_DN() As String
            Get
                Return ResourceManager.GetString("MENU_SELECT_DB_TT_DN", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MENU_SELECT_DB_TT_FN() As String
            Get
                Return ResourceManager.GetString("MENU_SELECT_DB_TT_FN", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MENU_SHOW_TREE_VIEW_DESC() As String
            Get
                Return ResourceManager.GetString("MENU_SHOW_TREE_VIEW_DESC", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MENU_SHOW_TREE_VIEW_TEXT() As String
            Get
                Return ResourceManager.GetString("MENU_SHOW_TREE_VIEW_TEXT", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MENU_WINDOW_MINIMUM_SIZE() As String
            Get
                Return ResourceManager.GetString("MENU_WINDOW_MINIMUM_SIZE", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MENU_WINDOW_REDUCED_VIEW_DESC() As String
            Get
                Return ResourceManager.GetString("MENU_WINDOW_REDUCED_VIEW_DESC", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MENU_WINDOW_REDUCED_VIEW_TEXT() As String
            Get
                Return ResourceManager.GetString("MENU_WINDOW_REDUCED_VIEW_TEXT", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MENU_WINDOWS_STANDARD_VIEW_DESC() As String
            Get
                Return ResourceManager.GetString("MENU_WINDOWS_STANDARD_VIEW_DESC", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MENU_WINDOWS_STANDARD_VIEW_TEXT() As String
            Get
                Return ResourceManager.GetString("MENU_WINDOWS_STANDARD_VIEW_TEXT", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MergeAcross() As String
            Get
                Return ResourceManager.GetString("MergeAcross", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MergeAndCenter() As String
            Get
                Return ResourceManager.GetString("MergeAndCenter", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MergeCells() As String
            Get
                Return ResourceManager.GetString("MergeCells", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MergedFieldMissing() As String
            Get
                Return ResourceManager.GetString("MergedFieldMissing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MergeHeadings() As String
            Get
                Return ResourceManager.GetString("MergeHeadings", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MergeNotPossible() As String
            Get
                Return ResourceManager.GetString("MergeNotPossible", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MergeOfCellsNotAllowedInArticleSheet() As String
            Get
                Return ResourceManager.GetString("MergeOfCellsNotAllowedInArticleSheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MergingAllPages() As String
            Get
                Return ResourceManager.GetString("MergingAllPages", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MergingEntireRowsOrColumnsNotAllowed() As String
            Get
                Return ResourceManager.GetString("MergingEntireRowsOrColumnsNotAllowed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property MessageError() As String
            Get
                Return ResourceManager.GetString("MessageError", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_EndOfSheet() As String
            Get
                Return ResourceManager.GetString("Minutes_EndOfSheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_IsTruncated() As String
            Get
                Return ResourceManager.GetString("Minutes_IsTruncated", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_AdjustQtyPerUnit() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_AdjustQtyPerUnit", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_CannotBeFoundInEstimate() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_CannotBeFoundInEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_CannotBeFoundInTask() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_CannotBeFoundInTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_CannotDeleteOrPasteLockedCells() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_CannotDeleteOrPasteLockedCells", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_CannotRemoveColumn() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_CannotRemoveColumn", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_DatabaseDoesNotExist() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_DatabaseDoesNotExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_DefaultColumns() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_DefaultColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_EnteredTextNotValid() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_EnteredTextNotValid", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_FindCurrentRow() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_FindCurrentRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_FirstColumnNotToLeft() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_FirstColumnNotToLeft", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_ImposeSchemeToDB() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_ImposeSchemeToDB", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_InsertColumnsOnSingleColumn() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_InsertColumnsOnSingleColumn", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_InsertRowOnlyOnSingleRow() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_InsertRowOnlyOnSingleRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_LastColumnNotToRight() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_LastColumnNotToRight", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_MoveColumnsOnSingleColumn() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_MoveColumnsOnSingleColumn", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_MoveToDbOfEstimateRequiresRowsInMinutes() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_MoveToDbOfEstimateRequiresRowsInMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_MustBeFixedLength() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_MustBeFixedLength", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_MustBeInRange() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_MustBeInRange", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_MustBeNumeric() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_MustBeNumeric", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_NoDeletePossible() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_NoDeletePossible", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_NoGroupingInBase() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_NoGroupingInBase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_NoInsertPossible() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_NoInsertPossible", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_NotAllowedOnRowsFromBase() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_NotAllowedOnRowsFromBase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_NotAllowedOnSetsFromBase() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_NotAllowedOnSetsFromBase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_OnlyAllowedOnExpandedRows() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_OnlyAllowedOnExpandedRows", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_PasteColumnsOnSingleColumn() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_PasteColumnsOnSingleColumn", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_RecordArticlesRequiresDatabase() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_RecordArticlesRequiresDatabase", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_RecordArticlesRequiresRowsInMinutes() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_RecordArticlesRequiresRowsInMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Minutes_Msg_ResetQtyPerUnit() As String
            Get
                Return ResourceManager.GetString("Minutes_Msg_ResetQtyPerUnit", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
