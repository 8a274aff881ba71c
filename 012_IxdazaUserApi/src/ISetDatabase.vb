Imports System.Data.Common
Imports SpreadsheetGear
Imports Ixdaza.UserApi.Fields

''' <summary>
''' Represents a connection to an opened set database
''' </summary>
Public Interface ISetDatabase

    ''' <summary>
    ''' Provides access to the set database
    ''' </summary>
    ''' <value>Returns a <see cref="DbConnection"/> instance</value>
    ''' <returns>A <see cref="DbConnection"/> instance</returns>
    ReadOnly Property DbConnection As DbConnection

    ''' <summary>
    ''' Represents the family (presentational) tree of the set database
    ''' </summary>
    ''' <value>A <see cref="IDatabaseTree"/> object</value>
    ''' <returns>A <see cref="IDatabaseTree"/> object></returns>
    ReadOnly Property FamilyTree As IDatabaseTree

    ''' <summary>
    ''' Provides the path of the set database used by this instance
    ''' </summary>
    ''' <returns>A string containing the full path to the set database</returns>
    ReadOnly Property FullPathToDatabase As String

    ''' <summary>
    ''' Represents the database fields available in the set database
    ''' </summary>
    ''' <value>A <see cref="IFieldsRepository"/> instance</value>
    ''' <returns>A <see cref="IFieldsRepository"/> instance></returns>
    ReadOnly Property FieldsRepository As IFieldsRepository

    ''' <summary>
    ''' Closes the SetDatabase class instance
    ''' </summary>
    Sub Close()
    ''' <summary>
    ''' These values match ISet's read-only properties of the same names, so this is where they
    ''' are given.
    ''' </summary>
    Function CreateSet(reference As String, description As String, family As String, manufacturer As String, userDefinedField As String, keepDepths As Boolean) As ISet
    Sub DeleteSet(setId As Long)
    Function GetAllSets() As IList(Of ISet)
    ''' <summary>
    ''' The overloads differ by type. A Long selects lookup by Id and a String selects lookup by
    ''' Reference.
    ''' </summary>
    Function GetSet(setId As Long) As ISet
    Function GetSet(setReference As String) As ISet
    Function GetCurrentSetID() As Long
    ''' <summary>
    ''' Same signature as IEstimate.RunIxdazaMacro. The error comes back through the ByRef
    ''' argument.
    ''' </summary>
    Sub RunIxdazaMacro(macroName As String, ByRef executionError As MacroExecutionError, context As ICallingContext)
    Function ReadWorkbookForSet(setId As Long) As IWorkbook
    Sub WriteWorkbookForSet(setId As Long, wbook As IWorkbook)
    Function GetFieldValueForSet(setID As Long, mnemonic As String) As Object
    Sub SetFieldValueForSet(setID As Long, mnemonic As String, value As Object)
End Interface
