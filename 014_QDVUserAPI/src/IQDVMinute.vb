' Obsolete minute accessor whose attribute points to Qdv.UserApi.IMinute. Cells are read and
' written through QDVCell arguments.
Imports Ixdaza.UserApi

<Obsolete("Use Qdv.UserApi.IMinute instead.")>
Public Interface IQDVMinute

    Property IsMinute As Boolean
    Function GetColumnValue(Cell As QDVCell) As Double
    Function GetColumnText(Cell As QDVCell) As String
    Function GetMinuteLinesCount(TaskID As String) As Integer
    ''' <summary>
    ''' StartRow and EndRow default to 0, and ul defaults to Nothing.
    ''' </summary>
    Function MinuteData(TaskID As String, Optional ul As UserFieldList = Nothing, Optional StartRow As Integer = 0, Optional EndRow As Integer = 0) As List(Of QDVTaskLine)
    Sub SetCellValue(Cell As QDVCell)
    Sub SetCellText(Cell As QDVCell)
    Sub SetColumnCell()
End Interface
