' Autofit row height command that, once the base command succeeds, hides rows 1 to 10 of the
' worksheet. It then asks ISpecialCommands to adapt spacing and reset calculation options.
Imports SpreadsheetGear
Imports System.Windows.Forms
Imports SpreadsheetGear.Commands
Imports SpreadsheetGear.Win32

Namespace Quick_Devis.NET
Public Class MyAutofitRowHeightCommandSpecial
    Inherits MelneRia.MyAutofitRowHeightCommand
    Private ISpecial As ISpecialCommands

#Region " Public "
    Public Sub New(ByVal range As IRange, ISpecial As ISpecialCommands)
        ' Widens the range to whole rows before the base command sees it.
        MyBase.New(range.EntireRow)
        Me.ISpecial = ISpecial
    End Sub
#End Region

#Region " Protected "
    Protected Overrides Function Execute() As Boolean
        If (MyBase.Execute()) Then
            rng.Worksheet.Cells("1:10").EntireRow.Hidden = True

            ISpecial.AdaptSpacing()
            ISpecial.SetCalculationOptions(-1)
            Return True
        Else
            Return False
        End If
    End Function
#End Region
End Class
End Namespace
