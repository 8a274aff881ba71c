Imports SpreadsheetGear

Namespace Quick_Devis.NET
Partial Public Class clMinutes

    ''' <summary>
    ''' The horizontal alignment of the selected columns of the minutes, kept in their definitions.
    ''' </summary>
    Friend Sub ColumnJustify(HorAlign As HAlign)
        If RangeType(Nothing) <> TypeOfRange.Columns OrElse Not GetColumnProfile.Formatting Then Exit Sub
        Me.frmEstimate.UnprotectBOQ()
        Try
            Me.clUndo.BeginTransaction("", Nothing, False)
            For Each rng As IRange In wbView.RangeSelection.Areas
                For i As Integer = rng.Column To rng.Column + rng.ColumnCount - 1
                    If Not VarInfoOnPosition.ContainsKey(i) Then Continue For
                    Dim clCD As QDAPI.ColumnDefiner = VarColsMinutes(VarInfoOnPosition(i).ColumnID)
                    clCD.HAlign = HorAlign
                    estimate.SetColumnDefinition(QDAPI.Estimate.View.View_Minutes, clCD, False, True, "", True)
                Next
            Next
            Me.clUndo.CommitTransaction(Nothing)
        Catch ex As Exception
            Me.clUndo.RollBackTransaction()
            MyError(ex, True)
        Finally
            Me.frmEstimate.ProtectBOQ()
        End Try
        RepaintView(True)
    End Sub

    ''' <summary>
    ''' Stores the definition of a column of the minutes (its width, as ColumnsWidthStore gives it
    ''' back); the view the caller names is that of the minutes.
    ''' </summary>
    Private Sub SetColDefinition(View As QDAPI.Estimate.View, ColumnsDefinition As QDAPI.ColumnDefiner, RecreateView As Boolean)
        estimate.SetColumnDefinition(QDAPI.Estimate.View.View_Minutes, ColumnsDefinition, RecreateView, True, "", True)
    End Sub

End Class
End Namespace
