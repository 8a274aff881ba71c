Namespace Global.Ixdaza.CommonApi

    ''' <summary>
    ''' Definition of a set of fields of the minutes (plain fields, macro fields or a time frame).
    ''' The time frame members have meaning only when SortOfSetOfField is a time frame.
    ''' </summary>
    Public Class SetOfFieldsInformation

        Public Property Mnemonic As String

        Public Property DescriptionShort As String

        Public Property DescriptionLong As String

        Public Property SortOfSetOfField As SetOfFieldType

        Public Property MainPeriod As TimeFramePeriodType

        Public Property SubPeriod As TimeFramePeriodType

        Public Property StartingDate As Date

        Public Property NumberOfPeriods As Integer

        Public Property TimeFrameFollowsPlanner As Boolean

        Public Property StartDateFollowsPlanner As Boolean

        Public Property IsPartOfCost As Boolean

        Public Property TypeOfTimeFrame As TypeOfTimeFrameField

        Public Property UseCurves As Boolean

        Public Property DefaultCurve As String

        Public Property TimeFrameHeaderFormat As TimeFrameHeaderFormat

    End Class

End Namespace
