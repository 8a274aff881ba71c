Namespace QDAPI

    ''' <summary>
    ''' An error of the API, with its number. An error may wrap another one (InnerException);
    ''' ContainsErrorNumber looks through the whole chain.
    ''' </summary>
    Public Class QDAPIException
        Inherits Exception

        Public ReadOnly Property ErrorNumber As Integer
        ''' <summary>Where the error occurred, when it concerns a row of the minutes.</summary>
        Public Property TaskIndex As String = ""
        Public Property LineNumber As Integer = -1
        Public Property RowID As Long = -1

        Public Sub New(ByVal ErrorNumber As Integer)
            Me.New(ErrorNumber, "Error " & ErrorNumber & " of the API.")
        End Sub

        Public Sub New(ByVal ErrorNumber As Integer, ByVal Message As String)
            MyBase.New(Message)
            Me.ErrorNumber = ErrorNumber
        End Sub

        Public Sub New(ByVal ErrorNumber As Integer, ByVal InnerException As Exception)
            MyBase.New("Error " & ErrorNumber & " of the API: " & If(InnerException Is Nothing, "", InnerException.Message), InnerException)
            Me.ErrorNumber = ErrorNumber
        End Sub

        Public Sub New(ByVal ErrorNumber As Integer, ByVal Message As String, ByVal InnerException As Exception)
            MyBase.New(Message, InnerException)
            Me.ErrorNumber = ErrorNumber
        End Sub

        Public Function ContainsErrorNumber(ByVal Number As Integer) As Boolean
            Dim ex As Exception = Me
            While ex IsNot Nothing
                If TypeOf ex Is QDAPIException AndAlso DirectCast(ex, QDAPIException).ErrorNumber = Number Then Return True
                ex = ex.InnerException
            End While
            Return False
        End Function
    End Class

    Public Class clScenarios
        Public Class scenarioInfo
        End Class
    End Class

    Public Class Scenarios
        Public Class ScenarioInfo
        End Class
    End Class

    Public Class NumberingRules
    End Class

    Public Class clNomenAPI
        Public Enum ModeIds
            OnlyRows
        End Enum
        Public Enum Filter1IDs
            Departement
        End Enum
        Public Class NomenSettings
        End Class
    End Class

    Public Class clReadCurves
        Public Enum TypeOfRepartitionCurve
            Linear
            GraphicCurve
            MonthlyPercentRepartitionCurve
            PointsCurve
            RelativePercentCurve
            PeaksCurve
            paints = 6
            pics = 7
            percentages = 8
        End Enum
        Public Class CurveDefinition
        End Class
    End Class

    Public Class clReportSettings
        Public Enum ReportTypes
            NotDefined
            WBS
            Minutes
            Nomenclatures
            Overhead
            Pivot
            CallOffContract
        End Enum
    End Class

    Public Class TinyCurve
    End Class

    Public Class clInsertSet
    End Class

    Public Class clGemBoxForSets
    End Class

    Public Class SetPlannerCols
        Public Enum WordShape
            Full
            [Short]
            Number
        End Enum
        Public Enum Period
            [None]
            Day
            Week
            Month
            Quater
            Year
            Decade
        End Enum
    End Class

    Public Class EstimateDTO
    End Class

    Public Module ApiConstants
        Public Const SlaveID_Column As Integer = 3
    End Module

End Namespace

Namespace QDAPI.UiServices
    Public Class MergeEstimate
    End Class
End Namespace
