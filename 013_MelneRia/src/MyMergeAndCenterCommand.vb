' Command that hands the whole wrapped range to CommonUtility.SafeMergeRange, then centres it
' horizontally. MyCenterAcrossCommand differs in passing one row at a time.
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing.Color
Imports LorsaTro.Common
Public Class MyMergeAndCenterCommand
    Inherits MyCommandRange

    Public Sub New(ByVal range As IRange)
        MyBase.New(range)
    End Sub

#Region "SpreadsheetGear Command"

    Public Overrides ReadOnly Property UndoText As String
        Get
            Return My.Resources.Undo_MergeAndCenter
        End Get
    End Property

    Protected Overrides ReadOnly Property UndoFlags As Commands.CommandRangeUndoFlags
        Get
            Return Commands.CommandRangeUndoFlags.Recalc Or Commands.CommandRangeUndoFlags.Values Or CType(8, Commands.CommandRangeUndoFlags)
        End Get
    End Property

    Protected Overrides Function Execute() As Boolean

        CommonUtility.SafeMergeRange(rng)
        ' Centring is set after the merge call and applies to the whole range.
        rng.HorizontalAlignment = HAlign.Center

        Return True
    End Function

#End Region
End Class
