using Veldevik.Scripter;

namespace Veldevik.Scripter.Debugger
{
	/// <summary>
	/// What the debugger may ask of the process that hosts a debugged script, through
	/// <see cref="DebuggerCommunication"/>: compile the script, run it, stop it.
	/// </summary>
	public interface IScriptDebuggerRemoteControl
	{
		/// <summary>
		/// Compiles the script; the delegate receives the outcome.
		/// </summary>
		void CompileScript(ScriptCompiledDelegate onScriptCompiled);

		bool IsScriptRunning();

		/// <summary>
		/// Starts the compiled script; the delegate is called when it has finished.
		/// </summary>
		void StartScript(ScriptFinishedDelegate onScriptFinished);

		void StopScript();
	}
}
