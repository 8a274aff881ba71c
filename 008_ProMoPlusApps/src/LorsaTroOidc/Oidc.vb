Imports System.Net
Imports System.Security.Claims
Imports System.Threading
Imports IdentityModel.OidcClient
Imports IdentityModel.OidcClient.Browser

Namespace Global.LorsaTro.Oidc

    ''' <summary>
    ''' Signs the user in with an OpenID Connect provider (IdentityModel.OidcClient): the provider's
    ''' page opens in the system browser and the answer comes back to the redirect URI, which must
    ''' be a local http address (for example http://127.0.0.1:7890/). The login of the user is
    ''' the value of the claim named appLoginClaimType.
    ''' </summary>
    Public Class Oidc

        Private ReadOnly _client As OidcClient
        Private ReadOnly _appLoginClaimType As String

        Public Sub New(options As OidcClientOptions, appLoginClaimType As String, closeLogoutFormText As String)
            If options.Browser Is Nothing Then options.Browser = New LoopbackBrowser(closeLogoutFormText)
            _client = New OidcClient(options)
            _appLoginClaimType = appLoginClaimType
        End Sub

        ''' <summary>
        ''' The result of the last LoginAsync; Nothing before.
        ''' </summary>
        Public ReadOnly Property LoginResult As OidcLoginResult

        Public Async Function LoginAsync() As Task(Of OidcLoginResult)
            Dim result As LoginResult = Await _client.LoginAsync(New LoginRequest())
            _LoginResult = New OidcLoginResult(result, _appLoginClaimType)
            Return _LoginResult
        End Function

        ''' <summary>
        ''' Ends the session at the provider (its end-session page opens in the browser) and forgets
        ''' the login.
        ''' </summary>
        Public Sub Logout()
            Dim idToken As String = _LoginResult?.IdentityToken
            _LoginResult = Nothing
            _client.LogoutAsync(New LogoutRequest With {.IdTokenHint = idToken}).ContinueWith(Sub(t) If t.IsFaulted Then Trace.WriteLine(t.Exception.Message))
        End Sub

    End Class

    Public Class OidcLoginResult

        Public Sub New(result As LoginResult, appLoginClaimType As String)
            IsAuthenticated = Not result.IsError
            IdentityToken = result.IdentityToken
            If IsAuthenticated AndAlso result.User IsNot Nothing AndAlso Not String.IsNullOrEmpty(appLoginClaimType) Then
                Login = result.User.FindFirst(appLoginClaimType)?.Value
            End If
        End Sub

        Public ReadOnly Property IsAuthenticated As Boolean
        ''' <summary>
        ''' Value of the login claim; Nothing when the provider did not send it.
        ''' </summary>
        Public ReadOnly Property Login As String
        Public ReadOnly Property IdentityToken As String

    End Class

    ''' <summary>
    ''' Opens the start page in the system browser and waits on the local redirect address for the
    ''' provider's answer; the browser then shows closeText.
    ''' </summary>
    Friend Class LoopbackBrowser
        Implements IBrowser

        Private ReadOnly _closeText As String

        Public Sub New(closeText As String)
            _closeText = closeText
        End Sub

        Public Async Function InvokeAsync(options As BrowserOptions, Optional cancellationToken As CancellationToken = Nothing) As Task(Of BrowserResult) Implements IBrowser.InvokeAsync
            If String.IsNullOrEmpty(options.EndUrl) Then
                Process.Start(options.StartUrl)
                Return New BrowserResult With {.ResultType = BrowserResultType.Success}
            End If
            Using listener As New HttpListener()
                listener.Prefixes.Add(If(options.EndUrl.EndsWith("/"), options.EndUrl, options.EndUrl & "/"))
                listener.Start()
                Process.Start(options.StartUrl)
                Dim waiting As Task(Of HttpListenerContext) = listener.GetContextAsync()
                Dim finished As Task = Await Task.WhenAny(waiting, Task.Delay(options.Timeout, cancellationToken))
                If finished IsNot waiting Then
                    Return New BrowserResult With {.ResultType = BrowserResultType.Timeout, .Error = "No answer from the browser."}
                End If
                Dim context As HttpListenerContext = waiting.Result
                Dim response As String = context.Request.Url.ToString()
                If context.Request.HasEntityBody Then
                    Using reader As New IO.StreamReader(context.Request.InputStream, context.Request.ContentEncoding)
                        response = Await reader.ReadToEndAsync()
                    End Using
                End If
                Dim page As Byte() = Text.Encoding.UTF8.GetBytes("<html><body>" & WebUtility.HtmlEncode(If(_closeText, "")) & "</body></html>")
                context.Response.ContentType = "text/html; charset=utf-8"
                context.Response.ContentLength64 = page.Length
                Await context.Response.OutputStream.WriteAsync(page, 0, page.Length)
                context.Response.Close()
                Return New BrowserResult With {.ResultType = BrowserResultType.Success, .Response = response}
            End Using
        End Function

    End Class

End Namespace
