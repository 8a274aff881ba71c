' Insert command built on the merged-cells insert base. After a successful whole-column insert it
' passes the range and column identifier to ISpecialCommands.InsertColumnsSpecial.
Namespace Quick_Devis.NET
Public Class MyInsertCommandSpecialMergedCells
    Inherits MelneRia.MyInsertCommandMergedCells
    Private ISpecial As ISpecialCommands
    Private ColumnId As String

#Region " Public "

    Public Sub New(ByVal range As SpreadsheetGear.IRange, ByVal ColumnID As String, ISpecial As ISpecialCommands)
        MyBase.New(range)
        Me.ISpecial = ISpecial
        Me.ColumnId = ColumnID

    End Sub

#End Region

#Region " Protected "
    Protected Overrides Function Execute() As Boolean
        If (MyBase.Execute()) Then
            ' Non-column inserts return True without calling the host.
            If (Me.Range.IsEntireColumns) Then
                ' note that for now reinitialization of hidden state 
                ' is necessary to redraw the table borders correctly
                ISpecial.InsertColumnsSpecial(Me.Range, ColumnId)

            End If
            Return True
        Else
            Return False
        End If
    End Function
#End Region
End Class
End Namespace
