Namespace Global.QDVReportFunctions.QDVFunctions

    ''' <summary>
    ''' The custom functions the program offers to report templates. Asking for their version
    ''' loads them before a report is opened in the designer.
    ''' </summary>
    Public Class QDVFunctions

        ''' <summary>
        ''' Version of the set of custom report functions; it changes whenever a function is added
        ''' or its behaviour changes.
        ''' </summary>
        Public Const CustomFunctionsVersion As Integer = 1

        Public Shared Function GetCustomFunctionsVersion() As Integer
            Return CustomFunctionsVersion
        End Function

    End Class

End Namespace
