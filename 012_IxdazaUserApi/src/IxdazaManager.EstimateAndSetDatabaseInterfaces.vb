' Declares several interfaces used around estimates and set databases: the global variables of a
' version, the macro store that IEstimate inherits, a set within a set database, the factory that
' opens set databases, and the sharing tools reached through IEstimate.Sharing. ISet keeps a
' reference to its ISetDatabase. The workbook and field calls ISet offers on itself exist on
' ISetDatabase too, where they take a set ID instead.
#Region "Imports"

Imports System.Data.OleDb
Imports System.Data.Common
Imports System.Drawing

Imports SpreadsheetGear
Imports Ixdaza
Imports Ixdaza.CommonApi.SetImageManagement
Imports Ixdaza.UserApi.Fields
Imports Ixdaza.UserApi.DistributionCurves
#End Region

#Region "Enums for the UserAPI - Since 09/2014"

#Region "Classes for Minutes and Nomenclatures - Since 02/2015"

#End Region

#End Region

#Region "Interfaces for the UserAPI - Since 09/2014"

#Region "Interfaces for IXDAZA workbooks calling contexts - Since 16/11/2015"

#End Region

#Region "Interfaces for Estimates and Set Databases - Since 02/2015"

''' <summary>
''' Provides access to the global variables of an estimate version
''' </summary>
Public Interface IGlobalVariables
    ''' <summary>
    ''' The names returned here are the variableName keys that the methods below accept.
    ''' </summary>
    Function GetGlobalVariableNames() As IList(Of String)
    Function GetVariableValue(variableName As String) As Object
    ''' <summary>
    ''' Returns a GlobalVariableInfo, the same type SetVariable accepts, so a variable can be read,
    ''' changed and written back; SetVariable returns a Boolean.
    ''' </summary>
    Function GetVariableInfo(variableName As String) As GlobalVariableInfo
    ''' <summary>
    ''' Unlike SetVariable, this call takes the value and its GlobalVariableType as separate
    ''' arguments.
    ''' </summary>
    Sub SetVariableValue(variableName As String, variableValue As Object, variableType As GlobalVariableType)
    Function SetVariable(variableInfo As GlobalVariableInfo) As Boolean
    Sub DeleteVariable(variableName As String)
    Sub Refresh()
End Interface

''' <summary>
''' Provides access to the macros stored in an object
''' </summary>
Public Interface IMacroProvider
    ''' <summary>
    ''' String-keyed dictionary; MacroExists, GetMacro, RenameMacro and RemoveMacro all take a
    ''' macroID.
    ''' </summary>
    ReadOnly Property MacroList As Dictionary(Of String, String)
    Function MacroExists(macroID As String) As Boolean
    ''' <summary>
    ''' Writes the macro to savingLocation, and replace defaults to True; SaveMacro goes the other
    ''' way, reading from sourceLocation.
    ''' </summary>
    Sub GetMacro(macroID As String, savingLocation As String, Optional replace As Boolean = True)
    Sub SaveMacro(macroID As String, sourceLocation As String, Optional displayName As String = "")
    Sub RenameMacro(macroID As String, newMacroName As String)
    Sub RemoveMacro(macroID As String)
End Interface

''' <summary>
''' Represents a set stored in a set database
''' </summary>
Public Interface ISet
    ReadOnly Property ParentDatabase As ISetDatabase
    ReadOnly Property Id As Long
    ReadOnly Property Reference As String
    ReadOnly Property Description As String
    ReadOnly Property Family As String
    ReadOnly Property Manufacturer As String
    ReadOnly Property UserDefinedField As String
    ReadOnly Property KeepDepths As Boolean
    ''' <summary>
    ''' Same operations as ReadWorkbookForSet, WriteWorkbookForSet, GetFieldValueForSet and
    ''' SetFieldValueForSet on ParentDatabase, without passing the Id.
    ''' </summary>
    Function GetWorkbook() As IWorkbook
    Sub WriteWorkbook(wbook As IWorkbook)
    Function GetFieldValue(mnemonic As String) As Object
    Sub SetFieldValue(mnemonic As String, value As Object)
End Interface

''' <summary>
''' Opens set databases
''' </summary>
Public Interface ISetDatabaseFactory
    ''' <summary>
    ''' The returned ISetDatabase has its own Close method.
    ''' </summary>
    Function GetSetDatabase(filePath As String) As ISetDatabase
End Interface

''' <summary>
''' Sharing tools of an estimate
''' </summary>
Public Interface ISharing
    ''' <summary>
    ''' Returns one UserInformation per matching user, filtered by WhichInformation.
    ''' </summary>
    Function GetFullInformationForAllUsers(WhichInformation As UserInformationFilter) As List(Of UserInformation)
    ''' <summary>
    ''' CreateChildEstimate writes into outputFolder for a given owner, and ImportSharedEstimate
    ''' reads a child estimate file back with a SharingUniqueFieldsSynchroMode.
    ''' </summary>
    Sub CreateChildEstimate(owner As String, sharingOptions As Ixdaza.CommonApi.Sharing.TaskSharingOptions, plannerOptions As Ixdaza.CommonApi.Sharing.PlannerSharingOptions, outputFolder As String)
    Sub ImportSharedEstimate(childEstimateFile As String, syncMode As SharingUniqueFieldsSynchroMode, importOptions As Ixdaza.CommonApi.Sharing.ChildEstimateImportOptions)
    Sub CreateFileForParentEstimate(parentFileName As String)
End Interface

#End Region

#Region "Interfaces for Minutes and Nomenclatures - Since 02/2015"
#End Region

#End Region

#Region "Interfaces for Management Database - Since 06/2019"

#End Region

#Region "Other classes exposed to the UserAPI - Since 09/2014"

#End Region
