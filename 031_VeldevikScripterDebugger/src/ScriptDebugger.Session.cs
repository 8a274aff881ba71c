/*
 * Runs a debugging session by creating the agent that the script's statements report to. For a
 * local run, that agent is a DebuggeeAgent installed as ScriptDebuggee.Controller. For another
 * process, a remoting session server is published and the script side connects to it later.
 * OnDebuggeeConnected and OnDebuggeeStopped are called from the script's side and hand their state
 * changes to the debugger thread, where agent, activeThread, activeFrameIndex and currentException
 * are kept. Continuing and stepping clear the stopped snapshot before resuming the agent. Detach
 * resets every session field and stops the session server, moving State from Startup, Running or
 * Break back to Off.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Threading;
using System.Threading.Tasks;
using Veldevik.Common;

namespace Veldevik.Scripter.Debugger
{
    /// <summary>
    /// Starting, attaching, stepping and stopping.
    /// </summary>
    public partial class ScriptDebugger
    {
        /// <summary>
        /// Null whenever no script side is connected. Break is entered only while it is set, and
        /// ResumeNow relies on that.
        /// </summary>
        private IScriptDebuggeeAgent agent;
        private IChannel sessionChannel;
        /// <summary>
        /// Kept so that BreakOnStart can still be applied when a remote script connects after
        /// AttachRemote has returned.
        /// </summary>
        private StartDebuggingOptions attachOptions;
        /// <summary>
        /// Snapshot of the thread being inspected. It is set when the script stops and cleared on
        /// resume and on detach.
        /// </summary>
        private ThreadSnapshot activeThread;
        /// <summary>
        /// Index into activeThread.Frames of the frame selected for evaluation. It is reset to 0
        /// whenever activeThread changes.
        /// </summary>
        private int activeFrameIndex;
        /// <summary>
        /// Describes the exception that caused the current stop; null for any other stop.
        /// </summary>
        private ExceptionDescription currentException;

        /// <summary>
        /// The agent in the script's process; null until it has connected.
        /// </summary>
        internal IScriptDebuggeeAgent Agent => agent;

        public void StartDebugging()
        {
            StartDebugging(StartDebuggingOptions.Default);
        }

        /// <summary>
        /// Compiles the script when needed and runs its Main method in this process, on a thread
        /// of its own, under the debugger; with a host application, starts the host with the
        /// arguments and debugs the scripts it runs.
        /// </summary>
        public void StartDebugging(StartDebuggingOptions options)
        {
            // A null options falls back to the defaults before the command captures it.
            options = options ?? StartDebuggingOptions.Default;
            ExecuteCommandInDebuggerThread(() =>
            {
                if (IsStarted)
                    throw new InvalidOperationException("Debugging is already started.");
                if (!string.IsNullOrEmpty(options.HostApplication))
                {
                    // Each argument is wrapped in double quotes with inner quotes escaped. For
                    // example, the arguments a b and x"y become "a b" "x\"y".
                    var hostArguments = string.Join(" ", (options.Arguments ?? new string[0]).Select(a => "\"" + a.Replace("\"", "\\\"") + "\""));
                    // With a host application, no local script is compiled or run. The command
                    // returns once the session server for the host's process is up.
                    var host = Process.Start(new ProcessStartInfo(options.HostApplication, hostArguments) { UseShellExecute = false });
                    AttachRemote(host.Id, options);
                    return;
                }

                var run = scriptRun as ScriptRun;
                if (run == null)
                    throw new InvalidOperationException("No script to debug.");
                // Recompiles only when the script is not compiled or was built in another mode,
                // because Debug builds carry the statement reporting the agent needs. Compile
                // errors, without warnings, go into the exception text, which the command wrapper
                // reports as a debugger error.
                if (!run.Compiled || run.ScriptMode != ScriptMode.Debug)
                {
                    run.ScriptMode = ScriptMode.Debug;
                    if (!run.Compile())
                        throw new InvalidOperationException("The script does not compile:" + Environment.NewLine +
                            string.Join(Environment.NewLine, run.ScriptHost.CompilerErrors.Where(e => !e.IsWarning).Select(e => e.ToString())));
                }

                var entryPoint = FindEntryPoint(run.ScriptHost.ScriptAssembly);
                if (entryPoint == null)
                    throw new InvalidOperationException("The script has no Main method to start.");

                // The agent becomes the controller before the script thread starts, so the very
                // first statement already sees breakpoints and any break on start.
                AttachLocal(options);
                var arguments = options.Arguments ?? new string[0];
                var thread = new Thread(() => RunScript(entryPoint, arguments))
                {
                    IsBackground = true,
                    Name = "Script",
                };
                // The script runs on a single-threaded apartment thread. Being a background
                // thread, it does not keep the process alive.
                thread.SetApartmentState(ApartmentState.STA);
                thread.Start();
            });
        }

        /// <summary>
        /// Attaches to the scripts of a process: this one directly, another one by remoting (its
        /// scripts connect when they start).
        /// </summary>
        public Task AttachToProcessAsync(int processId, StartDebuggingOptions options)
        {
            // Unlike StartDebugging, failures here fault the returned task instead of raising
            // DebuggerErrorOccured.
            return ExecuteCommandInDebuggerThreadAndMarshalException(() =>
            {
                if (IsStarted)
                    throw new InvalidOperationException("Debugging is already started.");
                options = options ?? new StartDebuggingOptions();
                if (processId == Process.GetCurrentProcess().Id)
                {
                    AttachLocal(options);
                    return;
                }

                // Called only for its check: an unknown process id throws before any session state
                // changes.
                Process.GetProcessById(processId);
                AttachRemote(processId, options);
            });
        }

        public Task StopDebuggingAsync()
        {
            // terminate: true calls Terminate on the agent instead of Detach.
            return ExecuteCommandInDebuggerThreadAndMarshalException(() => Detach(terminate: true));
        }

        public void Break()
        {
            // Only asks the agent to stop. The stop itself arrives later through
            // OnDebuggeeStopped, and nothing happens unless the script is running.
            ExecuteCommandInDebuggerThread(() =>
            {
                if (State == DebuggerState.Running && agent != null)
                    agent.RequestBreak();
            });
        }

        public void Continue()
        {
            Resume(StepKind.None);
        }

        public void StepInto()
        {
            Resume(StepKind.Into);
        }

        public void StepOver()
        {
            Resume(StepKind.Over);
        }

        public void StepOut()
        {
            Resume(StepKind.Out);
        }

        public void SetRunToPositionBreakpoint(RunToPositionBreakpoint breakpoint)
        {
            // Hands the target line to the agent. If the script is stopped, it resumes at once so
            // the script runs toward that line; while running, the target takes effect without a
            // resume.
            ExecuteCommandInDebuggerThread(() =>
            {
                if (agent == null || breakpoint == null)
                    return;
                agent.SetRunToPosition(breakpoint.FilePath, breakpoint.LineNumber);
                if (State == DebuggerState.Break)
                    ResumeNow(StepKind.None);
            });
        }

        /// <summary>
        /// The statements of a script compiled for this debugger run in order; the next statement
        /// cannot be moved.
        /// </summary>
        public Task<Result> TrySetNextStatementAsync(int lineNumber)
        {
            // Always fails. The message only tells whether the script was stopped.
            return RunInDebuggerThread(() => State != DebuggerState.Break
                ? Result.Fail(ErrorMessages.UnableToEvaluteExpressionWhileRunning)
                : Result.Fail("The next statement of a script cannot be moved; use Run to Cursor or step instead."));
        }

        public void ClearTemporaryGeneratedModules()
        {
            // Deletes the compiled module and the .pdb beside it, for example s.dll and s.pdb.
            // Files that are locked or not permitted are left in place without any report.
            var run = scriptRun as ScriptRun;
            if (run == null || string.IsNullOrEmpty(run.ScriptHost.ExecutableModulePath))
                return;
            foreach (var path in new[] { run.ScriptHost.ExecutableModulePath, Path.ChangeExtension(run.ScriptHost.ExecutableModulePath, ".pdb") })
            {
                try
                {
                    if (File.Exists(path))
                        File.Delete(path);
                }
                catch (IOException)
                {
                }
                catch (UnauthorizedAccessException)
                {
                }
            }
        }

        #region Breakpoints (called by ScriptBreakpoints while debugging)

        internal void AddBreakpoint(string filePath, int lineNumber)
        {
            // The three breakpoint calls are dropped while no agent is connected. AttachLocal and
            // OnDebuggeeConnected push the enabled breakpoints when an agent appears.
            CallAgent(a => a.SetBreakpoint(filePath, lineNumber, true));
        }

        internal void RemoveBreakpoint(string filePath, int lineNumber)
        {
            CallAgent(a => a.SetBreakpoint(filePath, lineNumber, false));
        }

        internal void EnableBreakpoint(string filePath, int lineNumber, bool enable)
        {
            CallAgent(a => a.SetBreakpoint(filePath, lineNumber, enable));
        }

        #endregion

        #region From the script's process

        internal void OnDebuggeeConnected(IScriptDebuggeeAgent connected)
        {
            // Runs on a remoting thread while the script waits; the agent gets the breakpoints
            // before the script goes on.
            foreach (var breakpoint in breakpoints.Breakpoints.Where(b => b.Enabled))
                connected.SetBreakpoint(breakpoint.FilePath, breakpoint.LineNumber, true);
            // BreakOnStart comes from the options that AttachRemote saved.
            if (attachOptions != null && attachOptions.BreakOnStart)
                connected.BreakAtFirstStatement();
            // The Wait keeps the script from going on until the debugger has taken the agent. If
            // debugging was stopped in the meantime, the new agent is detached instead of kept.
            ExecuteCommandInDebuggerThread(() =>
            {
                if (State == DebuggerState.Off)
                {
                    connected.Detach();
                    return;
                }
                agent = connected;
                RaiseLogMessage("The script's process is connected." + Environment.NewLine);
            }).Wait();
        }

        internal void OnDebuggeeStopped(ThreadSnapshot thread, ExecutionStopReason reason, string exceptionType, string exceptionMessage)
        {
            // The top frame and the exception description are built on the calling thread. The
            // snapshot is published only inside the command.
            var top = thread.Frames.FirstOrDefault();
            var description = exceptionType == null ? null : new ExceptionDescription
            {
                ExceptionType = exceptionType,
                Message = exceptionMessage,
                ExceptionEvaluationExpression = DebuggerConsts.ExceptionEvaluationExpression,
            };
            ExecuteCommandInDebuggerThread(() =>
            {
                // A stop reported after Detach has cleared the agent is ignored, so State cannot
                // return to Break without a session.
                if (agent == null)
                    return;
                activeThread = thread;
                activeFrameIndex = 0;
                currentException = description;
                // State changes before ExecutionStopped is raised, so handlers already see Break
                // and can query frames and variables.
                SetState(DebuggerState.Break);
                RaiseExecutionStopped(new ExecutionStoppedEventArgs
                {
                    Position = ToExecutionPosition(top),
                    StopReason = reason,
                    Exception = description,
                });
            });
        }

        #endregion

        private void AttachLocal(StartDebuggingOptions options)
        {
            // Breakpoints and break on start are given to the new agent before it becomes the
            // controller, so the first statement cannot miss them.
            SetState(DebuggerState.Startup);
            var localAgent = new DebuggeeAgent(sessionSink);
            foreach (var breakpoint in breakpoints.Breakpoints.Where(b => b.Enabled))
                localAgent.SetBreakpoint(breakpoint.FilePath, breakpoint.LineNumber, true);
            if (options.BreakOnStart)
                localAgent.BreakAtFirstStatement();

            var current = ScriptDebuggee.Controller;
            // A controller whose debugger is terminating may be replaced. Any other controller
            // makes this attach fail and moves State back from Startup to Off.
            if (current != null && !current.IsTerminating)
            {
                SetState(DebuggerState.Off);
                throw new InvalidOperationException("Another debugger is attached to the scripts of this process.");
            }

            agent = localAgent;
            ScriptDebuggee.Controller = localAgent.Controller;
            SetState(DebuggerState.Running);
            Raise(DebuggingStarted, new DebuggingStartedEventArgs());
            RaiseLogMessage("Debugging started." + Environment.NewLine);
        }

        /// <summary>
        /// Publishes the session the scripts of another process connect to when they start.
        /// </summary>
        private void AttachRemote(int processId, StartDebuggingOptions options)
        {
            // Startup is reported first. If the server cannot start, State returns to Off and the
            // exception goes on to the calling command.
            SetState(DebuggerState.Startup);
            attachOptions = options;
            try
            {
                sessionChannel = RemoteDebugging.StartSessionServer(processId, sessionSink);
            }
            catch (Exception)
            {
                SetState(DebuggerState.Off);
                throw;
            }
            SetState(DebuggerState.Running);
            Raise(DebuggingStarted, new DebuggingStartedEventArgs());
            RaiseLogMessage(string.Format("Waiting for the scripts of process {0}.", processId) + Environment.NewLine);
        }

        private void Detach(bool terminate)
        {
            // Returns at once when already Off, so a second call raises no second
            // DebuggingStopped.
            if (State == DebuggerState.Off)
                return;

            // The fields are cleared before the old agent is called, so commands after this see no
            // session even when the call below fails.
            var oldAgent = agent;
            agent = null;
            activeThread = null;
            activeFrameIndex = 0;
            currentException = null;
            attachOptions = null;
            if (oldAgent != null)
            {
                try
                {
                    if (terminate)
                        oldAgent.Terminate();
                    else
                        oldAgent.Detach();
                }
                catch (RemotingException)
                {
                    // The script's process has gone.
                }
            }
            // Only remote sessions have a channel to close.
            if (sessionChannel != null)
            {
                RemoteDebugging.StopSessionServer(sessionChannel, sessionSink);
                sessionChannel = null;
            }

            SetState(DebuggerState.Off);
            Raise(DebuggingStopped, new DebuggingStoppedEventArgs());
            RaiseLogMessage("Debugging stopped." + Environment.NewLine);
        }

        /// <summary>
        /// Continue and the three steps go through here and do nothing unless the script is
        /// stopped.
        /// </summary>
        private void Resume(StepKind kind)
        {
            ExecuteCommandInDebuggerThread(() =>
            {
                if (State == DebuggerState.Break)
                    ResumeNow(kind);
            });
        }

        /// <summary>
        /// Clears the stopped snapshot and announces Running before telling the agent, so no frame
        /// from the old stop is used once the script moves on. The step kind goes to the agent as
        /// its int value.
        /// </summary>
        private void ResumeNow(StepKind kind)
        {
            activeThread = null;
            activeFrameIndex = 0;
            currentException = null;
            SetState(DebuggerState.Running);
            RaiseExecutionResumed(new ExecutionResumedEventArgs());
            agent.Resume((int)kind);
        }

        private void CallAgent(Action<IScriptDebuggeeAgent> call)
        {
            // Reads agent once into a local, so the null check and the call use the same agent.
            // Remoting failures become debugger errors instead of exceptions for the caller.
            var current = agent;
            if (current == null)
                return;
            try
            {
                call(current);
            }
            catch (RemotingException ex)
            {
                OnDebuggerError(ex);
            }
        }

        private void RunScript(MethodInfo entryPoint, string[] arguments)
        {
            try
            {
                var parameters = entryPoint.GetParameters();
                // Main takes either no parameters or the string array, which are the only two
                // shapes FindEntryPoint accepts.
                entryPoint.Invoke(null, parameters.Length == 0 ? new object[0] : new object[] { arguments });
            }
            catch (TargetInvocationException ex)
            {
                // A ScriptTerminatedException is not logged; any other exception thrown by the
                // script is.
                if (!(ex.InnerException is ScriptTerminatedException))
                    RaiseLogMessage(ex.InnerException.ToString() + Environment.NewLine);
            }
            catch (Exception ex)
            {
                RaiseLogMessage(ex.ToString() + Environment.NewLine);
            }
            finally
            {
                // However the script ends, the session is detached without terminating.
                ExecuteCommandInDebuggerThread(() => Detach(terminate: false));
            }
        }

        private static MethodInfo FindEntryPoint(Assembly assembly)
        {
            if (assembly == null)
                return null;
            // The assembly's declared entry point wins. Otherwise the first static Main is used,
            // in any letter case such as main, that takes nothing or a string array.
            if (assembly.EntryPoint != null)
                return assembly.EntryPoint;
            Type[] types;
            try
            {
                types = assembly.GetTypes();
            }
            catch (ReflectionTypeLoadException ex)
            {
                // Types that fail to load come back as nulls and are skipped, so an assembly that
                // loads only in part can still be searched.
                types = ex.Types.Where(t => t != null).ToArray();
            }
            return types.SelectMany(t => t.GetMethods(BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic))
                .FirstOrDefault(m => string.Equals(m.Name, "Main", StringComparison.OrdinalIgnoreCase) &&
                                     (m.GetParameters().Length == 0 ||
                                      (m.GetParameters().Length == 1 && m.GetParameters()[0].ParameterType == typeof(string[]))));
        }
    }
}
