using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using System.Windows.Forms;

namespace Veldevik.Scripter.Debugger
{
    /// <summary>
    /// What the debuggee side tells the debugger.
    /// </summary>
    internal interface IDebuggeeListener
    {
        /// <summary>
        /// A thread stopped; it waits until the controller resumes it. Must not block.
        /// </summary>
        void OnStopped(DebuggeeThread thread, ExecutionStopReason reason, Exception exception);
    }

    internal enum StepKind
    {
        None,
        Into,
        Over,
        Out,
    }

    /// <summary>
    /// The debuggee side of an attached debugger: decides at each statement whether to stop, and
    /// holds the stopped thread until it is resumed. A stopped thread that runs a message loop
    /// keeps pumping messages, so a debugger in the same window thread stays responsive.
    /// </summary>
    internal sealed class DebuggeeController
    {
        private readonly IDebuggeeListener listener;
        private readonly object syncRoot = new object();
        private readonly ManualResetEvent runningEvent = new ManualResetEvent(true);
        private readonly HashSet<string> breakpoints = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

        private volatile bool breakRequested;
        private volatile bool terminating;
        private StepKind stepKind;
        private int stepThreadId;
        private int stepDepth;
        private DebuggeeThread stoppedThread;
        private Exception lastReportedException;
        private string runToPosition;

        public DebuggeeController(IDebuggeeListener listener)
        {
            this.listener = listener;
        }

        /// <summary>
        /// The thread stopped at the moment, or null while running.
        /// </summary>
        public DebuggeeThread StoppedThread
        {
            get
            {
                lock (syncRoot)
                    return stoppedThread;
            }
        }

        /// <summary>
        /// The exception the debuggee stopped for, if it stopped for one.
        /// </summary>
        public Exception CurrentException { get; private set; }

        public void SetBreakpoint(string filePath, int lineNumber, bool enabled)
        {
            var key = MakeKey(filePath, lineNumber);
            lock (breakpoints)
            {
                if (enabled)
                    breakpoints.Add(key);
                else
                    breakpoints.Remove(key);
            }
        }

        /// <summary>
        /// Stops once when a statement at the position is reached.
        /// </summary>
        public void SetRunToPosition(string filePath, int lineNumber)
        {
            lock (syncRoot)
                runToPosition = MakeKey(filePath, lineNumber);
        }

        /// <summary>
        /// True once the debugger has stopped the scripts for good.
        /// </summary>
        public bool IsTerminating => terminating;

        public void ClearBreakpoints()
        {
            lock (breakpoints)
                breakpoints.Clear();
        }

        /// <summary>
        /// Stops at the next statement of any thread.
        /// </summary>
        public void RequestBreak()
        {
            breakRequested = true;
        }

        /// <summary>
        /// Stops at the first statement run, in any thread.
        /// </summary>
        public void BreakAtFirstStatement()
        {
            lock (syncRoot)
            {
                stepKind = StepKind.Into;
                stepThreadId = 0;
                stepDepth = 0;
            }
        }

        /// <summary>
        /// Lets the stopped thread go on, stepping as asked.
        /// </summary>
        public void Resume(StepKind kind)
        {
            lock (syncRoot)
            {
                if (stoppedThread == null)
                    return;
                stepKind = kind;
                stepThreadId = stoppedThread.Id;
                stepDepth = stoppedThread.Depth;
                stoppedThread = null;
                CurrentException = null;
            }
            runningEvent.Set();
        }

        /// <summary>
        /// Ends the script: the stopped thread, and every thread at its next statement, throws
        /// <see cref="ScriptTerminatedException"/>.
        /// </summary>
        public void Terminate()
        {
            terminating = true;
            Detach();
        }

        /// <summary>
        /// Lets every thread run on without stopping again.
        /// </summary>
        public void Detach()
        {
            lock (syncRoot)
            {
                stepKind = StepKind.None;
                breakRequested = false;
                runToPosition = null;
                stoppedThread = null;
                CurrentException = null;
            }
            ClearBreakpoints();
            runningEvent.Set();
        }

