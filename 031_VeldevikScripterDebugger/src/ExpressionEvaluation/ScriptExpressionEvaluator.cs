/*
 * Adapts the debugger's IExpressionEvaluator calls to ExpressionEvaluationService, running each
 * evaluation through the debugger's RunInDebuggerThread and returning its task. The current
 * exception is evaluated as an ordinary expression. Completion requests are forwarded directly.
 */
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Veldevik.Scripter.Debugger.ExpressionEvaluation.CodeCompletion;

namespace Veldevik.Scripter.Debugger.ExpressionEvaluation
{
    /// <summary>
    /// The debugger's <see cref="IExpressionEvaluator"/>: runs the evaluation service on the
    /// debugger thread; while the script runs, every expression gives an error result.
    /// </summary>
    internal sealed class ScriptExpressionEvaluator : IExpressionEvaluator
    {
        private readonly ScriptDebugger debugger;
        private readonly ExpressionEvaluationService service;

        public ScriptExpressionEvaluator(ScriptDebugger debugger, ExpressionEvaluationService service)
        {
            this.debugger = debugger;
            this.service = service;
        }

        public Task<EvaluationResult> EvaluateExpressionAsync(string expression, CancellationToken cancellationToken = default(CancellationToken))
        {
            return debugger.RunInDebuggerThread(() => service.EvaluateExpression(expression, cancellationToken));
        }

        public Task<EvaluationResult> EvaluateCurrentExceptionAsync(CancellationToken cancellationToken = default(CancellationToken))
        {
            // Uses a fixed expression, so the current exception takes the same evaluation path as
            // any watch.
            return EvaluateExpressionAsync(DebuggerConsts.ExceptionEvaluationExpression, cancellationToken);
        }

        public Task<IEnumerable<EvaluationResult>> EvaluateChildrenAsync(string expression, CancellationToken cancellationToken = default(CancellationToken))
        {
            // ToList materializes the children inside the delegate, so enumeration also happens on
            // the debugger thread.
            return debugger.RunInDebuggerThread(() =>
                (IEnumerable<EvaluationResult>)service.EvaluateChildren(expression, EvaluationOptions.None, cancellationToken).ToList());
        }

        public ICodeCompletionService GetCodeCompletionService(ExecutionPosition position, KeyConfiguration keyConfiguration = null)
        {
            // Forwarded without RunInDebuggerThread, on the caller's thread.
            return service.GetCodeCompletionService(position, keyConfiguration);
        }
    }
}
