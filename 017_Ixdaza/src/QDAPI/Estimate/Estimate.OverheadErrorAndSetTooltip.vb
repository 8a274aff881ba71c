Namespace QDAPI

    Partial Public Class Estimate

        ' Further fields of nested classes declared in Estimate.Types.vb.

        ''' <summary>The amounts an error of the overhead tells (038 EstimateCalculation.Compute.vb:185-207).</summary>
        Partial Public Class OverheadErrorData
            ''' <summary>The quantity that could not be loaded (Error_Loading_Calculated_Quantity...).</summary>
            Public Quantity As Double
            ''' <summary>The selling price per unit computed (Price_Per_Unit_Differs_From_Calculated_Price_Per_Unit).</summary>
            Public CalculatedSellingPrice As Double
            ''' <summary>The compensation the difference calls for.</summary>
            Public Compensation As Double
        End Class

        ''' <summary>What the tooltip of a row of a set shows (037 frmEstimate.MinutesTooltipAndCursorMoves.vb), filled by GetCurrentSetInfo.</summary>
        Partial Public Class SpecialinfoOnSetForTooltip
            ''' <summary>The throughput of the row (field THROUGHPUT_PACE) as text; "1" when it has none.</summary>
            Public currentRowThroughPut As String = "1"
            ''' <summary>The unit of the throughput of the row (field UNITSOFTHROUGHPUT), e.g. "m2/h".</summary>
            Public currentRowUnitOfThroughput As String = ""
            ''' <summary>The lines of the headers of the sets holding the row (and the row when it heads a set).</summary>
            Public rowNumbersMatchingHeadings As New List(Of Integer)
        End Class

    End Class

End Namespace
