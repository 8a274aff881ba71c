using System;

using Veldevik.Scripter.Debugger.ExpressionEvaluation;

namespace Veldevik.Scripter.Debugger
{
	/// <summary>
	/// Tells an ExecutionStopped handler why execution halted; only Exception comes with an
	/// exception description.
	/// </summary>
	public enum ExecutionStopReason
	{
		Break,
		BreakpointHit,
		StepComplete,
		Exception,
		/// <summary>
		/// Stopping after the next statement was moved is reported apart from a step or a
		/// breakpoint.
		/// </summary>
		SetNextStatement,
	}

	public class StartDebuggingOptions
	{
		/// <summary>
		/// Each read builds a new instance, so a caller that changes the result never alters the
		/// default seen by others.
		/// </summary>
		public static StartDebuggingOptions Default
		{
            get
            {
                return new StartDebuggingOptions
                {
                    BreakOnStart = true
                };
            }
		}

		/// <summary>
		/// If true debugging will break on first statement. If false - the debugged
		/// program will run until first breakpoint.
		/// </summary>
		public bool BreakOnStart { get; set; }

		/// <summary>
		/// Arguments that will be passed to the program on start.
		/// </summary>
		public string[] Arguments { get; set; }

		/// <summary>
		/// Optional: host of debugged application.
		/// </summary>
		public string HostApplication { get; set; }

		/// <summary>
		/// Optional: a list of files that are going to be treated as "my code".
		/// </summary>
		public string[] MyCodeModules { get; set; }
	}
}
