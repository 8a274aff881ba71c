''' <summary>
''' Information about the data source passed to the reports
''' </summary>
Public Class ContextAnalyticReporting

    ''' <summary>
    ''' Path and name of the Ixdaza Data Base file
    ''' </summary>
    Public Property DataSourceFileName As String


    ''' <summary>
    ''' Identifies which part of the application started the report, alongside
    ''' DataSourceFileName and CallingReportName.
    ''' </summary>
    Public Property Caller As DataSourceOrigin

    ''' <summary>
    ''' Report Name
    ''' </summary>
    Public Property CallingReportName As String


End Class
