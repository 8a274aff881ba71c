' Exposes one estimate version's overhead workbook and currency settings through the user API.
' Every interface member calls the license check first, and the members that change state (setting
' rates, locking, getting the live workbook, releasing) first require the version to be editable.
' Access to the live workbook takes two steps: GetLockOnWorkbook only records a request,
' GetWorkbook then takes the estimate-level lock and blocks macro events, and
' ReleaseLockOnWorkbook undoes both. Cell reads and GetReadOnlyCopyOfWorkbook skip the lock
' entirely and work on the version's workbook.
Imports Ixdaza.UserApi
Imports SpreadsheetGear

Friend Class Overhead
    Implements Ixdaza.UserApi.IOverhead

    Private _Estimate As QDAPI.Estimate
    Private version As Ixdaza.UserApi.IEstimateVersion
    ''' <summary>
    ''' Per-instance request flag: set by GetLockOnWorkbook, required by GetWorkbook, and cleared by
    ''' ReleaseLockOnWorkbook only when the release succeeds or no estimate lock was held.
    ''' </summary>
    Private workbookIsResquestedForLock As Boolean = False

    Private _LicenseManager As ILicenseManager = Nothing

    ''' <summary>
    ''' Falls back to a NullLicenceManager when the constructor was given Nothing, so the
    ''' CheckLicense calls never hit a null reference.
    ''' </summary>
    Private ReadOnly Property LicenseManager() As ILicenseManager
        Get
            If _LicenseManager Is Nothing Then
                _LicenseManager = New NullLicenceManager()
            End If
            Return _LicenseManager
        End Get
    End Property

    Friend Sub New(estimate As QDAPI.Estimate, version As IEstimateVersion, licenseMgr As ILicenseManager)
        _Estimate = estimate
        Me.version = version
        _LicenseManager = licenseMgr
    End Sub

    Function GetCellValueFromWorkbook(ByVal WorksheetName As String, ByVal RangeReference As String) As Object Implements Ixdaza.UserApi.IOverhead.GetCellValueFromWorkbook
        LicenseManager.CheckLicense()

        ' A non-empty RangeReference selects the address branch of the internal reader, so the
        ' zero row and column are ignored.
        Return GetCellValueFromWorkbookInternal(WorksheetName, 0, 0, RangeReference)
    End Function

    Function GetCellValueFromWorkbook(ByVal WorksheetName As String, ByVal RowNumber As Integer, ByVal ColumnNumber As Integer) As Object Implements Ixdaza.UserApi.IOverhead.GetCellValueFromWorkbook
        LicenseManager.CheckLicense()

        ' The empty reference makes the internal reader use the row and column branch instead.
        Return GetCellValueFromWorkbookInternal(WorksheetName, RowNumber, ColumnNumber, "")
    End Function

    ''' <summary>
    ''' Reads the top-left cell of the merge area, so any cell inside a merged block returns the
    ''' block's value. Any failure, such as an unknown sheet name or a bad address, is swallowed: a
    ''' global error is recorded only if none is set yet, and Nothing is returned.
    ''' </summary>
    Private Function GetCellValueFromWorkbookInternal(ByVal WorksheetName As String, ByVal RowNumber As Integer, ByVal ColumnNumber As Integer, ByVal RangeReference As String) As Object
        Dim wbObj As String = ""

        Try
            ' Used only to build the error text in the Catch block.
            wbObj = "Overhead Workbook"
            If RangeReference <> "" Then
                Return _Estimate.GetOverheadWorkbook(version.Version).Worksheets(WorksheetName).Range(RangeReference).MergeArea.Cells(0, 0).Value
            Else
                Return _Estimate.GetOverheadWorkbook(version.Version).Worksheets(WorksheetName).Range(RowNumber, ColumnNumber).MergeArea.Cells(0, 0).Value
            End If
        Catch
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetCellValueFromWorkbook", String.Format("Cannot get workbook: {0}!", wbObj), -1)
            Return Nothing
        End Try
    End Function

    Public Function GetCurrencyRates() As System.Collections.Generic.Dictionary(Of String, Double) Implements Ixdaza.UserApi.IOverhead.GetCurrencyRates
        LicenseManager.CheckLicense()

        Return _Estimate.GetCurrencyRates()
    End Function

    Public Function SetCurrencyRates(ByVal CurrencyRates As System.Collections.Generic.Dictionary(Of String, Double)) As Integer Implements Ixdaza.UserApi.IOverhead.SetCurrencyRates
        Wbs.EnsureEstimateVersionIsEditable(version)
        LicenseManager.CheckLicense()

        Return _Estimate.WriteCurrencyRates(CurrencyRates)
    End Function
    Public Function GetCurrencyOfEstimate() As String Implements Ixdaza.UserApi.IOverhead.GetCurrencyOfEstimate
        LicenseManager.CheckLicense()

        Return _Estimate.GetCurrencyOfTheEstimate()
    End Function

    ''' <summary>
    ''' Takes no estimate-level lock; it only marks the request. A second call before release
    ''' reports an error and returns False instead of throwing.
    ''' </summary>
    Public Function GetLockOnWorkbook() As Boolean Implements Ixdaza.UserApi.IOverhead.GetLockOnWorkbook
        'protected = true, locked = false
        'all protected = true, locked = true
        Wbs.EnsureEstimateVersionIsEditable(version)
        LicenseManager.CheckLicense()

        If workbookIsResquestedForLock = False Then
            workbookIsResquestedForLock = True
            Return True
        Else
            ErrorHandling.SetGlobalErrorMessageIfEmpty("GetLockOnWorkbook", "Overhead workbook is already locked!", -1)
            Return False
        End If
    End Function

    Public Function GetReadOnlyCopyOfWorkbook(wbParameters As WorkbookParameters) As SpreadsheetGear.IWorkbook Implements IOverhead.GetReadOnlyCopyOfWorkbook
        LicenseManager.CheckLicense()

        Dim workbook As SpreadsheetGear.IWorkbook = Nothing
        Try
            ' The copy comes from this instance's version. Custom functions are registered on the
            ' copy's workbook set so that formulas using them can still calculate. Any exception
            ' during copy or registration is rethrown as COPY_WORKBOOK_FAILED_NOWKSHEET.
            workbook = WorksheetManager.CopyWorkbook(_Estimate.GetOverheadWorkbook(version.Version), wbParameters.FileFormat)
            workbook.WorkbookSet.Add(New QDAPI.MultiLang(_Estimate.MyAPI))
            workbook.WorkbookSet.Add(New QDAPI.Num2Words(_Estimate.MyAPI))
            workbook.WorkbookSet.Add(New QDAPI.SpreadCashOnRow(_Estimate))
            workbook.WorkbookSet.Add(QDAPI.ConsolidateCashFlow.ConsolidateCashFlowSingleton)
            workbook.WorkbookSet.Add(New QDAPI.GetDataFromMinute(_Estimate, True))
            workbook.WorkbookSet.Add(New QDAPI.GetVariableFromProgress(_Estimate))
            workbook.WorkbookSet.Add(New QDAPI.GetVariableFromVersion(_Estimate))
        Catch ex As Exception
            Throw New QdvApiException(ex.Message, ApiErrorCode.COPY_WORKBOOK_FAILED_NOWKSHEET, ex)
        End Try

        If Not IsNothing(workbook) Then
            If Not wbParameters.KeepProtected Then WorksheetManager.UnprotectWorkbook(workbook)
            If Not wbParameters.KeepFormulas Then
                For Each wks As SpreadsheetGear.IWorksheet In workbook.Worksheets
                    ' Pasting each sheet's cells onto themselves as values replaces every formula
                    ' with its current result.
                    wks.Cells.Copy(wks.Cells, PasteType.Values, PasteOperation.None, False, False)
                Next
            End If
            If wbParameters.ShowHeadingsAndGridlines Then
                Dim wksMgr As New WorksheetManager
                wksMgr.ShowHeadingsAndGridlines(workbook)
            End If
        Else
            ' Covers a copy that returned Nothing without throwing.
            Throw New QdvApiException("Cannot get Overhead workbook!", ApiErrorCode.COPY_WORKBOOK_FAILED_NOWKSHEET)
        End If
        Return workbook
    End Function

    Public Function GetWorkbook() As SpreadsheetGear.IWorkbook Implements Ixdaza.UserApi.IOverhead.GetWorkbook
        Wbs.EnsureEstimateVersionIsEditable(version)
        LicenseManager.CheckLicense()

        ' If the estimate is already protected through the user API, the workbook is returned
        ' without taking the lock again.
        If workbookIsResquestedForLock Then
            If Not _Estimate.IsOverheadWorkbookProtectedThruUserAPI Then
                If _Estimate.GetUserAPILockOnWorkbook(QDAPI.Estimate.SelectWorkbook.e_OverheadWB) Then
                    ' Macro events stay blocked while the caller holds the live workbook, until
                    ' ReleaseLockOnWorkbook clears this.
                    _Estimate._BlockAllEventsFromMacro = True
                    Return _Estimate.GetOverheadWorkbook()
                Else
                    Throw New QdvApiException("Cannot get lock on workbook!", ApiErrorCode.GET_LOCK_ON_WORKBOOK_FAILED)
                End If
            Else
                Return _Estimate.GetOverheadWorkbook()
            End If
        Else
            Throw New QdvApiException("Must acquire a lock on the workbook before you call the GetWorkboook() function!", ApiErrorCode.MUST_LOCK_WORKBOOK)
        End If
    End Function

    ''' <summary>
    ''' Every path resets macro event blocking. If the estimate refuses to release, the request flag
    ''' stays set, so the caller can call again. Returns False when no lock was ever requested.
    ''' </summary>
    Public Function ReleaseLockOnWorkbook() As Boolean Implements Ixdaza.UserApi.IOverhead.ReleaseLockOnWorkbook
        Wbs.EnsureEstimateVersionIsEditable(version)
        LicenseManager.CheckLicense()

        If workbookIsResquestedForLock Then
            If _Estimate.IsOverheadWorkbookProtectedThruUserAPI Then
                If _Estimate.ReleaseUserAPILockOnWorkbook(QDAPI.Estimate.SelectWorkbook.e_OverheadWB) Then
                    workbookIsResquestedForLock = False
                    _Estimate._BlockAllEventsFromMacro = False
                    Return True
                Else
                    _Estimate._BlockAllEventsFromMacro = False
                    Return False
                End If
            Else
                workbookIsResquestedForLock = False
                _Estimate._BlockAllEventsFromMacro = False
                Return True
            End If
        Else
            _Estimate._BlockAllEventsFromMacro = False
            Return False
        End If
    End Function

    ''' <summary>
    ''' Private, but still reachable through the interface. It refreshes through the estimate form's
    ''' cash refresh.
    ''' </summary>
    <System.Obsolete("Use IOverhead.EnsureAllSheetsRefreshed instead.")>
    Private Sub RefreshPlannerAndCashDataSheets() Implements Ixdaza.UserApi.IOverhead.RefreshPlannerAndCashDataSheets
        LicenseManager.CheckLicense()

        Try
            _Estimate._InterfaceFrmEstimate.RefreshCash()
        Catch ex As System.Exception
            Throw New QdvApiException("Cannot refresh Planner and cash data sheets.", ApiErrorCode.REFRESH_PLANNER_AND_CASH_SHEETS, ex)
        End Try
    End Sub

    Public Sub EnsureAllSheetsRefreshed() Implements IOverhead.EnsureAllSheetsRefreshed
        LicenseManager.CheckLicense()

        Try
            ' Failures are wrapped using the same error code as the obsolete planner and cash
            ' refresh.
            _Estimate._InterfaceFrmEstimate.EnsureCorrectOverhead()
        Catch ex As System.Exception
            Throw New QdvApiException("Cannot refresh Overhead sheets.", ApiErrorCode.REFRESH_PLANNER_AND_CASH_SHEETS, ex)
        End Try
    End Sub

End Class
