using System;
using System.Runtime.CompilerServices;

namespace Veldevik.Scripter.Debugger
{
	/// <summary>
	/// A one-off target for running to a position, kept apart from the breakpoint collection and
	/// without its equality rules.
	/// </summary>
	public class RunToPositionBreakpoint
	{
		public RunToPositionBreakpoint(string fileName, int lineNumber)
		{
			FilePath = fileName;
			LineNumber = lineNumber;
		}

		public string FilePath { get; private set; }

		public int LineNumber { get; private set; }
	}

	public enum DebuggerState
	{
		/// <summary>
		/// Debugging is off.
		/// </summary>
        Off,
		/// <summary>
		/// Startup covers the time between a start request and the debuggee running.
		/// </summary>
		Startup,
		Running,
		/// <summary>
		/// Break means the debuggee is paused, for example at a breakpoint or after a step, not
		/// that debugging has ended.
		/// </summary>
		Break
	}

	public class StackFrame
    {
		public string Name { get; set; }

		public bool IsManaged { get; set; }

		/// <summary>
		/// Indicates whether a call stack frame belongs to user code.
		/// </summary>
		public bool IsMyCode { get; set; }

		/// <summary>
		/// Null when the frame has no source line, for example a frame that is not managed.
		/// </summary>
		public int? Line { get; set; }

		public string File { get; set; }

		public bool IsTop { get; set; }

		/// <summary>
		/// The position of the frame in the call stack; IsTop marks the innermost frame.
		/// </summary>
		public int Index { get; set; }
	}

	public class ThreadInfo
	{
		public int ThreadId { get; set; }

		public string Title { get; set; }

		public bool IsActive { get; set; }


		/// <summary>
		/// Null when the thread has no known source position.
		/// </summary>
		public int? Line { get; set; }

		public string File { get; set; }

		/// <summary>
		/// Gets or sets flag indicating if a thread does not have any managed frames.
		/// </summary>
		public bool HasNoManagedFrames { get; set; }
	}
}