        public void OnStep(ScriptDebuggeeFrame frame)
        {
            if (terminating)
                throw new ScriptTerminatedException();

            var thread = frame.Thread;
            if (thread.InStop)
                return;

            WaitWhileAnotherThreadIsStopped(thread);

            ExecutionStopReason reason;
            if (!ShouldStop(frame, out reason))
                return;

            Stop(thread, reason, null, throwWhenTerminating: true);
        }

        public void OnException(ScriptDebuggeeFrame frame, Exception exception)
        {
            // Reported once, from the outermost script frame: no script code handles it then.
            var thread = frame.Thread;
            if (terminating || thread.InStop || exception is ScriptTerminatedException)
                return;
            var frames = thread.GetFrames();
            if (frames.Length == 0 || !ReferenceEquals(frames[frames.Length - 1], frame))
                return;
            if (ReferenceEquals(exception, lastReportedException))
                return;

            lastReportedException = exception;
            // Called from an exception filter: the exception goes on either way, so a stop of the
            // script throws nothing more here.
            Stop(thread, ExecutionStopReason.Exception, exception, throwWhenTerminating: false);
        }

        public void OnThreadLeftScript(DebuggeeThread thread)
        {
            lock (syncRoot)
            {
                if (stepKind != StepKind.None && stepThreadId == thread.Id)
                    stepKind = StepKind.None;
            }
        }

        private bool ShouldStop(ScriptDebuggeeFrame frame, out ExecutionStopReason reason)
        {
            bool atBreakpoint;
            lock (breakpoints)
                atBreakpoint = breakpoints.Count > 0 && breakpoints.Contains(MakeKey(frame.FilePath, frame.Line));

            lock (syncRoot)
            {
                if (runToPosition != null && runToPosition == MakeKey(frame.FilePath, frame.Line))
                {
                    runToPosition = null;
                    reason = ExecutionStopReason.StepComplete;
                    return true;
                }

                if (atBreakpoint)
                {
                    reason = ExecutionStopReason.BreakpointHit;
                    return true;
                }

                if (stepKind != StepKind.None && (stepThreadId == 0 || stepThreadId == frame.Thread.Id))
                {
                    var depth = frame.Thread.Depth;
                    if (stepKind == StepKind.Into ||
                        (stepKind == StepKind.Over && depth <= stepDepth) ||
                        (stepKind == StepKind.Out && depth < stepDepth))
                    {
                        reason = ExecutionStopReason.StepComplete;
                        return true;
                    }
                }

                if (breakRequested)
                {
                    reason = ExecutionStopReason.Break;
                    return true;
                }
            }

            reason = ExecutionStopReason.Break;
            return false;
        }

        private void Stop(DebuggeeThread thread, ExecutionStopReason reason, Exception exception, bool throwWhenTerminating)
        {
            lock (syncRoot)
            {
                stoppedThread = thread;
                stepKind = StepKind.None;
                breakRequested = false;
                CurrentException = exception;
                runningEvent.Reset();
            }

            thread.InStop = true;
            try
            {
                listener.OnStopped(thread, reason, exception);
                WaitUntilRunning();
            }
            finally
            {
                thread.InStop = false;
            }

            if (terminating && throwWhenTerminating)
                throw new ScriptTerminatedException();
        }

        private void WaitWhileAnotherThreadIsStopped(DebuggeeThread thread)
        {
            var stopped = StoppedThread;
            if (stopped != null && stopped != thread)
                WaitUntilRunning();
        }

        /// <summary>
        /// Waits for the resume; a window thread keeps processing its messages (a modal loop that
        /// ended may have cleared Application.MessageLoop, the thread's context still tells).
        /// </summary>
        private void WaitUntilRunning()
        {
            if (Application.MessageLoop || SynchronizationContext.Current is WindowsFormsSynchronizationContext)
            {
                while (!runningEvent.WaitOne(0))
                {
                    Application.DoEvents();
                    runningEvent.WaitOne(15);
                }
            }
            else
            {
                runningEvent.WaitOne();
            }
        }

        private static string MakeKey(string filePath, int lineNumber)
        {
            string fullPath;
            try
            {
                fullPath = Path.GetFullPath(filePath ?? string.Empty);
            }
            catch (Exception)
            {
                fullPath = filePath ?? string.Empty;
            }
            return fullPath + "|" + lineNumber;
        }
    }
}
