/*
 * Evaluates debugger expressions in batches and wraps each outcome in a result shaped like its
 * request. Every public method funnels into the batch method. That method first checks that the
 * debugger is at a break, then runs all requests on the debugger thread through the dispatcher and
 * maps service results to result items. A failed expression becomes an error item inside its own
 * result, while a wrong debugger state yields one state-specific error result per request.
 */
using Veldevik.Scripter.Debugger.ExpressionEvaluation;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace Veldevik.Scripter.Debugger
{
    /// <summary>
    /// Provides access to expression evaluation in the new API format.
    /// </summary>
    internal class LegacyEvaluatorAdapter
    {
        /// <summary>
        /// The debugger's state gates evaluation, the dispatcher runs work on the debugger thread,
        /// and the service performs the evaluation itself.
        /// </summary>
        private readonly IScriptDebugger debugger;
        private readonly IDebuggerCommandDispatcher dispatcher;
        private readonly ExpressionEvaluationService expressionEvaluationService;

        public LegacyEvaluatorAdapter(
            IScriptDebugger debugger,
            IDebuggerCommandDispatcher dispatcher,
            ExpressionEvaluationService expressionEvaluationService)
        {
            this.debugger = debugger;
            this.dispatcher = dispatcher;
            this.expressionEvaluationService = expressionEvaluationService;
        }

        public async Task<ExpressionEvaluationResult> EvaluateCurrentExceptionAsync(CancellationToken cancellationToken = default)
        {
            // The "$exception" expression is evaluated with children expanded, so the result also
            // lists its child items.
            return await EvaluateExpressionAsync(new ExpressionEvaluationRequest("$exception") { ExpandValues = true }, cancellationToken);
        }

        public async Task<ExpressionEvaluationResult> EvaluateExpressionAsync(ExpressionEvaluationRequest request, CancellationToken cancellationToken = default)
        {
            // Single succeeds because both paths return exactly one result per request, so one
            // request gives one result.
            return (await EvaluateExpressionsAsync(new[] { request }, cancellationToken)).Single();
        }

        public async Task<IEnumerable<ExpressionEvaluationResult>> EvaluateExpressionsAsync(IEnumerable<ExpressionEvaluationRequest> requests, CancellationToken cancellationToken = default)
        {
            // This is an early state check. The returned sequence is lazy, so the state and error
            // message are read only when the caller enumerates it.
            if (debugger.State != DebuggerState.Break)
            {
                return GetInvalidStateEvaluationResult(requests);
            }

            var results = new List<ExpressionEvaluationResult>();

            Exception exception = null;
            // The delegate catches everything and stores it in exception, so results and failures
            // reach this thread through captured variables after the await.
            await dispatcher.ExecuteCommandInDebuggerThread(() =>
            {
                try
                {
                    // The state is checked again on the debugger thread because it can change
                    // before the command runs. Failing here aborts the whole batch, and the
                    // exception is rethrown to the caller.
                    if (debugger.State != DebuggerState.Break)
                    {
                        throw new Exception("Cannot evaluate expression when debuggee is running.");
                    }

                    foreach (var request in requests)
                    {
                        ExpressionEvaluationResult requestResult;

                        // With a try per request, a failing expression, or a result type
                        // MakeResultItem cannot map, turns only that request into an error result.
                        try
                        {
                            var result = expressionEvaluationService.EvaluateExpression(
                                request.Expression,
                                cancellationToken);

                            requestResult = new ExpressionEvaluationResult
                            {
                                Expression = request.Expression,
                                Result = MakeResultItem(result),
                            };

                            if (request.ExpandValues)
                            {
                                // Children are evaluated in the legacy all-members mode. An
                                // exception here also discards the value already built and yields
                                // an error result instead.
                                var children = expressionEvaluationService.EvaluateChildren(
                                    request.Expression,
                                    EvaluationOptions.LegacyAllMembersMode,
                                    cancellationToken);
                                requestResult.Children = children.Select(MakeResultItem).ToArray();
                            }
                        }
                        catch (Exception ex)
                        {
                            // Only the inner item carries the expression and message; the outer
                            // result's Expression is left unset.
                            requestResult = new ExpressionEvaluationResult
                            {
                                Result = new ExpressionEvaluationResultItem
                                {
                                    Expression = request.Expression,
                                    ErrorMessage = ex.Message,
                                }
                            };
                        }

                        results.Add(requestResult);
                    }
                }
                catch (Exception ex)
                {
                    exception = ex;
                }
            });

            if (exception != null)
            {
                throw exception;
            }

            return results;
        }

        private string GetInvalidStateEvaluationErrorMessage()
        {
            var state = debugger.State;

            // This relies on enum ordering, so any state below Running means debugging has not
            // started. Any other state besides Running reaches the throw below.
            if (state < DebuggerState.Running)
                return ErrorMessages.UnableToEvaluteExpressionWhenNotStarted;

            if (state == DebuggerState.Running)
                return ErrorMessages.UnableToEvaluteExpressionWhileRunning;

            throw new Exception();
        }

        /// <summary>
        /// Yields one error result per request, all with the same state message, which is computed
        /// on first enumeration.
        /// </summary>
        private IEnumerable<ExpressionEvaluationResult> GetInvalidStateEvaluationResult(IEnumerable<ExpressionEvaluationRequest> requests)
        {
            var errorMessage = GetInvalidStateEvaluationErrorMessage();

            foreach (var request in requests)
            {
                yield return new ExpressionEvaluationResult
                {
                    Expression = request.Expression,
                    Result = new ExpressionEvaluationResultItem
                    {
                        Expression = request.Expression,
                        ErrorMessage = errorMessage,
                    }
                };
            }
        }

        private ExpressionEvaluationResultItem MakeResultItem(EvaluationResult result)
        {
            // Only value and error results are mapped. For example, a value result supplies its
            // ValueString, full type name, name and whether it has children. Any other result type
            // throws.
            switch (result)
            {
                case ValueEvaluationResult valueResult:
                    return new ExpressionEvaluationResultItem
                    {
                        Value = valueResult.ValueString,
                        Type = valueResult.Metadata.TypeFullName,
                        Expression = valueResult.Name,
                        CanExpand = valueResult.HasChildren
                    };
                case ErrorEvaluationResult errorResult:
                    return new ExpressionEvaluationResultItem
                    {
                        ErrorMessage = errorResult.ErrorMessage,
                        Expression = errorResult.Name,
                    };
                default:
                    throw new Exception();
            }
        }
    }
}
