' Adds "set next statement to the end of the current method", "exit function" and "exit my code"
' commands on top of the script debugger, reaching private base-class state and methods through
' reflection. ExitMyCodeAsync repeats ExitFunctionAsync. ExitFunctionAsync calls
' SetNextStatementAtMethodEndAsync and then steps out or continues. That method finds the method's
' last IP with GetMethodLastIPAsync and moves the instruction pointer with
' TrySetNextStatementAtIPAsync. Every engine access runs inside ExecuteCommandInDebuggerThread,
' and exceptions caught there are rethrown on the caller's side after the await.
Imports Veldevik.Common
Imports Veldevik.Scripter.Debugger
Imports Veldevik.Scripter.Debugger.UI
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Friend Class ScriptDebuggerEx
    Inherits ScriptDebugger

    ''' <summary>
    ''' Looks up the base class's debuggeeProcess field by reflection on every read, and yields
    ''' Nothing if the field is absent or does not hold an MDbgProcess.
    ''' </summary>
    Protected ReadOnly Property DebuggeeProcess As Microsoft.Samples.Debugging.MdbgEngine.MDbgProcess
        Get
            Dim field = GetType(ScriptDebugger).GetField("debuggeeProcess", Reflection.BindingFlags.Instance _
               Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public)
            Dim result As Microsoft.Samples.Debugging.MdbgEngine.MDbgProcess = Nothing
            If field IsNot Nothing Then
                result = TryCast(field.GetValue(Me), Microsoft.Samples.Debugging.MdbgEngine.MDbgProcess)
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Reads the base class's private flag by reflection; if the field is not found it reports
    ''' False, so set-next-statement proceeds as if no stack overflow occurred.
    ''' </summary>
    Private ReadOnly Property stackOverflowExceptionUnhandled As Boolean
        Get
            Dim field = GetType(ScriptDebugger).GetField("stackOverflowExceptionUnhandled", Reflection.BindingFlags.Instance _
                Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public)
            Dim result As Boolean = False
            If field IsNot Nothing Then
                result = CType(field.GetValue(Me), Boolean)
            End If
            Return result
        End Get
    End Property
    Private Function TryGetCurrentExecutionPosition() As Microsoft.Samples.Debugging.MdbgEngine.MDbgSourcePosition
        Return InvokePrivateMethod(Of ScriptDebugger, Microsoft.Samples.Debugging.MdbgEngine.MDbgSourcePosition)(Me, "TryGetCurrentExecutionPosition", New Object() {})
    End Function
    Private Function GetExecutionPositionFromMdbgPosition(position As Microsoft.Samples.Debugging.MdbgEngine.MDbgSourcePosition) _
        As ExecutionPosition
        Return InvokePrivateMethod(Of ScriptDebugger, ExecutionPosition)(Me, _
            "GetExecutionPositionFromMdbgPosition", New Object() {position})
    End Function

    Private Sub VerifyIfStarted()
        If Not IsStarted Then
            Throw New InvalidOperationException("Debugging is not started at the moment.")
        End If
    End Sub
    ''' <summary>
    ''' Calls a method by name through reflection and throws InvalidOperationException when no such
    ''' method exists; an exception raised inside the target reaches the caller wrapped by
    ''' MethodInfo.Invoke.
    ''' </summary>
    Private Function InvokePrivateMethod(Of TType, TReturn)(obj As TType, methodName As String, params As Object()) As TReturn
        Dim method = GetType(TType).GetMethod(methodName, Reflection.BindingFlags.Instance _
            Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public)
        If method IsNot Nothing Then
            Return CType(method.Invoke(obj, params), TReturn)
        Else
            Throw New InvalidOperationException(
                $"Couldn't execute {methodName} method on type {GetType(TType).ToString()}.")
        End If
    End Function
    ''' <summary>
    ''' Walks process, active thread, current frame and function, and returns a failed Result naming
    ''' the first link that is missing. CanSetIP is asked before SetIP, so a refused move fails with
    ''' the engine's error code turned into text by Win32Exception instead of throwing. Must run on
    ''' the debugger thread.
    ''' </summary>
    Private Function TrySetNextStatementAtIP(ip As Integer) As Result
        If DebuggeeProcess Is Nothing Then
            Return Result.Fail("Cannot access the debugee process.")
        End If
        If Not DebuggeeProcess.Threads.HaveActive Then
            Return Result.Fail("Process has no active threads.")
        End If
        Dim frame = DebuggeeProcess.Threads.Active.CurrentFrame
        If frame Is Nothing Then
            Return Result.Fail("Process has no current frame.")
        End If
        If frame.Function Is Nothing Then
            Return Result.Fail("Process has no current function.")
        End If
        Dim errorcode As Integer
        If Not frame.CorFrame.CanSetIP(ip, errorcode) Then
            Return Result.Fail(New Win32Exception(errorcode).Message)
        End If
        frame.CorFrame.SetIP(ip)
        Return Result.Ok()
    End Function
    ''' <summary>
    ''' Returns -1 for every failure. Otherwise it asks for the step range at Int32.MaxValue, an
    ''' offset past any real IL, and treats the start offset of the first range returned as the
    ''' method's last IP.
    ''' </summary>
    Private Function GetMethodLastIP() As Integer
        If DebuggeeProcess Is Nothing Then
            Return -1
        End If
        If Not DebuggeeProcess.Threads.HaveActive Then
            Return -1
        End If
        Dim frame = DebuggeeProcess.Threads.Active.CurrentFrame
        If frame Is Nothing Then
            Return -1
        End If
        Dim [function] = frame.[Function]
        If [function] Is Nothing Then
            Return -1
        End If
        Dim stepRanges = [function].GetStepRangesFromIP(Int32.MaxValue)
        If stepRanges IsNot Nothing AndAlso stepRanges.Count() > 0 Then
            Return CInt(stepRanges(0).startOffset)
        End If
        Return -1
    End Function
    ''' <summary>
    ''' Does nothing unless the debugger is at a break and no stack overflow went unhandled; in that
    ''' case the initial failed Result is returned. After a successful move, the stack walker is
    ''' invalidated so the position is re-read from the new IP. A Resumed then Stopped pair with
    ''' StepComplete is raised so listeners redraw the current line. If the position cannot be
    ''' mapped, no events are raised but the Result still reports success.
    ''' </summary>
    Protected Async Function TrySetNextStatementAtIPAsync(ip As Integer) As Threading.Tasks.Task(Of Result)
        VerifyIfStarted()
        Dim res As Result = Result.Fail("Failed to set next statement.")
        Dim lastError As Exception = Nothing
        Await ExecuteCommandInDebuggerThread(
            Sub()
                If Not stackOverflowExceptionUnhandled AndAlso State = DebuggerState.Break Then
                    Try
                        res = TrySetNextStatementAtIP(ip)
                        If res.IsSuccess Then
                            DebuggeeProcess.Threads.Active.InvalidateStackWalker()
                            Dim pos = GetExecutionPositionFromMdbgPosition(TryGetCurrentExecutionPosition())
                            If pos Is Nothing Then
                                Return
                            End If
                            RaiseExecutionResumed(New ExecutionResumedEventArgs())
                            RaiseExecutionStopped(New ExecutionStoppedEventArgs() With {
                                .Position =
                            New ExecutionPosition() With {
                                .File = pos.File,
                                .Line = pos.Line,
                                .StartLine = pos.StartLine,
                                .EndLine = pos.EndLine
                            },
                                .StopReason = ExecutionStopReason.StepComplete
                            })
                        End If
                    Catch ex As Exception
                        lastError = ex
                    End Try
                End If
            End Sub)
        If lastError IsNot Nothing Then
            Throw lastError
        End If
        Return res
    End Function
    ''' <summary>
    ''' Same capture pattern as above: the value and any exception are carried out of the
    ''' debugger-thread lambda and the exception is rethrown here.
    ''' </summary>
    Private Async Function GetMethodLastIPAsync() As Threading.Tasks.Task(Of Integer)
        Dim lastIP As Integer
        Dim lastError As Exception = Nothing
        Await ExecuteCommandInDebuggerThread(
            Sub()
                Try
                    lastIP = GetMethodLastIP()
                Catch ex As Exception
                    lastError = ex
                End Try
            End Sub)
        If lastError IsNot Nothing Then
            Throw lastError
        End If
        Return lastIP
    End Function
    ''' <summary>
    ''' Needs at least one stack frame, because First throws on an empty list. When the top frame is
    ''' user code, an unknown last IP fails at once. Otherwise the last IP of the current non-user
    ''' frame is tried first. If that move fails, one StepOver is issued and the last IP is read
    ''' again before the common attempt below.
    ''' </summary>
    Protected Async Function SetNextStatementAtMethodEndAsync() As Threading.Tasks.Task(Of Result)
        Dim ip As Integer = -1
        Dim res As Result = Result.Fail("Couldn't set next statement to " +
                                        "the end of the current method.")
        Dim frames = Await GetStackFramesAsync()
        If frames.Frames.First().IsMyCode Then
            'Get last ip for current method
            ip = Await GetMethodLastIPAsync()
            If ip < 0 Then
                Return Result.Fail("Couldn't get the last IP of the current method.")
            End If
        Else
            'Get last ip for last user method
            ip = Await GetMethodLastIPAsync()
            If ip >= 0 Then
                res = Await TrySetNextStatementAtIPAsync(ip)
                If res.IsSuccess Then
                    Return res
                End If
            End If
            StepOver()
            ip = Await GetMethodLastIPAsync()
        End If
        If ip >= 0 Then
            res = Await TrySetNextStatementAtIPAsync(ip)
            If res.IsSuccess Then
                Return res
            End If
        End If
        ' On a failed attempt, one more StepOver is issued and the move is retried with the same
        ' IP, re-reading it only if it was negative; this last attempt's Result is returned as is.
        StepOver()
        If ip < 0 Then
            ip = Await GetMethodLastIPAsync()
        End If
        'Place cursor to the end of the current method
        res = Await TrySetNextStatementAtIPAsync(ip)
        Return res
    End Function
    ''' <summary>
    ''' After the IP reaches the method end, if the top frame is the only user frame the debuggee is
    ''' continued, so execution does not step out into non-user code; in every other case StepOut
    ''' leaves the method.
    ''' </summary>
    Public Async Function ExitFunctionAsync() As Threading.Tasks.Task(Of Result)

        Dim res = Await SetNextStatementAtMethodEndAsync()
        If res.IsSuccess Then
            Dim frames = Await GetStackFramesAsync()
            If frames.Frames.FirstOrDefault().IsMyCode Then
                If frames.Frames.Count(Function(frame) frame.IsMyCode) = 1 Then
                    [Continue]()
                    Return res
                End If
            End If
            StepOut()
        End If
        Return res
    End Function
    ''' <summary>
    ''' Returns Ok when no user frame is on the stack. Stops at the first failure. Example with
    ''' three user frames: exit, refetch shows 2, exit, refetch shows 1, exit (which continues),
    ''' then the count of 1 ends the loop.
    ''' </summary>
    Public Async Function ExitMyCodeAsync() As Threading.Tasks.Task(Of Result)
        Dim res As Result = Result.Ok("")
        Dim frames = Await GetStackFramesAsync()
        Do While frames.Frames.Any(Function(frame) frame.IsMyCode)
            res = Await ExitFunctionAsync()
            If Not res.IsSuccess Then
                Exit Do
            End If
            ' Tests the frames captured before this exit, so a snapshot with exactly one user
            ' frame means ExitFunctionAsync just continued the debuggee and no refetch is
            ' attempted.
            If frames.Frames.Count(Function(frame) frame.IsMyCode) = 1 Then
                Exit Do
            End If
            frames = Await GetStackFramesAsync()
        Loop
        Return res
    End Function

End Class
