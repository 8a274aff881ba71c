' Reporting contract built around field lists. A caller can read the fields a report file needs,
' turn a field list into a data-source workbook, display a report from a data-source path, or
' merge several data sources into one returned path. The time-sheet methods add a sheet to a
' workbook the caller passes in.
Imports Ixdaza.CommonApi
Imports SpreadsheetGear

 
Public Interface IAnalyticReporting
    Function GetStimulsoftReportFields(reportPath As String) As IEnumerable(Of FieldForQdvFldConfigFile)

    Function GetExcelReportFields(reportPath As String) As IEnumerable(Of FieldForQdvFldConfigFile)

    ''' <summary>
    ''' When omitted, headBranchIdentifier falls back to a fixed 24-character identifier. Pass
    ''' another value to override it.
    ''' </summary>
    Function GetDataSource(fields As List(Of FieldForQdvFldConfigFile), groupsAreCollapsed As Boolean, Optional headBranchIdentifier As String = "001000000000000000000000", Optional displayProgressWindows As Boolean = False) As SpreadsheetGear.IWorkbook

    Sub DisplayStimulsoftReport(reportPath As String, dataSourcePath As String)

    Sub SetStimulsoftUserInterfaceLanguage(languageCode As String)

    Function GetStimulsoftReportOptions(reportPath As String) As ReportOptions

    Sub DisplayExcelReport(reportPath As String, dataSourcePath As String, Optional macroToExecute As String = Nothing)

    Function GetExcelReportOptions(reportPath As String) As ReportOptions

    ''' <summary>
    ''' groupsAreCollapsed is ByRef, so the call hands back a flag that can go straight to
    ''' GetDataSource together with the returned field list.
    ''' </summary>
    Function GetImageOfFieldsForDataSource(IxdazaFldConfigFilePath As String, ByRef groupsAreCollapsed As Boolean) As List(Of FieldForQdvFldConfigFile)

    Function MergeDataSources(dataSourcesPaths As IEnumerable(Of String), showWaitingForm As Boolean) As String

    Sub CreateNewTimeSheetAccordingToPlanner(workbook As IWorkbook, newSheetName As String, filteringFields As List(Of String), fieldToBreakdown As String,
                                             Optional fieldForCurve As String = "", Optional readCurveFromPlannerDataSheet As Boolean = True,
                                             Optional fieldInWbsDataForFiltering As String = "", Optional fieldInWbsDataRequiredValue As Object = Nothing)

    ''' <summary>
    ''' Takes the same parameters as the method above, plus a Granularity argument placed before the
    ''' optional ones.
    ''' </summary>
    Sub CreateNewTimeSheetAccordingToPlannerExtended(workbook As IWorkbook, newSheetName As String, filteringFields As List(Of String), fieldToBreakdown As String, Granularity As Granularity, Optional fieldForCurve As String = "", Optional readCurveFromPlannerDataSheet As Boolean = True,
                                         Optional fieldInWbsDataForFiltering As String = "", Optional fieldInWbsDataRequiredValue As Object = Nothing)

End Interface
