''' <summary>
''' The options a report (Stimulsoft or Excel) asks of its data source, read by
''' IAnalyticReporting.GetStimulsoftReportOptions and GetExcelReportOptions.
''' </summary>
Public Class ReportOptions

    Public Property GroupsMustBeCollapsed As Boolean

    Public Property RequiresAccurateSellingPrices As Boolean

    ''' <summary>
    ''' Excel reports only: the macro of the workbook that is run once the data are in.
    ''' </summary>
    Public Property InitialExcelMacroInvokedByQdv As String = ""

End Class
