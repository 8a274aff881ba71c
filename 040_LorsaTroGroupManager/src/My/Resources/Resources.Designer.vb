Option Strict On
Option Explicit On

Imports System

Namespace My.Resources

    '''<summary>
    '''  The strongly typed resources of the set manager (My\Resources\Resources.resx).
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("LorsaTroGroupManager.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property AlwaysImportYN() As String
            Get
                Return ResourceManager.GetString("AlwaysImportYN", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AreYouSureYouWantToDeleteSet() As String
            Get
                Return ResourceManager.GetString("AreYouSureYouWantToDeleteSet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AreYouSureYouWantToDeleteXSets() As String
            Get
                Return ResourceManager.GetString("AreYouSureYouWantToDeleteXSets", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoldYN() As String
            Get
                Return ResourceManager.GetString("BoldYN", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BoQ_Msg_InvalidFormula() As String
            Get
                Return ResourceManager.GetString("BoQ_Msg_InvalidFormula", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CANNOT_EDIT_PROTECTED_TREE() As String
            Get
                Return ResourceManager.GetString("CANNOT_EDIT_PROTECTED_TREE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CANNOT_FIELD_MANAGER() As String
            Get
                Return ResourceManager.GetString("CANNOT_FIELD_MANAGER", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCloneInconsistentSet() As String
            Get
                Return ResourceManager.GetString("CannotCloneInconsistentSet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCloneSetWhichIsEdited() As String
            Get
                Return ResourceManager.GetString("CannotCloneSetWhichIsEdited", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotDeleteArticleOrDataSheet() As String
            Get
                Return ResourceManager.GetString("CannotDeleteArticleOrDataSheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotDeleteFile0() As String
            Get
                Return ResourceManager.GetString("CannotDeleteFile0", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotEditMacroInQdv() As String
            Get
                Return ResourceManager.GetString("CannotEditMacroInQdv", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotExportProtectedDb() As String
            Get
                Return ResourceManager.GetString("CannotExportProtectedDb", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotLockOrUnLockCellsInArticleSheet() As String
            Get
                Return ResourceManager.GetString("CannotLockOrUnLockCellsInArticleSheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotMoveArticleOrDataSheet() As String
            Get
                Return ResourceManager.GetString("CannotMoveArticleOrDataSheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotOpenInEditMode() As String
            Get
                Return ResourceManager.GetString("CannotOpenInEditMode", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotTestThisDatabase() As String
            Get
                Return ResourceManager.GetString("CannotTestThisDatabase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ChildSetsDoNotHaveTransferInputFields() As String
            Get
                Return ResourceManager.GetString("ChildSetsDoNotHaveTransferInputFields", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Color() As String
            Get
                Return ResourceManager.GetString("Color", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DatabaseNotProperlyEncrypted() As String
            Get
                Return ResourceManager.GetString("DatabaseNotProperlyEncrypted", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DatabaseOfSetsCreatedWithHigherVersion() As String
            Get
                Return ResourceManager.GetString("DatabaseOfSetsCreatedWithHigherVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DatabaseOfSetsCreatedWithHigherVersionCantOpen() As String
            Get
                Return ResourceManager.GetString("DatabaseOfSetsCreatedWithHigherVersionCantOpen", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DatabaseXHasBeenCreatedWithHigherVersion() As String
            Get
                Return ResourceManager.GetString("DatabaseXHasBeenCreatedWithHigherVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DeleteMacro2() As String
            Get
                Return ResourceManager.GetString("DeleteMacro2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DisableImportMessage() As String
            Get
                Return ResourceManager.GetString("DisableImportMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DoYouWantToImportExcelFile() As String
            Get
                Return ResourceManager.GetString("DoYouWantToImportExcelFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EditedSetDoesNotLongerExist() As String
            Get
                Return ResourceManager.GetString("EditedSetDoesNotLongerExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EnteredValueIsNotValidDate() As String
            Get
                Return ResourceManager.GetString("EnteredValueIsNotValidDate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorExecutingMacro() As String
            Get
                Return ResourceManager.GetString("ErrorExecutingMacro", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorsReportedMacro() As String
            Get
                Return ResourceManager.GetString("ErrorsReportedMacro", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate_Msg_CannotEdit() As String
            Get
                Return ResourceManager.GetString("Estimate_Msg_CannotEdit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property extended() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("extended", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Field_DatabasePath() As String
            Get
                Return ResourceManager.GetString("Field_DatabasePath", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Field_DatabaseSource() As String
            Get
                Return ResourceManager.GetString("Field_DatabaseSource", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Field_Description() As String
            Get
                Return ResourceManager.GetString("Field_Description", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Field_Family() As String
            Get
                Return ResourceManager.GetString("Field_Family", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Field_KeepDepths() As String
            Get
                Return ResourceManager.GetString("Field_KeepDepths", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Field_Manufacturer() As String
            Get
                Return ResourceManager.GetString("Field_Manufacturer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Field_Reference() As String
            Get
                Return ResourceManager.GetString("Field_Reference", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Field_SetDepth() As String
            Get
                Return ResourceManager.GetString("Field_SetDepth", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Field_Unit() As String
            Get
                Return ResourceManager.GetString("Field_Unit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Field_UserDefinedField() As String
            Get
                Return ResourceManager.GetString("Field_UserDefinedField", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Filter_SetDatabases() As String
            Get
                Return ResourceManager.GetString("Filter_SetDatabases", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FormatsDontMatch() As String
            Get
                Return ResourceManager.GetString("FormatsDontMatch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FormatsMismatch() As String
            Get
                Return ResourceManager.GetString("FormatsMismatch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Formatting_MoveToEnd() As String
            Get
                Return ResourceManager.GetString("Formatting_MoveToEnd", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Description() As String
            Get
                Return ResourceManager.GetString("General_Description", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Error() As String
            Get
                Return ResourceManager.GetString("General_Error", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Information() As String
            Get
                Return ResourceManager.GetString("General_Information", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Question() As String
            Get
                Return ResourceManager.GetString("General_Question", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Value() As String
            Get
                Return ResourceManager.GetString("General_Value", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_Warning() As String
            Get
                Return ResourceManager.GetString("General_Warning", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GRP_Caption_Readonly() As String
            Get
                Return ResourceManager.GetString("GRP_Caption_Readonly", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GRP_Caption_ReadWrite() As String
            Get
                Return ResourceManager.GetString("GRP_Caption_ReadWrite", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GRP_FieldsName() As String
            Get
                Return ResourceManager.GetString("GRP_FieldsName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GRP_InputForm() As String
            Get
                Return ResourceManager.GetString("GRP_InputForm", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GRP_ListOfArticles() As String
            Get
                Return ResourceManager.GetString("GRP_ListOfArticles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GRP_ListOfGroupsOfArticles() As String
            Get
                Return ResourceManager.GetString("GRP_ListOfGroupsOfArticles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GRP_Msg_CannotCreateMoreThan100() As String
            Get
                Return ResourceManager.GetString("GRP_Msg_CannotCreateMoreThan100", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GRP_NewGroup() As String
            Get
                Return ResourceManager.GetString("GRP_NewGroup", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GRP_NewGroupNr() As String
            Get
                Return ResourceManager.GetString("GRP_NewGroupNr", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GRP_NoGroupSelected() As String
            Get
                Return ResourceManager.GetString("GRP_NoGroupSelected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GRP_TreeviewBasedOn() As String
            Get
                Return ResourceManager.GetString("GRP_TreeviewBasedOn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property HeaderOfSetDerogation() As String
            Get
                Return ResourceManager.GetString("HeaderOfSetDerogation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property HideSheetArticles() As String
            Get
                Return ResourceManager.GetString("HideSheetArticles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportArticlesSpreadsheet() As String
            Get
                Return ResourceManager.GetString("ImportArticlesSpreadsheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportAsGroup() As String
            Get
                Return ResourceManager.GetString("ImportAsGroup", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportHeadingRows() As String
            Get
                Return ResourceManager.GetString("ImportHeadingRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportSetInputValues() As String
            Get
                Return ResourceManager.GetString("ImportSetInputValues", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportSetSpreadsheet() As String
            Get
                Return ResourceManager.GetString("ImportSetSpreadsheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportWordFromArticles() As String
            Get
                Return ResourceManager.GetString("ImportWordFromArticles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportWordFromSet() As String
            Get
                Return ResourceManager.GetString("ImportWordFromSet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ImportWorkbookFromSet() As String
            Get
                Return ResourceManager.GetString("ImportWorkbookFromSet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InRowWorkbook() As String
            Get
                Return ResourceManager.GetString("InRowWorkbook", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InsertVirtualArticle() As String
            Get
                Return ResourceManager.GetString("InsertVirtualArticle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ItalicYN() As String
            Get
                Return ResourceManager.GetString("ItalicYN", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MacroDoesntExist() As String
            Get
                Return ResourceManager.GetString("MacroDoesntExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MacroNotFound() As String
            Get
                Return ResourceManager.GetString("MacroNotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MacroRun() As String
            Get
                Return ResourceManager.GetString("MacroRun", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MacroWasntCompiled() As String
            Get
                Return ResourceManager.GetString("MacroWasntCompiled", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MDI_Msg_FileAlreadyExists() As String
            Get
                Return ResourceManager.GetString("MDI_Msg_FileAlreadyExists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MDI_Msg_OldFunctionality() As String
            Get
                Return ResourceManager.GetString("MDI_Msg_OldFunctionality", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MDI_SetDatabaseSaveAs() As String
            Get
                Return ResourceManager.GetString("MDI_SetDatabaseSaveAs", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MergeOfCellsNotAllowedInArticleSheet() As String
            Get
                Return ResourceManager.GetString("MergeOfCellsNotAllowedInArticleSheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MessageError() As String
            Get
                Return ResourceManager.GetString("MessageError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_FILTER_NO_Sets() As String
            Get
                Return ResourceManager.GetString("MSGBOX_FILTER_NO_Sets", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_FILTER_NO_Sets_Title() As String
            Get
                Return ResourceManager.GetString("MSGBOX_FILTER_NO_Sets_Title", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgBoxDatabaseIsReadOnly() As String
            Get
                Return ResourceManager.GetString("MsgBoxDatabaseIsReadOnly", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MustCompileFirst() As String
            Get
                Return ResourceManager.GetString("MustCompileFirst", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MustSelectMacroFirst() As String
            Get
                Return ResourceManager.GetString("MustSelectMacroFirst", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MustSelectMacroToDelete() As String
            Get
                Return ResourceManager.GetString("MustSelectMacroToDelete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoChildSetsAvailable() As String
            Get
                Return ResourceManager.GetString("NoChildSetsAvailable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoEstimateIsOpen() As String
            Get
                Return ResourceManager.GetString("NoEstimateIsOpen", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoEstimateOpen() As String
            Get
                Return ResourceManager.GetString("NoEstimateOpen", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoEstimateOpenNow() As String
            Get
                Return ResourceManager.GetString("NoEstimateOpenNow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NumberOfInputFieldsLimitedTo1000() As String
            Get
                Return ResourceManager.GetString("NumberOfInputFieldsLimitedTo1000", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OpenQDVMacro() As String
            Get
                Return ResourceManager.GetString("OpenQDVMacro", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OperationNotValidOnLocked() As String
            Get
                Return ResourceManager.GetString("OperationNotValidOnLocked", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OVHXLS_MATERIAL() As String
            Get
                Return ResourceManager.GetString("OVHXLS_MATERIAL", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OVHXLS_WORKFORCE_UPPER() As String
            Get
                Return ResourceManager.GetString("OVHXLS_WORKFORCE_UPPER", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PleaseOpenMacro() As String
            Get
                Return ResourceManager.GetString("PleaseOpenMacro", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProblemWritingChanges() As String
            Get
                Return ResourceManager.GetString("ProblemWritingChanges", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QDVMacroFiles() As String
            Get
                Return ResourceManager.GetString("QDVMacroFiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property QuantityColumnWidth() As String
            Get
                Return ResourceManager.GetString("QuantityColumnWidth", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property reduce() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("reduce", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ReferenceRequiredForX() As String
            Get
                Return ResourceManager.GetString("ReferenceRequiredForX", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReferenceShouldNotBeEmpty() As String
            Get
                Return ResourceManager.GetString("ReferenceShouldNotBeEmpty", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RemoveArticles() As String
            Get
                Return ResourceManager.GetString("RemoveArticles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RemoveMacro() As String
            Get
                Return ResourceManager.GetString("RemoveMacro", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplaceArticles() As String
            Get
                Return ResourceManager.GetString("ReplaceArticles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplacementIsNotPossible() As String
            Get
                Return ResourceManager.GetString("ReplacementIsNotPossible", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReplacementOnlyWhenValidRows() As String
            Get
                Return ResourceManager.GetString("ReplacementOnlyWhenValidRows", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RowsNotComingFromDatabases1() As String
            Get
                Return ResourceManager.GetString("RowsNotComingFromDatabases1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SaveQDVMacro() As String
            Get
                Return ResourceManager.GetString("SaveQDVMacro", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectDatabase_Filter_AllSets() As String
            Get
                Return ResourceManager.GetString("SelectDatabase_Filter_AllSets", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectedSetDoesNotLongerExist() As String
            Get
                Return ResourceManager.GetString("SelectedSetDoesNotLongerExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectRequestFirst() As String
            Get
                Return ResourceManager.GetString("SelectRequestFirst", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SetAlreadyExistsReplace() As String
            Get
                Return ResourceManager.GetString("SetAlreadyExistsReplace", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SetID() As String
            Get
                Return ResourceManager.GetString("SetID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SetWithSameReferenceAlreadyExist() As String
            Get
                Return ResourceManager.GetString("SetWithSameReferenceAlreadyExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SetWithSameReferenceFieldsAlreadyExist() As String
            Get
                Return ResourceManager.GetString("SetWithSameReferenceFieldsAlreadyExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SetWithTheseReferenceFieldsAlreadyExists() As String
            Get
                Return ResourceManager.GetString("SetWithTheseReferenceFieldsAlreadyExists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SetWithThisReferenceAlreadyExists() As String
            Get
                Return ResourceManager.GetString("SetWithThisReferenceAlreadyExists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SheetNameArticles() As String
            Get
                Return ResourceManager.GetString("SheetNameArticles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SheetNameData() As String
            Get
                Return ResourceManager.GetString("SheetNameData", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SheetNamesChanged() As String
            Get
                Return ResourceManager.GetString("SheetNamesChanged", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SomeCellsWereLocked() As String
            Get
                Return ResourceManager.GetString("SomeCellsWereLocked", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Tag_Blue() As String
            Get
                Return ResourceManager.GetString("Tag_Blue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Tag_Green() As String
            Get
                Return ResourceManager.GetString("Tag_Green", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Tag_Orange() As String
            Get
                Return ResourceManager.GetString("Tag_Orange", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Tag_Pink() As String
            Get
                Return ResourceManager.GetString("Tag_Pink", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Tag_Purple() As String
            Get
                Return ResourceManager.GetString("Tag_Purple", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Tag_Red() As String
            Get
                Return ResourceManager.GetString("Tag_Red", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Tag_Yellow() As String
            Get
                Return ResourceManager.GetString("Tag_Yellow", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ThisDatabaseOdSetsAlreadyOpen() As String
            Get
                Return ResourceManager.GetString("ThisDatabaseOdSetsAlreadyOpen", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnableToExtractMacro() As String
            Get
                Return ResourceManager.GetString("UnableToExtractMacro", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnderlineYN() As String
            Get
                Return ResourceManager.GetString("UnderlineYN", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_AddFields() As String
            Get
                Return ResourceManager.GetString("Undo_AddFields", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo_InsertArticles() As String
            Get
                Return ResourceManager.GetString("Undo_InsertArticles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WarningEnabled() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("WarningEnabled", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property WeExpectArticleAndDataSheet() As String
            Get
                Return ResourceManager.GetString("WeExpectArticleAndDataSheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property YouMustDefineAUniqueSetID() As String
            Get
                Return ResourceManager.GetString("YouMustDefineAUniqueSetID", resourceCulture)
            End Get
        End Property

    End Module
End Namespace
