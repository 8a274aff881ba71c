' Insert command that, after a successful base insert over whole columns, hands the inserted range
' and a column identifier to ISpecialCommands for column-specific setup.
Imports SpreadsheetGear

Imports System.Windows.Forms
Imports SpreadsheetGear.Commands
Imports SpreadsheetGear.Win32

Namespace Quick_Devis.NET
Public Class MyInsertCommandSpecial
    Inherits MelneRia.MyInsertCommand
    Private ISpecial As ISpecialCommands
    ''' <summary>
    ''' Forwarded to InsertColumnsSpecial. It is not used when the inserted range is not made of
    ''' entire columns.
    ''' </summary>
    Private ColumnId As String

#Region " Public "
    Public Sub New(ByVal range As IRange, ByVal ColumnID As String, ISpecial As ISpecialCommands)
        MyBase.new(range)
        Me.ISpecial = ISpecial
        Me.ColumnId = ColumnID
    End Sub
#End Region

#Region " Protected "

    Protected Overrides Function Execute() As Boolean
        If (MyBase.Execute()) Then
            ' Row or partial-range inserts skip the extra setup and still return True.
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
