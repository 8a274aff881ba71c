Imports System.ComponentModel
Imports Ixdaza.UserApi.Macros
Imports Ixdaza.UserApi.DataModel
Imports Ixdaza.UserApi.SetDatabase
Imports Ixdaza.UserApi.ManagementDatabase
Imports Ixdaza.UserApi.ArticleDatabase
Imports Ixdaza.UserApi

''' <summary>
'''  ExtensionMethods-Klasse, bietet Zugriff auf die IMacroOwner-Interface-Implementierung von API-Objekten.
''' </summary>
<EditorBrowsable(EditorBrowsableState.Never)>
Public Module MacroOwnerExtensionMethods
    ''' <summary>
    ''' Liefert einen MacroOwner für das angegebene QDVEstimate-Objekt
    ''' </summary>
    ''' <param name="estimate">Die zu prüfende Kalkulation</param>
    ''' <returns>Den zugeordneten MacroOwner, falls es sich um ein QDVEstimate-Objekt handelt, ansonsten Nothing</returns>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Function GetMacroOwner(estimate As QDVEstimate) As IMacroOwner
        ' Every overload here only forwards to MacroOwnerProvider, so the Nothing and type
        ' rules live in one place and must be changed there.
        Return MacroOwnerProvider.GetMacroOwner(estimate)
    End Function

    ''' <summary>
    ''' Liefert einen MacroOwner für das angegebene QDVArticleDatabase-Objekt
    ''' </summary>
    ''' <param name="articleDB">Die Artikeldatenbank für die auszuwertenden Makros.</param>
    ''' <returns>Einen neuen MacroOwner für die Artikeldatenbank, falls sie angegeben ist, ansonsten Nothing</returns>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Function GetMacroOwner(articleDB As QDVArticleDatabase, qdvApi As QDAPI.Common, callingContextProvider As IExecutionContextProvider) As IMacroOwner
        ' The provider builds a fresh owner on each call, so callers comparing owners by
        ' reference will see different objects for the same database.
        Return MacroOwnerProvider.GetMacroOwner(articleDB, qdvApi, callingContextProvider)
    End Function

    ''' <summary>
    ''' Liefert einen MacroOwner für das angegebene QdvSetDatabase-Objekt
    ''' </summary>
    ''' <param name="setDB">Die zu prüfende Setdatenbank</param>
    ''' <returns>Den zugeordneten MacroOwner, falls es sich um ein QdvSetDatabaseClass-Objekt handelt, ansonsten Nothing</returns>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Function GetMacroOwner(setDB As QdvSetDatabase) As IMacroOwner
        ' Gives Nothing, not an error, when setDB is missing or is not a QdvSetDatabaseClass.
        Return MacroOwnerProvider.GetMacroOwner(setDB)
    End Function

    ''' <summary>
    ''' Liefert einen MacroOwner für das angegebene ManagementDatabase-Objekt
    ''' </summary>
    ''' <param name="managementDb">Die zu prüfende Managementdatenbank</param>
    ''' <returns>Den zugeordneten MacroOwner, falls es sich um ein ManagementDatabase-Objekt handelt, ansonsten Nothing</returns>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Function GetMacroOwner(managementDb As Ixdaza.UserApi.ManagementDatabase.IManagementDatabase) As IMacroOwner
        ' Gives Nothing when managementDb is missing or is not the ManagementDatabase
        ' implementation.
        Return MacroOwnerProvider.GetMacroOwner(managementDb)
    End Function


End Module
