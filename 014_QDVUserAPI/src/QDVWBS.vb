Imports System.ComponentModel
Imports Ixdaza.CommonApi
Imports Ixdaza.UserApi
Imports Ixdaza.UserApi.Internal
Imports QDVUserAPI.QDVAPIFunctions
Imports QDVAPIFunctions.WbsFunctionsAPI

<Obsolete("Use Qdv.UserApi.IEstimateVersion instead.")>
Partial Public Class QDVWBS
    Implements IEstimateVersion
    Implements ILegacyQdvWbs
    Implements MicroLanguageApi.IEstimateVersionForMicroLang

    Private ReadOnly Property LicenseManager As ILicenseManager
        Get
            If _LicenseManager Is Nothing Then
                _LicenseManager = New NullLicenceManager()
            End If
            Return _LicenseManager
        End Get
    End Property
    Private _LicenseManager As ILicenseManager = Nothing

    Private ReadOnly Property Estimate As IEstimate Implements IEstimateVersion.Estimate
        Get
            Return _CallingQDVEstimate
        End Get
    End Property

    Private ReadOnly Property DatabaseOfEstimateMinuteTask As ITask
        Get
            If _DatabaseOfEstimateMinuteTask Is Nothing Then
                RefreshSpecialMinutes()
            End If
            Return _DatabaseOfEstimateMinuteTask
        End Get
    End Property
    Private ReadOnly Property OverheadCostsMinuteTask As ITask
        Get
            If _OverheadCostsMinuteTask Is Nothing Then
                RefreshSpecialMinutes()
            End If
            Return _OverheadCostsMinuteTask
        End Get
    End Property

    Private ReadOnly Property DatabaseOfEstimateMinute As IMinute Implements IEstimateVersion.DatabaseOfEstimateMinute
        Get
            Return DatabaseOfEstimateMinuteTask.Minute
        End Get
    End Property
    Private ReadOnly Property OverheadCostsMinute As IMinute Implements IEstimateVersion.OverheadCostsMinute
        Get
            Return OverheadCostsMinuteTask.Minute
        End Get
    End Property
    Private _GlobalVariablesInternal As GlobalVariables = Nothing
    Private ReadOnly Property GlobalVariablesInternal As GlobalVariables
        Get
            If _GlobalVariablesInternal Is Nothing AndAlso underlyingEstimate IsNot Nothing Then
                _GlobalVariablesInternal =
                    New GlobalVariables(_CallingQDVEstimate, underlyingEstimate, Me)
            End If
            Return _GlobalVariablesInternal
        End Get
    End Property
    Private ReadOnly Property GlobalVariables As IGlobalVariables Implements IEstimateVersion.GlobalVariables
        Get
            Return GlobalVariablesInternal
        End Get
    End Property

    Private ReadOnly Property GlobalVariablesForMicroLang As MicroLanguageApi.IGlobalVariablesForMicroLang _
        Implements MicroLanguageApi.IEstimateVersionForMicroLang.GlobalVariablesForMicroLang
        Get
            Return GlobalVariablesInternal
        End Get
    End Property

    Private _Overhead As Overhead
    Private ReadOnly Property Overhead As IOverhead Implements IEstimateVersion.Overhead
        Get
            If _Overhead Is Nothing AndAlso underlyingEstimate IsNot Nothing Then
                _Overhead = New Overhead(underlyingEstimate, Me, LicenseManager)
            End If
            Return _Overhead
        End Get
    End Property

    Private _Wbs As Wbs
    Friend ReadOnly Property WbsInternal As Wbs
        Get
            If _Wbs Is Nothing AndAlso underlyingEstimate IsNot Nothing Then
                _Wbs = New Wbs(_CallingQDVEstimate, underlyingEstimate, Me, LicenseManager)
            End If
            Return _Wbs
        End Get
    End Property
    Private ReadOnly Property Wbs As IWbs Implements IEstimateVersion.Wbs
        Get
            Return WbsInternal
        End Get
    End Property

    Private ReadOnly Property WbsForMicroLang As MicroLanguageApi.IWbsForMicroLang _
        Implements MicroLanguageApi.IEstimateVersionForMicroLang.WbsForMicroLang
        Get
            Return WbsInternal
        End Get
    End Property

    Private _Boq As Boq
    Private ReadOnly Property Boq As IBoq Implements IEstimateVersion.Boq
        Get
            If _Boq Is Nothing AndAlso underlyingEstimate IsNot Nothing Then
                _Boq = New Boq(underlyingEstimate, Version, LicenseManager)
            End If
            Return _Boq
        End Get
    End Property

    Private _Nomenclatures As Nomenclatures
    Private ReadOnly Property NomenclaturesApi As INomenclatures Implements IEstimateVersion.Nomenclatures
        Get
            If _Nomenclatures Is Nothing AndAlso underlyingEstimate IsNot Nothing Then
                _Nomenclatures = New Nomenclatures(underlyingEstimate, Me, LicenseManager)
            End If
            Return _Nomenclatures
        End Get
    End Property

    ''' <exclude/>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Friend WriteOnly Property _underlyingEstimate As QDAPI.Estimate
        Set(value As QDAPI.Estimate)
            underlyingEstimate = value
        End Set
    End Property


    ''' <summary>
    ''' This property sets the value of a field of a minute row
    ''' </summary>
    ''' <param name="HexID"></param>
    ''' <param name="LineNr"></param>
    ''' <param name="ColumnName"></param>
    ''' <remarks></remarks>
    Public WriteOnly Property SetMinutesFieldValueByProperty(HexID As String, LineNr As Integer, ColumnName As String) As Object
        Set(value As Object)
            SetMinutesFieldValue(HexID, LineNr, ColumnName, value)
        End Set
    End Property

    ''' <summary>
    ''' The number of the current version of the estimate, num√©rial base (0-n)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Version As Integer Implements IEstimateVersion.Version

    ''' <summary>
    ''' The number of the current version of the estimate with the alphabetical base number (a to z on 26 charset)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property VersionLetter As String Implements IEstimateVersion.VersionLetter
        Get
            If _VersionLetter Is Nothing Then
                For Each v In Estimate.EstimateVersions
                    If v.Value = Version Then
                        _VersionLetter = v.Key
                    End If
                Next
            End If
            Return _VersionLetter
        End Get
    End Property
    Private _VersionLetter As String = Nothing

    ''' <summary>
    ''' This function forces values to be recalculated, e.g. the estimate is reloaded and computed up to force implicit calculation
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RefreshAll(Optional DontRefreshMinutesAndWBSLayouts As Boolean = False) Implements IEstimateVersion.RefreshAll, ILegacyQdvWbs.RefreshAll
        WbsInternal.ClearFullDataCache()
        If Not DontRefreshMinutesAndWBSLayouts Then ' If the estimate does not want us to change minute and WBS layouts
            If Not IsNothing(_CallingQDVEstimate._RestrictFieldsFromMinutesToSpeedUp) Then
                ' then just add necessary columns for correct operation of the API
                Dim additionalFields As List(Of String) = _CallingQDVEstimate._RestrictFieldsFromMinutesToSpeedUp
                Dim allMapping As List(Of IColumnMapping) = GetMinutesMappings()
                Estimate.MinutesColumnMappings.Clear()
                Dim neededFields = New List(Of String) From {"LineNumber", "NewFreeTextField"}
                For Each needed In neededFields
                    For Each map As Mapping In allMapping
                        If map.Mnemonic.ToLower() = needed.ToLower() AndAlso Not (
                            Estimate.MinutesColumnMappings.Contains(map)) Then
                            Estimate.MinutesColumnMappings.Add(map)
                        End If
                    Next
                Next
                For Each fieldName In additionalFields
                    For Each map As Mapping In allMapping
                        If map.Mnemonic.ToLower() = fieldName.ToLower() AndAlso Not (
                            Estimate.MinutesColumnMappings.Contains(map)) Then
                            Estimate.MinutesColumnMappings.Add(map)
                        End If
                    Next
                Next
            Else
                _CallingQDVEstimate.MinutesColumnMappings = GetMinutesMappings()
            End If
            Me.Wbs.Refresh()
        End If
        Me.GlobalVariables.Refresh()
        RefreshSpecialMinutes()
    End Sub

    Private Sub RefreshSpecialMinutes()
        _DatabaseOfEstimateMinuteTask = New VirtualTask(WbsInternal, "YYYYYYYYYYYYYYYYYYYYYYYY", underlyingEstimate, _CallingQDVEstimate)
        _OverheadCostsMinuteTask = New VirtualTask(WbsInternal, "ZZZZZZZZZZZZZZZZZZZZZZZZ", underlyingEstimate, _CallingQDVEstimate)
    End Sub

    Private Function IEstimateVersion_GetGantt() As IGantt Implements IEstimateVersion.GetGantt
        Return New QDVGantt(_CallingQDVEstimate, Version)
    End Function

    Private Function IEstimateVersion_GetAnalyticReportingTools() As IAnalyticReporting Implements IEstimateVersion.GetAnalyticReportingTools
        Try
            Return New AnalyticReporting(_CallingQDVEstimate, Version)
        Catch ex As Exception
            Dim errorMessage As String = "Cannot get analytic reporting tools!" & vbCrLf & ex.Message
            Dim errorCode As Integer = ErrorIDs.CannotGetAnalyticReportingTools
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetAnalyticReportingTools", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorCode, ex)
        End Try
    End Function

    Private Sub IEstimateVersion_ReleaseLocksOnAllWorkbooks() Implements IEstimateVersion.ReleaseLocksOnAllWorkbooks
        LicenseManager.CheckLicense()
        Try
            Me.Overhead.ReleaseLockOnWorkbook()
        Catch
        End Try
    End Sub

    Private Sub IEstimateVersionForMicroLang_ComputeAllForMicroLang(Optional ForceComputeAll As Integer = 0,
                                                                    Optional ForceSynchroManagement As Integer = 0) _
        Implements MicroLanguageApi.IEstimateVersionForMicroLang.ComputeAllForMicroLang
        Try
            ComputeAll(ForceComputeAll = 1, ForceSynchroManagement = 1)
        Catch ex As QdvApiException
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ComputeAll", ex.Message, -1)
        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ComputeAll", ex.Message, -1)
        End Try
    End Sub

    Private Sub ComputeAll(Optional ForceComputeAll As Boolean = False, Optional ForceSynchroManagement As Boolean = False) Implements IEstimateVersion.ComputeAll
        LicenseManager.CheckLicense()
        QDVUserAPI.Wbs.EnsureEstimateVersionIsEditableAllowFrozen(Me)

        If IsNothing(underlyingEstimate._InterfaceFrmEstimate) Then
            Dim errorMessage As String = My.Resources.ComputeAllMustBeCalledFromMacros
            Dim errorCode As Integer = ErrorIDs.ComputeAllMustBeCalledFromMacros
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ComputeAll", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorCode)
        End If

        Dim silentMustBeSet As Boolean = QDAPI.Common.MustBeSilent
        Try
            QDAPI.Common.MustBeSilent = True
            QDAPI.Common.EmptySilentMessageStack()
            Dim result As Integer = underlyingEstimate._InterfaceFrmEstimate.UserComputeAll(ForceComputeAll, ForceSynchroManagement)
            If result <> 0 Then
                Dim errorMessage As String = My.Resources.CannotComputeAllFromMacro
                If QDAPI.Common.GetSilentMessageStack().Length > 0 Then
                    errorMessage &= vbCrLf & QDAPI.Common.GetSilentMessageStack()(0)
                End If
                Dim errorCode As Integer = ErrorIDs.CannotComputeAllFromMacro
                Throw New QdvApiException(errorMessage, errorCode)
            End If
        Catch ex As QdvApiException
            Throw
        Catch ex As Exception
            Dim errorMessage As String = My.Resources.CannotComputeAllFromMacro & vbCrLf & vbCrLf & ex.Message
            Dim errorCode As Integer = ErrorIDs.CannotComputeAllFromMacro
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ComputeAll", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorCode, ex)
        Finally
            QDAPI.Common.MustBeSilent = silentMustBeSet
            QDAPI.Common.EmptySilentMessageStack()
        End Try
    End Sub

    ''' <summary>
    ''' compute only costs, not selling prices
    ''' forceAll variable has been removed, it was not used properly and as
    ''' a consequence, the force all was passed to TRUE always.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub IEstimateVersionForMicroLang_ComputeCostsOnlyForMicroLang() _
        Implements MicroLanguageApi.IEstimateVersionForMicroLang.ComputeCostsOnlyForMicroLang
        Try
            ComputeCostsOnly()
        Catch ex As QdvApiException
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ComputeCostsOnly", ex.Message, -1)
        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ComputeCostsOnly", ex.Message, -1)
        End Try
    End Sub

    Private Sub ComputeCostsOnly() Implements IEstimateVersion.ComputeCostsOnly
        LicenseManager.CheckLicense()
        QDVUserAPI.Wbs.EnsureEstimateVersionIsEditableAllowFrozen(Me)

        If IsNothing(underlyingEstimate._InterfaceFrmEstimate) Then
            Dim errorMessage As String = My.Resources.ComputeCostsMustBeCalledFromMacros
            Dim errorCode As Integer = ErrorIDs.ComputeCostsMustBeCalledFromMacros
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ComputeCostsOnly", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorCode)
        End If

        Try
            underlyingEstimate._InterfaceFrmEstimate.UserComputeCostsOnly()
        Catch ex As Exception
            Dim errorMessage As String = My.Resources.CannotComputeCostsFromMacro & vbCrLf & vbCrLf & ex.Message
            Dim errorCode As Integer = ErrorIDs.CannotComputeCostsFromMacro
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ComputeCostsOnly", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorCode, ex)
        End Try
    End Sub

    Private Sub IEstimateVersionForMicroLang_ForceSellingPricesForMicroLang(mustForceWhat As Integer) _
        Implements MicroLanguageApi.IEstimateVersionForMicroLang.ForceSellingPricesForMicroLang
        Try
            ForceSellingPrices(CType(mustForceWhat, ForceSellingPricesKind))
        Catch ex As QdvApiException
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ForceSellingPrices", ex.Message, -1)
        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ForceSellingPrices", ex.Message, -1)
        End Try
    End Sub

    Private Sub ForceSellingPrices(MustForceWhat As ForceSellingPricesKind) Implements IEstimateVersion.ForceSellingPrices
        QDVUserAPI.Wbs.EnsureEstimateVersionIsEditable(Me)

        If IsNothing(underlyingEstimate._InterfaceFrmEstimate) Then
            Dim errorMessage As String = My.Resources.ForceSellingPricesMustBeCalledFromAnEstimate
            Dim errorCode As Integer = ErrorIDs.ForceSellingPricesMustBeCalledFromMacros
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ForceSellingPrices", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorCode)
        End If

        Dim result As Boolean = False
        Dim mustFail As Boolean = False

        Try
            Select Case MustForceWhat
                Case ForceSellingPricesKind.AllMinutes
                    result = underlyingEstimate._InterfaceFrmEstimate.ForceSellingPrices(QDAPI.Estimate.ForceWhat.FORCE_ITEMS_ONLY, True)
                Case ForceSellingPricesKind.SelectedMinutes
                    result = underlyingEstimate._InterfaceFrmEstimate.ForceSellingPrices(QDAPI.Estimate.ForceWhat.FORCE_CHECKED_ITEMS, True)
                Case ForceSellingPricesKind.AllTotals
                    result = underlyingEstimate._InterfaceFrmEstimate.ForceSellingPrices(QDAPI.Estimate.ForceWhat.FORCE_TOTALS_ONLY, True)
                Case ForceSellingPricesKind.EntireEstimate
                    result = underlyingEstimate._InterfaceFrmEstimate.ForceSellingPrices(QDAPI.Estimate.ForceWhat.FORCE_WHOLE_ESTIMATE, True)
            End Select
        Catch ex As Exception
            Dim errorMessage As String = My.Resources.CannotForceSellingPricesFromMacro & vbCrLf & vbCrLf & ex.Message
            Dim errorCode As Integer = ErrorIDs.CannotForceSellingPrices
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ForceSellingPrices", errorMessage, -1)
            mustFail = True
            Throw New QdvApiException(errorMessage, errorCode, ex)
        End Try

        If Not mustFail AndAlso Not result Then
            Dim errorMessage As String = My.Resources.CannotForceSellingPricesFromMacro
            Dim errorCode As Integer = ErrorIDs.CannotForceSellingPrices
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ForceSellingPrices", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorCode)
        End If
    End Sub

    Private Sub IEstimateVersion_SetCalculationMode(CalculationMode As Ixdaza.UserApi.CalculationMode, RestoreWhat As Ixdaza.UserApi.RestoreWhatOnCalculationChange) Implements IEstimateVersion.SetCalculationMode
        QDVUserAPI.Wbs.EnsureEstimateVersionIsEditable(Me)

        If IsNothing(underlyingEstimate._InterfaceFrmEstimate) Then
            Dim errorMessage As String = My.Resources.ChangeCalculationModeMustBeCalledFromAnEstimate
            Dim errorCode As Integer = ErrorIDs.SetCalculationModeMustBeCalledFromMacros
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetCalculationMode", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorCode)
        End If
        Dim CalcModeAsInteger, RestoreWhatAsInteger As Integer
        CalcModeAsInteger = 0 ' Calculation without margins
        Select Case CalculationMode
            Case Ixdaza.UserApi.CalculationMode.NoMargin
                CalcModeAsInteger = 0
            Case Ixdaza.UserApi.CalculationMode.WithDiscount
                CalcModeAsInteger = 1
            Case Ixdaza.UserApi.CalculationMode.WithMargin
                CalcModeAsInteger = 2
            Case Ixdaza.UserApi.CalculationMode.Gross
                CalcModeAsInteger = 3
        End Select
        RestoreWhatAsInteger = 0 ' No restore
        Select Case RestoreWhat
            Case Ixdaza.UserApi.RestoreWhatOnCalculationChange.RestoreTotals
                RestoreWhatAsInteger = 1
            Case Ixdaza.UserApi.RestoreWhatOnCalculationChange.ComputeAll
                RestoreWhatAsInteger = 2
        End Select
        Dim result As String = ""
        Dim mustFail As Boolean = False
        Try
            result = underlyingEstimate._InterfaceFrmEstimate.ChangeCalculationMode(CalcModeAsInteger, RestoreWhatAsInteger)
        Catch ex As Exception
            Dim errorMessage As String = My.Resources.CannotChangeCalculationModeFromMacros & vbCrLf & vbCrLf & ex.Message
            Dim errorCode As Integer = ErrorIDs.CannotSetCalculationMode
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetCalculationMode", errorMessage, -1)
            mustFail = True
            Throw New QdvApiException(errorMessage, errorCode, ex)
        End Try
        If Not result = "" AndAlso Not mustFail Then
            Dim errorMessage As String = My.Resources.CannotChangeCalculationModeFromMacros & vbCrLf & vbCrLf & result
            Dim errorCode As Integer = ErrorIDs.CannotSetCalculationMode
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetCalculationMode", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorCode)
        End If
    End Sub
    Private Function IEstimateVersion_GetCalculationMode() As Ixdaza.UserApi.CalculationMode Implements IEstimateVersion.GetCalculationMode
        Dim previousProgressStatement As Integer = underlyingEstimate.ProgressStatement
        Try
            underlyingEstimate.ProgressStatement = Version
            If previousProgressStatement <> Version Then
                ' if we have changed the progress statement, we have to reload the settings and overheads
                underlyingEstimate.OpenAndReadOverheadSheets(False, 0) ' we use false because we want to keep the layouts
                ' if last version was read, we want to complete the current layout so that we inherite the layout of the previous version
            End If
            ' once the underlyingestimate's version is set correctly, we can read the desired data and then work on the QDVEstimate
            Select Case underlyingEstimate.CalculationMode
                Case 1
                    Return Ixdaza.UserApi.CalculationMode.NoMargin
                Case 2
                    Return Ixdaza.UserApi.CalculationMode.WithDiscount
                Case 3
                    Return Ixdaza.UserApi.CalculationMode.WithMargin
                Case 4
                    Return Ixdaza.UserApi.CalculationMode.Gross
                Case Else
                    Return Ixdaza.UserApi.CalculationMode.NoMargin
            End Select
        Finally
            underlyingEstimate.ProgressStatement = previousProgressStatement
            If previousProgressStatement <> Version Then
                ' if we have changed the progress statement, we have to reload the settings and overheads
                underlyingEstimate.OpenAndReadOverheadSheets(False, 0) ' we use false because we want to keep the layouts, if we
                ' have modified them, it is probably for good reasons !
            End If
        End Try
    End Function

    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Sub RemoveAllLinks(CopyContentsToLinkedTasks As Integer) Implements MicroLanguageApi.IEstimateVersionForMicroLang.RemoveAllLinks
        Try
            underlyingEstimate.DeleteAllLinks(CBool(CopyContentsToLinkedTasks))
            underlyingEstimate.MustReindex = True
        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("RemoveAllLinks", ex.Message, -1)
        End Try
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Sub SetUseTargetValue(UseTargetValue As Integer) Implements MicroLanguageApi.IEstimateVersionForMicroLang.SetUseTargetValue
        Try
            SetUseTargetValue(UseTargetValue <> 0)
        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetUseTargetValue", ex.Message, -1)
        End Try
    End Sub

    Private Sub SetUseTargetValue(UseTargetValue As Boolean) Implements IEstimateVersion.SetUseTargetValue
        QDVUserAPI.Wbs.EnsureEstimateVersionIsEditable(Me)
        If GetTargetValueFlag() = UseTargetValue Then
            Exit Sub
        End If
        If IsNothing(underlyingEstimate._InterfaceFrmEstimate) Then
            Dim errorMessage As String = My.Resources.CannotSetTargetValueFlag
            Dim errorCode As Integer = ErrorIDs.CannotSetTargetValueFlag
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetUseTargetValue", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorCode)
        End If
        Dim result As String = ""
        Dim mustFail As Boolean = False
        Try
            underlyingEstimate._InterfaceFrmEstimate.SetUseTargetValue(UseTargetValue)
        Catch ex As Exception
            Dim errorMessage As String = My.Resources.CannotSetTargetValueFlag & vbCrLf & vbCrLf & ex.Message
            Dim errorCode As Integer = ErrorIDs.CannotSetTargetValueFlag
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetUseTargetValue", errorMessage, -1)
            mustFail = True
            Throw New QdvApiException(errorMessage, errorCode, ex)
        End Try
        If Not result = "" AndAlso Not mustFail Then
            Dim errorMessage As String = My.Resources.CannotSetTargetValueFlag & vbCrLf & vbCrLf & result
            Dim errorCode As Integer = ErrorIDs.CannotSetTargetValueFlag
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetUseTargetValue", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorCode)
        End If
    End Sub

    Private Function GetTargetValueFlag() As Boolean Implements IEstimateVersion.GetTargetValueFlag
        Dim previousProgressStatement As Integer = underlyingEstimate.ProgressStatement
        Dim result As Boolean = False
        Try
            underlyingEstimate.ProgressStatement = Version
            If previousProgressStatement <> Version Then
                ' if we have changed the progress statement, we have to reload the settings and overheads
                underlyingEstimate.OpenAndReadOverheadSheets(False, 0) ' we use false because we want to keep the layouts
                ' if last version was read, we want to complete the current layout so that we inherite the layout of the previous version
            End If
            ' once the underlyingestimate's version is set correctly, we can read the desired data and then work on the QDVEstimate
            result = underlyingEstimate._InterfaceFrmEstimate.GetTheTargetValueFlag()
        Finally
            underlyingEstimate.ProgressStatement = previousProgressStatement
            If previousProgressStatement <> Version Then
                ' if we have changed the progress statement, we have to reload the settings and overheads
                underlyingEstimate.OpenAndReadOverheadSheets(False, 0) ' we use false because we want to keep the layouts, if we
                ' have modified them, it is probably for good reasons !
            End If
        End Try
        Return result
    End Function

    Private Function GetMinutesMappings() As List(Of IColumnMapping)
        ' column manifestation can change any time, but the column ID of a field remains
        ' all CompleteListOfAllMinutesFieldsX (with X=1 to 4) should be filled with all field IDs
        Try
            Dim result As New List(Of IColumnMapping)
            Dim allFieldsFromQDVEstimate As Dictionary(Of String, QDAPI.ColumnDefiner) = underlyingEstimate.GetColumnDefinitionMap(QDAPI.Estimate.View.MinutesLayout, False, "")

            For Each oneDescriptor As QDAPI.ColumnDefiner In allFieldsFromQDVEstimate.Values
                If Not oneDescriptor.FieldFormat = FieldFormat.FREE_TEXT_LIST And
                    Not oneDescriptor.FieldFormat = FieldFormat.FREE_TEXT_WINDOW Then ' free texts cannot be recalculated!
                    If Not underlyingEstimate.MinutesFieldsNotToExposeToAPIs.Contains(oneDescriptor.ColumnId) _
                    AndAlso InStr(oneDescriptor.ColumnId, "_DataIsWrong") = 0 _
                    And InStr(oneDescriptor.ColumnId, "_SellingDataIsWrong") = 0 _
                    And InStr(oneDescriptor.ColumnId, "_SellingCoefficientFromOVH") = 0 Then
                        Dim oneMapping As New Mapping()
                        oneMapping.PrivateFieldMnemonic = oneDescriptor.ColumnId
                        oneMapping.PrivateFieldDisplayedName = oneDescriptor.ShownName("")
                        Select Case oneDescriptor.FieldFormat
                            Case FieldFormat.REAL,
                                 FieldFormat.FORMULA,
                                 FieldFormat.FREE_TEXT_LIST,
                                 FieldFormat.SET_LIST_SINGLESELECT,
                                 FieldFormat.SET_LIST_MULTISELECT,
                                 FieldFormat.FldDouble, FieldFormat.FldInteger
                                oneMapping.PrivateFieldType = Ixdaza.UserApi.TypeOfField.Real
                            Case FieldFormat.BOOLEAN
                                oneMapping.PrivateFieldType = Ixdaza.UserApi.TypeOfField.Boolean
                            Case Else
                                oneMapping.PrivateFieldType = Ixdaza.UserApi.TypeOfField.Text
                        End Select
                        oneMapping.MustReadField = True

                        oneMapping._Category = ColumnHelper.GetColumnCategoryFromDescriptor(oneDescriptor)
                        result.Add(oneMapping)
                    End If
                End If
            Next
            Return result
        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetMinutesMapping", ex.Message, -1)
            Return Nothing
        End Try
    End Function

    Private Function IEstimateVersion_GetItemTotalQuantity(itemValue As String, Optional includeOverheadMinute As Boolean = True) As Double Implements IEstimateVersion.GetItemTotalQuantity
        Return underlyingEstimate.GetTotalQuantityForReference(itemValue, Not includeOverheadMinute)
    End Function

    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Function PreLoadAllMinuteForABranch(TaskHexID As String) As Boolean
        WbsInternal.MinutesRawDataCache = Nothing
        Try
            WbsInternal.MinutesRawDataCache = WbsInternal.GetDataForBranch(TaskHexID, Estimate.MinutesColumnMappings.ToArray, "")
            Return True
        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("PreLoadAllMinuteForABranch", ex.Message, -1)
            Return False
        End Try
    End Function

    Private Function ILegacyQdvWbs_PreLoadAllMinuteForABranch(TaskHexID As String) As Boolean _
        Implements ILegacyQdvWbs.PreLoadAllMinuteForABranch
        Return PreLoadAllMinuteForABranch(TaskHexID)
    End Function

    Private Function IEstimateVersionForMicroLang_PreLoadAllMinutesForBranch(TaskHexId As String) As Boolean _
        Implements MicroLanguageApi.IEstimateVersionForMicroLang.PreLoadAllMinutesForBranch
        Return PreLoadAllMinuteForABranch(TaskHexId)
    End Function

    Private Sub UpdateMinuteValues2(UpdateColumnName As String, NewValue As Object, WhereColumnName As String, WhereValue As Object, WhereType As WhereConditionType, WhereIsCaseSensitive As Boolean) Implements IEstimateVersion.UpdateMinuteValues
        QDVUserAPI.Wbs.EnsureEstimateVersionIsEditable(Me)
        Dim allTasks As New List(Of ITask)
        For Each hexId In WbsInternal.GetHexIdForAllMinutes()
            Dim task As ITask = GetTask(hexId)
            If task IsNot Nothing AndAlso task.Minute IsNot Nothing Then
                allTasks.Add(task)
            End If
        Next
        UpdateMinuteValues2(UpdateColumnName, NewValue, WhereColumnName, WhereValue, WhereType, WhereIsCaseSensitive, allTasks)
    End Sub

    Private Sub UpdateMinuteValues2(UpdateColumnName As String, NewValue As Object, WhereColumnName As String, WhereValue As Object, WhereType As WhereConditionType, WhereIsCaseSensitive As Boolean, Tasks As IEnumerable(Of ITask)) Implements IEstimateVersion.UpdateMinuteValues
        QDVUserAPI.Wbs.EnsureEstimateVersionIsEditable(Me)
        Try
            For Each oneTask As ITask In Tasks
                If oneTask IsNot Nothing Then
                    Dim minute As IMinute = oneTask.Minute
                    If minute IsNot Nothing Then
                        Dim success As Boolean = minute.
                            UpdateValuesConditionally(UpdateColumnName, NewValue, WhereColumnName, WhereValue,
                                                      Converter.ConvertEnumByName(Of WhereConditionType)(
                                                          WhereType), WhereIsCaseSensitive)
                        If Not success Then
                            Dim errorMessage As String = "Couldn't update minute values."
                            Dim errorCode As Integer = ErrorIDs.CannotUpdateMinuteValues
                            ErrorHandling.SetGlobalErrorMessageIfEmpty("UpdateMinuteValues", errorMessage, -1)
                            Throw New QdvApiException(errorMessage, errorCode)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            Dim errorMessage As String = ex.Message
            Dim errorCode As Integer = ErrorIDs.CannotUpdateMinuteValues
            ErrorHandling.SetGlobalErrorMessageIfEmpty("UpdateMinuteValues", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorCode, ex)
        End Try
    End Sub

    Private Sub UpdateMinuteValues2(UpdateColumnName As String, NewValue As Object, WhereColumnName As String, WhereValue As Object,
                                    WhereType As WhereConditionType, WhereIsCaseSensitive As Boolean, Chapters As String,
                                    ChaptersWhereType As WhereConditionType) Implements IEstimateVersion.UpdateMinuteValues
        QDVUserAPI.Wbs.EnsureEstimateVersionIsEditable(Me)
        Dim separators = {",", ";"}
        Dim listOfChapters As String() = Chapters.Split(separators, StringSplitOptions.RemoveEmptyEntries)
        Dim allTasks As New List(Of ITask)
        For Each hexId In WbsInternal.GetHexIdForChapters(listOfChapters, ChaptersWhereType)
            Dim task As ITask = GetTask(hexId)
            If task IsNot Nothing AndAlso task.Minute IsNot Nothing Then
                allTasks.Add(task)
            End If
        Next
        UpdateMinuteValues2(UpdateColumnName, NewValue, WhereColumnName, WhereValue, WhereType, WhereIsCaseSensitive, allTasks)
    End Sub

    Private Function SetMinuteFieldValueUponCriteria2(IdentifyFields As Dictionary(Of String, Object), Updatefields As Dictionary(Of String, Object), Optional Excludefields As Dictionary(Of String, Object) = Nothing, Optional ComputeRowsDirectly As Boolean = False) As Integer Implements IEstimateVersion.SetMinuteFieldValueUponCriteria
        QDVUserAPI.Wbs.EnsureEstimateVersionIsEditable(Me)
        Try
            If Updatefields.ContainsKey("TaskInGantt") AndAlso Updatefields.Item("TaskInGantt").
                GetType().ToString().EndsWith("GanttTasksAssignation") Then

                Dim updatedFields As New Dictionary(Of String, Object)
                For Each kvp As KeyValuePair(Of String, Object) In Updatefields
                    If kvp.Key = "TaskInGantt" Then
                        Dim ganttTaskForMacro As QDAPI.GanttImage = Converter.ConvertGanttTasksAssignationIntoGanttImage(CType(kvp.Value, GanttTasksAssignation))
                        updatedFields.Add(kvp.Key, ganttTaskForMacro)
                    Else
                        updatedFields.Add(kvp.Key, kvp.Value)
                    End If
                Next

                Return underlyingEstimate.WriteRowInfoForUpdate(IdentifyFields, updatedFields, Not ComputeRowsDirectly,
                                                                Excludefields)
            Else
                Return underlyingEstimate.WriteRowInfoForUpdate(IdentifyFields, Updatefields, Not ComputeRowsDirectly,
                                                                Excludefields)
            End If
        Catch ex As Exception
            Dim errorMessage As String = "Cannot SetMinuteFieldValueUponCriteria!" & vbCrLf & ex.Message
            Dim errorCode As Integer = ErrorIDs.CannotSetMinuteFieldValueUponCriteria
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetMinuteFieldValueUponCriteria", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorCode, ex)
        End Try
    End Function

    Public Function GetLargestDescriptionForReference(Reference As String) As String
        If Reference.Trim = "" Then
            Return ""
        End If
        Dim previousProgressStatement As Integer = underlyingEstimate.ProgressStatement
        Try
            underlyingEstimate.ProgressStatement = Version
            Return underlyingEstimate.GetLargestDescriptionForReference(Reference)
        Finally
            underlyingEstimate.ProgressStatement = previousProgressStatement
        End Try
    End Function

    Private Function ILegacyQdvWbs_GetLargestDescriptionForReference(Reference As String) As String _
        Implements ILegacyQdvWbs.GetLargestDescriptionForReference
        Return GetLargestDescriptionForReference(Reference)
    End Function

    Private Function IEstimateVersion_GetLargestDescriptionForReference(Reference As String) As String _
        Implements IEstimateVersion.GetLargestDescriptionForReference
        Return GetLargestDescriptionForReference(Reference)
    End Function

    Private Function IsProgressAsBool() As Boolean Implements IEstimateVersion.IsProgress
        Return underlyingEstimate.IsProgressStatement
    End Function

    <Obsolete("Use Qdv.UserApi.IEstimate.CurrentVersion (recommended, because it is a cached single instance) or 
    Qdv.UserApi.IEstimate.GetVersion(0) (always creates a new instance).")>
    Public Sub New(ByRef CallingQDVEstimate As QDVEstimate)
        Me.New(CallingQDVEstimate, Nothing)
    End Sub

    Friend Sub New(callingQDVEstimate As QDVEstimate, licenseMgr As ILicenseManager)
        _CallingQDVEstimate = callingQDVEstimate
        _LicenseManager = licenseMgr
    End Sub

    Private Sub EmptyCompleteEstimate(Optional EmptyDatabaseOfTheEstimate As Boolean = False, Optional EmptyOverheadCostsTask As Boolean = False) Implements IEstimateVersion.EmptyCompleteEstimate
        QDVUserAPI.Wbs.EnsureEstimateVersionIsEditable(Me)
        Try
            underlyingEstimate.EmptyCompleteWBS(EmptyDatabaseOfTheEstimate, EmptyOverheadCostsTask)
        Catch ex As Exception
            Dim errorMessage As String = "Failed to empty estimate: " & ex.Message
            Dim errorCode As Integer = ErrorIDs.FailedToEmptyEstimate
            ErrorHandling.SetGlobalErrorMessageIfEmpty("EmptyCompleteEstimate", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorCode, ex)
        End Try
    End Sub

    Private Sub RemoveTotalModeEverywhere() Implements IEstimateVersion.RemoveTotalModeEverywhere
        QDVUserAPI.Wbs.EnsureEstimateVersionIsEditable(Me)
        Try
            underlyingEstimate.RemoveTotalModeEverywhere()
        Catch ex As Exception
            Dim errorMessage As String = "Failed to remove Total mode: " & ex.Message
            Dim errorCode As Integer = ErrorIDs.FailedToRemoveTotalModeEverywhere
            ErrorHandling.SetGlobalErrorMessageIfEmpty("RemoveTotalModeEverywhere", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorCode, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copy the whole column values - global function for micro language
    ''' does not copy anymore to branches
    ''' </summary>
    ''' <param name="ID_Of_Source_Column">Id of column as shown in QUANTITY FORMULAS of the WBS pane of the column to be copied</param>
    ''' <param name="ID_Of_Target_Column">Id of column as shown in QUANTITY FORMULAS of the WBS pane of the column in which the value should be copied</param>
    ''' <param name="WriteToBranches">If 0, the value for branches are not copied; since 7.1.24.2, branches are never copied in sums, and always recomputed</param>
    ''' <remarks></remarks>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Sub CopyWholeWBSColumnForMicroLanguage(ID_Of_Source_Column As String, ID_Of_Target_Column As String,
                                                  Optional WriteToBranches As Integer = 0)
        WbsForMicroLang.CopyWholeColumnValuesForMicroLanguage(ID_Of_Source_Column, ID_Of_Target_Column,
            WriteToBranches)
    End Sub

    Public Sub SetValueToWholeMinuteColumn(ID_Of_Column As String, Value As Object) Implements IEstimateVersion.SetValueToWholeMinuteColumn, ILegacyQdvWbs.SetValueToWholeMinuteColumn
        QDVUserAPI.Wbs.EnsureEstimateVersionIsEditable(Me)
        Dim fieldsToSet As New Dictionary(Of String, Object)
        fieldsToSet.Add(ID_Of_Column, Value)
        SetMinuteFieldValueUponCriteria2(New Dictionary(Of String, Object), fieldsToSet, Nothing, False)
    End Sub

    Private Sub MakeGroupsSets(PreserveSets As Boolean) Implements IEstimateVersion.MakeGroupsSets
        QDVUserAPI.Wbs.EnsureEstimateVersionIsEditable(Me)
        Try
            underlyingEstimate.ClearSetsAndMakeGroupsSets(PreserveSets)
        Catch ex As Exception
            Dim errorMessage As String = "Failed to make groups sets: " & ex.Message
            Dim errorCode As Integer = ErrorIDs.FailedToMakeGroupsSets
            ErrorHandling.SetGlobalErrorMessageIfEmpty("MakeGroupsSets", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorCode, ex)
        End Try
    End Sub
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Sub MakeGroupsSetsFromMicroLanguage(PreserveSets As Integer)
        Dim preserve As Boolean = True
        If PreserveSets = 0 Then
            preserve = False
        End If
        Try
            MakeGroupsSets(preserve)
        Catch ex As Exception
            Dim errorMessage As String = "Failed to make groups sets: " & ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("MakeGroupsSets", errorMessage, -1)
        End Try
    End Sub

    Private Sub ILegacyQdvWbs_MakeGroupsSetsFromMicroLanguage(PreserveSets As Integer) _
        Implements ILegacyQdvWbs.MakeGroupsSetsFromMicroLanguage
        MakeGroupsSetsFromMicroLanguage(PreserveSets)
    End Sub

    Private Sub IEstimateVersionForMicroLang_MakeGroupsSetsFromMicroLanguage(PreserveSets As Integer) _
        Implements MicroLanguageApi.IEstimateVersionForMicroLang.MakeGroupsSetsFromMicroLanguage
        MakeGroupsSetsFromMicroLanguage(PreserveSets)
    End Sub

    Private Sub RemoveAllRowsHavingNoSellingPrice() Implements IEstimateVersion.RemoveAllRowsHavingNoSellingPrice
        QDVUserAPI.Wbs.EnsureEstimateVersionIsEditable(Me)
        Try
            underlyingEstimate.RemoveAllRowsHavingNoSellingPrice()
        Catch ex As Exception
            Dim errorMessage As String = "Failed to remove all rows having no selling price: " & ex.Message
            Dim errorCode As Integer = ErrorIDs.FailedToRemoveAllRowsHavingNoSellingPrice
            ErrorHandling.SetGlobalErrorMessageIfEmpty("RemoveAllRowsHavingNoSellingPrice", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorCode, ex)
        End Try
    End Sub
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Sub RemoveAllRowsHavingNoSellingPriceFromMicroLanguage()
        Try
            RemoveAllRowsHavingNoSellingPrice()
        Catch ex As Exception
            Dim errorMessage As String = "Failed to remove all rows having no selling price: " & ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("RemoveAllRowsHavingNoSellingPrice", errorMessage, -1)
        End Try
    End Sub

    Private Sub ILegacyQdvWbs_RemoveAllRowsHavingNoSellingPriceFromMicroLanguage() _
        Implements ILegacyQdvWbs.RemoveAllRowsHavingNoSellingPriceFromMicroLanguage
        RemoveAllRowsHavingNoSellingPriceFromMicroLanguage()
    End Sub

    Private Sub IEstimateVersionForMicroLang_RemoveAllRowsHavingNoSellingPriceForMicroLanguage() _
        Implements MicroLanguageApi.IEstimateVersionForMicroLang.RemoveAllRowsHavingNoSellingPriceForMicroLanguage
        RemoveAllRowsHavingNoSellingPriceFromMicroLanguage()
    End Sub

    ''' <summary>
    ''' Set a WBS column invisible or not
    ''' </summary>
    ''' <param name="ColumnID">The id of the column to change</param>
    ''' <param name="VisibleInEstimate">1 if the column must be visible in Estimate view, 0 otherwise</param>
    ''' <param name="VisibleInProgress">1 if the column must be visible in Progress view, 0 otherwise</param>
    ''' <remarks></remarks>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Sub SetWBSColumnVisibleModeForMicroLanguage(ColumnID As String, VisibleInEstimate As Integer, VisibleInProgress As Integer)
        SetWBSColumnVisibleMode(ColumnID, VisibleInEstimate <> 0, VisibleInProgress <> 0, "")
    End Sub

    ''' <summary>
    ''' Set a column invisible or not
    ''' </summary>
    ''' <param name="ColumnID">The id of the column to change</param>
    ''' <param name="VisibleInEstimate">True if the column must be visible in Estimate view, False otherwise</param>
    ''' <param name="VisibleInProgress">True if the column must be visible in Progress view, False otherwise</param>
    ''' <remarks></remarks>
    <Obsolete(
        "Use IMinutesField.VisibleInEstimate and IMinutesField.VisibleInProgress properties instead. " &
        "Get an IMinutesField instance from an IMinutesFieldManager returned by IEstimate.GetMinutesFieldManager method.")>
    Private Sub SetMinuteColumnVisibleMode(ColumnID As String, VisibleInEstimate As Boolean, VisibleInProgress As Boolean) Implements IEstimateVersion.SetMinuteColumnVisibleMode
        QDVUserAPI.Wbs.EnsureEstimateVersionIsEditable(Me)
        Try
            Dim modifiedDescriptor As QDAPI.ColumnDefiner = underlyingEstimate.GetColumnDefinition(ColumnID, CType(-1, QDAPI.Estimate.View), False)
            Dim oldHideInEstimateMode As Integer = modifiedDescriptor.HideInEstimate
            If VisibleInEstimate Then
                modifiedDescriptor.HideInEstimate = 0
            Else
                modifiedDescriptor.HideInEstimate = 1
            End If
            Dim oldHideInProgressMode As Integer = modifiedDescriptor.HideInProgress
            If VisibleInProgress Then
                modifiedDescriptor.HideInProgress = 0
            Else
                modifiedDescriptor.HideInProgress = 1
            End If
            If (oldHideInEstimateMode <> modifiedDescriptor.HideInEstimate) Or (oldHideInProgressMode <> modifiedDescriptor.HideInProgress) Then
                underlyingEstimate.SetColumnDefinition(CType(-1, QDAPI.Estimate.View), modifiedDescriptor, False, True,
                    "", True)
            End If
        Catch ex As Exception
            Dim errorMessage As String = "Failed to set visible mode flags to minute column: " & ex.Message
            Dim errorCode As Integer = ErrorIDs.FailedToSetMinuteColumnVisibleMode
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetMinuteColumnVisibleMode", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorCode, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Set a column formula
    ''' </summary>
    ''' <param name="ColumnID">ID of the column that will get the formula</param>
    ''' <param name="ColumnFormula">Formula that will be set into the column</param> 
    ''' <remarks></remarks>
    <Obsolete(
        "Use IMinutesField.Formula property instead. " &
        "Get an IMinutesField instance from an IMinutesFieldManager returned by IEstimate.GetMinutesFieldManager method.")>
    Private Sub SetMinuteColumnFormula(ColumnID As String, ColumnFormula As String) Implements IEstimateVersion.SetMinuteColumnFormula
        QDVUserAPI.Wbs.EnsureEstimateVersionIsEditable(Me)
        Try
            Dim modifiedDescriptor As QDAPI.ColumnDefiner = underlyingEstimate.GetColumnDefinition(ColumnID, CType(-1, QDAPI.Estimate.View), False)
            Dim oldFormula As String = modifiedDescriptor.ColumnXLFormula
            modifiedDescriptor.ColumnXLFormula = ColumnFormula
            If Not oldFormula = ColumnFormula Then
                underlyingEstimate.SetColumnDefinition(CType(-1, QDAPI.Estimate.View), modifiedDescriptor, False, True,
                    "", True)
            End If
        Catch ex As Exception
            Dim errorMessage As String = "Failed to set formula to minute column: " & ex.Message
            Dim errorCode As Integer = ErrorIDs.FailedToSetMinuteColumnFormula
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetMinuteColumnFormula", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorCode, ex)
        End Try
    End Sub

    Private Sub RemoveAllLinksToDatabaseOfEstimate(Optional RemoveDBOfEstimateAfterward As Boolean = False, Optional WithMessages As Boolean = True) Implements IEstimateVersion.RemoveAllLinksToDatabaseOfEstimate
        QDVUserAPI.Wbs.EnsureEstimateVersionIsEditable(Me)
        Try
            underlyingEstimate._InterfaceFrmEstimate.DisconnectFromBase(WithMessages)
            If RemoveDBOfEstimateAfterward Then
                Try
                    underlyingEstimate.RemoveDataBaseOfEstimate()
                    underlyingEstimate._InterfaceFrmEstimate.RefreshTreeViewAfterRemovalOfDbOfEstimate()
                Catch ex As Exception
                    Dim errorMessage As String =
                            "Failed to remove the database of the estimate." & vbCrLf & ex.Message
                    Dim errorCode As Integer = ErrorIDs.FailedToRemoveAllLinksToDatabaseOfTheEstimate1
                    ErrorHandling.SetGlobalErrorMessageIfEmpty("RemoveAllLinksToDatabaseOfTheEstimate", errorMessage, -1)
                    Throw New QdvApiException(errorMessage, errorCode, ex)
                End Try
            End If
        Catch ex As Exception
            Dim errorMessage As String =
                    "Failed to remove all links to the database of the estimate." & vbCrLf & ex.Message
            Dim errorCode As Integer = ErrorIDs.FailedToRemoveAllLinksToDatabaseOfTheEstimate2
            ErrorHandling.SetGlobalErrorMessageIfEmpty("RemoveAllLinksToDatabaseOfTheEstimate", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorCode, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Set a column invisible or not
    ''' </summary>
    ''' <param name="ColumnID">The id of the column to change</param>
    ''' <param name="VisibleInEstimate">1 if the column must be visible in Estimate view, 0 otherwise</param>
    ''' <param name="VisibleInProgress">1 if the column must be visible in Progress view, 0 otherwise</param>
    ''' <remarks></remarks>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Sub SetMinuteColumnVisibleModeForMicroLanguage(ColumnID As String, VisibleInEstimate As Integer, VisibleInProgress As Integer) Implements MicroLanguageApi.IEstimateVersionForMicroLang.SetMinuteColumnVisibleModeForMicroLanguage
        Try
            SetMinuteColumnVisibleMode(ColumnID, VisibleInEstimate <> 0, VisibleInProgress <> 0)
        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetMinuteColumnVisibleMode",
                "Failed to set visible mode flags to minute column: " & ex.Message, -1)
        End Try
    End Sub

    ''' <summary>
    ''' Set a column formula
    ''' </summary>
    ''' <param name="ColumnID">ID of the column that will get the formula</param>
    ''' <param name="Formula">Formula that will be set into the column</param> 
    ''' <remarks></remarks>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Sub SetMinuteColumnFormulaForMicroLanguage(ColumnID As String, Formula As String) Implements MicroLanguageApi.IEstimateVersionForMicroLang.SetMinuteColumnFormulaForMicroLanguage
        Try
            SetMinuteColumnFormula(ColumnID, Formula)
        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetMinuteColumnFormula",
                "Failed to set formula to minute column: " & ex.Message, -1)
        End Try
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Sub RemoveAllLinksToDbOfEstimateForMicroLanguage(Optional RemoveDbOfEstimateAfterward As Integer = 0,
                                                            Optional WithMessage As Integer = 1) Implements MicroLanguageApi.IEstimateVersionForMicroLang.RemoveAllLinksToDbOfEstimateForMicroLanguage
        Dim removeDB As Boolean = False
        If RemoveDbOfEstimateAfterward = 1 Then
            removeDB = True
        End If
        Dim withMess As Boolean = True
        If WithMessage = 0 Then
            withMess = False
        End If
        RemoveAllLinksToDatabaseOfTheEstimate(removeDB, withMess, "")
    End Sub

    Private Sub CreateWordDocument(SourceFile As String, TargetFile As String, Optional RenderThroughWordAnyway As Boolean = False, Optional MacroToBeExecuted As String = "") Implements IEstimateVersion.CreateWordDocument
        Dim result As String = ""
        Try
            result = underlyingEstimate._InterfaceFrmEstimate.CreateWordDocument(SourceFile, TargetFile,
                RenderThroughWordAnyway,
                MacroToBeExecuted, Version)
            If Not result = "" Then
                Dim errorMessage As String = "Cannot create Word document " & TargetFile & "." & result
                Dim errorCode As Integer = ErrorIDs.CannotCreateWordDocument1
                ErrorHandling.SetGlobalErrorMessageIfEmpty("CreateWordDocument", errorMessage, -1)
                Throw New QdvApiException(errorMessage, errorCode)
            End If
        Catch ex As QdvApiException
            Throw
        Catch ex As Exception
            Dim errorMessage As String = "Cannot create Word document " & TargetFile & ". " & ex.Message
            Dim errorCode As Integer = ErrorIDs.CannotCreateWordDocument2
            ErrorHandling.SetGlobalErrorMessageIfEmpty("CreateWordDocument", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorCode, ex)
        End Try
    End Sub

    Private Sub ExtractWordTemplate(NameOfWordTemplate As String, FullPathToOutputFile As String) Implements IEstimateVersion.ExtractWordTemplate
        Dim result As String = ""
        Try
            result = underlyingEstimate._InterfaceFrmEstimate.ExtractWordTemplate(NameOfWordTemplate,
                FullPathToOutputFile, Version)
            If Not result = "" Then
                Dim errorMessage As String = "Cannot extract Word template " & NameOfWordTemplate & ". " & result
                Dim errorCode As Integer = ErrorIDs.CannotExtractWordTemplate1
                ErrorHandling.SetGlobalErrorMessageIfEmpty("ExtractWordTemplate", errorMessage, -1)
                Throw New QdvApiException(errorMessage, errorCode)
            End If
        Catch ex As QdvApiException
            Throw
        Catch ex As Exception
            Dim errorMessage As String = "Cannot extract Word template " & NameOfWordTemplate & ". " & ex.Message
            Dim errorCode As Integer = ErrorIDs.CannotExtractWordTemplate2
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ExtractWordTemplate", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorCode, ex)
        End Try

    End Sub

    Private Sub UpdateWholeEstimateFromDatabases(FieldsToBeUpdated As List(Of String), Optional CheckFields As List(Of String) = Nothing, Optional RestrictToDatabases As List(Of String) = Nothing) Implements IEstimateVersion.UpdateWholeEstimateFromDatabases
        QDVUserAPI.Wbs.EnsureEstimateVersionIsEditable(Me)
        Try
            underlyingEstimate._InterfaceFrmEstimate.UpdateRows(True, FieldsToBeUpdated,
                CheckFields, RestrictToDatabases)
        Catch ex As Exception
            Dim errorMessage As String = "Cannot update rows from databases in whole estimate!" & vbCrLf &
                                         ex.Message
            Dim errorCode As Integer = ErrorIDs.CannotUpdateWholeEstimateFromDatabases
            ErrorHandling.SetGlobalErrorMessageIfEmpty("UpdateWholeEstimateFromDatabases", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorCode, ex)
        End Try
    End Sub

    Public Function UpdateSets(entireEstimate As Boolean, Optional restrictToDatabases As IEnumerable(Of String) = Nothing, Optional dontUpdateEmptyFields As Boolean = True, Optional removeBoqReferences As Boolean = False) As SpreadsheetGear.IWorkbook Implements IEstimateVersion.UpdateSets
        Dim llrestrictToDatabases As List(Of String) = Nothing
        If Not restrictToDatabases Is Nothing Then
            llrestrictToDatabases = New List(Of String)(restrictToDatabases)
        End If
        Try
            Return underlyingEstimate._InterfaceFrmEstimate.UpdateSets(entireEstimate, llrestrictToDatabases, dontUpdateEmptyFields, removeBoqReferences)
        Catch ex As Exception
            Dim errorMessage As String = "Cannot update sets in the estimate from databases!" & vbCrLf &
                                         ex.Message
            Dim errorCode As Integer = ErrorIDs.CannotUpdateSetsFromDatabases
            Throw New QdvApiException(errorMessage, errorCode, ex)
        End Try

    End Function

    Public Function UpdateSets(taskID As String, fromRow As Integer, toRow As Integer, Optional restrictToDatabases As IEnumerable(Of String) = Nothing, Optional dontUpdateEmptyFields As Boolean = True, Optional removeBoqReferences As Boolean = False) As SpreadsheetGear.IWorkbook Implements IEstimateVersion.UpdateSets
        Dim llrestrictToDatabases As List(Of String) = Nothing
        If Not restrictToDatabases Is Nothing Then
            llrestrictToDatabases = New List(Of String)(restrictToDatabases)
        End If
        Try
            Return underlyingEstimate._InterfaceFrmEstimate.UpdateSetsExtended(taskID, fromRow, toRow, llrestrictToDatabases, dontUpdateEmptyFields, removeBoqReferences)
        Catch ex As Exception
            Dim errorMessage As String = "Cannot update sets in the estimate from databases!" & vbCrLf &
                                         ex.Message
            Dim errorCode As Integer = ErrorIDs.CannotUpdateSetsFromDatabases
            Throw New QdvApiException(errorMessage, errorCode, ex)
        End Try

    End Function

    Private Sub SetVatRate2(VatRate As Double) Implements IEstimateVersion.SetVatRate
        QDVUserAPI.Wbs.EnsureEstimateVersionIsEditable(Me)
        Try
            underlyingEstimate._InterfaceFrmEstimate.SetVatRate(VatRate)
        Catch ex As Exception
            Dim errorMessage As String = "Cannot set VAT rate!" & vbCrLf & ex.Message
            Dim errorCode As Integer = ErrorIDs.CannotSetVatRate
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetVATRate", errorMessage, -1)
            Throw New QdvApiException(errorMessage, errorCode, ex)
        End Try
    End Sub

    Private _FieldNames As List(Of IQDVWBSColumn)

    ''' <summary>
    ''' Legacy support method - this object is insecure because its content can change at any time
    ''' </summary>
    ''' <returns>The list of columns from the WBS</returns>
    Public ReadOnly Property Fieldnames As List(Of IQDVWBSColumn) Implements ILegacyQdvWbs.Fieldnames
        Get
            Return _FieldNames
        End Get
    End Property

    ''' <summary>
    ''' Legacy support method
    ''' </summary>
    ''' <returns>The list of columns from the MINUTES</returns>
    Public ReadOnly Property MinutesMapping As List(Of Mapping) Implements ILegacyQdvWbs.MinutesMapping
        Get
            Return ConvertToLegacyApi(Estimate.MinutesColumnMappings)
        End Get
    End Property

    ''' <summary>
    ''' Legacy support method
    ''' </summary>
    ''' <returns>The list of columns from the WBS</returns>
    Public ReadOnly Property WBSMapping As List(Of Mapping) Implements ILegacyQdvWbs.WBSMapping
        Get
            Return ConvertToLegacyApi(Me.Wbs.ColumnMappings)
        End Get
    End Property

    ''' <summary>
    ''' Legacy support method
    ''' </summary>
    ''' <returns>The list of tasks loaded in the current estimate</returns>
    Public Property Tasks As List(Of IQDVMinute) Implements ILegacyQdvWbs.Tasks

    ''' <summary>
    ''' Converts list to legacy api object.
    ''' </summary>
    ''' <param name="sourceData">Data from modern API.</param>
    Private Shared Function ConvertToLegacyApi(sourceData As List(Of IColumnMapping)) As List(Of Mapping)
        If sourceData Is Nothing Then
            Return Nothing
        End If
        Dim result As New List(Of Mapping)()
        For Each element As IColumnMapping In sourceData
            result.Add(TryCast(element, Mapping))
        Next
        Return result
    End Function

    <Obsolete("Use Qdv.UserApi.IWbs.GetFullData instead.")>
    Public Function GetFullDataForWBS(ForceRefresh As Boolean) As DataTable Implements ILegacyQdvWbs.GetFullDataForWBS
        Return Me.Wbs.GetFullData(ForceRefresh, Ixdaza.UserApi.LocationOfTotals.NewLocation)
    End Function

    <Obsolete("Use Qdv.UserApi.IMinute.GetFullData instead.")>
    Public Function GetFullDataForMinute(TaskHexID As String) As DataTable Implements ILegacyQdvWbs.GetFullDataForMinute
        Dim minute As IMinute = GetMinute(TaskHexID)
        If minute Is Nothing Then
            Return Nothing
        End If
        Return minute.GetFullData()
    End Function

    ''' <summary>
    ''' This function call sets the value of a parameter programmed in the GlobalVariable Userform
    ''' Property version
    ''' </summary>
    ''' <param name="VariableName">user friendly name of the field as seen in the globalvariables user interface</param>
    ''' <remarks></remarks>
    Public WriteOnly Property SetGlobalVariableByProperty(VariableName As String) As Object Implements ILegacyQdvWbs.SetGlobalVariableByProperty
        Set(value As Object)
            GlobalVariablesInternal.SetGlobalVariableByProperty(VariableName) = value
        End Set
    End Property

    ''' <summary>
    ''' This function call retrieves all user friendly names of the parameters programmed in the GlobalVariable Userform
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <exclude/>
    <Obsolete("Instead, use Qdv.UserApi.IGlobalVariables.GetVariableNames.
    The IGlobalVariables can be obtained from the Qdv.UserApi.IEstimateVersion.GlobalVariables property.
   ")>
    Public Function GetGlobalVariableNames() As IList(Of String) Implements ILegacyQdvWbs.GetGlobalVariableNames
        Return Me.GlobalVariables.GetGlobalVariableNames()
    End Function

    <Obsolete("Instead, use Qdv.UserApi.IGlobalVariables.GetVariableValue.
    The IGlobalVariables can be obtained from the Qdv.UserApi.IEstimateVersion.GlobalVariables property.
   ")>
    Public Function GetGlobalVariableValue(ByRef VariableName As String) As Object Implements ILegacyQdvWbs.GetGlobalVariableValue
        Return GlobalVariablesForMicroLang.GetVariableValueForMicroLang(VariableName)
    End Function

    <Obsolete("Instead, use Qdv.UserApi.IGlobalVariables.SetVariableValue.
    The IGlobalVariables can be obtained from the Qdv.UserApi.IEstimateVersion.GlobalVariables property.
   ")>
    Public Sub SetGlobalVariableValue(VariableName As String, VariableValue As Object, VariableType As Integer) Implements ILegacyQdvWbs.SetGlobalVariableValue
        Me.GlobalVariables.SetVariableValue(VariableName.Replace("___", "."), VariableValue, CType(VariableType, GlobalVariableType))
    End Sub

    <Obsolete("Use Qdv.UserApi.IOverhead.GetCellValueFromWorkbook, Qdv.UserApi.IBoq.GetCellValueFromWorkbook and Qdv.UserApi.IWbs.GetCellValueFromWorkbook()
    You can obtain these objects from Qdv.UserApi.IEstimateVersion.Overhead, Boq and Wbs properties.
   ")>
    Public Function GetCellValueFromWorkbook(WhichWorkbook As QDVEstimate.SelectWorkbook, WorksheetName As String, RangeReference As String) As Object Implements ILegacyQdvWbs.GetCellValueFromWorkbook
        Select Case WhichWorkbook
            Case QDVEstimate.SelectWorkbook.OverheadWorkbook
                Return Me.Overhead.GetCellValueFromWorkbook(WorksheetName, RangeReference)
            Case QDVEstimate.SelectWorkbook.WBSWorkbook
                Return Me.Wbs.GetCellValueFromWorkbook(WorksheetName, RangeReference)
            Case QDVEstimate.SelectWorkbook.BOQWorkbook
                Return Me.Boq.GetCellValueFromWorkbook(BoqWorkbookType.CalculatedWithComments, WorksheetName, RangeReference)
            Case QDVEstimate.SelectWorkbook.OriginalBOQWorkbook
                Return Me.Boq.GetCellValueFromWorkbook(BoqWorkbookType.MergedOriginalComments, WorksheetName, RangeReference)
            Case QDVEstimate.SelectWorkbook.OriginalBOQWorkbookWithFormulas
                Return Me.Boq.GetCellValueFromWorkbook(BoqWorkbookType.MergedOriginalFormulas, WorksheetName, RangeReference)
            Case Else
                ErrorHandling.SetGlobalErrorMessageIfEmpty("GetCellValueFromWorkbook", "Unknown workbook provided!", -1)
                Return Nothing
        End Select
    End Function

    <Obsolete("Use Qdv.UserApi.IOverhead.GetCellValueFromWorkbook, Qdv.UserApi.IBoq.GetCellValueFromWorkbook and Qdv.UserApi.IWbs.GetCellValueFromWorkbook()
    You can obtain these objects from Qdv.UserApi.IEstimateVersion.Overhead, Boq and Wbs properties.
   ")>
    Public Function GetCellValueFromWorkbook(WhichWorkbook As QDVEstimate.SelectWorkbook, WorksheetName As String, RowNumber As Integer, ColumnNumber As Integer) As Object Implements ILegacyQdvWbs.GetCellValueFromWorkbook
        Select Case WhichWorkbook
            Case QDVEstimate.SelectWorkbook.OverheadWorkbook
                Return Me.Overhead.GetCellValueFromWorkbook(WorksheetName, RowNumber, ColumnNumber)
            Case QDVEstimate.SelectWorkbook.WBSWorkbook
                Return Me.Wbs.GetCellValueFromWorkbook(WorksheetName, RowNumber, ColumnNumber)
            Case QDVEstimate.SelectWorkbook.BOQWorkbook
                Return Me.Boq.GetCellValueFromWorkbook(BoqWorkbookType.CalculatedWithComments, WorksheetName, RowNumber, ColumnNumber)
            Case QDVEstimate.SelectWorkbook.OriginalBOQWorkbook
                Return Me.Boq.GetCellValueFromWorkbook(BoqWorkbookType.MergedOriginalComments, WorksheetName, RowNumber,
                    ColumnNumber)
            Case QDVEstimate.SelectWorkbook.OriginalBOQWorkbookWithFormulas
                Return Me.Boq.GetCellValueFromWorkbook(BoqWorkbookType.MergedOriginalFormulas, WorksheetName, RowNumber,
                    ColumnNumber)
            Case Else
                ErrorHandling.SetGlobalErrorMessageIfEmpty("GetCellValueFromWorkbook", "Unknown workbook provided!", -1)
                Return Nothing
        End Select
    End Function

    <Obsolete("Use Qdv.UserApi.ITask.DeleteTask or Qdv.UserApi.IWbs.DeleteTask instead.")>
    Public Function DeleteTask(TaskIndex As String, Optional AllowMoveDataUp As Boolean = False, Optional AutoRenumbering As Boolean = True, Optional ByRef ErrorMessage As String = "") As Integer Implements ILegacyQdvWbs.DeleteTask
        Try
            Dim task As ITask = GetTask(TaskIndex)
            Me.Wbs.DeleteTask(task, AllowMoveDataUp, AutoRenumbering)
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("DeleteTask", ErrorMessage, -1)
            Return 10409
        End Try
        Return 0
    End Function

    <Obsolete("Use Qdv.UserApi.IWbs.CreateNewTask instead.")>
    Public Function CreateNewTask(FromTaskIndex As String, Optional ByRef ErrorNumber As Integer = 0,
                                  Optional ByRef ErrorMessage As String = "") As String Implements ILegacyQdvWbs.CreateNewTask
        Dim result As String = ""
        Try
            Dim task As ITask = GetTask(FromTaskIndex)
            result = Me.Wbs.CreateNewTask(task).HexID
        Catch ex As Exception
            ErrorMessage = "Failed to create new task: " & ex.Message
            ErrorNumber = ErrorIDs.FailedToCreateNewTask
            ErrorHandling.SetGlobalErrorMessageIfEmpty("CreateNewTask", ErrorMessage, -1)
            Return ""
        End Try
        Return result
    End Function

    <Obsolete("Use Qdv.UserApi.ITask.CreateNewSubTask or Qdv.UserApi.IWbs.CreateNewSubTask instead.")>
    Public Function CreateNewSubTask(FromTaskIndex As String, Optional ByRef ErrorNumber As Integer = 0,
                                     Optional ByRef ErrorMessage As String = "") As String _
        Implements ILegacyQdvWbs.CreateNewSubTask
        Dim result As String = ""
        Try
            Dim task As ITask = GetTask(FromTaskIndex)
            result = Me.Wbs.CreateNewSubTask(task).HexID
        Catch ex As Exception
            ErrorMessage = "Failed to create new sub-task: " & ex.Message
            ErrorNumber = ErrorIDs.FailedToCreateNewSubTask
            ErrorHandling.SetGlobalErrorMessageIfEmpty("CreateNewSubTask", ErrorMessage, -1)
            Return ""
        End Try
        Return result
    End Function

    <Obsolete("Use Qdv.UserApi.IWbs.GetTasksForScope instead.")>
    Public Function GetHexIDForScope(Scope As String, Optional GetAlsoChapters As Boolean = False) As List(Of String) Implements ILegacyQdvWbs.GetHexIDForScope
        Return WbsInternal.GetHexIDForScope(Scope, GetAlsoChapters)
    End Function

    <Obsolete("Use Qdv.UserApi.ITask.DepthLevel instead.")>
    Public Function GetHexIDDepthLevel(HexID24Chars As String) As Integer Implements ILegacyQdvWbs.GetHexIDDepthLevel
        Dim task As ITask = GetTask(HexID24Chars)
        If task Is Nothing Then
            Return -1
        End If
        Return task.DepthLevel
    End Function

    <EditorBrowsable(EditorBrowsableState.Never)>
    <Obsolete("You should no longer use this function because it returns only texts. Use Qdv.UserApi.ITask.GetFieldValue() instead.")>
    Public Function GetTaskValue(TaskItem As String, ColumnName As String) As String Implements ILegacyQdvWbs.GetTaskValue
        Dim ErrorNumber As Integer = 0
        Dim ErrorMessage As String = ""
        Dim result As Object = GetTaskOrBranchValue(TaskItem, ColumnName, ErrorNumber, ErrorMessage)
        If ErrorNumber = 0 Then
            If IsNothing(result) Then
                Return ""
            Else
                Return result.ToString()
            End If
        Else
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetTaskValue", ErrorMessage, -1)
            Return ""
        End If
    End Function

    <Obsolete("Use Qdv.UserApi.ITask.GetFieldValue() instead.")>
    Public Function GetTaskOrBranchValue(HexID As String, ColumnName As String, Optional ByRef ErrorNumber As Integer = 0,
                                         Optional ByRef ErrorMessage As String = "") As Object Implements ILegacyQdvWbs.GetTaskOrBranchValue
        Return GetTaskOrBranchValue(HexID, ColumnName, WhereInWBSBranches.Auto, ErrorNumber, ErrorMessage)
    End Function

    <Obsolete("Removed.")>
    Public Function SaveTaskInfo(ColumnName As String, NewValue As String) As Boolean Implements ILegacyQdvWbs.SaveTaskInfo
        Dim taskInfo As QDAPI.Estimate.TaskInfo = Nothing

        If taskInfo IsNot Nothing Then
            Dim index As String = taskInfo.HexIndex
            underlyingEstimate.WriteTaskInfo(taskInfo, index)
        End If
        Return True
    End Function

    <Obsolete("Use Qdv.UserApi.ITask.GetFieldValue() instead.")>
    Public Function GetTaskOrBranchValue(HexID As String, ColumnName As String, ReadWhereForBranches As WhereInWBSBranches,
                                         Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As Object Implements ILegacyQdvWbs.GetTaskOrBranchValue
        ErrorNumber = 0
        ErrorMessage = ""
        Try
            Return GetTask(HexID).GetFieldValue(ColumnName, Converter.ConvertEnumByName(Of PositionInWbsBranch)(ReadWhereForBranches))
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorNumber = ex.Id
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetTaskOrBranchValue", ErrorMessage, -1)
            Return Nothing
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorNumber = -1
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetTaskOrBranchValue", ErrorMessage, -1)
            Return Nothing
        End Try
    End Function

    <Obsolete("Use Qdv.UserApi.ITask.SetFieldValue instead.")>
    Public Sub SetWBSFieldValue(HexID As String, ColumnName As String, NewValue As Object,
                                Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "",
                                Optional WriteWhereForBranches As WhereInWBSBranches = WhereInWBSBranches.Auto) Implements ILegacyQdvWbs.SetWBSFieldValue
        Try
            GetTask(HexID).SetFieldValue(ColumnName, NewValue, Converter.ConvertEnumByName(Of PositionInWbsBranch)(WriteWhereForBranches))
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorNumber = ex.Id
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetWBSFieldValue", ErrorMessage, -1)
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorNumber = -1
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetWBSFieldValue", ErrorMessage, -1)
        End Try
    End Sub

    <Obsolete("Use Qdv.UserApi.IWbs.SetColumnTitle instead.")>
    Public Sub SetWBSColumnTitle(ColumnName As String, Formula As String, WhichRow As WBSTitleRow,
                                 Optional ByRef ErrorNumber As Integer = 0,
                                 Optional ByRef ErrorMessage As String = "") Implements ILegacyQdvWbs.SetWBSColumnTitle
        Try
            Me.Wbs.SetColumnTitle(ColumnName, Formula, Converter.ConvertEnumByName(Of WbsTitleRowPosition)(WhichRow))
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorNumber = ex.Id
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetWBSColumnTitle", ErrorMessage, -1)
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorNumber = -1
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetWBSColumnTitle", ErrorMessage, -1)
        End Try
    End Sub

    <Obsolete("Use Qdv.UserApi.ITask.GetFieldsValuesFromDb instead.")>
    Public Function GetWBSFieldsValues(HexID As String, ColumnIDs As List(Of String),
                                       Optional ByRef ErrorNumber As Integer = 0,
                                       Optional ByRef ErrorMessage As String = "") _
        As Dictionary(Of String, Object) Implements ILegacyQdvWbs.GetWBSFieldsValues
        Try
            Return GetTask(HexID).GetFieldsValuesFromDb(ColumnIDs)
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorNumber = ex.Id
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetWBSFieldsValues", ErrorMessage, -1)
            Return Nothing
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorNumber = -1
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetWBSFieldsValues", ErrorMessage, -1)
            Return Nothing
        End Try
    End Function

    <Obsolete("Use Qdv.UserApi.ITask.SetFieldsValuesToDb instead.")>
    Public Sub SetWBSFieldsValues(HexID As String, ColumnNamesWithValues As Dictionary(Of String, Object),
                                  Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") Implements ILegacyQdvWbs.SetWBSFieldsValues
        Try
            GetTask(HexID).SetFieldsValuesToDb(ColumnNamesWithValues)
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorNumber = ex.Id
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetWBSFieldsValues", ErrorMessage, -1)
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorNumber = -1
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetWBSFieldsValues", ErrorMessage, -1)
        End Try
    End Sub

    <Obsolete("Use Qdv.UserApi.IMinute.DeleteRow instead.")>
    Public Sub DeleteRowFromMinute(HexID As String, RowToDeleteFrom As Integer, Optional NumberOfRows As Integer = 1, Optional RecalcTask As Boolean = True, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") Implements ILegacyQdvWbs.DeleteRowFromMinute
        Try
            GetMinute(HexID).DeleteRow(RowToDeleteFrom, NumberOfRows, RecalcTask)
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorNumber = ex.Id
            ErrorHandling.SetGlobalErrorMessageIfEmpty("DeleteRowFromMinute", ErrorMessage, -1)
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorNumber = ErrorIDs.CannotDeleteRowFromMinute
            ErrorHandling.SetGlobalErrorMessageIfEmpty("DeleteRowFromMinute", ErrorMessage, -1)
        End Try
    End Sub

    <Obsolete("Use Qdv.UserApi.IMinute.InsertRows instead.")>
    Public Sub InsertRowsIntoMinute(HexID As String, RowToInsertAfter As Integer, Optional NumberOfRows As Integer = 1, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") Implements ILegacyQdvWbs.InsertRowsIntoMinute
        Try
            GetMinute(HexID).InsertRows(RowToInsertAfter, NumberOfRows)
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorNumber = ex.Id
            ErrorHandling.SetGlobalErrorMessageIfEmpty("InsertRowsIntoMinute", ErrorMessage, -1)
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorNumber = ErrorIDs.CannotInsertRowsIntoMinute
            ErrorHandling.SetGlobalErrorMessageIfEmpty("InsertRowsIntoMinute", ErrorMessage, -1)
        End Try
    End Sub

    <Obsolete("Use Qdv.UserApi.IMinute.SetFieldValue instead.")>
    Public Sub SetMinutesFieldValue(HexID As String, LineNr As Integer, ColumnNamesWithValues As Dictionary(Of String, Object)) Implements ILegacyQdvWbs.SetMinutesFieldValue
        Try
            GetMinute(HexID).SetFieldValue(LineNr, ColumnNamesWithValues)
        Catch ex As QdvApiException
            Dim errorMessage As String = ex.Message
            Dim errorCode As Integer = ex.Id
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetMinutesFieldValue", errorMessage, -1)
        Catch ex As Exception
            Dim errorMessage As String = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetMinutesFieldValue", errorMessage, -1)
        End Try
    End Sub

    <Obsolete("Use Qdv.UserApi.IMinute.SetFieldValue instead.")>
    Public Sub SetMinutesFieldValue(HexID As String, LineNr As Integer, ColumnName As String, NewValue As Object) Implements ILegacyQdvWbs.SetMinutesFieldValue

        Dim minute As IMinute = GetMinute(HexID)
        If minute Is Nothing Then
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetMinutesFieldValue", My.Resources.ErrorWrittingToField & " " & ColumnName, -1)
        Else
            minute.SetFieldValue(LineNr, ColumnName, NewValue)
        End If
    End Sub

    <Obsolete("Use Qdv.UserApi.IMinute.GetFieldValue instead.")>
    Public Function GetMinuteFieldValue(HexID As String, LineNr As Integer, ColumnName As String) As Object
        Dim minute As IMinute = GetMinute(HexID)
        If minute Is Nothing Then
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetMinuteFieldValue", My.Resources.ErrorReadingField & " " & ColumnName, -1)
            Return ""
        Else
            Return minute.GetFieldValue(LineNr, ColumnName)
        End If
    End Function

    Private Function ILegacyQdvWbs_GetMinuteFieldValue(HexID As String, LineNr As Integer, ColumnName As String) As Object _
        Implements ILegacyQdvWbs.GetMinuteFieldValue
        Return GetMinuteFieldValue(HexID, LineNr, ColumnName)
    End Function

    Private Function IEstimateVersionForMicroLang_GetMinuteFieldValue(HexID As String, LineNr As Integer, ColumnName As String) As Object _
        Implements MicroLanguageApi.IEstimateVersionForMicroLang.GetMinuteFieldValue
        Return GetMinuteFieldValue(HexID, LineNr, ColumnName)
    End Function

    <Obsolete("Use Qdv.UserApi.IMinute.GetMultipleTaskInGanttAssignation instead.")>
    Public Function GetMultipleTaskInGanttAssignation(HexID As String, LineNr As Integer,
                                                      Optional ByRef ErrorNumber As Integer = 0,
                                                      Optional ByRef ErrorMessage As String = "") _
        As GanttTasksAssignation Implements ILegacyQdvWbs.GetMultipleTaskInGanttAssignation
        Dim minute As IMinute = GetMinute(HexID)
        If minute Is Nothing Then
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetMultipleTaskInGanttAssignation", HexID, -1)
            Return Nothing
        Else
            Try
                Return ConvertToLegacyApi(minute.GetMultipleTaskInGanttAssignation(LineNr))
            Catch ex As QdvApiException
                ErrorMessage = ex.Message
                ErrorNumber = ex.Id
                ErrorHandling.SetGlobalErrorMessageIfEmpty("GetMultipleTaskInGanttAssignation", ErrorMessage, -1)
                Return Nothing
            Catch ex As Exception
                ErrorMessage = ex.Message
                ErrorNumber = -1
                ErrorHandling.SetGlobalErrorMessageIfEmpty("GetMultipleTaskInGanttAssignation", ErrorMessage, -1)
                Return Nothing
            End Try
        End If
    End Function

    Private Shared Function ConvertToLegacyApi(sourceData As IGanttTasksAssignation) As GanttTasksAssignation
        If sourceData Is Nothing Then
            Return Nothing
        End If
        Dim result As New GanttTasksAssignation()
        For Each element As IGanttTaskAssignationImage In sourceData.Tasks
            Dim resultElement As New GanttTasksAssignation.GanttTaskAssignationImage()
            resultElement.Key = element.Key
            resultElement.Percent = element.Percent
            resultElement.TaskID = element.TaskID
            result.Tasks.Add(resultElement)
        Next
        Return result
    End Function

    <Obsolete("Use Qdv.UserApi.IMinute.GetRowsCount instead.")>
    Public Function GetMinuteRowsCount(HexID As String) As Integer
        Dim minute As IMinute = GetMinute(HexID)
        If minute Is Nothing Then
            ' In case of databaseOfEstimate minute or overhead costs minute,
            ' their minutes are less often instantiated
            If HexID = "YYYYYYYYYYYYYYYYYYYYYYYY" Then
                Return 0
            ElseIf HexID = "ZZZZZZZZZZZZZZZZZZZZZZZZ" Then
                Return 0
            Else
                ErrorHandling.SetGlobalErrorMessageIfEmpty("GetMinuteRowsCount", HexID, -1)
                Return -1
            End If
        Else
            Return minute.GetRowsCount()
        End If
    End Function

    Private Function ILegacyQdvWbs_GetMinuteRowsCount(HexID As String) As Integer _
        Implements ILegacyQdvWbs.GetMinuteRowsCount
        Return GetMinuteRowsCount(HexID)
    End Function

    Private Function IEstimateVersionForMicroLang_GetMinuteRowsCount(HexID As String) As Integer _
        Implements MicroLanguageApi.IEstimateVersionForMicroLang.GetMinuteRowsCount
        Return GetMinuteRowsCount(HexID)
    End Function

    <Obsolete("Use Qdv.UserApi.IMinute.UpdateRowsFromDatabases instead.")>
    Public Function UpdateRowsFromDatabases(HexIndex As String, FromRow As Integer, ToRow As Integer, FieldsToBeUpdated As List(Of String), Optional CheckFields As List(Of String) = Nothing, Optional RestrictToDatabases As List(Of String) = Nothing, Optional ByRef ErrorMessage As String = "") As Integer Implements ILegacyQdvWbs.UpdateRowsFromDatabases
        Dim minute As IMinute = GetMinute(HexIndex)
        If minute Is Nothing Then
            ErrorHandling.SetGlobalErrorMessageIfEmpty("UpdateRowsFromDatabases", HexIndex, -1)
            Return 167
        Else
            Try
                minute.UpdateRowsFromDatabases(FromRow, ToRow, FieldsToBeUpdated, CheckFields, RestrictToDatabases)
                Return 0
            Catch ex As QdvApiException
                ErrorMessage = ex.Message
                ErrorHandling.SetGlobalErrorMessageIfEmpty("UpdateRowsFromDatabases", ErrorMessage, -1)
                Return ex.Id
            Catch ex As Exception
                ErrorMessage = ex.Message
                ErrorHandling.SetGlobalErrorMessageIfEmpty("UpdateRowsFromDatabases", ErrorMessage, -1)
                Return -1
            End Try
        End If
    End Function

    <Obsolete("Use Qdv.UserApi.IMinute.GetFieldsValues instead.")>
    Public Function GetMinuteFieldsValues(HexID As String, FromRow As Integer, ToRow As Integer, ColumnNames As List(Of String), Optional CollapsedSets As Boolean = False, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As Dictionary(Of String, Dictionary(Of Integer, Object)) Implements ILegacyQdvWbs.GetMinuteFieldsValues
        Dim minute As IMinute = GetMinute(HexID)
        If minute Is Nothing Then
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetMinuteFieldsValues", HexID, -1)
            Return Nothing
        Else
            Try
                Return minute.GetFieldsValues(FromRow, ToRow, ColumnNames, CollapsedSets)
            Catch ex As QdvApiException
                ErrorMessage = ex.Message
                ErrorNumber = ex.Id
                ErrorHandling.SetGlobalErrorMessageIfEmpty("GetMinuteFieldsValues", ErrorMessage, -1)
                Return Nothing
            Catch ex As Exception
                ErrorMessage = ex.Message
                ErrorNumber = -1
                ErrorHandling.SetGlobalErrorMessageIfEmpty("GetMinuteFieldsValues", ErrorMessage, -1)
                Return Nothing
            End Try

        End If
    End Function

    <Obsolete("Use Qdv.UserApi.IWbs.InsertColumnIntoWorkbook instead.")>
    Public Function InsertWBSColumnIntoWorkbook(ColumnID As String, Optional BeforeColumn As Integer = 0, Optional ErrorMessage As String = "") As Integer Implements ILegacyQdvWbs.InsertWBSColumnIntoWorkbook
        Try
            Me.Wbs.InsertColumnIntoWorkbook(ColumnID, BeforeColumn)
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("InsertWBSColumnIntoWorkbook", ErrorMessage, -1)
            Return ex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("InsertWBSColumnIntoWorkbook", ErrorMessage, -1)
            Return -1
        End Try
        Return 0
    End Function

    <Obsolete("Use Qdv.UserApi.IWbs.SetPermissionsOfColumn instead.")>
    Public Function SetPermissionsOfWBSColumn(ColumnNumber As Integer, AllowBranches As Boolean, AllowMinutes As Boolean, AllowTotals As Boolean, Optional ErrorMessage As String = "") As Integer Implements ILegacyQdvWbs.SetPermissionsOfWBSColumn
        Try
            Me.Wbs.SetPermissionsOfColumn(ColumnNumber, AllowBranches, AllowMinutes, AllowTotals)
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetPermissionsOfWBSColumn", ErrorMessage, -1)
            Return ex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetPermissionsOfWBSColumn", ErrorMessage, -1)
            Return -1
        End Try
        Return 0
    End Function

    <Obsolete("Use Qdv.UserApi.IWbs.SetColumnDescription instead.")>
    Public Function SetWBSColumnDescription(ColumnNumber As Integer, Description As String, Optional ErrorMessage As String = "") As Integer Implements ILegacyQdvWbs.SetWBSColumnDescription
        Try
            Me.Wbs.SetColumnDescription(ColumnNumber, Description)
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetWBSColumnDescription", ErrorMessage, -1)
            Return ex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetWBSColumnDescription", ErrorMessage, -1)
            Return -1
        End Try
        Return 0
    End Function

    <Obsolete("Use Qdv.UserApi.IWbs.SetColumnVisibility instead.")>
    Public Function SetWBSColumnVisibility(ColumnNumber As Integer, IsCurrentlyVisible As Boolean, Optional ErrorMessage As String = "") As Integer Implements ILegacyQdvWbs.SetWBSColumnVisibility
        Try
            Me.Wbs.SetColumnVisibility(ColumnNumber, IsCurrentlyVisible)
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetWBSColumnVisibility", ErrorMessage, -1)
            Return ex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetWBSColumnVisibility", ErrorMessage, -1)
            Return -1
        End Try
        Return 0
    End Function

    <Obsolete("Use Qdv.UserApi.IWbs.SetColumnCopyToQuantityFlag instead.")>
    Public Function SetWBSColumnCopyToQuantityFlag(ColumnID As String, CopyToQuantity As Boolean, Optional ErrorMessage As String = "") As Integer Implements ILegacyQdvWbs.SetWBSColumnCopyToQuantityFlag
        Try
            Me.Wbs.SetColumnCopyToQuantityFlag(ColumnID, CopyToQuantity)
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetWBSColumnCopyToQuantityFlag", ErrorMessage, -1)
            Return ex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetWBSColumnCopyToQuantityFlag", ErrorMessage, -1)
            Return -1
        End Try
        Return 0
    End Function

    <Obsolete("Use Qdv.UserApi.IWbs.SetColumnVisibleMode instead.")>
    Public Function SetWBSColumnVisibleMode(ColumnID As String, VisibleInEstimate As Boolean, VisibleInProgress As Boolean, Optional ErrorMessage As String = "") As Integer Implements ILegacyQdvWbs.SetWBSColumnVisibleMode
        Try
            Me.Wbs.SetColumnVisibleMode(ColumnID, VisibleInEstimate, VisibleInProgress)
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetWBSColumnVisibleMode", ErrorMessage, -1)
            Return ex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetWBSColumnVisibleMode", ErrorMessage, -1)
            Return -1
        End Try
        Return 0
    End Function

    <Obsolete("Use Qdv.UserApi.IWbs.GetColumnHeading instead.")>
    Public Function GetHeadingsInWBS(FieldMnemonic As String, Optional Version As Integer = 0) As WBSHeadings Implements ILegacyQdvWbs.GetHeadingsInWBS
        If underlyingEstimate Is Nothing Then
            Return New WBSHeadings()
        End If
        Dim apiInstance As IWbs = New Wbs(_CallingQDVEstimate, underlyingEstimate, Me, LicenseManager)
        Return ConvertToLegacyApi(apiInstance.GetColumnHeading(FieldMnemonic))
    End Function

    Private Shared Function ConvertToLegacyApi(sourceData As ColumnHeading) As WBSHeadings
        Dim result As WBSHeadings = New WBSHeadings
        result.ColumnIdentifierNumber = sourceData.ColumnIdentifierNumber
        result.DisplayedName = sourceData.DisplayedName
        result.ParentName = sourceData.ParentName
        Return result
    End Function

    <Obsolete("Use Qdv.UserApi.IEstimateVersion.RemoveAllLinksToDatabaseOfEstimate instead.")>
    Public Function RemoveAllLinksToDatabaseOfTheEstimate(Optional RemoveDBOfEstimateAfterward As Boolean = False, Optional WithMessages As Boolean = True, Optional ErrorMessage As String = "") As Integer Implements ILegacyQdvWbs.RemoveAllLinksToDatabaseOfTheEstimate
        Try
            RemoveAllLinksToDatabaseOfEstimate(RemoveDBOfEstimateAfterward, WithMessages)
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("RemoveAllLinksToDatabaseOfTheEstimate", ErrorMessage, -1)
            Return ex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("RemoveAllLinksToDatabaseOfTheEstimate", ErrorMessage, -1)
            Return -1
        End Try

        Return 0
    End Function

    <Obsolete("Use Qdv.UserApi.IWbs.SetValueToWholeColumn instead.")>
    Public Sub SetValueToWholeWBSColumn(ColumnName As String, Value As Object, Optional ByVal WriteToBranchesToo As Boolean = True, Optional ByVal WriteWhereForBranches As QDVWBS.WhereInWBSBranches = QDVWBS.WhereInWBSBranches.Auto, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") Implements ILegacyQdvWbs.SetValueToWholeWBSColumn
        Try
            Me.Wbs.SetValueToWholeColumn(ColumnName, Value, WriteToBranchesToo, Converter.ConvertEnumByName(Of PositionInWbsBranch)(WriteWhereForBranches))
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorNumber = ex.Id
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetValueToWholeWBSColumn", ErrorMessage, -1)
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorNumber = -1
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetValueToWholeWBSColumn", ErrorMessage, -1)
        End Try
    End Sub

    <Obsolete("Use Qdv.UserApi.IWbs.SumColumnsGlobally instead.")>
    Public Sub SumWBSColumnsGlobally(ByVal ColumnNamesToSum As String, ByVal TargetColumnName As String,
                              Optional ByVal SumAlsoBranches As Boolean = True, Optional ByVal SumWhereForBranches As QDVWBS.WhereInWBSBranches = QDVWBS.WhereInWBSBranches.Auto,
                              Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") Implements ILegacyQdvWbs.SumWBSColumnsGlobally
        Try
            Me.Wbs.SumColumnsGlobally(ColumnNamesToSum, TargetColumnName, SumAlsoBranches, Converter.ConvertEnumByName(Of PositionInWbsBranch)(SumWhereForBranches))
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorNumber = ex.Id
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SumWBSColumnsGlobally", ErrorMessage, -1)
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorNumber = -1
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SumWBSColumnsGlobally", ErrorMessage, -1)
        End Try
    End Sub

    <Obsolete("Use Qdv.UserApi.IWbs.CopyWholeColumnValues instead.")>
    Public Sub CopyWholeWBSColumnValues(ByVal SourceColumnName As String, ByVal TargetColumnName As String,
                                 Optional ByVal WriteToBranchesToo As Boolean = True, Optional ByVal WriteWhereForBranches As QDVWBS.WhereInWBSBranches = QDVWBS.WhereInWBSBranches.Auto,
                                 Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") Implements ILegacyQdvWbs.CopyWholeWBSColumnValues
        Try
            Me.Wbs.CopyWholeColumnValues(SourceColumnName, TargetColumnName, WriteToBranchesToo, Converter.ConvertEnumByName(Of PositionInWbsBranch)(WriteWhereForBranches))
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorNumber = ex.Id
            ErrorHandling.SetGlobalErrorMessageIfEmpty("CopyWholeWBSColumnValues", ErrorMessage, -1)
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorNumber = -1
            ErrorHandling.SetGlobalErrorMessageIfEmpty("CopyWholeWBSColumnValues", ErrorMessage, -1)
        End Try
    End Sub

    Private Function GetTask(hexId As String) As ITask
        Return WbsInternal.GetTask(hexId)
    End Function

    Private Function GetMinute(hexId As String) As IMinute
        Dim task As ITask = GetTask(hexId)
        If task Is Nothing Then
            ' In case of databaseOfEstimate minute or overhead costs minute,
            ' their minutes are less often instantiated
            If hexId = "YYYYYYYYYYYYYYYYYYYYYYYY" Then
                Return DatabaseOfEstimateMinute
            ElseIf hexId = "ZZZZZZZZZZZZZZZZZZZZZZZZ" Then
                Return OverheadCostsMinute
            Else
                Return Nothing
            End If
        Else
            Return task.Minute
        End If
    End Function

    <Obsolete("Use Qdv.UserApi.IEstimateVersion.CreateWordDocument instead.")>
    Public Function CreateWordDocument(SourceFile As String, TargetFile As String, Optional RenderThroughWordAnyway As Boolean = False, Optional MacroToBeExecuted As String = "", Optional ErrorMessage As String = "") As Integer Implements ILegacyQdvWbs.CreateWordDocument
        Try
            CreateWordDocument(SourceFile, TargetFile, RenderThroughWordAnyway, MacroToBeExecuted)
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("CreateWordDocument", ErrorMessage, -1)
            Return ex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("CreateWordDocument", ErrorMessage, -1)
            Return -1
        End Try

        Return 0

    End Function

    <Obsolete("Use Qdv.UserApi.IEstimateVersion.ExtractWordTemplate instead.")>
    Public Function ExtractWordTemplate(NameOfWordTemplate As String, FullPathToOutputFile As String, Optional ErrorMessage As String = "") As Integer Implements ILegacyQdvWbs.ExtractWordTemplate
        Try
            ExtractWordTemplate(NameOfWordTemplate, FullPathToOutputFile)
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ExtractWordTemplate", ErrorMessage, -1)
            Return ex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("ExtractWordTemplate", ErrorMessage, -1)
            Return -1
        End Try

        Return 0

    End Function

    <Obsolete("Use Qdv.UserApi.IEstimateVersion.EmptyCompleteEstimate instead.")>
    Public Function EmptyCompleteEstimate(Optional ByVal EmptyDatabaseOfTheEstimate As Boolean = False, Optional ByVal EmptyOverheadCostsTask As Boolean = False, Optional ByRef ErrorMessage As String = "") As Integer Implements ILegacyQdvWbs.EmptyCompleteEstimate
        Try
            EmptyCompleteEstimate(EmptyDatabaseOfTheEstimate, EmptyOverheadCostsTask)
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("EmptyCompleteEstimate", ErrorMessage, -1)
            Return ex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("EmptyCompleteEstimate", ErrorMessage, -1)
            Return -1
        End Try
        Return 0
    End Function

    <Obsolete("Use Qdv.UserApi.IEstimate.PushNewVersion instead.")>
    Public Function PushNewVersion(Optional ByVal ClosingComment As String = "", Optional ByVal OpeningComment As String = "",
                            Optional ByVal SaveBoQ As Boolean = True, Optional ByVal SaveWordTemplates As Boolean = False,
                            Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As Boolean Implements ILegacyQdvWbs.PushNewVersion

        Try
            Estimate.PushNewVersion(ClosingComment, OpeningComment, SaveBoQ, SaveWordTemplates)
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorNumber = ex.Id
            ErrorHandling.SetGlobalErrorMessageIfEmpty("PushNewVersion", ErrorMessage, -1)
            Return False
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorNumber = -1
            ErrorHandling.SetGlobalErrorMessageIfEmpty("PushNewVersion", ErrorMessage, -1)
            Return False
        End Try
        Return True
    End Function

    <Obsolete("Use Qdv.UserApi.IEstimate.PushNewProgress instead.")>
    Public Function PushNewProgress(Optional ByVal ClosingComment As String = "", Optional ByVal OpeningComment As String = "",
                                    Optional ByVal SaveBoQ As Boolean = True, Optional ByVal SaveWordTemplates As Boolean = False,
                                    Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As Boolean _
        Implements ILegacyQdvWbs.PushNewProgress

        Try
            Estimate.PushNewProgress(ClosingComment, OpeningComment, SaveBoQ, SaveWordTemplates)
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorNumber = ex.Id
            ErrorHandling.SetGlobalErrorMessageIfEmpty("PushNewProgress", ErrorMessage, -1)
            Return False
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorNumber = -1
            ErrorHandling.SetGlobalErrorMessageIfEmpty("PushNewProgress", ErrorMessage, -1)
            Return False
        End Try
        Return True
    End Function

    <Obsolete("Use Qdv.UserApi.IEstimate.FreezeCurrentVersion instead.")>
    Public Function FreezeCurrentVersion(Optional ByVal ClosingComment As String = "", Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As Boolean Implements ILegacyQdvWbs.FreezeCurrentVersion
        Try
            Estimate.FreezeCurrentVersion(ClosingComment)
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorNumber = ex.Id
            ErrorHandling.SetGlobalErrorMessageIfEmpty("FreezeCurrentVersion", ErrorMessage, -1)
            Return False
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorNumber = -1
            ErrorHandling.SetGlobalErrorMessageIfEmpty("FreezeCurrentVersion", ErrorMessage, -1)
            Return False
        End Try
        Return True
    End Function

    <Obsolete("Use Qdv.UserApi.IEstimate.IsCurrentVersionFrozen instead.")>
    Public Function IsCurrentVersionFrozen() As Boolean Implements ILegacyQdvWbs.IsCurrentVersionFrozen
        Return Estimate.IsCurrentVersionFrozen()
    End Function

    <Obsolete("Use Qdv.UserApi.IEstimateVersion.IsProgress instead.")>
    Public Function IsProgress() As Integer
        If IsProgressAsBool() Then
            Return 1
        Else
            Return 0
        End If
    End Function

    Private Function ILegacyQdvWbs_IsProgress() As Integer Implements ILegacyQdvWbs.IsProgress
        Return IsProgress()
    End Function

    Private Function IEstimateVersionForMicroLang_IsProgressAsInteger() As Integer _
        Implements MicroLanguageApi.IEstimateVersionForMicroLang.IsProgressAsInteger
        Return IsProgress()
    End Function


    <Obsolete("Use Qdv.UserApi.IEstimateVersion.SetMinuteFieldValueUponCriteria instead.")>
    Public Function SetMinuteFieldValueUponCriteria(ByVal IdentifyFields As Dictionary(Of String, Object),
                                                   ByVal Updatefields As Dictionary(Of String, Object),
                                                   Optional ByVal Excludefields As Dictionary(Of String, Object) = Nothing,
                                                   Optional ByVal ComputeRowsDirectly As Boolean = False,
                                                   Optional ByRef ErrorMessage As String = "",
                                                   Optional ByRef ErrorNumber As Integer = 0) As Integer _
        Implements ILegacyQdvWbs.SetMinuteFieldValueUponCriteria
        Try
            Return SetMinuteFieldValueUponCriteria2(IdentifyFields, Updatefields, Excludefields, ComputeRowsDirectly)
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorNumber = ex.Id
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetMinuteFieldValueUponCriteria", ErrorMessage, -1)
            Return 0
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorNumber = -1
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetMinuteFieldValueUponCriteria", ErrorMessage, -1)
            Return 0
        End Try
    End Function

    <Obsolete("Use Qdv.UserApi.IEstimateVersion.MakeGroupsSets instead.")>
    Public Function MakeGroupsSets(ByVal PreserveSets As Boolean, Optional ByVal ErrorMessage As String = "") As Integer Implements ILegacyQdvWbs.MakeGroupsSets
        Try
            MakeGroupsSets(PreserveSets)
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("MakeGroupsSets", ErrorMessage, -1)
            Return ex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("MakeGroupsSets", ErrorMessage, -1)
            Return -1
        End Try
        Return 0
    End Function

    <Obsolete("Use Qdv.UserApi.IEstimateVersion.RemoveAllRowsHavingNoSellingPrice instead.")>
    Public Function RemoveAllRowsHavingNoSellingPrice(Optional ByVal ErrorMessage As String = "") As Integer Implements ILegacyQdvWbs.RemoveAllRowsHavingNoSellingPrice
        Try
            RemoveAllRowsHavingNoSellingPrice()
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("RemoveAllRowsHavingNoSellingPrice", ErrorMessage, -1)
            Return ex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("RemoveAllRowsHavingNoSellingPrice", ErrorMessage, -1)
            Return -1
        End Try
        Return 0
    End Function

    <Obsolete("Use Qdv.UserApi.IEstimateVersion.SetMinuteColumnVisibleMode instead.")>
    Public Function SetMinuteColumnVisibleMode(ColumnID As String, VisibleInEstimate As Boolean, VisibleInProgress As Boolean, Optional ErrorMessage As String = "") As Integer Implements ILegacyQdvWbs.SetMinuteColumnVisibleMode
        Try
            SetMinuteColumnVisibleMode(ColumnID, VisibleInEstimate, VisibleInProgress)
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetMinuteColumnVisibleMode", ErrorMessage, -1)
            Return ex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetMinuteColumnVisibleMode", ErrorMessage, -1)
            Return -1
        End Try
        Return 0
    End Function

    <Obsolete("Use Qdv.UserApi.IEstimateVersion.UpdateMinuteValues instead.")>
    Public Function UpdateMinuteValues(UpdateColumnName As String, NewValue As Object, WhereColumnName As String, WhereValue As Object, WhereType As WhereTypeEnum, WhereIsCaseSensitive As Boolean, Chapters As String, ChaptersWhereType As WhereTypeEnum) As Boolean Implements ILegacyQdvWbs.UpdateMinuteValues
        UpdateMinuteValues2(UpdateColumnName, NewValue, WhereColumnName, WhereValue,
            Converter.ConvertEnumByName(Of WhereConditionType)(WhereType), WhereIsCaseSensitive, Chapters,
            Converter.ConvertEnumByName(Of WhereConditionType)(ChaptersWhereType))
        Return True
    End Function

    <Obsolete("Use Qdv.UserApi.IEstimateVersion.UpdateMinuteValues instead.")>
    Public Function UpdateMinuteValues(UpdateColumnName As String, NewValue As Object, WhereColumnName As String, WhereValue As Object, WhereType As WhereTypeEnum, WhereIsCaseSensitive As Boolean) As Boolean Implements ILegacyQdvWbs.UpdateMinuteValues
        UpdateMinuteValues2(UpdateColumnName, NewValue, WhereColumnName, WhereValue,
            Converter.ConvertEnumByName(Of WhereConditionType)(WhereType), WhereIsCaseSensitive)
        Return True
    End Function

    <Obsolete("Use Qdv.UserApi.IEstimateVersion.UpdateMinuteValues instead.")>
    Public Function UpdateMinuteValues(UpdateColumnName As String, NewValue As Object, WhereColumnName As String, WhereValue As Object, WhereType As WhereTypeEnum, WhereIsCaseSensitive As Boolean, HexID As String()) As Boolean Implements ILegacyQdvWbs.UpdateMinuteValues
        Try
            Dim allTasks As New List(Of ITask)
            Dim taskHexId As String = ""
            For Each taskHexId In HexID
                If Not String.IsNullOrEmpty(taskHexId) Then
                    Dim task As ITask = GetTask(taskHexId)
                    If task IsNot Nothing Then
                        allTasks.Add(task)
                    End If
                End If
            Next
            UpdateMinuteValues2(UpdateColumnName, NewValue, WhereColumnName, WhereValue,
            Converter.ConvertEnumByName(Of WhereConditionType)(WhereType), WhereIsCaseSensitive, allTasks)
        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("UpdateMinuteValues", ex.Message, -1)
            Return False
        End Try
        Return True
    End Function

    <Obsolete("Use Qdv.UserApi.IEstimateVersion.UpdateWholeEstimateFromDatabases instead.")>
    Public Function UpdateWholeEstimateFromDatabases(FieldsToBeUpdated As List(Of String), Optional CheckFields As List(Of String) = Nothing, Optional RestrictToDatabases As List(Of String) = Nothing, Optional ByRef ErrorMessage As String = "") As Integer Implements ILegacyQdvWbs.UpdateWholeEstimateFromDatabases
        Try
            UpdateWholeEstimateFromDatabases(FieldsToBeUpdated, CheckFields, RestrictToDatabases)
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("UpdateWholeEstimateFromDatabases", ErrorMessage, -1)
            Return ex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("UpdateWholeEstimateFromDatabases", ErrorMessage, -1)
            Return -1
        End Try
        Return 0
    End Function

    <Obsolete("Use Qdv.UserApi.IEstimateVersion.SetVatRate instead.")>
    Public Function SetVATRate(VATRate As Double, Optional ByRef ErrorMessage As String = "") As Integer Implements ILegacyQdvWbs.SetVATRate
        Try
            SetVatRate2(VATRate)
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetVATRate", ErrorMessage, -1)
            Return ex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetVATRate", ErrorMessage, -1)
            Return -1
        End Try
        Return 0
    End Function

    <Obsolete("Use Qdv.UserApi.IEstimateVersion.SetMinuteColumnFormula instead.")>
    Public Function SetMinuteColumnFormula(ColumnID As String, ColumnFormula As String, Optional ErrorMessage As String = "") As Integer Implements ILegacyQdvWbs.SetMinuteColumnFormula
        Try
            SetMinuteColumnFormula(ColumnID, ColumnFormula)
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetMinuteColumnFormula", ErrorMessage, -1)
            Return ex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("SetMinuteColumnFormula", ErrorMessage, -1)
            Return -1
        End Try
        Return 0
    End Function

    <Obsolete("Use Qdv.UserApi.IMinute.GetFieldValue instead.")>
    Public Function GetMinuteValue(TaskNr As String, MinuteLineNr As Integer, ColumnName As String) As String Implements ILegacyQdvWbs.GetMinuteValue
        Return ""
    End Function

    <Obsolete("Use Qdv.UserApi.IWbs.SetValueToWholeColumn instead.")>
    Public Sub SetValueToWholeWBSColumn(ID_Of_Column As String, Value As Object, Optional AlsoBranches As Integer = 0) Implements ILegacyQdvWbs.SetValueToWholeWBSColumn
        SetValueToWholeWBSColumn(ID_Of_Column, Value, AlsoBranches <> 0, 0, 0, "")
    End Sub

    <Obsolete("Use Qdv.UserApi.IWbs.SetValueToWholeColumn instead.")>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Sub SetValueToWholeWBSColumnForMicroLanguage(ID_Of_Column As String, Value As Object, Optional AlsoBranches As Integer = 0) Implements ILegacyQdvWbs.SetValueToWholeWBSColumnForMicroLanguage
        SetValueToWholeWBSColumn(ID_Of_Column, Value, AlsoBranches <> 0, 0, 0, "")
    End Sub

    <Obsolete("Use Qdv.UserApi.IEstimateVersion.RemoveTotalModeEverywhere instead.")>
    Public Function RemoveTotalModeEverywhere(Optional ByRef ErrorMessage As String = "") As Integer Implements ILegacyQdvWbs.RemoveTotalModeEverywhere
        Try
            RemoveTotalModeEverywhere()
        Catch ex As QdvApiException
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("RemoveTotalModeEverywhere", ErrorMessage, -1)
            Return ex.Id
        Catch ex As Exception
            ErrorMessage = ex.Message
            ErrorHandling.SetGlobalErrorMessageIfEmpty("RemoveTotalModeEverywhere", ErrorMessage, -1)
            Return -1
        End Try
        Return 0
    End Function
End Class
