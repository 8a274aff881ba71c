Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    Partial Public Module Resources
        
        '''<summary>
        '''  Looks up a localized string similar to Sensitivity filters are applicable to: 
        '''Charact. price if paramtr = %TILDE%01.
        '''</summary>
        Public ReadOnly Property Glossary_Sens2() As String
            Get
                Return ResourceManager.GetString("Glossary_Sens2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Note: These buttons are available only in the Glossary table..
        '''</summary>
        Public ReadOnly Property Glossary_UseButtons() As String
            Get
                Return ResourceManager.GetString("Glossary_UseButtons", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to If you want to write something in the glossary (that is you choose both label and meaning): select the cell containing the meaning and hit %TAB%. Then select the cell containing the label and hit %RETURN%.
        '''</summary>
        Public ReadOnly Property Glossary_WriteInGlossary() As String
            Get
                Return ResourceManager.GetString("Glossary_WriteInGlossary", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to If you just want to retrieve a glossary label in the BoQ, write the label in the cell containing it and hit %RETURN%.
        '''</summary>
        Public ReadOnly Property Glossary_WriteToBoQNextLevel() As String
            Get
                Return ResourceManager.GetString("Glossary_WriteToBoQNextLevel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to If you want to write something in the glossary (that is you choose both label and meaning) you select the cell containing the meaning and hit %TAB%. Then you select the cell containing the label and hit %RETURN%.
        '''</summary>
        Public ReadOnly Property Glossary_WriteToBoQSameLevel() As String
            Get
                Return ResourceManager.GetString("Glossary_WriteToBoQSameLevel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to If you just want to retrieve a glossary label in the Minutes write the label in the cell containing it and hit %RETURN%.
        '''</summary>
        Public ReadOnly Property Glossary_WriteToMinutes() As String
            Get
                Return ResourceManager.GetString("Glossary_WriteToMinutes", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to This glossary file cannot be upgraded
        '''</summary>
        Public ReadOnly Property GlossaryCannotBeUpgraded() As String
            Get
                Return ResourceManager.GetString("GlossaryCannotBeUpgraded", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to This is a temporary label. 
        '''To go back to normal run completely the macro &quot;GLV_LabelsTableRecoverInitialOrAnyOtherScenario&quot;.
        '''</summary>
        Public ReadOnly Property GLV_JustGLV() As String
            Get
                Return ResourceManager.GetString("GLV_JustGLV", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Goal reached.
        '''</summary>
        Public ReadOnly Property GoalReached() As String
            Get
                Return ResourceManager.GetString("GoalReached", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Group does not exist.
        '''</summary>
        Public ReadOnly Property GroupDoesNotExist() As String
            Get
                Return ResourceManager.GetString("GroupDoesNotExist", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Grouped.
        '''</summary>
        Public ReadOnly Property Grouped() As String
            Get
                Return ResourceManager.GetString("Grouped", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Group has references to Base workbook.
        '''</summary>
        Public ReadOnly Property GroupHasReferencesToBase() As String
            Get
                Return ResourceManager.GetString("GroupHasReferencesToBase", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to While running this process - formula references to base with another subspace - will be converted to formula references to this subspace.
        '''</summary>
        Public ReadOnly Property GroupHasReferencesToBase2() As String
            Get
                Return ResourceManager.GetString("GroupHasReferencesToBase2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Articles listed in a virtual groups are always readonly. Where should they be opened?.
        '''</summary>
        Public ReadOnly Property GRP_Caption_Readonly() As String
            Get
                Return ResourceManager.GetString("GRP_Caption_Readonly", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Locate articles for modification in...
        '''</summary>
        Public ReadOnly Property GRP_Caption_ReadWrite() As String
            Get
                Return ResourceManager.GetString("GRP_Caption_ReadWrite", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Here you can create a new group of articles.
        '''A database will be created inside a workbook; you have then to choose the fields names for each column.
        '''For which articles and how many articles should the database be created?.
        '''</summary>
        Public ReadOnly Property GRP_CreateGroupDatabase() As String
            Get
                Return ResourceManager.GetString("GRP_CreateGroupDatabase", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Fields names.
        '''</summary>
        Public ReadOnly Property GRP_FieldsName() As String
            Get
                Return ResourceManager.GetString("GRP_FieldsName", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to One for each article (can be modified later).
        '''</summary>
        Public ReadOnly Property GRP_InputForm() As String
            Get
                Return ResourceManager.GetString("GRP_InputForm", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to List of articles.
        '''</summary>
        Public ReadOnly Property GRP_ListOfArticles() As String
            Get
                Return ResourceManager.GetString("GRP_ListOfArticles", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to List of groups of articles.
        '''</summary>
        Public ReadOnly Property GRP_ListOfGroupsOfArticles() As String
            Get
                Return ResourceManager.GetString("GRP_ListOfGroupsOfArticles", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The list of group can be filtered by %1..
        '''</summary>
        Public ReadOnly Property GRP_Main_Dlg_Filter() As String
            Get
                Return ResourceManager.GetString("GRP_Main_Dlg_Filter", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to You cannot create more than 200 groups at a time.
        '''</summary>
        Public ReadOnly Property GRP_Msg_CannotCreateMoreThan100() As String
            Get
                Return ResourceManager.GetString("GRP_Msg_CannotCreateMoreThan100", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Set edit mode first.
        '''</summary>
        Public ReadOnly Property GRP_Msg_SetEditModePlease() As String
            Get
                Return ResourceManager.GetString("GRP_Msg_SetEditModePlease", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to New Group.
        '''</summary>
        Public ReadOnly Property GRP_NewGroup() As String
            Get
                Return ResourceManager.GetString("GRP_NewGroup", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to New Group %1.
        '''</summary>
        Public ReadOnly Property GRP_NewGroupNr() As String
            Get
                Return ResourceManager.GetString("GRP_NewGroupNr", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No group selected.
        '''</summary>
        Public ReadOnly Property GRP_NoGroupSelected() As String
            Get
                Return ResourceManager.GetString("GRP_NoGroupSelected", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to You can have min. 2 and max. 14 fields.
        '''</summary>
        Public ReadOnly Property GRP_NrFieldsLimits() As String
            Get
                Return ResourceManager.GetString("GRP_NrFieldsLimits", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Nr of fileds.
        '''</summary>
        Public ReadOnly Property GRP_NrOfFields() As String
            Get
                Return ResourceManager.GetString("GRP_NrOfFields", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Treeview based on %1.
        '''</summary>
        Public ReadOnly Property GRP_TreeviewBasedOn() As String
            Get
                Return ResourceManager.GetString("GRP_TreeviewBasedOn", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Hammock Task.
        '''</summary>
        Public ReadOnly Property Hammock_Task() As String
            Get
                Return ResourceManager.GetString("Hammock_Task", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Hammock tasks (fixed duration) cannot be imported.
        '''</summary>
        Public ReadOnly Property HammockTasksNoImport() As String
            Get
                Return ResourceManager.GetString("HammockTasksNoImport", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Handle replenishment fields of forced prices as native <%1> fields.
        '''</summary>
        Public ReadOnly Property HandleRepFieldsOfForcedPricesAsNative() As String
            Get
                Return ResourceManager.GetString("HandleRepFieldsOfForcedPricesAsNative", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to File %1 is password protected. Proceed anyway?.
        '''</summary>
        Public ReadOnly Property HasGlobalPassword() As String
            Get
                Return ResourceManager.GetString("HasGlobalPassword", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The synthetic items of the main trades and chapters are placed in the main estimate sheet ("../&lt;estimate_name&gt;.QDV.est. 
        '''Enter Here any other information in any language automatically reported in the main estimate sheet (ALT+R). 
        '''You can also use this sheet as an outline to create your Summary. When this sheet contains info useful to Third party (Owner, Codes...), 
        '''fill in also the corresponding fields in the Notes at the Start (ALT+S).
        '''</summary>
        Public ReadOnly Property HatMain() As String
            Get
                Return ResourceManager.GetString("HatMain", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Headers and Footers are inserted/changed in sheets #1. 
        '''In which sheets should this operation be run?.
        '''</summary>
        Public ReadOnly Property HeaderOfSetDerogation() As String
            Get
                Return ResourceManager.GetString("HeaderOfSetDerogation", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Clear Filters list (ALT+3).
        '''</summary>
        Public ReadOnly Property HELPONFILTER_ClearFiltersList() As String
            Get
                Return ResourceManager.GetString("HELPONFILTER_ClearFiltersList", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Close this sheet (ALT+Q).
        '''</summary>
        Public ReadOnly Property HELPONFILTER_Close() As String
            Get
                Return ResourceManager.GetString("HELPONFILTER_Close", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Help On Filters (ALT+Y).
        '''</summary>
        Public ReadOnly Property HELPONFILTER_FORM_TEXT() As String
            Get
                Return ResourceManager.GetString("HELPONFILTER_FORM_TEXT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to This sheet contains the Wbs numbers (column A; merged cells A and B), 
        '''corresponding to each row where either %1True%2 or %1False%2 are listed in the box marked as &quot;Filter&quot;.
        '''</summary>
        Public ReadOnly Property HELPONFILTER_FunDesc1() As String
            Get
                Return ResourceManager.GetString("HELPONFILTER_FunDesc1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Hide sheet &quot;Articles&quot; after finishing.
        '''</summary>
        Public ReadOnly Property HideSheetArticles() As String
            Get
                Return ResourceManager.GetString("HideSheetArticles", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Hit a Key.
        '''</summary>
        Public ReadOnly Property HitAKey() As String
            Get
                Return ResourceManager.GetString("HitAKey", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Hit CTRL key to get the actuals of the worksheet or group..
        '''</summary>
        Public ReadOnly Property HitCtrlKey() As String
            Get
                Return ResourceManager.GetString("HitCtrlKey", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Bookmark.
        '''</summary>
        Public ReadOnly Property Hyper_Bookmark() As String
            Get
                Return ResourceManager.GetString("Hyper_Bookmark", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cell Reference.
        '''</summary>
        Public ReadOnly Property Hyper_CellRef() As String
            Get
                Return ResourceManager.GetString("Hyper_CellRef", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to E-mail Address.
        '''</summary>
        Public ReadOnly Property Hyper_EMailAddress() As String
            Get
                Return ResourceManager.GetString("Hyper_EMailAddress", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Existing File or Web Page.
        '''</summary>
        Public ReadOnly Property Hyper_ExistingFile() As String
            Get
                Return ResourceManager.GetString("Hyper_ExistingFile", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to File Name.
        '''</summary>
        Public ReadOnly Property Hyper_FileName() As String
            Get
                Return ResourceManager.GetString("Hyper_FileName", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to None.
        '''</summary>
        Public ReadOnly Property Hyper_None() As String
            Get
                Return ResourceManager.GetString("Hyper_None", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Place in This Workbook.
        '''</summary>
        Public ReadOnly Property Hyper_PlaceInThisWorkbook() As String
            Get
                Return ResourceManager.GetString("Hyper_PlaceInThisWorkbook", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to ScreenTip.
        '''</summary>
        Public ReadOnly Property Hyper_ScreenTip() As String
            Get
                Return ResourceManager.GetString("Hyper_ScreenTip", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Subject.
        '''</summary>
        Public ReadOnly Property Hyper_Subject() As String
            Get
                Return ResourceManager.GetString("Hyper_Subject", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Text to Display.
        '''</summary>
        Public ReadOnly Property Hyper_TextToDisplay() As String
            Get
                Return ResourceManager.GetString("Hyper_TextToDisplay", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Web Address.
        '''</summary>
        Public ReadOnly Property Hyper_WebAddress() As String
            Get
                Return ResourceManager.GetString("Hyper_WebAddress", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized System.Drawing.Bitmap similar to (Bitmap).
        '''</summary>
        Public ReadOnly Property ID_EDIT_CLEAR_SMALL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ID_EDIT_CLEAR_SMALL", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized System.Drawing.Bitmap similar to (Bitmap).
        '''</summary>
        Public ReadOnly Property ID_EDIT_COPY_SMALL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ID_EDIT_COPY_SMALL", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized System.Drawing.Bitmap similar to (Bitmap).
        '''</summary>
        Public ReadOnly Property ID_EDIT_CUT_SMALL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ID_EDIT_CUT_SMALL", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Ignore WBS structure not allowed.
        '''</summary>
        Public ReadOnly Property IgnoreWBSStructureNotAllowed() As String
            Get
                Return ResourceManager.GetString("IgnoreWBSStructureNotAllowed", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to implementTopDownColumns.
        '''</summary>
        Public ReadOnly Property ImplementTopDownColumns() As String
            Get
                Return ResourceManager.GetString("ImplementTopDownColumns", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Use the row above the freezed rows for your own information. QdV will never change those cells; neither will replace formats.
        '''</summary>
        Public ReadOnly Property ImportantInfoForFreeColumns() As String
            Get
                Return ResourceManager.GetString("ImportantInfoForFreeColumns", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import Articles spreadsheet.
        '''</summary>
        Public ReadOnly Property ImportArticlesSpreadsheet() As String
            Get
                Return ResourceManager.GetString("ImportArticlesSpreadsheet", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import articles from several sets as rows in a new group?.
        '''</summary>
        Public ReadOnly Property ImportAsGroup() As String
            Get
                Return ResourceManager.GetString("ImportAsGroup", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The document was prepared by %1 on %2.
        '''</summary>
        Public ReadOnly Property ImportedFromUserOnDate() As String
            Get
                Return ResourceManager.GetString("ImportedFromUserOnDate", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Imported workbook contains password protected sheets for which no password is provided.
        '''You can unprotect them after importing. Do want to continue anyway?.
        '''</summary>
        Public ReadOnly Property ImportedWbookContainsPasswordProtectedSheets() As String
            Get
                Return ResourceManager.GetString("ImportedWbookContainsPasswordProtectedSheets", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import File.
        '''</summary>
        Public ReadOnly Property ImportFile() As String
            Get
                Return ResourceManager.GetString("ImportFile", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import from Autocad.
        '''</summary>
        Public ReadOnly Property ImportFromAutocad() As String
            Get
                Return ResourceManager.GetString("ImportFromAutocad", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import from eleccalc.
        '''</summary>
        Public ReadOnly Property ImportFromeleccalc() As String
            Get
                Return ResourceManager.GetString("ImportFromeleccalc", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import from Excel.
        '''</summary>
        Public ReadOnly Property ImportFromExcel() As String
            Get
                Return ResourceManager.GetString("ImportFromExcel", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import from Rapsodie.
        '''</summary>
        Public ReadOnly Property ImportFromRapsodie() As String
            Get
                Return ResourceManager.GetString("ImportFromRapsodie", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import from TruePlanning.
        '''</summary>
        Public ReadOnly Property ImportFromTruePlanning() As String
            Get
                Return ResourceManager.GetString("ImportFromTruePlanning", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import from XLPro.
        '''</summary>
        Public ReadOnly Property ImportFromXLPro() As String
            Get
                Return ResourceManager.GetString("ImportFromXLPro", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import heading rows.
        '''</summary>
        Public ReadOnly Property ImportHeadingRows() As String
            Get
                Return ResourceManager.GetString("ImportHeadingRows", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Importing &quot;wbs&quot; and &quot;Catal&quot;. Please wait.
        '''</summary>
        Public ReadOnly Property ImportingUserSheets() As String
            Get
                Return ResourceManager.GetString("ImportingUserSheets", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The task has been run.
        '''</summary>
        Public ReadOnly Property ImportIsDone() As String
            Get
                Return ResourceManager.GetString("ImportIsDone", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import of Estimate has successfully completed.
        '''</summary>
        Public ReadOnly Property ImportOfEstimateSuccessFull() As String
            Get
                Return ResourceManager.GetString("ImportOfEstimateSuccessFull", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import set - Input values.
        '''</summary>
        Public ReadOnly Property ImportSetInputValues() As String
            Get
                Return ResourceManager.GetString("ImportSetInputValues", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to New sets have been imported and they are collapsed in the reconstructed WBS..
        '''</summary>
        Public ReadOnly Property ImportSetsCollapsed() As String
            Get
                Return ResourceManager.GetString("ImportSetsCollapsed", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import Set spreadsheet.
        '''</summary>
        Public ReadOnly Property ImportSetSpreadsheet() As String
            Get
                Return ResourceManager.GetString("ImportSetSpreadsheet", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import succeded.
        '''</summary>
        Public ReadOnly Property ImportSucceded() As String
            Get
                Return ResourceManager.GetString("ImportSucceded", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import %1 data.
        '''</summary>
        Public ReadOnly Property ImportTPData() As String
            Get
                Return ResourceManager.GetString("ImportTPData", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import %1 variables and data.
        '''</summary>
        Public ReadOnly Property ImportTPVData() As String
            Get
                Return ResourceManager.GetString("ImportTPVData", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import articles from a Word document.
        '''</summary>
        Public ReadOnly Property ImportWordFromArticles() As String
            Get
                Return ResourceManager.GetString("ImportWordFromArticles", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import set from a Word document.
        '''</summary>
        Public ReadOnly Property ImportWordFromSet() As String
            Get
                Return ResourceManager.GetString("ImportWordFromSet", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import workbook from Set spreadsheet.
        '''</summary>
        Public ReadOnly Property ImportWorkbookFromSet() As String
            Get
                Return ResourceManager.GetString("ImportWorkbookFromSet", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Working environment cannot be used at import time.
        '''</summary>
        Public ReadOnly Property ImportWorkingEnvironmentNow() As String
            Get
                Return ResourceManager.GetString("ImportWorkingEnvironmentNow", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Imposed settings for partners.
        '''</summary>
        Public ReadOnly Property ImposedSettingsPartners() As String
            Get
                Return ResourceManager.GetString("ImposedSettingsPartners", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Include liabilities.
        '''</summary>
        Public ReadOnly Property IncludeLiabilities() As String
            Get
                Return ResourceManager.GetString("IncludeLiabilities", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to in column of all sets.
        '''</summary>
        Public ReadOnly Property InColumnOfAllSets() As String
            Get
                Return ResourceManager.GetString("InColumnOfAllSets", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Inconsistent Set.
        '''Discard changes and reset previous instruction?.
        '''</summary>
        Public ReadOnly Property InconsistentSetDiscardChanges() As String
            Get
                Return ResourceManager.GetString("InconsistentSetDiscardChanges", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Information.
        '''</summary>
        Public ReadOnly Property Information() As String
            Get
                Return ResourceManager.GetString("Information", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Initialize estimate.
        '''</summary>
        Public ReadOnly Property InitializeEstimate() As String
            Get
                Return ResourceManager.GetString("InitializeEstimate", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to In multiple sheets.
        '''</summary>
        Public ReadOnly Property InMultipleSheets() As String
            Get
                Return ResourceManager.GetString("InMultipleSheets", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to In Options the flag for &quot;preferred data bases&quot; must be set..
        '''</summary>
        Public ReadOnly Property InOptionsFlagForPrefDbasesMustBeSet() As String
            Get
                Return ResourceManager.GetString("InOptionsFlagForPrefDbasesMustBeSet", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to In order to create progress, the estimate must be in edit mode. Do you want to put it in edit mode?.
        '''</summary>
        Public ReadOnly Property InOrderToCreateProgress() As String
            Get
                Return ResourceManager.GetString("InOrderToCreateProgress", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to In order to freeze selling prices it is necessary to set the price to 0 (zero) in all the Orders; it is also necessary to correct the Balance from the star and the remainder of the Balance to date. Do you wish to continue anyway?.
        '''</summary>
        Public ReadOnly Property InOrderToFreezeSellingPrices() As String
            Get
                Return ResourceManager.GetString("InOrderToFreezeSellingPrices", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Input a formula..
        '''</summary>
        Public ReadOnly Property InputAFormula1() As String
            Get
                Return ResourceManager.GetString("InputAFormula1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Type new name in the box below and then press OK..
        '''</summary>
        Public ReadOnly Property InputBox_TypeNewName() As String
            Get
                Return ResourceManager.GetString("InputBox_TypeNewName", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Input new name.
        '''</summary>
        Public ReadOnly Property InputBox_TypeNewName_Title() As String
            Get
                Return ResourceManager.GetString("InputBox_TypeNewName_Title", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Input the formula which defines your variable quantity as function of %TILDE%01, %TILDE%02, ... %TILDE%..
        '''</summary>
        Public ReadOnly Property InputFormulaForCalculatedQuantity() As String
            Get
                Return ResourceManager.GetString("InputFormulaForCalculatedQuantity", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Input the throughput (a pure number).
        '''PRESS ESC TO KEEP PREVIOUS VALUE..
        '''</summary>
        Public ReadOnly Property InputTheThroughput() As String
            Get
                Return ResourceManager.GetString("InputTheThroughput", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Input the units of the throughput.
        '''PRESS ESC TO KEEP PREVIOUS VALUE..
        '''</summary>
        Public ReadOnly Property InputUnitsOfThroughput() As String
            Get
                Return ResourceManager.GetString("InputUnitsOfThroughput", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Input the variables you want to define separated each from the other by %1;.
        '''</summary>
        Public ReadOnly Property InputVariablesSeparatedBuSemicolon() As String
            Get
                Return ResourceManager.GetString("InputVariablesSeparatedBuSemicolon", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Input %TILDE%01 %TILDE%02 %TILDE%03.
        '''</summary>
        Public ReadOnly Property InputX123() As String
            Get
                Return ResourceManager.GetString("InputX123", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Input %1 calculated for quantity.
        '''</summary>
        Public ReadOnly Property InputXCalculatedForQuantity() As String
            Get
                Return ResourceManager.GetString("InputXCalculatedForQuantity", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Input %TILDE%01, %TILDE%02, %TILDE%03, %TILDE%04, %TILDE%05 for the variables (if more than one variable you must separate them with a comma; where necessary you can use bracket).
        '''</summary>
        Public ReadOnly Property InputXFor12345() As String
            Get
                Return ResourceManager.GetString("InputXFor12345", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Input %TILDE%01 for 1 of 2. 
        '''</summary>
        Public ReadOnly Property InputXFor1of2() As String
            Get
                Return ResourceManager.GetString("InputXFor1of2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Input %1.
        '''</summary>
        Public ReadOnly Property InputXOf() As String
            Get
                Return ResourceManager.GetString("InputXOf", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Input %TILDE%01 times %TILDE%02.
        '''</summary>
        Public ReadOnly Property InputXTimesX() As String
            Get
                Return ResourceManager.GetString("InputXTimesX", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to In rows of all workbook.
        '''</summary>
        Public ReadOnly Property InRowWorkbook() As String
            Get
                Return ResourceManager.GetString("InRowWorkbook", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to In rows of current worksheet.
        '''</summary>
        Public ReadOnly Property InRowWorksheet() As String
            Get
                Return ResourceManager.GetString("InRowWorksheet", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Entire Column.
        '''</summary>
        Public ReadOnly Property InsertCells_EntireColumn() As String
            Get
                Return ResourceManager.GetString("InsertCells_EntireColumn", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Entire Row.
        '''</summary>
        Public ReadOnly Property InsertCells_EntireRow() As String
            Get
                Return ResourceManager.GetString("InsertCells_EntireRow", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Shift Cells Down.
        '''</summary>
        Public ReadOnly Property InsertCells_ShiftCellsDown() As String
            Get
                Return ResourceManager.GetString("InsertCells_ShiftCellsDown", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Shift Cells Left.
        '''</summary>
        Public ReadOnly Property InsertCells_ShiftCellsLeft() As String
            Get
                Return ResourceManager.GetString("InsertCells_ShiftCellsLeft", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Shift Cells Right.
        '''</summary>
        Public ReadOnly Property InsertCells_ShiftCellsRight() As String
            Get
                Return ResourceManager.GetString("InsertCells_ShiftCellsRight", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Shift Cells Up.
        '''</summary>
        Public ReadOnly Property InsertCells_ShiftCellsUp() As String
            Get
                Return ResourceManager.GetString("InsertCells_ShiftCellsUp", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Insert Columns.
        '''</summary>
        Public ReadOnly Property InsertColumns_Caption() As String
            Get
                Return ResourceManager.GetString("InsertColumns_Caption", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Select the columns you want to see.
        '''</summary>
        Public ReadOnly Property InsertColumns_SelectColsYouWantToSee() As String
            Get
                Return ResourceManager.GetString("InsertColumns_SelectColsYouWantToSee", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Insert columns not possible.
        '''</summary>
        Public ReadOnly Property InsertColumnsNotPossible() As String
            Get
                Return ResourceManager.GetString("InsertColumnsNotPossible", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Insert control.
        '''</summary>
        Public ReadOnly Property InsertControl() As String
            Get
                Return ResourceManager.GetString("InsertControl", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Inserting this branch fo the Wbs leads to 8 levels and this is prohibited. Inserting is therefore forbidden.
        '''</summary>
        Public ReadOnly Property InsertingBranchWouldLeadTo8Levels() As String
            Get
                Return ResourceManager.GetString("InsertingBranchWouldLeadTo8Levels", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Insertion of article is only possible when your estimate is in edit mode (unless the row is not freezed). Do you want to activate it?.
        '''</summary>
        Public ReadOnly Property InsertionOnlyInEditMode() As String
            Get
                Return ResourceManager.GetString("InsertionOnlyInEditMode", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Insert not possible: rows outside the wbs range (at the column(s) %TILDE%01) contain merged and hidden cells.
        '''</summary>
        Public ReadOnly Property InsertNotPossibleOnColumnWithPartialMergedCell_Report() As String
            Get
                Return ResourceManager.GetString("InsertNotPossibleOnColumnWithPartialMergedCell_Report", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Insert not possible: you must unmerge partial merged cells in column(s) %TILDE%01.
        '''</summary>
        Public ReadOnly Property InsertNotPossibleOnColumnWithPartialMergedCells() As String
            Get
                Return ResourceManager.GetString("InsertNotPossibleOnColumnWithPartialMergedCells", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Insert Rows  .
        '''</summary>
        Public ReadOnly Property InsertRows() As String
            Get
                Return ResourceManager.GetString("InsertRows", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Insert rows not possible.
        '''</summary>
        Public ReadOnly Property InsertRowsNotPossible() As String
            Get
                Return ResourceManager.GetString("InsertRowsNotPossible", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Insert the component sets of the chosen levels as collapsed sets.
        '''</summary>
        Public ReadOnly Property InsertSetsFromBaseCollapsed() As String
            Get
                Return ResourceManager.GetString("InsertSetsFromBaseCollapsed", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Insert Virtual article .
        '''</summary>
        Public ReadOnly Property InsertVirtualArticle() As String
            Get
                Return ResourceManager.GetString("InsertVirtualArticle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Insert document.
        '''</summary>
        Public ReadOnly Property InsertWordDocument() As String
            Get
                Return ResourceManager.GetString("InsertWordDocument", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Instruction .
        '''</summary>
        Public ReadOnly Property Instruction() As String
            Get
                Return ResourceManager.GetString("Instruction", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to In this sheet.
        '''</summary>
        Public ReadOnly Property InThisSheet() As String
            Get
                Return ResourceManager.GetString("InThisSheet", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Invalid conditional formatting detected.
        '''</summary>
        Public ReadOnly Property InvalidConditionalFormat() As String
            Get
                Return ResourceManager.GetString("InvalidConditionalFormat", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Invalid conditional formatting. Do you want to update it?.
        '''</summary>
        Public ReadOnly Property InvalidConditionalFormatWbs() As String
            Get
                Return ResourceManager.GetString("InvalidConditionalFormatWbs", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Invalid extension.
        '''</summary>
        Public ReadOnly Property InvalidExtension() As String
            Get
                Return ResourceManager.GetString("InvalidExtension", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The PDF file pointed at by the current hyperlink is not valid .
        '''</summary>
        Public ReadOnly Property InvalidFile() As String
            Get
                Return ResourceManager.GetString("InvalidFile", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Invalid file name %1 .
        '''</summary>
        Public ReadOnly Property InvalidFileName() As String
            Get
                Return ResourceManager.GetString("InvalidFileName", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Invalid formula..
        '''</summary>
        Public ReadOnly Property InvalidFormula() As String
            Get
                Return ResourceManager.GetString("InvalidFormula", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Invalid identifier.
        '''</summary>
        Public ReadOnly Property InvalidIdentifier() As String
            Get
                Return ResourceManager.GetString("InvalidIdentifier", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to These rows are in the Estimate: they cannot be moved.
        '''</summary>
        Public ReadOnly Property InvalidInEstimate() As String
            Get
                Return ResourceManager.GetString("InvalidInEstimate", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Invalid code and reference for sharing.
        '''</summary>
        Public ReadOnly Property InvalidLinksForSharing() As String
            Get
                Return ResourceManager.GetString("InvalidLinksForSharing", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Default/invalid links found: Recipe articles with links to a non existing parent detected.
        '''</summary>
        Public ReadOnly Property InvalidLinksInParent() As String
            Get
                Return ResourceManager.GetString("InvalidLinksInParent", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Invalid number format.
        '''</summary>
        Public ReadOnly Property InvalidNumberFormat() As String
            Get
                Return ResourceManager.GetString("InvalidNumberFormat", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Invalid outline detected at row = %1..
        '''</summary>
        Public ReadOnly Property InvalidOutlineAtRow() As String
            Get
                Return ResourceManager.GetString("InvalidOutlineAtRow", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Invalid Overhead workbook.
        '''</summary>
        Public ReadOnly Property InvalidOverheadWorkbook() As String
            Get
                Return ResourceManager.GetString("InvalidOverheadWorkbook", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Invalid parent-slave combinations.
        '''</summary>
        Public ReadOnly Property InvalidParentSlaveCombinations() As String
            Get
                Return ResourceManager.GetString("InvalidParentSlaveCombinations", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Invalid password.
        '''</summary>
        Public ReadOnly Property InvalidPassword() As String
            Get
                Return ResourceManager.GetString("InvalidPassword", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Path structure invalid.
        '''</summary>
        Public ReadOnly Property InvalidPathNumber() As String
            Get
                Return ResourceManager.GetString("InvalidPathNumber", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Invalid quantity for Reference. Reference excluded.
        '''</summary>
        Public ReadOnly Property InvalidQuantityForReference() As String
            Get
                Return ResourceManager.GetString("InvalidQuantityForReference", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Invalid reference..
        '''</summary>
        Public ReadOnly Property InvalidReference() As String
            Get
                Return ResourceManager.GetString("InvalidReference", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Invalid report profile.
        '''</summary>
        Public ReadOnly Property InvalidReportProfile() As String
            Get
                Return ResourceManager.GetString("InvalidReportProfile", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Invalid settings.
        '''</summary>
        Public ReadOnly Property InvalidSettings() As String
            Get
                Return ResourceManager.GetString("InvalidSettings", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Invalid slave list values.
        '''</summary>
        Public ReadOnly Property InvalidSlaveListValues() As String
            Get
                Return ResourceManager.GetString("InvalidSlaveListValues", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Is a branch.
        '''</summary>
        Public ReadOnly Property IsABranch() As String
            Get
                Return ResourceManager.GetString("IsABranch", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Is candidate release.
        '''</summary>
        Public ReadOnly Property IsACantidateRelease() As String
            Get
                Return ResourceManager.GetString("IsACantidateRelease", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Is chapter.
        '''</summary>
        Public ReadOnly Property IsChapter() As String
            Get
                Return ResourceManager.GetString("IsChapter", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Is co st only.
        '''</summary>
        Public ReadOnly Property IsCostOnly() As String
            Get
                Return ResourceManager.GetString("IsCostOnly", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Italic.
        '''</summary>
        Public ReadOnly Property ItalicYN() As String
            Get
                Return ResourceManager.GetString("ItalicYN", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Key properties.
        '''</summary>
        Public ReadOnly Property KeyProperties() As String
            Get
                Return ResourceManager.GetString("KeyProperties", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to .KS files (*.KS).
        '''</summary>
        Public ReadOnly Property KSFiles() As String
            Get
                Return ResourceManager.GetString("KSFiles", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to KS not found.
        '''</summary>
        Public ReadOnly Property KSNotFound() As String
            Get
                Return ResourceManager.GetString("KSNotFound", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Average.
        '''</summary>
        Public ReadOnly Property LabelAverage() As String
            Get
                Return ResourceManager.GetString("LabelAverage", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Count.
        '''</summary>
        Public ReadOnly Property LabelCount() As String
            Get
                Return ResourceManager.GetString("LabelCount", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Sum.
        '''</summary>
        Public ReadOnly Property LabelSum() As String
            Get
                Return ResourceManager.GetString("LabelSum", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Language.
        '''</summary>
        Public ReadOnly Property Language() As String
            Get
                Return ResourceManager.GetString("Language", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Language in not supported.
        '''</summary>
        Public ReadOnly Property LanguageNotSupported() As String
            Get
                Return ResourceManager.GetString("LanguageNotSupported", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Last issued.
        '''</summary>
        Public ReadOnly Property LastIssued() As String
            Get
                Return ResourceManager.GetString("LastIssued", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Last merged.
        '''</summary>
        Public ReadOnly Property LastMerged() As String
            Get
                Return ResourceManager.GetString("LastMerged", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The last parameter of this function is an optional parameter. This operation is not yet allowed. Select a single cell, and try again.
        '''</summary>
        Public ReadOnly Property LastParameterIsOptional() As String
            Get
                Return ResourceManager.GetString("LastParameterIsOptional", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Last user profile.
        '''</summary>
        Public ReadOnly Property LastUsedProfile() As String
            Get
                Return ResourceManager.GetString("LastUsedProfile", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Last user report is wrong.
        '''</summary>
        Public ReadOnly Property LastUserReportIsWrong() As String
            Get
                Return ResourceManager.GetString("LastUserReportIsWrong", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The latest version of %1 i%2s still not released. Are you sure?.
        '''</summary>
        Public ReadOnly Property LatestVersionRemoved() As String
            Get
                Return ResourceManager.GetString("LatestVersionRemoved", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Leave it. Right click the data source control as an alternative to modify the sort order..
        '''</summary>
        Public ReadOnly Property LeaveItRightMouse() As String
            Get
                Return ResourceManager.GetString("LeaveItRightMouse", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to level 1.
        '''</summary>
        Public ReadOnly Property Level1() As String
            Get
                Return ResourceManager.GetString("Level1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Level 2.
        '''</summary>
        Public ReadOnly Property Level2() As String
            Get
                Return ResourceManager.GetString("Level2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Level 3.
        '''</summary>
        Public ReadOnly Property Level3() As String
            Get
                Return ResourceManager.GetString("Level3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to level 4.
        '''</summary>
        Public ReadOnly Property Level4() As String
            Get
                Return ResourceManager.GetString("Level4", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Level 5.
        '''</summary>
        Public ReadOnly Property Level5() As String
            Get
                Return ResourceManager.GetString("Level5", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Level 6.
        '''</summary>
        Public ReadOnly Property Level6() As String
            Get
                Return ResourceManager.GetString("Level6", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Level 7.
        '''</summary>
        Public ReadOnly Property Level7() As String
            Get
                Return ResourceManager.GetString("Level7", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Level 8.
        '''</summary>
        Public ReadOnly Property Level8() As String
            Get
                Return ResourceManager.GetString("Level8", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Level %1.
        '''</summary>
        Public ReadOnly Property LevelX() As String
            Get
                Return ResourceManager.GetString("LevelX", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Linked cell %1 does not exist.
        '''</summary>
        Public ReadOnly Property LinkedCellDoesNotExist() As String
            Get
                Return ResourceManager.GetString("LinkedCellDoesNotExist", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Linked cell is invalid.
        '''</summary>
        Public ReadOnly Property LinkedCellInvalid() As String
            Get
                Return ResourceManager.GetString("LinkedCellInvalid", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Linked data serie %1 doesn&apos;t exist.
        '''</summary>
        Public ReadOnly Property LinkedDataSerieDoesNotExist() As String
            Get
                Return ResourceManager.GetString("LinkedDataSerieDoesNotExist", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Linked list %1 doesn&apos;t exist.
        '''</summary>
        Public ReadOnly Property LinkedListDoesNotExist() As String
            Get
                Return ResourceManager.GetString("LinkedListDoesNotExist", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot link an Estimate task to an imposed task.
        '''</summary>
        Public ReadOnly Property LinkedTaskCannotBeCompensationRow() As String
            Get
                Return ResourceManager.GetString("LinkedTaskCannotBeCompensationRow", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Link tasks.
        '''</summary>
        Public ReadOnly Property LinkTasks() As String
            Get
                Return ResourceManager.GetString("LinkTasks", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Finished with Import. Do you want to link Wbs tasks for any variability in the range spanned by the current selection?.
        '''</summary>
        Public ReadOnly Property LinkTasksConfirmation() As String
            Get
                Return ResourceManager.GetString("LinkTasksConfirmation", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to ListBox.
        '''</summary>
        Public ReadOnly Property ListBox() As String
            Get
                Return ResourceManager.GetString("ListBox", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to List box editor.
        '''</summary>
        Public ReadOnly Property ListboxEditor_Caption() As String
            Get
                Return ResourceManager.GetString("ListboxEditor_Caption", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to List entries may not contain a comma. Entries separated by semicolon.
        '''</summary>
        Public ReadOnly Property ListboxEditor_MsgMayNotContainComma() As String
            Get
                Return ResourceManager.GetString("ListboxEditor_MsgMayNotContainComma", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Now you can create the entries for the list box. Press CTRL+ENTER to go from one entry to the next. Separate the entries with a semicolon. Press ENTER when you are done..
        '''</summary>
        Public ReadOnly Property ListboxEditor_Text() As String
            Get
                Return ResourceManager.GetString("ListboxEditor_Text", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to List of avaliable scenarios.
        '''</summary>
        Public ReadOnly Property ListOfAvailableScenarios() As String
            Get
                Return ResourceManager.GetString("ListOfAvailableScenarios", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Load column layout.
        '''</summary>
        Public ReadOnly Property LoadColumnLayout() As String
            Get
                Return ResourceManager.GetString("LoadColumnLayout", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Load <%1> data bases in path %2.
        '''</summary>
        Public ReadOnly Property LoadDataBasesInPathX() As String
            Get
                Return ResourceManager.GetString("LoadDataBasesInPathX", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Loaded profile is invalid. Back to default profile. Call tech support.
        '''</summary>
        Public ReadOnly Property LoadedProfileIsInvalid() As String
            Get
                Return ResourceManager.GetString("LoadedProfileIsInvalid", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Loading contents of Minutes loads also contents of the Wbs sheet..
        '''</summary>
        Public ReadOnly Property LoadingContentsOfMinutesLoadsAlsoContentsOfWBS() As String
            Get
                Return ResourceManager.GetString("LoadingContentsOfMinutesLoadsAlsoContentsOfWBS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Loading contents of Wbs sheet will replace every task in Minutes.
        '''</summary>
        Public ReadOnly Property LoadingContentsOfWBSWillReplaceEveryTask() As String
            Get
                Return ResourceManager.GetString("LoadingContentsOfWBSWillReplaceEveryTask", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Loading of Published Dbases has failed.
        '''</summary>
        Public ReadOnly Property LoadingOfPublishedDbasesFailed() As String
            Get
                Return ResourceManager.GetString("LoadingOfPublishedDbasesFailed", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Table of currencies loaded without the Overhead workbook. This is usually enough for the import. However, if the Estimate has already issued BoQs, the Overhead workbook will be found. In such occurence, the modifications you do in this import activity will be lost, if the BoQ remains as it is. If this is the case, you will be asked if you want to load also the Overhead workbook again. Tell always to do it!.
        '''</summary>
        Public ReadOnly Property LoadingTableOfCurrenciesWithoutLoadingOverhead() As String
            Get
                Return ResourceManager.GetString("LoadingTableOfCurrenciesWithoutLoadingOverhead", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Table of set of fields loaded without the Overhead workbook. This is usually enough for the import. However, if the Estimate has already issued BoQs, the Overhead workbook will be found. In such occurence, the modifications you do in this import activity will be lost, if the BoQ remains as it is. If this is the case, you will be asked if you want to load also the Overhead workbook again. Tell always to do it!.
        '''</summary>
        Public ReadOnly Property LoadingTableOfSetOfFieldsWithoutLoadingOverhead() As String
            Get
                Return ResourceManager.GetString("LoadingTableOfSetOfFieldsWithoutLoadingOverhead", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Load nomenclatures.
        '''</summary>
        Public ReadOnly Property LoadNomenclatures() As String
            Get
                Return ResourceManager.GetString("LoadNomenclatures", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Load report.
        '''</summary>
        Public ReadOnly Property LoadReport() As String
            Get
                Return ResourceManager.GetString("LoadReport", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Load report profile.
        '''</summary>
        Public ReadOnly Property LoadReportProfile() As String
            Get
                Return ResourceManager.GetString("LoadReportProfile", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to BoQ settings.
        '''</summary>
        Public ReadOnly Property LoadSettings_BoQSettings() As String
            Get
                Return ResourceManager.GetString("LoadSettings_BoQSettings", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Load settings.
        '''</summary>
        Public ReadOnly Property LoadSettings_Caption() As String
            Get
                Return ResourceManager.GetString("LoadSettings_Caption", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Currency rates.
        '''</summary>
        Public ReadOnly Property LoadSettings_CurrencyRates() As String
            Get
                Return ResourceManager.GetString("LoadSettings_CurrencyRates", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Default kinds and currencies.
        '''</summary>
        Public ReadOnly Property LoadSettings_DefaultKindsAndCurrencies() As String
            Get
                Return ResourceManager.GetString("LoadSettings_DefaultKindsAndCurrencies", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Detail settings.
        '''</summary>
        Public ReadOnly Property LoadSettings_DetailSettings() As String
            Get
                Return ResourceManager.GetString("LoadSettings_DetailSettings", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to From the Estimate.
        '''</summary>
        Public ReadOnly Property LoadSettings_FromTheEstimate() As String
            Get
                Return ResourceManager.GetString("LoadSettings_FromTheEstimate", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Material kinds.
        '''</summary>
        Public ReadOnly Property LoadSettings_MaterialKinds() As String
            Get
                Return ResourceManager.GetString("LoadSettings_MaterialKinds", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Fonts of BoQ are not loaded.
        '''</summary>
        Public ReadOnly Property LoadSettings_Msg_FontsOfBoQ() As String
            Get
                Return ResourceManager.GetString("LoadSettings_Msg_FontsOfBoQ", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Select a different estimate and try again.
        '''</summary>
        Public ReadOnly Property LoadSettings_Msg_PleaseSelectEstimate() As String
            Get
                Return ResourceManager.GetString("LoadSettings_Msg_PleaseSelectEstimate", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Selected file does not exist.
        '''</summary>
        Public ReadOnly Property LoadSettings_Msg_SelectedFileDoesNotExist() As String
            Get
                Return ResourceManager.GetString("LoadSettings_Msg_SelectedFileDoesNotExist", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Overhead spreadsheet.
        '''</summary>
        Public ReadOnly Property LoadSettings_OverheadSheet() As String
            Get
                Return ResourceManager.GetString("LoadSettings_OverheadSheet", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Rounding prices.
        '''</summary>
        Public ReadOnly Property LoadSettings_RoundingPrices() As String
            Get
                Return ResourceManager.GetString("LoadSettings_RoundingPrices", resourceCulture)
            End Get
        End Property
        
    End Module
End Namespace
