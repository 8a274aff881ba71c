Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Partial Public Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("MelneRia.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Public ReadOnly Property ActionNotAllowedInDatabaseOfEstimate() As String
            Get
                Return ResourceManager.GetString("ActionNotAllowedInDatabaseOfEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ActivatingCallOffContract() As String
            Get
                Return ResourceManager.GetString("ActivatingCallOffContract", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ActiveEstimateHasBeenChanged() As String
            Get
                Return ResourceManager.GetString("ActiveEstimateHasBeenChanged", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ActiveMinutes() As String
            Get
                Return ResourceManager.GetString("ActiveMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ActiveVersion() As String
            Get
                Return ResourceManager.GetString("ActiveVersion", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AdaptationsInAllSets() As String
            Get
                Return ResourceManager.GetString("AdaptationsInAllSets", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AdaptationsInWorkbook() As String
            Get
                Return ResourceManager.GetString("AdaptationsInWorkbook", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AdaptationsInWorksheet() As String
            Get
                Return ResourceManager.GetString("AdaptationsInWorksheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AddNativeSheets() As String
            Get
                Return ResourceManager.GetString("AddNativeSheets", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AddNewTaskToGroup() As String
            Get
                Return ResourceManager.GetString("AddNewTaskToGroup", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AddressNotSharePoint() As String
            Get
                Return ResourceManager.GetString("AddressNotSharePoint", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AdjustQuantities() As String
            Get
                Return ResourceManager.GetString("AdjustQuantities", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AdministratorPassword() As String
            Get
                Return ResourceManager.GetString("AdministratorPassword", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ALanguageMustBeSelected() As String
            Get
                Return ResourceManager.GetString("ALanguageMustBeSelected", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Alignment_Fill() As String
            Get
                Return ResourceManager.GetString("Alignment_Fill", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Alignment_Left() As String
            Get
                Return ResourceManager.GetString("Alignment_Left", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Alignment_Right() As String
            Get
                Return ResourceManager.GetString("Alignment_Right", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AllArticles() As String
            Get
                Return ResourceManager.GetString("AllArticles", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AllFiles_Filter() As String
            Get
                Return ResourceManager.GetString("AllFiles_Filter", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AllOptionalTasksWillBecomeNotOptional() As String
            Get
                Return ResourceManager.GetString("AllOptionalTasksWillBecomeNotOptional", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AllowBothWBSAndMinutes() As String
            Get
                Return ResourceManager.GetString("AllowBothWBSAndMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AllowDeletionOfMissingKinds() As String
            Get
                Return ResourceManager.GetString("AllowDeletionOfMissingKinds", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AllowHammockTasksInGantt() As String
            Get
                Return ResourceManager.GetString("AllowHammockTasksInGantt", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AllowMinutesCompensation() As String
            Get
                Return ResourceManager.GetString("AllowMinutesCompensation", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AllOwners() As String
            Get
                Return ResourceManager.GetString("AllOwners", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AllowUsersToSeeAllFieldsInReports() As String
            Get
                Return ResourceManager.GetString("AllowUsersToSeeAllFieldsInReports", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AllowWBSCompensation() As String
            Get
                Return ResourceManager.GetString("AllowWBSCompensation", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AllowWhat() As String
            Get
                Return ResourceManager.GetString("AllowWhat", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AllPlannerFiles() As String
            Get
                Return ResourceManager.GetString("AllPlannerFiles", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AllPossibleFieldsAreInserted() As String
            Get
                Return ResourceManager.GetString("AllPossibleFieldsAreInserted", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AllPossibleSetOfFieldsAreInserted() As String
            Get
                Return ResourceManager.GetString("AllPossibleSetOfFieldsAreInserted", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AllRatesWillBeUpdated() As String
            Get
                Return ResourceManager.GetString("AllRatesWillBeUpdated", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AllReferencesToInternalArticlesMustBeRemoved() As String
            Get
                Return ResourceManager.GetString("AllReferencesToInternalArticlesMustBeRemoved", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AllRowsToBeVisible() As String
            Get
                Return ResourceManager.GetString("AllRowsToBeVisible", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AllSpecificSettingsWillBeRemoved() As String
            Get
                Return ResourceManager.GetString("AllSpecificSettingsWillBeRemoved", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AllSpecificSettingsWillBeRemoved2() As String
            Get
                Return ResourceManager.GetString("AllSpecificSettingsWillBeRemoved2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AlreadyImportedSet() As String
            Get
                Return ResourceManager.GetString("AlreadyImportedSet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AlwaysCalculateBoQ() As String
            Get
                Return ResourceManager.GetString("AlwaysCalculateBoQ", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AlwaysCalculateEmbeddedWorkbooks() As String
            Get
                Return ResourceManager.GetString("AlwaysCalculateEmbeddedWorkbooks", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AlwaysImportYN() As String
            Get
                Return ResourceManager.GetString("AlwaysImportYN", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AlwaysLoadWBSSheet() As String
            Get
                Return ResourceManager.GetString("AlwaysLoadWBSSheet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ANewVersionWasCreated() As String
            Get
                Return ResourceManager.GetString("ANewVersionWasCreated", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ANewVersionWasCreated1() As String
            Get
                Return ResourceManager.GetString("ANewVersionWasCreated1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ANewVersionWasCreated2() As String
            Get
                Return ResourceManager.GetString("ANewVersionWasCreated2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Anything() As String
            Get
                Return ResourceManager.GetString("Anything", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property API_CurrenciesMissing() As String
            Get
                Return ResourceManager.GetString("API_CurrenciesMissing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property API_MaterialKindsMissing() As String
            Get
                Return ResourceManager.GetString("API_MaterialKindsMissing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property API_WorkforceKindsMissing() As String
            Get
                Return ResourceManager.GetString("API_WorkforceKindsMissing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ApplicationProperlyConfigured() As String
            Get
                Return ResourceManager.GetString("ApplicationProperlyConfigured", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ApplyFont() As String
            Get
                Return ResourceManager.GetString("ApplyFont", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ApplyFontMinutes() As String
            Get
                Return ResourceManager.GetString("ApplyFontMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ApplyOnlyOne() As String
            Get
                Return ResourceManager.GetString("ApplyOnlyOne", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ApplyToAllSets() As String
            Get
                Return ResourceManager.GetString("ApplyToAllSets", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AreYouSureYouWantToDeleteSet() As String
            Get
                Return ResourceManager.GetString("AreYouSureYouWantToDeleteSet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AreYouSureYouWantToDeleteXSets() As String
            Get
                Return ResourceManager.GetString("AreYouSureYouWantToDeleteXSets", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property arrow_down_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("arrow_down_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property arrow_down_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("arrow_down_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property arrow_down_321() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("arrow_down_321", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property arrow_up_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("arrow_up_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property arrow_up_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("arrow_up_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property arrow_up_321() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("arrow_up_321", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property ArticleDatabaseCouldNotBeOpened() As String
            Get
                Return ResourceManager.GetString("ArticleDatabaseCouldNotBeOpened", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ArticleDatabaseWasCreatedSucessfully() As String
            Get
                Return ResourceManager.GetString("ArticleDatabaseWasCreatedSucessfully", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ARTICLEDB_CANCEL() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_CANCEL", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ARTICLEDB_DELETE() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_DELETE", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ARTICLEDB_FORM_TEXT_ALL() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_FORM_TEXT_ALL", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ARTICLEDB_FORM_TEXT_ARTICLES() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_FORM_TEXT_ARTICLES", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ARTICLEDB_FORM_TEXT_GROUPS() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_FORM_TEXT_GROUPS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ARTICLEDB_INFO() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_INFO", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ARTICLEDB_MSGBOX_DELETE_DB() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_MSGBOX_DELETE_DB", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ARTICLEDB_MSGBOX_DELETE_DB_TITLE() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_MSGBOX_DELETE_DB_TITLE", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ARTICLEDB_MSGBOX_DELETE_FAILED() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_MSGBOX_DELETE_FAILED", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ARTICLEDB_MSGBOX_DELETE_FAILED_TITLE() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_MSGBOX_DELETE_FAILED_TITLE", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ARTICLEDB_NEW() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_NEW", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ARTICLEDB_OPEN() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_OPEN", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ARTICLEDB_PATH() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_PATH", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ARTICLEDB_SaveFileDialog_FILTER_ALL() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_SaveFileDialog_FILTER_ALL", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ARTICLEDB_SaveFileDialog_FILTER_ARTICLES() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_SaveFileDialog_FILTER_ARTICLES", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ARTICLEDB_SaveFileDialog_FILTER_GROUPS() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_SaveFileDialog_FILTER_GROUPS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ARTICLEDB_SaveFileDialog_TITLE() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_SaveFileDialog_TITLE", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ArticleDoesntExist() As String
            Get
                Return ResourceManager.GetString("ArticleDoesntExist", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ARTICLEEXPORT_ENTIREDB() As String
            Get
                Return ResourceManager.GetString("ARTICLEEXPORT_ENTIREDB", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ARTICLEEXPORT_EXPORT() As String
            Get
                Return ResourceManager.GetString("ARTICLEEXPORT_EXPORT", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ARTICLEEXPORT_EXPORTTO() As String
            Get
                Return ResourceManager.GetString("ARTICLEEXPORT_EXPORTTO", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ARTICLEEXPORT_FILTERED() As String
            Get
                Return ResourceManager.GetString("ARTICLEEXPORT_FILTERED", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ARTICLEEXPORT_FORM_TEXT() As String
            Get
                Return ResourceManager.GetString("ARTICLEEXPORT_FORM_TEXT", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ARTICLEEXPORT_REMARK() As String
            Get
                Return ResourceManager.GetString("ARTICLEEXPORT_REMARK", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ARTICLEEXPORT_SELECTED() As String
            Get
                Return ResourceManager.GetString("ARTICLEEXPORT_SELECTED", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Articles() As String
            Get
                Return ResourceManager.GetString("Articles", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property ArticlesCouldNotBeInserted() As String
            Get
                Return ResourceManager.GetString("ArticlesCouldNotBeInserted", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AscenarioMustHaveAName() As String
            Get
                Return ResourceManager.GetString("AscenarioMustHaveAName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AssignCalculationMode() As String
            Get
                Return ResourceManager.GetString("AssignCalculationMode", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AssignCurrencyRate() As String
            Get
                Return ResourceManager.GetString("AssignCurrencyRate", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property Assigner_environnement_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Assigner_environnement_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property Assigner_ligne_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Assigner_ligne_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property Assigner_ligne_out_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Assigner_ligne_out_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Public ReadOnly Property Assigner_nom_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Assigner_nom_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Public ReadOnly Property AssignGanttTask() As String
            Get
                Return ResourceManager.GetString("AssignGanttTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AssignTimeFrame() As String
            Get
                Return ResourceManager.GetString("AssignTimeFrame", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AutoCadINFIsMissing() As String
            Get
                Return ResourceManager.GetString("AutoCadINFIsMissing", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AutocadListOfRef() As String
            Get
                Return ResourceManager.GetString("AutocadListOfRef", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AutoCompensateWhenForcedPricesInMinutes() As String
            Get
                Return ResourceManager.GetString("AutoCompensateWhenForcedPricesInMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AutoCompensateWhenForcedPricesInWBS() As String
            Get
                Return ResourceManager.GetString("AutoCompensateWhenForcedPricesInWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AutomaticallyRefreshOverhead() As String
            Get
                Return ResourceManager.GetString("AutomaticallyRefreshOverhead", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Autonumbering_Caption() As String
            Get
                Return ResourceManager.GetString("Autonumbering_Caption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Autonumbering_Check() As String
            Get
                Return ResourceManager.GetString("Autonumbering_Check", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Autonumbering_Level_1() As String
            Get
                Return ResourceManager.GetString("Autonumbering_Level_1", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Autonumbering_Level_2() As String
            Get
                Return ResourceManager.GetString("Autonumbering_Level_2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Autonumbering_Level_3() As String
            Get
                Return ResourceManager.GetString("Autonumbering_Level_3", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Autonumbering_Level_4() As String
            Get
                Return ResourceManager.GetString("Autonumbering_Level_4", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Autonumbering_Level_5() As String
            Get
                Return ResourceManager.GetString("Autonumbering_Level_5", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Autonumbering_Level_6() As String
            Get
                Return ResourceManager.GetString("Autonumbering_Level_6", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Autonumbering_Level_7() As String
            Get
                Return ResourceManager.GetString("Autonumbering_Level_7", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Autonumbering_Msg_AutoRenumberWillHappen() As String
            Get
                Return ResourceManager.GetString("Autonumbering_Msg_AutoRenumberWillHappen", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Autonumbering_Msg_CannotRenumber() As String
            Get
                Return ResourceManager.GetString("Autonumbering_Msg_CannotRenumber", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Autonumbering_Msg_ConfirmRenumbering() As String
            Get
                Return ResourceManager.GetString("Autonumbering_Msg_ConfirmRenumbering", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Autonumbering_Msg_EntireEstimateWillBeRenumbered() As String
            Get
                Return ResourceManager.GetString("Autonumbering_Msg_EntireEstimateWillBeRenumbered", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Autonumbering_Msg_SelectedBranchWillBeRenumbered() As String
            Get
                Return ResourceManager.GetString("Autonumbering_Msg_SelectedBranchWillBeRenumbered", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Autonumbering_NumberingRule() As String
            Get
                Return ResourceManager.GetString("Autonumbering_NumberingRule", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Autonumbering_RenumberBranch() As String
            Get
                Return ResourceManager.GetString("Autonumbering_RenumberBranch", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Autonumbering_RenumberEntireEstimate() As String
            Get
                Return ResourceManager.GetString("Autonumbering_RenumberEntireEstimate", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Autonumbering_Separator() As String
            Get
                Return ResourceManager.GetString("Autonumbering_Separator", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property Autonumbering_Shape() As String
            Get
                Return ResourceManager.GetString("Autonumbering_Shape", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property AvoidGetDataFromMinutes() As String
            Get
                Return ResourceManager.GetString("AvoidGetDataFromMinutes", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BackgroundColorNotAllowed() As String
            Get
                Return ResourceManager.GetString("BackgroundColorNotAllowed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BadLanguageString() As String
            Get
                Return ResourceManager.GetString("BadLanguageString", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BadReportProfile() As String
            Get
                Return ResourceManager.GetString("BadReportProfile", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BaseTask() As String
            Get
                Return ResourceManager.GetString("BaseTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BindToGroup() As String
            Get
                Return ResourceManager.GetString("BindToGroup", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BlankDescription() As String
            Get
                Return ResourceManager.GetString("BlankDescription", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoldYN() As String
            Get
                Return ResourceManager.GetString("BoldYN", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BookmarkIsWrong() As String
            Get
                Return ResourceManager.GetString("BookmarkIsWrong", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BookmarkName() As String
            Get
                Return ResourceManager.GetString("BookmarkName", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BookmarkName2() As String
            Get
                Return ResourceManager.GetString("BookmarkName2", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BookmarkNoLongerAvailable() As String
            Get
                Return ResourceManager.GetString("BookmarkNoLongerAvailable", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BookmarkNotSetInWBS() As String
            Get
                Return ResourceManager.GetString("BookmarkNotSetInWBS", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BookmarkNotValid() As String
            Get
                Return ResourceManager.GetString("BookmarkNotValid", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BookmarkOfWBSNotFound() As String
            Get
                Return ResourceManager.GetString("BookmarkOfWBSNotFound", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_ActionNotAllowedOnBranches() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_ActionNotAllowedOnBranches", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_Anomaly() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_Anomaly", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_AutonumberingIsSet() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_AutonumberingIsSet", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_CannotCreateNewTask() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CannotCreateNewTask", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_CannotDeleteAcrossTasks() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CannotDeleteAcrossTasks", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_CannotDeleteFirstRow() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CannotDeleteFirstRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_CannotDeleteHere() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CannotDeleteHere", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_CannotInsertAtFirstRow() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CannotInsertAtFirstRow", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_CannotInsertBetweenTotals() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CannotInsertBetweenTotals", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_CannotInsertMoreThen100() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CannotInsertMoreThen100", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_CannotResetOption() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CannotResetOption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_CannotSetEstimateAsOption() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CannotSetEstimateAsOption", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_CopyNotInMultipleAreas() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CopyNotInMultipleAreas", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_CopyNotInMultipleCells() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CopyNotInMultipleCells", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_CopyNotOnLockedCells() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CopyNotOnLockedCells", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_CutNotOnLockedCells() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CutNotOnLockedCells", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_CutNotOnMultipleCells() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CutNotOnMultipleCells", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_CutNotOnMultipleColumns() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CutNotOnMultipleColumns", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_CutOnlyForSingleArea() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_CutOnlyForSingleArea", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_DeleteActualForcedValueFirst() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_DeleteActualForcedValueFirst", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_DeleteColumnsNotAllowed() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_DeleteColumnsNotAllowed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_DescriptionField() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_DescriptionField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_FontAdaptConfirmation() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_FontAdaptConfirmation", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_ForceAPrice() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_ForceAPrice", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_FormulaEditMode() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_FormulaEditMode", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_GlobalVariableInFormula() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_GlobalVariableInFormula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_GlossaryForBoq() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_GlossaryForBoq", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_InvalidFormula() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_InvalidFormula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_InvalidPricePerUnit() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_InvalidPricePerUnit", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_InvalidQuantity() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_InvalidQuantity", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_InvalidTotalPrice() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_InvalidTotalPrice", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_NoFormulaAllowed() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_NoFormulaAllowed", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_NumberOfColumnsIsLimited() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_NumberOfColumnsIsLimited", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_PosOnScreen() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_PosOnScreen", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_QuantityField() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_QuantityField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_ShouldTheFormula() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_ShouldTheFormula", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_SizeOfFreeArea() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_SizeOfFreeArea", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_ThisCellMustRemainBlank() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_ThisCellMustRemainBlank", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Msg_UnitField() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_UnitField", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_Options() As String
            Get
                Return ResourceManager.GetString("BoQ_Options", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_TotalAmount() As String
            Get
                Return ResourceManager.GetString("BoQ_TotalAmount", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_TotalChapter() As String
            Get
                Return ResourceManager.GetString("BoQ_TotalChapter", resourceCulture)
            End Get
        End Property

        Public ReadOnly Property BoQ_TotalExcludingVAT() As String
            Get
                Return ResourceManager.GetString("BoQ_TotalExcludingVAT", resourceCulture)
            End Get
        End Property

    End Module
End Namespace
