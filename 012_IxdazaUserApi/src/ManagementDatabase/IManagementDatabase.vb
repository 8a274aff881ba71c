' Entry point to the management database: its DbConnection, path and name, the estimate table and
' custom tables, Save, macro button setup, and running a macro.
Imports System.Collections.Generic
Imports System.Data.Common
Imports SpreadsheetGear

Namespace ManagementDatabase
Public Interface IManagementDatabase

    ReadOnly Property DbConnection As DbConnection

    ReadOnly Property Path As String
    ReadOnly Property Database As String

    ReadOnly Property EstimateTable As IManagementDatabaseEstimateTable
    ReadOnly Property CustomTables As IEnumerable(Of IManagementDatabaseCustomTable)

    Sub Save()

    Sub SetMacroButton(ByVal buttonNumber As Integer, ByVal visible As Integer, ByVal text As String, ByVal toolTip As String, ByVal pngImagePath As String, ByVal size As Integer)
    ''' <summary>
    ''' Errors come back through the ByRef MacroExecutionError, with a message and a number, not as
    ''' a return value.
    ''' </summary>
    Sub RunIxdazaMacro(ByVal macroName As String, ByRef executionError As MacroExecutionError, ByVal context As IManagementDbCallingContext)

End Interface
End Namespace
