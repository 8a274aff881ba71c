using System;
using System.Linq;

namespace Veldevik.Scripter.Debugger
{
	/// <summary>
	/// Provides attributes for <see cref="IScriptDebuggerBase.DebuggerErrorOccured"/> event.
	/// </summary>
	public class DebuggerErrorOccuredEventArgs : EventArgs
	{
		/// <summary>
		/// The error the debugger raised; it is set by the sender and may be null if none was
		/// given.
		/// </summary>
		public Exception Exception { get; set; }
	}

	/// <summary>
	/// Provides attributes for <see cref="IScriptDebuggerBase.ActiveThreadChanged"/>.
	/// </summary>
	public class ActiveThreadChangedEventArgs : EventArgs
	{
		public ThreadInfo ActivatedThread { get; set; }

		public ThreadInfo DeactivatedThread { get; set; }

		/// <summary>
		/// Set when switching threads failed; the thread values may then be incomplete.
		/// </summary>
		public string ErrorMessage { get; set; }
	}

	/// <summary>
	/// The expression is fixed at construction; ExpandValues asks for child values along with the
	/// result.
	/// </summary>
	public class ExpressionEvaluationRequest
	{
		public ExpressionEvaluationRequest(string expression)
		{
			Expression = expression;
		}

		public string Expression { get; private set; }

		public bool ExpandValues { get; set; }
	}

	/// <summary>
	/// Provides attributes for retrieve threads.
	/// </summary>
	public class ThreadsRetrievalResult : EventArgs
	{
		/// <summary>
		/// Starts with an empty array so a caller can enumerate Threads without a null check.
		/// </summary>
		public ThreadsRetrievalResult()
		{
			Threads = new ThreadInfo[0];
		}

		public ThreadInfo[] Threads { get; set; }
	}

	/// <summary>
	/// Provides attributes for <see cref="IScriptDebuggerBase.StateChanged"/> event.
	/// </summary>
	public class DebuggerStateChangedEventArgs : EventArgs
	{
		public DebuggerState OldState { get; set; }

		public DebuggerState NewState { get; set; }
	}

	/// <summary>
	/// Provides attributes for <see cref="IScriptDebuggerBase.GetVariablesInScopeAsync"/>.
	/// </summary>
	public class VariablesRetrievalResult
	{
		/// <summary>
		/// Starts with an empty array so an empty scope gives no names rather than null.
		/// </summary>
		public VariablesRetrievalResult()
		{
			VariableNames = new string[0];
		}

		public string[] VariableNames { get; set; }
	}

	/// <summary>
	/// Provides attributes for <see cref="IScriptDebuggerBase.LogMessageReceived"/> event.
	/// </summary>
	public class LogMessageReceivedEventArgs : EventArgs
	{
		public string Message { get; set; }
	}

	/// <summary>
	/// Provides attributes for <see cref="IScriptDebuggerBase.StackFrameSwitched"/> event.
	/// </summary>
	public class StackFrameSwitchedEventArgs : EventArgs
	{
		public StackFrame Frame { get; set; }

		/// <summary>
		/// Set when the frame switch failed, in which case Frame may not be the active frame.
		/// </summary>
		public string ErrorMessage { get; set; }
	}

	/// <summary>
	/// Provides attributes for retrieve stack frames from call stack.
	/// </summary>
	public class StackFramesRetrievalResult : EventArgs
	{
		/// <summary>
		/// Starts with an empty array so an empty or failed retrieval still enumerates safely.
		/// </summary>
		public StackFramesRetrievalResult()
		{
			Frames = new StackFrame[0];
		}

		public StackFrame[] Frames { get; set; }
	}

	/// <summary>
	/// Contains description of a single expression evaluation.
	/// </summary>
	public class ExpressionEvaluationResultItem
	{
		/// <summary>
		/// Gets the expression which is going to be evaluated.
		/// </summary>
		public string Expression { get; set; }

		/// <summary>
		/// Gets the evaluated value.
		/// </summary>
		public string Value { get; set; }

		/// <summary>
		/// Gets the resulted type.
		/// </summary>
		public string Type { get; set; }

		/// <summary>
		/// Indicates whether the evaluation result can be expanded to "child" result values.
		/// </summary>
		public bool CanExpand { get; set; }

		/// <summary>
		/// Set when evaluating this item failed; Value and Type may then be empty.
		/// </summary>
		public string ErrorMessage { get; set; }
	}

	/// <summary>
	/// Contains evaluation results of an expression.
	/// </summary>
	public class ExpressionEvaluationResult
	{
		/// <summary>
		/// Gets the result for evaluated an expression.
		/// </summary>
		public ExpressionEvaluationResultItem Result { get; set; }

		/// <summary>
		/// Gets the evaluation children result items.
		/// </summary>
		public ExpressionEvaluationResultItem[] Children { get; set; }

		/// <summary>
		/// The expression this result belongs to, matching one request when several are evaluated
		/// at once.
		/// </summary>
		public string Expression { get; set; }
	}

	/// <summary>
	/// Provides attributes for <see cref="IScriptDebuggerBase.DebuggingStopped"/> event
	/// </summary>
	public class DebuggingStoppedEventArgs : EventArgs
	{
	}

	/// <summary>
	/// Provides attributes for <see cref="IScriptDebuggerBase.DebuggingStarted"/> event
	/// </summary>
	public class DebuggingStartedEventArgs : EventArgs
	{
	}

	/// <summary>
	/// Provides attributes for <see cref="IScriptDebuggerBase.ExecutionResumed"/> event.
	/// </summary>
	public class ExecutionResumedEventArgs : EventArgs
	{
	}

	/// <summary>
	/// Provides attributes for <see cref="IScriptDebuggerBase.ExecutionStopped"/> event.
	/// </summary>
	public class ExecutionStoppedEventArgs : EventArgs
	{
		/// <summary>
		/// Where execution stopped; Exception is filled when StopReason is Exception.
		/// </summary>
		public ExecutionPosition Position { get; set; }

		public ExceptionDescription Exception { get; set; }

		public ExecutionStopReason StopReason { get; set; }
	}
}
