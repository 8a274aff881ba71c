Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("LorsaTro.NET.Resources", GetType(Resources).Assembly)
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
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _1_Grey_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_1_Grey_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _1_LightGrey_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_1_LightGrey_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _2_Grey_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_2_Grey_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _2_LightGrey_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_2_LightGrey_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _3_Grey_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_3_Grey_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _3_LightGrey_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_3_LightGrey_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _4_Grey_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_4_Grey_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _4_LightGrey_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_4_LightGrey_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _5_Grey_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_5_Grey_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _5_LightGrey_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_5_LightGrey_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _6_Grey_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_6_Grey_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _6_LightGrey_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_6_LightGrey_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_Grey_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_Grey_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _7_LightGrey_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_LightGrey_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _8_Grey_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_8_Grey_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property _8_LightGrey_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_8_LightGrey_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property about_32x32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("about_32x32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to All levels of chapters are considered as &apos;go to WBS&apos;
        '''        Therefore, no resource assignment can be made from VecteurPlus..
        '''</summary>
        Friend ReadOnly Property AllLevelsGoToWBS() As String
            Get
                Return ResourceManager.GetString("AllLevelsGoToWBS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to All levels of chapters are set as &apos;to WBS&apos;. Therefore, no Dbs assignment can be made from VecteurPlus..
        '''</summary>
        Friend ReadOnly Property AllLevelsToWBS() As String
            Get
                Return ResourceManager.GetString("AllLevelsToWBS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Appliar cond..
        '''</summary>
        Friend ReadOnly Property ApplyingConditionalFormatting() As String
            Get
                Return ResourceManager.GetString("ApplyingConditionalFormatting", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property btnNewTask_Image() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("btnNewTask.Image", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Build file for SPIGAO..
        '''</summary>
        Friend ReadOnly Property BuildingFileFromSPIGAO() As String
            Get
                Return ResourceManager.GetString("BuildingFileFromSPIGAO", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Build file for Vecteur+..
        '''</summary>
        Friend ReadOnly Property BuildingFileVPlus() As String
            Get
                Return ResourceManager.GetString("BuildingFileVPlus", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Building structure..
        '''</summary>
        Friend ReadOnly Property BuildingStructure() As String
            Get
                Return ResourceManager.GetString("BuildingStructure", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot access folder &apos;{0}&apos;. Please contact your Windows administrator..
        '''</summary>
        Friend ReadOnly Property CannotAccessFolder() As String
            Get
                Return ResourceManager.GetString("CannotAccessFolder", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot access SPIGAO..
        '''</summary>
        Friend ReadOnly Property CannotAccessSPIGAO() As String
            Get
                Return ResourceManager.GetString("CannotAccessSPIGAO", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot access SPIGAO settings..
        '''</summary>
        Friend ReadOnly Property CannotAcessSPIGAOSettings() As String
            Get
                Return ResourceManager.GetString("CannotAcessSPIGAOSettings", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot build estimate from SPIGAO..
        '''</summary>
        Friend ReadOnly Property CannotBuildEstimateFromSPIGAO() As String
            Get
                Return ResourceManager.GetString("CannotBuildEstimateFromSPIGAO", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot build contract to export to SPIGAO..
        '''</summary>
        Friend ReadOnly Property CannotBuildToExportToSPIGAO() As String
            Get
                Return ResourceManager.GetString("CannotBuildToExportToSPIGAO", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot copyfile from SPIGAO..
        '''</summary>
        Friend ReadOnly Property CannotCopyfileSPIGAO() As String
            Get
                Return ResourceManager.GetString("CannotCopyfileSPIGAO", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot create SPIGAO instance..
        '''</summary>
        Friend ReadOnly Property CannotCreateSPIGAOInstance() As String
            Get
                Return ResourceManager.GetString("CannotCreateSPIGAOInstance", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot delete file &apos;{0}&apos;..
        '''</summary>
        Friend ReadOnly Property CannotDeleteFile() As String
            Get
                Return ResourceManager.GetString("CannotDeleteFile", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot export to SPIGAO..
        '''</summary>
        Friend ReadOnly Property CannotExportToSPIGAO() As String
            Get
                Return ResourceManager.GetString("CannotExportToSPIGAO", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot export to Vecteur+..
        '''</summary>
        Friend ReadOnly Property CannotExportToVPlus() As String
            Get
                Return ResourceManager.GetString("CannotExportToVPlus", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot feed from SPIGAO..
        '''</summary>
        Friend ReadOnly Property CannotFeedFromSPIGAO() As String
            Get
                Return ResourceManager.GetString("CannotFeedFromSPIGAO", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot find file from SPIGAO..
        '''</summary>
        Friend ReadOnly Property CannotFindFileFromSPIGAO() As String
            Get
                Return ResourceManager.GetString("CannotFindFileFromSPIGAO", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot find file from Vecteur+..
        '''</summary>
        Friend ReadOnly Property CannotFindFileFromVPlus() As String
            Get
                Return ResourceManager.GetString("CannotFindFileFromVPlus", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot find SPIGAO identifier..
        '''</summary>
        Friend ReadOnly Property CannotFindSPIGAOIdentifier() As String
            Get
                Return ResourceManager.GetString("CannotFindSPIGAOIdentifier", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot find Vecteur+ identifiers..
        '''</summary>
        Friend ReadOnly Property CannotFindVecteurPlusIdentifier() As String
            Get
                Return ResourceManager.GetString("CannotFindVecteurPlusIdentifier", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot initialize SPIGAO..
        '''</summary>
        Friend ReadOnly Property CannotInitializeSPIGAO() As String
            Get
                Return ResourceManager.GetString("CannotInitializeSPIGAO", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot load UserSettingForm..
        '''</summary>
        Friend ReadOnly Property CannotLoadUserSettingsForm() As String
            Get
                Return ResourceManager.GetString("CannotLoadUserSettingsForm", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot push last level of hierarchy into minutes. Do it manually!.
        '''</summary>
        Friend ReadOnly Property CannotPushLastLevelToMinutes() As String
            Get
                Return ResourceManager.GetString("CannotPushLastLevelToMinutes", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot push to Vecteur+.
        '''</summary>
        Friend ReadOnly Property CannotPushToVecteurPlus() As String
            Get
                Return ResourceManager.GetString("CannotPushToVecteurPlus", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot read file from Vecteur+..
        '''</summary>
        Friend ReadOnly Property CannotReadFileFromVecteurPlus() As String
            Get
                Return ResourceManager.GetString("CannotReadFileFromVecteurPlus", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot read from disk file..
        '''</summary>
        Friend ReadOnly Property CannotReadFromDiskFile() As String
            Get
                Return ResourceManager.GetString("CannotReadFromDiskFile", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot read from file &apos;{0}&apos;..
        '''</summary>
        Friend ReadOnly Property CannotReadFromFile() As String
            Get
                Return ResourceManager.GetString("CannotReadFromFile", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot read from local SPIGAO..
        '''</summary>
        Friend ReadOnly Property CannotReadFromSPIGAOLocal() As String
            Get
                Return ResourceManager.GetString("CannotReadFromSPIGAOLocal", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot read WBS from file &apos;{0}&apos; for SPIGAO. Export terminated..
        '''</summary>
        Friend ReadOnly Property CannotReadWBSFromSpigao() As String
            Get
                Return ResourceManager.GetString("CannotReadWBSFromSpigao", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot release SPIGAO!.
        '''</summary>
        Friend ReadOnly Property CannotReleaseSPIGAO() As String
            Get
                Return ResourceManager.GetString("CannotReleaseSPIGAO", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to An article of coefficient &apos;{0}&apos; already exists. Coefficient of the new article will be incremented..
        '''</summary>
        Friend ReadOnly Property COF_ArticleAlreadyExists() As String
            Get
                Return ResourceManager.GetString("COF_ArticleAlreadyExists", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to There is no linked COF database in cost database. Do you want to proceed ?.
        '''</summary>
        Friend ReadOnly Property COF_BuildWarningClearDatabaseCosts() As String
            Get
                Return ResourceManager.GetString("COF_BuildWarningClearDatabaseCosts", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to There is no COF set database in opened file. Do you want to proceed ?.
        '''</summary>
        Friend ReadOnly Property COF_BuildWarningClearDatabaseSets() As String
            Get
                Return ResourceManager.GetString("COF_BuildWarningClearDatabaseSets", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Contract database successfully built.
        '''</summary>
        Friend ReadOnly Property COF_ContractDatabaseComplete() As String
            Get
                Return ResourceManager.GetString("COF_ContractDatabaseComplete", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Creating article database....
        '''</summary>
        Friend ReadOnly Property COF_CreateArticleDatabase() As String
            Get
                Return ResourceManager.GetString("COF_CreateArticleDatabase", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Feeding COF set database....
        '''</summary>
        Friend ReadOnly Property COF_CreateSetDatabase() As String
            Get
                Return ResourceManager.GetString("COF_CreateSetDatabase", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Item &apos;{0}&apos; already exists in WBS. The item will be appended a postfix for distinct name..
        '''</summary>
        Friend ReadOnly Property COF_DuplicatedTreeItem() As String
            Get
                Return ResourceManager.GetString("COF_DuplicatedTreeItem", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Article to be fed into COF database (*.data)....
        '''</summary>
        Friend ReadOnly Property COF_SelectCOFArticleDatabase() As String
            Get
                Return ResourceManager.GetString("COF_SelectCOFArticleDatabase", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to COF costs database (*.dbo).
        '''</summary>
        Friend ReadOnly Property COF_SelectCOFLinkedDatabaseForCosts() As String
            Get
                Return ResourceManager.GetString("COF_SelectCOFLinkedDatabaseForCosts", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to COF set database LIVE file (*.base)..
        '''</summary>
        Friend ReadOnly Property COF_SelectCOFSetDatabase() As String
            Get
                Return ResourceManager.GetString("COF_SelectCOFSetDatabase", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to A set of coefficient &apos;{0}&apos; already exists. COF set coefficients will be incremented..
        '''</summary>
        Friend ReadOnly Property COF_SetAlreadyExists() As String
            Get
                Return ResourceManager.GetString("COF_SetAlreadyExists", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to WBS items species key word only works with &apos;Z&apos; digit..
        '''</summary>
        Friend ReadOnly Property COF_WBSFieldForAutoStructuredField() As String
            Get
                Return ResourceManager.GetString("COF_WBSFieldForAutoStructuredField", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Collecting identifiers..
        '''</summary>
        Friend ReadOnly Property CollectingIdentifiers() As String
            Get
                Return ResourceManager.GetString("CollectingIdentifiers", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Committing data..
        '''</summary>
        Friend ReadOnly Property CommittingData() As String
            Get
                Return ResourceManager.GetString("CommittingData", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Calculate Selling Prices.
        '''</summary>
        Friend ReadOnly Property ComputeSellingPrices() As String
            Get
                Return ResourceManager.GetString("ComputeSellingPrices", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Compute Selling Prices.
        '''</summary>
        Friend ReadOnly Property ComputeSellingPricesSPIGAO() As String
            Get
                Return ResourceManager.GetString("ComputeSellingPricesSPIGAO", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property creer_poste_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("creer_poste_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Critical error..
        '''</summary>
        Friend ReadOnly Property CriticalError() As String
            Get
                Return ResourceManager.GetString("CriticalError", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Deleting full content..
        '''</summary>
        Friend ReadOnly Property DeletingFullContent() As String
            Get
                Return ResourceManager.GetString("DeletingFullContent", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Disconnecting from database of estimate..
        '''</summary>
        Friend ReadOnly Property DisconnectingFromDbOfEstimate() As String
            Get
                Return ResourceManager.GetString("DisconnectingFromDbOfEstimate", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Download page will pop up..
        '''</summary>
        Friend ReadOnly Property DownloadPageWillPopUp() As String
            Get
                Return ResourceManager.GetString("DownloadPageWillPopUp", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The estimate you are about to export will be completely overwritten. Are you sure you want to proceed?.
        '''</summary>
        Friend ReadOnly Property EstimateAboutToBeOverwrittenConfirm() As String
            Get
                Return ResourceManager.GetString("EstimateAboutToBeOverwrittenConfirm", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The estimate you are about to export for SPIGAO will be completely overwritten. Are you sure you want to proceed?.
        '''</summary>
        Friend ReadOnly Property EstimateAboutToBeOverwrittenConfirmSPIGAO() As String
            Get
                Return ResourceManager.GetString("EstimateAboutToBeOverwrittenConfirmSPIGAO", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Build estimate from SPIGAO..
        '''</summary>
        Friend ReadOnly Property EstimateBuiltFromSPIGAO() As String
            Get
                Return ResourceManager.GetString("EstimateBuiltFromSPIGAO", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Build estimate from Vecteur+..
        '''</summary>
        Friend ReadOnly Property EstimateBuiltFromVPlus() As String
            Get
                Return ResourceManager.GetString("EstimateBuiltFromVPlus", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to An estimate already exists and will be completely replaced. Do you confirm you wish to proceed?.
        '''</summary>
        Friend ReadOnly Property EstimateWillBeOverwritten() As String
            Get
                Return ResourceManager.GetString("EstimateWillBeOverwritten", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Excel files (*.xlsx)|*.xlsx|Macro-enabled (*.xlsm)|*.xlsm|All Files (*.*)|*.*.
        '''</summary>
        Friend ReadOnly Property ExcelFilesFilter() As String
            Get
                Return ResourceManager.GetString("ExcelFilesFilter", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Feeding chapters and tasks..
        '''</summary>
        Friend ReadOnly Property FeedingChaptersAndTasks() As String
            Get
                Return ResourceManager.GetString("FeedingChaptersAndTasks", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to File cannot be read from &apos;{0}&apos;. Please check file path and file format..
        '''</summary>
        Friend ReadOnly Property FileCannotBeRead() As String
            Get
                Return ResourceManager.GetString("FileCannotBeRead", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to File was created..
        '''</summary>
        Friend ReadOnly Property FileCreatedVPlus() As String
            Get
                Return ResourceManager.GetString("FileCreatedVPlus", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to File was not created. Check details within the table.
        '''</summary>
        Friend ReadOnly Property FileCreatedWrongVPlus() As String
            Get
                Return ResourceManager.GetString("FileCreatedWrongVPlus", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to File &apos;{0}&apos; has been pushed..
        '''</summary>
        Friend ReadOnly Property FileHasBeenPushedToVecteurPlus() As String
            Get
                Return ResourceManager.GetString("FileHasBeenPushedToVecteurPlus", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to File is not valid Vecteur+ format.
        '''</summary>
        Friend ReadOnly Property FileWrongVPlus() As String
            Get
                Return ResourceManager.GetString("FileWrongVPlus", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Filling the workbook..
        '''</summary>
        Friend ReadOnly Property FillingTheWorkbook() As String
            Get
                Return ResourceManager.GetString("FillingTheWorkbook", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to j.
        '''</summary>
        Friend ReadOnly Property FirstLetterOfDayLowerCase() As String
            Get
                Return ResourceManager.GetString("FirstLetterOfDayLowerCase", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to h.
        '''</summary>
        Friend ReadOnly Property FirstLetterOfHourLowerCase() As String
            Get
                Return ResourceManager.GetString("FirstLetterOfHourLowerCase", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to m.
        '''</summary>
        Friend ReadOnly Property FirstLetterOfMinuteLowerCase() As String
            Get
                Return ResourceManager.GetString("FirstLetterOfMinuteLowerCase", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to j.
        '''</summary>
        Friend ReadOnly Property FirstLettersOfDayHourMinute() As String
            Get
                Return ResourceManager.GetString("FirstLettersOfDayHourMinute", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property fleche_droite_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("fleche_droite_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property fleche_gauche_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("fleche_gauche_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property fond1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("fond1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to For information..
        '''</summary>
        Friend ReadOnly Property ForInformation() As String
            Get
                Return ResourceManager.GetString("ForInformation", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Identifiers are wrong..
        '''</summary>
        Friend ReadOnly Property IdentifiersAreWrong() As String
            Get
                Return ResourceManager.GetString("IdentifiersAreWrong", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ImgTree_Image() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ImgTree.Image", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property info() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("info", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Initializing.
        '''</summary>
        Friend ReadOnly Property Initializing() As String
            Get
                Return ResourceManager.GetString("Initializing", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property insert_rows_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("insert_rows_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Invalid login or password..
        '''</summary>
        Friend ReadOnly Property InvalidLoginOrPassword() As String
            Get
                Return ResourceManager.GetString("InvalidLoginOrPassword", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Links are present but BOQ does not use minutes..
        '''</summary>
        Friend ReadOnly Property LinksNotWithMinutes() As String
            Get
                Return ResourceManager.GetString("LinksNotWithMinutes", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Missing column &apos;{0}&apos;..
        '''</summary>
        Friend ReadOnly Property MissingColumn() As String
            Get
                Return ResourceManager.GetString("MissingColumn", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Missing column identifiers..
        '''</summary>
        Friend ReadOnly Property MissingColumnIdentifiers() As String
            Get
                Return ResourceManager.GetString("MissingColumnIdentifiers", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Missing column &apos;{0}&apos;, this column is mandatory with three options &quot;wbs&quot;, &quot;group&quot; and &quot;donottreat&quot;. Operation aborted..
        '''</summary>
        Friend ReadOnly Property MissingHasReferenceInBOQColumn() As String
            Get
                Return ResourceManager.GetString("MissingHasReferenceInBOQColumn", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Missing tasks or branches..
        '''</summary>
        Friend ReadOnly Property MissingTasksOrBranches() As String
            Get
                Return ResourceManager.GetString("MissingTasksOrBranches", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Missing variables are:.
        '''</summary>
        Friend ReadOnly Property MissingVariables() As String
            Get
                Return ResourceManager.GetString("MissingVariables", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to There is no Hammock here..
        '''</summary>
        Friend ReadOnly Property Msg_OneHammockTask() As String
            Get
                Return ResourceManager.GetString("Msg_OneHammockTask", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to One hammock task!.
        '''</summary>
        Friend ReadOnly Property Msg_OneHammockTaskTitle() As String
            Get
                Return ResourceManager.GetString("Msg_OneHammockTaskTitle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to  there is definitely wrong syntax. Please, use j (day), h (hour) and m (minute) precisely like &apos;2m&apos; for minutes, &apos;1j2h3m&apos; for day-hour-minutes...
        '''</summary>
        Friend ReadOnly Property Msg_WrongDurationSyntax() As String
            Get
                Return ResourceManager.GetString("Msg_WrongDurationSyntax", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to  there is wrong syntax. Please use &apos;%%VarName%%&apos; preceded and followed by a space..
        '''</summary>
        Friend ReadOnly Property Msg_WrongSyntax() As String
            Get
                Return ResourceManager.GetString("Msg_WrongSyntax", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Please compute selling prices..
        '''</summary>
        Friend ReadOnly Property MustComputeSellingPrices() As String
            Get
                Return ResourceManager.GetString("MustComputeSellingPrices", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Must input credentials again to access Vecteur+..
        '''</summary>
        Friend ReadOnly Property MustInputCredentialsAgainForVP() As String
            Get
                Return ResourceManager.GetString("MustInputCredentialsAgainForVP", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Please consider two levels of details as sometimes shown from Vecteur+ can be quite heavy in time. For instance, use &apos;Chapter&apos; as first level of hierarchy and &apos;Posts&apos; as a second..
        '''</summary>
        Friend ReadOnly Property NoMoreThan7LevelsWhenSeveral1() As String
            Get
                Return ResourceManager.GetString("NoMoreThan7LevelsWhenSeveral1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No project level can be deeper than 8 steps. Source of the wrong level is &apos;{0}&apos;. Export to Synchro aborted..
        '''</summary>
        Friend ReadOnly Property NoMoreThan8Levels() As String
            Get
                Return ResourceManager.GetString("NoMoreThan8Levels", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icône).
        '''</summary>
        Friend ReadOnly Property Open_etat_16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Open_etat_16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Path was not found. Maybe project is not configured on your computer. Please, export to ERP to setup your file..
        '''</summary>
        Friend ReadOnly Property PathNotFoundOnComputer() As String
            Get
                Return ResourceManager.GetString("PathNotFoundOnComputer", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Opperation terminated: SPIGAO is not installed on your computer..
        '''</summary>
        Friend ReadOnly Property PleaseInstallSPIGAO() As String
            Get
                Return ResourceManager.GetString("PleaseInstallSPIGAO", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Populating from Vecteur+..
        '''</summary>
        Friend ReadOnly Property PopulatingFromVPlus() As String
            Get
                Return ResourceManager.GetString("PopulatingFromVPlus", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Processing headers..
        '''</summary>
        Friend ReadOnly Property ProcessingHeaders() As String
            Get
                Return ResourceManager.GetString("ProcessingHeaders", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Processing row.
        '''</summary>
        Friend ReadOnly Property ProcessingRow() As String
            Get
                Return ResourceManager.GetString("ProcessingRow", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Processing row in database of estimate..
        '''</summary>
        Friend ReadOnly Property ProcessionRowInDbOfEstimate() As String
            Get
                Return ResourceManager.GetString("ProcessionRowInDbOfEstimate", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Project must have more than two levels of detail. (A minimum is Chapter and Poste)..
        '''</summary>
        Friend ReadOnly Property ProjectHasLessThan2Levels() As String
            Get
                Return ResourceManager.GetString("ProjectHasLessThan2Levels", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Rebuilding estimate..
        '''</summary>
        Friend ReadOnly Property RebuildingEstimate() As String
            Get
                Return ResourceManager.GetString("RebuildingEstimate", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icône).
        '''</summary>
        Friend ReadOnly Property Recent_etat_16() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Recent_etat_16", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Redo() As String
            Get
                Return ResourceManager.GetString("Redo", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Removing Vecteur+ credentials..
        '''</summary>
        Friend ReadOnly Property RemoveVPCredentials() As String
            Get
                Return ResourceManager.GetString("RemoveVPCredentials", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Requested project doesn&apos;t exist..
        '''</summary>
        Friend ReadOnly Property RequestedProjectDoesntExist() As String
            Get
                Return ResourceManager.GetString("RequestedProjectDoesntExist", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Saving....
        '''</summary>
        Friend ReadOnly Property SavingFile() As String
            Get
                Return ResourceManager.GetString("SavingFile", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Saving file to be feeding estimate....
        '''</summary>
        Friend ReadOnly Property SavingFileToEstimate() As String
            Get
                Return ResourceManager.GetString("SavingFileToEstimate", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Scencario.
        '''</summary>
        Friend ReadOnly Property Scenario() As String
            Get
                Return ResourceManager.GetString("Scenario", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to You\&apos;re going to select column for Vecteur+. Select next Ok if you confirm.
        '''</summary>
        Friend ReadOnly Property SelectColumnVPlus() As String
            Get
                Return ResourceManager.GetString("SelectColumnVPlus", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to You&apos;re going to select column for &apos;Quantity&apos;. Select next Ok if you confirm.
        '''</summary>
        Friend ReadOnly Property SelectColumnVPlusQuantity() As String
            Get
                Return ResourceManager.GetString("SelectColumnVPlusQuantity", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Setting data from Vecteur+..
        '''</summary>
        Friend ReadOnly Property SettingDataFromVPlus() As String
            Get
                Return ResourceManager.GetString("SettingDataFromVPlus", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Sheet() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Sheet", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Some variables remained missing!.
        '''</summary>
        Friend ReadOnly Property SomeMissingVariables() As String
            Get
                Return ResourceManager.GetString("SomeMissingVariables", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Some tasks are optional and were not imported..
        '''</summary>
        Friend ReadOnly Property SomeOptionalTasks() As String
            Get
                Return ResourceManager.GetString("SomeOptionalTasks", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to   are involved in links with other tasks. Sometimes one link entirely changes the result of project orchestration. In Vecteur+, a link means the end of one task sets the beginning of another one.
        '''  Using the BOQ, quantities are exported. Then computed times are different and make common scheduling difficult..
        '''</summary>
        Friend ReadOnly Property SomeTasksAreLinked() As String
            Get
                Return ResourceManager.GetString("SomeTasksAreLinked", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Opperation terminated: SPIGAO is not installed on your computer..
        '''</summary>
        Friend ReadOnly Property SPIGAONotInstalled() As String
            Get
                Return ResourceManager.GetString("SPIGAONotInstalled", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Succeeded.
        '''</summary>
        Friend ReadOnly Property Succeeded() As String
            Get
                Return ResourceManager.GetString("Succeeded", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Sum of subtasks..
        '''</summary>
        Friend ReadOnly Property SumOfLink() As String
            Get
                Return ResourceManager.GetString("SumOfLink", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to File is not valid..
        '''</summary>
        Friend ReadOnly Property TheFileIsInvalid() As String
            Get
                Return ResourceManager.GetString("TheFileIsInvalid", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The version of SPIGAO is {0}..
        '''</summary>
        Friend ReadOnly Property TheVersionOfSPIGAOIs() As String
            Get
                Return ResourceManager.GetString("TheVersionOfSPIGAOIs", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Too many levels of hierarchy. Please ignore the first levels which intend to represent the &apos;family&apos; of work. Normally three levels are enough to be neat and efficient (Lot, Chapter, Posts)..
        '''</summary>
        Friend ReadOnly Property TooManyDepthLevels() As String
            Get
                Return ResourceManager.GetString("TooManyDepthLevels", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to This view is for 360 only!.
        '''</summary>
        Friend ReadOnly Property View360NotAvailable() As String
            Get
                Return ResourceManager.GetString("View360NotAvailable", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Do you want to remove Vecteur+ credentials?.
        '''</summary>
        Friend ReadOnly Property WantToRemoveVPCredentials() As String
            Get
                Return ResourceManager.GetString("WantToRemoveVPCredentials", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property WarningDesabled() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("WarningDesabled", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property WarningEnabled() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("WarningEnabled", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Some WBS fields were incorrectly upgraded in older beta. A project upgrade will repair your estimate(s). Project will be saved..
        '''</summary>
        Friend ReadOnly Property WbsFieldsWereIncorrectlyUpgradedInOlderBeta() As String
            Get
                Return ResourceManager.GetString("WbsFieldsWereIncorrectlyUpgradedInOlderBeta", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Writing.
        '''</summary>
        Friend ReadOnly Property Writing() As String
            Get
                Return ResourceManager.GetString("Writing", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to  Writing data to cells..
        '''</summary>
        Friend ReadOnly Property WritingDataToCells() As String
            Get
                Return ResourceManager.GetString("WritingDataToCells", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Writing global vars.
        '''</summary>
        Friend ReadOnly Property WritingGlobalVars() As String
            Get
                Return ResourceManager.GetString("WritingGlobalVars", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to SPIGAO you have installed is not standard with LorsaTro. Performance may vary..
        '''</summary>
        Friend ReadOnly Property WrongSPIGAOInstalled() As String
            Get
                Return ResourceManager.GetString("WrongSPIGAOInstalled", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
