' Article database contract. The factory opens a database from a file path, optionally requesting
' an exclusive lock. The returned object reads, writes, creates and deletes articles addressed by
' a Long row ID. IArticleInfo bundles that row ID with a map from field name to value.
' ChangedFieldsCount and ResetChangedDataCount expose a change counter a caller can read and
' clear.
Imports System.Data.Common

Public Interface IArticleDatabaseFactory
    Function GetArticleDatabase(filePath As String, Optional getExclusiveLock As Boolean = False) As IArticleDatabase
End Interface

Public Interface IArticleDatabase
    ReadOnly Property DbConnection As DbConnection
    ReadOnly Property FamilyTree As IDatabaseTree
    ReadOnly Property IdentifyWithReferenceOnly As Boolean
    ReadOnly Property FullPathToDatabase As String
    ReadOnly Property ChangedFieldsCount As Integer

    Sub Close()
    Sub DeleteArticle(articleRowID As Long)
    Sub ExportToExcel(FileToExportTo As String)
    Sub RecordArticle(est As IEstimate, task As ITask, linenr As Integer, Optional OverwriteIfExist As Boolean = True)
    Sub ResetChangedDataCount()
    Sub SetArticleFieldValue(articleRowID As Long, columnName As String, value As Object)
    Sub SetArticleFieldValues(articleRowID As Long, fields As IDictionary(Of String, Object))

    Function GetAllArticleRowIDs() As IList(Of Long)
    Function GetArticleFieldValue(articleRowID As Long, columnName As String) As Object
    Function GetArticleInfo(articleRowID As Long) As IArticleInfo
    ''' <summary>
    ''' This overload finds an article by five descriptive values instead of the row ID.
    ''' CreateArticle takes the same five values to add one.
    ''' </summary>
    Function GetArticleInfo(reference As String, description As String, family As String, manufacturer As String, userDefinedField As String) As IArticleInfo
    Function CreateArticle(reference As String, description As String, family As String, manufacturer As String, userDefinedField As String) As IArticleInfo
    Function PreLoadAllArticles(progressTickAction As ExecutionProgressTick) As Boolean
End Interface

Public Interface IArticleInfo
    ReadOnly Property RowID As Long
    ReadOnly Property Fields As IDictionary(Of String, Object)
End Interface
