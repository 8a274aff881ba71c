// Stand-in for the MDbg managed debugger engine (Microsoft.Samples.Debugging.MdbgEngine and
// Microsoft.Samples.Debugging.CorDebug): a stopped debuggee as the debugger sees it. A process holds
// its threads, one of them active; a thread holds its stack of frames; a frame runs a function at an
// IL offset; a function knows its statements as IL step ranges. Nothing here attaches to a real
// process: the model is filled by whoever drives it.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Samples.Debugging.CorDebug;
using Microsoft.Samples.Debugging.CorDebug.NativeApi;

namespace Microsoft.Samples.Debugging.MdbgEngine
{
    /// <summary>A debugged process: its threads.</summary>
    public class MDbgProcess
    {
        public MDbgProcess(int processId)
        {
            Id = processId;
            Threads = new MDbgThreadCollection(this);
        }

        public int Id { get; }

        public MDbgThreadCollection Threads { get; }
    }

    /// <summary>The threads of a process; one of them may be the active (stopped, inspected) thread.</summary>
    public class MDbgThreadCollection : IEnumerable<MDbgThread>
    {
        private readonly List<MDbgThread> threads = new List<MDbgThread>();
        private MDbgThread active;

        internal MDbgThreadCollection(MDbgProcess process)
        {
            Process = process;
        }

        public MDbgProcess Process { get; }

        public bool HaveActive => active != null;

        /// <summary>The active thread; setting one that is not in the collection adds it.</summary>
        public MDbgThread Active
        {
            get
            {
                if (active == null) throw new InvalidOperationException("No active thread.");
                return active;
            }
            set
            {
                if (value != null && !threads.Contains(value)) threads.Add(value);
                active = value;
            }
        }

        public MDbgThread Add(int threadId)
        {
            var thread = new MDbgThread(Process, threadId);
            threads.Add(thread);
            return thread;
        }

        public IEnumerator<MDbgThread> GetEnumerator() => threads.GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>A thread: its call stack, innermost frame first.</summary>
    public class MDbgThread
    {
        private readonly List<MDbgFrame> stack = new List<MDbgFrame>();
        private List<MDbgFrame> walked;

        internal MDbgThread(MDbgProcess process, int threadId)
        {
            Process = process;
            Id = threadId;
        }

        public MDbgProcess Process { get; }

        public int Id { get; }

        /// <summary>Pushes a call: the new frame becomes the current one.</summary>
        public MDbgFrame PushFrame(MDbgFunction function, int ip)
        {
            var frame = new MDbgFrame(this, function, ip);
            stack.Insert(0, frame);
            InvalidateStackWalker();
            return frame;
        }

        /// <summary>Returns from the current frame.</summary>
        public void PopFrame()
        {
            if (stack.Count > 0) stack.RemoveAt(0);
            InvalidateStackWalker();
        }

        /// <summary>The frames as last walked; walked again after InvalidateStackWalker.</summary>
        public IEnumerable<MDbgFrame> Frames => walked ?? (walked = stack.ToList());

        public MDbgFrame CurrentFrame => Frames.FirstOrDefault();

        /// <summary>Drops the walked frames, so that a changed IP or stack is read anew.</summary>
        public void InvalidateStackWalker()
        {
            walked = null;
        }
    }

    /// <summary>One call on a thread's stack.</summary>
    public class MDbgFrame
    {
        internal MDbgFrame(MDbgThread thread, MDbgFunction function, int ip)
        {
            Thread = thread;
            Function = function;
            CorFrame = new CorFrame(function, ip);
        }

        public MDbgThread Thread { get; }

        public MDbgFunction Function { get; }

        public CorFrame CorFrame { get; }

        /// <summary>The source position of the frame's IP, or null when it is not on a statement.</summary>
        public MDbgSourcePosition SourcePosition => Function.GetSourcePosition(CorFrame.IP);
    }

    /// <summary>A function of the debuggee: its IL size and its statements (sequence points).</summary>
    public class MDbgFunction
    {
        private readonly List<KeyValuePair<COR_DEBUG_STEP_RANGE, MDbgSourcePosition>> statements =
            new List<KeyValuePair<COR_DEBUG_STEP_RANGE, MDbgSourcePosition>>();

        public MDbgFunction(string fullName, int ilSize)
        {
            FullName = fullName;
            IlSize = ilSize;
        }

        public string FullName { get; }

        public int IlSize { get; }

