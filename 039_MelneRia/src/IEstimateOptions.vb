' Declares options for inserting estimate data: favourite databases, inserting as sets and marking
' imported groups, group and subgroup titles and their bold face, values for missing entries,
' blank rows between sets, and a read-only database-settings permission.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Collections.Generic
Public Interface IEstimateOptions
    Property FavoriteDatabases() As List(Of String)

    Property InsertAsSet() As Boolean
    Property MarkImportedGroup() As Boolean

    Property InsertGroupTitle() As Boolean
    Property InsertSubGroupTitle() As Boolean
    Property DoNotBoldFaceTitlesOfSets() As Boolean
    Property Insert999999999WhenMissing() As Boolean
    Property BlankRowsBetweenSets() As Boolean

    ReadOnly Property AllowDbaseSettings() As Boolean
    Property Set999InMissingArticles As Boolean
End Interface
