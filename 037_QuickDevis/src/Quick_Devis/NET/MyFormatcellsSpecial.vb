' Format cells command that, after the base command applies the given FormatCellsData
' successfully, runs ISpecialCommands.FormatCellsSpecial for follow-up formatting.
Imports SpreadsheetGear
Imports System.Windows.Forms
Imports SpreadsheetGear.Commands
Imports SpreadsheetGear.Win32

Namespace Quick_Devis.NET
Public Class MyFormatcellsSpecial
    Inherits MelneRia.MyFormatcells
    Private ISpecial As ISpecialCommands

#Region " Public "
    Public Sub New(ByVal range As IRange, formatCellsData As MelneRia.FormatCellsData, ISpecial As ISpecialCommands)
        MyBase.New(range, formatCellsData)
        Me.ISpecial = ISpecial
    End Sub
#End Region

#Region " Protected "
    Protected Overrides Function Execute() As Boolean
        ' The follow-up formatting runs only after a successful base format.
        If MyBase.Execute() Then
            ISpecial.FormatCellsSpecial()
            Return True
        Else
            Return False
        End If
    End Function
#End Region

End Class
End Namespace
