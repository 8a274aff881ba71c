' Compiles a small C# macro in debug mode and drives the script debugger through it with a
' breakpoint, one step and a resume. The handler keeps the latest stop and signals an
' AutoResetEvent, so each wait takes exactly one stop.
Imports System.IO
Imports System.Threading
Imports Veldevik.Scripter
Imports Veldevik.Scripter.Debugger
Imports Veldevik.Scripter.Debugger.ExpressionEvaluation

Public Class ScriptDebuggerTests

    Private Const Script As String =
"public class Macro
{
    public static void Main()
    {
        int total = 0;
        for (int i = 0; i < 3; i++)
        {
            total += Add(i);
        }
    }
    public static int Add(int x)
    {
        int y = x * 2;
        return y + 1;
    }
}"

    <Fact>
    Public Sub BreakpointStepAndLocalsOfAScript()
        Dim file = Path.Combine(Path.GetTempPath(), "macro_" & Guid.NewGuid().ToString("N") & ".cs")
        IO.File.WriteAllText(file, Script)
        Dim run As New ScriptRun With {.ScriptLanguage = ScriptLanguage.CSharp, .ScriptMode = ScriptMode.Debug, .AssemblyKind = ScriptAssemblyKind.DynamicLibrary}
        run.ScriptSource.Files.Add(file)
        Using dbg As New ScriptDebugger With {.ScriptRun = run}
            Assert.True(run.Compile())
            Dim stopped As New AutoResetEvent(False)
            Dim last As ExecutionStoppedEventArgs = Nothing
            AddHandler dbg.ExecutionStopped, Sub(s, e)
                                                 last = e
                                                 stopped.Set()
                                             End Sub
            dbg.Breakpoints.AddBreakpoint(file, 13)
            dbg.StartDebugging(New StartDebuggingOptions With {.BreakOnStart = False})
            Assert.True(stopped.WaitOne(20000))
            Assert.Equal(13, last.Position.Line)
            ' The first stop comes from Add(0), so x is 0.
            Assert.Equal("0", dbg.EvaluateExpressionAsync(New ExpressionEvaluationRequest("x")).Result.Result.Value.ToString())
            dbg.StepOver()
            Assert.True(stopped.WaitOne(20000))
            Assert.Equal(14, last.Position.Line)
            Assert.Contains("y", dbg.GetVariablesInScopeAsync().Result.VariableNames)
            ' Resuming stops at the breakpoint again in the next loop pass, Add(1).
            dbg.Continue()
            Assert.True(stopped.WaitOne(20000))
            Assert.Equal("1", dbg.EvaluateExpressionAsync(New ExpressionEvaluationRequest("x")).Result.Result.Value.ToString())
            ' With no breakpoints left, the last Continue lets the remaining call run without
            ' stopping.
            dbg.Breakpoints.Clear()
            dbg.Continue()
        End Using
    End Sub

End Class
