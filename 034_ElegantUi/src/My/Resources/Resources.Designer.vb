Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  Une classe de ressource fortement typée destinée, entre autres, à la consultation des chaînes localisées.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Retourne l'instance ResourceManager mise en cache utilisée par cette classe.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Elegant.Ui.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Remplace la propriété CurrentUICulture du thread actuel pour toutes
        '''  les recherches de ressources à l'aide de cette classe de ressource fortement typée.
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
        
        Friend ReadOnly Property _0_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_0_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property _1_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_1_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property _2_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_2_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property _3_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_3_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property _4_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_4_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property _5_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_5_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property _6_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_6_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property _7_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_7_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property _8_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_8_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property _9_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("_9_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Accept_Address() As String
            Get
                Return ResourceManager.GetString("Accept_Address", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Accept_Code() As String
            Get
                Return ResourceManager.GetString("Accept_Code", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ACorporateLicWasAlreadyThere() As String
            Get
                Return ResourceManager.GetString("ACorporateLicWasAlreadyThere", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property actualiser_article_en_base_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("actualiser_article_en_base_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property actualiser_tout_le_devis_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("actualiser_tout_le_devis_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Add_Column_which_returns_Factors_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Add_Column_which_returns_Factors_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Add_group_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Add_group_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Add_group_161() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Add_group_161", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Add_Set_of_Fields_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Add_Set_of_Fields_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Add_Task_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Add_Task_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property addcolumn_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("addcolumn_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ajouter_article_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ajouter_article_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ajouter_article_161() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ajouter_article_161", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ajouter_lien_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ajouter_lien_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ajouter_lien_2_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ajouter_lien_2_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ajouter_ouvrage_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ajouter_ouvrage_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Align_Large() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Align_Large", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Align_Small() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Align_Small", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property AllMenusVisible() As String
            Get
                Return ResourceManager.GetString("AllMenusVisible", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AllowOnlyManualInstall() As String
            Get
                Return ResourceManager.GetString("AllowOnlyManualInstall", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AllowOnlyManualInstall1() As String
            Get
                Return ResourceManager.GetString("AllowOnlyManualInstall1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AllowOnlyManualInstall2() As String
            Get
                Return ResourceManager.GetString("AllowOnlyManualInstall2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AlreadyHaveACode() As String
            Get
                Return ResourceManager.GetString("AlreadyHaveACode", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property amounts_in_words_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("amounts_in_words_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property AnswerNo() As String
            Get
                Return ResourceManager.GetString("AnswerNo", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property AnswerYes() As String
            Get
                Return ResourceManager.GetString("AnswerYes", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ApplicationButtonStyleAzure() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ApplicationButtonStyleAzure", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ApplicationButtonStyleBrown() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ApplicationButtonStyleBrown", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ApplicationButtonStyleCyan() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ApplicationButtonStyleCyan", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ApplicationButtonStyleDarkBlue() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ApplicationButtonStyleDarkBlue", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ApplicationButtonStyleGreen() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ApplicationButtonStyleGreen", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ApplicationButtonStyleOlive() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ApplicationButtonStyleOlive", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ApplicationButtonStyleOrange() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ApplicationButtonStyleOrange", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ApplicationButtonStylePurple() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ApplicationButtonStylePurple", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ApplicationButtonStyleRose() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ApplicationButtonStyleRose", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ApplicationButtonStyleRust() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ApplicationButtonStyleRust", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ApplicationButtonStyleViolet() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ApplicationButtonStyleViolet", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ApplicationWillClose() As String
            Get
                Return ResourceManager.GetString("ApplicationWillClose", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property apply_filter_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("apply_filter_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ApplyStyle_Small() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ApplyStyle_Small", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property appointment_search_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("appointment_search_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property archive_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("archive_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property artDBlocal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("artDBlocal", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property artDBsql() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("artDBsql", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property articles_128() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("articles_128", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property articles_1281() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("articles_1281", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property articles_favoris_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("articles_favoris_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property articles_favoris_grey_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("articles_favoris_grey_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property articles_favorite_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("articles_favorite_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property articles_favorite_grey_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("articles_favorite_grey_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property AtLeastOneFileWrong() As String
            Get
                Return ResourceManager.GetString("AtLeastOneFileWrong", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property atribute_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("atribute_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property authorization_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("authorization_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Auto_Leveling() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Auto_Leveling", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Autodesk_AutoCAD() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Autodesk_AutoCAD", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property AutomaticDownloadDisabled() As String
            Get
                Return ResourceManager.GetString("AutomaticDownloadDisabled", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property back_up_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("back_up_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property base_de_donnee_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("base_de_donnee_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property base_de_donnee_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("base_de_donnee_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property base_de_donnee_etoile_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("base_de_donnee_etoile_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property base_de_donnee_etoile_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("base_de_donnee_etoile_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Bold() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Bold", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property bookmark_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bookmark_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property BOQ_details_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("BOQ_details_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property border() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("border", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property border_all() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("border_all", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property border_bottom() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("border_bottom", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property border_bottom1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("border_bottom1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property border_bottom2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("border_bottom2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property border_bottom3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("border_bottom3", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property border_draw() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("border_draw", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property border_left() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("border_left", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property border_left2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("border_left2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property border_outside() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("border_outside", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property border_outside_thick() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("border_outside_thick", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property border_right() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("border_right", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property border_top() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("border_top", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property BorrowedToken() As String
            Get
                Return ResourceManager.GetString("BorrowedToken", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property bottom_pages_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bottom_pages_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property branch_copy_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("branch_copy_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Branch_cut_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Branch_cut_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Branch_cut_161() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Branch_cut_161", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property branche_chiffrage_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("branche_chiffrage_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property branche_chiffrage_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("branche_chiffrage_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property branche_chiffrage_321() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("branche_chiffrage_321", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property branche_number_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("branche_number_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property branche_number_161() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("branche_number_161", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property branche_number_162() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("branche_number_162", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property branche_number_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("branche_number_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property branche_number_321() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("branche_number_321", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property branche_paste_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("branche_paste_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Branches_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Branches_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property breakdown_estimate_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("breakdown_estimate_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Brightness_Small() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Brightness_Small", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property bug1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("bug1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property calculation_options_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("calculation_options_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property calculer_couts_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("calculer_couts_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property calendar_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("calendar_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property calendar_day_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("calendar_day_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property calendar_horizontal_settings_32x32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("calendar_horizontal_settings_32x32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property calendar_multi_month_32x32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("calendar_multi-month_32x32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property camera_32x32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("camera_32x32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Cannot_get_identifier() As String
            Get
                Return ResourceManager.GetString("Cannot_get_identifier", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CannotAddNoImage() As String
            Get
                Return ResourceManager.GetString("CannotAddNoImage", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CannotBorrowFromCurrentServer() As String
            Get
                Return ResourceManager.GetString("CannotBorrowFromCurrentServer", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CannotChangeInThisContext() As String
            Get
                Return ResourceManager.GetString("CannotChangeInThisContext", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CannotConnectServer() As String
            Get
                Return ResourceManager.GetString("CannotConnectServer", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CannotCustomizeMenus() As String
            Get
                Return ResourceManager.GetString("CannotCustomizeMenus", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CannotDeleteCorporate() As String
            Get
                Return ResourceManager.GetString("CannotDeleteCorporate", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CannotFind() As String
            Get
                Return ResourceManager.GetString("CannotFind", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CannotGetIdentifier() As String
            Get
                Return ResourceManager.GetString("CannotGetIdentifier", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CannotImportCorporate() As String
            Get
                Return ResourceManager.GetString("CannotImportCorporate", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CannotInstallCorp() As String
            Get
                Return ResourceManager.GetString("CannotInstallCorp", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CannotInstallCorpToFolder() As String
            Get
                Return ResourceManager.GetString("CannotInstallCorpToFolder", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CannotInstCorpLic() As String
            Get
                Return ResourceManager.GetString("CannotInstCorpLic", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CannotMergeVars() As String
            Get
                Return ResourceManager.GetString("CannotMergeVars", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CannotMergeWordDocWith() As String
            Get
                Return ResourceManager.GetString("CannotMergeWordDocWith", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CannotOpenWord() As String
            Get
                Return ResourceManager.GetString("CannotOpenWord", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CannotReadCorporateLic() As String
            Get
                Return ResourceManager.GetString("CannotReadCorporateLic", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CannotReadInfoForExtendedFeature() As String
            Get
                Return ResourceManager.GetString("CannotReadInfoForExtendedFeature", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CannotRestituteTokenToServer() As String
            Get
                Return ResourceManager.GetString("CannotRestituteTokenToServer", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CannotSaveSettings() As String
            Get
                Return ResourceManager.GetString("CannotSaveSettings", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CannotSaveTo() As String
            Get
                Return ResourceManager.GetString("CannotSaveTo", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CEBEO() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("CEBEO", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property cell_delete_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cell_delete_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property cell_delete_16x161() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cell_delete_16x161", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property cell_delete_32x32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cell_delete_32x32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property cell_format_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cell_format_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property cell_format_32x32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cell_format_32x32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property cell_insert_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cell_insert_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property cell_insert_16x161() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cell_insert_16x161", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property cell_insert_32x32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cell_insert_32x32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property cell_reference_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cell_reference_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property center_today_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("center_today_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property change_styles_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("change styles_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property chapeau_minute_environnement_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("chapeau_minute_environnement_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ChartAnalytics() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ChartAnalytics", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CheckAddress() As String
            Get
                Return ResourceManager.GetString("CheckAddress", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ChooseFromRecentColors() As String
            Get
                Return ResourceManager.GetString("ChooseFromRecentColors", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ChooseFromStandardColors() As String
            Get
                Return ResourceManager.GetString("ChooseFromStandardColors", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property clear_cells_content_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("clear_cells_content_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property cloner_article_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cloner article_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property cloner_article_161() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cloner article_161", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property cloner_ouvrage_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("cloner_ouvrage_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CloseAllWindows() As String
            Get
                Return ResourceManager.GetString("CloseAllWindows", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CloseExcelFilePlease() As String
            Get
                Return ResourceManager.GetString("CloseExcelFilePlease", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CloseExcelWbk() As String
            Get
                Return ResourceManager.GetString("CloseExcelWbk", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CodeIsForCurrentUserOnly() As String
            Get
                Return ResourceManager.GetString("CodeIsForCurrentUserOnly", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CodeIsOK() As String
            Get
                Return ResourceManager.GetString("CodeIsOK", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CodeIsOK2() As String
            Get
                Return ResourceManager.GetString("CodeIsOK2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CodeLockedByAdmin() As String
            Get
                Return ResourceManager.GetString("CodeLockedByAdmin", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CodeMustBe28Chars() As String
            Get
                Return ResourceManager.GetString("CodeMustBe28Chars", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CodeTypedIsWrong() As String
            Get
                Return ResourceManager.GetString("CodeTypedIsWrong", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CodeValidForCurrentUser() As String
            Get
                Return ResourceManager.GetString("CodeValidForCurrentUser", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property colomn_with_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("colomn_with_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property column_back16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("column_back16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property comment_next_32x32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("comment_next_32x32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ConnectionSuccesful() As String
            Get
                Return ResourceManager.GetString("ConnectionSuccesful", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property convert_article_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("convert_article_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property convert_article_161() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("convert_article_161", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property convert_article_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("convert_article_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property convertarticle() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("convertarticle", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property convertir_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("convertir_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property convertir_161() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("convertir_161", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property convertir_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("convertir_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Copy_Mapping() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Copy_Mapping", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property copy_rows() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("copy_rows", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CorporateLicenseRemoved() As String
            Get
                Return ResourceManager.GetString("CorporateLicenseRemoved", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CorporateLiceSuccessRemoved() As String
            Get
                Return ResourceManager.GetString("CorporateLiceSuccessRemoved", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property create_file_for_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("create_file_for_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property create_specific_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("create_specific_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property create_specific_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("create_specific_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property creer_poste_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("creer_poste_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property creer_sous_poste_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("creer_sous_poste_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property CustomizationOfMenus() As String
            Get
                Return ResourceManager.GetString("CustomizationOfMenus", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Cut_Rows() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cut_Rows", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Cut_Rows1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cut_Rows1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Cut_Selected_Column_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cut_Selected_Column_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Database_open_all_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Database_open_all_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Database_open_favorite_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Database_open_favorite_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property DatabaseEdit() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DatabaseEdit", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property DatabasePath16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DatabasePath16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property DatabasePath32x32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("DatabasePath32x32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property declarer_en_base_de_gestion_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("declarer_en_base_de_gestion_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Default_Layout_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Default_Layout_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property delete_2_32x32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("delete_2_32x32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property delete_selected_column_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("delete_selected_column_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Delete_task_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Delete_task_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property DisableUpdates() As String
            Get
                Return ResourceManager.GetString("DisableUpdates", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DisableUpdates1() As String
            Get
                Return ResourceManager.GetString("DisableUpdates1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DisableUpdates2() As String
            Get
                Return ResourceManager.GetString("DisableUpdates2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property document_star() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("document_star", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property document_star2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("document_star2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property DownloadOfficialUpdates() As String
            Get
                Return ResourceManager.GetString("DownloadOfficialUpdates", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DownloadPromptOfficial() As String
            Get
                Return ResourceManager.GetString("DownloadPromptOfficial", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DownloadPromptOfficial1() As String
            Get
                Return ResourceManager.GetString("DownloadPromptOfficial1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DownloadPromptOfficialBeta() As String
            Get
                Return ResourceManager.GetString("DownloadPromptOfficialBeta", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DownloadPromptOfficialBeta1() As String
            Get
                Return ResourceManager.GetString("DownloadPromptOfficialBeta1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DownloadPromptOfficialBeta2() As String
            Get
                Return ResourceManager.GetString("DownloadPromptOfficialBeta2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property edit_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("edit_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property edit_16_green() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("edit_16_green", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property edit_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("edit_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property edit_32_green() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("edit_32_green", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Edit_Address() As String
            Get
                Return ResourceManager.GetString("Edit_Address", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property edit_selection_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("edit_selection_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property edit_variables_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("edit_variables_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property EditingGroupSmall() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("EditingGroupSmall", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property EditTree() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("EditTree", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property enregistrer_article() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("enregistrer_article", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property enregistrer_un_groupe() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("enregistrer_un_groupe", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Enter_Code() As String
            Get
                Return ResourceManager.GetString("Enter_Code", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property entity_relationship_model_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("entity_relationship_model_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property erase_mapping_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("erase_mapping_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property erase_mapping_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("erase_mapping_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property eraser() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("eraser", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ErrorPrinting() As String
            Get
                Return ResourceManager.GetString("ErrorPrinting", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property estimate_referance_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("estimate_referance_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Excel() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Excel", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Excel_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Excel_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property excel_crayon_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("excel_crayon_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Excel_export() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Excel_export", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Excel_export_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Excel_export_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property excel_import_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("excel_import_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property excel_return_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("excel_return_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property excel_return_321() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("excel_return_321", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property excel_tableur() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("excel_tableur", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property excel_tableur_croix_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("excel_tableur_croix_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Excel1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Excel1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ExcelIsNotInstalled() As String
            Get
                Return ResourceManager.GetString("ExcelIsNotInstalled", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Exclude_Row() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Exclude_Row", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property execute_request_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("execute_request_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Exit_Small() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Exit_Small", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property export_as_image_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("export_as_image_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property export_as_xml_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("export_as_xml_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Export_to_msproject_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Export_to_msproject_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ExtendedFeatureMustApplyToAnEstimate() As String
            Get
                Return ResourceManager.GetString("ExtendedFeatureMustApplyToAnEstimate", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ExtendedFeaturesNeedAnEstimate() As String
            Get
                Return ResourceManager.GetString("ExtendedFeaturesNeedAnEstimate", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property eye() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("eye", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property eye2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("eye2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Field_Manager_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Field_Manager_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Field_Manager_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Field_Manager_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Field_Manager_Minute_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Field_Manager_Minute_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Field_Manager_Minute_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Field_Manager_Minute_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Field_Manager_WBS_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Field_Manager_WBS_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Field_Manager_WBS_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Field_Manager_WBS_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property FileBeingEditedNotAvailable() As String
            Get
                Return ResourceManager.GetString("FileBeingEditedNotAvailable", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property FileHasZeroBytes() As String
            Get
                Return ResourceManager.GetString("FileHasZeroBytes", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property fill_color_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("fill_color_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property filter_add_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("filter_add_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property filter_delete_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("filter_delete_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property find_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("find_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property FindAddInsForOtherFileFormats_Large() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FindAddInsForOtherFileFormats_Large", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property fingerprint() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("fingerprint", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property first_page_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("first_page_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Flake_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Flake_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Fleche_Vecteur() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Fleche_Vecteur", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property folder_add_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("folder_add_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property folder_open_32x32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("folder_open_32x32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property folder_remove_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("folder_remove_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property font_add() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("font_add", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property font_color() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("font_color", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property font_delete() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("font_delete", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property FontGroupSmall() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FontGroupSmall", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ForEducationOnly() As String
            Get
                Return ResourceManager.GetString("ForEducationOnly", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property format_cells_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("format_cells_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property freeze_left_column_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("freeze_left_column_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property freeze_panes_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("freeze_panes_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property freeze_panes_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("freeze_panes_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property freeze_panes_321() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("freeze_panes_321", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property freeze_panes_322() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("freeze_panes_322", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property freeze_top_rows_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("freeze_top_rows_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property FreezePanes() As String
            Get
                Return ResourceManager.GetString("FreezePanes", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property FunctionHasBeenLocked() As String
            Get
                Return ResourceManager.GetString("FunctionHasBeenLocked", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property FunctionIsLocked() As String
            Get
                Return ResourceManager.GetString("FunctionIsLocked", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property general_settings_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("general_settings_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property gestion_des_devis_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("gestion_des_devis_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property gestion_des_devis_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("gestion_des_devis_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property grand_a_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("grand_a_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property grid_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("grid_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property grid_161() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("grid_161", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property groupe_128() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("groupe_128", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property groupe_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("groupe_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property groupe_actualiser_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("groupe_actualiser_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property grpDBlocal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("grpDBlocal", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property grpDBsql() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("grpDBsql", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property HelpButton() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HelpButton", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property HelpPageContactUs() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HelpPageContactUs", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property HelpPageHelp() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("HelpPageHelp", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ID_EDIT_CLEAR_SMALL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ID_EDIT_CLEAR_SMALL", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ID_EDIT_COPY_SMALL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ID_EDIT_COPY_SMALL", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ID_EDIT_CUT_SMALL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ID_EDIT_CUT_SMALL", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ID_EDIT_FIND_BIG() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ID_EDIT_FIND_BIG", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ID_EDIT_GOTO_SMALL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ID_EDIT_GOTO_SMALL", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ID_EDIT_PASTE_BIG() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ID_EDIT_PASTE_BIG", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ID_EDIT_REPLACE_SMALL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ID_EDIT_REPLACE_SMALL", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ID_EDIT_SELECT_SMALL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ID_EDIT_SELECT_SMALL", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ID_PARAGRAPH_ALIGN_CENTER() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ID_PARAGRAPH_ALIGN_CENTER", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ID_PARAGRAPH_ALIGN_JUSTIFY() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ID_PARAGRAPH_ALIGN_JUSTIFY", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ID_PARAGRAPH_ALIGN_LEFT() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ID_PARAGRAPH_ALIGN_LEFT", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ID_PARAGRAPH_ALIGN_RIGHT() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ID_PARAGRAPH_ALIGN_RIGHT", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property IllegalControlsChecked() As String
            Get
                Return ResourceManager.GetString("IllegalControlsChecked", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IllegalControlsCheckedTitle() As String
            Get
                Return ResourceManager.GetString("IllegalControlsCheckedTitle", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property implanter_auto_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("implanter_auto_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property implanter_auto_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("implanter_auto_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Include_Row() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Include_Row", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property inscrire_variable_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("inscrire_variable_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property inser_un_article_virtuel_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("inser_un_article_virtuel_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property inserer_ligne_bas_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("inserer_ligne_bas_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property inserer_ligne_haut_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("inserer_ligne_haut_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property insert_column_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("insert_column_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property insert_table_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("insert_table_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property InsideControlWrongControl() As String
            Get
                Return ResourceManager.GetString("InsideControlWrongControl", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InstallOfficialAndBeta() As String
            Get
                Return ResourceManager.GetString("InstallOfficialAndBeta", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InstallUpdatesManually() As String
            Get
                Return ResourceManager.GetString("InstallUpdatesManually", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IntegrityAltered() As String
            Get
                Return ResourceManager.GetString("IntegrityAltered", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Italic() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Italic", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property KSGanttIcon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("KSGanttIcon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property language_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("language_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property language_de_requete_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("language_de_requete_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property language_de_requete_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("language_de_requete_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property LblVersion() As String
            Get
                Return ResourceManager.GetString("LblVersion", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Legrand1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Legrand1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Letter_A_violet_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_A_violet_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Letter_B_violet_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_B_violet_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Letter_C_violet_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_C_violet_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Letter_D_violet_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_D_violet_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Letter_E_violet_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_E_violet_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Letter_F_violet_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_F_violet_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Letter_G_violet_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_G_violet_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Letter_H_violet_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_H_violet_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Letter_I_violet_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_I_violet_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Letter_J_violet_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_J_violet_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Letter_K_violet_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_K_violet_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Letter_L_violet_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_L_violet_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Letter_M_violet_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_M_violet_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Letter_N_violet_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_N_violet_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Letter_O_violet_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_O_violet_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Letter_P_violet_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_P_violet_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Letter_Q_violet_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_Q_violet_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Letter_R_violet_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_R_violet_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Letter_S_violet_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_S_violet_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Letter_T_violet_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_T_violet_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Letter_U_violet_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_U_violet_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Letter_V_violet_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_V_violet_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Letter_W_violet_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_W_violet_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Letter_X_violet_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_X_violet_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Letter_Y_violet_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_Y_violet_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Letter_Z_violet_icon() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Letter_Z_violet_icon", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property library_more_functions_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("library_more_functions_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property library_more_functions_32x32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("library_more_functions_32x32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property LicenseCode() As String
            Get
                Return ResourceManager.GetString("LicenseCode", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property LicenseEditUserInfo() As String
            Get
                Return ResourceManager.GetString("LicenseEditUserInfo", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property LicenseID() As String
            Get
                Return ResourceManager.GetString("LicenseID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property LicenseRecordUserInfo() As String
            Get
                Return ResourceManager.GetString("LicenseRecordUserInfo", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property lien_automatique_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("lien_automatique_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property lien_automatique_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("lien_automatique_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ligne_entete_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ligne_entete_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ligne_entete_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ligne_entete_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ligne_entete_321() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ligne_entete_321", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property LimiteDatePassed() As String
            Get
                Return ResourceManager.GetString("LimiteDatePassed", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property link() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("link", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Load_Mapping() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Load_Mapping", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property load_mapping_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("load_mapping_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property load_mapping_161() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("load_mapping_161", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property load_mapping_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("load_mapping_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property load_overhead_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("load_overhead_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Load_Settings() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Load_Settings", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property load_settings_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("load_settings_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property LoanForTestOnly() As String
            Get
                Return ResourceManager.GetString("LoanForTestOnly", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property LocalLicense() As String
            Get
                Return ResourceManager.GetString("LocalLicense", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property locker_closeed_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("locker_closeed_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property locker_open_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("locker_open_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property LockFileForParent() As String
            Get
                Return ResourceManager.GetString("LockFileForParent", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property logo_conversion_16ico() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("logo_conversion_16ico", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property logo_gestion_16ico() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("logo_gestion_16ico", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property logo_lorsatro_devis_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("logo_lorsatro_devis_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property logo_lorsatro_devis_16_true() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("logo_lorsatro_devis_16_true", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property logo_lorsatro_devis_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("logo_lorsatro_devis_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property logogrp() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("logogrp", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property logoqdb() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("logoqdb", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property logoqdv() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("logoqdv", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property macros_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("macros_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property macros_161() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("macros_161", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property macros_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("macros_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property macros_run_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("macros_run_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property manage_name_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("manage_name_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property map() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("map", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property MapColumn() As String
            Get
                Return ResourceManager.GetString("MapColumn", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property MapColumnToArticles() As String
            Get
                Return ResourceManager.GetString("MapColumnToArticles", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property MapColumnToMinutes() As String
            Get
                Return ResourceManager.GetString("MapColumnToMinutes", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property MapColumntoSet() As String
            Get
                Return ResourceManager.GetString("MapColumntoSet", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property MapColumnToWBS() As String
            Get
                Return ResourceManager.GetString("MapColumnToWBS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property mapping_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("mapping_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property mask() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("mask", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property MaxDurationForTokens() As String
            Get
                Return ResourceManager.GetString("MaxDurationForTokens", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property meeting_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("meeting_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property merge_across() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("merge_across", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property merge_and_center() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("merge_and_center", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property merge_cells() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("merge_cells", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property merge_cells_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("merge_cells_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property miscelaneus() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("miscelaneus", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property MissingRegistrationData() As String
            Get
                Return ResourceManager.GetString("MissingRegistrationData", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property MoreThan2Hours() As String
            Get
                Return ResourceManager.GetString("MoreThan2Hours", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property MoreThan5Codes() As String
            Get
                Return ResourceManager.GetString("MoreThan5Codes", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Move_Selected_Column_Left_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Move_Selected_Column_Left_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Move_Selected_Column_Right_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Move_Selected_Column_Right_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property MustBeAdminToSaveSettings() As String
            Get
                Return ResourceManager.GetString("MustBeAdminToSaveSettings", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property MustHaveAdminRightsCitrix() As String
            Get
                Return ResourceManager.GetString("MustHaveAdminRightsCitrix", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property MustRegister1() As String
            Get
                Return ResourceManager.GetString("MustRegister1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property MustRegister2() As String
            Get
                Return ResourceManager.GetString("MustRegister2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property NeedMoreData() As String
            Get
                Return ResourceManager.GetString("NeedMoreData", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property NeverUpdate() As String
            Get
                Return ResourceManager.GetString("NeverUpdate", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property new_32x32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("new_32x32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property new_technical_document_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("new_technical_document_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property next_blue() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("next_blue", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property next_pages_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("next_pages_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property NoCorp() As String
            Get
                Return ResourceManager.GetString("NoCorp", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property NoCorporate() As String
            Get
                Return ResourceManager.GetString("NoCorporate", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property NoCredentialsFromServer() As String
            Get
                Return ResourceManager.GetString("NoCredentialsFromServer", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property nombre_regle_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("nombre_regle_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property nombre_regle_161() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("nombre_regle_161", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property nombre_regle_162() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("nombre_regle_162", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property None() As String
            Get
                Return ResourceManager.GetString("None", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property NoRestriction() As String
            Get
                Return ResourceManager.GetString("NoRestriction", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property NotAnAdmin() As String
            Get
                Return ResourceManager.GetString("NotAnAdmin", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property NotAnEstimate() As String
            Get
                Return ResourceManager.GetString("NotAnEstimate", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property NotCorrectlyInstalled() As String
            Get
                Return ResourceManager.GetString("NotCorrectlyInstalled", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property NoTimeLimit() As String
            Get
                Return ResourceManager.GetString("NoTimeLimit", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property NoToken() As String
            Get
                Return ResourceManager.GetString("NoToken", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property NotRegistered() As String
            Get
                Return ResourceManager.GetString("NotRegistered", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property NoValidLicense() As String
            Get
                Return ResourceManager.GetString("NoValidLicense", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property numbering_rules_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("numbering_rules_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property numbers_all_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("numbers_all_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property numbers_all_161() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("numbers_all_161", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Office2010Black() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Office2010Black", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Office2010Black1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Office2010Black1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Office2010BlackProgressBar() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Office2010BlackProgressBar", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Office2010Blue() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Office2010Blue", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Office2010Blue1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Office2010Blue1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Office2010BlueProgressBar() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Office2010BlueProgressBar", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Office2010Silver() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Office2010Silver", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Office2010Silver1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Office2010Silver1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Office2010SilverProgressBar() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Office2010SilverProgressBar", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Office2010TPProgressBar() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Office2010TPProgressBar", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Office2013Azure16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Office2013Azure16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Office2013Green16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Office2013Green16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Office2013Orange16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Office2013Orange16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Office2013Red16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Office2013Red16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property OfficeMondo2010TPBlackBackground() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("OfficeMondo2010TPBlackBackground", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property OfficeMondo2010TPBlueBackground() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("OfficeMondo2010TPBlueBackground", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property OfficeMondo2010TPSilverBackground() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("OfficeMondo2010TPSilverBackground", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property OnceCorporateDeleted() As String
            Get
                Return ResourceManager.GetString("OnceCorporateDeleted", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property OnlyOfficialUpdates() As String
            Get
                Return ResourceManager.GetString("OnlyOfficialUpdates", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property open_discount_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("open_discount_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property open_office_return_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("open_office_return_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Open_Small() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Open_Small", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property option_pages_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("option_pages_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property order_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("order_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property OverallNumberOfTokens() As String
            Get
                Return ResourceManager.GetString("OverallNumberOfTokens", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property page_break_32x32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("page_break_32x32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property paint_can() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("paint_can", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property partager_un_devis_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("partager_un_devis_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property partager_un_devis_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("partager_un_devis_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Partner_Application_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Partner_Application_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Partner_Application_32x32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Partner_Application_32x32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property PasswordIsIgnored() As String
            Get
                Return ResourceManager.GetString("PasswordIsIgnored", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PasswordsMismatch() As String
            Get
                Return ResourceManager.GetString("PasswordsMismatch", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property paste_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("paste_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Paste_Column_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Paste_Column_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Paste_Column_161() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Paste_Column_161", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property paste_rows_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("paste_rows_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property paste_variable_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("paste_variable_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property PasteSmall() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PasteSmall", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property pdficon16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("pdficon16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property pdficon32x32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("pdficon32x32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property PerUserLicRemoved() As String
            Get
                Return ResourceManager.GetString("PerUserLicRemoved", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property petit_a_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("petit_a_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property PlayProgress() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("PlayProgress", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property PleaseCloseQDV() As String
            Get
                Return ResourceManager.GetString("PleaseCloseQDV", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PleaseEnterYourData() As String
            Get
                Return ResourceManager.GetString("PleaseEnterYourData", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PleaseImportOne() As String
            Get
                Return ResourceManager.GetString("PleaseImportOne", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PleasePreviewYourPage() As String
            Get
                Return ResourceManager.GetString("PleasePreviewYourPage", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PleaseReinstall() As String
            Get
                Return ResourceManager.GetString("PleaseReinstall", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PleaseSaveUnderWord() As String
            Get
                Return ResourceManager.GetString("PleaseSaveUnderWord", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PleaseSelectPrinter() As String
            Get
                Return ResourceManager.GetString("PleaseSelectPrinter", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property policesdespostes_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("policesdespostes_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property pourcentage_avancement_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("pourcentage_avancement_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property preferences() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("preferences", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property PreparePrintWait() As String
            Get
                Return ResourceManager.GetString("PreparePrintWait", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PreparePrintWait1() As String
            Get
                Return ResourceManager.GetString("PreparePrintWait1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PreventNonAdminsCode() As String
            Get
                Return ResourceManager.GetString("PreventNonAdminsCode", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PreviewYourPage() As String
            Get
                Return ResourceManager.GetString("PreviewYourPage", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property print_options_32x32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("print_options_32x32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property print_preview_32x32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("print_preview_32x32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property printer_32x32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("printer_32x32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ProgrammingAllowed() As String
            Get
                Return ResourceManager.GetString("ProgrammingAllowed", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property QDV_4_BackstageView() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("QDV_4_BackstageView", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property QDVwillBeForciblyclosed() As String
            Get
                Return ResourceManager.GetString("QDVwillBeForciblyclosed", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property QDVWillBeUpdated() As String
            Get
                Return ResourceManager.GetString("QDVWillBeUpdated", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Rapsodie() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Rapsodie", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property reach_parentask_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("reach_parentask_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property reach_parentask_161() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("reach_parentask_161", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property recalculer_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("recalculer_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property recalculer_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("recalculer_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property recalculer_prix_de_vente_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("recalculer_prix_de_vente_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property recalculer_prix_de_vente_321() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("recalculer_prix_de_vente_321", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property recapitulatifs_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("recapitulatifs_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property recapitulatifs_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("recapitulatifs_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property RecentColors() As String
            Get
                Return ResourceManager.GetString("RecentColors", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property recherche_ouvrage_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("recherche_ouvrage_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property rechercher_Article_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("rechercher_Article_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property rechercher_Article_161() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("rechercher_Article_161", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property rechercher_les_anomalies_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("rechercher_les_anomalies_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property RecordMacro() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RecordMacro", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property redo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("redo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Refresh() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Refresh", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Refresh_Red() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Refresh_Red", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Refresh_White() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Refresh_White", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Refresh32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Refresh32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property RegistrationRequired() As String
            Get
                Return ResourceManager.GetString("RegistrationRequired", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property remove_column_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("remove_column_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property remove_filter_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("remove_filter_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property remove_table_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("remove_table_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property repaint() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("repaint", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property RestartForChanges() As String
            Get
                Return ResourceManager.GetString("RestartForChanges", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RestrictedLicense() As String
            Get
                Return ResourceManager.GetString("RestrictedLicense", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property RestrictionsUnderCitrix() As String
            Get
                Return ResourceManager.GetString("RestrictionsUnderCitrix", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property REXEL() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("REXEL", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property rompre_lien_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("rompre_lien_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property row_height_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("row_height_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property RunAsAdminAndRetry() As String
            Get
                Return ResourceManager.GetString("RunAsAdminAndRetry", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property safe() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("safe", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property save___close_32x32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("save___close_32x32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Save_Large() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Save_Large", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Save_Mapping() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Save_Mapping", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property save_mapping_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("save_mapping_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property save_mapping_161() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("save_mapping_161", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property save_mapping_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("save_mapping_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property save_mapping_321() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("save_mapping_321", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Save_Settings() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Save_Settings", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Save_Small() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Save_Small", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property SaveAs_Large() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SaveAs_Large", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property SaveAs_Small() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SaveAs_Small", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property scenarii_sur_quanttites_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("scenarii_sur_quanttites_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property scenariiesurequanttites_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("scenariiesurequanttites_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property scheduling_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("scheduling_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property scheduling_16x161() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("scheduling_16x161", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property SchneiderElectric() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SchneiderElectric", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property seet_remote_sites() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("seet_remote_sites", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Select_Sheets() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Select_Sheets", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Select_Template() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Select_Template", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property selection() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("selection", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property ServerAddressIsForCurrentUserOnly() As String
            Get
                Return ResourceManager.GetString("ServerAddressIsForCurrentUserOnly", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ServerAddressIsOK() As String
            Get
                Return ResourceManager.GetString("ServerAddressIsOK", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ServerAddressIsOK2() As String
            Get
                Return ResourceManager.GetString("ServerAddressIsOK2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ServerAddressLockedByAdmin() As String
            Get
                Return ResourceManager.GetString("ServerAddressLockedByAdmin", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ServerAddressValidForCurrentUser() As String
            Get
                Return ResourceManager.GetString("ServerAddressValidForCurrentUser", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ServerCode() As String
            Get
                Return ResourceManager.GetString("ServerCode", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ServerDateTimeUTC() As String
            Get
                Return ResourceManager.GetString("ServerDateTimeUTC", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ServerDisallowBorrowing() As String
            Get
                Return ResourceManager.GetString("ServerDisallowBorrowing", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ServerID() As String
            Get
                Return ResourceManager.GetString("ServerID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ServerProhibitsBorrowing() As String
            Get
                Return ResourceManager.GetString("ServerProhibitsBorrowing", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ServerScanPeriod() As String
            Get
                Return ResourceManager.GetString("ServerScanPeriod", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property set_rebote_contexxt_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("set_rebote_contexxt_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Set_Selected_Column_Width_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Set_Selected_Column_Width_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Set_Selected_Column_Width_161() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Set_Selected_Column_Width_161", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property SetNumberingValue_Small() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SetNumberingValue_Small", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property settings_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("settings_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property settings_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("settings_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property SettingsLocked() As String
            Get
                Return ResourceManager.GetString("SettingsLocked", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SettingsSavedForAllUsers() As String
            Get
                Return ResourceManager.GetString("SettingsSavedForAllUsers", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SettingsSavedForCurrentUser() As String
            Get
                Return ResourceManager.GetString("SettingsSavedForCurrentUser", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property show_hide_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("show_hide_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property show_technical_document_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("show_technical_document_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property show_technical_document_161() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("show_technical_document_161", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property show_technical_document_162() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("show_technical_document_162", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property spacing_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("spacing_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Spigao2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Spigao2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property split_cells_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("split_cells_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property SplitterBackstageView() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SplitterBackstageView", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property stabilo_blanc_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stabilo_blanc_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property stabilo_bleu_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stabilo_bleu_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property stabilo_jaune_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stabilo_jaune_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property stabilo_orange_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stabilo_orange_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property stabilo_rose_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stabilo_rose_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property stabilo_rouge_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stabilo_rouge_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property stabilo_vert_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stabilo_vert_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property stabilo_violet_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stabilo_violet_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property StandardColors() As String
            Get
                Return ResourceManager.GetString("StandardColors", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property star_add2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("star_add2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property star_delete4() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("star_delete4", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property staradd2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("staradd2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property STATUS_Ready() As String
            Get
                Return ResourceManager.GetString("STATUS_Ready", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property stock_group_cells() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stock_group_cells", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property stock_id() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stock_id", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property stock_id_P() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("stock_id_P", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property strikethrough() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("strikethrough", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property String1() As String
            Get
                Return ResourceManager.GetString("String1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property structure_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("structure_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property Successful() As String
            Get
                Return ResourceManager.GetString("Successful", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property suivi_de_chantier_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("suivi_de_chantier_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property suivi_de_chantier_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("suivi_de_chantier_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property supprimer_article_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("supprimer_article_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property supprimer_article_161() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("supprimer_article_161", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property supprimer_des_lignes() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("supprimer_des_lignes", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property supprimer_feuille_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("supprimer_feuille_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property supprimer_liens_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("supprimer_liens_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property supprimer_ouvrage_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("supprimer_ouvrage_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property supprimer_ouvrage_161() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("supprimer_ouvrage_161", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property supprimer_poste_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("supprimer_poste_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property supprimer_poste_161() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("supprimer_poste_161", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property table_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("table_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property table_column_new_32x32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("table_column_new_32x32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property TableSmall() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TableSmall", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property target() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("target", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property target_arrow() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("target_arrow", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property target_exclamation() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("target_exclamation", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property task_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("task_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property text_align_centre_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("text_align_centre_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property TitleCannotGetIdentifier() As String
            Get
                Return ResourceManager.GetString("TitleCannotGetIdentifier", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property TitleNoCredentials() As String
            Get
                Return ResourceManager.GetString("TitleNoCredentials", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property TokenOnServer() As String
            Get
                Return ResourceManager.GetString("TokenOnServer", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property TokensThatCanBeBorrowed() As String
            Get
                Return ResourceManager.GetString("TokensThatCanBeBorrowed", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property TruePlanner_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TruePlanner_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property TruePlanner_small() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TruePlanner_small", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property UnblockCode() As String
            Get
                Return ResourceManager.GetString("UnblockCode", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Underline() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Underline", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property undo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("undo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property UnfreezePanes() As String
            Get
                Return ResourceManager.GetString("UnfreezePanes", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property UnlockFileForParent() As String
            Get
                Return ResourceManager.GetString("UnlockFileForParent", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property unmerge_cells() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("unmerge_cells", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property update_estimate_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("update_estimate_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property update_estimate_161() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("update_estimate_161", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property update_estimate_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("update_estimate_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property update_from_excel32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("update_from_excel32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property update_over_the_web_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("update_over_the_web_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property update_rows_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("update_rows_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property update_version_64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("update_version_64", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property UpdateFrom() As String
            Get
                Return ResourceManager.GetString("UpdateFrom", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property User_macro01_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("User_macro01_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property User_macro02_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("User_macro02_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property User_macro03_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("User_macro03_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property User_macro04_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("User_macro04_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property User_macro05_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("User_macro05_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property User_macro06_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("User_macro06_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property User_macro07_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("User_macro07_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property User_macro08_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("User_macro08_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property User_macro09_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("User_macro09_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property User_macro10_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("User_macro10_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property UserCompanyMissing() As String
            Get
                Return ResourceManager.GetString("UserCompanyMissing", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property UserEmailMissing() As String
            Get
                Return ResourceManager.GetString("UserEmailMissing", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property UserNameMissing() As String
            Get
                Return ResourceManager.GetString("UserNameMissing", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property users1_16x16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("users1_16x16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property UserTelephoneMissing() As String
            Get
                Return ResourceManager.GetString("UserTelephoneMissing", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property valider_article_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("valider_article_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property valider_article_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("valider_article_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property valider_convertir_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("valider_convertir_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property variable_globale_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("variable_globale_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property variables_globales_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("variables_globales_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property view_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("view_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property view_variable_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("view_variable_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property WantToContinueThisOption() As String
            Get
                Return ResourceManager.GetString("WantToContinueThisOption", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Warning() As String
            Get
                Return ResourceManager.GetString("Warning", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property whatsnew() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("whatsnew", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property WillDownloadOfficialAndBeta() As String
            Get
                Return ResourceManager.GetString("WillDownloadOfficialAndBeta", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property window_arrange_all_32x32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("window_arrange_all_32x32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property window_arrange_all_32x321() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("window_arrange_all_32x321", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property window_switch_windows_32x32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("window_switch_windows_32x32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property window_switch_windows_32x321() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("window_switch_windows_32x321", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property WontReceiveUpdateInfo() As String
            Get
                Return ResourceManager.GetString("WontReceiveUpdateInfo", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Word() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Word", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property word_crayon_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("word_crayon_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property word_crayon_croix_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("word_crayon_croix_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property word_glaçon_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("word_glaçon_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property word_tableur() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("word_tableur", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property WordNotInstalled() As String
            Get
                Return ResourceManager.GetString("WordNotInstalled", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property worksheet_optinons_32x32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("worksheet_optinons_32x32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property WrongAnswer() As String
            Get
                Return ResourceManager.GetString("WrongAnswer", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property WrongCode() As String
            Get
                Return ResourceManager.GetString("WrongCode", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property WrongControlForAfterControl() As String
            Get
                Return ResourceManager.GetString("WrongControlForAfterControl", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property WrongControlForInsideControl() As String
            Get
                Return ResourceManager.GetString("WrongControlForInsideControl", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property WrongPassword() As String
            Get
                Return ResourceManager.GetString("WrongPassword", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property XLPro3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("XLPro3", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property YourChangesAreLost() As String
            Get
                Return ResourceManager.GetString("YourChangesAreLost", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property YourComputerDateTimeUTC() As String
            Get
                Return ResourceManager.GetString("YourComputerDateTimeUTC", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property zoom_in() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("zoom_in", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property zoom_out() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("zoom_out", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend ReadOnly Property zoom_to_fit_16__3_() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("zoom_to_fit_16 (3)", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
