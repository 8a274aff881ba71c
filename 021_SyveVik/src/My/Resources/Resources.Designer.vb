Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"),  _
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SyveVik.Resources", GetType(Resources).Assembly)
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
        '''  Looks up a localized string similar to Adding the article from the database will automatically format the cell as a text..
        '''</summary>
        Friend ReadOnly Property ARTICLE_FOREIGN_PRNOTSET() As String
            Get
                Return ResourceManager.GetString("ARTICLE_FOREIGN_PRNOTSET", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Adding the article from the database will set a value ID in the cell..
        '''</summary>
        Friend ReadOnly Property ARTICLE_FOREIGN_PRSET() As String
            Get
                Return ResourceManager.GetString("ARTICLE_FOREIGN_PRSET", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cancel.
        '''</summary>
        Friend ReadOnly Property ARTICLEDB_CANCEL() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_CANCEL", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Delete.
        '''</summary>
        Friend ReadOnly Property ARTICLEDB_DELETE() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_DELETE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Delete the selected article(s) from the database..
        '''</summary>
        Friend ReadOnly Property ARTICLEDB_DIALOG_DESC() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_DIALOG_DESC", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to All files |*.xls;*.xlsx;*.xlsm;*.gtr_articles;*.gtr_groups|.
        '''</summary>
        Friend ReadOnly Property ARTICLEDB_FORM_TEXT_ALL() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_FORM_TEXT_ALL", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Select an article database.
        '''</summary>
        Friend ReadOnly Property ARTICLEDB_FORM_TEXT_ARTICLES() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_FORM_TEXT_ARTICLES", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Select a group database.
        '''</summary>
        Friend ReadOnly Property ARTICLEDB_FORM_TEXT_GROUPS() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_FORM_TEXT_GROUPS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Select the tree table to be deleted.
        '''</summary>
        Friend ReadOnly Property ARTICLEDB_INFO() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_INFO", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Database or table &apos;{0}&apos; is already open. If you continue, the current changes will be lost..
        '''</summary>
        Friend ReadOnly Property ARTICLEDB_MSGBOX_ALREADY_OPEN() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_MSGBOX_ALREADY_OPEN", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Problem with database file.
        '''</summary>
        Friend ReadOnly Property ARTICLEDB_MSGBOX_ALREADY_OPEN_TITLE() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_MSGBOX_ALREADY_OPEN_TITLE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The database file &apos;{0}&apos; will be deleted!.
        '''</summary>
        Friend ReadOnly Property ARTICLEDB_MSGBOX_DELETE_DB() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_MSGBOX_DELETE_DB", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Problem with database file.
        '''</summary>
        Friend ReadOnly Property ARTICLEDB_MSGBOX_DELETE_DB_TITLE() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_MSGBOX_DELETE_DB_TITLE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to It is not possible to delete the file(s) of table(s) &apos;{0}&apos;..
        '''</summary>
        Friend ReadOnly Property ARTICLEDB_MSGBOX_DELETE_FAILED() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_MSGBOX_DELETE_FAILED", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Problem with deleting.
        '''</summary>
        Friend ReadOnly Property ARTICLEDB_MSGBOX_DELETE_FAILED_TITLE() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_MSGBOX_DELETE_FAILED_TITLE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Database or table &apos;{0}&apos; is already open in selected application instance and the file will not be opened. Please close the table in the selected application instance before continuing..
        '''</summary>
        Friend ReadOnly Property ARTICLEDB_MSGBOX_OPEN_CUR_WND() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_MSGBOX_OPEN_CUR_WND", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to New....
        '''</summary>
        Friend ReadOnly Property ARTICLEDB_NEW() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_NEW", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Open....
        '''</summary>
        Friend ReadOnly Property ARTICLEDB_OPEN() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_OPEN", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Path:.
        '''</summary>
        Friend ReadOnly Property ARTICLEDB_PATH() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_PATH", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to All files (*.*)|*.*.
        '''</summary>
        Friend ReadOnly Property ARTICLEDB_SaveFileDialog_FILTER_ALL() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_SaveFileDialog_FILTER_ALL", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property ARTICLEDB_SaveFileDialog_FILTER_ARTICLES() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_SaveFileDialog_FILTER_ARTICLES", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property ARTICLEDB_SaveFileDialog_FILTER_GROUPS() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_SaveFileDialog_FILTER_GROUPS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Save As....
        '''</summary>
        Friend ReadOnly Property ARTICLEDB_SaveFileDialog_TITLE() As String
            Get
                Return ResourceManager.GetString("ARTICLEDB_SaveFileDialog_TITLE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export....
        '''</summary>
        Friend ReadOnly Property ARTICLEEXPORT_EXPORT() As String
            Get
                Return ResourceManager.GetString("ARTICLEEXPORT_EXPORT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export one or more articles to another database file..
        '''</summary>
        Friend ReadOnly Property ARTICLEEXPORT_EXPORTTO() As String
            Get
                Return ResourceManager.GetString("ARTICLEEXPORT_EXPORTTO", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Select an article to export or remove it..
        '''</summary>
        Friend ReadOnly Property ARTICLEEXPORT_FORM_TEXT() As String
            Get
                Return ResourceManager.GetString("ARTICLEEXPORT_FORM_TEXT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property base_de_donnee_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("base_de_donnee_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Browse....
        '''</summary>
        Friend ReadOnly Property BUTTON_BROWSE() As String
            Get
                Return ResourceManager.GetString("BUTTON_BROWSE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cancel.
        '''</summary>
        Friend ReadOnly Property BUTTON_CANCEL() As String
            Get
                Return ResourceManager.GetString("BUTTON_CANCEL", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to OK.
        '''</summary>
        Friend ReadOnly Property BUTTON_OK() As String
            Get
                Return ResourceManager.GetString("BUTTON_OK", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to A protected or read-only tree cannot be edited..
        '''</summary>
        Friend ReadOnly Property CANNOT_EDIT_PROTECTED_TREE() As String
            Get
                Return ResourceManager.GetString("CANNOT_EDIT_PROTECTED_TREE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The field manager cannot be opened since articles are loaded in the editing view.
        '''</summary>
        Friend ReadOnly Property CANNOT_FIELD_MANAGER() As String
            Get
                Return ResourceManager.GetString("CANNOT_FIELD_MANAGER", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Use insert from an article to a protected or read-only table is not allowed. Please deselect the write protected option before continuing..
        '''</summary>
        Friend ReadOnly Property CANNOT_INSERT_IN_PROTECTED() As String
            Get
                Return ResourceManager.GetString("CANNOT_INSERT_IN_PROTECTED", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to New article.
        '''</summary>
        Friend ReadOnly Property DEFAULT_NEW_ARTICLE_VALUE() As String
            Get
                Return ResourceManager.GetString("DEFAULT_NEW_ARTICLE_VALUE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Creating date.
        '''</summary>
        Friend ReadOnly Property DETAILS_VIEW_CREATING_DATE() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_CREATING_DATE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Currency.
        '''</summary>
        Friend ReadOnly Property DETAILS_VIEW_CURRENCY() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_CURRENCY", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Description.
        '''</summary>
        Friend ReadOnly Property DETAILS_VIEW_DESCRIPTION() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_DESCRIPTION", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Family.
        '''</summary>
        Friend ReadOnly Property DETAILS_VIEW_FAMILY() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_FAMILY", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Kind of material.
        '''</summary>
        Friend ReadOnly Property DETAILS_VIEW_KINDOFMATERIAL() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_KINDOFMATERIAL", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Last change.
        '''</summary>
        Friend ReadOnly Property DETAILS_VIEW_LST_CHG() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_LST_CHG", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Last change date.
        '''</summary>
        Friend ReadOnly Property DETAILS_VIEW_LST_CHG_DATE() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_LST_CHG_DATE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Manufacturer.
        '''</summary>
        Friend ReadOnly Property DETAILS_VIEW_MANUFACTURER() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_MANUFACTURER", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Material kind ID.
        '''</summary>
        Friend ReadOnly Property DETAILS_VIEW_MATERIALKINDID() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_MATERIALKINDID", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Kind.
        '''</summary>
        Friend ReadOnly Property DETAILS_VIEW_MT_KIND() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_MT_KIND", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Net price.
        '''</summary>
        Friend ReadOnly Property DETAILS_VIEW_NET_PRICE() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_NET_PRICE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Price per unit.
        '''</summary>
        Friend ReadOnly Property DETAILS_VIEW_PRICEPERUNIT() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_PRICEPERUNIT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Quantity.
        '''</summary>
        Friend ReadOnly Property DETAILS_VIEW_QUANTITY() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_QUANTITY", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Rebates.
        '''</summary>
        Friend ReadOnly Property DETAILS_VIEW_REBATE() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_REBATE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Reference.
        '''</summary>
        Friend ReadOnly Property DETAILS_VIEW_REFERENCE() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_REFERENCE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Time.
        '''</summary>
        Friend ReadOnly Property DETAILS_VIEW_TIME() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_TIME", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Time kind ID.
        '''</summary>
        Friend ReadOnly Property DETAILS_VIEW_TIMEKINDID() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_TIMEKINDID", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Time per unit.
        '''</summary>
        Friend ReadOnly Property DETAILS_VIEW_TIMEPERUNIT() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_TIMEPERUNIT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Unit.
        '''</summary>
        Friend ReadOnly Property DETAILS_VIEW_UNIT() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_UNIT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Define field.
        '''</summary>
        Friend ReadOnly Property DETAILS_VIEW_USERDEFINEDFIELD() As String
            Get
                Return ResourceManager.GetString("DETAILS_VIEW_USERDEFINEDFIELD", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to External rebates configuration in article definition is not allowed when passing article data to the shopfloor if you want to use external rebates. Would you want to continue to allow external rebates values in articles definition?.
        '''</summary>
        Friend ReadOnly Property DoNotUseExternalRebasesConfirmation() As String
            Get
                Return ResourceManager.GetString("DoNotUseExternalRebasesConfirmation", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export....
        '''</summary>
        Friend ReadOnly Property EDITTREE_EXPORT() As String
            Get
                Return ResourceManager.GetString("EDITTREE_EXPORT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Group text:.
        '''</summary>
        Friend ReadOnly Property EDITTREE_FAMILYTEXT() As String
            Get
                Return ResourceManager.GetString("EDITTREE_FAMILYTEXT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Group value:.
        '''</summary>
        Friend ReadOnly Property EDITTREE_FAMILYVALUE() As String
            Get
                Return ResourceManager.GetString("EDITTREE_FAMILYVALUE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Edit tree.
        '''</summary>
        Friend ReadOnly Property EDITTREE_FORM_TEXT() As String
            Get
                Return ResourceManager.GetString("EDITTREE_FORM_TEXT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import....
        '''</summary>
        Friend ReadOnly Property EDITTREE_IMPORT() As String
            Get
                Return ResourceManager.GetString("EDITTREE_IMPORT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Groups:.
        '''</summary>
        Friend ReadOnly Property EDITTREE_STRUCTUREBOUND_GROUP() As String
            Get
                Return ResourceManager.GetString("EDITTREE_STRUCTUREBOUND_GROUP", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to To activate the external rebates by article mode, the shopfloor and all project files which will use it must be closed while creating the table. This security is needed to ensure complete compatibility with the covolume quantities of the other table..
        '''</summary>
        Friend ReadOnly Property EnableExternalRebatesWarning() As String
            Get
                Return ResourceManager.GetString("EnableExternalRebatesWarning", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to To activate the external rebates by article mode, the shopfloor and all project files which will use it must be closed while creating the table. This security is needed to ensure complete compatibility with the covolume quantities of the other table. The update will move all the network rebates to external network rebates with a special layer..
        '''</summary>
        Friend ReadOnly Property EnableExternalRebatesWarningMSSQL() As String
            Get
                Return ResourceManager.GetString("EnableExternalRebatesWarningMSSQL", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property eraser() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("eraser", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Excel() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Excel", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property extended() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("extended", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Excel Files (*.xls;*.xlsx;*.xlsm)|*.xls;*.xlsx;*.xlsm.
        '''</summary>
        Friend ReadOnly Property FILEDIALOG_EXCEL_FILTER() As String
            Get
                Return ResourceManager.GetString("FILEDIALOG_EXCEL_FILTER", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Filter.
        '''</summary>
        Friend ReadOnly Property FILTER_ALL_ARTICLES() As String
            Get
                Return ResourceManager.GetString("FILTER_ALL_ARTICLES", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Filter selection.
        '''</summary>
        Friend ReadOnly Property FILTER_SELECTION() As String
            Get
                Return ResourceManager.GetString("FILTER_SELECTION", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &ldquo;Articlereference&rdquo;, &ldquo;Articlereference&rdquo; | &ldquo;Articlereference&rdquo;..
        '''</summary>
        Friend ReadOnly Property FilterSampleValue() As String
            Get
                Return ResourceManager.GetString("FilterSampleValue", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Clear filters list.
        '''</summary>
        Friend ReadOnly Property HELPONFILTER_ClearFiltersList() As String
            Get
                Return ResourceManager.GetString("HELPONFILTER_ClearFiltersList", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Close.
        '''</summary>
        Friend ReadOnly Property HELPONFILTER_Close() As String
            Get
                Return ResourceManager.GetString("HELPONFILTER_Close", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Advanced filters.
        '''</summary>
        Friend ReadOnly Property HELPONFILTER_FORM_TEXT() As String
            Get
                Return ResourceManager.GetString("HELPONFILTER_FORM_TEXT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Page Up, Page Down.
        '''</summary>
        Friend ReadOnly Property HELPONFILTER_FunDesc1() As String
            Get
                Return ResourceManager.GetString("HELPONFILTER_FunDesc1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property imgFilterFocus() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("imgFilterFocus", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property imgTV() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("imgTV", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The field manager cannot be opened when the tree view is in Bound groups dialog..
        '''</summary>
        Friend ReadOnly Property MANAGEDDB_FIELDMANAGERNOTALLOWED() As String
            Get
                Return ResourceManager.GetString("MANAGEDDB_FIELDMANAGERNOTALLOWED", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Inserting is not possible when the tree view is in Bound groups dialog..
        '''</summary>
        Friend ReadOnly Property MANAGEDDB_INSERTARTICLENOTALLOWED() As String
            Get
                Return ResourceManager.GetString("MANAGEDDB_INSERTARTICLENOTALLOWED", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Databases Manager.
        '''</summary>
        Friend ReadOnly Property MANAGEDDB_MSGBOX_TITLE() As String
            Get
                Return ResourceManager.GetString("MANAGEDDB_MSGBOX_TITLE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Would you like to convert your current negotiation on materials to an efficiency on the workforces?. Current negotiation on material will be mapped onto efficiency of same workforces..
        '''</summary>
        Friend ReadOnly Property MapEfficiencyOnWorkforce() As String
            Get
                Return ResourceManager.GetString("MapEfficiencyOnWorkforce", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Would you like to convert your current efficiencies on the workforces to a negotiation on materials?. Current efficiencies on the workforces will be mapped onto same negotiations on materials..
        '''</summary>
        Friend ReadOnly Property MapNegotiationOnMaterial() As String
            Get
                Return ResourceManager.GetString("MapNegotiationOnMaterial", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Add article(s).
        '''</summary>
        Friend ReadOnly Property MENU_ADD_ARTICLE_DESC() As String
            Get
                Return ResourceManager.GetString("MENU_ADD_ARTICLE_DESC", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Add....
        '''</summary>
        Friend ReadOnly Property MENU_ADD_ARTICLE_TEXT() As String
            Get
                Return ResourceManager.GetString("MENU_ADD_ARTICLE_TEXT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Select an article in the articles list and add it to the selected group via drag &amp; drop or using the menu..
        '''</summary>
        Friend ReadOnly Property MENU_ARTICLE_IDENTIFICATION_DESC() As String
            Get
                Return ResourceManager.GetString("MENU_ARTICLE_IDENTIFICATION_DESC", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Identification.
        '''</summary>
        Friend ReadOnly Property MENU_ARTICLE_IDENTIFICATION_TEXT() As String
            Get
                Return ResourceManager.GetString("MENU_ARTICLE_IDENTIFICATION_TEXT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cancel the select from file..
        '''</summary>
        Friend ReadOnly Property MENU_CANCEL_SEL_TT_DN() As String
            Get
                Return ResourceManager.GetString("MENU_CANCEL_SEL_TT_DN", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cancel the select from file. Activate this option to get your changing applied..
        '''</summary>
        Friend ReadOnly Property MENU_CANCEL_SEL_TT_FN() As String
            Get
                Return ResourceManager.GetString("MENU_CANCEL_SEL_TT_FN", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Content:.
        '''</summary>
        Friend ReadOnly Property MENU_DETAILCOPY_DESC() As String
            Get
                Return ResourceManager.GetString("MENU_DETAILCOPY_DESC", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Clipboard....
        '''</summary>
        Friend ReadOnly Property MENU_DETAILCOPY_TEXT() As String
            Get
                Return ResourceManager.GetString("MENU_DETAILCOPY_TEXT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Choose an option to replace selected cell content:.
        '''</summary>
        Friend ReadOnly Property MENU_DETAILREPLACE_DESC() As String
            Get
                Return ResourceManager.GetString("MENU_DETAILREPLACE_DESC", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Replace....
        '''</summary>
        Friend ReadOnly Property MENU_DETAILREPLACE_TEXT() As String
            Get
                Return ResourceManager.GetString("MENU_DETAILREPLACE_TEXT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Editing tree view....
        '''</summary>
        Friend ReadOnly Property MENU_EDIT_TREE_VIEW_DESC() As String
            Get
                Return ResourceManager.GetString("MENU_EDIT_TREE_VIEW_DESC", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Field manager....
        '''</summary>
        Friend ReadOnly Property MENU_EDIT_TREE_VIEW_TEXT() As String
            Get
                Return ResourceManager.GetString("MENU_EDIT_TREE_VIEW_TEXT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Navigate through the database in a detailed view in a reduced part of the screen..
        '''</summary>
        Friend ReadOnly Property MENU_EDITING_VIEW_DESC() As String
            Get
                Return ResourceManager.GetString("MENU_EDITING_VIEW_DESC", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Editing view.
        '''</summary>
        Friend ReadOnly Property MENU_EDITING_VIEW_TEXT() As String
            Get
                Return ResourceManager.GetString("MENU_EDITING_VIEW_TEXT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export values to an Excel file..
        '''</summary>
        Friend ReadOnly Property MENU_EXPORT_TO_XLS_DESC() As String
            Get
                Return ResourceManager.GetString("MENU_EXPORT_TO_XLS_DESC", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export to Excel....
        '''</summary>
        Friend ReadOnly Property MENU_EXPORT_TO_XLS_TEXT() As String
            Get
                Return ResourceManager.GetString("MENU_EXPORT_TO_XLS_TEXT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Remove selected article(s) from the database..
        '''</summary>
        Friend ReadOnly Property MENU_REMOVE_ARTICLE_DESC() As String
            Get
                Return ResourceManager.GetString("MENU_REMOVE_ARTICLE_DESC", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Remove article(s)....
        '''</summary>
        Friend ReadOnly Property MENU_REMOVE_ARTICLE_TEXT() As String
            Get
                Return ResourceManager.GetString("MENU_REMOVE_ARTICLE_TEXT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Deselect new directory settings..
        '''</summary>
        Friend ReadOnly Property MENU_SELECT_DB_TT_DN() As String
            Get
                Return ResourceManager.GetString("MENU_SELECT_DB_TT_DN", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Deselect new directory settings. When a database is selected, it becomes associated with this project. If all the project needs to be migrated with this database location, the project must be updated..
        '''</summary>
        Friend ReadOnly Property MENU_SELECT_DB_TT_FN() As String
            Get
                Return ResourceManager.GetString("MENU_SELECT_DB_TT_FN", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Show tree view....
        '''</summary>
        Friend ReadOnly Property MENU_SHOW_TREE_VIEW_DESC() As String
            Get
                Return ResourceManager.GetString("MENU_SHOW_TREE_VIEW_DESC", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Show tree....
        '''</summary>
        Friend ReadOnly Property MENU_SHOW_TREE_VIEW_TEXT() As String
            Get
                Return ResourceManager.GetString("MENU_SHOW_TREE_VIEW_TEXT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Minimum size.
        '''</summary>
        Friend ReadOnly Property MENU_WINDOW_MINIMUM_SIZE() As String
            Get
                Return ResourceManager.GetString("MENU_WINDOW_MINIMUM_SIZE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Change reduced window view. Each click changes scale..
        '''</summary>
        Friend ReadOnly Property MENU_WINDOW_REDUCED_VIEW_DESC() As String
            Get
                Return ResourceManager.GetString("MENU_WINDOW_REDUCED_VIEW_DESC", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Reduced window view.
        '''</summary>
        Friend ReadOnly Property MENU_WINDOW_REDUCED_VIEW_TEXT() As String
            Get
                Return ResourceManager.GetString("MENU_WINDOW_REDUCED_VIEW_TEXT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Switch back to standard window size..
        '''</summary>
        Friend ReadOnly Property MENU_WINDOWS_STANDARD_VIEW_DESC() As String
            Get
                Return ResourceManager.GetString("MENU_WINDOWS_STANDARD_VIEW_DESC", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Standard window size.
        '''</summary>
        Friend ReadOnly Property MENU_WINDOWS_STANDARD_VIEW_TEXT() As String
            Get
                Return ResourceManager.GetString("MENU_WINDOWS_STANDARD_VIEW_TEXT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Do you really want to delete the selected articles?.
        '''</summary>
        Friend ReadOnly Property MsgBox_DeleteSelectedArticles() As String
            Get
                Return ResourceManager.GetString("MsgBox_DeleteSelectedArticles", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property MsgBox_ExcelIsNotInstalledOrOlder() As String
            Get
                Return ResourceManager.GetString("MsgBox_ExcelIsNotInstalledOrOlder", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to There are no articles found based on the current filters..
        '''</summary>
        Friend ReadOnly Property MSGBOX_FILTER_NO_ARTICLES() As String
            Get
                Return ResourceManager.GetString("MSGBOX_FILTER_NO_ARTICLES", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No articles found..
        '''</summary>
        Friend ReadOnly Property MSGBOX_FILTER_NO_ARTICLES_TITLE() As String
            Get
                Return ResourceManager.GetString("MSGBOX_FILTER_NO_ARTICLES_TITLE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to There are no articles found based on the current filters.
        '''</summary>
        Friend ReadOnly Property MSGBOX_FILTER_SELECTION_NO_ARTICLES() As String
            Get
                Return ResourceManager.GetString("MSGBOX_FILTER_SELECTION_NO_ARTICLES", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Articles Database.
        '''</summary>
        Friend ReadOnly Property MsgBox_Paste() As String
            Get
                Return ResourceManager.GetString("MsgBox_Paste", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Pasting is allowed only in the same column..
        '''</summary>
        Friend ReadOnly Property MsgBox_PastingIsAllowedOnlyInOneColumn() As String
            Get
                Return ResourceManager.GetString("MsgBox_PastingIsAllowedOnlyInOneColumn", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Are you sure you want to add all the articles of the search to the tree?. Actually {0} articles will be added to the tree..
        '''</summary>
        Friend ReadOnly Property MSGBOX_REFRECFLAG_ALL() As String
            Get
                Return ResourceManager.GetString("MSGBOX_REFRECFLAG_ALL", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Duplicate article reference(s) can&apos;t be mapped twice in a tree. Article reference(s) &apos;{0}&apos; exists a multiple time in the selection. Please remove or change it in the table first..
        '''</summary>
        Friend ReadOnly Property MSGBOX_REFRECFLAG_DUPLREF() As String
            Get
                Return ResourceManager.GetString("MSGBOX_REFRECFLAG_DUPLREF", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Duplicate article(s).
        '''</summary>
        Friend ReadOnly Property MSGBOX_REFRECFLAG_DUPLREF_TITLE() As String
            Get
                Return ResourceManager.GetString("MSGBOX_REFRECFLAG_DUPLREF_TITLE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Are you sure you want to add this article to the tree?.
        '''</summary>
        Friend ReadOnly Property MSGBOX_REFRECFLAG_ONLY() As String
            Get
                Return ResourceManager.GetString("MSGBOX_REFRECFLAG_ONLY", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property MSGBOX_SELECT_ARTICLES_TITLE() As String
            Get
                Return ResourceManager.GetString("MSGBOX_SELECT_ARTICLES_TITLE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Please select one article to delete..
        '''</summary>
        Friend ReadOnly Property MSGBOX_SELECT_ARTICLES_TO_DELETE() As String
            Get
                Return ResourceManager.GetString("MSGBOX_SELECT_ARTICLES_TO_DELETE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Please select one article to export..
        '''</summary>
        Friend ReadOnly Property MSGBOX_SELECT_ARTICLES_TO_EXPORT() As String
            Get
                Return ResourceManager.GetString("MSGBOX_SELECT_ARTICLES_TO_EXPORT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Information.
        '''</summary>
        Friend ReadOnly Property MSGBOX_TITLE_INFORMATION() As String
            Get
                Return ResourceManager.GetString("MSGBOX_TITLE_INFORMATION", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The rebate values will be read only if the networks or articles are modified..
        '''</summary>
        Friend ReadOnly Property MUST_USE_EXTERNAL_REBATES() As String
            Get
                Return ResourceManager.GetString("MUST_USE_EXTERNAL_REBATES", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Warning all other reference only configurations of the shopfloor settings will be reset..
        '''</summary>
        Friend ReadOnly Property MUST_USE_REF_ONLY() As String
            Get
                Return ResourceManager.GetString("MUST_USE_REF_ONLY", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Existing database (*.gtr_articles)|*.gtr_articles.
        '''</summary>
        Friend ReadOnly Property OPENFILEDIALOG_ARTICLEDATABASE_FILTER() As String
            Get
                Return ResourceManager.GetString("OPENFILEDIALOG_ARTICLEDATABASE_FILTER", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Define database file to open.
        '''</summary>
        Friend ReadOnly Property OPENFILEDIALOG_ARTICLEDATABASE_TITLE() As String
            Get
                Return ResourceManager.GetString("OPENFILEDIALOG_ARTICLEDATABASE_TITLE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Open tree table.
        '''</summary>
        Friend ReadOnly Property OPENFILEDIALOG_OPENTREETABLE_TITLE() As String
            Get
                Return ResourceManager.GetString("OPENFILEDIALOG_OPENTREETABLE_TITLE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon similar to (Icon).
        '''</summary>
        Friend ReadOnly Property Qd() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Qd", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property reduce() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("reduce", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Saving File.
        '''</summary>
        Friend ReadOnly Property SAVEFILEDIALOG_EXPORT_TITLE() As String
            Get
                Return ResourceManager.GetString("SAVEFILEDIALOG_EXPORT_TITLE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Beginning with QDV 3.0 SP2, article rebates (Rb1, Rb2, Rb3) organisation has been lightly changed in QDV filter. Rebates are read only in &apos;Editing view&apos;, &apos;Article identification&apos; and &apos;Article view&apos;.
        '''Do you want QDV to keep this information in the settings file and to display the correct  rebate values in the &apos;articles view&apos; and &apos;Add/remove article form&apos;?.
        '''</summary>
        Friend ReadOnly Property UseExternalRebatesConfirmation() As String
            Get
                Return ResourceManager.GetString("UseExternalRebatesConfirmation", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Warning.
        '''</summary>
        Friend ReadOnly Property Warning() As String
            Get
                Return ResourceManager.GetString("Warning", resourceCulture)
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
    End Module
End Namespace
