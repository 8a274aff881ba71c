' Lists the origins of a data source request and a month, quarter or year granularity.
Namespace Ixdaza.UserApi
    Public Enum DataSourceOrigin
        None = 0
        ViewReportButton = 1
        BuildDataSourceButton = 2
        MergeAndOpenDataSourceButton = 3
        MergeDataSourceAndEditReportButton = 4
        MergeDataSourceAndOpenBlankDesignerButton = 5
        ViewReportButtonMerge = 6
        BuildFromStandardDSUI = 7
        BaseReportCurrentDataSource = 8
        BaseReportNone = 9
        BlankReportCurrentDataSource = 10
        DataSourceManager = 11
        CreateDataSource = 12
        ''' <summary>
        ''' [nothing] is bracketed because Nothing is a keyword; it equals None (0).
        ''' </summary>
        [nothing] = None
        MergeAllVersions = 14
        REPORTS_MENU = 15
        DsOriginedByExcelTemplate = 16
        DsMustNotChange = 17
    End Enum

    Public Enum Granularity
        ''' <summary>
        ''' Month is 0, so an unassigned Granularity means Month.
        ''' </summary>
        Month = 0
        Quarter = 1
        Year = 2
    End Enum
End Namespace
