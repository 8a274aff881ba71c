/*
 * Runs every debugger command on one background thread fed by a blocking queue, so commands run
 * one at a time in the order they were queued. There are two wrappers for queuing work. One
 * reports a failure through DebuggerErrorOccured and still completes its task; the other faults
 * the task, and RunInDebuggerThread builds on it to return values. A command issued from the
 * debugger thread itself runs inline instead of being queued. Events go through Raise, which uses
 * EventsSyncAction when it is set, and Dispose ends the session and closes the queue.
 */
using System;
using System.Collections.Concurrent;
using System.Threading;
using System.Threading.Tasks;
using Veldevik.Scripter.Common;
using Veldevik.Scripter.Debugger.ExpressionEvaluation;

namespace Veldevik.Scripter.Debugger
{
    /// <summary>
    /// Debugs scripts compiled by <see cref="ScriptRun"/> in <see cref="ScriptMode.Debug"/> mode:
    /// breakpoints, stepping, call stack, threads, locals and expression evaluation. The script
    /// reports each statement to an agent of the debugger in its process (see
    /// <see cref="ScriptDebuggee"/>), in this process or, by remoting, in another; commands run on
    /// the debugger's own thread and events are raised through <see cref="EventsSyncAction"/>.
    /// </summary>
    public partial class ScriptDebugger : IScriptDebugger, IDebuggerCommandDispatcher, IDisposable
    {
        /// <summary>
        /// Commands waiting for the debugger thread. CompleteAdding in Dispose ends ProcessCommands
        /// and makes later Add calls throw.
        /// </summary>
        private readonly BlockingCollection<Action> commands = new BlockingCollection<Action>();
        /// <summary>
        /// Compared in Enqueue to spot commands issued from within a running command.
        /// </summary>
        private readonly Thread debuggerThread;
        private readonly ScriptBreakpoints breakpoints;
        private readonly ExpressionEvaluationService expressionEvaluationService;
        private readonly LegacyEvaluatorAdapter legacyEvaluator;
        private readonly ScriptExpressionEvaluator expressionEvaluator;
        private readonly ScopeResolutionService scopeResolutionService = new ScopeResolutionService();
        private readonly ScriptDebuggerLog log = new ScriptDebuggerLog();
        private readonly DebuggerSessionSink sessionSink;

        /// <summary>
        /// Held as the interface. Members that need compilation cast it to ScriptRun, and they
        /// return early or fail when the cast gives null.
        /// </summary>
        private IScriptRunBase scriptRun;
        private DebuggerState state = DebuggerState.Off;
        private bool disposed;

        public ScriptDebugger()
        {
            // The collaborators take this instance and are all created before the thread starts
            // taking commands.
            breakpoints = new ScriptBreakpoints(this);
            sessionSink = new DebuggerSessionSink(this);
            expressionEvaluationService = new ExpressionEvaluationService(this);
            legacyEvaluator = new LegacyEvaluatorAdapter(this, this, expressionEvaluationService);
            expressionEvaluator = new ScriptExpressionEvaluator(this, expressionEvaluationService);

            debuggerThread = new Thread(ProcessCommands)
            {
                IsBackground = true,
                Name = "Script debugger",
            };
            debuggerThread.Start();
        }

        #region Events

        public event EventHandler<ActiveThreadChangedEventArgs> ActiveThreadChanged;
        public event EventHandler<DebuggerErrorOccuredEventArgs> DebuggerErrorOccured;
        public event EventHandler<DebuggingStartedEventArgs> DebuggingStarted;
        public event EventHandler<DebuggingStoppedEventArgs> DebuggingStopped;
        public event EventHandler<ExecutionResumedEventArgs> ExecutionResumed;
        public event EventHandler<ExecutionStoppedEventArgs> ExecutionStopped;
        public event EventHandler<LogMessageReceivedEventArgs> LogMessageReceived;
        public event EventHandler<StackFrameSwitchedEventArgs> StackFrameSwitched;
        public event EventHandler<DebuggerStateChangedEventArgs> StateChanged;

        #endregion

        public IScriptBreakpoints Breakpoints => breakpoints;

        public Action<Delegate> EventsSyncAction { get; set; }

        /// <summary>
        /// True in Startup, Running and Break.
        /// </summary>
        public bool IsStarted => State != DebuggerState.Off;

        /// <summary>
        /// The script to debug. Setting it makes its Debug builds ready for this debugger.
        /// </summary>
        public IScriptRunBase ScriptRun
        {
            get { return scriptRun; }
            set
            {
                // Moves the instrumenting rewriter from the old run to the new one, so only the
                // debugged script's Debug builds are rewritten. Setting null, as Dispose does,
                // only removes it.
                var oldRun = scriptRun as Veldevik.Scripter.ScriptRun;
                if (oldRun != null)
                    oldRun.DebugRewriter = null;
                scriptRun = value;
                var newRun = scriptRun as Veldevik.Scripter.ScriptRun;
                if (newRun != null)
                    newRun.DebugRewriter = ScriptInstrumenter.Instrument;
            }
        }

