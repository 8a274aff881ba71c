' Dialog that shows the given profile strings with the first preselected, accepts a choice by
' double-click or OK, and exposes it in ReturnedProfile, which stays empty after Cancel or a
' rejected choice.
Imports System.Windows.Forms

Namespace Quick_Devis.NET
Public Class frmSelectCustomProfile

    Public ReturnedProfile As String = ""
    Public Sub New(ListOfItems As List(Of String))

        ' Cet appel est requis par le concepteur.
        InitializeComponent()
        ListBox1.Items.Clear()
        For Each item In ListOfItems
            ListBox1.Items.Add(item)
        Next
        ListBox1.SelectedIndex = 0
    End Sub

    Private Sub frmSelectCustomProfile_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles ListBox1.MouseDoubleClick
        Validation()
    End Sub

    Private Sub Validation()
        Dim selProfile As String = ""
        Try
            ' With no selection the exception is swallowed and selProfile stays empty, so the
            ' length test fails and only a beep results.
            selProfile = ListBox1.SelectedItem.ToString
        Catch
        End Try

        If Len(selProfile) > 500 Then
            ' Mid starts at Len-100 and runs to the end, keeping the last 101 characters: a
            ' 600-character item yields characters 500 to 600.
            ReturnedProfile = Mid(selProfile, Len(selProfile) - 100).Trim
            Me.Close()
        Else
            Beep()
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Validation()
    End Sub

End Class
End Namespace
