' Opens an estimate from a file path; the second overload adds a forReadOnly flag.
Imports System.Data.Common

#Region "Estimate"

''' <summary>
''' Opens estimates
''' </summary>
Public Interface IEstimateFactory
    Function GetEstimate(file As String) As IEstimate
    Function GetEstimate(file As String, forReadOnly As Boolean) As IEstimate
End Interface

#End Region