        public DebuggerState State
        {
            get { return state; }
        }

        public IExpressionEvaluator ExpressionEvaluator => expressionEvaluator;

        public IScopeResolutionService ScopeResolutionService => scopeResolutionService;

        /// <summary>
        /// The language the expressions are written in: the script's.
        /// </summary>
        internal ScriptLanguage Language => scriptRun != null ? scriptRun.ScriptLanguage : ScriptLanguage.CSharp;

        #region Debugger thread

        public Task ExecuteCommandInDebuggerThread(Action action)
        {
            // RunContinuationsAsynchronously keeps awaiting code from running on the debugger
            // thread inside SetResult.
            var completion = new TaskCompletionSource<object>(TaskCreationOptions.RunContinuationsAsynchronously);
            Action command = () =>
            {
                try
                {
                    action();
                }
                catch (Exception ex)
                {
                    // A failing command is reported as a debugger error; the caller's task still
                    // completes.
                    OnDebuggerError(ex);
                }
                // Set after the catch, so the task completes even when the command failed.
                completion.SetResult(null);
            };
            Enqueue(command, completion);
            return completion.Task;
        }

        public Task ExecuteCommandInDebuggerThreadAndMarshalException(Action action)
        {
            var completion = new TaskCompletionSource<object>(TaskCreationOptions.RunContinuationsAsynchronously);
            Action command = () =>
            {
                try
                {
                    action();
                    completion.SetResult(null);
                }
                catch (Exception ex)
                {
                    completion.SetException(ex);
                }
            };
            Enqueue(command, completion);
            return completion.Task;
        }

        private void Enqueue(Action command, TaskCompletionSource<object> completion)
        {
            // On the debugger thread the command runs inline. Queued there, it would only run
            // after the current command, so a caller waiting on its task would never return.
            if (Thread.CurrentThread == debuggerThread)
            {
                command();
                return;
            }
            try
            {
                commands.Add(command);
            }
            catch (InvalidOperationException)
            {
                // After CompleteAdding the command can never run, so the task faults with
                // ObjectDisposedException instead of never finishing.
                completion.TrySetException(new ObjectDisposedException(GetType().Name));
            }
        }

        /// <summary>
        /// Runs a function on the debugger thread and hands back its result or its exception.
        /// </summary>
        internal Task<T> RunInDebuggerThread<T>(Func<T> function)
        {
            var result = default(T);
            // The command stores the function's value in a captured local. The continuation reads
            // it only after the command task has completed.
            var task = ExecuteCommandInDebuggerThreadAndMarshalException(() => result = function());
            return task.ContinueWith(t =>
            {
                // Throws the function's own exception instead of the AggregateException, so
                // awaiting the returned task surfaces that exception.
                if (t.IsFaulted)
                    throw t.Exception.InnerException;
                return result;
            }, TaskContinuationOptions.ExecuteSynchronously);
        }

        private void ProcessCommands()
        {
            // Blocks between commands and ends once CompleteAdding has been called and the queue
            // is drained.
            foreach (var command in commands.GetConsumingEnumerable())
                command();
        }

        #endregion

        #region Raising events

        protected void RaiseExecutionResumed(ExecutionResumedEventArgs e)
        {
            Raise(ExecutionResumed, e);
        }

        protected void RaiseExecutionStopped(ExecutionStoppedEventArgs e)
        {
            Raise(ExecutionStopped, e);
        }

        protected void RaiseLogMessage(string message)
        {
            // Each message is written to the log before listeners see it.
            log.Log(message);
            Raise(LogMessageReceived, new LogMessageReceivedEventArgs { Message = message });
        }

        private void OnDebuggerError(Exception exception)
        {
            Raise(DebuggerErrorOccured, new DebuggerErrorOccuredEventArgs { Exception = exception });
        }

        private void SetState(DebuggerState newState)
        {
            var oldState = state;
            // Setting the current state again raises no event.
            if (oldState == newState)
                return;
            state = newState;
            Raise(StateChanged, new DebuggerStateChangedEventArgs { OldState = oldState, NewState = newState });
        }

        /// <summary>
        /// Raises an event through <see cref="EventsSyncAction"/>, or directly when none is set.
        /// </summary>
        private void Raise<T>(EventHandler<T> handler, T e) where T : EventArgs
        {
            if (handler == null)
                return;
            // The handler is the delegate as it stood when Raise was called, so handlers added
            // later are not called for this event.
            Action action = () => handler(this, e);
            var sync = EventsSyncAction;
            // EventsSyncAction lets a UI move the handler call onto its own thread. Without it,
            // handlers run on whichever thread raised the event.
            if (sync != null)
                sync(action);
            else
                action();
        }

        #endregion

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            // A second or later call does nothing.
            if (disposed)
                return;
            disposed = true;
            if (disposing)
            {
                // Ends any session without terminating the script, then removes the rewriter from
                // the run. CompleteAdding comes last, so ProcessCommands finishes the commands
                // already queued and then ends.
                Detach(terminate: false);
                ScriptRun = null;
                commands.CompleteAdding();
            }
        }
    }
}
