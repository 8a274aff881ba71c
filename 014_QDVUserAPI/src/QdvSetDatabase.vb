' Obsolete set database; its attributes point to Qdv.UserApi.ISetDatabase. It creates sets from a
' reference, description, family, manufacturer and user-defined field. Sets can be fetched by Long
' ID or by reference, listed, deleted by ID, or queried for the current set ID.
Imports Ixdaza.UserApi

<Obsolete("Use Qdv.UserApi.ISetDatabase instead.")>
Public Interface QdvSetDatabase
    <Obsolete("Use Qdv.UserApi.ISetDatabase.CreateSet instead.")>
    Function CreateSet(reference As String, description As String, family As String, manufacturer As String, userDefinedField As String, keepDepths As Boolean) As QdvSet
    <Obsolete("Use Qdv.UserApi.ISetDatabase.DeleteSet instead.")>
    Sub DeleteSet(setId As Long)
    <Obsolete("Use Qdv.UserApi.ISetDatabase.GetAllSets instead.")>
    Function GetAllSets() As IList(Of QdvSet)
    <Obsolete("Use Qdv.UserApi.ISetDatabase.GetSet instead.")>
    Function GetSet(setId As Long) As QdvSet
    ''' <summary>
    ''' Both GetSet overloads point to the same replacement member, ISetDatabase.GetSet.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.ISetDatabase.GetSet instead.")>
    Function GetSet(setReference As String) As QdvSet
    <Obsolete("Use Qdv.UserApi.ISetDatabase.GetCurrentSetID instead.")>
    Function GetCurrentSetID() As Long

End Interface
