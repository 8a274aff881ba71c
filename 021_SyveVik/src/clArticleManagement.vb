' Keeps a shared registry of open article manager forms and pushes the F7 and F8 permission flags
' and the active estimate to every registered form whenever one of them changes. A request to open
' a database returns an already registered form whose database path matches regardless of case;
' otherwise a new form is built, given the current shared settings, loaded and registered. Forms
' leave the registry only through ArticleManagerClosing. Initialize must store the main form
' first, because new forms are created with it and owned by it.
Imports QDAPI

Public Class clArticleManagement
    ''' <summary>
    ''' Because completed is ByRef, a value a handler sets reaches the caller of RaiseDetailCopyTo.
    ''' </summary>
    Public Shared Event DetailCopyTo(ByVal sender As frmArticleManager, ByVal ArticleImage As ArticleDatabase.ArticlesImage, ByVal Overwrite As Boolean, ByRef completed As Boolean)
    ''' <summary>
    ''' Every form opened through OpenNewArticleManager is added here, and the shared property
    ''' setters walk this list.
    ''' </summary>
    Public Shared ArticleManagers As List(Of frmArticleManager) = New List(Of frmArticleManager)
    Public Shared Sub Initialize(ByVal MyMainForm As Elegant.Ui.MainForm)
        Mainform = MyMainForm
    End Sub
    Private Shared _AllowF7 As Boolean = False
    Private Shared _AllowF8 As Boolean = False
    Private Shared _ActiveEstimate As QDAPI.Estimate = Nothing
    Public Shared Property AllowF7 As Boolean
        Get
            Return _AllowF7
        End Get
        Set(ByVal value As Boolean)
            ' The stored value is used to seed forms opened later, while the loop updates those
            ' already open.
            _AllowF7 = value
            For Each AM As frmArticleManager In ArticleManagers
                AM.AllowF7 = value
            Next
        End Set
    End Property

    Public Shared Property AllowF8 As Boolean
        Get
            Return _AllowF8
        End Get
        Set(ByVal value As Boolean)
            _AllowF8 = value
            For Each AM As frmArticleManager In ArticleManagers
                AM.AllowF8 = value
            Next
        End Set
    End Property

    Public Shared Property ActiveEstimate As QDAPI.Estimate
        Get
            Return _ActiveEstimate
        End Get
        Set(ByVal value As QDAPI.Estimate)
            _ActiveEstimate = value
            For Each AM As frmArticleManager In ArticleManagers
                AM.ActiveEstimate = value
            Next
        End Set
    End Property

    Public Shared Sub RaiseDetailCopyTo(ByVal sender As frmArticleManager, ByVal ArticleImage As ArticleDatabase.ArticlesImage, ByVal Overwrite As Boolean, ByRef completed As Boolean)
        RaiseEvent DetailCopyTo(sender, ArticleImage, Overwrite, completed)
    End Sub

    Public Shared Sub ArticleManagerClosing(ByVal sender As Object)
        ' Forms are removed by reference, and a sender that is not in the list leaves it
        ' unchanged.
        ArticleManagers.Remove(CType(sender, frmArticleManager))
    End Sub
    ''' <summary>
    ''' Paths compare case-insensitively, so "C:\Db\A.mdb" reuses a form open on "c:\db\a.mdb"; when
    ''' no form matches, the new one is built from path and filename rather than dbase.
    ''' </summary>
    Public Shared Function OpenArticleManager(ByVal path As Integer, ByVal filename As String, ByVal dbase As String, ByVal myAPI As QDAPI.Common, ByVal loadData As Boolean) As frmArticleManager
        For Each AM As frmArticleManager In ArticleManagers
            If AM.FullPathToDb.ToLower() = dbase.ToLower() Then
                Return AM
            End If
        Next
        Return OpenNewArticleManager(myAPI.GetDatabaseInfo(path, filename), myAPI, loadData)
    End Function

    ''' <summary>
    ''' Always creates a new form, ignoring dbase, and loads data through the default loadData of
    ''' True.
    ''' </summary>
    Public Shared Function OpenNewArticleManager(ByVal path As Integer, _
                                           ByVal filename As String, _
                                           ByVal dbase As String, _
                                           ByVal myAPI As QDAPI.Common) As frmArticleManager


        Return OpenNewArticleManager(myAPI.GetDatabaseInfo(path, filename), myAPI)
    End Function

    Public Shared Function OpenNewArticleManager( _
                                           ByVal databaseInfo As QDVDatabaseInfo, _
                                           ByVal myAPI As QDAPI.Common, _
                                           Optional ByVal loadData As Boolean = True) As frmArticleManager


        ' If LoadArticles throws, the form is never added to ArticleManagers.
        Dim ArticleManager As frmArticleManager = New frmArticleManager(myAPI, Mainform)
        ArticleManager.ActiveEstimate = ActiveEstimate
        ArticleManager.LoadArticles(databaseInfo, loadData)
        ArticleManager.AllowF7 = AllowF7
        ArticleManager.AllowF8 = AllowF8
        ArticleManagers.Add(ArticleManager)

        ' Runs again for each new form, not just the first.
        clGUIHandler.Initialize(myAPI, Mainform)
        ArticleManager.Owner = Mainform

        OpenNewArticleManager = ArticleManager
    End Function

End Class
