' Command that hands the wrapped range to CommonUtility.SafeUnMergeRange. It asks for the same
' undo flag set as the merge commands, including the raw value 8.
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing.Color
Imports LorsaTro.Common
Public Class MyUnMergeCommand
    Inherits MyCommandRange

    Public Sub New(ByVal range As IRange)
        MyBase.New(range)
    End Sub

#Region "SpreadsheetGear Command"

    Public Overrides ReadOnly Property UndoText As String
        Get
            Return My.Resources.Undo_Unmerge
        End Get
    End Property

    Protected Overrides ReadOnly Property UndoFlags As Commands.CommandRangeUndoFlags
        Get
            Return Commands.CommandRangeUndoFlags.Recalc Or Commands.CommandRangeUndoFlags.Values Or CType(8, Commands.CommandRangeUndoFlags)
        End Get
    End Property

    Protected Overrides Function Execute() As Boolean
        ' Execute always reports success; it does not check what SafeUnMergeRange did.
        CommonUtility.SafeUnMergeRange(rng)
        Return True
    End Function

#End Region

End Class
