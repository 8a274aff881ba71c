' Obsolete single minute line, read and written through QDVCell as a number or as text.
Imports Ixdaza.UserApi

<Obsolete()>
Public Interface IQDVMinuteLine

    Property LineNr As Integer
    Function GetColumnValue(Cell As QDVCell) As Double
    Function GetColumnText(Cell As QDVCell) As String
    Sub SetColumnValue(Cell As QDVCell)
    Sub SetColumnText(Cell As QDVCell)
End Interface
