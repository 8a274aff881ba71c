Namespace QDAPI

    ''' <summary>A period of a time frame or of the planner. Numbered like Ixdaza.CommonApi.TimeFramePeriodType.</summary>
    Public Enum EPeriod
        Decade = 0
        Year = 1
        ep_Year = 1
        Quarter = 2
        Quater = 2
        ep_Trimester = 2
        Month = 3
        ep_Month = 3
        Week = 4
        em_Weeks = 4
        Day = 5
        em_Day = 5
        no = 6
        [None] = 6
        Semester = 7
        Half = 7
        ep_SemiAnnual = 7
        Quadrimester = 8
        Minute = 9
        ep_bimonth = 10
    End Enum

    ''' <summary>
    ''' Which table a field (ColumnDefiner.FromWhichTable) comes from; the number is stored in MinColsDefinition.
    ''' 0 = Minutes (the text columns of an article), 1 = DataMinutesMT, 2 = DataMinutesWF, 3 = DataMinutesExtended
    ''' (the numeric/extended columns of an article: below 4 = a column of the article table), 16 = DataMinutesPL,
    ''' 17 = DataMinutesPLDetail; 20.. = tables of the WBS (FromWhichTableWBS). The other names callers use get numbers
    ''' of their own (100..) and match no stored field.
    ''' </summary>
    Public Enum FromWhichTableEnum
        FromMinutes = 0
        Minute = 0
        EstimateRowTable = 0
        Minutes = 0
        ArticleText = 0
        ClMinutes = FromXsection_FullNameArraysectionYear
        Minutes_View = 0
        Articles = 0
        Minutes_Quantities = 0
        FromDataMinutesMT = 1
        DataMinutesMT = 1
        MEMT = 1
        MTcol = 1
        ARTICLEMATERIAL = 1
        IsFromMaterialArticles = 1
        FromDataMinutesWF = 2
        WorkforeceTable = 2
        DataMinutesWF = 2
        MEWF = 2
        WorkForce = 2
        WORKTIMEPERCENTAGE = 2
        DataMinutesExtended = 3
        ArticleNumeric = 3
        FromDataMinutesExtended = 3
        ExtendedInputs = 3
        MEEX = 3
        FromDataMinutesPL = 16
        SetOfPlanner = 16
        DataMinutesPL = 16
        MEPL = 16
        Planner = 16
        Prices = 16
        Planners = 16
        PricingLine = 16
        cSetOfPlannerCols = 17
        TimeFramesDetails = 17
        TimeFrame = 17
        DataMinutesPLDetail = 17
        BoQTableItself = 20
        BoQColumns = 20
        WBSTable = 20
        WBS = 20
        BoQ = 20
        BillOfQuantities_Table = 20
        ResourcesTable = 21
        WBS_WBSHierarchyTableItself = 22
        UserColumn = 23
        qdvUser = 23
        TaskTable_Ganttified = 24
        CalculatedInCalcWBS = 25
        FromPSPTable = 26
        PSPTable = 26
        T_WBS_MINUTES = 27
        Nomenclatures = 30
        [None] = 99
        Calculations = 100
        qDMKEY_Constraint = 101
        qDMMaster_activities = 102
        qDMWBS_LineItems = 103
        Reinvestments = 104
        qdvBreakdownOption = 105
        ExtendedFormulas = 106
        Custom = 107
        DataReference = 108
        TestReport = 109
        InternalArticle = 110
        Attributes = 111
        Lookup = 112
        Translator = 113
        Project_Varying_List = 114
        Dynamic_List = 115
        BoQTemp = 116
        BoQDoor = 117
        WfMmGroups = 118
        SummGroupDefinition = 119
        ResourceDefinition = 120
        WBS_BoD = 121
        Milestones = 122
        ActivityKind = 123
        PrimalKind = 124
        Overhead = 125
        ProgressStatementTable = 126
        HyperLinkAddress = 127
        TimeFrameFromOrganizer = 128
        Fields = 129
        EstimateLevelUsersDefinedTimeFrame = 130
        TablePyType = 131
        TablePyUser = 132
        ViewBoQMinutes = 133
        Catalogue = 134
        LineTotals = 135
        BoQHeaders = 136
        MainToSubMT = 137
        InfoToArt_Nom = 138
        CustomColPrint = 139
        ByPosition = 140
        CompoundTable = 141
        LT_DataDimension = 142
        qdvPosition = 143
        qdvArticle = 144
        qdvChapter = 145
        Extensions = 146
        ListCob = 147
        PriceValuation = 148
        FORMULA_COLUMN = 149
        WBS_ONLY_VARIABLE = 150
        SELECTION_FIELD = 151
        RICH_TEXT = 152
        POSSES = 153
        Position = 154
        PlanCode = 155
        PPU_Decomposition = 156
        IsFromGroupOfWorks = 157
        EditDef = 158
        CTable = 159
        Secondary_List = 160
        CSTable = 161
        CSNormTable = 162
        COMMUNExProgress = 163
        FromXsection_FullNameArraysectionYear = 164
    End Enum

    Public Enum DBidx
        Base
        Minutes
        DatabaseItem
        NoDb
        Planning
        Norm
        Data
        Base2
        Nomenclatures
        DatabaseUnderline
        SubContractor
        SubContractorExit
    End Enum

    Public Enum GroupIdx
        Min
        Group1
        NoGroup
        Group2
        EstimateGroup01
        EstimateGroup02
        [None]
        Detailrow
        Group
        Exit_
    End Enum

    Public Enum ColorIdx
        [None]
        Yellow
        Green
        Orange
        Blue
        Purple
        Red
        CdC1Color1
        Black
        White
        CdC1Color5
        CdC1Color2
        CdC1Color6
        CdC1Color8
        CdC1Color7
        CdC1Color4
        CdC1Color3
        clAutomatic
        Pink
    End Enum

    ''' <summary>A bit of ColumnDefiner.AllowEntryDef: the field is entered in the WBS (the BoQ view) - 8 beside 1 minutes, 2 nomenclatures, 4 without propagation.</summary>
    <Flags>
    Public Enum FieldEntryType
        BoqView = 8
    End Enum

    ''' <summary>
    ''' The kinds of list of a field (ColumnDefiner.ListBox), numbered as the field manager writes them:
    ''' 1 a plain list (ListBoxData), 2 to 5 the kinds of a kind sheet shown with their names.
    ''' </summary>
    Public Enum ListBoxType
        Clb = 1
        StructuredListKindsAndId = 2
        StructuredListIdAndKinds = 3
        StructuredListKindsId = 4
        StructuredListKindsParentId = 5
    End Enum

    Public Enum UseWhatEnum
        InRowDocument
        Personalized
        UseValue
        UW_XL
        UW_WORD
        UW_EXCEL_WORD
        Files
        SelectedColumns
        Generic
        RetailMemoForGeneralComments
        OfficeDocument
        PdfFile
        Image
    End Enum

    ''' <summary>Numbers of errors of the API (QDAPIException.ErrorNumber) that callers name.</summary>
    Public Enum QDAPIErrors
        QDV_UnsupportedSetDepthReached = 30230
        QDV_CircularReference = 30231
    End Enum

    ''' <summary>Numbers of errors of the API about files.</summary>
    Public Enum QDAPIError
        TargetFileCanNotBeFound = 30240
        FailedToReadFile = 30241
    End Enum

    Public Enum GanttFeatureMode
        Disabled
    End Enum

    Public Enum AllowedValues
        No
    End Enum

    Public Enum EstimateTracking
        ProjMan
    End Enum

    Public Enum QDVVariableColumnSharedField
        qdvSFListDefinedColumn
    End Enum

End Namespace
