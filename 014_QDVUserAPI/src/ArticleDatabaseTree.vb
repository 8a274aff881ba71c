' Wraps an ArticleDatabase as a DatabaseTree and keeps no state of its own besides the database
' reference. HideCode and KeyField read and write the article database's settings directly, so
' every get returns what the database currently holds.
Imports QDAPI
Imports Ixdaza.UserApi

Friend Class ArticleDatabaseTree
    Inherits DatabaseTree

    Private ReadOnly articleDb As ArticleDatabase

    Public Overrides Property HideCode As Boolean
        Get
            Return articleDb.HideCodeInTree
        End Get
        Set(value As Boolean)
            articleDb.HideCodeInTree = value
        End Set
    End Property

    Public Overrides Property [KeyField] As DatabaseTreeKeyField
        Get
            Return FromInternalFormat(articleDb.GetTechnicalInformation().TreeStructureBoundOn)
        End Get
        Set(value As DatabaseTreeKeyField)
            ' The whole technical-information record is fetched, only TreeStructureBoundOn is
            ' changed, and the record is written back, so the other stored technical settings keep
            ' their values.
            Dim techInfo As ArticleDatabase.TechnicalInfoArticlesDB = articleDb.GetTechnicalInformation()
            techInfo.TreeStructureBoundOn = ToInternalFormat(value)
            articleDb.WriteTechnicalInformation(techInfo)
        End Set
    End Property

    Public Sub New(articleDb As ArticleDatabase)
        ' The base class receives the article database's own connection manager and tree ID.
        MyBase.New(articleDb.ConMgr, articleDb.DatabaseInfo.TreeID)
        Me.articleDb = articleDb
    End Sub

End Class
