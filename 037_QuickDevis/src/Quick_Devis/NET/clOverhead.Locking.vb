' Reports whether the active selection can be edited, treating sheets that IsUserSheet rejects as
' always editable by unprotecting them first.
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports SpreadsheetGear
Imports LorsaTro.Data
Imports System.Security.Cryptography

Namespace Quick_Devis.NET
Partial Public Class clOverhead

    Public Function IsLocked() As Boolean
        ' A selection mixing locked and unlocked cells has LockedDefined False, so it counts as
        ' locked.
        If wbView.ActiveWorksheet.ProtectContents And (wbView.RangeSelection.LockedDefined = False OrElse wbView.RangeSelection.Locked) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function UnprotectedIfNativeSheet() As Boolean
        If IsUserSheet(wbView.ActiveWorksheet) Then
            Return Not (IsLocked())
        Else
            ' Non-user sheets are unprotected here, so the caller always gets True for them.
            UnprotectSheet()
            Return True
        End If
    End Function

End Class
End Namespace
