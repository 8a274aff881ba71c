Namespace QDAPI

    ''' <summary>Data sources of the analytic reports.</summary>
    Public Class clQDVAnalytics
        Public Class ReturnedColumnInfo
        End Class
        Public Class OverheadNamedRange
        End Class
        Public Class ColumnInfo
        End Class
        Public Class SelectedFieldsStatus
        End Class
    End Class

    ''' <summary>A template of a pivot table report.</summary>
    Public Class PivotTemplate
        Public Class FieldInfo
        End Class
    End Class

End Namespace
