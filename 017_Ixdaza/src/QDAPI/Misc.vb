' Enumerates which tab or event a call comes from and which export or report shape is asked for.
Namespace QDAPI

    Public Enum CallingTabPage
        ''' <summary>
        ''' Tabs step by 10 with a sub-view at +1 (BoQBoQView 30, BoQMinutesView 31); Other opens a
        ''' second range at 100000 that then counts up by one.
        ''' </summary>
        NothingSelected = 0
        CondensedWBS = 10
        ExpandedWBS = 20
        BoQBoQView = 30
        BoQMinutesView = 31
        Minutes = 40
        Nomenclatures = 50
        PlannerMinutesView = 60
        PlannerGanttView = 61
        Overhead = 70
        ReportGenerator = 80
        SetManager = 90
        ArticleManager = 100
        Other = 100000
        NO_TAB_PAGE = 100001
        pgArticles = 100002
        Wbs_CommingFromEvent = 100003
        Boq_CommingFromEvent = 100004
        Wbs_Var_CommingFromEvent = 100005
        Wbs_Sb_CommingFromEvent = 100006
        Minutes_CommingFromEvent = 100007
        Estutils_CommingFromEvent = 100008
        Gen_Utils_CommingFromEvent = 100009
        Nomenclatures_CommingFromEvent = 100010
        Options_CommingFromEvent = 100011
        Reports_CommingFromEvent = 100012
    End Enum

    Public Enum IExportType
        WithFormulas
        WithoutFormulas
        RawData
        Normal = 3
        NoPagesNoFooters = 4
        XlsxWithLocalFormulas = 5
        XlsxWithoutFormulas = 6
        ''' <summary>For GetReport: the report as its profile defines it, the estimate report, the resource report.</summary>
        LorsaTroReport = 0
        ''' <summary>
        ''' With LorsaTroReport before it, these reuse 0, 1 and 2, the values of WithFormulas,
        ''' WithoutFormulas and RawData. So a stored 1 alone does not tell the two meanings apart.
        ''' </summary>
        EstimateReport = 1
        ResourceReport = 2
    End Enum

End Namespace
