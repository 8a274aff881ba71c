' Describes fields: where a field definition comes from, its storage format and where a new field
' goes. It also covers when values are replaced, how a field totals and groups, where it may be
' entered, edited or seen, and how WBS fields are classified and validated, plus set-image and
' Gantt-export kinds. Members with no value number up from 0, or from the member above plus one,
' so inserting one renumbers every implicit member after it. Aliases that reuse an earlier value
' compare equal, and Enum.ToString returns only one of their names. Alike names carry different
' numbers across enums, so values must not be cast between them.
Imports SpreadsheetGear

Namespace Ixdaza.CommonApi

    ''' <summary>
    ''' Type of basic data (in minutes, overhead, wbs, global variables and presumably soon sets)
    ''' </summary>
    Public Enum TypeOfFldConfig
        ''' <summary>
        ''' Minutes is 0, so an unassigned TypeOfFldConfig, such as the SourceOfField of a new
        ''' FieldForIxdazaFldConfigFile, means Minutes; NamedRangesOverhead is set to 4, the number
        ''' implicit order would also give.
        ''' </summary>
        Minutes
        WBS
        GlobalVariables
        Overhead
        NamedRangesOverhead = 4
    End Enum

    ''' <summary>
    ''' Type of a field of a TimeFrame. The value we assign corresponds to the order of appearance.
    ''' </summary>
    Public Enum TypeOfTimeFrameField
        CostOnly 'Cost
        TimeOnly 'Time
        CostAndTime 'CostTime
        NotRelevant = 3 'For the cases where the TimeOrCosts field has no meaning (fields "Originator's remarks", "ImportedReference" and "formula on quantity")
        ''' <summary>
        ''' MoneyTimeFrame and TimeTimeFrame are the same values as CostOnly (0) and TimeOnly (1),
        ''' while NumberTimeFrame takes a number of its own, 4.
        ''' </summary>
        MoneyTimeFrame = CostOnly
        TimeTimeFrame = TimeOnly
        NumberTimeFrame = 4
    End Enum

    ''' <summary>
    ''' What type of format the field can have. The structure we use here represents the order in gxQuantiteField.
    ''' </summary>
    Public Enum FieldFormat
        ''' <summary>
        ''' No member is 0, so a FieldFormat left unassigned holds 0, which matches no name and
        ''' prints as "0"; FldInteger to FldTablelink, 1 to 9, are the base formats every alias
        ''' resolves to.
        ''' </summary>
        FldInteger = 1
        FldDouble = 2
        FldString = 3
        FldDate = 4
        FldLongText = 5
        FldLongBinary = 6
        FldBoolean = 7
        FldGuid = 8
        ''' <summary>
        ''' FldTablelink (9) is the only base format that no later member aliases.
        ''' </summary>
        FldTablelink = 9
        ''' <summary>
        ''' From here each member either names one of the base values 1 to 9, so
        ''' FieldFormat.Currency = FieldFormat.FldDouble is True, or takes its own explicit number;
        ''' those numbers rise from 12 to 154 without repeats. Inside one Select Case, two Case
        ''' branches on aliases of the same value cannot both be reached, because the first listed
        ''' wins.
        ''' </summary>
        [Decimal] = FldDouble
        [Date] = FldDate
        TypeString = FldString
        TypeNonValidatedString = 12
        TypeDate = FldDate
        TypeNumeric = FldDouble
        yUnformatted = 15
        yLongText = FldLongText
        yValue = FldDouble
        yInteger = FldInteger
        yDate = FldDate
        yBoolean = FldBoolean
        yGUID = FldGuid
        yObject = 22
        Unknown = 23
        UnvisibleField = 24
        UnvisibleFieldWithContent = 25
        FREE_TEXT_LIST = 26
        FREE_TEXT_WINDOW = 27
        TxtFecha24Hora = FldDate
        SmallText30c = FldString
        [Text] = FldString
        ProMoGuid = FldGuid
        Number = FldDouble
        DateTime = FldDate
        SmallBoolean = FldBoolean
        [Integer] = FldInteger
        Blob = FldLongBinary
        Tree = 36
        Numeric = FldDouble
        FieldDate = FldDate
        DateYY = FldDate
        Currency = FldDouble
        Amount_cy = FldDouble
        RangeVar = 42
        DateField = FldDate
        NumericInput = FldDouble
        TextInput = FldString
        Amount = FldDouble
        NumberFormat = 47
        jcFF_Datetime = FldDate
        DateFields = FldDate
        Document = FldLongBinary
        EmbeddedWord = 51
        Date_ = FldDate
        Int = FldInteger
        ffFieldTypeCurrency = FldDouble
        ffFieldTypeNumber = FldDouble
        SelectionList = 55
        Montant = FldDouble
        [Double] = FldDouble
        ExpandableListOfViews = 57
        GRID = 58
        CustomDate = FldDate
        CurrencyTwoDec = FldDouble
        CurrencyFourDec = FldDouble
        Mixed = 62
        [String] = FldString
        CrossedText = 63
        Numerical = FldDouble
        Attachments = FldLongBinary
        LogicalValue = FldBoolean
        Guid = FldGuid
        List = 67
        FieldFormatDate = FldDate
        FieldFormatInteger = FldInteger
        FieldFormatDecimal = FldDouble
        Article = 71
        Tool = 72
        Material = 73
        ReadOnlyDecimal = 74
        REAL = FldDouble
        FORMULA = 76
        SET_LIST_SINGLESELECT = 77
        SET_LIST_MULTISELECT = 78
        [BOOLEAN] = FldBoolean
        CheckBox = FldBoolean
        IntegerNumberField = FldInteger
        NumberField = FldDouble
        TextField = FldString
        BigTextField = FldLongText
        TimeInDay = 84
        TimeInHour = 85
        CostInEuro = FldDouble
        SelectionDropDown = 87
        TextVariable = 88
        Flag = 89
        Signal = 90
        TimeInterval = 91
        ffDouble = 92
        ffInteger = 93
        ffText = 94
        LongText = FldLongText
        DateFormat = FldDate
        formatBoolCheckBox = FldBoolean
        formatBoolBullet = 97
        formatText = FldString
        MemoText = 99
        TypeMultiCriteria = 100
        TypeCurrency = FldDouble
        TypeComplexText = FldLongText
        TypeText = FldString
        Currency1 = FldDouble
        Date1 = FldDate
        BooleanFormat = FldBoolean
        DayHourMinuteFormat = 107
        DayTimeFormat = 108
        VariableInNumberOfDaysFormat = 109
        StringFormat = 110
        ffFieldTypeDate = 111
        TextBox = 112
        DateBox = FldDate
        ColorPicker = 114
        Choice = 115
        qdvEstimateNumbers = 116
        ffString = 117
        ffStringRequired = 118
        Hyperlink = 119
        Money = 120
        ListOfTextShowingCode = 121
        DoubleDefault = FldDouble
        DoubleGeneral = FldDouble
        DateGeneral = FldDate
        TextDefault = 125
        OneLine = 126
        NUM = 127
        TXT = FldString
        DT = FldDate
        LOGICAL = FldBoolean
        FieldFormatBool = 131
        FieldFormatCombo = 132
        FieldFormatText = 133
        Dimensions = 134
        YNBox = FldBoolean
        Cutable = FldString
        ReferenceNumber = FldString
        Natural = FldInteger
        multilog = 139
        jcFF_Image = 140
        jcFF_Number = 141
        jcFF_Currency = 142
        jcFF_Description = 143
        currencyFormat = FldDouble
        Textformat = FldString
        YesNoBool = FldBoolean
        ''' <summary>
        ''' These resolve through another alias: FldDecimal goes to [Decimal] and then to FldDouble
        ''' (2), and FldText goes to [Text] and then to FldString (3).
        ''' </summary>
        FldDecimal = [Decimal]
        FldText = [Text]
        CombinationProxy = 147
        PictureProxy = 148
        ReferToDetails = 149
        AttachmentField = 150
        FldInvisible = 151
        DataXML = 152
        EString = FldString
        ELongString = FldLongText
        ENumber = FldDouble
        EPrice = FldDouble
        PercentageBetween0And1 = FldDouble
        [Char] = 153
        Clob = 154
        Denary = FldDouble
        File_ = FldLongBinary
    End Enum

    ''' <summary>
    ''' A value type: assigning it or passing it ByVal copies all three fields, and a default
    ''' instance has SourceOfField Minutes (0), a Nothing name and UseEightLevels False.
    ''' </summary>
    Public Structure FieldForIxdazaFldConfigFile
        Public SourceOfField As TypeOfFldConfig
        Public FieldMnemonicOrSheetName As String
        Public UseEightLevels As Boolean
    End Structure

    ''' <summary>
    ''' Position where a field to add will be inserted
    ''' </summary>
    Public Enum FieldPlacementPosition
        ''' <summary>
        ''' AtEnd is listed first but set to 2; BeforeGivenField is 0, so an unassigned position
        ''' means before the given field, not at the end.
        ''' </summary>
        AtEnd = 2
        BeforeGivenField = 0
        AfterGivenField = 1
        AtTheEnd = AtEnd
    End Enum

    '''<Summary>
    ''' List of possible values regarding "replace field values in imports", "replace field values in global variables", and "replace field values"
    ''' </Summary>
    Public Enum FieldReplaceWhenUpdatingKind
        ''' <summary>
        ''' WhenBlank is 0 and so the value when nothing is set; Replace and NoReplace are only
        ''' other names for Yes (1) and No (2).
        ''' </summary>
        WhenBlank = 0
        Yes = 1
        No = 2
        NoReplace = No
        Replace = Yes
    End Enum

    ''' <summary>
    ''' Kind of special field
    ''' </summary>
    Public Enum SpecialFieldKind
        ''' <summary>
        ''' Numbers follow declaration order, DescriptionLanguage 0 through MustPurchase 37, so a
        ''' member inserted in between shifts all later values by one.
        ''' </summary>
        DescriptionLanguage
        UnitLanguage
        ImportedReference
        HasReferenceInBoQ
        ThroughputPace
        FormulaOnQuantity
        VariablesForSets
        EvaluatedQuantity
        CommentAboutQuantity
        IsHeaderOfSet
        QuantityForEvaluationWBS
        QuantityFactor
        LocalThroughput
        QuantityPercentage
        QuantityForEvaluation
        QuantityNumber
        QuantityForQEval
        QuantityXQwbs
        RoundQuantity
        RoundQuantityForQEval
        QuantityForQEvalWBS
        UnitsOfThroughput
        FeedQuantityNumber1
        FeedQuantityNumber2
        FeedQuantityNumber3
        FeedQuantityNumber4
        CoreDatabaseOverhead
        ExtraCostsToAllocateToWbs
        PercentToAllocateToWbs
        CollapseLevelOfSetsFromBase
        ExternalGanttID
        ExternalGanttFreeCol1
        ExternalGanttFreeCol2
        ExternalGanttFreeCol3
        ExternalGanttFreeCol4
        ExternalGanttFreeCol5
        LastChangeUser
        MustPurchase
    End Enum

    ''' <summary>
    ''' Name of columns that can be used in units costing and time
    ''' </summary>
    Public Enum TimeFramePeriodType
        ''' <summary>
        ''' Numbers do not follow the listing: Decade 0, Year 1, Quarter 2, Month 3, Week 4, Day 5,
        ''' None 6, then Semester 7 and Quadrimester 8 after None, so comparing values orders
        ''' periods by length only within 0 to 5. PeakCurveUnit numbers the other way, Day 0 up to
        ''' Decade 7, so an integer cast between the two enums changes the period. An unassigned
        ''' value here means Decade.
        ''' </summary>
        Decade = 0
        Year = 1
        Quadrimester = 8
        Semester = 7
        Quarter = 2
        Month = 3
        Week = 4
        Day = 5
        None = 6
        no = [None]
    End Enum

    ''' <summary>
    ''' How time frame periods will be presented in the header
    ''' </summary>
    Public Enum TimeFrameHeaderFormat
        FullName
        ShortName
        Numbers
        PerDay = 3
        PerMonth = 4
        PerYear = 5
    End Enum

    ''' <summary>
    ''' Indicate if there is a lock for the definition of the fields at WBS or at Minutes level
    ''' </summary>
    Public Enum FieldIsPartOfKind
        No
        Costs
        SellingPrices
        ''' <summary>
        ''' [Nothing] needs brackets because Nothing is a keyword; it is the same value as No (0),
        ''' the default.
        ''' </summary>
        [Nothing] = No
        Cost = Costs
        Selling = SellingPrices
    End Enum

    ''' <summary>
    ''' Context of usage of a field (only at minutes or wbs level, no field, or any context)
    ''' </summary>
    Public Enum FieldEntryAllowedView
        ''' <summary>
        ''' Not a Flags enum: from 4 the values pair up, each odd value being the no-propagation
        ''' form of the even one below (4 and 5, 6 and 7, 8 and 9). MinutesAndNomenclatures (3)
        ''' happens to equal MinutesOnly Or NomenclaturesOnly, but WBSOnly Or MinutesOnly gives 5,
        ''' WBSOnlyNoPropagation, not WBSAndMinutes (6).
        ''' </summary>
        No = 0
        MinutesOnly = 1
        NomenclaturesOnly = 2
        MinutesAndNomenclatures = 3
        WBSOnly = 4
        WBSOnlyNoPropagation = 5
        WBSAndMinutes = 6
        WBSAndMinutesNoPropagation = 7
        WBSWithPrioToMinutes = 8
        WBSWithPrioToMinutesNoPropagation = 9
        MinutesAndNomenclature = MinutesAndNomenclatures
        Minutes = MinutesOnly
        Nomenclature = NomenclaturesOnly
        WBS = WBSOnly
        WBSNoPropagation = WBSOnlyNoPropagation
        WBSAndMinutesPriority = WBSWithPrioToMinutes
        WBSAndMinutesPriorityNoPropagation = WBSWithPrioToMinutesNoPropagation
        NotAllowed = No
    End Enum

    Public Enum FieldAllowedView
        ''' <summary>
        ''' Same names, other numbers: here ReportsOnly is 3 and MinutesAndNomenclatures 4, whereas
        ''' FieldEntryAllowedView uses 3 for MinutesAndNomenclatures, so a value cannot be carried
        ''' from one enum to the other by number.
        ''' </summary>
        No
        MinutesOnly
        NomenclaturesOnly
        ReportsOnly
        MinutesAndNomenclatures
        MinutesForDisplayOnly
        MinutesAndNomenclature = MinutesAndNomenclatures
        Minutes = MinutesOnly
        Nomenclature = NomenclaturesOnly
        NotAllowed = No
        Reports = ReportsOnly
    End Enum

    Public Enum FieldUserScope
        AllUsers
        AdminOnly
        AdminAndThisUser
        ThisUser
    End Enum

    ''' <summary>
    ''' The various types of fields we use in Minutes or WBS
    ''' </summary>
    Public Enum FieldColumnType
        ''' <summary>
        ''' Implicit numbering gives ListMnemonicOnly 0 through OtherFile 9 and [Integer] 10;
        ''' ExcelData and Other are set to 16 and 18, so Other is a different value from OtherFile
        ''' (9), while Word equals WordDocument (8).
        ''' </summary>
        ListMnemonicOnly
        ListNameOnly
        ListMnemonicAndName
        ListNameAndMnemonic
        ListTreeStructure
        Numeric
        [Date]
        Text
        WordDocument
        OtherFile
        [Integer]
        [Double] = Numeric
        List = ListMnemonicOnly
        List_KindName = ListMnemonicAndName
        List_NameKind = ListNameAndMnemonic
        List_NameOnly = ListNameOnly
        TreeView = ListTreeStructure
        ExcelData = 16
        Word = WordDocument
        Other = 18
    End Enum

    Public Enum FieldShowInTotalsKind
        ''' <summary>
        ''' Listed out of numeric order: ResultOfFormula is 2, Minimum 3, Maximum 4. Min and Max are
        ''' 3 and 4 here but 6 and 7 in FieldShowRowsGroupedKind.
        ''' </summary>
        [Nothing] = 0
        Sum = 1
        Minimum = 3
        Maximum = 4
        ResultOfFormula = 2
        Formula = ResultOfFormula
        Min = Minimum
        Max = Maximum
        SumOfChildren = Sum
        TotalFormula = ResultOfFormula
        [None] = [Nothing]
    End Enum

    Public Enum FieldShowRowsGroupedKind
        No
        Sum
        Formula
        SpecialFormula
        ShowValue
        ShowAndEditValue
        TotalMinimum
        TotalMaximum
        [Nothing] = No
        Min = TotalMinimum
        Max = TotalMaximum
    End Enum

    Public Enum WbsFieldKind
        ''' <summary>
        ''' NativeField 0 to DistributionField 5 are implicit. Every later member either aliases one
        ''' of these six or has its own explicit number from 10 to 40; for example UserNumber,
        ''' UserText, User, UserField, Free and FreeCol all equal FreeField (1).
        ''' </summary>
        NativeField
        FreeField
        SpecialField
        BreakdownField
        ProgressFieldReference
        DistributionField
        Builtin = NativeField
        UserNumber = FreeField
        UserText = FreeField
        Progress = ProgressFieldReference
        Formula = 10
        EdiText = 11
        FieldBasedOnOtherField = 12
        User = FreeField
        Hotspot = SpecialField
        Condensed = 15
        Financial = 16
        Quantitative = 17
        CalculatedField = 18
        wfkBreakdown = BreakdownField
        wfkSpecial = SpecialField
        UserField = FreeField
        NativeBreakdownField = NativeField
        ProgressField = ProgressFieldReference
        Breakdown = BreakdownField
        BreakdownKind = BreakdownField
        Free = FreeField
        WbsKind = NativeField
        ProgressCalculation = 28
        LinkToField = 29
        FromExpandedWbs = 30
        Standard = NativeField
        NamedHotspot = SpecialField
        Variable = 33
        ForSharedEstimateKind = 34
        ForSharedProgressEstimateKind = 35
        Muldim = 36
        Normal = 37
        Quest = 38
        Bool = 39
        Box = 40
        NativeCol = NativeField
        FreeCol = FreeField
        MeasuringColumn = ProgressFieldReference
    End Enum

    ''' <summary>Where a WBS field is edited, with the bits of WbsFieldAllowedContext (the WBS tree, the minutes, the totals).</summary>
    <Flags>
    Public Enum EditContextEnum
        ''' <summary>
        ''' Each member is one bit of WbsFieldAllowedContext (1, 2, 4), so contexts combine with Or,
        ''' e.g. FromDecompositionScreen Or FromDetailsScreen = 3, and are tested with And or
        ''' HasFlag.
        ''' </summary>
        FromDecompositionScreen = WbsFieldAllowedContext.Branches
        FromDetailsScreen = WbsFieldAllowedContext.Minutes
        FromNomenclature = WbsFieldAllowedContext.Totals
    End Enum

    ''' <summary>A bit of ColumnDefiner.AllowEntryDef: the default value of the field is shown (and taken) only where the column is empty.</summary>
    <Flags>
    Public Enum EntryCondition
        ''' <summary>
        ''' 16 is the single bit 2^4, clear of the bits 1, 2, 4 and 8, so it can be set with Or and
        ''' tested with And on its own.
        ''' </summary>
        EmptyColumn = 16
    End Enum

    <Flags>
    Public Enum WbsFieldAllowedContext
        ''' <summary>
        ''' Only None and the powers of two 1, 2, 4, 8 and 16 are single bits; the others are plain
        ''' numbers. So Free (9) has the same bits as Branches Or SharedEstimates, and
        ''' HasFlag(Branches) is also True for Free, InGlobal (11) and InTotals (13).
        ''' </summary>
        None = 0
        Branches = 1
        Minutes = 2
        Totals = 4
        SharedEstimates = 8
        Free = 9
        [Structure] = 10
        InGlobal = 11
        InMaster = 12
        InTotals = 13
        InSecondaries = 14
        GROUP_HEADER_ROW = 15
        WBS_ITEM_ROW = 16
        GROUP_FOOTER_ROW = 17
        ADMIN_KEY_OVERRIDE = 18
        BreakdownMaster = 19
        OtherEstimates = 20
    End Enum

    Public Enum WbsFieldDataType
        ''' <summary>
        ''' Any is 0 and the default; Undefined is only another name for it, as Date_ and Text_ are
        ''' for [Date] and [Text].
        ''' </summary>
        Any = 0
        Text = 1
        Numeric = 2
        [Date] = 3
        AnyFile = 4
        Number = Numeric
        Date_ = [Date]
        Text_ = [Text]
        Undefined = Any
    End Enum

    Public Enum WbsBreakdownFieldKind
        ''' <summary>
        ''' MasterBreakdownField (0) and Master (2) are different values, not aliases. Undefined
        ''' (10) and None (11) are distinct too, and neither is the default 0, which is
        ''' MasterBreakdownField.
        ''' </summary>
        MasterBreakdownField
        DiscreteValueColumn
        Master = 2
        Normal = 3
        bfkSingleColumn = 4
        MasterFieldForSubBreakdowns = 5
        DiscreteValueMaster = 6
        Free = 7
        FieldPerLevelExpanded = 8
        MultiColumn = 9
        Undefined = 10
        [None] = 11
    End Enum

    Public Enum WbsFieldValidationErrorKind
        ''' <summary>
        ''' Implicit numbering runs from Unspecified 0 to
        ''' BreakdownSingleColumnNotAllowedForNativeCurrency 35; the short Mnemonic names reuse 17
        ''' to 21, and later kinds have explicit numbers 41 to 59.
        ''' </summary>
        Unspecified
        EditContextCannotBeAllowed
        EditContextIsInvalid
        DisplayContextIsInvalid
        BreakdownMainFieldNotDefined
        BreakdownMainFieldDoesntExist
        BreakdownByFieldDoesntExist
        BreakdownWithNativeCurrencyNotPossible
        ''' <summary>
        ''' The obsolete member still holds 8; deleting it would move every implicit kind after it,
        ''' 9 to 35, down by one.
        ''' </summary>
        <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
        <Obsolete("This was a wrong validation error in the previous versions of IXDAZA. In fact, exactly the opposite is not allowed, which is represented by BreakdownSingleColumnNotAllowedForNativeCurrency")>
        BreakdownMultipleColumnsNotAllowedForNativeCurrency
        BreakdownDiscreteValueMissing
        BreakdownInvalidDiscreteValue
        BreakdownDiscreteValueNotAllowed
        BreakdownCannotSetUseUnitAndAlsoShowTotals
        InvalidProgressStatement
        ProgressFieldNotSpecified
        ProgressFieldPointsToInvalidField
        InvalidSpecialFieldMnemonic
        MnemonicIsEmpty
        MnemonicIsNotAplhanumeric
        MnemonicStartsWithNumber
        MnemonicIsNotUnique
        MnemonicExistsInMinutesFields
        SpecialFieldDefinedMultipleTimes
        FormulaContainsInvalidReferenceToDeletedField
        FormulaContainsInvalidReference
        ConditionalFormulaContainsInvalidReferenceToDeletedField
        ConditionalFormulaContainsInvalidReference
        FormulaSyntaxIsWrong
        TooManyFields
        InvalidSynchronizedWhenLinked
        DistributionSourceFieldNotSpecified
        DistributionSourceFieldPointsToInvalidField
        DistributionQuantityFieldNotSpecified
        DistributionQuantityFieldPointsToInvalidField
        InvalidShowInTotals
        BreakdownSingleColumnNotAllowedForNativeCurrency
        MnemonicNull = MnemonicIsEmpty
        MnemonicContainsIllegalChars = MnemonicIsNotAplhanumeric
        MnemonicStartsWithNonLetter = MnemonicStartsWithNumber
        MnemonicNotUnique = MnemonicIsNotUnique
        MnemonicRefersToMinutes = MnemonicExistsInMinutesFields
        LorsatroScopeInvalid = 41
        ValueValidityPeriodDescriptionInvalid = 42
        ProgressFieldMissingField = 43
        NumericIDInvalid = 44
        NumericIDNotUnique = 45
        InvalidFieldKind = 46
        InvalidFieldDefaultValueValidityPeriod = 47
        InvalidFieldBreakdownByFieldMissing = 48
        InvalidFieldBreakdownDiscreteValueMissing = 49
        InvalidFieldBreakdownDiscreteValueNotAllowed = 50
        InvalidFieldBreakdownDiscreteValueYN = 51
        InvalidFieldMainFieldDoesntExist = 52
        InvalidFieldMainFieldKindNull = 53
        InvalidFieldMultipleColumnsForNativeCurrency = 54
        InvalidFieldNativeCurrencyForQuantityField = 55
        InvalidFormulaDependsOnNullField = 56
        InvalidFormulaDependsOnDeletedField = 57
        InvalidSpreadsheetFormulaDependsOnNullField = 58
        InvalidSpreadsheetFormulaDependsOnDeletedField = 59
    End Enum

End Namespace


Namespace Ixdaza.CommonApi.SetImageManagement

    Public Enum SetImageType
        None
        InputsObject
        ExcelFile
        SetImage = 3
        FromOldDatabase = 4
    End Enum

End Namespace

Namespace Ixdaza.CommonApi.Sharing

    ''' <summary>
    ''' Four scopes, 0 to 3, carry several names each, e.g. All and AllTasks equal CompleteGantt
    ''' (0); OwnerTasks alone has its own value, 9.
    ''' </summary>
    Public Enum GanttTaskExportType
        CompleteGantt = 0
        ChildTasks = 1
        ChildTasksAndMyTasks = 2
        ChildTasksAndRelatedTasks = 3
        All = CompleteGantt
        MyAndChildTasks = ChildTasksAndMyTasks
        MyAndRelatedSummaryTasks = ChildTasksAndRelatedTasks
        OnlyChildTasks = ChildTasks
        AllTasks = CompleteGantt
        OwnerTasks = 9
        OwnerAndChildTasks = ChildTasksAndMyTasks
        OwnerAndRelatedTasks = ChildTasksAndRelatedTasks
    End Enum

End Namespace
