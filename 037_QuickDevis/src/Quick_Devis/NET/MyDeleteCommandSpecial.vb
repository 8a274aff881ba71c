' Delete command that, for whole-column ranges, unmerges the header first and afterwards refills
' the column tables and headers through ISpecialCommands.
Namespace Quick_Devis.NET
Public Class MyDeleteCommandSpecial
    Inherits MelneRia.MyDeleteCommand
    Private ISpecial As ISpecialCommands

#Region " Public "
    Public Sub New(ByVal range As SpreadsheetGear.IRange, ISpecial As ISpecialCommands)
        MyBase.New(range)
        Me.ISpecial = ISpecial

    End Sub
#End Region

#Region " Protected "
    Protected Overrides Function Execute() As Boolean
        ' Unmerging runs before the base delete and is not undone if that delete fails. In that
        ' case the tables and headers are not refilled.
        If (Me.Range.IsEntireColumns) Then
            ISpecial.UnMergeHeader()
        End If
        If (MyBase.Execute()) Then
            If (Me.Range.IsEntireColumns) Then
                ' note that for now reinitialization of hidden state 
                ' is necessary to redraw the table borders correctly
                ISpecial.FillColumnTables()
                ISpecial.FillColumnHeaders()
            End If
            Return True
        Else
            Return False
        End If
    End Function
#End Region


End Class
End Namespace
