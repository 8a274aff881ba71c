''' <summary>
''' Obsolete interface that locates a cell by line number, field name and field index.
''' </summary>
<Obsolete>
Public Interface IQDVCell
    Property LineNr As Integer
    Property FieldName As String
    Property FieldIndex As Integer
End Interface
