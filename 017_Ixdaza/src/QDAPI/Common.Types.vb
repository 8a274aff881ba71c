' Declares the enumerations and plain data classes that the partial Common class shares with the
' rest of the API: codes for selection contexts, views, row kinds, header display, entry rights,
' usages, data types and database kinds, plus holders for WBS column definitions, ribbon selection
' state, per-control rules, the current context, field-fit messages and project-management
' connection settings. None of these types has logic of its own; other methods fill them and read
' them back field by field. ControlInfo is filled by LoadControlInfo, which matches the header
' cells of a workbook to its field names by reflection. ColumnsWBS.NumberFormat is the kind of
' string FormatNumberToGlobal accepts. Most enums number their members implicitly from zero, so
' the order of declaration is part of their values.
Imports SpreadsheetGear

Namespace QDAPI

    Partial Public Class Common

        ''' <summary>How a feature is shown (with the numbers of Estimate.EGantt: None = not shown).</summary>
        Public Enum DisplayMode
            ''' <summary>
            ''' None is the only member, and because it is 0 it is also what an unassigned
            ''' DisplayMode field holds.
            ''' </summary>
            [None] = 0
        End Enum

        ''' <summary>
        ''' Members without an explicit value are numbered from zero in order of declaration, so
        ''' RowsExpanded is 0 and None is 18. A ContextInfo or CurrentSettings that was never
        ''' assigned therefore holds RowsExpanded, not None. Inserting a member anywhere above the
        ''' alias block renumbers every member after it, while the aliases follow their targets
        ''' because they are defined by name.
        ''' </summary>
        Public Enum Context
            RowsExpanded
            ecClass
            Nomenclatures
            FreeArea
            UserColumn
            ColumnsExpandedField
            ColumnsField
            BoQFormula
            ExpandedOnlyFormula
            LineProduct
            ElementInLineProduct
            BreakDown
            SubTotal
            TaskWithoutChild
            TaskWithChildren
            Formula
            GrandTotal
            Period
            ''' <summary>
            ''' None is 18 here, not 0, so test for it by name and never by comparing with an
            ''' uninitialised field.
            ''' </summary>
            [None]
            ExpandedField
            ProgressStatementField
            FreeRecap
            SystemRecap
            FreeNormal
            SystemNormal
            SumTaskWithUnitPrice
            SumTaskWithUnitPriceDisabledTT
            SumTaskWithoutUnitPrice
            Comments
            ColumnsExpanded
            ColumnsUser
            All
            Label
            Condensed
            ExpandedProgressStatement
            Article
            FreeColumn
            SystemColumn
            CustomColumn
            DetailedBoundingBox
            CondensedBoundingBox
            TotalBoundingBox
            DataTable
            ArticleEdition
            CommentsXX
            ColumnsCondensed
            PriceColumns
            WBSMinutes
            WBSWorkbook
            Expanded
            ProjectLineBeforeConstruction
            LineBeforeConstruction
            UserByInterval
            VariableColumnByInterval
            subtotals
            BoqLeftLockWithOwner
            SpacingRowAssign
            FreeAreaIndirect
            CommentsX
            Quantities
            Quantities_x
            Undefined_or_mixed
            NomenDescription
            NomenCapItemTitles
            ecOVHMacroEnabled
            ecCRDRedefinitionLineMacroEnabled
            ecCRDRedefinitionLineMacro
            Publication
            ''' <summary>
            ''' Undefined, Undefined_or_mixed, Unknown, NotDefined, NoContext and None are six
            ''' separate values, so a check against one of them does not match the others.
            ''' </summary>
            Undefined
            Crew_TimeSheet
            HourColumn
            DescSub
            PriceCondensed
            ContributorManpower
            ContributorEquipment
            GeneralNotDataRowRelated
            WBSInMinutes
            WBSInRow
            MapColumnsToTemplate
            RSetIndis
            WorkBookEmbeddedEditing
            WorkBookEmbeddedViewing
            Cell
            BqInsertedRow
            Minute
            TextRow
            TitleRow
            MemoRow
            BaseLineWBSProductivity
            BaseLineWBSLevel1
            BaseLineWBSLevel2
            GroupProduct
            GroupProductArticle
            GroupFormula
            ExpandedDescription
            ExpandedUnit
            BoqNode
            BoqDetail
            BoqSummary
            QuickNode
            QuickDetail
            QuickSummary
            Ressource
            DeboursSec
            Resume_MarginInterv
            RowBeforeConstruction
            RowBehindConstruction
            CopiedRowBeforeConstruction
            CopiedRowBehindConstruction
            BoQ_Header_Article_Totals
            BoQ_ExpandedBoQ_SpecialColumn
            Manual
            User
            VariableColumn
            boqc
            lineitemspart
            boqside
            lineitems
            totals
            KeyField
            Description
            Unit
            UserField
            Mass_Timber
            MassTimberPro
            Branch
            BranchPro
            NomenForRows
            NomenCell
            NomenCopyDown
            NomenForColumn
            RowHandling
            Sheet
            Other
            BoqCalcRowItemDesc
            BoqLeftLockWithoutOwner
            Comment2
            BoQItemCondensed
            BoQGroupCondensed
            BoQItemDetailed
            BoQGroupDetailed
            BoQItemRecursiveDetailed
            BoQItemSubDetailed
            BoQItemRecursiveSubDetailed
            BoQ
            BoQColumns2
            Data_Columns
            CommentColumns
            Quantities01
            HtmlLabel
            Data_AllInParent
            OwnerNameAllInParent
            UnmodifiedQuantities
            TotalQuantity
            Unknown
            Header
            FreeCols
            Data_Detail_PU
            Data_Detail_WBS
            Data_UserColumn
            Data_Detail_Art
            Data_TotalColumn
            EstimateEstimateT
            DataStandardBOQ
            DataStandardPS
            DataStandardTGB
            BoQSubTask
            BoQSharedBranch
            BoQDetailedField
            Nomen
            NomenHeader
            NomenCapMinTotalTitles
            NomenCapGranTotalTitles
            NomenCapSubTotalTitles
            HatItemTitle
            Trailer
            Variable
            ColumnItem
            ColumnDesc
            Gantt
            NoContext
            QDV_FreeRows_Expanded
            QDV_ChapterHeader_Collapsed
            QDV_TaskRow_Expanded
            QDV_TaskHeader_Collapsed
            QDV_ChapterRow_Expanded
            QDV_ArticleRow_Collapsed
            ecUserEnabled
            ecUser
            ecLineMacroEnabled
            ecLineMacro
            ecAttachedSheetsEnabled
            ecAttachedSheets
            ecCashDataEnabled
            ecCashData
            ecSummaryEnabled
            ecSummary
            ecCustomColumnsEnabled
            ecCustomColumns
            PageLayout
            TimeFrameM
            TimeFrameWWPrevious
            WBS
            SUBTASK_CURRENTS
            Report_Overhead
            CondensedAmount
            ItemDescription
            ItemNumberForModel
            Quantity
            BackgroundExpanded
            ReportsGeneral
            FreeAreaExpanded
            RangeDescription
            Internal_Fields
            Teams_BO_Costs_SellingPrice
            Selection_listselectioncolumn
            Selection_dropdownselection
            ReportWBS
            ReportMinutes
            ReportNomenclatures
            ReportOverhead
            ReportPivot
            ReportCallOffContract
            Report
            FreeAreaRow
            TotalRow
            Columns
            MainColumnDesc
            ConsumedHourColumn
            quantityColumn
            DescSubM
            DescColumn
            NextSubDesc
            NextGrandSubDesc
            TotDesc
            DescSubsub
            DescSubsubM
            FixedSpreading
            SpreadExp
            Article_Header
            SetManagement
            NormalTeilSetArticleCell
            NormalTeilSetArticle
            NormalTeilSetGroupCell
            NormalTeilSetGroup
            NormalTeilSetFieldCell
            NormalTeilSetField
            BoQProd
            BoQMet
            BoQMetDet
            BoQSubB
            BoQAppr
            BoQOpt
            BoQOptDetail
            BoQFree
            Appendix
            Folder
            Chapter
            FamUA
            FamLM
            Family
            ArticlePerf
            AppendixPerf
            FolderPerf
            ChapterPerf
            FamUAPerf
            FamLMPerf
            FreeBIM
            BoQHM
            Component
            UserGrid1
            UserGridSum
            OverheadType1
            OverheadSumType1
            QDV
            BoxL
            BoxR
            Classification
            Families
            PresetsL
            PresetsR
            PresetsData
            Encoding
            EncodingHTML
            SupplyChain
            Qualifications
            Disciplines
            DisciplinesDCE
            UserGridUI
            OverheadSumType2
            UserGrid3
            UserGrid2
            UserGrid4
            Dashboard
            OverheadType3
            OverheadType2
            OverheadType4
            DashboardOVH
            Wizard1
            Wizard2
            Cleaning
            Nomenclature
            Optimizer
            Export
            Summary
            Split
            YesPrices
            SummaryPerf
            SplitPerf
            Runawayprice
            EmbeddedItem
            QSRef
            GlobalAction
            BoQColumns
            NotDefined
            CopyPasteFreeCols
            C3
            ColumnInCondensed
            ColumnInExpanded
            ColumnInUser
            ColumnInFreeArea
            RangeInWBS
            ItsAPricedCell
            UnReliable
            WBS_COL_HD
            ''' <summary>
            ''' These eleven members, ForcTasksNSubTasksEditable through TotalAsATaskUnEditable, are
            ''' the targets of the eleven short aliases at the end of the enum.
            ''' </summary>
            ForcTasksNSubTasksEditable
            ForcTasksEditable
            SubTasksEditable
            TasksEditable
            OptTasksEditable
            OpenTasksEditable
            OwnedOpenTasksEditable
            OwnedOpenTasksEditableOrNew
            TotalAsATaskNoTasksEditable
            TotalAsATaskTasksEditable
            TotalAsATaskUnEditable
            ''' <summary>
            ''' The _Detailed members are values of their own, not aliases:
            ''' ColumnInCondensed_Detailed does not equal ColumnInCondensed, and C3_Detailed does
            ''' not equal C3.
            ''' </summary>
            ColumnInCondensed_Detailed
            C3_Detailed
            ColumnInExpanded_Detailed
            CopyPasteFreeCols_Detailed
            RangeInWBS_Detailed
            ColumnInUser_Detailed
            ItsAPricedCell_Detailed
            General
            CashFlow
            MultipleLinesHeader
            ColumnsEditing
            Bpu
            SubTotalSelected
            ItemSwitchDescriptionSelected
            GroupTotalSelected
            DescriptionItemSelected
            UnitItemSelected
            DescriptionCellSelected
            UnitCellSelected
            FreeAreaDescription
            FreeAreaOnDescription
            CELLS_RANGE_IN_WBS
            HELP_MESSAGE_DIALOG
            CELLS_RANGE_IN_BOQ
            SetAdmin
            SetVersion
            SetCollaborator
            UserAdmin
            UserVersion
            UserCollaborator
            UserReadOnly
            UserReviewer
            UserGuest
            Headers_HeaderColumn
            Headers
            MinutesTab
            Total_DescriptionColumn
            Total
            EndOfSheet
            Minutes_DescriptionColumn
            Minutes
            PasteDown_DescriptionColumn
            PasteDown
            Minutes_WholeRow_DescriptionColumn
            Minutes_WholeRow
            Cells_BoQ
            PriceList
            ValuesInBoQ
            Tasks
            Forward
            TasksAdded
            ForwardAdded
            ProgressStatementAdded
            ProgressStatement
            TasksForbiddenNumber
            wContexteSS
            FormClosed
            BoQPartOfTotal
            BoQPrice
            BoQUnit
            BoQRate
            BoQAmount
            BoQDescription
            BoQAllInOfTask
            BoQAllIn
            BoQAllins
            BoQTask
            BoQTaskDefinition
            BoQTaskFreeArea
            BoQTaskStart
            BoQTaskStartAccountView
            BoQHeader
            ''' <summary>
            ''' ecOVHMacro is the last member with a value of its own. A member added here, above
            ''' the aliases, leaves every existing value where it is.
            ''' </summary>
            ecOVHMacro
            ''' <summary>
            ''' From here on each name is an alias that takes the value of the member it names, so
            ''' Context.Boq_Condensed = Context.ColumnInCondensed is True and a Select Case on
            ''' either name catches both. Because two names then share one value, ToString or
            ''' Enum.GetName may return either of them, so do not rely on the text of such a value.
            ''' </summary>
            Boq_Condensed = ColumnInCondensed
            ExtensionsInBoq = ColumnInExpanded
            Extension_B = ColumnInUser
            Extension_A = ColumnInFreeArea
            ''' <summary>
            ''' KbSn through QtFw are eleven more aliases, one for each editable-task member. For
            ''' example, KbSn equals OpenTasksEditable and ItTk equals TotalAsATaskUnEditable, so a
            ''' comparison with the short name behaves exactly like one with the long name.
            ''' </summary>
            KbSn = OpenTasksEditable
            ItTk = TotalAsATaskUnEditable
            KbS4 = OwnedOpenTasksEditable
            BoRw = ForcTasksNSubTasksEditable
            ITtb = ForcTasksEditable
            SbTl = SubTasksEditable
            SbFw = TasksEditable
            CTVw = OptTasksEditable
            SbVw = OwnedOpenTasksEditableOrNew
            SnFw = TotalAsATaskNoTasksEditable
            QtFw = TotalAsATaskTasksEditable
        End Enum

        ''' <summary>
        ''' CashData is 0 and NONE is 2, so an unassigned view field such as ContextInfo.View reads
        ''' as CashData. Members up to ExternalWorkbook are numbered in order, and every name after
        ''' it is an alias.
        ''' </summary>
        Public Enum QDVView
            CashData
            ExtendedFeatures
            [NONE]
            BoQReport
            All
            Chrono
            Layout
            Minute
            Repartition
            RSetIndis
            TemplateEditor
            CustomReport
            BOQ
            QuickProposal
            QuickProposalTemplate
            Formatting
            SettingFormulas
            FilterFormulas
            WorkSheetView
            ArticleDatabase
            Quantity
            WBS
            WBSDetails
            SubLot
            Minutes
            Nomenclature
            Chargeout
            ChargeoutIndexation
            Gantt
            ProjectReconciliation
            ProfitRiskAnalysis
            ParametersUsedTheContext
            WBSReport
            MinutesReport
            NomenclaturesReport
            OverheadReport
            PivotTableView
            CallOffContractView
            TitleReport
            FollowingHeaderTableReport
            BottomTableReport
            OptionReport
            WBSBottomTableReport
            WhereAmI
            wVueSS
            ALL_SHEETS
            RSetCommon
            RsetIndisCustom
            QDC
            QuickProposalTemplateFields
            DashBoard
            QPTAutomaticGeneration
            CustomReportTemplate
            CustomReportSettings
            Calculation
            Database
            ExchangeFiles
            Articles
            Sets
            Summary
            Converter
            Management
            QDVReportHeaderView
            QDVReportPageHeaderView
            QDVReportOptionsView
            QDVReportFooterView
            QDVReportWbsBottomView
            UIR
            MinutesBottomPart
            BottomView
            LorsaTroGroupDocumentView
            ArticleGroupView
            GroupItems
            ExternalWorkbook
            ''' <summary>
            ''' BoQCondensed equals BOQ and BoQExpanded equals Quantity. Several aliases share one
            ''' target: ReportWBS and StandardReport are both BoQReport, and ReportView and
            ''' ReportWBSDetail are both WBSReport. A comparison with one of these names is
            ''' therefore also true for the others, and converting the value to text may give any of
            ''' them.
            ''' </summary>
            BoQCondensed = BOQ
            BoQExpanded = Quantity
            ReportWBS = BoQReport
            StandardReport = BoQReport
            ReportView = WBSReport
            ReportCallOffContract = CallOffContractView
            ReportWBSDetail = WBSReport
            ReportMinutes = MinutesReport
            ReportNomen = NomenclaturesReport
            ReportOverhead = OverheadReport
            ReportPivot = PivotTableView
            OVHMinutes = SubLot
            QDLMinutes = Minutes
            Nomenclatures = Nomenclature
            ''' <summary>
            ''' PlannerM, PlannerG, PlannerRC, PlannerR and PlannerS stand for Gantt,
            ''' ChargeoutIndexation, ProjectReconciliation, ProfitRiskAnalysis and
            ''' ParametersUsedTheContext. The same five names also appear as string fields of
            ''' ControlInfo.
            ''' </summary>
            PlannerM = Gantt
            Overhead = Chargeout
            NoEstimate = UIR
            Header1Left = TitleReport
            Header2Left = FollowingHeaderTableReport
            Header3Left = BottomTableReport
            Header4Left = WBSBottomTableReport
            Header1Right = OptionReport
            PlannerG = ChargeoutIndexation
            PlannerRC = ProjectReconciliation
            PlannerR = ProfitRiskAnalysis
            PlannerS = ParametersUsedTheContext
            ''' <summary>
            ''' BoQ1 and BoQ2 equal WBS and WBSDetails. The ControlInfo fields Boq1 and Boq2 differ
            ''' from them only in letter case.
            ''' </summary>
            BoQ1 = WBS
            BoQ2 = WBSDetails
            GroupLeft = ArticleGroupView
            GroupRight = GroupItems
            GroupShapes = ExternalWorkbook
            NativeWorkbook = wVueSS
            EmbeddedWorkbook = WorkSheetView
            BottomWorkbook = BottomView
            ArticleManager = ArticleDatabase
            GlobalRatios = Database
        End Enum

        ''' <summary>
        ''' MinutesN is 0, so an unassigned RowType reads as MinutesN rather than Empty (5) or
        ''' NoType (7).
        ''' </summary>
        Public Enum RowType
            MinutesN
            [Set]
            Normal
            Line
            MinutesOrFamilyOrManufacturerRow
            Empty
            Article
            NoType
            Alternative
            Detail
            Settings
            Variable
        End Enum

        ''' <summary>
        ''' Day is 0 and None is 6, so an unassigned value reads as Day, not None.
        ''' </summary>
        Public Enum EShowInHeader
            Day
            Month
            Year
            Full
            [Short]
            Numbers
            [None]
            PLDetail
            Plan
            FieldName
            Period
            Minutes
            PeriodFlowFromNrOfWorkingDays
            ColID_PosID
        End Enum

        ''' <summary>The rights on a column of a management database (ColumnDefiner.AllowEntry): 0 read only, 1 read/write, 3 write only.</summary>
        Public Enum AllowEntryE
            ''' <summary>
            ''' The value 2 has no name. CType(2, AllowEntryE) still yields a value, but
            ''' Enum.IsDefined returns False for it and ToString gives "2".
            ''' </summary>
            ReadLicenseOnly = 0
            NoLimits = 1
            WriteLicenseOnly = 3
        End Enum

        ''' <summary>
        ''' SpringProjectCls is 0 and NotSet is 20, so an unassigned Usage reads as
        ''' SpringProjectCls. Where an unset usage must be told apart, NotSet has to be assigned
        ''' explicitly.
        ''' </summary>
        Public Enum Usage
            SpringProjectCls
            UsedFromExternalExe
            WebDispatcher
            APISpreadsheetgearExtension
            APICommandLine
            APIMicroservice
            ServerForQDServices
            QDV
            Management
            SetDb
            Server
            Gui
            API
            Macros_Add_On
            APIExcel_SDI_With_Ribbon
            MainApplication
            Bordereau
            FactureGratuites
            SetColumnEditor
            SpreadsheetBased
            NotSet
            All_Forms
            Mixed
            Quick_DevisNET
            InWBSOfLorsaTro
            LorsaTro
            Qdv7Labs
            OddballTool
            AS_WEBSERVER
        End Enum

        ''' <summary>
        ''' WorkForce is 0. Number (4), Numeric (7) and numberDataType (11) are three distinct
        ''' values, not aliases, so code that treats them alike must list all three.
        ''' </summary>
        Public Enum EDataType
            WorkForce
            Money
            DayWork
            Materials
            Number
            Time
            Cost
            Numeric
            [Integer]
            eText
            MaterialList
            numberDataType
            planner
        End Enum

        ''' <summary>
        ''' Each kind of database has several names with one value: ArticleDb, ARTICLE_DATABASE and
        ''' Article are all 1, and GroupDb, GROUP_DATABASE and Group are all 2. Parsing any of these
        ''' names gives the same value, while turning the value back into text may return any one of
        ''' its names.
        ''' </summary>
        Public Enum DatabaseType
            ''' <summary>
            ''' Unknown is 0, so an unassigned DatabaseType field is Unknown.
            ''' </summary>
            Unknown = 0
            ArticleDb = 1
            ARTICLE_DATABASE = 1
            Article = 1
            GroupDb = 2
            GROUP_DATABASE = 2
            Group = 2
            QDV = 3
            IsTableSet = 4
            IndicesDatabase = 5
            BiFolder = 6
        End Enum

        ''' <summary>What a column of the WBS sheet shows.</summary>
        Public Enum TypeOfBoQColumn
            ''' <summary>A property of the WBS item itself (ColumnKey: SystemProperties_CapSpecific).</summary>
            WBSSystemProperty = 0
            ''' <summary>A field of the minutes summed up (ColumnToFieldsDefinedIntoPrices).</summary>
            ColumnToFieldsDefinedIntoPrices = 1
            ''' <summary>
            ''' LOCKED, CoeffsAndValues and ItemBoQColumn (2 to 4), like Fixed, Product and WBS (7
            ''' to 9), carry explicit values. Reordering them changes nothing, but a new member
            ''' needs a number that is still free.
            ''' </summary>
            LOCKED = 2
            CoeffsAndValues = 3
            ItemBoQColumn = 4
            ''' <summary>A free (user) column of the WBS.</summary>
            SuppColumn = 5
            ''' <summary>The item, description and unit of the task (ColumnKey 0, 1, 2).</summary>
            Article = 6
            Fixed = 7
            Product = 8
            WBS = 9
        End Enum

        ''' <summary>The properties of a WBS item (ColumnKey of the WBSSystemProperty columns); above 8 they are not offered in formulas.</summary>
        Public Enum SystemProperties_CapSpecific
            ''' <summary>
            ''' These numbers are the ColumnKey values held by ColumnsWBS. Item, Description and
            ''' Unit (0 to 2) also serve as the keys of the Article columns.
            ''' </summary>
            Item = 0
            Description = 1
            Unit = 2
            Quantity = 3
            InternalQuantity = 4
            PricePerUnit = 5
            TotalPrice = 6
            SellingPricePerUnit = 7
            SellingTotalPrice = 8
            ''' <summary>
            ''' Coefficient is the first value above 8, the limit the enum summary gives for
            ''' properties offered in formulas. Coefficient through Guid (9 to 14) therefore fall
            ''' outside that set.
            ''' </summary>
            Coefficient = 9
            ForcedPrice = 10
            ForcedCoefficient = 11
            Owner = 12
            IsAnOption = 13
            ''' <summary>
            ''' Guid is the highest key, so a ColumnKey outside 0 to 14 has no named property.
            ''' </summary>
            Guid = 14
        End Enum

        ''' <summary>A column of the WBS sheet (Estimate.GetColumnDefinitionWBS, by column number).</summary>
        Public Class ColumnsWBS
            ''' <summary>The field shown ("WBS_Description", a mnemonic of the minutes, a free column...).</summary>
            Public ColumnID As String = ""
            ''' <summary>The column of the WBS sheet.</summary>
            Public Column As Integer
            ''' <summary>
            ''' TypeOfColumn defaults to WBSSystemProperty (0). A column whose type is never set
            ''' therefore counts as a property column, and with ColumnKey also 0 it reads as Item.
            ''' </summary>
            Public TypeOfColumn As TypeOfBoQColumn
            ''' <summary>For properties and article columns: which one (see SystemProperties_CapSpecific).</summary>
            Public ColumnKey As Integer
            ''' <summary>
            ''' ShownName is empty by default rather than Nothing.
            ''' </summary>
            Public ShownName As String = ""
            ''' <summary>
            ''' A new column starts visible, 12 wide and with no number format.
            ''' </summary>
            Public Visible As Boolean = True
            ''' <summary>The column is computed by a formula (not entered).</summary>
            Public HasFormula As Boolean
            Public Width As Double = 12
            ''' <summary>
            ''' An empty format is what FormatNumberToGlobal treats as plain current-culture
            ''' formatting. When a format is given, its double quotes are stripped before use and a
            ''' format that .NET rejects falls back to the plain form; for example, 1234.4 with
            ''' "#,##0" in an English culture gives "1,234".
            ''' </summary>
            Public NumberFormat As String = ""
        End Class

        ''' <summary>
        ''' Names that look alike are separate values: MustBeFixedLength and MustFixedLenght;
        ''' MustRange, MustBeRange and MustBeInRange; IsTruncated, Truncated and TextTruncated.
        ''' Compare a value with the exact member, not with a similar name.
        ''' </summary>
        Public Enum MessageIndex
            MustBeNumeric
            MustBeFixedLength
            InvalidEntry
            IsTruncated
            MustFixedLenght
            MustRange
            InvalidFileName
            MessageNonAdapted
            MustBeRange
            InformOfTruncation
            TextTruncated
            MustBeInRange
            Truncated
            MustBeFileName
            ''' <summary>
            ''' MustBeNumeric through MustBeFileName are numbered 0 to 13 implicitly, and ValueEmpty
            ''' carries on at 14 explicitly. A member inserted above ValueEmpty would push
            ''' MustBeFileName to 14 as well, so the two would share one value.
            ''' </summary>
            ValueEmpty = 14
            ValueNotNumeric = 15
            ValueNotExactly = 16
            ValueRangeExceeded = 17
            ValueTruncated = 18
        End Enum

        ''' <summary>The state of the current selection, by which the main window enables its ribbon.</summary>
        Public Class CurrentSettings
            ''' <summary>The horizontal alignment of the selection ("Left", "Center", "Right", "Justify"), Nothing when unknown.</summary>
            Public Alignment As String
            ''' <summary>
            ''' ZoomValue starts at 100, while every Boolean field of this class starts False.
            ''' </summary>
            Public ZoomValue As Integer = 100
            Public Editing As Boolean
            Public ExcelDocumentInRow As Boolean
            Public ManFeature As String
            Public ManDo As String
            Public EstimateSelected As Boolean
            Public TabEstimate As Boolean
            ''' <summary>
            ''' FontName is Nothing until set, like Alignment and the other strings of this class.
            ''' </summary>
            Public FontName As String
            Public WordDocument As Boolean
            ''' <summary>
            ''' BackColor and ForeColor default to Color.Empty, which IsEmpty tells apart from any
            ''' real colour, even black.
            ''' </summary>
            Public BackColor As System.Drawing.Color
            Public ForeColor As System.Drawing.Color
            ''' <summary>
            ''' FontSize is an Integer, so a fractional font size cannot be held here.
            ''' </summary>
            Public FontSize As Integer
            Public FromBase As Boolean
            Public FreezePanes As Boolean
            Public IdentificationReferenceChecked As Boolean
            Public CentralizedStorage As Boolean
            ''' <summary>
            ''' ListFilters is Nothing until assigned, so readers must check for Nothing before
            ''' enumerating it.
            ''' </summary>
            Public ListFilters As List(Of String)
            Public SelectedFilter As String
            ''' <summary>
            ''' ConverterContext defaults to Context.RowsExpanded (0), not Context.None.
            ''' </summary>
            Public ConverterContext As Common.Context
            Public QueryForeignChecked As Boolean
            Public UseExternalRebates As Boolean
            Public ManageDatabase As Boolean
            Public ManageDatabaseEnabled As Boolean
            Public MapNegotiationOnMaterial As Boolean
            Public MapEfficiencyOnWorkforce As Boolean
            Public MatchBothBOQs As Boolean
            Public StandardLinkOn As Boolean
            Public ExcelDocumentWBS As Boolean
            Public ShowAllRows As Boolean
            Public NullQuantityRows As Boolean
            Public OverheadRows As Boolean
            Public EditMode As Boolean
            Public ZoomToGranularity As Boolean
            Public ReportLocked As Boolean
            Public FileLockedForParent As Boolean
            ''' <summary>
            ''' LayerSelected and RowEdited are 0 until set.
            ''' </summary>
            Public LayerSelected As Integer
            Public RowEdited As Integer
            Public LastQDVPath As String
            Public Bold As Boolean
            Public Italic As Boolean
            Public Underline As Boolean
            Public Strike As Boolean
            Public ExcelDocumentMinutes As Boolean
            Public SetHeaderRow As Boolean
            Public ExcludeRows As Boolean
            Public IncludeRows As Boolean
            Public LoadMapping As Boolean
            Public SaveMapping As Boolean
            Public ClearMapping As Boolean
            Public Build As Boolean
            Public Validate As Boolean
            Public AutoLeveling As Boolean
            Public MapColumn As Boolean
            Public SaveSettings As Boolean
            Public Gridlines As Boolean
            Public GroupDetails As Boolean
            Public SetDetails As Boolean
            Public ShowFirstRow As Boolean
            Public ShowTotalRow As Boolean
            ''' <summary>
            ''' The Report flags from here to ReportPageBreakBeforeOptions are independent Booleans.
            ''' Nothing in this class keeps pairs such as ReportTotalIncludingVAT and
            ''' ReportTotalExcludingVAT exclusive, so both may be True at once.
            ''' </summary>
            Public ReportGlobalTotalRows As Boolean
            Public ReportShowTotalsInBranch As Boolean
            Public ShowSharing As Boolean
            Public TreeFieldIdentification As QDVDatabase.IndexFields
            Public ReportDetailedRows As Boolean
            Public ReportDatabaseOfEstimate As Boolean
            Public ReportOverheadCostsMinute As Boolean
            Public ReportPricesOnDetailedRows As Boolean
            Public ReportDetailsOfOptions As Boolean
            Public ReportGroupsContents As Boolean
            Public ReportExpandAllSets As Boolean
            Public ReportHideGroupDetailPrices As Boolean
            Public ReportContractingFactors As Boolean
            Public ReportTotalIncludingVAT As Boolean
            Public ReportTotalExcludingVAT As Boolean
            Public ReportCoreEstimate As Boolean
            Public ReportBottomAreaOfWBS As Boolean
            Public ReportOptionalArea As Boolean
            Public ReportCurrenciesOnTotals As Boolean
            Public ReportPricesPerUnit As Boolean
            Public ReportReferencesInColumnItem As Boolean
            Public TakeAllRowsRegardlessTheirQuantities As Boolean
            Public ReportNonSignificantZerosInReferences As Boolean
            Public ReportGridLines As Boolean
            Public ReportColorMakers As Boolean
            Public ReportColorGroups As Boolean
            Public ReportColorBase As Boolean
            Public ReportShowAllRows As Boolean
            Public ReportNoHeadersInExport As Boolean
            Public ReportSubTotalsTitleColor As Boolean
            Public ReportDescriptionsOnSubTotals As Boolean
            Public ReportItemsOnSubTotals As Boolean
            Public ReportIgnoreBOQStructure As Boolean
            Public ReportAccurateSellingPrices As Boolean
            Public ReportSortAndGroupRows As Boolean
            Public ReportCoCWithDatabase As Boolean
            Public ReportCoCWithTable As Boolean
            Public ReportPageBreakBeforeOptions As Boolean
            Public AssignParentLinkOn As Boolean
            Public ShowHeader As Boolean
            Public ShowFormulaBar As Boolean
            Public VatEnabled As Boolean
            Public IncludeHat As Boolean
            Public ShowBottomView As Boolean
            Public ShowColorMarks As Boolean
            Public ShowDescription As Boolean
            Public Encrypted As Boolean
            Public SetResetOption As Boolean
            Public SetUnitTotal As Boolean
            Public SetResetForced As Boolean
        End Class

        ''' <summary>
        ''' For one control of the ribbon, the contexts where it is enabled, one flag letter per
        ''' context ("x": always), by view; read from the control tables of the program.
        ''' </summary>
        Public Class ControlInfo
            ''' <summary>
            ''' LoadControlInfo fills each field from the column whose header cell matches the
            ''' field's name, ignoring case, and uses the control name in column 0 as the dictionary
            ''' key. Renaming a field silently drops its column, because unmatched headers are
            ''' skipped. String fields receive the cell text untrimmed, so an empty cell gives "",
            ''' while a field with no matching column stays Nothing.
            ''' </summary>
            Public Overhead As String
            Public BoQExpanded As String
            Public Database As String
            Public OVH_Minutes As String
            Public Minutes As String
            Public ProfileReport As String
            Public BoQCondensed As String
            Public ReportWBS As String
            Public ReportCallOffContract As String
            Public ReportWBSDetail As String
            Public ReportMinutes As String
            Public GroupLeft As String
            Public GroupRight As String
            Public ReportNomen As String
            Public Nomenclatures As String
            Public PlannerM As String
            Public ProfilePlanner As String
            Public Boq2 As String
            ''' <summary>
            ''' Enum fields such as this one accept a cell that holds either a whole number, passed
            ''' through Enum.ToObject even when no member has that number, or a member name matched
            ''' without regard to case. Any other non-empty text leaves the field at its default and
            ''' raises no error.
            ''' </summary>
            Public EditionReport As LorsaTro.Common.LicenseVersion.QDV7Versions
            Public ReportOverhead As String
            Public FirstHeader As String
            Public NextHeader As String
            Public Bottom As String
            Public OptionsHeader As String
            Public ProfileMinutes As String
            Public ProfileNomen As String
            Public HideByDerogation As String
            Public ProfileWBS As String
            Public EditionPlanner As LorsaTro.Common.LicenseVersion.QDV7Versions
            Public Converter As String
            Public EditionMinutes As LorsaTro.Common.LicenseVersion.QDV7Versions
            Public EditionNomen As LorsaTro.Common.LicenseVersion.QDV7Versions
            Public ArticleManager As String
            Public Hidden As String
            Public EditionWBS As LorsaTro.Common.LicenseVersion.QDV7Versions
            Public ProfileOverhead As String
            Public ProfileBoQ As String
            Public EmbeddedWorkbook As String
            Public ProfileEmbed As String
            Public AllowedInEdition As LorsaTro.Common.LicenseVersion.QDV7Versions
            Public ReportPivot As String
            Public EditionOverheadUser As LorsaTro.Common.LicenseVersion.QDV7Versions
            Public EditionOverheadNative As LorsaTro.Common.LicenseVersion.QDV7Versions
            Public NoEstimate As String
            Public PlannerG As String
            Public PlannerRC As String
            Public PlannerR As String
            Public PlannerS As String
            Public Boq1 As String
            Public EditionBoQ As LorsaTro.Common.LicenseVersion.QDV7Versions
            Public GroupShapes As String
            Public NativeWorkbook As String
            Public BottomWorkbook As String
            Public Management As String
            ''' <summary>
            ''' Name is set only when a header column after the first is titled Name. The loader
            ''' starts its field columns at index 1, so the name in column 0 becomes the dictionary
            ''' key but never reaches this field.
            ''' </summary>
            Public Name As String
        End Class

        ''' <summary>The view and context of the current selection of an estimate.</summary>
        Public Class ContextInfo
            ''' <summary>
            ''' View defaults to QDVView.CashData (0).
            ''' </summary>
            Public View As QDVView
            ''' <summary>
            ''' Context defaults to RowsExpanded (0), not Context.None.
            ''' </summary>
            Public Context As Context
            ''' <summary>
            ''' Context2 is a second context, also RowsExpanded until set.
            ''' </summary>
            Public Context2 As Context
            Public SheetName As String = ""
            ''' <summary>
            ''' Row and Column are 0 until set.
            ''' </summary>
            Public Row As Integer
            Public Column As Integer
        End Class

        ''' <summary>Why a value did not fit in a field, and the limits involved.</summary>
        Public Class MessageInfo
            ''' <summary>
            ''' MessageIdx defaults to MustBeNumeric (0).
            ''' </summary>
            Public MessageIdx As MessageIndex
            ''' <summary>
            ''' param1 and param2 are typed Object so that a limit of any type can be carried.
            ''' Readers must convert them back and expect Nothing when a message needs fewer values.
            ''' </summary>
            Public param1 As Object
            Public param2 As Object
        End Class

        ''' <summary>Connection settings of the project management database.</summary>
        Public Class PMConfig
            ''' <summary>
            ''' The strings start as "" rather than Nothing, so they can be concatenated or compared
            ''' without null checks.
            ''' </summary>
            Public ProviderName As String = ""
            Public ServerName As String = ""
            Public DatabaseName As String = ""
            Public UserName As String = ""
            Public Password As String = ""
            ''' <summary>
            ''' WindowsAuthentication is False until set.
            ''' </summary>
            Public WindowsAuthentication As Boolean
        End Class

    End Class

End Namespace
