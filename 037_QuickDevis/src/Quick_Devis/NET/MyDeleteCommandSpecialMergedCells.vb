' Delete command built on the merged-cells delete base. For whole-column ranges it unmerges the
' header beforehand and, after a successful delete, refills the column tables and headers through
' ISpecialCommands.
Imports System.Windows.Forms
Imports SpreadsheetGear.Commands
Imports SpreadsheetGear.Win32

Namespace Quick_Devis.NET
Public Class MyDeleteCommandSpecialMergedCells
    Inherits MelneRia.MyDeleteCommandMergedCells
    Private ISpecial As ISpecialCommands

#Region " Public "
    Public Sub New(ByVal range As SpreadsheetGear.IRange, ISpecial As ISpecialCommands)
        MyBase.New(range)
        Me.ISpecial = ISpecial

    End Sub
#End Region

#Region " Protected "
    Protected Overrides Function Execute() As Boolean
        ' The header is unmerged even when the base delete later returns False.
        If (Me.Range.IsEntireColumns) Then
            ISpecial.UnMergeHeader()
        End If
        ' A False result skips the refill and is passed straight back to the caller.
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
