Imports SpreadsheetGear

Namespace QDAPI

    ''' <summary>
    ''' The scenarios of quantities of an estimate: the scenarios workbook (blob "#SCENARIOS#" of the
    ''' estimate, or the workbook the scenarios window has open). Its first sheet: one row per WBS
    ''' item from row index 3 (column A the guid of the item); from column AA, one column per
    ''' scenario: row index 1 the heading (merged over the columns of its scenarios), row index 2 the
    ''' name of the scenario. A scenario is named "HEADING / NAME" in upper case. The
    ''' pseudo-scenario "[CURRENT_QUANTITIES]" stands for the quantities of the estimate.
    ''' </summary>
    Public Class clScenarios

        Public Class ScenarioInfo
            Public Name As String = ""
            Public ParentName As String = ""
            ''' <summary>The column of the scenario in the workbook (-1 for the current quantities).</summary>
            Public Column As Integer = -1

            Public Property scenarioName As String
                Get
                    Return Name
                End Get
                Set(value As String)
                    Name = value
                End Set
            End Property

            Public Property scenarioParentName As String
                Get
                    Return ParentName
                End Get
                Set(value As String)
                    ParentName = value
                End Set
            End Property
        End Class

        Public Const CurrentQuantitiesID As String = "[CURRENT_QUANTITIES]"
        Public Const FirstDataRow As Integer = 3
        Public Const FirstScenarioColumn As Integer = 26

        Private ReadOnly _Estimate As Estimate
        Private ReadOnly _Workbook As IWorkbook

        Public Sub New(ByVal Estimate As Estimate, ByVal Workbook As IWorkbook)
            _Estimate = Estimate
            _Workbook = Workbook
            If _Workbook Is Nothing AndAlso Estimate IsNot Nothing Then
                Try
                    Dim blob = Estimate.GetBlobFromEnviron("#SCENARIOS#", 0, False)
                    If blob IsNot Nothing Then _Workbook = Factory.GetWorkbookSet().Workbooks.OpenFromMemory(blob)
                Catch ex As Exception
                    Common.WriteToLog("Scenarios: " & ex.Message)
                End Try
            End If
        End Sub

        ''' <summary>The scenarios by identifier ("WBS COLUMN / SCENARIO"), the current quantities first.</summary>
        Public Function GetAvailableScenarios() As Dictionary(Of String, ScenarioInfo)
            Dim result As New Dictionary(Of String, ScenarioInfo)(StringComparer.OrdinalIgnoreCase)
            result(CurrentQuantitiesID) = New ScenarioInfo With {.Name = CurrentQuantitiesID, .ParentName = My.Resources.Resources.CurrentQuantitiesScenarios & vbNullChar}
            If _Workbook Is Nothing Then Return result
            Dim ws = _Workbook.Worksheets(0)
            For c = FirstScenarioColumn To ws.UsedRange.Column + ws.UsedRange.ColumnCount - 1
                Dim name = ws.Cells(2, c).Text.Trim()
                If name = "" Then Continue For
                ' The heading of row 1 is merged over the columns of its scenarios.
                Dim parent = ws.Cells(1, c).EntireMergeArea.Cells(0, 0).Text.Trim()
                Dim id = (parent & " / " & name).ToUpperInvariant()
                If Not result.ContainsKey(id) Then result(id) = New ScenarioInfo With {.Name = name, .ParentName = parent, .Column = c}
            Next
            Return result
        End Function

        ''' <summary>The values of a scenario by index of WBS item (numbers only).</summary>
        Public Function GetScenarioQuantityValues(ByVal ScenarioID As String) As Dictionary(Of String, Double)
            Dim result As New Dictionary(Of String, Double)
            Dim info As ScenarioInfo = Nothing
            If Not GetAvailableScenarios().TryGetValue(If(ScenarioID, ""), info) Then Return result
            If info.Column < 0 Then
                For Each r As System.Data.DataRow In _Estimate.GetDataTable("SELECT BoQHexIndex, BoQQuantity FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQPosOnScreen >= 0",
                                                                     Estimate.P("@Version", _Estimate.ProgressStatement)).Rows
                    result(CStr(r(0))) = CDbl(r(1))
                Next
                Return result
            End If
            Dim ws = _Workbook.Worksheets(0)
            ' Column A holds the guid of the item of each row (the window of the scenarios writes it).
            Dim hexOfGuid As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each row As System.Data.DataRow In _Estimate.GetDataTable("SELECT BoQGuid, BoQHexIndex FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQGuid <> ''",
                                                                           Estimate.P("@Version", _Estimate.ProgressStatement)).Rows
                hexOfGuid(CStr(row(0))) = CStr(row(1))
            Next
            For r = FirstDataRow To ws.UsedRange.Row + ws.UsedRange.RowCount - 1
                Dim key = ws.Cells(r, 0).Text
                Dim hex As String = Nothing
                If Not hexOfGuid.TryGetValue(key, hex) Then hex = key
                Dim v = ws.Cells(r, info.Column).Value
                If hex.Length = 24 AndAlso v IsNot Nothing AndAlso IsNumeric(v) Then result(hex) = CDbl(v)
            Next
            Return result
        End Function

        ''' <summary>Writes the values of a scenario into the quantities of the WBS.</summary>
        Public Function ApplyScenarioToQuantityColumn(ByVal ScenarioID As String, Optional ByVal Silent As Boolean = False) As Ixdaza.CommonApi.ScenarioApplyToQuantityResult
            Dim errors As New List(Of String)
            Return ApplyScenarioToWbsField(ScenarioID, Silent, errors, "WBS_Quantity")
        End Function

        ''' <summary>
        ''' Writes the values of a scenario into a field of the WBS (WBS_Quantity: the quantities;
        ''' another mnemonic: that free column). ErrorMessages receives the items that could not be
        ''' written.
        ''' </summary>
        Public Function ApplyScenarioToWbsField(ByVal ScenarioID As String, ByVal Silent As Boolean, ByRef ErrorMessages As List(Of String), ByVal WbsFieldMnemonic As String) As Ixdaza.CommonApi.ScenarioApplyToQuantityResult
            If ErrorMessages Is Nothing Then ErrorMessages = New List(Of String)
            Dim scenarios = GetAvailableScenarios()
            If scenarios.Count <= 1 AndAlso Not String.Equals(ScenarioID, CurrentQuantitiesID, StringComparison.OrdinalIgnoreCase) Then Return Ixdaza.CommonApi.ScenarioApplyToQuantityResult.NoScenarioAvailable
            If Not scenarios.ContainsKey(If(ScenarioID, "")) Then Return Ixdaza.CommonApi.ScenarioApplyToQuantityResult.ScenarioNotFound
            Dim values = GetScenarioQuantityValues(ScenarioID)
            Dim isQuantity = String.IsNullOrEmpty(WbsFieldMnemonic) OrElse WbsFieldMnemonic.Equals("WBS_Quantity", StringComparison.OrdinalIgnoreCase)
            _Estimate.BeginTransaction("Scenario", False)
            Try
                For Each kvp In values
                    Try
                        If isQuantity Then
                            Dim info As New Estimate.TaskInfo
                            If Not _Estimate.GetTaskInfo(kvp.Key, info) Then ErrorMessages.Add(kvp.Key) : Continue For
                            info.Quantity = kvp.Value
                            If Not _Estimate.WriteTaskInfo(info, kvp.Key) Then ErrorMessages.Add(kvp.Key)
                        Else
                            _Estimate.WriteFreeColumnValue(kvp.Key, WbsFieldMnemonic, kvp.Value)
                        End If
                    Catch ex As Exception
                        ErrorMessages.Add(kvp.Key & ": " & ex.Message)
                    End Try
                Next
                _Estimate.CommitTransaction()
            Catch
                _Estimate.RollbackTransaction()
                Throw
            End Try
            If ErrorMessages.Count = 0 Then Return Ixdaza.CommonApi.ScenarioApplyToQuantityResult.OK
            If ErrorMessages.Count < values.Count Then Return Ixdaza.CommonApi.ScenarioApplyToQuantityResult.AppliedButNotAll
            Return Ixdaza.CommonApi.ScenarioApplyToQuantityResult.SomeFiguresWrong
        End Function

    End Class

End Namespace

Namespace QDAPI.My.Resources

    ''' <summary>Texts of the API used by the windows of the user interface.</summary>
    Public Class Resources
        Public Shared ReadOnly Property CurrentQuantitiesScenarios As String = "Current quantities"
        Public Shared ReadOnly Property Solver As String = "Solver"
        Public Shared ReadOnly Property InputInvalid As String = "The value {0} is not valid."
        Public Shared ReadOnly Property WrongValue As String = "Wrong value"
        Public Shared ReadOnly Property SolverCannotResolve As String = "The solver cannot find a value for {0}.{1}Please try another target."
        Public Shared ReadOnly Property SolverCannotReach As String = "The target cannot be reached."
    End Class

End Namespace
