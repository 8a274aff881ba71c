' Shows compiler errors as text lines in a dialog, one line per error. Setting CompilerErrors
' redraws the list at once and the form's Load redraws it again. A FilePrefix set before either
' redraw is removed from the front of each error's file name.
Imports System.CodeDom.Compiler
Imports QDAPI

Public Class CompileErrorsListDlg
    Private _CompilerErrors As New CodeDom.Compiler.CompilerErrorCollection

    Private _FilePrefix As String = Nothing

    Public Property CompilerErrors() As System.CodeDom.Compiler.CompilerErrorCollection
        Get
            Return _CompilerErrors
        End Get
        Set(value As System.CodeDom.Compiler.CompilerErrorCollection)
            _CompilerErrors = value
            ' Redraws at once; Load draws again, so a FilePrefix set after the errors still
            ' applies once the form loads.
            ShowErrors()
        End Set
    End Property

    Public Property FilePrefix() As String
        Get
            Return _FilePrefix
        End Get
        Set(value As String)
            _FilePrefix = value
        End Set
    End Property

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CompileErrorsListDlg_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ShowErrors()
        Catch ex As Exception

        End Try
    End Sub

    Public Sub ShowErrors()
        ' Cleared first so each call rebuilds the whole list instead of appending to an earlier
        ' one.
        TextBox1.Text = ""
        If CompilerErrors IsNot Nothing Then
            For Each cError As System.CodeDom.Compiler.CompilerError In CompilerErrors
                TextBox1.AppendText(GetFormattedError(cError) & vbCrLf)
            Next
        End If
    End Sub

    Private Function GetFormattedError(err As System.CodeDom.Compiler.CompilerError) As String
        'use minified filenames if provided

        Dim fname As String = IO.Path.GetFileName(err.FileName)
        ' For example, with prefix "QDVtemp_" and FileName "C:\t\QDVtemp_Main.vb", GetFileName
        ' gives "QDVtemp_Main.vb" and the shown name becomes "Main.vb"; the StartsWith match is
        ' case-sensitive.
        If Not String.IsNullOrEmpty(FilePrefix) AndAlso fname.StartsWith(FilePrefix) Then
            fname = fname.Substring(FilePrefix.Length)
        End If
        ' Produces lines such as "BC30451: 'x' is not declared. Main.vb [12, 5]".
        Return $"{err.ErrorNumber}: {err.ErrorText} {fname} [{err.Line}, {err.Column}]"
    End Function

End Class
