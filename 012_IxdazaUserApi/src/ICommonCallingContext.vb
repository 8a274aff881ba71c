' Declares the members a macro calling context exposes: read-only access to the IxdazaManager, the
' calling event name and user ID and several mode flags, plus two writable members, MustCancel and
' the free Object slot UserDefinedObject.
Imports System.Data.Common
Imports SpreadsheetGear

#Region "CallingContext Interface for macros"

''' <summary>
''' Members shared by all calling contexts passed to macros
''' </summary>
Public Interface ICommonCallingContext
    ReadOnly Property IxdazaManager As IxdazaManager
    ReadOnly Property CallingEventName As String
    ReadOnly Property CallingUserID As String
    ReadOnly Property EditModeActive As Boolean
    ReadOnly Property IsForeignMacro As Boolean
    ReadOnly Property IsFromEventMacro As Boolean
    Property MustCancel As Boolean
    Property UserDefinedObject As Object
End Interface

#End Region
