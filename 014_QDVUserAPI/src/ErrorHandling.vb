' Keeps one shared error message and error number, and records only the first error posted until
' the message is cleared. PostError looks up a message template by number, fills in as many
' placeholders as the template holds from the caller's parameters, and stores the result through
' SetGlobalErrorMessageIfEmpty. Callers should call EmptyGlobalErrorMessage before starting an
' operation, or an older pending message will hide the new one. Silent messages are passed through
' to QDAPI.Common.
Imports System.CodeDom.Compiler
Imports LorsaTro.Common


Public Class ErrorHandling

    Private abc As String

    Public Sub New()

        abc = "sdzldzasdsqkdmlsqkdsmqldksqlmdksqdlkmsqldmsqlkmsdqds"


    End Sub
    Public Shared Sub EmptyGlobalErrorMessage()

        ' Only the message is reset; the number keeps its old value until the next recorded error
        ' overwrites it.
        _GlobalErrorMessage = ""

    End Sub

    Public Shared ReadOnly Property ReturnGlobalErrorMessage() As String
        Get
            Return _GlobalErrorMessage
        End Get
    End Property

    Public Shared ReadOnly Property ReturnGlobalErrorNumber() As Integer
        Get
            Return _GlobalErrorNumber
        End Get
    End Property

    Public Shared ReadOnly Property GetGlobalErrorMessage() As String
        Get
            Return _GlobalErrorMessage
        End Get
    End Property
    Public Shared ReadOnly Property GetGlobalErrorNumber() As Integer
        Get
            Return _GlobalErrorNumber
        End Get
    End Property
    Friend Shared Sub SetGlobalErrorMessageIfEmpty(ByVal CallingFunctionName As String, ByVal Message As String, Optional ByVal ErrorNumber As Integer = -1)
        ' Later errors are ignored while a message is pending, so the stored text always describes
        ' the earliest failure since the last reset; the number defaults to -1 when the caller
        ' gives none.
        If _GlobalErrorMessage = "" Then
            _GlobalErrorMessage = My.Resources.ErrorIn & " " & CallingFunctionName & vbCrLf & Message
            _GlobalErrorNumber = ErrorNumber
        End If
    End Sub
    Friend Shared Function GetSilentMessageStack() As String()
        Return QDAPI.Common.GetSilentMessageStack()
    End Function

    Friend Shared Sub EmptySilentMessageStack()
        QDAPI.Common.EmptySilentMessageStack()
    End Sub

    Private Shared _GlobalErrorMessage As String = ""
    Private Shared _GlobalErrorNumber As Integer = 0


    Friend Shared Function PostError(ByVal CallingFunctionName As String, ByVal ErrorNumber As Integer, Optional ByVal Param1 As String = "", Optional ByVal Param2 As String = "", Optional ByVal Param3 As String = "", Optional Param4 As String = "", Optional Param5 As String = "") As String

        Dim strTemplate As String
        strTemplate = GetErrorMessageFromNumber(ErrorNumber)
        Dim NbOfParam = 0


        ' Placeholders are counted in order, and counting stops at the first missing index: a
        ' template with {0} and {1} gives 2, while a template with only {1} gives 0.
        If strTemplate.Contains("{0}") Then
            NbOfParam = 1
            If strTemplate.Contains("{1}") Then
                NbOfParam = 2
                If strTemplate.Contains("{2}") Then
                    NbOfParam = 3
                    If strTemplate.Contains("{3}") Then
                        NbOfParam = 4
                        If strTemplate.Contains("{4}") Then
                            NbOfParam = 5
                        End If
                    End If
                End If
            End If
        End If

        Dim strMsg As String = strTemplate


        ' With a count of 0 the template is returned unformatted, so its braces are never parsed.
        ' Example: 20009 with Param1 "G7" gives "Identifier: G7 doesn't match any existing
        ' group!".
        Select Case NbOfParam
            Case 1
                strMsg = String.Format(strTemplate, Param1)
            Case 2
                strMsg = String.Format(strTemplate, Param1, Param2)
            Case 3
                strMsg = String.Format(strTemplate, Param1, Param2, Param3)
            Case 4
                strMsg = String.Format(strTemplate, Param1, Param2, Param3, Param4)
            Case 5
                strMsg = String.Format(strTemplate, Param1, Param2, Param3, Param4, Param5)
        End Select

        ' The message is returned whether or not it was recorded, so callers can log or throw it
        ' directly.
        SetGlobalErrorMessageIfEmpty(CallingFunctionName, strMsg, ErrorNumber)

        Return strMsg

    End Function

    Private Shared Function GetErrorMessageFromNumber(ByVal ErrorNumber As Integer) As String

        ' Unknown numbers fall back to a generic text, so PostError always receives a non-null
        ' template.
        Select Case ErrorNumber
            Case 1
                Return "Error 3"
            Case 2
                Return "Error 3"
            Case 3
                Return "Error 3"
            Case 20004
                Return "Must be called from an open estimate!"
            Case 20005
                Return "Cannot write to Gantt in this context!"
            Case 20009
                Return "Identifier: {0} doesn't match any existing group!"
            Case 10
                Return "Cannot get fields values from the minute row: {0} at HexID: {1}!"
            Case 11
                Return "Must pass one field mnemonic at least!"
            Case Else
                Return "Undetermined error!"
        End Select

    End Function
End Class
