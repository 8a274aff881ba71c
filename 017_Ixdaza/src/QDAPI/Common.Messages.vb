Namespace QDAPI

    Partial Public Class Common

        Private Shared ReadOnly _SilentMessages As New List(Of String)

        ''' <summary>
        ''' A message box of the program. While MustBeSilent is set nothing is shown: the message is
        ''' pushed on the silent message stack and DefaultResponse is returned.
        ''' </summary>
        Public Shared Function MsgBox(ByVal Prompt As Object, Optional ByVal Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly,
                                      Optional ByVal Title As Object = Nothing, Optional ByVal DefaultResponse As MsgBoxResult = MsgBoxResult.Ok) As MsgBoxResult
            Dim text As String = If(Prompt Is Nothing, "", CStr(Prompt))
            If MustBeSilent Then
                SyncLock _SilentMessages
                    _SilentMessages.Add(text)
                End SyncLock
                Return DefaultResponse
            End If
            If Title Is Nothing OrElse CStr(Title) = "" Then
                Return Interaction.MsgBox(text, Buttons)
            End If
            Return Interaction.MsgBox(text, Buttons, Title)
        End Function

        ''' <summary>The message box used by the calculation and the API (same rules as MsgBox).</summary>
        Public Shared Function MyMsgBoxForAPI(ByVal Prompt As Object, Optional ByVal Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly,
                                              Optional ByVal Title As Object = Nothing, Optional ByVal DefaultResponse As MsgBoxResult = MsgBoxResult.Ok) As MsgBoxResult
            Return MsgBox(Prompt, Buttons, Title, DefaultResponse)
        End Function

        ''' <summary>The messages kept while MustBeSilent was set, oldest first.</summary>
        Public Shared Function GetSilentMessageStack() As String()
            SyncLock _SilentMessages
                If _SilentMessages.Count = 0 Then Return Nothing
                Return _SilentMessages.ToArray()
            End SyncLock
        End Function

        Public Shared Sub EmptySilentMessageStack()
            SyncLock _SilentMessages
                _SilentMessages.Clear()
            End SyncLock
        End Sub

        ''' <summary>Appends an error to the error file, and shows it unless MustBeSilent is set.</summary>
        Public Shared Sub ReportError(ByVal ex As Exception, Optional ByVal context As String = "")
            Dim text As String = If(context = "", "", context & ": ") & ex.Message
            Try
                IO.File.AppendAllText(ErrorFileName, Now.ToString("s") & " " & text & vbCrLf & ex.StackTrace & vbCrLf)
            Catch
            End Try
            MsgBox(text, MsgBoxStyle.Exclamation)
        End Sub

        ''' <summary>Appends an error to the error file; shows it when Show is set (and MustBeSilent is not).</summary>
        Public Shared Sub ReportError(ByVal ex As Exception, ByVal Show As Boolean)
            If Show Then
                ReportError(ex, "")
            Else
                WriteToLog(ex.Message & vbCrLf & ex.StackTrace)
            End If
        End Sub

        ''' <summary>Appends a line to the error file of the program (never throws).</summary>
        Public Shared Sub WriteToLog(ByVal text As String)
            Try
                IO.File.AppendAllText(ErrorFileName, Now.ToString("s") & " " & text & vbCrLf)
            Catch
            End Try
        End Sub

        ''' <summary>Sends a progress line to a web client driving the API; written to the log of the usage.</summary>
        Public Shared Sub SendInfoToWebClient(ByVal info As String)
            If UsageOfAPI = Usage.WebDispatcher OrElse UsageOfAPI = Usage.APIMicroservice Then
                Try
                    IO.File.AppendAllText(GetLogFileName(UsageOfAPI), Now.ToString("s") & " " & info & vbCrLf)
                Catch
                End Try
            End If
        End Sub

    End Class

End Namespace
