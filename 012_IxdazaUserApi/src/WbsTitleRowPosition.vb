''' <summary>
''' Obsolete, but still the parameter type of the obsolete IWbs.SetColumnTitle, so both must be kept
''' or removed together.
''' </summary>
<Obsolete("Use Ixdaza.UserApi.Fields.IWbsField.FieldName and Ixdaza.UserApi.Fields.IWbsField.SubHeader instead." & vbCrLf & "This is a newer and more flexible API that was introduced in IXDAZA 7.18.655. Access the WBS fields via Ixdaza.UserApi.IEstimate.WbsFieldsRepository property.")>
Public Enum WbsTitleRowPosition
    TitleRowOnTop = 0
    TitleRowAtBottom = 1
    ' Names the user API implementation (014) uses for these values.
    FirstRow = TitleRowOnTop
End Enum
