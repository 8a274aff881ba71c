''' <summary>
''' Represents the boq
''' </summary>
''' <remarks></remarks>
Friend Class Boq
    Implements Ixdaza.UserApi.IBoq

    ''' <summary>
    ''' Every read and copy in this class goes through this estimate. The original-workbook cases
    ''' temporarily change its ProgressStatement, so that property is shared, mutable state during a
    ''' call.
    ''' </summary>
    Private _Estimate As QDAPI.Estimate
    ''' <summary>
    ''' Version selector fixed at construction. For the BoQ workbook, a value of zero or less is
    ''' sent to GetCustomerBoQs as -1. For the two original workbooks it is written unchanged into
    ''' ProgressStatement, so 0 becomes -1 in one path and stays 0 in the other.
    ''' </summary>
    Private VersionIndex As Integer
    Private _OriginalBOQWorkbookIsResquestedForLock As Boolean = False
    Private _ImageOfBOQWorkbookIsResquestedForLock As Boolean = False
    Private _LicenseManager As ILicenseManager = Nothing

    Private ReadOnly Property LicenseManager() As ILicenseManager
        Get
            If _LicenseManager Is Nothing Then
                ' use NullLicenceManager class to prevent license checking with base class
                ' this is only here to provide support for unit testing
                _LicenseManager = New NullLicenceManager
            End If
            Return _LicenseManager
        End Get
    End Property

    ''' <summary>
    ''' licenseMgr may be Nothing. In that case the LicenseManager property substitutes a
    ''' NullLicenceManager on first use.
    ''' </summary>
    Friend Sub New(ByVal estimate As QDAPI.Estimate, ByVal versionIndex As Integer, ByVal licenseMgr As ILicenseManager)
        _Estimate = estimate
        Me.VersionIndex = versionIndex
        _LicenseManager = licenseMgr
    End Sub

    ''' <summary>
    ''' Checks the license before any workbook work, then passes row and column 0. The helper
    ''' ignores them while the reference is non-empty, but an empty reference falls through to the
    ''' numeric path and reads row 0, column 0.
    ''' </summary>
    Public Function GetCellValueFromWorkbook(WhichWorkbook As Ixdaza.UserApi.BoqWorkbookType, WorksheetName As String,
                                             RangeReference As String) As Object Implements Ixdaza.UserApi.IBoq.GetCellValueFromWorkbook
        LicenseManager.CheckLicense()
        Return GetCellValueFromWorkbookInternal(WhichWorkbook, WorksheetName, 0, 0, RangeReference)
    End Function

    ''' <summary>
    ''' Passes an empty reference so the helper takes the numeric path. RowNumber and ColumnNumber
    ''' are handed to Range unchanged.
    ''' </summary>
    Public Function GetCellValueFromWorkbook(WhichWorkbook As Ixdaza.UserApi.BoqWorkbookType, WorksheetName As String,
                                             RowNumber As Integer, ColumnNumber As Integer) As Object Implements Ixdaza.UserApi.IBoq.GetCellValueFromWorkbook
        LicenseManager.CheckLicense()
        Return GetCellValueFromWorkbookInternal(WhichWorkbook, WorksheetName, RowNumber, ColumnNumber, "")
    End Function

    ''' <summary>
    ''' Shared reader behind both public overloads. It picks the workbook by type, resolves the
    ''' cell, and returns the value of the first cell of its merge area, so any cell inside a merged
    ''' block yields the block's top-left value. It never throws: an unknown type or any exception
    ''' is reported through SetGlobalErrorMessageIfEmpty and the result is Nothing, which is also
    ''' what an empty cell can return.
    ''' </summary>
    Private Function GetCellValueFromWorkbookInternal(WhichWorkbook As Ixdaza.UserApi.BoqWorkbookType, WorksheetName As String,
                                                      RowNumber As Integer, ColumnNumber As Integer,
                                                      RangeReference As String) As Object
        ' Records which workbook is being read so the catch block can name it. Each case sets it
        ' before doing any work.
        Dim msg As String = ""
        Try
            Select Case WhichWorkbook
                Case Ixdaza.UserApi.BoqWorkbookType.BoqWorkbook
                    msg = "BOQ Workbook"
                    ' Only Workbooks(0) of the returned workbook set is read.
                    Dim boqWorkbook As SpreadsheetGear.IWorkbookSet = _Estimate.GetCustomerBoQs(
                        False, If(VersionIndex <= 0, -1, VersionIndex))
                    If RangeReference <> "" Then
                        Return boqWorkbook.Workbooks(0).Worksheets(WorksheetName).Range(RangeReference).MergeArea.Cells(0, 0).Value
                    Else
                        Return boqWorkbook.Workbooks(0).Worksheets(WorksheetName).Range(
                            RowNumber, ColumnNumber).MergeArea.Cells(0, 0).Value
                    End If

                Case Ixdaza.UserApi.BoqWorkbookType.OriginalBoqWorkbook
                    msg = "Original BOQ Workbook"
                    ' ProgressStatement is switched to the requested version only for this read.
                    ' The Finally restores the previous value even when the lookup throws or
                    ' Return leaves the block, so the estimate keeps its setting.
                    Dim oldProgressStatementIndex As Integer = _Estimate.ProgressStatement
                    Try
                        _Estimate.ProgressStatement = VersionIndex
                        If RangeReference <> "" Then
                            ' startCalculationThreadIfNeeded is False here and True in the
                            ' WithFormulas case. That argument is the only difference between the
                            ' two original-workbook branches.
                            Return _Estimate.GetOriginalBoQWorkbook(
                                startCalculationThreadIfNeeded:=False, False).Worksheets(WorksheetName).Range(
                                    RangeReference).MergeArea.Cells(0, 0).Value
                        Else
                            Return _Estimate.GetOriginalBoQWorkbook(
                                startCalculationThreadIfNeeded:=False, False).Worksheets(WorksheetName).Range(
                                    RowNumber, ColumnNumber).MergeArea.Cells(0, 0).Value
                        End If
                    Finally
                        _Estimate.ProgressStatement = oldProgressStatementIndex
                    End Try

                Case Ixdaza.UserApi.BoqWorkbookType.OriginalBoqWorkbookWithFormulas
                    msg = "Original BOQ Workbook With Formulas"
                    Dim oldProgressStatementIndex As Integer = _Estimate.ProgressStatement
                    Try
                        _Estimate.ProgressStatement = VersionIndex
                        If RangeReference <> "" Then
                            Return _Estimate.GetOriginalBoQWorkbook(
                                startCalculationThreadIfNeeded:=True, False).Worksheets(WorksheetName).Range(
                                    RangeReference).MergeArea.Cells(0, 0).Value
                        Else
                            Return _Estimate.GetOriginalBoQWorkbook(
                                startCalculationThreadIfNeeded:=True, False).Worksheets(WorksheetName).Range(
                                    RowNumber, ColumnNumber).MergeArea.Cells(0, 0).Value
                        End If
                    Finally
                        _Estimate.ProgressStatement = oldProgressStatementIndex
                    End Try
                Case Else
                    ' An unrecognised type is reported rather than thrown, and the caller gets
                    ' Nothing.
                    ErrorHandling.SetGlobalErrorMessageIfEmpty(
                    "GetCellValueFromWorkbook",
                    "Unknown workbook provided!", -1)
                    Return Nothing
            End Select
        Catch ex As Exception
            ' Any exception raised while resolving the workbook, sheet or range ends here. Its own
            ' message is dropped, and only the label in msg reaches the stored error text.
            ErrorHandling.SetGlobalErrorMessageIfEmpty(
                "GetCellValueFromWorkbook",
                String.Format("Cannot get workbook: {0}!", msg), -1)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs the chosen workbook through WorksheetManager.CopyWorkbook in the requested file format,
    ''' then edits the result according to wbParameters: it unprotects, turns formulas into values,
    ''' and shows headings and gridlines. Unlike the cell reader, failures here throw
    ''' IxdazaApiException with CannotGetReadOnlyCopyOfWorkbook.
    ''' </summary>
    Public Function GetReadOnlyCopyOfWorkbook(WhichWorkbook As Ixdaza.UserApi.BoqWorkbookType, wbParameters As Ixdaza.UserApi.WorkbookParameters) As SpreadsheetGear.IWorkbook Implements Ixdaza.UserApi.IBoq.GetReadOnlyCopyOfWorkbook
        LicenseManager.CheckLicense()
        Dim ResultWB As SpreadsheetGear.IWorkbook = Nothing

        Dim msg As String = ""
        Try

            Select Case WhichWorkbook
                Case Ixdaza.UserApi.BoqWorkbookType.BoqWorkbook
                    msg = "BOQ Workbook"

                    ResultWB = WorksheetManager.CopyWorkbook(_Estimate.GetCustomerBoQs(
                                                             False, If(VersionIndex <= 0, -1, VersionIndex)).Workbooks(0), wbParameters.FileFormat)
                    ' Only the BoQ copy gets these four QDAPI objects added to its workbook set,
                    ' each built on the same estimate. The original-workbook copies get none.
                    ResultWB.WorkbookSet.Add(New QDAPI.GetDataFromMinute(_Estimate, False))
                    ResultWB.WorkbookSet.Add(New QDAPI.GetDataFromWBS(_Estimate))
                    ResultWB.WorkbookSet.Add(New QDAPI.GetDataFromWBSExtended(_Estimate, False))
                    ResultWB.WorkbookSet.Add(New QDAPI.GetDataFromOverhead(_Estimate))

                Case Ixdaza.UserApi.BoqWorkbookType.OriginalBoqWorkbook
                    msg = "Original BOQ Workbook"
                    Dim oldProgressStatementIndex As Integer = _Estimate.ProgressStatement
                    Try
                        _Estimate.ProgressStatement = VersionIndex
                        ' Uses the same save-and-restore of ProgressStatement as the cell reader,
                        ' so the copy is taken while the requested version is active.
                        ResultWB = WorksheetManager.CopyWorkbook(_Estimate.GetOriginalBoQWorkbook(
                                                                 startCalculationThreadIfNeeded:=False, False), wbParameters.FileFormat)
                    Finally
                        _Estimate.ProgressStatement = oldProgressStatementIndex
                    End Try

                Case Ixdaza.UserApi.BoqWorkbookType.OriginalBoqWorkbookWithFormulas
                    msg = "Original BOQ Workbook With Formulas"
                    Dim oldProgressStatementIndex As Integer = _Estimate.ProgressStatement
                    Try
                        _Estimate.ProgressStatement = VersionIndex
                        ResultWB = WorksheetManager.CopyWorkbook(_Estimate.GetOriginalBoQWorkbook(
                                                                 startCalculationThreadIfNeeded:=True, False), wbParameters.FileFormat)
                    Finally
                        _Estimate.ProgressStatement = oldProgressStatementIndex
                    End Try
                Case Else
                    ' This is thrown inside the Try, so the catch below wraps it again with the
                    ' same message and error code and nests it as the inner exception.
                    Throw New Ixdaza.UserApi.IxdazaApiException("Unknown workbook provided!", ApiErrorCode.CannotGetReadOnlyCopyOfWorkbook)
            End Select
        Catch ex As Exception
            ' Every failure in the selection step leaves as IxdazaApiException carrying the
            ' original message. Exceptions from the post-processing steps after End Try are not
            ' wrapped.
            Throw New Ixdaza.UserApi.IxdazaApiException(ex.Message, ApiErrorCode.CannotGetReadOnlyCopyOfWorkbook, ex)
        End Try
        ' ResultWB can still be Nothing here only if CopyWorkbook returned Nothing without
        ' throwing.
        If IsNothing(ResultWB) = False Then
            If wbParameters.KeepProtected = False Then
                WorksheetManager.UnprotectWorkbook(ResultWB)
            End If
            If wbParameters.KeepFormulas = False Then
                For Each wks As SpreadsheetGear.IWorksheet In ResultWB.Worksheets
                    ' Copying every cell onto itself with PasteType.Values replaces each formula
                    ' with its current value, sheet by sheet. For example, a cell holding =A1*2
                    ' with A1 = 5 ends up holding the constant 10.
                    wks.Cells.Copy(wks.Cells, SpreadsheetGear.PasteType.Values, SpreadsheetGear.PasteOperation.None, False, False)
                Next
            End If
            If wbParameters.ShowHeadingsAndGridlines = True Then
                ' ShowHeadingsAndGridlines is called on an instance, so a WorksheetManager is
                ' created just for it, while CopyWorkbook and UnprotectWorkbook are called without
                ' one.
                Dim sheetManager As New WorksheetManager
                sheetManager.ShowHeadingsAndGridlines(ResultWB)
            End If
        Else
            Throw New Ixdaza.UserApi.IxdazaApiException(String.Format("Cannot get workbook: {0}!", msg), ApiErrorCode.CannotGetReadOnlyCopyOfWorkbook)
        End If
        Return ResultWB
    End Function

End Class
