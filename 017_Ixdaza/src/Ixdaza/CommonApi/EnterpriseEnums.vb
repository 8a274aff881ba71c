' Groups the shared option sets for estimate tabs, peak-curve time units, cell alignment, kinds of
' field sets and the outcome of applying a scenario to quantities. Members without a value number
' up from 0 in declaration order. Most later members are only second names for an earlier value,
' so they compare equal and cannot be told apart once stored.
Namespace Ixdaza.CommonApi
    Public Enum EstimateTab
        ExpandedWbs
        CondensedWbs
        Minutes
        Nomenclatures
        Overhead
        Planner
    End Enum

    Public Enum PeakCurveUnit
        Day
        Week
        Month
        Quarter
        Quadrimester
        Semester
        Year
        Decade
        ''' <summary>
        ''' Day to Decade take 0 to 7 from their order, Boolean is set to 8 and EndOfMonth to 17,
        ''' while the adverb names such as Monthly or Yearly reuse 0 to 7.
        ''' </summary>
        [Boolean] = 8
        Monthly = Month
        Daily = Day
        Weekly = Week
        Quarterly = Quarter
        Quadrimesters = Quadrimester
        Semesterly = Semester
        Yearly = Year
        Decadal = Decade
        EndOfMonth = 17
    End Enum

    Public Enum ColumnValign As Byte
        Top
        Center
        Bottom
        Justify
        Distributed
    End Enum

    Public Enum ColumnHalign As Byte
        General
        Left
        Center
        Right
        Fill
        Justify
        CenterAcrossSelection
        Distributed
        Centeracrosselection = CenterAcrossSelection
        LeftAlign = Left
        RightAlign = Right
        CenterAlign = Center
        JustifyAlign = Justify
    End Enum

    Public Enum SetOfFieldType
        Material
        Workforce
        TimeFrame
        Field
        All = 4
        MacroSetOfFields = 5
        Fields = Field
    End Enum

    Public Enum ScenarioApplyToQuantityResult
        OK
        NoScenarioAvailable
        ScenarioNotFound
        SomeFiguresWrong
        AppliedButNotAll
        Canceled
        NoSScenarioFoundInEstimate = NoScenarioAvailable
        TheScenarioWasNotFound = ScenarioNotFound
        SomeFiguresReturnedErrors = SomeFiguresWrong
        QuantitiesAppliedButNotAll = AppliedButNotAll
        QuantitiesAppliedSuccessfully = OK
        Success = OK
        NoScenarioInClipboard = NoScenarioAvailable
        ErrorsFound = SomeFiguresWrong
        PartiallyApplied = AppliedButNotAll
    End Enum
End Namespace
