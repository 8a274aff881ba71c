Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Public Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("QDVUserAPI.Resources", GetType(Resources).Assembly)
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
        
        Public ReadOnly Property AnomaliesFound() As String
            Get
                Return ResourceManager.GetString("AnomaliesFound", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotAcquireDatabase() As String
            Get
                Return ResourceManager.GetString("CannotAcquireDatabase", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotChangeCalculationModeFromMacros() As String
            Get
                Return ResourceManager.GetString("CannotChangeCalculationModeFromMacros", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotClearRowValues() As String
            Get
                Return ResourceManager.GetString("CannotClearRowValues", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotClearRowValuesFromMacro() As String
            Get
                Return ResourceManager.GetString("CannotClearRowValuesFromMacro", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotCompileOrRun() As String
            Get
                Return ResourceManager.GetString("CannotCompileOrRun", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotComputeAllFromMacro() As String
            Get
                Return ResourceManager.GetString("CannotComputeAllFromMacro", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotComputeCostsFromMacro() As String
            Get
                Return ResourceManager.GetString("CannotComputeCostsFromMacro", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotCopyFiles() As String
            Get
                Return ResourceManager.GetString("CannotCopyFiles", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotCreateFolder() As String
            Get
                Return ResourceManager.GetString("CannotCreateFolder", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotCreateGlv() As String
            Get
                Return ResourceManager.GetString("CannotCreateGlv", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotCreateNomenclatures() As String
            Get
                Return ResourceManager.GetString("CannotCreateNomenclatures", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotCreateReportProfile() As String
            Get
                Return ResourceManager.GetString("CannotCreateReportProfile", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotDeleteFile() As String
            Get
                Return ResourceManager.GetString("CannotDeleteFile", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotDeleteGlv() As String
            Get
                Return ResourceManager.GetString("CannotDeleteGlv", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotDeleteThisfile() As String
            Get
                Return ResourceManager.GetString("CannotDeleteThisfile", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotExtractEventsMacro() As String
            Get
                Return ResourceManager.GetString("CannotExtractEventsMacro", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotExtractMacro() As String
            Get
                Return ResourceManager.GetString("CannotExtractMacro", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotFindMacro() As String
            Get
                Return ResourceManager.GetString("CannotFindMacro", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotForceSellingPricesFromMacro() As String
            Get
                Return ResourceManager.GetString("CannotForceSellingPricesFromMacro", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotGetDatabasePath() As String
            Get
                Return ResourceManager.GetString("CannotGetDatabasePath", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotGetFlagIsConnectedToManagement() As String
            Get
                Return ResourceManager.GetString("CannotGetFlagIsConnectedToManagement", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotGetIDsForScope() As String
            Get
                Return ResourceManager.GetString("CannotGetIDsForScope", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotGetQDVTempFileName() As String
            Get
                Return ResourceManager.GetString("CannotGetQDVTempFileName", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotGetUserInfo() As String
            Get
                Return ResourceManager.GetString("CannotGetUserInfo", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotInitializeInterface() As String
            Get
                Return ResourceManager.GetString("CannotInitializeInterface", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotOpenEstimate() As String
            Get
                Return ResourceManager.GetString("CannotOpenEstimate", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotParseDataFromSetImage() As String
            Get
                Return ResourceManager.GetString("CannotParseDataFromSetImage", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotReadFromManagement() As String
            Get
                Return ResourceManager.GetString("CannotReadFromManagement", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotRunMacroForEvents() As String
            Get
                Return ResourceManager.GetString("CannotRunMacroForEvents", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotSaveEstimateToDisk() As String
            Get
                Return ResourceManager.GetString("CannotSaveEstimateToDisk", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotSetTargetValueFlag() As String
            Get
                Return ResourceManager.GetString("CannotSetTargetValueFlag", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotWriteToGLV() As String
            Get
                Return ResourceManager.GetString("CannotWriteToGLV", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotWriteToGLV2() As String
            Get
                Return ResourceManager.GetString("CannotWriteToGLV2", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CannotWriteToManagement() As String
            Get
                Return ResourceManager.GetString("CannotWriteToManagement", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CanotWriteToReadOnlyField() As String
            Get
                Return ResourceManager.GetString("CanotWriteToReadOnlyField", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ChangeCalculationModeMustBeCalledFromAnEstimate() As String
            Get
                Return ResourceManager.GetString("ChangeCalculationModeMustBeCalledFromAnEstimate", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ClearRowValuesMustBeCalledFromMacros() As String
            Get
                Return ResourceManager.GetString("ClearRowValuesMustBeCalledFromMacros", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ComputeAllMustBeCalledFromMacros() As String
            Get
                Return ResourceManager.GetString("ComputeAllMustBeCalledFromMacros", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ComputeCostsMustBeCalledFromMacros() As String
            Get
                Return ResourceManager.GetString("ComputeCostsMustBeCalledFromMacros", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property CouldntCompressToZip() As String
            Get
                Return ResourceManager.GetString("CouldntCompressToZip", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ErrorGettingLatestDatabase() As String
            Get
                Return ResourceManager.GetString("ErrorGettingLatestDatabase", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ErrorIn() As String
            Get
                Return ResourceManager.GetString("ErrorIn", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ErrorReadingField() As String
            Get
                Return ResourceManager.GetString("ErrorReadingField", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ErrorReadingGLV() As String
            Get
                Return ResourceManager.GetString("ErrorReadingGLV", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ErrorRunningMacro() As String
            Get
                Return ResourceManager.GetString("ErrorRunningMacro", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ErrorRunningRequest() As String
            Get
                Return ResourceManager.GetString("ErrorRunningRequest", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ErrorsMetWhileExecuting() As String
            Get
                Return ResourceManager.GetString("ErrorsMetWhileExecuting", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ErrorsReportedMacro() As String
            Get
                Return ResourceManager.GetString("ErrorsReportedMacro", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ErrorWrittingDictionary() As String
            Get
                Return ResourceManager.GetString("ErrorWrittingDictionary", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ErrorWrittingToField() As String
            Get
                Return ResourceManager.GetString("ErrorWrittingToField", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ErrorWrittingToGLV() As String
            Get
                Return ResourceManager.GetString("ErrorWrittingToGLV", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property EstimateNotSetYet() As String
            Get
                Return ResourceManager.GetString("EstimateNotSetYet", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_After_Drop_Set() As String
            Get
                Return ResourceManager.GetString("event_After_Drop_Set", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_Before_Drag_Set() As String
            Get
                Return ResourceManager.GetString("event_Before_Drag_Set", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_After_Create_DataSource() As String
            Get
                Return ResourceManager.GetString("event_On_After_Create_DataSource", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_After_Delete_Estimate() As String
            Get
                Return ResourceManager.GetString("event_On_After_Delete_Estimate", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_After_Delete_Progress() As String
            Get
                Return ResourceManager.GetString("event_On_After_Delete_Progress", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_After_Delete_Version() As String
            Get
                Return ResourceManager.GetString("event_On_After_Delete_Version", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_After_DeleteRestore_Estimate() As String
            Get
                Return ResourceManager.GetString("event_On_After_DeleteRestore_Estimate", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_After_DeleteRestore_Progress() As String
            Get
                Return ResourceManager.GetString("event_On_After_DeleteRestore_Progress", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_After_DeleteRestore_Version() As String
            Get
                Return ResourceManager.GetString("event_On_After_DeleteRestore_Version", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_After_Edit_Estimate() As String
            Get
                Return ResourceManager.GetString("event_On_After_Edit_Estimate", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_After_Edit_Row() As String
            Get
                Return ResourceManager.GetString("event_On_After_Edit_Row", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_After_Estimate_Opened() As String
            Get
                Return ResourceManager.GetString("event_On_After_Estimate_Opened", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_After_Freeze() As String
            Get
                Return ResourceManager.GetString("event_On_After_Freeze", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_After_Insert_Article_Reference() As String
            Get
                Return ResourceManager.GetString("event_On_After_Insert_Article_Reference", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_After_Push_Estimate() As String
            Get
                Return ResourceManager.GetString("event_On_After_Push_Estimate", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_After_Push_Progress() As String
            Get
                Return ResourceManager.GetString("event_On_After_Push_Progress", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_After_Push_Version() As String
            Get
                Return ResourceManager.GetString("event_On_After_Push_Version", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_After_Save_Estimate() As String
            Get
                Return ResourceManager.GetString("event_On_After_Save_Estimate", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Before_Create_Analytic_Report() As String
            Get
                Return ResourceManager.GetString("event_On_Before_Create_Analytic_Report", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Before_Create_File_For_Parent() As String
            Get
                Return ResourceManager.GetString("event_On_Before_Create_File_For_Parent", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Before_Delete_Estimate() As String
            Get
                Return ResourceManager.GetString("event_On_Before_Delete_Estimate", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Before_Delete_Progress() As String
            Get
                Return ResourceManager.GetString("event_On_Before_Delete_Progress", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Before_Delete_Version() As String
            Get
                Return ResourceManager.GetString("event_On_Before_Delete_Version", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Before_DeleteRestore_Estimate() As String
            Get
                Return ResourceManager.GetString("event_On_Before_DeleteRestore_Estimate", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Before_DeleteRestore_Progress() As String
            Get
                Return ResourceManager.GetString("event_On_Before_DeleteRestore_Progress", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Before_DeleteRestore_Version() As String
            Get
                Return ResourceManager.GetString("event_On_Before_DeleteRestore_Version", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Before_Edit_Estimate() As String
            Get
                Return ResourceManager.GetString("event_On_Before_Edit_Estimate", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Before_Edit_Row() As String
            Get
                Return ResourceManager.GetString("event_On_Before_Edit_Row", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Before_Freeze() As String
            Get
                Return ResourceManager.GetString("event_On_Before_Freeze", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Before_Insert_Article_Reference() As String
            Get
                Return ResourceManager.GetString("event_On_Before_Insert_Article_Reference", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Before_Push_Estimate() As String
            Get
                Return ResourceManager.GetString("event_On_Before_Push_Estimate", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Before_Push_Progress() As String
            Get
                Return ResourceManager.GetString("event_On_Before_Push_Progress", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Before_Push_Version() As String
            Get
                Return ResourceManager.GetString("event_On_Before_Push_Version", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Before_Save_Estimate() As String
            Get
                Return ResourceManager.GetString("event_On_Before_Save_Estimate", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Close_Database() As String
            Get
                Return ResourceManager.GetString("event_On_Close_Database", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Close_Estimate() As String
            Get
                Return ResourceManager.GetString("event_On_Close_Estimate", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Close_Set() As String
            Get
                Return ResourceManager.GetString("event_On_Close_Set", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Custom_Read_From_Management() As String
            Get
                Return ResourceManager.GetString("event_On_Custom_Read_From_Management", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Custom_Write_To_Management() As String
            Get
                Return ResourceManager.GetString("event_On_Custom_Write_To_Management", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_End_Compute_Costs() As String
            Get
                Return ResourceManager.GetString("event_On_End_Compute_Costs", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_End_Compute_SP() As String
            Get
                Return ResourceManager.GetString("event_On_End_Compute_SP", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_End_Produce_Word_Document() As String
            Get
                Return ResourceManager.GetString("event_On_End_Produce_Word_Document", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Macro_Button_1() As String
            Get
                Return ResourceManager.GetString("event_On_Macro_Button_1", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Macro_Button_10() As String
            Get
                Return ResourceManager.GetString("event_On_Macro_Button_10", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Macro_Button_2() As String
            Get
                Return ResourceManager.GetString("event_On_Macro_Button_2", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Macro_Button_3() As String
            Get
                Return ResourceManager.GetString("event_On_Macro_Button_3", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Macro_Button_4() As String
            Get
                Return ResourceManager.GetString("event_On_Macro_Button_4", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Macro_Button_5() As String
            Get
                Return ResourceManager.GetString("event_On_Macro_Button_5", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Macro_Button_6() As String
            Get
                Return ResourceManager.GetString("event_On_Macro_Button_6", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Macro_Button_7() As String
            Get
                Return ResourceManager.GetString("event_On_Macro_Button_7", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Macro_Button_8() As String
            Get
                Return ResourceManager.GetString("event_On_Macro_Button_8", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Macro_Button_9() As String
            Get
                Return ResourceManager.GetString("event_On_Macro_Button_9", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Open_Database() As String
            Get
                Return ResourceManager.GetString("event_On_Open_Database", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Open_Estimate() As String
            Get
                Return ResourceManager.GetString("event_On_Open_Estimate", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Open_Estimate_After_Read_Management() As String
            Get
                Return ResourceManager.GetString("event_On_Open_Estimate_After_Read_Management", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Open_Set() As String
            Get
                Return ResourceManager.GetString("event_On_Open_Set", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Open_Sharing_Dialog() As String
            Get
                Return ResourceManager.GetString("event_On_Open_Sharing_Dialog", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Save_Estimate_As() As String
            Get
                Return ResourceManager.GetString("event_On_Save_Estimate_As", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Start_Compute_Costs() As String
            Get
                Return ResourceManager.GetString("event_On_Start_Compute_Costs", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Start_Compute_SP() As String
            Get
                Return ResourceManager.GetString("event_On_Start_Compute_SP", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property event_On_Start_Produce_Word_Document() As String
            Get
                Return ResourceManager.GetString("event_On_Start_Produce_Word_Document", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property EventHasWrongReferences() As String
            Get
                Return ResourceManager.GetString("EventHasWrongReferences", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property EventsMacroNotAvailable() As String
            Get
                Return ResourceManager.GetString("EventsMacroNotAvailable", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property FieldDoesNotExist() As String
            Get
                Return ResourceManager.GetString("FieldDoesNotExist", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property FieldIsReadOnly() As String
            Get
                Return ResourceManager.GetString("FieldIsReadOnly", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ForceSellingPricesMustBeCalledFromAnEstimate() As String
            Get
                Return ResourceManager.GetString("ForceSellingPricesMustBeCalledFromAnEstimate", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property GetCurrentCalculationModeMustBeCalledFromEstimate() As String
            Get
                Return ResourceManager.GetString("GetCurrentCalculationModeMustBeCalledFromEstimate", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property GLVDoesNotExist() As String
            Get
                Return ResourceManager.GetString("GLVDoesNotExist", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property IDMustBe24Chars() As String
            Get
                Return ResourceManager.GetString("IDMustBe24Chars", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property InvalidField() As String
            Get
                Return ResourceManager.GetString("InvalidField", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property InvalidGLV() As String
            Get
                Return ResourceManager.GetString("InvalidGLV", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property MacroForEvents() As String
            Get
                Return ResourceManager.GetString("MacroForEvents", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property MacroHasWrongReferences() As String
            Get
                Return ResourceManager.GetString("MacroHasWrongReferences", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property MacroNotCompiled() As String
            Get
                Return ResourceManager.GetString("MacroNotCompiled", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Lang_pAND() As String
            Get
                Return ResourceManager.GetString("Mini_Lang_pAND", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Lang_pBEGIN_WITH() As String
            Get
                Return ResourceManager.GetString("Mini_Lang_pBEGIN_WITH", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Lang_pCDATE() As String
            Get
                Return ResourceManager.GetString("Mini_Lang_pCDATE", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Lang_pCONTAINS() As String
            Get
                Return ResourceManager.GetString("Mini_Lang_pCONTAINS", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Lang_pELSE() As String
            Get
                Return ResourceManager.GetString("Mini_Lang_pELSE", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Lang_pELSE_IF() As String
            Get
                Return ResourceManager.GetString("Mini_Lang_pELSE_IF", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Lang_pEND() As String
            Get
                Return ResourceManager.GetString("Mini_Lang_pEND", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Lang_pEND_IF() As String
            Get
                Return ResourceManager.GetString("Mini_Lang_pEND_IF", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Lang_pEND_WITH() As String
            Get
                Return ResourceManager.GetString("Mini_Lang_pEND_WITH", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Lang_pIF() As String
            Get
                Return ResourceManager.GetString("Mini_Lang_pIF", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Lang_pINSTR() As String
            Get
                Return ResourceManager.GetString("Mini_Lang_pINSTR", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Lang_pISPROGRESS() As String
            Get
                Return ResourceManager.GetString("Mini_Lang_pISPROGRESS", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Lang_pLCASE() As String
            Get
                Return ResourceManager.GetString("Mini_Lang_pLCASE", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Lang_pLEN() As String
            Get
                Return ResourceManager.GetString("Mini_Lang_pLEN", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Lang_pMID() As String
            Get
                Return ResourceManager.GetString("Mini_Lang_pMID", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Lang_pOR() As String
            Get
                Return ResourceManager.GetString("Mini_Lang_pOR", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Lang_pTHEN() As String
            Get
                Return ResourceManager.GetString("Mini_Lang_pTHEN", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Lang_pTRIM() As String
            Get
                Return ResourceManager.GetString("Mini_Lang_pTRIM", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Lang_pUCASE() As String
            Get
                Return ResourceManager.GetString("Mini_Lang_pUCASE", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pACTIVATETAB() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pACTIVATETAB", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pADDTOANOMALY() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pADDTOANOMALY", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pCANCELOPERATION() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pCANCELOPERATION", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pCHANGECALCULATIONMODE() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pCHANGECALCULATIONMODE", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pCHANGETARGETVALUEFLAG() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pCHANGETARGETVALUEFLAG", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pCHECKANDREPAINTALL() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pCHECKANDREPAINTALL", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pCLEARROWVALUES() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pCLEARROWVALUES", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pCOMPUTEALL() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pCOMPUTEALL", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pCOMPUTECOSTSONLY() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pCOMPUTECOSTSONLY", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pCOPYWBSCOLUMNVALUES() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pCOPYWBSCOLUMNVALUES", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pDELETEARTICLE() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pDELETEARTICLE", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pEXITREQUEST() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pEXITREQUEST", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pFORCESELLINGPRICES() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pFORCESELLINGPRICES", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pGETERRORMESSAGE() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pGETERRORMESSAGE", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pGETERRORNUMBER() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pGETERRORNUMBER", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pMAKEGROUPSSETS() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pMAKEGROUPSSETS", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pMOVETOCOLUMN() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pMOVETOCOLUMN", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pREFRESHALL() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pREFRESHALL", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pREMOVEALLLINKSTODBOFESTIMATE() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pREMOVEALLLINKSTODBOFESTIMATE", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pREMOVEALLWBSLINKS() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pREMOVEALLWBSLINKS", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pREMOVEROWSWITHNOSELLINGPRICE() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pREMOVEROWSWITHNOSELLINGPRICE", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pREMOVETOTALMODEEVERYWHERE() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pREMOVETOTALMODEEVERYWHERE", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pREPAINTCURRENTVIEW() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pREPAINTCURRENTVIEW", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pRUNMACRO() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pRUNMACRO", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pRUNMACROEXCEL() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pRUNMACROEXCEL", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pRUNREQUEST() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pRUNREQUEST", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pSETMACROBUTTON() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pSETMACROBUTTON", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pSETMINUTECOLUMNFORMULA() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pSETMINUTECOLUMNFORMULA", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pSETMINUTECOLUMNVISIBLEMODE() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pSETMINUTECOLUMNVISIBLEMODE", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pSETVALUETOMINUTECOLUMN() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pSETVALUETOMINUTECOLUMN", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pSETVALUETOWBSCOLUMN() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pSETVALUETOWBSCOLUMN", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pSETWBSCOLUMNCOPYTOQUANTITY() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pSETWBSCOLUMNCOPYTOQUANTITY", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pSETWBSCOLUMNVISIBLEMODE() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pSETWBSCOLUMNVISIBLEMODE", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Mini_Verb_pSHOWMESSAGE() As String
            Get
                Return ResourceManager.GetString("Mini_Verb_pSHOWMESSAGE", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property MoveCursorToMinuteRowColumnMustBeCalledFromMacros() As String
            Get
                Return ResourceManager.GetString("MoveCursorToMinuteRowColumnMustBeCalledFromMacros", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property MustRecompileEvent() As String
            Get
                Return ResourceManager.GetString("MustRecompileEvent", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property MustRecompileMacro() As String
            Get
                Return ResourceManager.GetString("MustRecompileMacro", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property MustRecompileRequest() As String
            Get
                Return ResourceManager.GetString("MustRecompileRequest", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property MustWrite() As String
            Get
                Return ResourceManager.GetString("MustWrite", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property PlannerHeadingDuration() As String
            Get
                Return ResourceManager.GetString("PlannerHeadingDuration", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property QDVWillAttemptToRecompile() As String
            Get
                Return ResourceManager.GetString("QDVWillAttemptToRecompile", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property RecompileWarningDetails() As String
            Get
                Return ResourceManager.GetString("RecompileWarningDetails", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property RequestHasWrongReferences() As String
            Get
                Return ResourceManager.GetString("RequestHasWrongReferences", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property RequestReportedAnomalies() As String
            Get
                Return ResourceManager.GetString("RequestReportedAnomalies", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property RunExcelMacroMustBeFromEstimate() As String
            Get
                Return ResourceManager.GetString("RunExcelMacroMustBeFromEstimate", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property TaskContainsNoRow() As String
            Get
                Return ResourceManager.GetString("TaskContainsNoRow", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property TaskIndeDoesntMatch() As String
            Get
                Return ResourceManager.GetString("TaskIndeDoesntMatch", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property WarnToCloseWindows() As String
            Get
                Return ResourceManager.GetString("WarnToCloseWindows", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property WrongExcelExtension() As String
            Get
                Return ResourceManager.GetString("WrongExcelExtension", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property WrongSyntax() As String
            Get
                Return ResourceManager.GetString("WrongSyntax", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property WrongSyntaxAt() As String
            Get
                Return ResourceManager.GetString("WrongSyntaxAt", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property ZipExtractionFailed() As String
            Get
                Return ResourceManager.GetString("ZipExtractionFailed", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property General_Error() As String
            Get
                Return ResourceManager.GetString("General_Error", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property General_Information() As String
            Get
                Return ResourceManager.GetString("General_Information", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property NotAllowedWhenCoCActivated() As String
            Get
                Return ResourceManager.GetString("NotAllowedWhenCoCActivated", resourceCulture)
            End Get
        End Property
        
        Public ReadOnly Property Manage_TimeTracking() As String
            Get
                Return ResourceManager.GetString("Manage_TimeTracking", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
