Imports System.Data.Common
Imports SpreadsheetGear

#Region "CallingContext Interface for macros"

''' <summary>
''' Calling context of macros run from the management database
''' </summary>
Public Interface IManagementDbCallingContext
    Inherits ICommonCallingContext

    ''' <summary>
    ''' This is the only member this context adds to ICommonCallingContext. It carries no
    ''' estimate.
    ''' </summary>
    ReadOnly Property ManagementDbInfo As ManagementDbContextInfo
End Interface

#End Region
