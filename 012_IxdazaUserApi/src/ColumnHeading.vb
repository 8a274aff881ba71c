''' <summary>
''' Holds a column's displayed name, parent name and identifier number. It is marked Obsolete, so
''' any code still using it compiles with a warning.
''' </summary>
<Obsolete("Use Ixdaza.UserApi.Fields.IWbsField.FieldName and Ixdaza.UserApi.Fields.IWbsField.SubHeader instead." & vbCrLf &
          "This is a newer and more flexible API that was introduced in IXDAZA 7.18.655. Access the WBS fields via Ixdaza.UserApi.IEstimate.WbsFieldsRepository property.")>
Public Structure ColumnHeading
    Dim DisplayedName As String
    Dim ParentName As String
    Dim ColumnIdentifierNumber As Integer
End Structure
