' Backs a database tree with a GroupDatabase: HideCode reads and writes the database's
' HideCodeInTree flag, while KeyField keeps the key field as the numeric "TreeStructureBound"
' information value, mapped through the internal IndexFields format.
Imports Ixdaza.UserApi

Friend Class SetDatabaseTree
    Inherits DatabaseTree

    Dim setDb As QDAPI.GroupDatabase

    Public Overrides Property HideCode As Boolean
        Get
            Return setDb.HideCodeInTree
        End Get
        Set(value As Boolean)
            setDb.HideCodeInTree = value
        End Set
    End Property

    Public Overrides Property KeyField As DatabaseTreeKeyField
        Get
            Dim intKeyField As Double = 0.0
            intKeyField = setDb.GetInformationValue("TreeStructureBound", 0)
            ' The stored Double is cast to IndexFields before being mapped to the public key-field
            ' type.
            Return FromInternalFormat(CType(intKeyField, QDAPI.QDVDatabase.IndexFields))
        End Get
        Set(value As DatabaseTreeKeyField)
            Dim inter As QDAPI.QDVDatabase.IndexFields
            Dim str As String = ""
            inter = ToInternalFormat(value)
            ' The key field is stored as its Double enum value, with an empty string.
            setDb.SetInformation("TreeStructureBound", CDbl(inter), str, Nothing)
        End Set
    End Property

    ''' <summary>
    ''' Creates a new DatabaseTree object that is stored for this database.
    ''' </summary>
    ''' <param name="setDb">The hosting GroupDatabase object</param>
    Public Sub New(setDb As QDAPI.GroupDatabase)
        ' Reads setDb before it is stored, so a Nothing argument fails here.
        MyBase.New(setDb.ConMgr, setDb.DatabaseInfo.TreeID)
        Me.setDb = setDb
    End Sub
End Class
