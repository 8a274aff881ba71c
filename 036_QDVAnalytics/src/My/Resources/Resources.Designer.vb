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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("QDVAnalytics.Resources", GetType(Resources).Assembly)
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

        Friend ReadOnly Property AccurateSellingPricesRequired() As String
            Get
                Return ResourceManager.GetString("AccurateSellingPricesRequired", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AddEstimateText() As String
            Get
                Return ResourceManager.GetString("AddEstimateText", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AddReportText() As String
            Get
                Return ResourceManager.GetString("AddReportText", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BlankDesignerWithMergedDS() As String
            Get
                Return ResourceManager.GetString("BlankDesignerWithMergedDS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BlankDesignerWithSelectedDS() As String
            Get
                Return ResourceManager.GetString("BlankDesignerWithSelectedDS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BranchDoesntExist() As String
            Get
                Return ResourceManager.GetString("BranchDoesntExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BuildAndDisplayReportText() As String
            Get
                Return ResourceManager.GetString("BuildAndDisplayReportText", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BuildDataSourceFor() As String
            Get
                Return ResourceManager.GetString("BuildDataSourceFor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BuildingActiveVersion() As String
            Get
                Return ResourceManager.GetString("BuildingActiveVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property BuildingVersion() As String
            Get
                Return ResourceManager.GetString("BuildingVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Cancel() As String
            Get
                Return ResourceManager.GetString("Cancel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCompute() As String
            Get
                Return ResourceManager.GetString("CannotCompute", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotComputeAllAndRefreh() As String
            Get
                Return ResourceManager.GetString("CannotComputeAllAndRefreh", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCopyCurrentDataSource() As String
            Get
                Return ResourceManager.GetString("CannotCopyCurrentDataSource", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotCopyFiles() As String
            Get
                Return ResourceManager.GetString("CannotCopyFiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotLoadReport() As String
            Get
                Return ResourceManager.GetString("CannotLoadReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotLoadReportTitle() As String
            Get
                Return ResourceManager.GetString("CannotLoadReportTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotMatchTaskIDs() As String
            Get
                Return ResourceManager.GetString("CannotMatchTaskIDs", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotMatchTaskIDsMessage() As String
            Get
                Return ResourceManager.GetString("CannotMatchTaskIDsMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotMatchTaskIDsMessage2() As String
            Get
                Return ResourceManager.GetString("CannotMatchTaskIDsMessage2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotMatchTaskIDsMessage3() As String
            Get
                Return ResourceManager.GetString("CannotMatchTaskIDsMessage3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotMergeDataSourceWithReport() As String
            Get
                Return ResourceManager.GetString("CannotMergeDataSourceWithReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotMergeDS() As String
            Get
                Return ResourceManager.GetString("CannotMergeDS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotReadNames() As String
            Get
                Return ResourceManager.GetString("CannotReadNames", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotReadNamesFromDS() As String
            Get
                Return ResourceManager.GetString("CannotReadNamesFromDS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CannotSetDataSource() As String
            Get
                Return ResourceManager.GetString("CannotSetDataSource", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CheckingAllNotRecommended() As String
            Get
                Return ResourceManager.GetString("CheckingAllNotRecommended", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CollapsedGroupsRequired() As String
            Get
                Return ResourceManager.GetString("CollapsedGroupsRequired", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ColumnsWereDeselected() As String
            Get
                Return ResourceManager.GetString("ColumnsWereDeselected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ColumnsWereSelected() As String
            Get
                Return ResourceManager.GetString("ColumnsWereSelected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ColumnWereSuccessfullySelected() As String
            Get
                Return ResourceManager.GetString("ColumnWereSuccessfullySelected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CreateBlankStimulsoft() As String
            Get
                Return ResourceManager.GetString("CreateBlankStimulsoft", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CreateStimulsoftOrExcel() As String
            Get
                Return ResourceManager.GetString("CreateStimulsoftOrExcel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CreateStimulsoftReport() As String
            Get
                Return ResourceManager.GetString("CreateStimulsoftReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CurrentActiveVersion() As String
            Get
                Return ResourceManager.GetString("CurrentActiveVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataDeselected() As String
            Get
                Return ResourceManager.GetString("DataDeselected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataSourceBuilt() As String
            Get
                Return ResourceManager.GetString("DataSourceBuilt", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataSourceContainsSellingPrices() As String
            Get
                Return ResourceManager.GetString("DataSourceContainsSellingPrices", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataSourceNeedsSellingPrices() As String
            Get
                Return ResourceManager.GetString("DataSourceNeedsSellingPrices", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataSourceWasBuilt() As String
            Get
                Return ResourceManager.GetString("DataSourceWasBuilt", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DeleteProfiles() As String
            Get
                Return ResourceManager.GetString("DeleteProfiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DSContainsReportOnlyFields() As String
            Get
                Return ResourceManager.GetString("DSContainsReportOnlyFields", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EditReport() As String
            Get
                Return ResourceManager.GetString("EditReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EditReportWithDS() As String
            Get
                Return ResourceManager.GetString("EditReportWithDS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EditReportWithMergedDS() As String
            Get
                Return ResourceManager.GetString("EditReportWithMergedDS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Encrypted() As String
            Get
                Return ResourceManager.GetString("Encrypted", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EnsureCollapsingGroupsOK() As String
            Get
                Return ResourceManager.GetString("EnsureCollapsingGroupsOK", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EnterTextToSearch() As String
            Get
                Return ResourceManager.GetString("EnterTextToSearch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorMergingVersion() As String
            Get
                Return ResourceManager.GetString("ErrorMergingVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorPostProcessing() As String
            Get
                Return ResourceManager.GetString("ErrorPostProcessing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorProcessingData() As String
            Get
                Return ResourceManager.GetString("ErrorProcessingData", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorReadingListOfFields() As String
            Get
                Return ResourceManager.GetString("ErrorReadingListOfFields", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorReadingReport() As String
            Get
                Return ResourceManager.GetString("ErrorReadingReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorSmall() As String
            Get
                Return ResourceManager.GetString("ErrorSmall", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorWhileComputing() As String
            Get
                Return ResourceManager.GetString("ErrorWhileComputing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ErrorWhileComputingReport() As String
            Get
                Return ResourceManager.GetString("ErrorWhileComputingReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Estimate() As String
            Get
                Return ResourceManager.GetString("Estimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EstimateAndID() As String
            Get
                Return ResourceManager.GetString("EstimateAndID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Excel() As String
            Get
                Return ResourceManager.GetString("Excel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExcelFilesFormat() As String
            Get
                Return ResourceManager.GetString("ExcelFilesFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExcelMacros() As String
            Get
                Return ResourceManager.GetString("ExcelMacros", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldsConfigurationFiles() As String
            Get
                Return ResourceManager.GetString("FieldsConfigurationFiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldsFromMinutes() As String
            Get
                Return ResourceManager.GetString("FieldsFromMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldsFromWBS() As String
            Get
                Return ResourceManager.GetString("FieldsFromWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FieldsWereDeselected() As String
            Get
                Return ResourceManager.GetString("FieldsWereDeselected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FilterEstimates() As String
            Get
                Return ResourceManager.GetString("FilterEstimates", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Generic() As String
            Get
                Return ResourceManager.GetString("Generic", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GettingVersionsAvailable() As String
            Get
                Return ResourceManager.GetString("GettingVersionsAvailable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GlobalVariables() As String
            Get
                Return ResourceManager.GetString("GlobalVariables", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InGlobalVariables() As String
            Get
                Return ResourceManager.GetString("InGlobalVariables", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InMinutes() As String
            Get
                Return ResourceManager.GetString("InMinutes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InvalidOrMissing() As String
            Get
                Return ResourceManager.GetString("InvalidOrMissing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InWBS() As String
            Get
                Return ResourceManager.GetString("InWBS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MakeSureContainsQDV() As String
            Get
                Return ResourceManager.GetString("MakeSureContainsQDV", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MergeAndOpenDS() As String
            Get
                Return ResourceManager.GetString("MergeAndOpenDS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MergeDSToSelectedReport() As String
            Get
                Return ResourceManager.GetString("MergeDSToSelectedReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MergingAllEstimates() As String
            Get
                Return ResourceManager.GetString("MergingAllEstimates", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MergingAllVersions() As String
            Get
                Return ResourceManager.GetString("MergingAllVersions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MightNeedSellingPrices() As String
            Get
                Return ResourceManager.GetString("MightNeedSellingPrices", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MissingColumn() As String
            Get
                Return ResourceManager.GetString("MissingColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MissingDataSource() As String
            Get
                Return ResourceManager.GetString("MissingDataSource", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MissingDataSourceTitle() As String
            Get
                Return ResourceManager.GetString("MissingDataSourceTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MissingFile() As String
            Get
                Return ResourceManager.GetString("MissingFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MissingFileTitle() As String
            Get
                Return ResourceManager.GetString("MissingFileTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MissingGlobalVariable() As String
            Get
                Return ResourceManager.GetString("MissingGlobalVariable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MissingQDVDatabase() As String
            Get
                Return ResourceManager.GetString("MissingQDVDatabase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MissingSheet() As String
            Get
                Return ResourceManager.GetString("MissingSheet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MustCheckSomeVersions() As String
            Get
                Return ResourceManager.GetString("MustCheckSomeVersions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MustCheckVersions() As String
            Get
                Return ResourceManager.GetString("MustCheckVersions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MustSelectAtLeastOneDS() As String
            Get
                Return ResourceManager.GetString("MustSelectAtLeastOneDS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MustSelectDSToBeRemoved() As String
            Get
                Return ResourceManager.GetString("MustSelectDSToBeRemoved", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MustSelectReportFirst() As String
            Get
                Return ResourceManager.GetString("MustSelectReportFirst", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MustSelectReportFirstTitle() As String
            Get
                Return ResourceManager.GetString("MustSelectReportFirstTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MustSelectSomeTasksFirst() As String
            Get
                Return ResourceManager.GetString("MustSelectSomeTasksFirst", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoMatchingBranch() As String
            Get
                Return ResourceManager.GetString("NoMatchingBranch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoSelectedDS() As String
            Get
                Return ResourceManager.GetString("NoSelectedDS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotAValidDSTitle() As String
            Get
                Return ResourceManager.GetString("NotAValidDSTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotAValidDSTitleOrNotAccessible() As String
            Get
                Return ResourceManager.GetString("NotAValidDSTitleOrNotAccessible", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NothingSelected() As String
            Get
                Return ResourceManager.GetString("NothingSelected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OneColumnMissingAtLeast() As String
            Get
                Return ResourceManager.GetString("OneColumnMissingAtLeast", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OpenBlankDesigner() As String
            Get
                Return ResourceManager.GetString("OpenBlankDesigner", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OpenDS() As String
            Get
                Return ResourceManager.GetString("OpenDS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PleaseSelectDS() As String
            Get
                Return ResourceManager.GetString("PleaseSelectDS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PleaseSelectReport() As String
            Get
                Return ResourceManager.GetString("PleaseSelectReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Progress() As String
            Get
                Return ResourceManager.GetString("Progress", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ProgressAndID() As String
            Get
                Return ResourceManager.GetString("ProgressAndID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RangesFromOverhead() As String
            Get
                Return ResourceManager.GetString("RangesFromOverhead", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Regular() As String
            Get
                Return ResourceManager.GetString("Regular", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RemoveAllDataSources() As String
            Get
                Return ResourceManager.GetString("RemoveAllDataSources", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RemoveAllDataSourcesTitle() As String
            Get
                Return ResourceManager.GetString("RemoveAllDataSourcesTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RemoveAllEstimates() As String
            Get
                Return ResourceManager.GetString("RemoveAllEstimates", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RemoveAllEstimatesTitle() As String
            Get
                Return ResourceManager.GetString("RemoveAllEstimatesTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RemoveAllReports() As String
            Get
                Return ResourceManager.GetString("RemoveAllReports", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RemoveAllReportsText() As String
            Get
                Return ResourceManager.GetString("RemoveAllReportsText", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RemoveAllReportsTitle() As String
            Get
                Return ResourceManager.GetString("RemoveAllReportsTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RemoveReportText() As String
            Get
                Return ResourceManager.GetString("RemoveReportText", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportRequireCollapsedGroupsAndDSDoesntHave() As String
            Get
                Return ResourceManager.GetString("ReportRequireCollapsedGroupsAndDSDoesntHave", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportRequireSPAndDSDoesntHave() As String
            Get
                Return ResourceManager.GetString("ReportRequireSPAndDSDoesntHave", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ReportTemplateFiles() As String
            Get
                Return ResourceManager.GetString("ReportTemplateFiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SaveDataSource() As String
            Get
                Return ResourceManager.GetString("SaveDataSource", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SaveFieldsConfiguration() As String
            Get
                Return ResourceManager.GetString("SaveFieldsConfiguration", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectAllAnyway() As String
            Get
                Return ResourceManager.GetString("SelectAllAnyway", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectAllRanges() As String
            Get
                Return ResourceManager.GetString("SelectAllRanges", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectDataSourceFile() As String
            Get
                Return ResourceManager.GetString("SelectDataSourceFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectedDSFileDoesntExist() As String
            Get
                Return ResourceManager.GetString("SelectedDSFileDoesntExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectedEstimateExists() As String
            Get
                Return ResourceManager.GetString("SelectedEstimateExists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectedEstimateExistsYet() As String
            Get
                Return ResourceManager.GetString("SelectedEstimateExistsYet", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectFieldsFromReport() As String
            Get
                Return ResourceManager.GetString("SelectFieldsFromReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectFileConfiguration() As String
            Get
                Return ResourceManager.GetString("SelectFileConfiguration", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectionSuccessful() As String
            Get
                Return ResourceManager.GetString("SelectionSuccessful", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectReport() As String
            Get
                Return ResourceManager.GetString("SelectReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectReportFirst() As String
            Get
                Return ResourceManager.GetString("SelectReportFirst", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SelectReportTemplateFiles() As String
            Get
                Return ResourceManager.GetString("SelectReportTemplateFiles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SellingPricesAreNotComputed() As String
            Get
                Return ResourceManager.GetString("SellingPricesAreNotComputed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SheetNotFoundInEstimate() As String
            Get
                Return ResourceManager.GetString("SheetNotFoundInEstimate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheDataSourceIsMissing() As String
            Get
                Return ResourceManager.GetString("TheDataSourceIsMissing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TheFileIsNotADataSource() As String
            Get
                Return ResourceManager.GetString("TheFileIsNotADataSource", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TooManyTaskIDs() As String
            Get
                Return ResourceManager.GetString("TooManyTaskIDs", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Type() As String
            Get
                Return ResourceManager.GetString("Type", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnableToReadFile() As String
            Get
                Return ResourceManager.GetString("UnableToReadFile", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Unknown() As String
            Get
                Return ResourceManager.GetString("Unknown", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property VariableAdded() As String
            Get
                Return ResourceManager.GetString("VariableAdded", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property VariableAddedSellingPrices() As String
            Get
                Return ResourceManager.GetString("VariableAddedSellingPrices", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Version() As String
            Get
                Return ResourceManager.GetString("Version", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property VersionDoesNotContainRequestedVariable() As String
            Get
                Return ResourceManager.GetString("VersionDoesNotContainRequestedVariable", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property VersionID() As String
            Get
                Return ResourceManager.GetString("VersionID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Versions() As String
            Get
                Return ResourceManager.GetString("Versions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ViewDSInSelectedReport() As String
            Get
                Return ResourceManager.GetString("ViewDSInSelectedReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ViewWithSampleData() As String
            Get
                Return ResourceManager.GetString("ViewWithSampleData", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WaitingMessage11() As String
            Get
                Return ResourceManager.GetString("WaitingMessage11", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WaitingMessage12() As String
            Get
                Return ResourceManager.GetString("WaitingMessage12", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WaitingMessage13() As String
            Get
                Return ResourceManager.GetString("WaitingMessage13", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WaitingMessage14() As String
            Get
                Return ResourceManager.GetString("WaitingMessage14", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WaitingMessage15() As String
            Get
                Return ResourceManager.GetString("WaitingMessage15", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WaitingMessage16() As String
            Get
                Return ResourceManager.GetString("WaitingMessage16", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WaitingMessage17() As String
            Get
                Return ResourceManager.GetString("WaitingMessage17", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WaitingMessage18() As String
            Get
                Return ResourceManager.GetString("WaitingMessage18", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WaitingMessage19() As String
            Get
                Return ResourceManager.GetString("WaitingMessage19", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WaitingMessage20() As String
            Get
                Return ResourceManager.GetString("WaitingMessage20", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WaitingMessage21() As String
            Get
                Return ResourceManager.GetString("WaitingMessage21", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WaitingMessage22() As String
            Get
                Return ResourceManager.GetString("WaitingMessage22", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WantToUseACopyOfReport() As String
            Get
                Return ResourceManager.GetString("WantToUseACopyOfReport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WarnForCollasedGroups() As String
            Get
                Return ResourceManager.GetString("WarnForCollasedGroups", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WarningGenuine() As String
            Get
                Return ResourceManager.GetString("WarningGenuine", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WordIgnore() As String
            Get
                Return ResourceManager.GetString("WordIgnore", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WordTake() As String
            Get
                Return ResourceManager.GetString("WordTake", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WordYes() As String
            Get
                Return ResourceManager.GetString("WordYes", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
