// Stand-in for the script runner types of Veldevik.Scripter (Veldevik library): languages, output
// kinds, compile results and the remote-control contract a script host offers to a debugger.
using System;
using Veldevik.Scripter.Common;

namespace Veldevik.Scripter
{
    public enum ScriptLanguage
    {
        CSharp,
        VisualBasic,
    }

    public enum ScriptPlatform
    {
        AnyCPU,
        X86,
        X64,
    }

    public enum ScriptMode
    {
        Release,
        Debug,
    }

    public enum ScriptAssemblyKind
    {
        DynamicLibrary,
        ConsoleApplication,
        WindowsApplication,
    }

    /// <summary>One compiler message, with its place in the source (1-based line and column).</summary>
    [Serializable]
    public class ScriptCompilationDiagnostic
    {
        public string FileName { get; set; }

        public int Line { get; set; }

        public int Column { get; set; }

        public string Code { get; set; }

        public string Message { get; set; }

        public bool IsWarning { get; set; }

        public override string ToString()
        {
            return string.Format("{0}({1},{2}): {3} {4}: {5}", FileName, Line, Column,
                IsWarning ? "warning" : "error", Code, Message);
        }
    }

    [Serializable]
    public class ScriptCompilationResult
    {
        public ScriptCompilationResult()
        {
            Errors = new ScriptCompilationDiagnostic[0];
        }

        public bool IsSuccessful { get; set; }

        public ScriptCompilationDiagnostic[] Errors { get; set; }

        /// <summary>The path of the module written, or its name when it was kept in memory.</summary>
        public string TargetAssemblyName { get; set; }
    }

    public delegate void ScriptCompiledDelegate(ScriptCompilationResult result);

    public delegate void ScriptFinishedDelegate();

    /// <summary>What a process that runs scripts lets a debugger do with its script.</summary>
    public interface IScriptRemoteControl
    {
        void CompileScript(ScriptCompiledDelegate onScriptCompiled);

        bool IsScriptRunning();

        void StartScript(ScriptFinishedDelegate onScriptFinished);

        void StopScript();
    }

    public interface IScriptRun : IScriptRunBase
    {
        ScriptPlatform Platform { get; set; }

        ScriptAssemblyKind AssemblyKind { get; set; }

        ScriptMode ScriptMode { get; set; }

        ScriptSource ScriptSource { get; }

        ScriptHost ScriptHost { get; }

        bool Compile();
    }
}

namespace Veldevik.Scripter.Common
{
    public interface IScriptRunBase
    {
        Veldevik.Scripter.ScriptLanguage ScriptLanguage { get; set; }

        /// <summary>True once the current sources compiled without errors.</summary>
        bool Compiled { get; }
    }
}
