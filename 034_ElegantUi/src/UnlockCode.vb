' Shows a random challenge number and sets the public Unlock flag only when the typed reply equals
' that number transformed digit by digit. The Load handler stores the expected reply that the OK
' button handler compares against.
Option Strict On
Option Explicit On


Public Class UnlockCode

    Dim ExpectedVal As Integer = 0
    Public Unlock As Boolean = False
    ''' <summary>
    ''' A non-empty Comment is shown in the form and also switches the window title to the resource
    ''' text.
    ''' </summary>
    Public Sub New(Optional ByVal Comment As String = "")

      ' Cet appel est requis par le concepteur.
        InitializeComponent()

        If Comment <> "" Then
            txtComment.Text = Comment
            Text = My.Resources.UnblockCode
        End If

    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        Close()
    End Sub

    ''' <summary>
    ''' An entry that does not convert to Integer shows an error and disposes the form with Unlock
    ''' still False; a wrong number leaves the dialog open for another try.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        Dim strVal As String
        Dim intval As Integer = 0
        strVal = TextBox1.Text.Trim

        Try
            intval = CInt(strVal)
        Catch
            QDAPI.Common.MsgBox(My.Resources.WrongAnswer, MsgBoxStyle.Critical, "", CType(0, MsgBoxResult))
            Dispose()
            Exit Sub
        End Try

        If ExpectedVal = intval Then
            Unlock = True
            Close()
        End If
    End Sub

    Private Sub UnlockCode_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim intVal As Integer

        Randomize(Date.Now.Second)
        intVal = CInt(Rnd() * 145887)
        Label2.Text = Format(intVal, "0")
        ExpectedVal = CalcExpectedVal(intVal)

        TextBox1.Focus()
    End Sub

    Private Function CalcExpectedVal(ByVal ValPassed As Integer) As Integer
        Dim Incr As Integer
        Dim strVal As String
        Dim NewString As String

        strVal = Trim(Format(ValPassed, "0"))
        NewString = ""

        ' Each digit is raised by one, with 9 wrapping to 0, and prepended, so the order reverses:
        ' 1203 gives 4132, and 19 gives "02", which CInt reads as 2.
        For Incr = 1 To Len(strVal)
            Select Case CStr(Mid(Trim(strVal), Incr, 1))
                Case "0" : NewString = "1" & NewString
                Case "1" : NewString = "2" & NewString
                Case "2" : NewString = "3" & NewString
                Case "3" : NewString = "4" & NewString
                Case "4" : NewString = "5" & NewString
                Case "5" : NewString = "6" & NewString
                Case "6" : NewString = "7" & NewString
                Case "7" : NewString = "8" & NewString
                Case "8" : NewString = "9" & NewString
                Case "9" : NewString = "0" & NewString
            End Select
        Next Incr

        CalcExpectedVal = CInt(NewString)
    End Function

End Class
