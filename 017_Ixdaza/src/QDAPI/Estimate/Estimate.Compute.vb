Imports System.Data
Imports System.Data.SQLite

Namespace QDAPI

    Partial Public Class Estimate

#Region "What must be calculated again"

        ' A row of the minutes whose data changed has DataIsWrong (costs) and SellingDataIsWrong
        ' (selling prices) set; the calculation clears them. The flags below tell the windows what
        ' must be read again after a calculation.

        Private _MightNeedRecalc As Boolean

        ''' <summary>Set when the rows of the minutes must be calculated again (costs).</summary>
        Public Property MustRecalcDetailRows As Boolean
        ''' <summary>Set when the selling prices of the rows of the minutes must be calculated again.</summary>
        Public Property MustRecalcDetailRowsSelling As Boolean
        ''' <summary>Set when the rows of the BoQ must be calculated again.</summary>
        Public Property MustRecalcBoQRows As Boolean
        ''' <summary>Set when the report must be calculated again.</summary>
        Public Property MustRecalcReport As Boolean
        ''' <summary>Set when the report must be painted again.</summary>
        Public Property MustRepaintReport As Boolean
        ''' <summary>Set when the costs must be written into the overhead sheets again.</summary>
        Public Property MustReloadOverheadCosts As Boolean
        ''' <summary>Set when the selling prices must be written into the overhead sheets again.</summary>
        Public Property MustReloadOverheadSelling As Boolean
        ''' <summary>Set when the sheets of cash data must be filled again.</summary>
        Public Property MustReFreshCashDataSheets As Boolean
        ''' <summary>Set when the sheet PLANNER must be filled again.</summary>
        Public Property MustReFreshPlannerSheet As Boolean
        ''' <summary>Set when the details of the time frames must be filled again.</summary>
        Public Property MustRefreshTimeFrameDetails As Boolean
        ''' <summary>Set when the Gantt planner must be drawn again.</summary>
        Public Property MustReFreshGantt As Boolean
        ''' <summary>Set when the customer BoQ must be built again.</summary>
        Public Property MustReFreshCustomerBoQ As Boolean

        ''' <summary>True when the cash data must be filled again (costs changed or the cash sheets are out of date).</summary>
        Public ReadOnly Property MustRefreshCash As Boolean
            Get
                Return MustReFreshCashDataSheets OrElse MustReFreshPlannerSheet OrElse MustRefreshTimeFrameDetails OrElse GetMustRecalcCosts()
            End Get
        End Property

        ''' <summary>Tells that something the calculation uses changed (the overhead, a rate...): everything is calculated again.</summary>
        Public Sub SetMightNeedRecalc()
            _MightNeedRecalc = True
            MustRecalcDetailRows = True
            MustRecalcDetailRowsSelling = True
            MustRecalcBoQRows = True
            MustRecalcReport = True
            MustReloadOverheadCosts = True
            MustReloadOverheadSelling = True
            MustReFreshCashDataSheets = True
        End Sub

        ''' <summary>True when costs are not up to date: a row of the minutes or of the BoQ is flagged, or something the calculation uses changed.</summary>
        Public Function GetMustRecalcCosts() As Boolean
            If _MightNeedRecalc Then Return True
            If EstimateConnection Is Nothing Then Return False
            Return CLng(Scalar("SELECT COUNT(*) FROM Minutes WHERE ProgressStatementItBelongs = @Version AND DataIsWrong <> 0", P("@Version", ProgressStatement))) > 0 OrElse
                   CLng(Scalar("SELECT COUNT(*) FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BOQDataIsWrong <> 0", P("@Version", ProgressStatement))) > 0
        End Function

        ''' <summary>True when selling prices are not up to date.</summary>
        Public Function GetMustRecalcSellingPrices() As Boolean
            If _MightNeedRecalc OrElse GetMustRecalcCosts() Then Return True
            Return CLng(Scalar("SELECT COUNT(*) FROM Minutes WHERE ProgressStatementItBelongs = @Version AND SellingDataIsWrong <> 0", P("@Version", ProgressStatement))) > 0 OrElse
                   CLng(Scalar("SELECT COUNT(*) FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BOQSellingDataIsWrong <> 0", P("@Version", ProgressStatement))) > 0
        End Function

        ''' <summary>True when the costs might not be up to date (a calculation is advised before reading them).</summary>
        Public Function GetMightNeedRecalcCosts() As Boolean
            Return GetMustRecalcCosts()
        End Function

        ''' <summary>True when the selling prices might not be up to date.</summary>
        Public Function GetMightNeedRecalcSellingPrices() As Boolean
            Return GetMustRecalcSellingPrices()
        End Function

        ''' <summary>Flags rows of the minutes for calculation (costs and selling prices); Condition is on the table Minutes.</summary>
        Friend Sub FlagMinuteRows(condition As String, ParamArray params As SQLiteParameter())
            ExecSql("UPDATE Minutes SET DataIsWrong = 1, SellingDataIsWrong = 1 WHERE " & condition, params)
        End Sub

        ''' <summary>Flags a task (its header row and the items of the WBS using its minute) for calculation.</summary>
        Friend Sub FlagTaskForRecalc(taskIndex As String)
            ExecSql("UPDATE Minutes SET DataIsWrong = 1, SellingDataIsWrong = 1 WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber = 0",
                    P("@Version", ProgressStatement), P("@Task", taskIndex))
            ExecSql("UPDATE BoQ SET BOQDataIsWrong = 1, BOQSellingDataIsWrong = 1 WHERE ProgressStatementItBelongs = @Version AND BoQLinkedToParent = @Task",
                    P("@Version", ProgressStatement), P("@Task", taskIndex))
            MustRecalcBoQRows = True
            MustRecalcReport = True
            MustReloadOverheadCosts = True
            MustReloadOverheadSelling = True
        End Sub

#End Region

    End Class

End Namespace
