using Veldevik.Scripter.Debugger.ExpressionEvaluation;
using Veldevik.Scripter.Debugger.ExpressionEvaluation.CodeCompletion;
using Veldevik.Scripter.Common;
using System.Threading.Tasks;
using System.Collections.Generic;
using System;
using System.Diagnostics.CodeAnalysis;
using Veldevik.Common;

namespace Veldevik.Scripter.Debugger
{
	/// <summary>
	/// Actions passed here run on the debugger thread; the second variant differs in how an
	/// exception from the action reaches the caller.
	/// </summary>
	public interface IDebuggerCommandDispatcher
	{
		Task ExecuteCommandInDebuggerThread(Action action);

		Task ExecuteCommandInDebuggerThreadAndMarshalException(Action action);
	}

	public interface IScriptDebuggerBase
	{
        IScriptBreakpoints Breakpoints { get; }
		/// <summary>
		/// Gets or sets delegate used to handle syncronous actions.
		/// </summary>
		/// <remarks>
		/// You should set it to appropriate action to prevent deadlocks in UI application.
		/// For example, in WPF application you can use:
		/// <code>
		/// debugger.EventsSyncAction = dlg => Dispatcher.Invoke(dlg);
		/// </code>
		/// </remarks>
		Action<Delegate> EventsSyncAction { get; set; }

		/// <summary>
		/// True once debugging has started; the State property gives the finer phase.
		/// </summary>
		bool IsStarted { get; }

        IScriptRunBase ScriptRun { get; }

		DebuggerState State { get; }
		ExpressionEvaluation.IExpressionEvaluator ExpressionEvaluator { get; }

		/// <summary>
		/// Gets IScopeResolutionService implementation used to determine
		/// scopes larger than statement in which the debug being performed.
		/// </summary>
		IScopeResolutionService ScopeResolutionService { get; }

		#region Events

		/// <summary>
		/// Handlers of these events may be raised through EventsSyncAction, so a UI host that sets
		/// it gets them on its own thread.
		/// </summary>
		event EventHandler<ActiveThreadChangedEventArgs> ActiveThreadChanged;
		event EventHandler<DebuggerErrorOccuredEventArgs> DebuggerErrorOccured;
		event EventHandler<DebuggingStartedEventArgs> DebuggingStarted;
		event EventHandler<DebuggingStoppedEventArgs> DebuggingStopped;
		event EventHandler<ExecutionResumedEventArgs> ExecutionResumed;
		event EventHandler<ExecutionStoppedEventArgs> ExecutionStopped;
		event EventHandler<LogMessageReceivedEventArgs> LogMessageReceived;
		event EventHandler<StackFrameSwitchedEventArgs> StackFrameSwitched;
		event EventHandler<DebuggerStateChangedEventArgs> StateChanged;

		#endregion

		#region Some actions

        /// <summary>
		/// Change currently selected thread for operations that require a context.
		/// </summary>
		void ActivateThread(int threadId);

        /// <summary>
        /// Starts debugging.
        /// </summary>
		void StartDebugging(StartDebuggingOptions options);

        /// <summary>
        /// Starts debugging with <see cref="StartDebuggingOptions.Default"/>.
        /// </summary>
        void StartDebugging();

        /// <summary>
        /// Break all started threads of debuggee.
        /// </summary>
        void Break();

		/// <summary>
		/// Continue the code execution.
		/// </summary>
		void Continue();

		/// <summary>
		/// Step into - execute next statement and enter if there's a method call
		/// </summary>
		void StepInto();

		/// <summary>
		/// Step out until the caller of current method is reached
		/// </summary>
		void StepOut();

		/// <summary>
		/// Step over - execute next statement and skip method call (if any)
		/// </summary>
		void StepOver();

		/// <summary>
		/// Stop the debugged program and terminate debugging.
		/// </summary>
		Task StopDebuggingAsync();

		/// <summary>
		/// Change current stack frame within the whole call stack to give access to local variables through GetVariablesInScopeAsync
		/// </summary>
		void SwitchToStackFrame(StackFrame frame);

		/// <summary>
		/// Set additional breakpoint to resume execution until this breakpoint is reached
		/// </summary>
		void SetRunToPositionBreakpoint(RunToPositionBreakpoint breakpoint);

		/// <summary>
		/// Try moving next statement in the specified source file line at a new position
		/// </summary>
		/// <param name="lineNumber">Line number</param>
        Task<Result> TrySetNextStatementAsync(int lineNumber);

		#endregion

		#region Some retrieve-information methods

		/// <summary>
		/// Retrieves the call stack.
		/// </summary>
		Task<StackFramesRetrievalResult> GetStackFramesAsync();

		/// <summary>
		/// Retrieves local variables that currently present in the active call stack frame.
		/// </summary>
		Task<VariablesRetrievalResult> GetVariablesInScopeAsync();

        /// <summary>
        /// Retrieves current script position.
        /// </summary>
		Task<ExecutionPosition> GetExecutionPositionAsync();

        #endregion

        #region Expression evaluation

        /// <summary>
		/// Evaluates an expression and getting as result a value on a <see cref="StackFrame"/>
		/// that currently switched through call the method <see cref="SwitchToStackFrame(StackFrame)"/>.
		/// </summary>
		/// <param name="request">The request containing the expression which will be evaluated.</param>
		Task<ExpressionEvaluationResult> EvaluateExpressionAsync(ExpressionEvaluationRequest request, System.Threading.CancellationToken cancellationToken = default(System.Threading.CancellationToken));

		/// <summary>
		/// Evaluates an expression and getting as result a value.
		/// Current debugger evaluation target is used as context for execution.
		/// </summary>
		Task<ExpressionEvaluationResult> EvaluateCurrentExceptionAsync(System.Threading.CancellationToken cancellationToken = default(System.Threading.CancellationToken));

		/// <summary>
		/// Evaluates multiple expressions at once.
		/// </summary>
		Task<IEnumerable<ExpressionEvaluationResult>> EvaluateExpressionsAsync(IEnumerable<ExpressionEvaluationRequest> requests, System.Threading.CancellationToken cancellationToken = default(System.Threading.CancellationToken));

        #endregion

        /// <summary>
        /// Clears temporary generated script modules.
        /// </summary>
        void ClearTemporaryGeneratedModules();
    }
}
