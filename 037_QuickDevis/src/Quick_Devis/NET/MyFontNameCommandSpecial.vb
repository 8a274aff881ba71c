' Font name command that reformats all total rows through ISpecialCommands after the base command
' applies the font name successfully.
Namespace Quick_Devis.NET
Public Class MyFontNameCommandSpecial
    Inherits MelneRia.MyFontNameCommand
    Private ISpecial As ISpecialCommands
 
#Region " Public "
    Public Sub New(ByVal range As SpreadsheetGear.IRange, ByVal FontName As String, ISpecial As ISpecialCommands)
        MyBase.New(range, FontName)
        Me.ISpecial = ISpecial
    End Sub
#End Region

#Region " Protected "
    Protected Overrides Function Execute() As Boolean
        ' A False result from the base skips the reformat.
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
