/*
 * Answers questions about a stopped script by reading the thread snapshot that the session code
 * stores in activeThread and activeFrameIndex. Those fields change only inside commands on the
 * debugger thread. Switching the thread or the frame reports its outcome through an event rather
 * than a return value, and each switch raises exactly one event, with ErrorMessage set when it
 * fails. Queries return tasks that complete with snapshot data converted to StackFrame, ThreadInfo
 * or ExecutionPosition. Expression evaluation is passed unchanged to legacyEvaluator. The internal
 * members give the rest of the debugger the selected thread, the selected frame and the name
 * comparison.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Remoting;
using System.Threading;
using System.Threading.Tasks;

namespace Veldevik.Scripter.Debugger
{
    /// <summary>
    /// Threads, call stack, variables and expressions of the stopped script.
    /// </summary>
    public partial class ScriptDebugger
    {
        /// <summary>
        /// Makes another thread of the stopped script the active one and moves the selection to its
        /// top frame. The thread list is fetched from the agent again, so an id taken from an older
        /// list is rejected if that thread no longer exists.
        /// </summary>
        public void ActivateThread(int threadId)
        {
            ExecuteCommandInDebuggerThread(() =>
            {
                // Built before activeThread changes, so DeactivatedThread describes the previous
                // thread even when the switch fails. On failure ActivatedThread stays unset.
                var e = new ActiveThreadChangedEventArgs { DeactivatedThread = ToThreadInfo(activeThread) };
                // The agent is asked for threads only while stopped with an agent connected. In
                // any other case the lookup gives null, and the checks below choose the error
                // message.
                var thread = State == DebuggerState.Break && agent != null
                    ? agent.GetThreads().FirstOrDefault(t => t.Id == threadId)
                    : null;
                // The state check comes first, so a running script reports the state error and not
                // the missing-thread error.
                if (State != DebuggerState.Break)
                {
                    e.ErrorMessage = "Threads can only be switched while the script is stopped.";
                }
                else if (thread == null)
                {
                    e.ErrorMessage = string.Format("Thread {0} runs no script code.", threadId);
                }
                else
                {
                    activeThread = thread;
                    // The old index could point past the new thread's stack, so it is reset. Index
                    // 0 exists whenever the thread has any frames.
                    activeFrameIndex = 0;
                    e.ActivatedThread = ToThreadInfo(thread);
                }
                // Raised on success and on every error path, so listeners always learn the
                // outcome.
                Raise(ActiveThreadChanged, e);
            });
        }

        /// <summary>
        /// Chooses which frame of the active thread later evaluations use. The frame is checked
        /// only by its Index against the current snapshot. For example, with 3 frames an Index of 3
        /// or -1 is rejected, and so is a null frame.
        /// </summary>
        public void SwitchToStackFrame(StackFrame frame)
        {
            ExecuteCommandInDebuggerThread(() =>
            {
                var e = new StackFrameSwitchedEventArgs { Frame = frame };
                // With no active thread (running or detached), the empty array puts every index
                // out of range.
                var frames = activeThread == null ? new FrameSnapshot[0] : activeThread.Frames;
                if (frame == null || frame.Index < 0 || frame.Index >= frames.Length)
                    e.ErrorMessage = "The stack frame is no longer available.";
                else
                    activeFrameIndex = frame.Index;
                Raise(StackFrameSwitched, e);
            });
        }

        public Task<StackFramesRetrievalResult> GetStackFramesAsync()
        {
            // Frames are numbered by position, so index 0 is the frame where execution stopped and
            // is the one marked IsTop.
            return RunInDebuggerThread(() =>
            {
                var frames = activeThread == null ? new FrameSnapshot[0] : activeThread.Frames;
                return new StackFramesRetrievalResult { Frames = frames.Select(ToStackFrame).ToArray() };
            });
        }

        public Task<ThreadsRetrievalResult> GetThreadsAsync()
        {
            // Unlike ActivateThread, this lists threads in any state. A RemotingException from a
            // process that has gone yields an empty list instead of a faulted task.
            return RunInDebuggerThread(() =>
            {
                var threads = new ThreadSnapshot[0];
                if (agent != null)
                {
                    try
                    {
                        threads = agent.GetThreads();
                    }
                    catch (RemotingException)
                    {
                    }
                }
                return new ThreadsRetrievalResult { Threads = threads.Select(ToThreadInfo).ToArray() };
            });
        }

        public Task<VariablesRetrievalResult> GetVariablesInScopeAsync()
        {
            return RunInDebuggerThread(() =>
            {
                // Names come from the evaluation frame, with duplicates removed by the language's
                // comparer. In Visual Basic, Count and count collapse into one entry; in other
                // languages both stay.
                var frame = GetEvaluationFrame();
                return new VariablesRetrievalResult
                {
                    VariableNames = frame == null ? new string[0] : frame.Names.Distinct(NameComparer).ToArray(),
                };
            });
        }

        public Task<ExecutionPosition> GetExecutionPositionAsync()
        {
            // Uses the top frame of the active thread, not the selected frame, so selecting
            // another frame does not move the reported position. The result is null when there is
            // no active thread or it has no frames.
            return RunInDebuggerThread(() => activeThread == null ? null : ToExecutionPosition(activeThread.Frames.FirstOrDefault()));
        }

        public Task<ExpressionEvaluationResult> EvaluateExpressionAsync(ExpressionEvaluationRequest request, CancellationToken cancellationToken = default(CancellationToken))
        {
            // Each of the three evaluation entry points passes its arguments and the caller's
            // token straight to legacyEvaluator.
            return legacyEvaluator.EvaluateExpressionAsync(request, cancellationToken);
        }

        public Task<ExpressionEvaluationResult> EvaluateCurrentExceptionAsync(CancellationToken cancellationToken = default(CancellationToken))
        {
            return legacyEvaluator.EvaluateCurrentExceptionAsync(cancellationToken);
        }

        public Task<IEnumerable<ExpressionEvaluationResult>> EvaluateExpressionsAsync(IEnumerable<ExpressionEvaluationRequest> requests, CancellationToken cancellationToken = default(CancellationToken))
        {
            return legacyEvaluator.EvaluateExpressionsAsync(requests, cancellationToken);
        }

        /// <summary>
        /// The frame expressions are evaluated in: the selected frame of the active thread.
        /// </summary>
        internal FrameSnapshot GetEvaluationFrame()
        {
            // Returns null outside Break, and also when the stored index falls outside the
            // thread's frames. Callers must therefore handle a missing frame.
            if (activeThread == null || State != DebuggerState.Break)
                return null;
            var frames = activeThread.Frames;
            return activeFrameIndex >= 0 && activeFrameIndex < frames.Length ? frames[activeFrameIndex] : null;
        }

        /// <summary>
        /// The thread and frame index expressions are evaluated in; -1 when stopped nowhere.
        /// </summary>
        internal int EvaluationThreadId => activeThread == null || State != DebuggerState.Break ? -1 : activeThread.Id;

        /// <summary>
        /// Returned as stored, without the Break check that EvaluationThreadId applies. It reads 0
        /// after every reset of the session.
        /// </summary>
        internal int EvaluationFrameIndex => activeFrameIndex;

        /// <summary>
        /// Visual Basic names are compared without case; every other language compares them
        /// exactly.
        /// </summary>
        internal StringComparer NameComparer =>
            Language == ScriptLanguage.VisualBasic ? StringComparer.OrdinalIgnoreCase : StringComparer.Ordinal;

        /// <summary>
        /// Every frame reported by an instrumented script is user code.
        /// </summary>
        private static StackFrame ToStackFrame(FrameSnapshot frame, int index)
        {
            // A Line of 0 or less becomes null, meaning the frame has no known line.
            return new StackFrame
            {
                Name = frame.MethodName,
                File = frame.File,
                Line = frame.Line > 0 ? frame.Line : (int?)null,
                IsManaged = true,
                IsMyCode = true,
                IsTop = index == 0,
                Index = index,
            };
        }

        private ThreadInfo ToThreadInfo(ThreadSnapshot thread)
        {
            // A null thread gives null, so a missing active thread can be passed straight in, as
            // ActivateThread does.
            if (thread == null)
                return null;
            var top = thread.Frames.FirstOrDefault();
            // An unnamed thread gets a title built from its id, such as "Thread 7". IsActive
            // compares ids, so a freshly fetched snapshot of the active thread still counts as
            // active.
            return new ThreadInfo
            {
                ThreadId = thread.Id,
                Title = string.IsNullOrEmpty(thread.Name) ? "Thread " + thread.Id : thread.Name,
                IsActive = activeThread != null && activeThread.Id == thread.Id,
                Line = top != null && top.Line > 0 ? top.Line : (int?)null,
                File = top?.File,
                HasNoManagedFrames = false,
            };
        }

        private static ExecutionPosition ToExecutionPosition(FrameSnapshot frame)
        {
            // Line and StartLine both take the frame's line. Unlike ToStackFrame, this passes a
            // line of 0 through unchanged.
            if (frame == null)
                return null;
            return new ExecutionPosition
            {
                File = frame.File,
                Line = frame.Line,
                StartLine = frame.Line,
                EndLine = frame.EndLine,
                StartColumn = frame.Column,
                EndColumn = frame.EndColumn,
            };
        }
    }
}
