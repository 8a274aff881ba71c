using System;
using System.ComponentModel;

namespace Veldevik.Scripter.Debugger
{
    /// <summary>
    /// A frame of a stopped script thread, as the debugger sees it.
    /// </summary>
    [Serializable]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class FrameSnapshot
    {
        public string MethodName { get; set; }

        public string File { get; set; }

        public int Line { get; set; }

        public int Column { get; set; }

        public int EndLine { get; set; }

        public int EndColumn { get; set; }

        /// <summary>The variables in scope, including Me/this.</summary>
        public string[] Names { get; set; }
    }

    /// <summary>
    /// A thread that runs script code, with its frames, innermost first.
    /// </summary>
    [Serializable]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class ThreadSnapshot
    {
        public int Id { get; set; }

        public string Name { get; set; }

        public FrameSnapshot[] Frames { get; set; }
    }

    /// <summary>
    /// An evaluation result on its way from the script's process to the debugger.
    /// </summary>
    [Serializable]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class EvaluationData
    {
        public const int ValueKind = 0;
        public const int ErrorKind = 1;
        public const int GroupKind = 2;

        public int Kind { get; set; }

        public string Expression { get; set; }

        public string Name { get; set; }

        public string Value { get; set; }

        public string TypeFullName { get; set; }

        public int MemberKind { get; set; }

        public int Visibility { get; set; }

        public bool IsStatic { get; set; }

        public bool HasChildren { get; set; }

        public string ErrorMessage { get; set; }

        public string Description { get; set; }

        public string Tag { get; set; }
    }

    /// <summary>
    /// A completion symbol on its way to the debugger.
    /// </summary>
    [Serializable]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class SymbolData
    {
        public int Kind { get; set; }

        public string Name { get; set; }

        public string Definition { get; set; }

        public string Summary { get; set; }
    }

    /// <summary>
    /// One overload for parameter info, on its way to the debugger.
    /// </summary>
    [Serializable]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class SignatureData
    {
        public string Name { get; set; }

        public string ReturnType { get; set; }

        public string[] ParameterNames { get; set; }

        public string[] ParameterTypes { get; set; }

        public int CurrentParameterIndex { get; set; }
    }

    /// <summary>
    /// What the debugger asks of the process that runs the scripts (in the same process or, by
    /// remoting, in another).
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public interface IScriptDebuggeeAgent
    {
        void SetBreakpoint(string filePath, int lineNumber, bool enabled);

        void BreakAtFirstStatement();

        void RequestBreak();

        /// <summary>Lets the stopped thread go on; the kind is a <see cref="StepKind"/> value.</summary>
        void Resume(int stepKind);

        void SetRunToPosition(string filePath, int lineNumber);

        /// <summary>Ends the scripts at their next statement and lets the debugger go.</summary>
        void Terminate();

        /// <summary>Lets the scripts run on without the debugger.</summary>
        void Detach();

        ThreadSnapshot[] GetThreads();

        EvaluationData Evaluate(int threadId, int frameIndex, string expression, bool visualBasic, string notStoppedMessage);

        EvaluationData[] EvaluateChildren(int threadId, int frameIndex, string expression, int options, bool visualBasic, string notStoppedMessage);

        SymbolData[] GetRecommendedSymbols(int threadId, int frameIndex, string expression, int position, bool excludeKeywords, bool visualBasic);

        SignatureData[] GetSignatures(int threadId, int frameIndex, string expression, int position, bool visualBasic);
    }

    /// <summary>
    /// What the process that runs the scripts tells the debugger.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public interface IScriptDebuggerSession
    {
        /// <summary>A thread stopped; the reason is an <see cref="ExecutionStopReason"/> value.</summary>
        void OnStopped(ThreadSnapshot thread, int reason, string exceptionType, string exceptionMessage);

        /// <summary>A script process connects its agent (remote debugging).</summary>
        void Connect(IScriptDebuggeeAgent agent);
    }
}
