' Extends IArticleDatabase with a Default property, so db(articleRowID, columnName) reads or
' writes one field. It also adds posting messages with an icon.
Imports Ixdaza.UserApi

Namespace MicroLanguageApi
    Public Interface IArticleDatabaseForMicroLang
        Inherits IArticleDatabase

        Default Property ArticleFieldValue(articleRowID As Long, columnName As String) As Object
        Sub PostMessageWithIcon(MessageToBePosted As String, Icon As IconType)
    End Interface
End Namespace
