' Font colour command that reformats all total rows through ISpecialCommands after the base
' command applies the colour successfully.
Imports SpreadsheetGear
Imports SpreadsheetGear.Commands
Imports SpreadsheetGear.Win32

Namespace Quick_Devis.NET
Public Class MyForecolorCommandSpecial
    Inherits MelneRia.MyForecolorCommand
    Private ISpecial As ISpecialCommands

#Region " Public "
    Public Sub New(ByVal range As IRange, ByVal color As System.Drawing.Color, ISpecial As ISpecialCommands)
        MyBase.New(range, color)
        Me.ISpecial = ISpecial

    End Sub
#End Region

#Region " Protected "

    Protected Overrides Function Execute() As Boolean
        ' When the base command fails, total rows are left untouched.
        If (MyBase.Execute()) Then
            ISpecial.FormatAllTotalRows()
            Return True
        Else
            Return False
        End If
    End Function
#End Region
End Class
End Namespace
