using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Threading;

namespace Veldevik.Scripter.Debugger
{
    /// <summary>
    /// Entry points called by scripts compiled for debugging: each instrumented method enters a
    /// frame, reports every statement to it before running it, and exits it. With no debugger
    /// attached the calls only keep the frames.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public static class ScriptDebuggee
    {
        private static readonly object threadsLock = new object();
        private static readonly Dictionary<int, DebuggeeThread> threads = new Dictionary<int, DebuggeeThread>();

        [ThreadStatic]
        private static DebuggeeThread currentThread;

        /// <summary>
        /// The controller of the debugger attached to this process, if any.
        /// </summary>
        internal static volatile DebuggeeController Controller;

        /// <summary>
        /// Enters a frame of an instrumented method on the calling thread.
        /// </summary>
        public static ScriptDebuggeeFrame Enter(string filePath, string methodName)
        {
            var thread = currentThread;
            if (thread == null)
            {
                thread = new DebuggeeThread(Thread.CurrentThread);
                currentThread = thread;
            }

            var frame = new ScriptDebuggeeFrame(thread, filePath, methodName);
            if (thread.Push(frame) == 1)
            {
                lock (threadsLock)
                    threads[thread.Id] = thread;
                // A script starts: a debugger of another process may wait for it.
                if (Controller == null)
                    RemoteDebugging.TryConnect();
            }
            return frame;
        }

        internal static void Leave(ScriptDebuggeeFrame frame)
        {
            var thread = frame.Thread;
            if (thread.Pop(frame) == 0)
            {
                bool noneLeft;
                lock (threadsLock)
                {
                    threads.Remove(thread.Id);
                    noneLeft = threads.Count == 0;
                }
                var controller = Controller;
                if (controller != null)
                {
                    controller.OnThreadLeftScript(thread);
                    // A debugger that stopped the scripts lets go once the last one has ended.
                    if (noneLeft && controller.IsTerminating)
                        Interlocked.CompareExchange(ref Controller, null, controller);
                }
            }
        }

        /// <summary>
        /// The threads that currently run script code.
        /// </summary>
        internal static DebuggeeThread[] GetThreads()
        {
            lock (threadsLock)
                return threads.Values.OrderBy(t => t.Id).ToArray();
        }
    }

    /// <summary>
    /// One call of an instrumented script method: where it is and the values of its variables as
    /// of its last statement.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public sealed class ScriptDebuggeeFrame
    {
        private static readonly string[] noNames = new string[0];
        private static readonly object[] noValues = new object[0];

        internal ScriptDebuggeeFrame(DebuggeeThread thread, string filePath, string methodName)
        {
            Thread = thread;
            FilePath = filePath;
            MethodName = methodName;
            Names = noNames;
            Values = noValues;
        }

        internal DebuggeeThread Thread { get; private set; }

        internal string FilePath { get; private set; }

        internal string MethodName { get; private set; }

        /// <summary>1-based position of the statement about to run.</summary>
        internal int Line { get; private set; }

        internal int Column { get; private set; }

        internal int EndLine { get; private set; }

        internal int EndColumn { get; private set; }

        internal string[] Names { get; private set; }

        internal object[] Values { get; private set; }

        /// <summary>
        /// Reports the statement about to run, with the variables in scope; stops here when the
        /// debugger asks for it.
        /// </summary>
        public void Step(int line, int column, int endLine, int endColumn, string[] names, object[] values)
        {
            Line = line;
            Column = column;
            EndLine = endLine;
            EndColumn = endColumn;
            Names = names ?? noNames;
            Values = values ?? noValues;

            var controller = ScriptDebuggee.Controller;
            if (controller != null)
                controller.OnStep(this);
        }

        /// <summary>
        /// Called from an exception filter while the exception passes through this frame, before
        /// the stack unwinds. Always false: the exception goes on.
        /// </summary>
        public bool OnException(Exception exception)
        {
            var controller = ScriptDebuggee.Controller;
            if (controller != null)
                controller.OnException(this, exception);
            return false;
        }

        /// <summary>
        /// Leaves the frame.
        /// </summary>
        public void Exit()
        {
            ScriptDebuggee.Leave(this);
        }

        internal bool TryGetValue(string name, bool ignoreCase, out object value)
        {
            var names = Names;
            var values = Values;
            for (var i = names.Length - 1; i >= 0; i--)
            {
                if (string.Equals(names[i], name, ignoreCase ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal))
                {
                    value = i < values.Length ? values[i] : null;
                    return true;
                }
            }
            value = null;
            return false;
        }
    }

    /// <summary>
    /// A thread that runs script code, with its stack of instrumented frames.
    /// </summary>
    internal sealed class DebuggeeThread
    {
        private readonly List<ScriptDebuggeeFrame> frames = new List<ScriptDebuggeeFrame>();

        public DebuggeeThread(Thread thread)
        {
            Id = thread.ManagedThreadId;
            Name = thread.Name;
        }

        public int Id { get; private set; }

        public string Name { get; private set; }

        /// <summary>
        /// True while the thread is held by the debugger; statements it runs meanwhile (from the
        /// messages it processes) do not stop.
        /// </summary>
        public bool InStop { get; set; }

        public int Depth
        {
            get
            {
                lock (frames)
                    return frames.Count;
            }
        }

        /// <summary>
        /// The innermost frame, or null.
        /// </summary>
        public ScriptDebuggeeFrame Top
        {
            get
            {
                lock (frames)
                    return frames.Count == 0 ? null : frames[frames.Count - 1];
            }
        }

        /// <summary>
        /// The frames, innermost first.
        /// </summary>
        public ScriptDebuggeeFrame[] GetFrames()
        {
            lock (frames)
            {
                var result = frames.ToArray();
                Array.Reverse(result);
                return result;
            }
        }

        public int Push(ScriptDebuggeeFrame frame)
        {
            lock (frames)
            {
                frames.Add(frame);
                return frames.Count;
            }
        }

        public int Pop(ScriptDebuggeeFrame frame)
        {
            lock (frames)
            {
                var index = frames.LastIndexOf(frame);
                if (index >= 0)
                    frames.RemoveRange(index, frames.Count - index);
                return frames.Count;
            }
        }
    }

    /// <summary>
    /// Thrown into a script stopped by the debugger, so that it unwinds and ends.
    /// </summary>
    [Serializable]
    public class ScriptTerminatedException : OperationCanceledException
    {
        public ScriptTerminatedException()
            : base("The script was stopped by the debugger.")
        {
        }
    }
}