        /// <summary>Declares a statement: the IL range [startOffset, endOffset) and where it is in the source.</summary>
        public void AddStatement(int startOffset, int endOffset, MDbgSourcePosition position)
        {
            if (startOffset < 0 || endOffset > IlSize || endOffset <= startOffset) throw new ArgumentOutOfRangeException(nameof(startOffset));
            var range = new COR_DEBUG_STEP_RANGE { startOffset = (uint)startOffset, endOffset = (uint)endOffset };
            statements.Add(new KeyValuePair<COR_DEBUG_STEP_RANGE, MDbgSourcePosition>(range, position));
            statements.Sort((a, b) => a.Key.startOffset.CompareTo(b.Key.startOffset));
        }

        /// <summary>
        /// The step range of the statement holding ip; for an ip past the last statement, the last
        /// statement's range. Null when the function has no statement.
        /// </summary>
        public COR_DEBUG_STEP_RANGE[] GetStepRangesFromIP(int ip)
        {
            if (statements.Count == 0) return null;
            foreach (var statement in statements)
            {
                if (ip >= statement.Key.startOffset && ip < statement.Key.endOffset) return new[] { statement.Key };
            }
            if (ip >= statements[statements.Count - 1].Key.endOffset) return new[] { statements[statements.Count - 1].Key };
            return null;
        }

        /// <summary>Whether ip is the first instruction of a statement.</summary>
        public bool IsStatementStart(int ip) => statements.Any(s => s.Key.startOffset == ip);

        public MDbgSourcePosition GetSourcePosition(int ip)
        {
            foreach (var statement in statements)
            {
                if (ip >= statement.Key.startOffset && ip < statement.Key.endOffset) return statement.Value;
            }
            return null;
        }
    }

    /// <summary>A place in a source file: file, lines and columns (1-based).</summary>
    public class MDbgSourcePosition
    {
        public MDbgSourcePosition(string path, int startLine, int startColumn, int endLine, int endColumn)
        {
            Path = path;
            StartLine = startLine;
            StartColumn = startColumn;
            EndLine = endLine;
            EndColumn = endColumn;
        }

        public string Path { get; }

        public int Line => StartLine;

        public int StartLine { get; }

        public int StartColumn { get; }

        public int EndLine { get; }

        public int EndColumn { get; }

        public bool IsSpecial => StartLine == 0xfeefee;

        public override string ToString() => $"{Path}({StartLine},{StartColumn})";
    }
}

namespace Microsoft.Samples.Debugging.CorDebug
{
    /// <summary>The runtime's view of a frame: its function and instruction pointer.</summary>
    public class CorFrame
    {
        /// <summary>CORDBG_E_CANT_SET_IP_INTO_HANDLER-like refusal: the offset is not a statement start.</summary>
        public const int E_CANT_SET_IP_OUTSIDE_STATEMENT = unchecked((int)0x80131C33);

        /// <summary>E_INVALIDARG: the offset is outside the function.</summary>
        public const int E_INVALIDARG = unchecked((int)0x80070057);

        private readonly Microsoft.Samples.Debugging.MdbgEngine.MDbgFunction function;

        internal CorFrame(Microsoft.Samples.Debugging.MdbgEngine.MDbgFunction function, int ip)
        {
            this.function = function;
            IP = ip;
        }

        public int IP { get; private set; }

        /// <summary>
        /// Whether the IP can move to offset: it must lie in the function and start a statement.
        /// hresult is 0 when it can, the refusal's code otherwise.
        /// </summary>
        public bool CanSetIP(int offset, out int hresult)
        {
            if (function == null || offset < 0 || offset >= function.IlSize)
            {
                hresult = E_INVALIDARG;
                return false;
            }
            if (!function.IsStatementStart(offset))
            {
                hresult = E_CANT_SET_IP_OUTSIDE_STATEMENT;
                return false;
            }
            hresult = 0;
            return true;
        }

        public void SetIP(int offset)
        {
            if (!CanSetIP(offset, out int hresult)) throw new System.Runtime.InteropServices.COMException("Cannot set the IP.", hresult);
            IP = offset;
        }
    }
}

namespace Microsoft.Samples.Debugging.CorDebug.NativeApi
{
    /// <summary>An IL range of one statement.</summary>
    public struct COR_DEBUG_STEP_RANGE
    {
        public uint startOffset;
        public uint endOffset;
    }
}
