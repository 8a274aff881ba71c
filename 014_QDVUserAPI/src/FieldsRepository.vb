' Exposes a group database's column definitions as read-only field objects. Each call to GetFields
' builds a new list with one Field per column definition. Each Field gets the column id as its
' mnemonic and copies in the shown name and the parent name. GetFieldByMnemonic searches that
' rebuilt list without regard to case. Each Field reads the user-interface language code when it
' is constructed, so FieldName and ParentName resolve in that language from then on.
Imports Ixdaza.UserApi
Imports Ixdaza.UserApi.Fields

Friend Class Field
    Implements IField

    ''' <summary>
    ''' Set once in the constructor, so a later change to the interface language does not change
    ''' names that existing fields return.
    ''' </summary>
    Private ReadOnly Property CurrentUILanguageCode As String
        Get
            Return _CurrentUILanguageCode
        End Get
    End Property

    Public ReadOnly Property Mnemonic As String Implements IField.Mnemonic
        Get
            Return _Mnemonic
        End Get
    End Property

    Public ReadOnly Property FieldName As String Implements IField.FieldName
        Get
            Return FieldNameMultilingual.GetText(CurrentUILanguageCode)
        End Get
    End Property

    Public ReadOnly Property FieldNameMultilingual As MultilanguageString Implements IField.FieldNameMultilingual
        Get
            ' Created on first access and then kept, so GetFields can assign RawString through the
            ' interface, and the text survives later reads.
            If _FieldNameMultilingual Is Nothing Then _FieldNameMultilingual = New MultilanguageString("")
            Return _FieldNameMultilingual
        End Get
    End Property

    Public ReadOnly Property ParentName As String Implements IField.ParentName
        Get
            Return ParentNameMultilingual.GetText(CurrentUILanguageCode)
        End Get
    End Property

    Public ReadOnly Property ParentNameMultilingual As MultilanguageString Implements IField.ParentNameMultilingual
        Get
            If _ParentNameMultilingual Is Nothing Then _ParentNameMultilingual = New MultilanguageString("")
            Return _ParentNameMultilingual
        End Get
    End Property

    Public Sub New(ByVal api As QDAPI.Common, ByVal mnemonic As String)
        If api Is Nothing Then Throw New ArgumentNullException(NameOf(api))
        If mnemonic Is Nothing Then Throw New ArgumentNullException(NameOf(mnemonic))

        Me.qdvApi = api
        _Mnemonic = mnemonic
        ' Captured now rather than read on each access.
        Me._CurrentUILanguageCode = qdvApi.CommonSettings.UserInterfaceLanguageCode
    End Sub

    Private ReadOnly qdvApi As QDAPI.Common

    Private _CurrentUILanguageCode As String, _Mnemonic As String = "",
        _FieldNameMultilingual As MultilanguageString = Nothing,
        _ParentNameMultilingual As MultilanguageString = Nothing

End Class

Friend Class SetDbFieldsRepository
    Implements IFieldsRepository

    ''' <summary>
    ''' Nothing is cached: every call reads the column map again and builds new Field objects.
    ''' </summary>
    Public Function GetFields() As IEnumerable(Of IField) Implements IFieldsRepository.GetFields
        Dim result As New List(Of IField)

        For Each colDef In underlyingSetDB.GetColumnDefinitionMap(False).Values
            Dim fld As IField = New Field(underlyingSetDB.QdvApi, colDef.ColumnId)
            ' Works only because the multilingual getters create and keep their instance; the
            ' RawString assignments fill that stored object.
            fld.FieldNameMultilingual.RawString = colDef.ShownFieldName : fld.ParentNameMultilingual.RawString = colDef.ParentName
            result.Add(fld)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Rebuilds the whole field list for every lookup. Returns Nothing when no mnemonic matches,
    ''' including for a Nothing argument. If mnemonics differ only by case, the first one in map
    ''' order wins.
    ''' </summary>
    Public Function GetFieldByMnemonic(mnemonic As String) As IField Implements IFieldsRepository.GetFieldByMnemonic
        Return GetFields().FirstOrDefault(Function(fld) fld.Mnemonic.Equals(mnemonic, StringComparison.InvariantCultureIgnoreCase))
    End Function

    Private ReadOnly underlyingSetDB As QDAPI.GroupDatabase

    ''' <summary>
    ''' The database is not checked here; a Nothing value only fails once GetFields is called.
    ''' </summary>
    Public Sub New(ByVal underlyingSetDB As QDAPI.GroupDatabase)
        Me.underlyingSetDB = underlyingSetDB
    End Sub

End Class
