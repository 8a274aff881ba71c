' Font command, driven by a tag and a checked flag, that reformats all total rows through
' ISpecialCommands after the base command succeeds.
Imports SpreadsheetGear
Imports System.Windows.Forms
Imports SpreadsheetGear.Commands
Imports SpreadsheetGear.Win32

Namespace Quick_Devis.NET
Public Class MyFontCommandSpecial
    Inherits MelneRia.MyFontCommand
    Private ISpecial As ISpecialCommands

#Region " Public "
    Public Sub New(ByVal range As IRange, ByVal tag As String, ByVal [checked] As Boolean, ISpecial As ISpecialCommands)
        MyBase.New(range, tag, [checked])
        Me.ISpecial = ISpecial
    End Sub
#End Region

#Region " Protected "
    Protected Overrides Function Execute() As Boolean
        ' On failure no total rows are reformatted and False is returned.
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
