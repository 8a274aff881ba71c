namespace LorsaTro.Ui.Properties {
    using System;
    
    
    /// <summary>
    ///   Une classe de ressource fortement typée destinée, entre autres, à contrôler les chaînes localisées.
    /// </summary>
    // Cette classe a été générée automatiquement par la classe StronglyTypedResourceBuilder.
    // à l'aide d'un outil, tel que ResGen ou Visual Studio.
    // Pour ajouter ou supprimer un membre, modifiez votre fichier .ResX, puis réexécutez ResGen
    // avec l'option /str ou régénérez votre projet VS.
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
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
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("LorsaTro.Ui.Properties.Resources", typeof(Resources).Assembly);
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
        ///   Recherche une chaîne localisée semblable à Applying the scenario.
        /// </summary>
        internal static string ApplyingtheScenario {
            get {
                return ResourceManager.GetString("ApplyingtheScenario", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Excel.
        /// </summary>
        internal static string BIExcel {
            get {
                return ResourceManager.GetString("BIExcel", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Excel with macros.
        /// </summary>
        internal static string BIExcelWithMacros {
            get {
                return ResourceManager.GetString("BIExcelWithMacros", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Building reports for scenario.
        /// </summary>
        internal static string BuildingReportsForScenario {
            get {
                return ResourceManager.GetString("BuildingReportsForScenario", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cancelled by user.
        /// </summary>
        internal static string CancelledByUser {
            get {
                return ResourceManager.GetString("CancelledByUser", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cancelling....
        /// </summary>
        internal static string Cancelling {
            get {
                return ResourceManager.GetString("Cancelling", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cannot access target folder.
        /// </summary>
        internal static string CannotAccessTargetFolder {
            get {
                return ResourceManager.GetString("CannotAccessTargetFolder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cannot apply scenario.
        /// </summary>
        internal static string CannotApplyScenario {
            get {
                return ResourceManager.GetString("CannotApplyScenario", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cannot build the data source.
        /// </summary>
        internal static string CannotBuildDataSource {
            get {
                return ResourceManager.GetString("CannotBuildDataSource", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cannot build the data source.
        /// </summary>
        internal static string CannotBuildDS {
            get {
                return ResourceManager.GetString("CannotBuildDS", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cannot create the data source.
        /// </summary>
        internal static string CannotCreateDataSource {
            get {
                return ResourceManager.GetString("CannotCreateDataSource", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cannot create the output folder.
        /// </summary>
        internal static string CannotCreateOutputFolder {
            get {
                return ResourceManager.GetString("CannotCreateOutputFolder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cannot find report.
        /// </summary>
        internal static string CannotFindReport {
            get {
                return ResourceManager.GetString("CannotFindReport", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cannot find report.
        /// </summary>
        internal static string CannotFineReport {
            get {
                return ResourceManager.GetString("CannotFineReport", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cannot generate the file.
        /// </summary>
        internal static string CannotGenerateTheFile {
            get {
                return ResourceManager.GetString("CannotGenerateTheFile", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cannot get the list of fields.
        /// </summary>
        internal static string CannotGetListOfFields {
            get {
                return ResourceManager.GetString("CannotGetListOfFields", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cannot load the settings.
        /// </summary>
        internal static string CannotLoadSettings {
            get {
                return ResourceManager.GetString("CannotLoadSettings", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cannot merge with report.
        /// </summary>
        internal static string CannotMergeWithReport {
            get {
                return ResourceManager.GetString("CannotMergeWithReport", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cannot read the flags.
        /// </summary>
        internal static string CannotReadFlags {
            get {
                return ResourceManager.GetString("CannotReadFlags", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cannot read the settings.
        /// </summary>
        internal static string CannotReadSettings {
            get {
                return ResourceManager.GetString("CannotReadSettings", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cannot read the settings from file.
        /// </summary>
        internal static string CannotReadSettingsFromFile {
            get {
                return ResourceManager.GetString("CannotReadSettingsFromFile", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cannot record the settings.
        /// </summary>
        internal static string CannotRecordSettings {
            get {
                return ResourceManager.GetString("CannotRecordSettings", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cannot save report.
        /// </summary>
        internal static string CannotSaveReport {
            get {
                return ResourceManager.GetString("CannotSaveReport", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cannot save the settings.
        /// </summary>
        internal static string CannotSaveSettings {
            get {
                return ResourceManager.GetString("CannotSaveSettings", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cannot save the settings to file.
        /// </summary>
        internal static string CannotSaveSettingsTofile {
            get {
                return ResourceManager.GetString("CannotSaveSettingsTofile", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Cannot write in the target directory/folder.
        /// </summary>
        internal static string CannotWriteToTargetDirectory {
            get {
                return ResourceManager.GetString("CannotWriteToTargetDirectory", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Close.
        /// </summary>
        internal static string Close {
            get {
                return ResourceManager.GetString("Close", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Collecting fields.
        /// </summary>
        internal static string CollectingFields {
            get {
                return ResourceManager.GetString("CollectingFields", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Computed successfully.
        /// </summary>
        internal static string ComputedSuccessflly {
            get {
                return ResourceManager.GetString("ComputedSuccessflly", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Computing with scenario.
        /// </summary>
        internal static string ComputingWithScenario {
            get {
                return ResourceManager.GetString("ComputingWithScenario", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Continue with Excel?.
        /// </summary>
        internal static string ContinueWithXLSXs {
            get {
                return ResourceManager.GetString("ContinueWithXLSXs", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Creating output folder.
        /// </summary>
        internal static string CreatingOutputFolder {
            get {
                return ResourceManager.GetString("CreatingOutputFolder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Creation successful.
        /// </summary>
        internal static string CreationSuccessfull {
            get {
                return ResourceManager.GetString("CreationSuccessfull", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Data source successfully created.
        /// </summary>
        internal static string DataSourceSuccessfullyCreated {
            get {
                return ResourceManager.GetString("DataSourceSuccessfullyCreated", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Error while building report.
        /// </summary>
        internal static string ErrorAttemptingToDisplayReport {
            get {
                return ResourceManager.GetString("ErrorAttemptingToDisplayReport", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Error while computing with this data source.
        /// </summary>
        internal static string ErrorComputingWithDS {
            get {
                return ResourceManager.GetString("ErrorComputingWithDS", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Error while creating a PDF file.
        /// </summary>
        internal static string ErrorCreatingFromPDF {
            get {
                return ResourceManager.GetString("ErrorCreatingFromPDF", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Error when creating Excel file.
        /// </summary>
        internal static string ErrorCreatingFromXLSX {
            get {
                return ResourceManager.GetString("ErrorCreatingFromXLSX", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Error while creating the pdf.
        /// </summary>
        internal static string ErrorCreatingPDF {
            get {
                return ResourceManager.GetString("ErrorCreatingPDF", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Error while creating the Excel.
        /// </summary>
        internal static string ErrorCreatingXLSX {
            get {
                return ResourceManager.GetString("ErrorCreatingXLSX", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Error was raised when launching the process. 
        ///Please contact our team..
        /// </summary>
        internal static string ErrorInEvent {
            get {
                return ResourceManager.GetString("ErrorInEvent", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à An issue has been reported in the log. You might want to also contact our team..
        /// </summary>
        internal static string ErrorInEventCreateAnalyticReport {
            get {
                return ResourceManager.GetString("ErrorInEventCreateAnalyticReport", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à The application is unable to open the log file directly.
        ///Please open it manually here before sending it to your support team:
        ///
        ///.
        /// </summary>
        internal static string ErrorOpenLogFile {
            get {
                return ResourceManager.GetString("ErrorOpenLogFile", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Error while creating documents.
        /// </summary>
        internal static string ErrorWhileCreatingDocuments {
            get {
                return ResourceManager.GetString("ErrorWhileCreatingDocuments", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à The estimate contains only a report. It&apos;s not a valid estimate..
        /// </summary>
        internal static string EstimateContainsReportOnly {
            get {
                return ResourceManager.GetString("EstimateContainsReportOnly", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Select the destination directory or folder for quote {0}.
        /// </summary>
        internal static string FileDialog_SelectDestEstimate_Title {
            get {
                return ResourceManager.GetString("FileDialog_SelectDestEstimate_Title", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Quote files;*.dprj.
        /// </summary>
        internal static string FileDialog_SelectEstimate_Filter {
            get {
                return ResourceManager.GetString("FileDialog_SelectEstimate_Filter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Select the Quote to backup {0}.
        /// </summary>
        internal static string FileDialog_SelectSourceEstimate_Title {
            get {
                return ResourceManager.GetString("FileDialog_SelectSourceEstimate_Title", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Excel files|*.xlsx|PDF files|*.pdf.
        /// </summary>
        internal static string FilterFiles {
            get {
                return ResourceManager.GetString("FilterFiles", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à PDF files|*.pdf|Excel files|*.xlsx.
        /// </summary>
        internal static string FilterFiles2 {
            get {
                return ResourceManager.GetString("FilterFiles2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Global variable doesn&apos;t exist.
        /// </summary>
        internal static string GlobalVarDoesntExist {
            get {
                return ResourceManager.GetString("GlobalVarDoesntExist", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Initialization.....
        /// </summary>
        internal static string Initialization {
            get {
                return ResourceManager.GetString("Initialization", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Copying minutes.
        /// </summary>
        internal static string MergeEstimateCopyMinutes {
            get {
                return ResourceManager.GetString("MergeEstimateCopyMinutes", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Copying specific settings.
        /// </summary>
        internal static string MergeEstimateCopyOverheadMinutes {
            get {
                return ResourceManager.GetString("MergeEstimateCopyOverheadMinutes", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à No match found between sections&apos; names of both files. No data copying..
        /// </summary>
        internal static string MergeEstimateNoMatchedTasks {
            get {
                return ResourceManager.GetString("MergeEstimateNoMatchedTasks", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Copied overhead minutes.
        /// </summary>
        internal static string MergeEstimatesCopyOverheadMinutesCompleted {
            get {
                return ResourceManager.GetString("MergeEstimatesCopyOverheadMinutesCompleted", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Matched sections&apos; names are: 
        ///.
        /// </summary>
        internal static string MergeEstimatesMatchedTasks {
            get {
                return ResourceManager.GetString("MergeEstimatesMatchedTasks", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à All data has to be copied into the destination estimate.
        /// </summary>
        internal static string MergeEstimateWholeDestEstimate {
            get {
                return ResourceManager.GetString("MergeEstimateWholeDestEstimate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à All data has to be copied into the destination estimate.
        /// </summary>
        internal static string MergeEstimateWholeSourceEstimate {
            get {
                return ResourceManager.GetString("MergeEstimateWholeSourceEstimate", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Minutes field doesn&apos;t exist.
        /// </summary>
        internal static string MinutefielddoesntExist {
            get {
                return ResourceManager.GetString("MinutefielddoesntExist", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Named range not found.
        /// </summary>
        internal static string NamedRangeNotFound {
            get {
                return ResourceManager.GetString("NamedRangeNotFound", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Not able to compute.
        /// </summary>
        internal static string NotAbleToCompute {
            get {
                return ResourceManager.GetString("NotAbleToCompute", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à No valid Excel source in report.
        /// </summary>
        internal static string NoValidExcelSourceInReport {
            get {
                return ResourceManager.GetString("NoValidExcelSourceInReport", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Open output folder?.
        /// </summary>
        internal static string OpenOutputFolder {
            get {
                return ResourceManager.GetString("OpenOutputFolder", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Operation has been finished successfully. The diagram would represent the created report..
        /// </summary>
        internal static string OperationFinishedSuccessfully {
            get {
                return ResourceManager.GetString("OperationFinishedSuccessfully", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Output folder created.
        /// </summary>
        internal static string OutputFolderCreated {
            get {
                return ResourceManager.GetString("OutputFolderCreated", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Processing Scenario {0}.
        /// </summary>
        internal static string ProcessingScenario {
            get {
                return ResourceManager.GetString("ProcessingScenario", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Sorry, the ULTIMATE module is not available on this environment..
        /// </summary>
        internal static string PurchaseULTIMATE {
            get {
                return ResourceManager.GetString("PurchaseULTIMATE", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Environment BI|Scenario.
        /// </summary>
        internal static string QDVScenariosFilter {
            get {
                return ResourceManager.GetString("QDVScenariosFilter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Remove all from list?.
        /// </summary>
        internal static string RemoveAllFromList {
            get {
                return ResourceManager.GetString("RemoveAllFromList", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Remove all reports?.
        /// </summary>
        internal static string RemoveAllReports {
            get {
                return ResourceManager.GetString("RemoveAllReports", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Removing useless data source.
        /// </summary>
        internal static string RemovingUselessDataSource {
            get {
                return ResourceManager.GetString("RemovingUselessDataSource", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Report already exists on the drive..
        /// </summary>
        internal static string ReportalreadyExists {
            get {
                return ResourceManager.GetString("ReportalreadyExists", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Report cannot be accessed through the path..
        /// </summary>
        internal static string ReportCannotBeAccessed {
            get {
                return ResourceManager.GetString("ReportCannotBeAccessed", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Report already exists in the list..
        /// </summary>
        internal static string ReportExistsInTheList {
            get {
                return ResourceManager.GetString("ReportExistsInTheList", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à The selected Scenario {0} contains reports, this is fully supported..
        /// </summary>
        internal static string ReportsAreAvailable {
            get {
                return ResourceManager.GetString("ReportsAreAvailable", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Report having successfully been created..
        /// </summary>
        internal static string ReportSuccessfullyCreated {
            get {
                return ResourceManager.GetString("ReportSuccessfullyCreated", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Scenario applied successfully.
        /// </summary>
        internal static string ScenarioAppliedSuccessfully {
            get {
                return ResourceManager.GetString("ScenarioAppliedSuccessfully", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Scenario is not available.
        /// </summary>
        internal static string ScenarioNotAvailable {
            get {
                return ResourceManager.GetString("ScenarioNotAvailable", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Scenario not found.
        /// </summary>
        internal static string ScenarioNotFound {
            get {
                return ResourceManager.GetString("ScenarioNotFound", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Select one report.
        /// </summary>
        internal static string SelectOneReport {
            get {
                return ResourceManager.GetString("SelectOneReport", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Select one scenario.
        /// </summary>
        internal static string SelectOneScenario {
            get {
                return ResourceManager.GetString("SelectOneScenario", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Some errors were reported. These might cause some issues on the reports. 
        ///The application is unable to open the log file directly.
        ///Please open it manually here before sending it to your support team:.
        /// </summary>
        internal static string SomeErrorsReportedOpenLogFile {
            get {
                return ResourceManager.GetString("SomeErrorsReportedOpenLogFile", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Some figures are not consistent with... .
        /// </summary>
        internal static string SomefiguresWrong {
            get {
                return ResourceManager.GetString("SomefiguresWrong", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Target folder name is not valid.
        /// </summary>
        internal static string TargetFolderIsNotValid {
            get {
                return ResourceManager.GetString("TargetFolderIsNotValid", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à The process has terminated with errors..
        /// </summary>
        internal static string TerminatedWithErrors {
            get {
                return ResourceManager.GetString("TerminatedWithErrors", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à {0} field doesn&apos;t exist.
        /// </summary>
        internal static string WBSfielddoesntExist {
            get {
                return ResourceManager.GetString("WBSfielddoesntExist", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à File format is not supported. Please specify an Excel file (xlsx).
        /// </summary>
        internal static string WrongExtension {
            get {
                return ResourceManager.GetString("WrongExtension", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Recherche une chaîne localisée semblable à Excel files as PDFs.
        /// </summary>
        internal static string XLSXsAsPDFs {
            get {
                return ResourceManager.GetString("XLSXsAsPDFs", resourceCulture);
            }
        }
    }
}
