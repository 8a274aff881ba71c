' Row height command that, after the base command sets the height, hides rows 1 to 10 of the
' worksheet. It then asks ISpecialCommands to adapt spacing and reset calculation options.
Imports SpreadsheetGear

Imports System.Windows.Forms
Imports SpreadsheetGear.Commands
Imports SpreadsheetGear.Win32

Imports Quick_Devis.NET
Imports MelneRia

Namespace Quick_Devis.NET
Public Class MyRowHeightCommandSpecial
    Inherits MelneRia.MyRowHeightCommand
    Private ISpecial As ISpecialCommands

#Region " Public "
    Public Sub New(ByVal range As IRange, ByVal height As Double, ISpecial As ISpecialCommands)
        ' The height is applied to entire rows. For example, a range B5:C6 sets the height of rows
        ' 5 and 6.
        MyBase.New(range.EntireRow, height)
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
