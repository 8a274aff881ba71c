using System.Threading.Tasks;

namespace Veldevik.Scripter.Debugger
{
	/// <summary>
	/// The debugger of scripts that run in a process of their own or in a process the debugger
	/// attaches to.
	/// </summary>
	public interface IScriptDebugger : IScriptDebuggerBase
	{
		/// <summary>
		/// Attaches to a running process that runs, or is about to run, a script compiled in
		/// <see cref="Veldevik.Scripter.ScriptMode.Debug"/> mode. Breakpoints already set apply at
		/// once.
		/// </summary>
		/// <param name="processId">Id of the process to attach to.</param>
		/// <param name="options">Options; <see cref="StartDebuggingOptions.MyCodeModules"/> names the
		/// modules treated as user code.</param>
		Task AttachToProcessAsync(int processId, StartDebuggingOptions options);

		/// <summary>
		/// Retrieves the threads of the debuggee that run script code.
		/// </summary>
		Task<ThreadsRetrievalResult> GetThreadsAsync();
	}
}
