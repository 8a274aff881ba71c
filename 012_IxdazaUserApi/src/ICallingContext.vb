' Defines the read-only context handed to a macro: on top of ICommonCallingContext it exposes the
' tab page the macro was called from, one context object per module area, and the active estimate
' context.
Imports System.Data.Common
Imports SpreadsheetGear

#Region "CallingContext Interface for macros"

''' <summary>
''' Calling context passed to macros
''' </summary>
Public Interface ICallingContext
    Inherits ICommonCallingContext

    ReadOnly Property CallingTabPage As QDAPI.CallingTabPage
    ''' <summary>
    ''' Each property from here down gives one area's context; nothing in the interface says which
    ''' of them are filled for a given call.
    ''' </summary>
    ReadOnly Property CallingContextBOQ As QDAPI.ContextBOQ
    ReadOnly Property CallingContextMinutes As QDAPI.ContextMinutes
    ReadOnly Property CallingContextNomenclatures As QDAPI.ContextNomenclatures
    ReadOnly Property CallingContextOverhead As QDAPI.ContextOverhead
    ReadOnly Property CallingContextPlanner As QDAPI.ContextPlanner
    ReadOnly Property CallingContextReportGenerator As QDAPI.ContextReportGenerator
    ReadOnly Property CallingContextSetInfo As QDAPI.ContextSetInfo
    ReadOnly Property CallingContextWBS As QDAPI.ContextWBS
    ''' <summary>
    ''' Unlike the others, this type has no QDAPI qualifier, so it resolves through the file's
    ''' imports or the project namespace.
    ''' </summary>
    ReadOnly Property CallingContextAnalyticReporting As ContextAnalyticReporting
    ''' <summary>
    ''' Its Estimate property may be Nothing, so check it before use.
    ''' </summary>
    ReadOnly Property ActiveEstimateContext As IEstimateCallingContext
End Interface

#End Region
