Imports Ixdaza.UserApi.ArticleDatabase
Imports Ixdaza.UserApi.DataModel
Imports Ixdaza.UserApi.SetDatabase
Imports Ixdaza.UserApi.ManagementDatabase
Imports Ixdaza.UserApi.Macros
Imports Ixdaza.UserApi
''' <summary>
''' Bietet Zugriff auf die IMacroOwner-Interface-Implementierung von API-Objekten.
''' </summary>
Friend Class MacroOwnerProvider

    ''' <summary>
    ''' Liefert einen MacroOwner für das angegebene QDVEstimate-Objekt
    ''' </summary>
    ''' <param name="estimate">Die zu prüfende Kalkulation</param>
    ''' <returns>Den zugeordneten MacroOwner, falls es sich um ein QDVEstimate-Objekt handelt, ansonsten Nothing</returns>
    Public Shared Function GetMacroOwner(estimate As QDVEstimate) As IMacroOwner
        ' A missing estimate yields Nothing rather than an exception, matching the other
        ' overloads.
        If estimate Is Nothing Then Return Nothing
        ' Unlike the set and management overloads, there is no type check here; the property's
        ' value is passed through as is.
        Return estimate.MacroOwner
    End Function

    ''' <summary>
    ''' Liefert einen MacroOwner für das angegebene QDVArticleDatabase-Objekt
    ''' </summary>
    ''' <param name="articleDB">Die Artikeldatenbank für die auszuwertenden Makros.</param>
    ''' <returns>Einen neuen MacroOwner für die Artikeldatenbank, falls sie angegeben ist, ansonsten Nothing</returns>
    Public Shared Function GetMacroOwner(articleDB As QDVArticleDatabase, qdvApi As QDAPI.Common, callingContextProvider As IExecutionContextProvider) As IMacroOwner
        If articleDB Is Nothing Then
            Return Nothing
        End If

        ' Every call constructs a new owner, so two calls for the same database never return
        ' the same instance. qdvApi and callingContextProvider are handed on unchecked.
        Return New QdvArticleDatabaseMacroOwner(articleDB, qdvApi, callingContextProvider)
    End Function

    ''' <summary>
    ''' Liefert einen MacroOwner für das angegebene QdvSetDatabase-Objekt
    ''' </summary>
    ''' <param name="setDB">Die zu prüfende Setdatenbank</param>
    ''' <returns>Den zugeordneten MacroOwner, falls es sich um ein QdvSetDatabaseClass-Objekt handelt, ansonsten Nothing</returns>
    Public Shared Function GetMacroOwner(setDB As QdvSetDatabase) As IMacroOwner
        If setDB Is Nothing Then Return Nothing

        ' TryCast gives Nothing instead of throwing when setDB is another implementation of
        ' QdvSetDatabase.
        Dim setDBClass = TryCast(setDB, QdvSetDatabaseClass)
        If setDBClass IsNot Nothing Then
            Return setDBClass.MacroOwner
        End If

        ' Reached only for set databases that are not QdvSetDatabaseClass.
        Return Nothing
    End Function


    ''' <summary>
    ''' Liefert einen MacroOwner für das angegebene ManagementDatabase-Objekt
    ''' </summary>
    ''' <param name="managementDb">Die zu prüfende Managementdatenbank</param>
    ''' <returns>Den zugeordneten MacroOwner, falls es sich um ein ManagementDatabase-Objekt handelt, ansonsten Nothing</returns>
    Public Shared Function GetMacroOwner(managementDb As Ixdaza.UserApi.ManagementDatabase.IManagementDatabase) As IMacroOwner
        If managementDb Is Nothing Then Return Nothing

        ' Only the concrete ManagementDatabase exposes MacroOwner; other IManagementDatabase
        ' implementations fall through to Nothing.
        Dim mgmtDb = TryCast(managementDb, ManagementDatabase)
        If mgmtDb IsNot Nothing Then
            Return mgmtDb.MacroOwner
        End If

        Return Nothing

    End Function
End Class
