namespace ZenreNex.Properties {
    using System;
    
    
    /// <summary>
    ///   Classe de ressource fortement typée, destinée entre autres choses à la consultation des chaînes localisées.
    /// </summary>
    // Cette classe a été générée automatiquement par la classe StronglyTypedResourceBuilder
    // à l'aide d'un outil, tel que ResGen ou Visual Studio.
    // Pour ajouter ou supprimer un membre, modifiez votre fichier .ResX, puis réexécutez ResGen
    // avec l'option /str ou régénérez votre projet VS.
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Resources {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Resources() {
        }
        
        /// <summary>
        ///   Retourne l'instance ResourceManager mise en cache utilisée par cette classe.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("ZenreNex.Properties.Resources", typeof(Resources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Remplace la propriété CurrentUICulture du thread actuel pour toutes
        ///   les recherches de ressources à l'aide de cette classe de ressource fortement typée.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///   Recherche une ressource localisée de type System.Drawing.Bitmap.
        /// </summary>
        internal static System.Drawing.Bitmap AppMapping {
            get {
                object obj = ResourceManager.GetObject("AppMapping", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        /// <summary>
        ///   Recherche une ressource localisée de type System.Drawing.Bitmap.
        /// </summary>
        internal static System.Drawing.Bitmap AppRepartition {
            get {
                object obj = ResourceManager.GetObject("AppRepartition", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Error while building basic programs.
        /// </summary>
        internal static string ErrorBuildingAssembly {
            get {
                return ResourceManager.GetString("ErrorBuildingAssembly", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cannot determine the description column for custom mapping.
        /// </summary>
        internal static string ErrorCannotGuessDescription {
            get {
                return ResourceManager.GetString("ErrorCannotGuessDescription", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cannot determine the item column for the custom mapping.
        /// </summary>
        internal static string ErrorCannotGuessItem {
            get {
                return ResourceManager.GetString("ErrorCannotGuessItem", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cannot determine levels columns for custom mapping.
        /// </summary>
        internal static string ErrorCannotGuessLevels {
            get {
                return ResourceManager.GetString("ErrorCannotGuessLevels", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cannot place retrieved data in parameters sheet.
        /// </summary>
        internal static string ErrorCannotPlaceDataInParamSheet {
            get {
                return ResourceManager.GetString("ErrorCannotPlaceDataInParamSheet", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à File not found.
        /// </summary>
        internal static string ErrorFileNotFound {
            get {
                return ResourceManager.GetString("ErrorFileNotFound", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à The destination is established based on zones overlaping the sheet being duplicated. You cannot force the destination.
        /// </summary>
        internal static string ErrorGenerateWrongDestination {
            get {
                return ResourceManager.GetString("ErrorGenerateWrongDestination", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Worksheet name is already used elsewhere.
        ///Customer sheets are identified by their names.
        ///You need to change workbooks or worksheet name to differentiate previous data source..
        /// </summary>
        internal static string ErrorImportSameNameWorkbook {
            get {
                return ResourceManager.GetString("ErrorImportSameNameWorkbook", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Error occured while initializing interface..
        /// </summary>
        internal static string ErrorInitializingInterface {
            get {
                return ResourceManager.GetString("ErrorInitializingInterface", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Initializing Interface.
        /// </summary>
        internal static string ErrorInitializingInterfaceTitle {
            get {
                return ResourceManager.GetString("ErrorInitializingInterfaceTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à You must have a valid license to perform this operation..
        /// </summary>
        internal static string ErrorInvalidLicence {
            get {
                return ResourceManager.GetString("ErrorInvalidLicence", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Zone range is empty!
        ///The Mapping Range range is possibly empty or targets are not defined. 
        ///It is not possible to know where to put lines comming from the estimation.
        ///
        ///Standard columns for Repartition and resulting quantity are:
        /// Column A =&gt; The Repartition source column 
        /// Column B =&gt; The Repartition target column 
        /// Column C =&gt; The column receiving Zone value.
        /// .
        /// </summary>
        internal static string ErrorMappingZoneIsNotDefined {
            get {
                return ResourceManager.GetString("ErrorMappingZoneIsNotDefined", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à You cannot perform this operation. A zone must be currently select in Customer prepared mapping zone to continue..
        /// </summary>
        internal static string ErrorMustBeInCustomerMappingSheet {
            get {
                return ResourceManager.GetString("ErrorMustBeInCustomerMappingSheet", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à You cannot perform this operation. A zone must be currently select  to continue..
        /// </summary>
        internal static string ErrorMustBeInMappingZone {
            get {
                return ResourceManager.GetString("ErrorMustBeInMappingZone", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à &quot;You must generate a new customer mapping sheet&quot;.
        /// </summary>
        internal static string ErrorMustGenerateCustomerMapping {
            get {
                return ResourceManager.GetString("ErrorMustGenerateCustomerMapping", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à You cannot perform this operation. A resulting mapping must currently be select to continue..
        /// </summary>
        internal static string ErrorMustGenerateMapping {
            get {
                return ResourceManager.GetString("ErrorMustGenerateMapping", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à You must select within only one zone to continue..
        /// </summary>
        internal static string ErrorMustSelectInOnlyOneZone {
            get {
                return ResourceManager.GetString("ErrorMustSelectInOnlyOneZone", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à You must select an area in resulting mapping zone to continue..
        /// </summary>
        internal static string ErrorMustSelectInsideZone {
            get {
                return ResourceManager.GetString("ErrorMustSelectInsideZone", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à You cannot perform this operation. Header input row must be excluded.
        ///Select another area to continue.
        ///.
        /// </summary>
        internal static string ErrorMustSelectNotTheHeader {
            get {
                return ResourceManager.GetString("ErrorMustSelectNotTheHeader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à You must generate or select a resulting mapping to continue..
        /// </summary>
        internal static string ErrorMustSelectResultingMapping {
            get {
                return ResourceManager.GetString("ErrorMustSelectResultingMapping", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à You cannot use spaces in the worksheet name..
        /// </summary>
        internal static string ErrorNoSpaceInSheetsName {
            get {
                return ResourceManager.GetString("ErrorNoSpaceInSheetsName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Nothing selected..
        /// </summary>
        internal static string ErrorNothingSelected {
            get {
                return ResourceManager.GetString("ErrorNothingSelected", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à You cannot have a nested range definition..
        ///Only 1 level of definition is allowed:
        ///Such as:
        /// - a zone (sheet)
        /// - a mapping zone (Column A, B, C, D, E)
        /// - a situation zone (Column A, B, C, D and E)
        /// 
        ///Area to refresh: 
        ///{0}.
        /// </summary>
        internal static string ErrorOnlyOneTypeOfSource {
            get {
                return ResourceManager.GetString("ErrorOnlyOneTypeOfSource", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à A Zone (or collection of zone also named A Zone) must not be at the same time a Mapping Zone or a Situation Zone.
        ///.
        /// </summary>
        internal static string ErrorOnlyOneTypeOfSourceExtra {
            get {
                return ResourceManager.GetString("ErrorOnlyOneTypeOfSourceExtra", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à &quot;Error occured while opening file.&quot;.
        /// </summary>
        internal static string ErrorOpenFile {
            get {
                return ResourceManager.GetString("ErrorOpenFile", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à &quot;Path or name is not defined in relation.&quot;.
        /// </summary>
        internal static string ErrorOpenFileMustProvidePath {
            get {
                return ResourceManager.GetString("ErrorOpenFileMustProvidePath", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Opening File.
        /// </summary>
        internal static string ErrorOpenFileTitle {
            get {
                return ResourceManager.GetString("ErrorOpenFileTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à &quot;Error occured while opening file.&quot;.
        /// </summary>
        internal static string ErrorOpenFileWhenOpening {
            get {
                return ResourceManager.GetString("ErrorOpenFileWhenOpening", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à QDV interface must be initialized before using this..
        /// </summary>
        internal static string ErrorQDVInterfaceMustBeInitialized {
            get {
                return ResourceManager.GetString("ErrorQDVInterfaceMustBeInitialized", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à QDV Interface Initialize.
        /// </summary>
        internal static string ErrorQDVInterfaceTitle {
            get {
                return ResourceManager.GetString("ErrorQDVInterfaceTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Mapping not in compliance.
        /// </summary>
        internal static string ErrorQdvMappingIncorrect {
            get {
                return ResourceManager.GetString("ErrorQdvMappingIncorrect", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à There has been an error while refreshing {0}..
        /// </summary>
        internal static string ErrorRefreshingSource {
            get {
                return ResourceManager.GetString("ErrorRefreshingSource", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à &quot;You cannot perform this operation. Current sheet is protected!&quot;.
        /// </summary>
        internal static string ErrorSheetIsProtected {
            get {
                return ResourceManager.GetString("ErrorSheetIsProtected", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à &quot;You must provide a valid folder path and file name!&quot;.
        /// </summary>
        internal static string ErrorSourceAndTargetMustBeDefined {
            get {
                return ResourceManager.GetString("ErrorSourceAndTargetMustBeDefined", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Unable to unlink workbook {0}..
        /// </summary>
        internal static string ErrorUnableUnlinkEstimate {
            get {
                return ResourceManager.GetString("ErrorUnableUnlinkEstimate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Error while open the estimate file. This happens most likely because data file is open somewhere else or path is no longer available..
        /// </summary>
        internal static string ErrorWhileOpeningEstimate {
            get {
                return ResourceManager.GetString("ErrorWhileOpeningEstimate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Repartition area start always at 1st colomn (column A)..
        /// </summary>
        internal static string ErrorWrongAreaDefinition {
            get {
                return ResourceManager.GetString("ErrorWrongAreaDefinition", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à You must have a valid license to perform this operation..
        /// </summary>
        internal static string ErrorWrongLicence {
            get {
                return ResourceManager.GetString("ErrorWrongLicence", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à One or more zones that are used in this situation seem to come from a cloud source but the currently used cloud source has been removed or renamed..
        /// </summary>
        internal static string ErrorZoneComesFromCloud {
            get {
                return ResourceManager.GetString("ErrorZoneComesFromCloud", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à  Impacted zones: 
        ///{0}
        ///
        ///.
        /// </summary>
        internal static string ErrorZoneComesFromCloudExtra {
            get {
                return ResourceManager.GetString("ErrorZoneComesFromCloudExtra", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à A Zone name was found missing in definition or cannot determine a Zone name associated to the area being processed ..
        /// </summary>
        internal static string ErrorZoneHasMissingDefinition {
            get {
                return ResourceManager.GetString("ErrorZoneHasMissingDefinition", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Estimates (*.qdv)|*.qdv.
        /// </summary>
        internal static string FilterEstimates {
            get {
                return ResourceManager.GetString("FilterEstimates", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à &quot;Final&quot;.
        /// </summary>
        internal static string HeaderFinalColumn {
            get {
                return ResourceManager.GetString("HeaderFinalColumn", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une ressource localisée de type System.Drawing.Bitmap.
        /// </summary>
        internal static System.Drawing.Bitmap info_256 {
            get {
                object obj = ResourceManager.GetObject("info-256", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à &quot;Please choose a new estimate and then press refresh.&quot;.
        /// </summary>
        internal static string InfoChooseAndPressRefresh {
            get {
                return ResourceManager.GetString("InfoChooseAndPressRefresh", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à &quot;Source has been updated.&quot;.
        /// </summary>
        internal static string InfoTheSourceHasBeenUpdated {
            get {
                return ResourceManager.GetString("InfoTheSourceHasBeenUpdated", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à &quot;Initializing Interface...&quot;.
        /// </summary>
        internal static string InitializingInterface {
            get {
                return ResourceManager.GetString("InitializingInterface", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à &quot;Initialized.&quot;.
        /// </summary>
        internal static string InterfaceInitialized {
            get {
                return ResourceManager.GetString("InterfaceInitialized", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à &quot;Not initialized.&quot;.
        /// </summary>
        internal static string InterfaceNotInitialized {
            get {
                return ResourceManager.GetString("InterfaceNotInitialized", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une ressource localisée de type System.Drawing.Bitmap.
        /// </summary>
        internal static System.Drawing.Bitmap logo_lorsatro_devis_32 {
            get {
                object obj = ResourceManager.GetObject("logo_lorsatro_devis_32", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Mapping Manager.
        /// </summary>
        internal static string MenuLabel1 {
            get {
                return ResourceManager.GetString("MenuLabel1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Open file.
        /// </summary>
        internal static string MenuLabel2 {
            get {
                return ResourceManager.GetString("MenuLabel2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Refresh.
        /// </summary>
        internal static string MenuLabel3 {
            get {
                return ResourceManager.GetString("MenuLabel3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Show detail.
        /// </summary>
        internal static string MenuLabel4 {
            get {
                return ResourceManager.GetString("MenuLabel4", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Place Sources.
        /// </summary>
        internal static string MenuLabel5 {
            get {
                return ResourceManager.GetString("MenuLabel5", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Go to mapping table and generate your items and quantities mapping that will be used as a basis for future situations..
        /// </summary>
        internal static string MenuScreenTip1 {
            get {
                return ResourceManager.GetString("MenuScreenTip1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à You can select an estimate file from a local folder..
        /// </summary>
        internal static string MenuScreenTip2 {
            get {
                return ResourceManager.GetString("MenuScreenTip2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Retrieve and update your current situation usin the latest version of related estimate..
        /// </summary>
        internal static string MenuScreenTip3 {
            get {
                return ResourceManager.GetString("MenuScreenTip3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à If data coming from the estimate cannot be placed in proper area, the data will be placed where you current selection is..
        /// </summary>
        internal static string MenuToolTip5 {
            get {
                return ResourceManager.GetString("MenuToolTip5", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Opening estimate file.
        /// </summary>
        internal static string OpeningEstimate {
            get {
                return ResourceManager.GetString("OpeningEstimate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Column copy to delete.
        /// </summary>
        internal static string pgRepartColumnToDeleteDuringCopy {
            get {
                return ResourceManager.GetString("pgRepartColumnToDeleteDuringCopy", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à List of sheets to extract..
        /// </summary>
        internal static string pgRepartSheetToDuplicate {
            get {
                return ResourceManager.GetString("pgRepartSheetToDuplicate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Area Depth.
        /// </summary>
        internal static string PropertyGridDepthArea {
            get {
                return ResourceManager.GetString("PropertyGridDepthArea", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Column A description.
        /// </summary>
        internal static string PropertyGridDescription {
            get {
                return ResourceManager.GetString("PropertyGridDescription", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Description Area.
        /// </summary>
        internal static string PropertyGridDescriptionArea {
            get {
                return ResourceManager.GetString("PropertyGridDescriptionArea", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Item Areas.
        /// </summary>
        internal static string PropertyGridItemArea {
            get {
                return ResourceManager.GetString("PropertyGridItemArea", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Manual zone.
        /// </summary>
        internal static string PropertyGridManualZone {
            get {
                return ResourceManager.GetString("PropertyGridManualZone", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Value Areas.
        /// </summary>
        internal static string PropertyGridValueArea {
            get {
                return ResourceManager.GetString("PropertyGridValueArea", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Value format.
        /// </summary>
        internal static string PropertyGridValueFormat {
            get {
                return ResourceManager.GetString("PropertyGridValueFormat", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Workbooks names .
        /// </summary>
        internal static string PropertyGridWorkbooksName {
            get {
                return ResourceManager.GetString("PropertyGridWorkbooksName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Workbooks Path .
        /// </summary>
        internal static string PropertyGridWorkbooksPath {
            get {
                return ResourceManager.GetString("PropertyGridWorkbooksPath", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Worksheets Name.
        /// </summary>
        internal static string PropertyGridWorksheetsName {
            get {
                return ResourceManager.GetString("PropertyGridWorksheetsName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Are you sure ?.
        /// </summary>
        internal static string QuestionAreYouSureTitle {
            get {
                return ResourceManager.GetString("QuestionAreYouSureTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à You're going to unlink the file with options &apos;Do not keep values&apos;. Source values wont&apos; be available in your situation until you relink the file again, and you might loose your data.
        ///Continue anyway?.
        /// </summary>
        internal static string QuestionContinueWithoutSavingZones {
            get {
                return ResourceManager.GetString("QuestionContinueWithoutSavingZones", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à &quot;Do you want to replace data at the active cell position ?&quot;.
        /// </summary>
        internal static string QuestionPlaceSourceCurrentPosition {
            get {
                return ResourceManager.GetString("QuestionPlaceSourceCurrentPosition", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Are you sure you want to unlink the estimate?.
        /// </summary>
        internal static string QuestionUnlinkEstimate {
            get {
                return ResourceManager.GetString("QuestionUnlinkEstimate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à You&apos;re going to paste a new customer mapping sheet.&apos;New Customer mapping&apos; and &apos;Mapping Calc&apos; worksheets as well as {0} named range will be overwritten. Continue?.
        /// </summary>
        internal static string QuestionUseNewCustomerMapping {
            get {
                return ResourceManager.GetString("QuestionUseNewCustomerMapping", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à We need to use specific existing sheets in order to work with. &apos;{0}&apos; &apos;{1}&apos; &apos;{2}&apos;.
        ///
        ///Customer sheets are used to as new mapping columns for example.
        ///
        ///We expect an empty sheet. Or current selected sheet is non empty..
        /// </summary>
        internal static string QuestionUseThisNonEmptySheet {
            get {
                return ResourceManager.GetString("QuestionUseThisNonEmptySheet", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Additional information:
        ///
        /// This previously existing zone seems to not have a defined zone name. 
        ///
        /// This happens for example when a zone is create on an unnamed column ,or source hasn&apos;t been defined while generating the situation. 
        ///
        /// In these use cases, the software is not able to identify the zone name.
        ///
        /// Resulting situation will have the data of this zone as manual input zone..
        /// </summary>
        internal static string QuestionZoneWillBeManual {
            get {
                return ResourceManager.GetString("QuestionZoneWillBeManual", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à  Impacted zones:
        ///{0}
        ///
        ///.
        /// </summary>
        internal static string QuestionZoneWillBeManualExtra {
            get {
                return ResourceManager.GetString("QuestionZoneWillBeManualExtra", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une ressource localisée de type System.Drawing.Bitmap.
        /// </summary>
        internal static System.Drawing.Bitmap RepartModel_256 {
            get {
                object obj = ResourceManager.GetObject("RepartModel-256", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Show detail.
        /// </summary>
        internal static string ShowDetail {
            get {
                return ResourceManager.GetString("ShowDetail", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Mapping generation process is complete and has taken {0} to perform.
        ///Do you want to open verbose file of mapping generation process.
        ///
        ///Time spent to fetch and ready IFC data was of {1} ms.
        ///Time spent to ready mapping sheets for processing data was of {2} ms.
        ///Time spent to identify mapping data comming from Situation was of {3} ms.
        ///Time spent to consume data was of {4} ms.
        ///Time spent to place data in parameters sheet was of {5} ms.
        ///.
        /// </summary>
        internal static string StatusMappingGenerationTime {
            get {
                return ResourceManager.GetString("StatusMappingGenerationTime", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à {0} in process.
        ///IFC Debugger attachement is {1}.
        ///IFC Server uri:
        ///{2}/QdvJsonAPI/api.
        /// </summary>
        internal static string WithDebuggerAttached {
            get {
                return ResourceManager.GetString("WithDebuggerAttached", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Protect.
        /// </summary>
        internal static string XLProtect {
            get {
                return ResourceManager.GetString("XLProtect", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Unprotect.
        /// </summary>
        internal static string XLUnprotect {
            get {
                return ResourceManager.GetString("XLUnprotect", resourceCulture);
            }
        }
    }
}
