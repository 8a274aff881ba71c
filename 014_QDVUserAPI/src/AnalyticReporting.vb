' Wraps one estimate and one analytics version so that reports can be read, displayed and fed from
' a data source built out of that estimate. Most report and merge members pass straight through to
' the analytics helper created in the constructor, or to its shared members, and turn its error
' text or exceptions into a QdvApiException with a specific error ID.
' GetImageOfFieldsForDataSource and GetDataSource instead return Nothing and record the error
' through ErrorHandling. GetDataSource loads the WBS worksheet and the field catalogues on its
' first call and keeps them in fields, so later calls on the same instance reuse that state.
Imports System.Xml.Serialization
Imports System.IO
Imports Ixdaza.UserApi
Imports Ixdaza.CommonApi

''' <summary>
''' Provides functions related to reporting from Analytics
''' </summary>
<Obsolete("Use Qdv.UserApi.IAnalyticReporting instead.")>
Public Class AnalyticReporting
    Implements Ixdaza.UserApi.IAnalyticReporting

    ''' <summary>
    ''' Analytics version chosen at construction. Zero turns on the selling-price and report-only
    ''' handling in GetWBSWorkbookInDataSourceFormat and GetDataSource, and any value above zero
    ''' makes GetDataSource reuse existing selling prices.
    ''' </summary>
    Private _Version As Integer = 0

    ''' <summary>
    ''' Kept private so that every instance outside the class goes through the Friend constructor
    ''' and gets an estimate and an analytics helper.
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' Creates a data source related to a QDVEstimate
    ''' </summary>
    ''' <param name="Estimate">Estimate used to create data source</param>
    ''' <param name="Version">To set to 0, must come from QDVEstimate.GetAnalyticVersions()</param>
    Friend Sub New(Estimate As QDVEstimate, Version As Integer)
        ' The helper is bound to the estimate's CurrentEstimate as read here, so a later change of
        ' current estimate on the wrapper does not reach this instance.
        _Version = Version
        _Estimate = Estimate
        _QDAPIEstimate = _Estimate.CurrentEstimate
        _ClQDVAnalytics = New QDAPI.clQDVAnalytics(_QDAPIEstimate)
    End Sub

    ''' <summary>
    ''' Analytics helper that every instance-level member below uses, from PopulateWBS to
    ''' CreateDataSource.
    ''' </summary>
    Private _ClQDVAnalytics As QDAPI.clQDVAnalytics = Nothing

    Private _Estimate As QDVEstimate = Nothing
    ''' <summary>
    ''' The underlying estimate, used in GetDataSource to check whether selling prices might need
    ''' recomputing and to compute tasks for reports.
    ''' </summary>
    Private _QDAPIEstimate As QDAPI.Estimate = Nothing

    ''' <summary>
    ''' Get the workbook containing the wbs in data source format
    ''' </summary>
    Private Sub GetWBSWorkbookInDataSourceFormat()
        ' Sent to PopulateWBS with the narrow-format row index. Neither value is read again in
        ' this class.
        Dim OneRowMustBeInNarrowFormat As Boolean = False
        Dim RowInNarrow As Integer = Nothing

        ' Nothing else in this class assigns _wbsInDsFormat or _wbsWorkbookInDSFormat, so this
        ' call has to fill them. GetDataSource checks the workbook field to decide whether this
        ' loader must run again. The 24-character identifier passed here is the same value as the
        ' default head branch in GetDataSource.
        _ClQDVAnalytics.PopulateWBS("001000000000000000000000", _wbsInDsFormat, OneRowMustBeInNarrowFormat, _
                                    _wbsWorkbookInDSFormat, RowInNarrow, _Version, _InternalQuantityOfTheBranch, _MainBranchIsAnOption)
        ' Makes the WBS sheet the helper's selected worksheet before the field catalogues below
        ' are read from it.
        _ClQDVAnalytics.SelectedWorksheet = _wbsInDsFormat
        ' Background calculation is switched off so that the sheet stays fixed while fields are
        ' listed and the data source is read from it.
        _wbsInDsFormat.WorkbookSet.BackgroundCalculation = False

        'Construct list of available fields
        _AvailableFieldsInMinutes = _ClQDVAnalytics.GetAvailableFieldsInMinutes

        'Get list of available fields in estimate
        _ListOfAvailableFieldsInEstimate = _ClQDVAnalytics.GetAllAvailableFieldsInEstimate(_wbsInDsFormat.Workbook, _Version)

        'Get list of fields only applying to Global QDV
        If _Version = 0 Then
            ' Gathers the lowercased mnemonics of minute columns flagged as report-only. The list
            ' is only appended to, so it depends on this loader running once, which the Nothing
            ' check in GetDataSource ensures. For any version other than zero the list stays
            ' empty.
            For Each Cl As QDAPI.clQDVAnalytics.ColumnInfo In _AvailableFieldsInMinutes.Values
                If Cl.ReportOnlyField Then
                    _ColumnsForWhichAreReportOnly.Add(Cl.ColumnMnemonic.ToLower)
                End If
            Next

            'Figure out dependencies and selling price-dependent cols and vars
            Dim ListOfPossibleSellingPriceDependentVars As List(Of String) = _ClQDVAnalytics.GetMinuteFieldsDependingOnCalcSellingProcess()
            ' Combines the estimate's field catalogue with the minute fields that depend on the
            ' selling-price calculation. The result is then searched with lowercased prefixed keys
            ' such as "{wbs}cost", so a field is only flagged if it appears in the list in that
            ' form.
            _SellingPriceDependentVarsAndCols = QDAPI.clQDVAnalytics.ListToPredictTheUseOfSellingPrices(_ListOfAvailableFieldsInEstimate, _
                                                                                                        ListOfPossibleSellingPriceDependentVars)
        End If

        'Get valid named ranges in overhead section
        _NamedRangesInOverhead = _ClQDVAnalytics.GetValidNamedRangesInOverhead(_Version)

    End Sub

    ''' <summary>
    ''' Every named range in the overhead section that the helper reports as valid. Each entry
    ''' carries its sheet name, so GetDataSource can select ranges by sheet.
    ''' </summary>
    Private _NamedRangesInOverhead As List(Of QDAPI.clQDVAnalytics.OverheadNamedRange) = Nothing
    Private _AvailableFieldsInMinutes As Dictionary(Of String, QDAPI.clQDVAnalytics.ColumnInfo) = Nothing
    Private _ColumnsForWhichAreReportOnly As New List(Of String)
    ''' <summary>
    ''' Field catalogue of the estimate. GetDataSource looks fields up here with a lowercased key
    ''' made of a source prefix plus the mnemonic.
    ''' </summary>
    Private _ListOfAvailableFieldsInEstimate As Dictionary(Of String, QDAPI.clQDVAnalytics.ReturnedColumnInfo) = Nothing
    ''' <summary>
    ''' Filled only when the version is zero, and GetDataSource reads it only in that case.
    ''' </summary>
    Private _SellingPriceDependentVarsAndCols As List(Of String)

    ''' <summary>
    ''' Starts at 1 and False and goes to both PopulateWBS and CreateDataSource. The data source
    ''' build therefore sees the same values the WBS load worked with.
    ''' </summary>
    Private _InternalQuantityOfTheBranch As Double = 1
    Private _MainBranchIsAnOption As Boolean = False

    ''' <summary>
    ''' The helper returns error text rather than throwing. If that text is Nothing, VB string
    ''' comparison treats it as equal to "", so it counts as success just like an empty string.
    ''' </summary>
    Private Sub DisplayStimulsoftReport(reportPath As String, dataSourcePath As String) Implements Ixdaza.UserApi.IAnalyticReporting.DisplayStimulsoftReport
        Dim ErrorMessage As String = _ClQDVAnalytics.DiplayStimulsoftReportFromDataSource(reportPath, dataSourcePath)
        If ErrorMessage <> "" Then
            Throw New QdvApiException(String.Format("Cannot display report!{0}{1}", vbCrLf, ErrorMessage), ErrorIDs.CannotDisplayReport)
        End If
    End Sub

    Private Sub SetStimulsoftUserInterfaceLanguage(languageCode As String) Implements Ixdaza.UserApi.IAnalyticReporting.SetStimulsoftUserInterfaceLanguage
        Try
            ' The code is upper-cased before it is passed on. A Nothing code fails inside the Try
            ' and comes back as the wrapped exception.
            QDAPI.clQDVAnalytics.SetLanguageForStimulsoftUserInterface(languageCode.ToUpper)
        Catch ex As Exception
            Throw New QdvApiException(String.Format("Cannot set the language for Stimulsoft UI: {0}", languageCode), ErrorIDs.CannotSetStimulsoftUiLanguage, ex)
        End Try
    End Sub

    Private Function GetStimulsoftReportOptions(reportPath As String) As Ixdaza.UserApi.ReportOptions Implements Ixdaza.UserApi.IAnalyticReporting.GetStimulsoftReportOptions
        Dim RetVal As New Ixdaza.UserApi.ReportOptions
        ' These defaults are what the caller gets for any flag the report does not define.
        RetVal.GroupsMustBeCollapsed = False
        RetVal.RequiresAccurateSellingPrices = True

        Try
            ' Each flag that is present overrides its default through Convert.ToBoolean. A value
            ' that cannot be converted, or a report that cannot be read, comes out as
            ' CannotReadReportOptions with the cause as inner exception.
            Dim Flags As Dictionary(Of String, Object) = QDAPI.clQDVAnalytics.GetFlagsFromReport(reportPath)
            Dim flagValue As Object = Nothing

            If Flags.TryGetValue("GroupsMustBeCollapsed", flagValue) Then
                RetVal.GroupsMustBeCollapsed = Convert.ToBoolean(flagValue)
            End If

            If Flags.TryGetValue("RequiresAccurateSellingPrices", flagValue) Then
                RetVal.RequiresAccurateSellingPrices = Convert.ToBoolean(flagValue)
            End If
        Catch ex As Exception
            Throw New QdvApiException(String.Format("Cannot read options in report: {0}", reportPath), ErrorIDs.CannotReadReportOptions, ex)
        End Try

        Return RetVal
    End Function

    Private Sub DisplayExcelReport(reportPath As String, dataSourcePath As String, Optional macroToExecute As String = Nothing) Implements Ixdaza.UserApi.IAnalyticReporting.DisplayExcelReport
        ' Reports errors the same way as the other display method: non-empty text from the helper
        ' becomes CannotDisplayReport, with the text on a new line.
        Dim ErrorMessage As String = _ClQDVAnalytics.DiplayExcelReportFromDataSource(reportPath, dataSourcePath)
        If ErrorMessage <> "" Then
            Throw New QdvApiException(String.Format("Cannot display report!{0}{1}", vbCrLf, ErrorMessage), ErrorIDs.CannotDisplayReport)
        End If
    End Sub

    Private Function GetExcelReportOptions(reportPath As String) As Ixdaza.UserApi.ReportOptions Implements Ixdaza.UserApi.IAnalyticReporting.GetExcelReportOptions
        ' The defaults match those of the other options reader, plus an empty initial macro name.
        Dim RetVal As New Ixdaza.UserApi.ReportOptions With {.GroupsMustBeCollapsed = False, .RequiresAccurateSellingPrices = True, .InitialExcelMacroInvokedByQdv = ""}

        Dim GroupsMustBeCollapsed As Boolean = False
        Dim RequiresSellingPrices As Boolean = True
        Dim InitialExcelMacroInvokedByQdv As String = ""
        ' The three locals keep their starting values unless the helper changes them, so a report
        ' with none of the reserved names gives the defaults. Any error text is thrown before
        ' RetVal is touched.
        Dim ErrorMessage As String = QDAPI.clQDVAnalytics.GetFieldsReservedNamesInExcelReport(reportPath, GroupsMustBeCollapsed, RequiresSellingPrices, InitialExcelMacroInvokedByQdv)

        If ErrorMessage <> "" Then
            Throw New QdvApiException(String.Format("Cannot read options in report: {0}{1}{2}", reportPath, vbCrLf, ErrorMessage), ErrorIDs.CannotReadReportOptions)
        End If

        RetVal.GroupsMustBeCollapsed = GroupsMustBeCollapsed
        RetVal.RequiresAccurateSellingPrices = RequiresSellingPrices
        RetVal.InitialExcelMacroInvokedByQdv = InitialExcelMacroInvokedByQdv

        Return RetVal
    End Function

    ''' <summary>
    ''' Returns a list of items describing fields requested in a .qdvfld
    ''' </summary>
    ''' <param name="FullPathQDVFldConfigFile">Path to the .qdvfld file</param>
    ''' <param name="GroupsAreCollapsed">Whether or not the flag "GroupsAreCollapsed" found in .qdvfld file</param>
    ''' <returns>A list of items (FieldInFldConfigFile) or nothing.</returns>
    ''' <remarks>In case of error, call ErrorHandling.GetGlobalErrorMessage() to get error message.</remarks>
    Function GetImageOfFieldsForDataSource(FullPathQDVFldConfigFile As String, ByRef GroupsAreCollapsed As Boolean) As List(Of FieldForQdvFldConfigFile) Implements Ixdaza.UserApi.IAnalyticReporting.GetImageOfFieldsForDataSource
        ' Failures here do not throw. Each one writes a message through
        ' SetGlobalErrorMessageIfEmpty and returns Nothing, as the remarks above describe.
        Try
            ' Reset first, so that the flag is False on the early returns too and is True only
            ' when the file contains the status entry.
            GroupsAreCollapsed = False
            If Not File.Exists(FullPathQDVFldConfigFile) Then
                ErrorHandling.SetGlobalErrorMessageIfEmpty("GetImageOfFieldsForDataSource", "Cannot find requested file: " & FullPathQDVFldConfigFile, -1)
                Return Nothing
            End If

            Dim ListOfFieldsInFile As New List(Of QDAPI.clQDVAnalytics.SelectedFieldsStatus)
            Dim QDVFldConfigFileStream As StreamReader = Nothing

            ' The file is read as an XML-serialized list of field status entries. A parse failure
            ' returns Nothing before any conversion starts.
            Try
                QDVFldConfigFileStream = New StreamReader(FullPathQDVFldConfigFile)
                Dim QDVXMLSerializer As New XmlSerializer(ListOfFieldsInFile.GetType)
                ListOfFieldsInFile = CType(QDVXMLSerializer.Deserialize(QDVFldConfigFileStream), List(Of QDAPI.clQDVAnalytics.SelectedFieldsStatus))
            Catch ex As Exception
                ErrorHandling.SetGlobalErrorMessageIfEmpty("GetImageOfFieldsForDataSource", "Cannot read from file: " & FullPathQDVFldConfigFile & " " & ex.Message, -1)
                Return Nothing
            Finally
                ' If the StreamReader constructor failed, the stream is still Nothing. The empty
                ' Catch absorbs the resulting failure of Close so that the Return Nothing above
                ' goes through.
                Try
                    QDVFldConfigFileStream.Close()
                Catch
                End Try
            End Try

            'Now, convert fields from file into fields for API
            Dim Retval As New List(Of FieldForQdvFldConfigFile)
            ' Each ID is matched against a prefix, ignoring case, and the prefix is cut off with
            ' the case of the rest kept, so "{minutes}Cost" gives mnemonic "Cost" with source
            ' Minutes. The ID "{Status}groupscollapsed" sets only the ByRef flag, and IDs that
            ' match none of these forms are dropped.
            For Each Fld As QDAPI.clQDVAnalytics.SelectedFieldsStatus In ListOfFieldsInFile
                If Fld.ID.ToLower.StartsWith("{Minutes}".ToLower) Then
                    'Get a field from minutes
                    Dim FldForAccessibleVariables As New FieldForQdvFldConfigFile
                    FldForAccessibleVariables.FieldMnemonicOrSheetName = Fld.ID.Substring("{Minutes}".Length)
                    FldForAccessibleVariables.SourceOfField = TypeOfFldConfig.Minutes
                    FldForAccessibleVariables.UseEightLevels = Fld.UseEightLevels
                    Retval.Add(FldForAccessibleVariables)
                ElseIf Fld.ID.ToLower.StartsWith("{Wbs}".ToLower) Then
                    'Get a wbs field
                    Dim FldForGlobalVariables As New FieldForQdvFldConfigFile
                    FldForGlobalVariables.FieldMnemonicOrSheetName = Fld.ID.Substring("{Wbs}".Length)
                    FldForGlobalVariables.SourceOfField = TypeOfFldConfig.Wbs
                    FldForGlobalVariables.UseEightLevels = Fld.UseEightLevels
                    Retval.Add(FldForGlobalVariables)
                ElseIf Fld.ID.ToLower.StartsWith("{GlobalVariables}".ToLower) Then
                    'Get a global variable
                    Dim FldForNamedRanges As New FieldForQdvFldConfigFile
                    ' Global variables and overhead sheets cannot be split into eight levels, so
                    ' the flag is forced to False whatever the file says.
                    FldForNamedRanges.FieldMnemonicOrSheetName = Fld.ID.Substring("{GlobalVariables}".Length)
                    FldForNamedRanges.SourceOfField = TypeOfFldConfig.GlobalVariables
                    FldForNamedRanges.UseEightLevels = False
                    Retval.Add(FldForNamedRanges)
                ElseIf Fld.ID.ToLower.StartsWith("{RangesFromOverhead}".ToLower) Then
                    'Get the sheet name for fields from overhead
                    Dim FldForAllFields As New FieldForQdvFldConfigFile
                    FldForAllFields.FieldMnemonicOrSheetName = Fld.ID.Substring("{RangesFromOverhead}".Length)
                    FldForAllFields.SourceOfField = TypeOfFldConfig.NamedRangesOverhead
                    FldForAllFields.UseEightLevels = False
                    Retval.Add(FldForAllFields)
                ElseIf Fld.ID.ToLower = "{Status}groupscollapsed".ToLower Then
                    'Find if a Pivot must be collapsed
                    GroupsAreCollapsed = True
                End If
            Next
            ' Entries come out in file order, and a file with no usable IDs gives an empty list
            ' rather than Nothing.
            Return Retval

        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetImageOfFieldsForDataSource", "Cannot get data from file: " & FullPathQDVFldConfigFile & " " & ex.Message, -1)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the path of the merged data sheet. Every failure is thrown as
    ''' CannotMergeDataSources.
    ''' </summary>
    Function MergeDataSources(dataSourcesPaths As IEnumerable(Of String), showWaitingForm As Boolean) As String Implements Ixdaza.UserApi.IAnalyticReporting.MergeDataSources
        Dim TempListOfFiles As New List(Of String)
        Dim ExistedDataSheet As String = ""

        Try
            Dim DataSourcesPathsList As List(Of String) = dataSourcesPaths.ToList
            Dim NoProgressWindow As QDAPI.frmEditableProgressPanel = Nothing
            ' On success the helper fills ExistedDataSheet and returns Nothing. Otherwise it
            ' returns a list whose first two items are read as message parts, and it records in
            ' TempListOfFiles every intermediate file it created.
            Dim NewDataSet As List(Of String) = QDAPI.clQDVAnalytics.MergeAllFiles(DataSourcesPathsList, ExistedDataSheet, TempListOfFiles, NoProgressWindow, showWaitingForm)

            If ExistedDataSheet <> "" And IsNothing(NewDataSet) Then
                Return ExistedDataSheet
            Else
                ' This exception is raised inside the Try, so the Catch below wraps it again. The
                ' caller sees the detailed message as the inner exception of a plain "Cannot merge
                ' data sources!".
                Throw New QdvApiException(String.Format("Cannot merge data sources!{0}{1}{2}", vbCrLf, NewDataSet(0), NewDataSet(1)), ErrorIDs.CannotMergeDataSources)
            End If
        Catch ex As Exception
            Throw New QdvApiException(String.Format("Cannot merge data sources!"), ErrorIDs.CannotMergeDataSources, ex)
        Finally
            ' Delete temp worksheet files
            If Not IsNothing(TempListOfFiles) Then
                ' Runs on success and on failure alike. Every temporary file is removed except the
                ' one returned to the caller, which is compared after trimming and lowercasing. A
                ' file that cannot be deleted is skipped in silence.
                For Each FileMatch As String In TempListOfFiles
                    If FileMatch.ToLower.Trim <> ExistedDataSheet.ToLower.Trim Then
                        Try
                            File.Delete(FileMatch)
                        Catch
                        End Try
                    End If
                Next
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same as the extended form, but with the granularity fixed at Month.
    ''' </summary>
    Sub CreateNewTimeSheetAccordingToPlanner(Workbook As SpreadsheetGear.IWorkbook, NameOfNewSheet As String, FilteringFields As List(Of String), _
                                             FieldToBreakdown As String, Optional FieldForCurve As String = "", Optional ReadCurveFromPlannerDataSheet As Boolean = True, _
                                             Optional FieldInWBSDataToCheckToTakeRowIntoAccount As String = "", Optional ValueFieldInWBSDataMustHave As Object = Nothing) _
        Implements Ixdaza.UserApi.IAnalyticReporting.CreateNewTimeSheetAccordingToPlanner
        Dim ErrorMessage As String = ""
        Try
            ' Two kinds of failure end the same way: an exception from the helper is wrapped with
            ' its message appended, and error text returned by the helper is thrown as it stands
            ' with no inner exception.
            ErrorMessage = _ClQDVAnalytics.CreateNewTimeSheetAccordingToPlanner(Workbook, NameOfNewSheet, FilteringFields, FieldToBreakdown, FieldForCurve, _
                                                                                ReadCurveFromPlannerDataSheet, FieldInWBSDataToCheckToTakeRowIntoAccount, _
                                                                                ValueFieldInWBSDataMustHave, Ixdaza.UserApi.Granularity.Month)
        Catch ex As Exception
            Throw New QdvApiException("Cannot add and populate planner-like sheet! Error: " & ex.Message, ErrorIDs.CannotCreateNewTimeSheetAccordingToPlanner, ex)
        End Try
        If ErrorMessage <> "" Then
            Throw New QdvApiException(ErrorMessage, ErrorIDs.CannotCreateNewTimeSheetAccordingToPlanner)
        End If
    End Sub

    ''' <summary>
    ''' Same as the method above, except that the caller picks the time granularity for the
    ''' breakdown.
    ''' </summary>
    Sub CreateNewTimeSheetAccordingToPlannerExtended(Workbook As SpreadsheetGear.IWorkbook, NameOfNewSheet As String, FilteringFields As List(Of String), _
                                                     FieldToBreakdown As String, Granularity As Ixdaza.UserApi.Granularity, Optional FieldForCurve As String = "", _
                                                     Optional ReadCurveFromPlannerDataSheet As Boolean = True, _
                                                     Optional FieldInWBSDataToCheckToTakeRowIntoAccount As String = "", Optional ValueFieldInWBSDataMustHave As Object = Nothing) _
        Implements Ixdaza.UserApi.IAnalyticReporting.CreateNewTimeSheetAccordingToPlannerExtended
        Dim ErrorMessage As String = ""
        Try
            ErrorMessage = _ClQDVAnalytics.CreateNewTimeSheetAccordingToPlanner(Workbook, NameOfNewSheet, FilteringFields, FieldToBreakdown, FieldForCurve, _
                                                                                ReadCurveFromPlannerDataSheet, FieldInWBSDataToCheckToTakeRowIntoAccount, _
                                                                                ValueFieldInWBSDataMustHave, Granularity)
        Catch ex As Exception
            Throw New QdvApiException("Cannot add and populate planner-like sheet! Error: " & ex.Message, ErrorIDs.CannotCreateNewTimeSheetAccordingToPlanner, ex)
        End Try
        If ErrorMessage <> "" Then
            Throw New QdvApiException(ErrorMessage, ErrorIDs.CannotCreateNewTimeSheetAccordingToPlanner)
        End If
    End Sub

    ''' <summary>
    ''' Unlike GetImageOfFieldsForDataSource, read failures here throw CannotReadReportFields rather
    ''' than returning Nothing.
    ''' </summary>
    Private Function GetStimulsoftReportFields(reportPath As String) As IEnumerable(Of FieldForQdvFldConfigFile) Implements Ixdaza.UserApi.IAnalyticReporting.GetStimulsoftReportFields
        Try
            Return QDAPI.clQDVAnalytics.GetFieldsRequestedByStimulsoftReportForAPI(reportPath)
        Catch ex As Exception
            Throw New QdvApiException(String.Format("Cannot read fields from report: {0}", reportPath), ErrorIDs.CannotReadReportFields, ex)
        End Try
    End Function

    Private Function GetExcelReportFields(reportPath As String) As IEnumerable(Of FieldForQdvFldConfigFile) Implements Ixdaza.UserApi.IAnalyticReporting.GetExcelReportFields
        Try
            Return QDAPI.clQDVAnalytics.GetFieldsRequestedByExcelReportForAPI(reportPath)
        Catch ex As Exception
            Throw New QdvApiException(String.Format("Cannot read fields from report: {0}", reportPath), ErrorIDs.CannotReadReportFields, ex)
        End Try
    End Function

    ''' <summary>
    ''' Builds a new workbook holding one "WBSData" sheet with the requested fields for the branch
    ''' given by HeadBranchIdentifier and the rows below it. Any problem, including a requested
    ''' field that the estimate does not have, sets the global error message and returns Nothing.
    ''' Nothing is thrown.
    ''' </summary>
    Function GetDataSource(ListOfFields As List(Of FieldForQdvFldConfigFile), GroupsAreCollapsed As Boolean, Optional HeadBranchIdentifier As String = "001000000000000000000000", Optional DisplayProgressWindows As Boolean = False) As SpreadsheetGear.IWorkbook Implements Ixdaza.UserApi.IAnalyticReporting.GetDataSource

        ' Only the length is checked here. An identifier of the right length that matches no WBS
        ' row is not rejected; it simply leaves the WBS image empty.
        If HeadBranchIdentifier.Length <> 24 Then
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetDataSource", "HeadBranchIdentifier must be 24 characters long!", -1)
            Return Nothing
        End If

        ' Created before the Try, and the Finally disposes it on every exit, including the early
        ' Return Nothing paths.
        Dim ProgressWindow As QDAPI.frmEditableProgressPanel = Nothing
        If DisplayProgressWindows Then
            ProgressWindow = New QDAPI.frmEditableProgressPanel()
            ProgressWindow.ShowWaitingForm()
        End If

        Try
            ' Loads the WBS sheet and field catalogues once per instance. Later calls reuse them
            ' even if the estimate has changed since.
            If IsNothing(_wbsWorkbookInDSFormat) Then
                Call GetWBSWorkbookInDataSourceFormat()
            End If

            'Build list of wbs fields
            Dim ListOfWBSFieldsInDS As New Dictionary(Of String, QDAPI.clQDVAnalytics.ReturnedColumnInfo)
            ' The WBS, Minutes and GlobalVariables loops below work the same way. Each looks up
            ' the lowercased prefixed key, sets the selling-price flag, then stores the definition
            ' under the mnemonic exactly as the caller gave it. A mnemonic requested twice makes
            ' Add throw, and the Catch turns that into Return Nothing.
            For Each Fld As FieldForQdvFldConfigFile In ListOfFields
                If Fld.SourceOfField = TypeOfFldConfig.Wbs Then
                    If _ListOfAvailableFieldsInEstimate.ContainsKey(("{Wbs}" & Fld.FieldMnemonicOrSheetName).ToLower) Then
                        Dim ColDefintion As QDAPI.clQDVAnalytics.ReturnedColumnInfo = _ListOfAvailableFieldsInEstimate(("{Wbs}" & Fld.FieldMnemonicOrSheetName).ToLower)

                        ' For version zero the flag is only ever raised, so a definition that
                        ' already says it depends on selling prices keeps that. For any other
                        ' version it is forced to False.
                        If _Version = 0 Then
                            If _SellingPriceDependentVarsAndCols.Contains(("{Wbs}" & Fld.FieldMnemonicOrSheetName).ToLower) Then
                                ColDefintion.IsSellingPriceDependent = True
                            End If
                        Else
                            ColDefintion.IsSellingPriceDependent = False
                        End If

                        ColDefintion.Mnemonic = Fld.FieldMnemonicOrSheetName
                        ColDefintion.MustSplitInto8Levels = Fld.UseEightLevels
                        ListOfWBSFieldsInDS.Add(ColDefintion.Mnemonic, ColDefintion)
                    Else
                        ErrorHandling.SetGlobalErrorMessageIfEmpty("GetDataSource", "Following WBS field doesn't exist in estimate: " & Fld.FieldMnemonicOrSheetName, -1)
                        Return Nothing
                    End If
                End If
            Next

            'Build list of minute fields
            Dim ListOfMinutesFieldsInDS As New Dictionary(Of String, QDAPI.clQDVAnalytics.ReturnedColumnInfo)
            ' Same lookup and flag rules as the WBS loop above, using the "{Minutes}" prefix, and
            ' the caller's UseEightLevels value is kept.
            For Each Fld As FieldForQdvFldConfigFile In ListOfFields
                If Fld.SourceOfField = TypeOfFldConfig.Minutes Then
                    If _ListOfAvailableFieldsInEstimate.ContainsKey(("{Minutes}" & Fld.FieldMnemonicOrSheetName).ToLower) Then
                        Dim ColDefintion As QDAPI.clQDVAnalytics.ReturnedColumnInfo = _ListOfAvailableFieldsInEstimate(("{Minutes}" & Fld.FieldMnemonicOrSheetName).ToLower)

                        If _Version = 0 Then
                            If _SellingPriceDependentVarsAndCols.Contains(("{Minutes}" & Fld.FieldMnemonicOrSheetName).ToLower) Then
                                ColDefintion.IsSellingPriceDependent = True
                            End If
                        Else
                            ColDefintion.IsSellingPriceDependent = False
                        End If

                        ColDefintion.Mnemonic = Fld.FieldMnemonicOrSheetName
                        ColDefintion.MustSplitInto8Levels = Fld.UseEightLevels
                        ListOfMinutesFieldsInDS.Add(ColDefintion.Mnemonic, ColDefintion)
                    Else
                        ErrorHandling.SetGlobalErrorMessageIfEmpty("GetDataSource", "Following Minutes field doesn't exist in estimate: " & Fld.FieldMnemonicOrSheetName, -1)
                        Return Nothing
                    End If
                End If
            Next

            'Build list of global variables
            Dim ListOfGlobalVariablesInDS As New Dictionary(Of String, QDAPI.clQDVAnalytics.ReturnedColumnInfo)
            ' Same rules again with the "{GlobalVariables}" prefix. Eight-level splitting is
            ' always off for global variables.
            For Each Fld As FieldForQdvFldConfigFile In ListOfFields
                If Fld.SourceOfField = TypeOfFldConfig.GlobalVariables Then
                    If _ListOfAvailableFieldsInEstimate.ContainsKey(("{GlobalVariables}" & Fld.FieldMnemonicOrSheetName).ToLower) Then
                        Dim ColDefintion As QDAPI.clQDVAnalytics.ReturnedColumnInfo = _ListOfAvailableFieldsInEstimate(("{GlobalVariables}" & Fld.FieldMnemonicOrSheetName).ToLower)

                        If _Version = 0 Then
                            If _SellingPriceDependentVarsAndCols.Contains(("{GlobalVariables}" & Fld.FieldMnemonicOrSheetName).ToLower) Then
                                ColDefintion.IsSellingPriceDependent = True
                            End If
                        Else
                            ColDefintion.IsSellingPriceDependent = False
                        End If

                        ColDefintion.Mnemonic = Fld.FieldMnemonicOrSheetName
                        ColDefintion.MustSplitInto8Levels = False
                        ListOfGlobalVariablesInDS.Add(ColDefintion.Mnemonic, ColDefintion)
                    Else
                        ErrorHandling.SetGlobalErrorMessageIfEmpty("GetDataSource", "Following Global Variable doesn't exist in estimate: " & Fld.FieldMnemonicOrSheetName, -1)
                        Return Nothing
                    End If
                End If
            Next

            'Build list of sheets in overhead
            Dim ListOfOverheadSheetsInDS As New List(Of QDAPI.clQDVAnalytics.OverheadNamedRange)
            ' A requested sheet name pulls in a copy of every overhead named range on that sheet,
            ' ignoring case. For example, a sheet with three valid named ranges adds three
            ' entries. A name that matches no range aborts the whole build.
            For Each Fld As FieldForQdvFldConfigFile In ListOfFields
                If Fld.SourceOfField = TypeOfFldConfig.NamedRangesOverhead Then
                    Dim IsFound As Boolean = False
                    For Each NmdRng As QDAPI.clQDVAnalytics.OverheadNamedRange In _NamedRangesInOverhead
                        If NmdRng.SheetName.ToLower = Fld.FieldMnemonicOrSheetName.ToLower Then
                            Dim NamedRangeToAdd As New QDAPI.clQDVAnalytics.OverheadNamedRange
                            NamedRangeToAdd.KindOfSheet = NmdRng.KindOfSheet
                            NamedRangeToAdd.Name = NmdRng.Name
                            NamedRangeToAdd.RefersToRange = NmdRng.RefersToRange
                            NamedRangeToAdd.SheetName = NmdRng.SheetName
                            ListOfOverheadSheetsInDS.Add(NamedRangeToAdd)
                            IsFound = True
                        End If
                    Next
                    If Not IsFound Then
                        ErrorHandling.SetGlobalErrorMessageIfEmpty("GetDataSource", "Following worksheet having for named ranges was not found in this estimate: " & Fld.FieldMnemonicOrSheetName, -1)
                        Return Nothing
                    End If
                End If
            Next

            ' VB Order By is a stable sort, so named ranges of the same sheet keep the order in
            ' which the overhead list gave them.
            If ListOfOverheadSheetsInDS.Count > 1 Then
                ListOfOverheadSheetsInDS = (From x As QDAPI.clQDVAnalytics.OverheadNamedRange In ListOfOverheadSheetsInDS Order By x.SheetName).ToList
            End If

            ' For version zero, any report-only column in the estimate, whether requested or not,
            ' requires selling prices that are already up to date. The build is refused if they
            ' might need recomputing; otherwise report tasks are computed before the data source
            ' is made.
            If _Version = 0 Then
                If _ColumnsForWhichAreReportOnly.Count > 0 Then
                    If _QDAPIEstimate.GetMightNeedRecalcSellingPrices() Then
                        ErrorHandling.SetGlobalErrorMessageIfEmpty("GetDataSource", "estimates contains 'report only' fields which require accurate selling prices. Please compute selling prices first!", -1)
                        Return Nothing
                    End If
                    _QDAPIEstimate.ComputeTasksForReports(False)
                End If
            End If

            ' A version above zero always reuses the stored selling prices. Any other version
            ' reuses them only when the estimate says no recalculation might be needed, and
            ' otherwise lets CreateDataSource compute them.
            Dim UseExistedSellingPrices As Boolean = False
            If _Version > 0 Then
                UseExistedSellingPrices = True
            Else
                If _QDAPIEstimate.GetMightNeedRecalcSellingPrices() Then
                    UseExistedSellingPrices = False 'We'll have to compute selling prices.
                Else
                    UseExistedSellingPrices = True
                End If
            End If

            'Get image of WBS
            Dim WbsImageOption As New List(Of QDAPI.Estimate.WBSInfoForAnalytics)
            Dim WbsImageNonOption As New List(Of QDAPI.Estimate.WBSInfoForAnalytics)
            _wbsInDsFormat.WorkbookSet.BackgroundCalculation = False
            ' Scanning starts at row index 2, and column 0 is taken as a WBS identifier only when
            ' it is exactly 24 characters long. The first row equal to HeadBranchIdentifier sets
            ' the prefix for everything collected below it.
            For RowWbs As Integer = 2 To _wbsInDsFormat.UsedRange.RowCount - 1
                If _wbsInDsFormat.Cells(RowWbs, 0).Text.Length = 24 Then
                    If _wbsInDsFormat.Cells(RowWbs, 0).Text = HeadBranchIdentifier Then
                        ' Starting from the head row itself, every later 24-character row whose
                        ' identifier starts with this significant part is added. Only
                        ' WbsImageOption is filled. WbsImageNonOption goes to CreateDataSource
                        ' empty.
                        Dim SigPart As String = QDAPI.Common.SignificantPart(_wbsInDsFormat.Cells(RowWbs, 0).Text)

                        'Ok, looks like it's OK. Find branches under this one.
                        For RowWbs2 As Integer = RowWbs To _wbsInDsFormat.UsedRange.RowCount - 1
                            'Find rows corresponding to the significant part
                            If _wbsInDsFormat.Cells(RowWbs2, 0).Text.Length = 24 AndAlso _wbsInDsFormat.Cells(RowWbs2, 0).Text.Substring(0, SigPart.Length) = SigPart Then
                                Dim ItemToAdd As New QDAPI.Estimate.WBSInfoForAnalytics
                                ItemToAdd.HexID = _wbsInDsFormat.Cells(RowWbs2, 0).Text

                                ' Column 1 set to 1 marks a minute row. An empty cell converts to
                                ' 0 through CInt, so it is treated as a non-minute row.
                                If CInt(_wbsInDsFormat.Cells(RowWbs2, 1).Value) = 1 Then
                                    ItemToAdd.IsAMinute = True
                                Else
                                    ItemToAdd.IsAMinute = False
                                End If

                                ' Column 4 gives the option flag, and the row index is kept so
                                ' that CreateDataSource can go back to this row of the WBS sheet.
                                ItemToAdd.IsOption = CInt(_wbsInDsFormat.Cells(RowWbs2, 4).Value)
                                ItemToAdd.RowInWBSSource = RowWbs2


                                WbsImageOption.Add(ItemToAdd)
                            End If
                        Next
                        ' Stops after the first row matching the head identifier, so later rows
                        ' with the same text are ignored.
                        Exit For

                    End If
                End If
            Next

            ' The output lives in a new workbook set with invariant culture, separate from the
            ' estimate's own set. The caller therefore owns the returned workbook and its set.
            Dim EstimatesWorkbookSetForReport As SpreadsheetGear.IWorkbookSet = SpreadsheetGear.Factory.GetWorkbookSet(System.Globalization.CultureInfo.InvariantCulture)
            Dim DsOutputWorkbook As SpreadsheetGear.IWorkbook = EstimatesWorkbookSetForReport.Workbooks.Add()
            Dim DsOutputWorksheet As SpreadsheetGear.IWorksheet = DsOutputWorkbook.Worksheets(0)
            ' Only this first worksheet is named and passed to CreateDataSource, which writes the
            ' data source into it.
            DsOutputWorksheet.Name = "WBSData"

            Dim ProtectionDataSheet As String = ""
            Dim DateOfCalcValidity As Date = Date.Now
            ' Gets the WBS sheet, the branch image and the field, global-variable and overhead
            ' selections built above, together with the selling-price choice and the version. It
            ' reports failure as returned text, not by throwing.
            Dim ErrorFromCreateDS As String = _ClQDVAnalytics.CreateDataSource(ProtectionDataSheet, DateOfCalcValidity, _wbsInDsFormat, WbsImageOption, WbsImageNonOption, _
                                                         DsOutputWorksheet, ListOfWBSFieldsInDS, ListOfMinutesFieldsInDS, ListOfGlobalVariablesInDS, GroupsAreCollapsed, _
                                                         UseExistedSellingPrices, ListOfOverheadSheetsInDS, _Version, _InternalQuantityOfTheBranch, _MainBranchIsAnOption, ProgressWindow, DisplayProgressWindows, "")

            ' The returned workbook is the one that owns the output sheet, so the caller gets it
            ' with "WBSData" as its first sheet.
            If ErrorFromCreateDS = "" Then
                Return DsOutputWorksheet.Workbook
            Else
                ErrorHandling.SetGlobalErrorMessageIfEmpty("GetDataSource", "Cannot build data source. Error: " & ErrorFromCreateDS, -1)
                Return Nothing
            End If
        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetDataSource", "Cannot build data source. Error: " & ex.Message, -1)
            Return Nothing
        Finally
            ' The progress window exists only when DisplayProgressWindows was True, so the Nothing
            ' check covers the case where none was created.
            If Not IsNothing(ProgressWindow) Then ProgressWindow.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Filled by PopulateWBS through GetWBSWorkbookInDataSourceFormat. The workbook field doubles
    ''' as the marker GetDataSource checks to decide whether that loader still has to run.
    ''' </summary>
    Private _wbsInDsFormat As SpreadsheetGear.IWorksheet = Nothing
    Private _wbsWorkbookInDSFormat As SpreadsheetGear.IWorkbook = Nothing

End Class
