' Holds the types nested in Estimate that callers use to describe its data and the modes of its
' calls: numbered enums for views, kinds, modes and change reasons, and plain classes and
' structures that carry one task, variable, set of fields, import or event between the estimate
' and its callers. TaskInfo carries a task's fields, and TaskMask, with TaskInfo.UseTaskMask,
' chooses which of them are written. ImportMinutesImage collects imported minutes rows and can
' regroup them by the value of one field. RaiseEstimateChanged is the one method here that touches
' the estimate's own state: it sets MustBeSaved and then raises EstimateChanged with an
' EstimateChangedEventArgs naming what changed.
Imports SpreadsheetGear

Namespace QDAPI

    Partial Public Class Estimate

        ''' <summary>
        ''' No member has an explicit value, so each name gets its own number in order: Minutes is
        ''' 0, Minute 1, All 2. Similar names here are therefore different views, not aliases.
        ''' </summary>
        Public Enum View
            Minutes
            Minute
            All
            NotSet
            AllColumns
            Undefined
            BoQ
            [None]
            Main
            Nomenclature
            NonDisplayed
            RightPlannerMinutes
            LeftBoQMinutes
            ColumnDefinitionView
            ViewNomen
            MINUTE_VIEW
            CostView
            MinutesLayout
            GlobalView
            DetailEstimation
            Nomen
            WBSminutes
            Gantt
            BoqCob
            CurrentView
            View_Minutes
            Article
            TaskDetail
            Gantt_Planning
            DetailView
            Estimate
            Overhead
            UndefinedDefaultView
            Nomenclatures
            DetailedSupplyAndWork
            Freeze
            MinuteProduction
            Normal
            Articles
            GanttColumnDefinitionView
            WbsMinutesColumnDefinitionView
            ColumnView
        End Enum

        ''' <summary>The kind of a global (or WBS) variable, as stored in GlobalVars.Type: 0 text, 1 number, 2 date. The other names are the same three kinds.</summary>
        Public Enum EGlobalVarType
            ''' <summary>
            ''' Each kind has many names sharing one number, so any alias parses and compares as the
            ''' same kind. Formatting the value back to text may give any of its names, so code that
            ''' compares names rather than values cannot rely on which name appears.
            ''' </summary>
            [String] = 0
            Text = 0
            VarText = 0
            typeText = 0
            Vt_String = 0
            eText = 0
            StringType = 0
            EStringVal = 0
            StringVar = 0
            EString = 0
            QDVString = 0
            QDVText = 0
            isstring = 0
            str = 0
            Comment = 0
            TypeString = 0
            WithPrefix = 0
            [Double] = 1
            VarNumber = 1
            Number = 1
            typeDouble = 1
            DoubleVar = 1
            PricVar = 1
            ENumber = 1
            clNumber = 1
            Numeric = 1
            NumericType = 1
            NumberVar = 1
            Num = 1
            type_integer = 1
            Vt_Integer = 1
            QDVInteger = 1
            TypeNumeric = 1
            Value = 1
            BaseData = 1
            GVTEstimate = 1
            [Date] = 2
            VarDate = 2
            typeDate = 2
            type_date = 2
            Vt_Date = 2
            EDate = 2
            Dat = 2
            DateVar = 2
            DateTime = 2
            DateTime_Time = 2
            Type_DateTime = 2
            QDVDateTime = 2
            ''' <summary>
            ''' VGConstant takes 3, a number outside the three kinds that GlobalVars.Type is
            ''' described with above.
            ''' </summary>
            VGConstant = 3
        End Enum


        ''' <summary>Who may change a global variable (GlobalVars.Access): 0 anyone, 1 read only (computed or protected).</summary>
        Public Enum EGlobalVarAccess
            ''' <summary>
            ''' Every name from ReadWrite to eVariable is 0, and ReadOnly to ReadOnly_FromFile_Pro
            ''' are all 1. A GlobalVarInfo whose Access is never set therefore reads as ReadWrite.
            ''' </summary>
            ReadWrite = 0
            Read_Write = 0
            Edit = 0
            Editable = 0
            ForAll = 0
            MCAccess_All = 0
            Write = 0
            Writing = 0
            GLVWrite = 0
            WriteGlobal = 0
            eVariable = 0
            [Shared] = 0
            [ReadOnly] = 1
            AddComputableReadable = 1
            [Protected] = 1
            Read = 1
            GLVRead = 1
            clGlobalEvread = 1
            ReadOnly_FromFile_Pro = 1
            ''' <summary>
            ''' From WriteOnly on, each name has its own number, 2 to 9, so these are kinds of
            ''' access apart from the two aliased groups above.
            ''' </summary>
            [WriteOnly] = 2
            Vc_Invisible = 3
            Reset = 4
            Modify = 5
            QDVPublic = 6
            QDVReadonly = 7
            QDVPrivate = 8
            VarMustBeInitialized = 9
        End Enum

        ''' <summary>
        ''' The members are numbered 0 to 22 in order, so CompleteWithSubCarac is the value of a
        ''' variable of this type that is never set.
        ''' </summary>
        Public Enum GetRowInfoMode
            CompleteWithSubCarac
            Minutes
            ValuesByColumnId
            GetFreeTextField
            AllCustomColums
            Formulas
            DerogatedOnly
            AllFields
            Normal
            FirstNonNullValPlusSum
            NothingExceptCommand
            Write
            RowInfo
            GetRowInfoForThrifty
            FindByTaskindex
            PlannerAndDataMinutes
            LoadAllFields
            GetLineDbaseArticle
            MultipleGBLinesStartingAt__OR___Specific
            QuantitiesOnly
            ReturnOnlyRowIdAndLevel
            OnlyLocal
            GetFields
        End Enum

        Public Enum EKinds
            All
            AllKinds
            KindAndName
            NameAndKind
            WorkforceKindsHidden
            WorkforcesDefinedAsResources
            MaterialKindsHidden
            MaterialsDefinedAsResources
            ''' <summary>
            ''' The first eight members count from 0 (All) to 7 (MaterialsDefinedAsResources), so
            ''' the explicit 8 and 9 continue that count. Pinning them keeps both numbers fixed if a
            ''' member is inserted above.
            ''' </summary>
            UsedByParentID = 8
            UsedByID = 9
        End Enum

        Public Enum NomenModeIds
            ' 3: one row per line of the minutes (NoGrouping, the mode 037 frmEstimate gives a new estimate); 0: the rows grouped
            ' by the chosen field, their amounts summed
            IdsDetailNotActiveSumVarCols
            Both
            Dynamic
            IdsDetailNotActiveFirstCols
            P_O_L_T
            Linear
            IdsDetailActiveFirstCols
            ByLevelPricingExpanded
            AllFlat
            ArticlesFlat
            CurrentKind
            ByWorksection
            Progress_Order
            ByLevel
            ByLevelPricing
            ''' <summary>
            ''' ByArticle reuses 0. An implicit member that follows an explicit one takes that value
            ''' plus one, so Priced is set explicitly to ByLevelPricing + 1, which is 15
            ''' (ByLevelPricing is 14). Without that, Priced would be 1 and collide with Both.
            ''' Others then continues at 16.
            ''' </summary>
            ByArticle = IdsDetailNotActiveSumVarCols
            Priced = ByLevelPricing + 1
            Others
            IdsDetailNotActiveVarCols
            IdsDetailActiveVarCols
            IdsDetailActiveSumVarCols
            Filtered_Minutes_Only
            Filtered_Minutes_Dates_Only
            OverHead
            QuantityPerTask
            IndivComps
            ComponentsAndOperations
            Nomenclature
            DatabaseAndOrder
            Database
            DatabaseAndCalculation
            ''' <summary>
            ''' NoGrouping equals IdsDetailNotActiveFirstCols, which is 3, matching the mode 3
            ''' described in the comment at the top of the enum.
            ''' </summary>
            NoGrouping = IdsDetailNotActiveFirstCols
        End Enum

        Public Enum KindAndNames
            [None]
            Kind
            Columns
            HexIndex
            Ids
            Values
            BoQ
            NameAndKind
            CT_FULL
            AllNames_CurrencyNames
            KindID
            NumbersAndKeys
        End Enum

        Public Enum SortOfColumn
            COST
            price
            OTHER
            Factor
            Total
            Quantity
            MaterialPrice
            TimeFramePrice
            PhasePrice
            Returnfields
            ReturnfieldsHidden
            UserDefined
            UserDefinedHidden
            FormulaDiscount
            ManFloatFromCalc
            SetOfFieldsColumn
            FieldsColumn
            CostColumn
            ReturnColumn
            SlaveColumn
            FreeColumn
            UnknownColumn
            INVALID_COLUMN
            coefficient
            result
            catstatcust
            cScale
            Measurement_ColumnType
            Numerical_ColumnType
            ComboBox_ColumnType
            SubTotal_ColumnType
            Unit
            NumberUnit
            SlaveName
        End Enum

        Public Enum IdiqModeKind
            [None]
            iTypeFamily
            IdiqEx
            IdiqModeMixed
            comparing
            ConventionalWithCoefficients
            MarketWithCoefficients
            WholeEstimate
            Tasks
            ResourceGroups
            NoneIdiqMode
            IdiqModeAllwaysActive
            Market
            Created
            NotPartOfIdiq
            IdiqStandard
            IdiqNew2017
            IdiqNewPostn
            ConventionalNoCoefficients
            MarketNoCoefficients
            EstimateNoIDIQ
            EstimateWithIDIQ
            Batch
            Mission
            CoCWithoutTarget
            CoCWithTarget
            GenerateDatabase
            QmProgressStatement
            IDIQ_Subcontractor_WithList
            FON_WithoutTreeStructure
            CoCIdiqMode
            Family
            Contract
            TaskOrder
            Master
            WorkingOn
            FlatList
            FolderTemplate
            CallOffContract
            IdiqManyQtyHidden
            Classic
            IDIQ_Quantitative
            InCob
            InIdiq
            ''' <summary>
            ''' The implicit count ends with InIdiq at 43, so the explicit 44 and 45 match the
            ''' positions of NoIdiq and InIdiqNotInCob. Pinning them keeps these stored numbers
            ''' fixed if a member is added above.
            ''' </summary>
            NoIdiq = 44
            InIdiqNotInCob = 45
        End Enum

        Public Enum ChildOptions
            All
            Current
            AllChildrenCurrentBranch
            AllChildrenAllBranches
            BottomMinutesOnly
            Childrens
            ChildrenAndMinutes
            Link
            Branch
            SousBranche
            DeleteChildsAndTasksOnly
        End Enum

        Public Enum ESynchroMode
            ''' <summary>
            ''' enumSCHM_ParentOnly is 0, so it is the value of an ESynchroMode that is never set,
            ''' including when PromptSynchroMode returns a default.
            ''' </summary>
            enumSCHM_ParentOnly
            LocalEstimateOnly
            NoSynchro
            Synchro
            SynchroWithAlerts
            enumSCHM_ChildOnly
            enumSCHM_ParentThenChild
            Normal
            SynchroAfterDelete
            Insert
        End Enum

        ''' <summary>
        ''' [None] and Nogantt are both 0, so CentralPRCSummary is 1. The explicit values that
        ''' follow are out of order (3, -1, 2, 4), so CentralStrictSummaryinBoQ continues from
        ''' ByWBSAndMinutes as 5, and the rest run up to 24. Names such as Off (7), NO (12) and
        ''' GanttNone (17) are distinct from [None], so a test against [None] matches only 0.
        ''' </summary>
        Public Enum EGantt
            [None]
            Nogantt = [None]
            CentralPRCSummary
            ByMinutesNoHost = 3
            ByMinutes = -1
            ByWBS = 2
            ByWBSAndMinutes = 4
            CentralStrictSummaryinBoQ
            NotDefined
            [Off]
            Task
            Disabled
            CentralSummary
            WithGanttKSGroup
            NO
            GanttByOriginalTask
            EntirelyGanttBased
            StartFinishOnly
            Recur
            GanttNone
            QDV_Only
            QDV_MS_Project
            GantNot
            umGanttNone
            FullGantt
            emGanttImportedWriteable
            emGanttCreatedWriteable
        End Enum

        Public Enum WhatIsChanged
            ''' <summary>
            ''' EstimateStructure is 0 and [NOTHING] is 2, so an unset WhatIsChanged reads as a
            ''' change to the structure, not as no change.
            ''' </summary>
            EstimateStructure
            RenameCurrencySheet
            [NOTHING]
            Lines
            ExchangeRate
            GroupNumbers
            Materials
            Subcontracts
            NomenModes
            Restart
            TaskAdded
            TaskDeleted
            QuantityChanged
            KindIDChanged
            SpecialRowChanged
            TabChanged
            ObjectArticleRM3RateChanged
            NameChanged
            TechHoursChanged
            SelectionChanged
            CurrentlyEditingChanged
            EverythingExceptMinutesDatabase
            RowheightOnly
            WorkingStepAdded
            WorkingStepDeleted
            TendAbstractAdded
            TendAbstractDeleted
            SurfacetreatmentChanged
            TotalAmountAdjusting
            GeneralInfo
            Article
            Minutes
            Action
            TaskInfo
            MeasuringElement
            MinuteInfo
            EstimateInfo
            WBS
        End Enum

        Public Enum ForceWhat
            tominutes
            toallrows
            GroupFashion
            FORCE_ITEMS_ONLY
            FORCE_CHECKED_ITEMS
            FORCE_TOTALS_ONLY
            FORCE_WHOLE_ESTIMATE
            toparentlevel
            toincidence
        End Enum

        ''' <summary>
        ''' Insert is an alias of Inline (1). Every other name has its own number, from FirstRows
        ''' (0) to CollapsedAtLast (5).
        ''' </summary>
        Public Enum InsertRowMode
            FirstRows
            Inline
            ByHand
            Blank
            Copy
            CollapsedAtLast
            Insert = Inline
        End Enum

        Public Enum KindOfColumns
            Columns
            WBS
            SetOfField
            FactorColumn
            Free
            SlaveField
        End Enum

        Public Enum ViewType
            ' 0: the nomenclatures of the estimate (the view clNomen calls base, Estimate and Nomenclatures); Nomenclature is
            ' its view of the minutes of a WBS item (the reference column of the item's formula)
            Nomenclatures
            Gantt
            WBS
            WBSMinutes
            TaskReferences
            WorkBreakdownMinute
            Estimate = Nomenclatures
            base = Nomenclatures
            ''' <summary>
            ''' After Estimate and base reuse 0, the next implicit member would be 1 and collide
            ''' with Gantt. Planner is therefore set to WorkBreakdownMinute + 1, which is 6, and
            ''' WBSMinutesTab and BoQ follow as 7 and 8.
            ''' </summary>
            Planner = WorkBreakdownMinute + 1
            WBSMinutesTab
            BoQ
            Nomenclature = WBSMinutes
            ''' <summary>
            ''' Nomenclature is set to WBSMinutes (3), so an implicit member here would be 4 and
            ''' clash with TaskReferences. Versions is pinned to BoQ + 1, which is 9, and the
            ''' members after it run on to Mirror at 20.
            ''' </summary>
            Versions = BoQ + 1
            Simplified
            DetailView
            Normal
            EstimateView
            ArticlesAndExternalsList
            NomenclaturesView
            GanttticView
            TaskBuilder
            Database
            Hat
            Mirror
        End Enum

        Public Enum ColorMarking
            ''' <summary>
            ''' NoColor is 0 and [None] is 9, so these are two separate values; an unset
            ''' ColorMarking reads as NoColor.
            ''' </summary>
            NoColor
            White
            Yellow
            Green
            Blue
            Orange
            Pink
            Purple
            Red
            [None]
        End Enum

        Public Enum NomenFilterIDs
            NoFilter
            IdsFilterAllVertical
            IdsFilterNotZeroNotActive
            IdsFilterInUse
            IdsFilterNotZeroInUse
            IdsFilterInDatabase
            IdsFilterInDatabaseNotZero
            IdsFilterTotalCostLargerZero
            IdsFilterTotalCostLargerZeroAndNotZero
            All
            NotFastPriced
            NotPriced
            FilterOnArts
            FilterOnWbs
        End Enum

        Public Enum ViewUsage
            Nomenclatures
            AllColumns
        End Enum

        ''' <summary>
        ''' Medium is 0, so a new ButtonMacros value whose ButtonSize is never set reports Medium.
        ''' </summary>
        Public Enum SizeForMacroButton
            Medium
            Minimum
            Maximum
            Large
            Small
        End Enum

        ''' <summary>Asks the user how the unique fields of a shared estimate are synchronised (called when the mode says so).</summary>
        Public Delegate Function PromptSynchroMode() As ESynchroMode

        Public Enum UserInfoSelection
            AllLevels
            CurrentAndAllChildLevels
            CurrentAndParentLevels
            CurrentLevelOnly
        End Enum

        Public Enum UniqueFieldHandling
            CurrentUniqueFields
            InitialUniqueFields
            AllUniqueFields
        End Enum

        Public Enum ProgressEvents
            LoadingData
            rwsComputeMinutesRows
            rwsComputeMinutes
            bothComputeWBS
            bothComputeBoq
            rwsComputeCompensationTemplate
            estimateLoadFollowingWorkbook
            estimateReadCoeffFollowingWorkbook
            estimateComputeMinuteTotals
            estimateComputeMinuteRows
            estimateComputeMinuteFromEstimate
            estimateComputeEmbeddedWorkBooks
            CloseProgress
        End Enum

        Public Enum ContinueResult
            ''' <summary>
            ''' Cancel is 0, so a ContinueResult that is never assigned reads as Cancel, not as one
            ''' of the answers that go on.
            ''' </summary>
            Cancel
            Skip
            NoArticle
            YesOnce
            No
            RemoveReference
            YesAlways
            RemoveReferenceAlways
        End Enum

        Public Enum CheckKinds
            AsAdded
            All
        End Enum

        Public Enum TypeOfVersion
            ''' <summary>
            ''' Estimate is 0, so a new VersionInfo reports Estimate until its VersionType is set.
            ''' </summary>
            Estimate
            Progress
            Version
            Unknown
        End Enum

        Public Enum OverheadErrorCode
            ''' <summary>
            ''' The first code, 0, is the success that skips writing the sheet; plain OK is 1 and
            ''' Error is 2. A check for failure therefore has to test OVH_ERR_Error rather than test
            ''' for a non-zero code.
            ''' </summary>
            OVH_ERR_OKDoNotWriteSheetAsItIsAlreadyStored
            OVH_ERR_OK
            OVH_ERR_Error
        End Enum

        Public Enum FormulaFrom
            ''' <summary>
            ''' BoQ is 0, so a new FormulaInfo has FromWhere = BoQ until it is set.
            ''' </summary>
            BoQ
            MINUTES
        End Enum

        ''' <summary>How the price of a task is forced (same numbers as ForcedMode: both are stored in BOQForcedMode; 1 coefficient, 2 price).</summary>
        Public Enum ForcedModeKind
            DontForceAValue = 0
            ForcedCoefficient = 1
            ForcedPrice = 2
        End Enum

        ''' <summary>The same numbers as ForcedMode (037 names it so).</summary>
        Public Enum EForcedMode
            NotForced = 0
            ForcedCoefficient = 1
            ''' <summary>
            ''' Two names share 2 here. Because 0, 1 and 2 mean the same in ForcedModeKind,
            ''' EForcedMode and ForcedMode, a number converted between them keeps its meaning; for
            ''' example, 2 is ForcedPrice in all three.
            ''' </summary>
            EnforceSellingPricePerUnitOrTaskSellingPrice = 2
            ForcedPrice = 2
        End Enum

        ''' <summary>
        ''' This is the type of TaskInfo.ForcedMode, whose default is NotForced (0).
        ''' </summary>
        Public Enum ForcedMode
            NotForced = 0
            ForcedCoefficient = 1
            ForcedPrice = 2
        End Enum

        ''' <summary>A time frame sheet of the overhead (TIMEFRAMEM/TIMEFRAMEW), as the calculation reads it.</summary>
        Public Class TimeFramesKinds
            Public TimeFrameID As String = ""
            Public StartDate As Date
            Public NrOfPeriods As Integer
            ''' <summary>
            ''' EPeriod.Decade is 0, so SortOfPeriod reads as Decade until it is set.
            ''' </summary>
            Public SortOfPeriod As EPeriod
            Public HasCashFlow As Boolean
            ''' <summary>
            ''' ShiftPaymentInDays is a plain count of days, kept beside HasCashFlow; nothing in the
            ''' class links the two.
            ''' </summary>
            Public ShiftPaymentInDays As Integer
            Public MustListTimeResources As Boolean
            ''' <summary>
            ''' The three row positions are independent integers that all start at 0; nothing here
            ''' checks them against a sheet.
            ''' </summary>
            Public RowPositionInSourceSheet As Integer
            Public RowPositionInSourceSheetForOverhead As Integer
            Public RowPositionInSourceSheetForOptionalArea As Integer
            ''' <summary>The first and last columns of the costs, as column letters (for formulas).</summary>
            Public StartColumnForCosts As String = ""
            Public EndColumnForCosts As String = ""
            ''' <summary>
            ''' CostOnly, TimeOnly and CostAndTime are three separate flags; the class does not keep
            ''' exactly one of them set.
            ''' </summary>
            Public CostOnly As Boolean
            Public TimeOnly As Boolean
            Public CostAndTime As Boolean
        End Class

        ''' <summary>A task of the WBS, as stored in the table BoQ (one row per task and progress statement).</summary>
        Public Class TaskInfo
            Public HexIndex As String = ""
            Public Guid As String = ""
            Public Label As String = ""
            Public Description As String = ""
            Public Unit As String = ""
            Public Quantity As Double
            Public InternalQuantity As Double
            Public InternalQuantityWithOptions As Double
            Public ByTotal As Boolean
            Public IsAMinute As Boolean
            ''' <summary>
            ''' IsAnOption is an Integer, unlike the Boolean IsAMinute, so it can carry more than
            ''' two states.
            ''' </summary>
            Public IsAnOption As Integer
            Public TheTaskOwner As String = ""
            Public LinkedToParent As String = ""
            Public LinkID As Integer
            Public TypeOfLink As Integer
            Public PosOnScreen As Integer
            ''' <summary>
            ''' DataMemo starts as Nothing; the class creates no array.
            ''' </summary>
            Public DataMemo As Byte()
            Public DataIsWrong As Boolean
            Public SellingDataIsWrong As Boolean
            ''' <summary>
            ''' Coeff starts at 1, while every other numeric field of TaskInfo starts at 0.
            ''' </summary>
            Public Coeff As Double = 1
            Public PricePerUnit As Double
            Public TotalPrice As Double
            Public SellingPricePerUnit As Double
            Public SPPerUnitAfterCoeffs As Double
            Public SPTotalAfterCoeffs As Double
            ''' <summary>
            ''' By the numbering of ForcedModeKind, mode 1 goes with ForcedCoeff and mode 2 with
            ''' ForcedPrice. NotForced (0) is the default.
            ''' </summary>
            Public ForcedMode As ForcedMode
            Public ForcedCoeff As Double
            Public ForcedPrice As Double
            Public ForcedSellingPricePerUnit As Double
            Public ForcedSellingTotalPrice As Double
            Public CostDataFromMinute As Boolean
            Public SellingDataFromMinute As Boolean
            ''' <summary>
            ''' The five market coefficients are separate fields; CoCValue below gathers them in the
            ''' order 00 to 04.
            ''' </summary>
            Public CoCValue00 As Double
            Public CoCValue01 As Double
            Public CoCValue02 As Double
            Public CoCValue03 As Double
            Public CoCValue04 As Double
            ''' <summary>With UseTaskMask, only the fields flagged in TaskMaskObject are written.</summary>
            Public UseTaskMask As Boolean
            ''' <summary>
            ''' TaskMaskObject starts as Nothing; the class does not create a TaskMask.
            ''' </summary>
            Public TaskMaskObject As TaskMask

            ''' <summary>The five market coefficients as one array.</summary>
            Public ReadOnly Property CoCValue As Double()
                Get
                    ' A new array is built from the five fields on each read. Writing into it, for
                    ' example CoCValue(2) = 5, changes only the copy and leaves CoCValue02 as it
                    ' was.
                    Return New Double() {CoCValue00, CoCValue01, CoCValue02, CoCValue03, CoCValue04}
                End Get
            End Property
        End Class

        ''' <summary>Which fields of a TaskInfo are to be written.</summary>
        Public Class TaskMask
            ''' <summary>
            ''' Each flag has the name of a TaskInfo field, except CoCValues, which stands for all
            ''' five CoCValue fields at once.
            ''' </summary>
            Public HexIndex As Boolean
            Public Guid As Boolean
            Public Label As Boolean
            Public Description As Boolean
            Public Unit As Boolean
            Public Quantity As Boolean
            Public InternalQuantity As Boolean
            Public InternalQuantityWithOptions As Boolean
            Public ByTotal As Boolean
            Public IsAMinute As Boolean
            Public IsAnOption As Boolean
            Public TheTaskOwner As Boolean
            Public LinkedToParent As Boolean
            Public LinkID As Boolean
            Public TypeOfLink As Boolean
            Public PosOnScreen As Boolean
            Public DataMemo As Boolean
            Public DataIsWrong As Boolean
            Public SellingDataIsWrong As Boolean
            Public Coeff As Boolean
            Public PricePerUnit As Boolean
            Public TotalPrice As Boolean
            Public SellingPricePerUnit As Boolean
            Public SPPerUnitAfterCoeffs As Boolean
            Public SPTotalAfterCoeffs As Boolean
            Public ForcedMode As Boolean
            Public ForcedCoeff As Boolean
            Public ForcedPrice As Boolean
            Public ForcedSellingPricePerUnit As Boolean
            Public ForcedSellingTotalPrice As Boolean
            Public CostDataFromMinute As Boolean
            Public SellingDataFromMinute As Boolean
            Public CoCValues As Boolean

            ''' <summary>Sets every flag.</summary>
            Public Sub ReturnAll()
                ' GetFields returns the public fields found by reflection. The Boolean test limits
                ' the change to flags, so a field of another type would be left as it is.
                For Each f In GetType(TaskMask).GetFields()
                    If f.FieldType Is GetType(Boolean) Then f.SetValue(Me, True)
                Next
            End Sub

            ''' <summary>Clears every flag.</summary>
            Public Sub ReturnNone()
                For Each f In GetType(TaskMask).GetFields()
                    ' Every public field of TaskMask is Boolean, so each SetValue receives a value
                    ' of the matching type.
                    f.SetValue(Me, False)
                Next
            End Sub
        End Class

        ''' <summary>A row of the minutes (or a task) as a reference: task, line and row in the database.</summary>
        Public Class TaskReference
            Public Taskindex As String = ""
            Public Linenumber As Integer
            ''' <summary>
            ''' RowIDInBase is a Long, while Linenumber and BaseLineNumber are Integers.
            ''' </summary>
            Public RowIDInBase As Long
            Public BaseLineNumber As Integer
            Public BoQHexIndex As String = ""
            Public KeyInGanttOrWBS As String = ""
        End Class

        ''' <summary>A global variable of the estimate (table GlobalVars).</summary>
        Public Class GlobalVarInfo
            Public VarName As String = ""
            ''' <summary>
            ''' Value is typed Object, and nothing in the class checks it against VarType. Both
            ''' VarType and Access start at 0, which is text and ReadWrite.
            ''' </summary>
            Public VarType As EGlobalVarType
            Public Access As EGlobalVarAccess
            Public Value As Object
        End Class

        ''' <summary>A WBS variable of a branch or a task.</summary>
        Public Class WBSVarInfo
            ''' <summary>
            ''' Unlike GlobalVarInfo, a WBS variable names the item it belongs to and has no Access
            ''' field.
            ''' </summary>
            Public HexIDItBelongs As String = ""
            Public VarName As String = ""
            Public VarType As EGlobalVarType
            Public Value As Object
            Public addressWrittingIt As String = ""
            Public gUIDOFWorkbookWrittingIt As String = ""
        End Class

        ''' <summary>The definition of a set of fields (time frame) of the minutes.</summary>
        Public Class SetOfFieldInfo
            ''' <summary>
            ''' The other fields are value types or immutable Strings, so the shallow copy made by
            ''' Clone below is independent of the original.
            ''' </summary>
            Public DataType As Common.EDataType
            Public UseWhat As Integer
            Public IsPartOfCost As Boolean
            Public Periods As Decimal
            ''' <summary>
            ''' MainPeriod and SubPeriod start as EPeriod.Decade (0) until they are set.
            ''' </summary>
            Public MainPeriod As EPeriod
            Public SubPeriod As EPeriod
            Public StartDate As Date
            Public StartDateFollowsPlanner As Boolean
            Public TimeFrameFollowsPlanner As Boolean
            Public DefaultCurve As String = ""
            Public Curves As Boolean
            Public NameOfTimeFrameFields As String = ""

            Public Function Clone() As SetOfFieldInfo
                ' MemberwiseClone copies each field's value into a new instance, so changing a
                ' field of the clone leaves the source unchanged.
                Return CType(MemberwiseClone(), SetOfFieldInfo)
            End Function
        End Class

        ''' <summary>Rounding settings of the estimate.</summary>
        Public Structure RoundingsStruc
            ''' <summary>
            ''' As a Structure, RoundingsStruc is copied on assignment. ProportionalRoundings is an
            ''' array reference, though, so copies share its elements, and it starts as Nothing.
            ''' </summary>
            Public RoundingDecimalsInBoQ As Integer
            Public ShownDecimalsInBoQ As Integer
            Public RoundingDecimalsInDetail As Integer
            Public ShownDecimalsInDetail As Integer
            Public NoRoundInMinutes As Boolean
            Public ProportionalRounding As Boolean
            ''' <summary>Decimals kept for numbers of 0.1 to 10^9 (index 0 to 9).</summary>
            Public ProportionalRoundings() As Integer
        End Structure

        ''' <summary>An import of minutes rows (one list per task).</summary>
        Public Class ImportMinutesImage
            Public Class ImportMinutesImg
                ''' <summary>
                ''' Fields maps field names to values with the default String comparer, which is
                ''' case-sensitive, so "Task" and "task" are different keys.
                ''' </summary>
                Public Fields As New Dictionary(Of String, Object)
                ''' <summary>Where the row was read from (to tell the user): the sheet and its row.</summary>
                Public SheetName As String = ""
                Public RowIdx As Integer
                ''' <summary>The font of the description of the imported row.</summary>
                Public DescriptionFieldBold As Boolean
                Public DescriptionFieldItalic As Boolean
                Public DescriptionFieldUnderline As Boolean
                Public DescriptionFieldStrikethrough As Boolean
            End Class

            ''' <summary>
            ''' The list starts empty, so SplitAccordingToField on a fresh image returns an empty
            ''' dictionary.
            ''' </summary>
            Public Minutes As New List(Of ImportMinutesImg)

            ''' <summary>Splits the rows by the value of one field (for example the task).</summary>
            Public Function SplitAccordingToField(FieldName As String) As Dictionary(Of String, ImportMinutesImage)
                ' Rows are grouped by the text of the chosen field. For rows whose task is "A",
                ' "B", "A" and one row without the field, the result holds "A" with two rows, "B"
                ' with one and "" with one.
                Dim result As New Dictionary(Of String, ImportMinutesImage)
                For Each m In Minutes
                    ' A row without the field goes under the key "", so it is kept in its own
                    ' group and not dropped.
                    Dim key As String = If(m.Fields.ContainsKey(FieldName), CStr(m.Fields(FieldName)), "")
                    If Not result.ContainsKey(key) Then result.Add(key, New ImportMinutesImage)
                    ' The same ImportMinutesImg objects are added to the groups, not copies, so a
                    ' change made through a group is seen in Minutes as well. Within a group, rows
                    ' keep their original order.
                    result(key).Minutes.Add(m)
                Next
                Return result
            End Function
        End Class

        ''' <summary>A task as the Gantt planner shows it.</summary>
        Public Class GanttInfo
            Public KeyInGantt As String = ""
            Public ParentKey As String = ""
            Public TextInGantt As String = ""
            Public IsGroup As Boolean
            Public StartDate As Date
            Public EndDate As Date
            Public Duration As Double
            Public RowIndex As Integer
        End Class

        ''' <summary>A WBS row as the analytic reports list it.</summary>
        Public Class WBSInfoForAnalytics
            Public HexID As String = ""
            Public IsAMinute As Boolean
            Public IsOption As Integer
            Public RowInWBSSource As Integer
        End Class

        ''' <summary>A value of a free column of the BoQ (table DataBoQFreeCols).</summary>
        Public Class ImageOfDataBOQFreeCols
            Public rowinWBS As Integer
            Public useWhat As Integer
            Public numericValue As Double
            Public textValue As String = ""
        End Class

        ''' <summary>A macro button of the estimate's ribbon.</summary>
        Public Structure ButtonMacros
            ''' <summary>
            ''' ButtonMacros is a Structure, so setting Visible or Changed on a copy taken from a
            ''' list or variable does not change the stored value.
            ''' </summary>
            Public ButtonName As String
            Public ButtonTooltip As String
            Public FullPathToPNGImage As String
            Public ButtonSize As SizeForMacroButton
            Public Visible As Boolean
            Public Changed As Boolean
        End Structure

        ''' <summary>What changed in the estimate.</summary>
        Public Class EstimateChangedEventArgs
            Inherits EventArgs
            ''' <summary>
            ''' Both properties are read-only and are set only in the constructor, so the arguments
            ''' cannot change while handlers run.
            ''' </summary>
            Public ReadOnly Property ChangedPart As WhatIsChanged
            ''' <summary>The task concerned ("" when the change is not about one task).</summary>
            Public ReadOnly Property TaskHexID As String
            Public Sub New(changedPart As WhatIsChanged, Optional taskHexID As String = "")
                Me.ChangedPart = changedPart
                ' The optional default "" applies only when the argument is left out. If converts
                ' a Nothing that is passed explicitly into "", so TaskHexID is never Nothing.
                Me.TaskHexID = If(taskHexID, "")
            End Sub
        End Class

        ''' <summary>Raises EstimateChanged with the details given (the changes of the fields of the WBS).</summary>
        Friend Sub RaiseEstimateChanged(e As EstimateChangedEventArgs)
            ' MustBeSaved is set before the event is raised, so handlers already see the estimate
            ' marked for saving. The flag is set even when no handler is attached and RaiseEvent
            ' does nothing.
            MustBeSaved = True
            RaiseEvent EstimateChanged(Me, e)
        End Sub

        Public Class ViewInfo
            Public ViewName As String = ""
            ''' <summary>
            ''' Columns starts as an empty list rather than Nothing, so callers can add to it at
            ''' once.
            ''' </summary>
            Public Columns As New List(Of String)
        End Class

        ''' <summary>A user of a shared estimate (table UserNames).</summary>
        Public Class UserInfo
            ''' <summary>
            ''' The dates start at the default value of Date until they are read or set.
            ''' </summary>
            Public LastMerged As Date
            Public LastShared As Date
            Public UserName As String = ""
            Public UserPath As String = ""
            Public IsProtected As Boolean
        End Class

        ''' <summary>A version or progress statement of the estimate (table Versions).</summary>
        Public Class VersionInfo
            Public ID As Integer
            Public Letter As String = ""
            Public VersionType As TypeOfVersion
            Public OpeningComment As String = ""
            Public ClosingComment As String = ""
        End Class

        ''' <summary>A list field that other list fields depend on.</summary>
        Public Structure ParentListInfo
            ''' <summary>
            ''' In a Structure, fields cannot have initializers, so AllowedChildValues is Nothing
            ''' until it is assigned.
            ''' </summary>
            Public ParentColumnID As String
            ''' <summary>For each value of the parent field, the allowed child values (comma separated).</summary>
            Public AllowedChildValues As Dictionary(Of String, String)
        End Structure

        ''' <summary>Where the overhead check found an error.</summary>
        Partial Public Class OverheadErrorData
            ''' <summary>
            ''' ErrNumber, sheet, row and col together place one error on the overhead sheets.
            ''' </summary>
            Public ErrNumber As Integer
            Public sheet As String = ""
            Public row As Integer
            Public col As Integer
        End Class

        ''' <summary>A formula of a field that sums another field.</summary>
        Public Class FormulaInfo
            Public Reference As String = ""
            Public FieldToSum As String = ""
            Public FromWhere As FormulaFrom
            Public RefValue As String = ""
        End Class

        ''' <summary>What the tooltip of a row of a set shows.</summary>
        Partial Public Class SpecialinfoOnSetForTooltip
            Public currentRowDescription As String = ""
            Public currentRowUnit As String = ""
            Public currentRowReferenceToArticle As String = ""
            ''' <summary>
            ''' The two parent lists are separate objects, and nothing ties their lengths together.
            ''' </summary>
            Public descriptionsOfParents As New List(Of String)
            Public unitsOfParents As New List(Of String)
        End Class

        Public Class fastComputationVariablesBuffer
            Public valueForQEval As Double
            ''' <summary>
            ''' Variables starts as an empty dictionary, and valueForQEval starts at 0.
            ''' </summary>
            Public Variables As New Dictionary(Of String, Object)
        End Class

        Public Class unitAndDescriptionFromWBS
            Public Unit As String = ""
            Public Description As String = ""
        End Class

    End Class

End Namespace
