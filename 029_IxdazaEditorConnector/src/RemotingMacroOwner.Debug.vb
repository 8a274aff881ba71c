Imports System.Threading

' Starting a compiled macro for the editor's debugger (IDebuggableMacroOwner).
Partial Public Class RemotingMacroOwner

    ''' <summary>
    ''' Queues the run of the compiled macro on the owner's thread and returns; the run refreshes the
    ''' owner first, and macroFinished is called once the macro has ended.
    ''' </summary>
    Public Sub StartCompiledMacro(assemblyPath As String, macroFinished As Action) Implements IDebuggableMacroOwner.StartCompiledMacro
        Dim run As SendOrPostCallback =
            Sub(state)
                Try
                    Dim context As Ixdaza.UserApi.ICommonCallingContext = macroOwner.GetContextForUserMacros("", False, False)
                    macroOwner.RunCompiledNormalMacro(assemblyPath, Nothing, context, True, False)
                Finally
                    If macroFinished IsNot Nothing Then macroFinished()
                End Try
            End Sub
        If ownerThread IsNot Nothing Then
            ownerThread.Post(run, Nothing)
        Else
            ThreadPool.QueueUserWorkItem(Sub(state) run(state))
        End If
    End Sub

End Class
