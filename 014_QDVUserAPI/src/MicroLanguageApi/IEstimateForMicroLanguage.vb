' Extends IEstimate with members used by the micro language: the micro-language view of the
' current version, cursor moves, Excel macros, tab activation, icon messages and calculation mode.
' It also keeps a String-keyed anomaly list, which is read through AnomalyList, appended to per
' task hex ID and line number, and emptied by ClearAnomalyList.
Imports Ixdaza.UserApi

Namespace MicroLanguageApi
    Public Interface IEstimateForMicroLanguage
        Inherits IEstimate

        ReadOnly Property CurrentVersionForMicroLang As IEstimateVersionForMicroLang

        Sub MoveCursorToMinuteRowColumnForMicroLang(Optional HexID As String = "", Optional RowNumber As Integer = -1, Optional ColumnID As String = "")
        ''' <summary>
        ''' Failures come back through the ByRef MacroExecutionError.
        ''' </summary>
        Sub RunExcelMacro(MacroName As String, IsStoredToEstimate As Integer, ByRef e As Ixdaza.UserApi.MacroExecutionError, context As ICallingContext)
        Sub ActivateTab(tabIndex As Integer)
        ReadOnly Property AnomalyList As Dictionary(Of String, String)
        Sub PostMessageWithIcon(MessageToBePosted As String, Icon As IconType)

        Sub ChangeCalculationMode(CalculationMode As Integer, RestoreWhat As Integer)
        Sub AppendToAnomalyList(taskHexID As String, lineNumber As Integer, message As String)
        Sub ClearAnomalyList()
        Sub ResetRestrictFieldsToSpeedUp()
        ''' <summary>
        ''' WBS fields and minute fields are restricted through separate lists, and
        ''' ResetRestrictFieldsToSpeedUp takes no arguments.
        ''' </summary>
        Sub RestrictFieldsToSpeedUp(WBSFields As List(Of String), MinuteFields As List(Of String))

    End Interface
End Namespace
