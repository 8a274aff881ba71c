/*
 * Forwards expression evaluation, child listing, completion and signature queries to an agent in
 * the script's process, passing the debugger's current evaluation thread id and frame index with
 * each call. Each entry point first checks that an agent exists and the thread id is not negative;
 * if either check fails, it returns an error result, an empty list or null without calling the
 * agent. A RemotingException from the agent is handled the same way. Evaluation replies come back
 * as plain data records, and ToResult turns them into result objects. The message for the
 * not-stopped case depends on whether the debugger is running or has not started.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Remoting;
using System.Threading;
using Veldevik.Scripter.Debugger.ExpressionEvaluation.CodeCompletion;

namespace Veldevik.Scripter.Debugger.ExpressionEvaluation
{
    /// <summary>
    /// Evaluates expressions and lists the children of their values in the frame the debugger
    /// has selected; the evaluation itself runs in the script's process, by its agent.
    /// </summary>
    public class ExpressionEvaluationService
    {
        private readonly ScriptDebugger debugger;

        internal ExpressionEvaluationService(ScriptDebugger debugger)
        {
            this.debugger = debugger;
        }

        /// <summary>
        /// Evaluates an expression; a failure gives an <see cref="ErrorEvaluationResult"/>.
        /// </summary>
        public EvaluationResult EvaluateExpression(string expression, CancellationToken cancellationToken)
        {
            // Cancellation is checked only here, before the agent is called; the remote call
            // itself is not given the token.
            cancellationToken.ThrowIfCancellationRequested();
            var agent = debugger.Agent;
            // A negative thread id means no thread is selected for evaluation. The error keeps the
            // expression both as its expression and as its name.
            if (agent == null || debugger.EvaluationThreadId < 0)
                return new ErrorEvaluationResult(expression, expression, NotStoppedMessage);
            try
            {
                // Parsing and evaluation happen in the agent. The language flag and the
                // not-stopped message are sent along with the expression, and the reply record is
                // converted by ToResult.
                return ToResult(agent.Evaluate(debugger.EvaluationThreadId, debugger.EvaluationFrameIndex, expression, IsVisualBasic, NotStoppedMessage));
            }
            catch (RemotingException ex)
            {
                // The remoting failure's own message becomes the error text shown for the
                // expression.
                return new ErrorEvaluationResult(expression, expression, ex.Message);
            }
        }

        /// <summary>
        /// Lists the children of an expression's value: members, items, and the views of them.
        /// </summary>
        public IEnumerable<EvaluationResult> EvaluateChildren(string expression, EvaluationOptions options, CancellationToken cancellationToken)
        {
            cancellationToken.ThrowIfCancellationRequested();
            var agent = debugger.Agent;
            if (agent == null || debugger.EvaluationThreadId < 0)
                return new EvaluationResult[] { new ErrorEvaluationResult(expression, expression, NotStoppedMessage) };
            try
            {
                // Options cross to the agent as their int value. ToList converts every record
                // once, here, instead of again each time the caller enumerates the result.
                return agent.EvaluateChildren(debugger.EvaluationThreadId, debugger.EvaluationFrameIndex, expression, (int)options, IsVisualBasic, NotStoppedMessage)
                    .Select(ToResult).ToList();
            }
            catch (RemotingException ex)
            {
                return new EvaluationResult[] { new ErrorEvaluationResult(expression, expression, ex.Message) };
            }
        }

        /// <summary>
        /// Completion of names and member lists for expressions typed while stopped.
        /// </summary>
        public ICodeCompletionService GetCodeCompletionService(ExecutionPosition position, KeyConfiguration keyConfiguration)
        {
            // When no key configuration is given, a default picks its completion keys by the
            // script's language.
            return new AgentCodeCompletionService(debugger, keyConfiguration ?? new KeyConfiguration
            {
                CompletionKeys = IsVisualBasic ? KeyConfiguration.VisualBasicCompletionKeys : KeyConfiguration.DefaultCompletionKeys,
            });
        }

        private bool IsVisualBasic => debugger.Language == ScriptLanguage.VisualBasic;

        /// <summary>
        /// The running-state message is used only when the state is Running; every other state gets
        /// the not-started message.
        /// </summary>
        private string NotStoppedMessage => debugger.State == DebuggerState.Running
            ? ErrorMessages.UnableToEvaluteExpressionWhileRunning
            : ErrorMessages.UnableToEvaluteExpressionWhenNotStarted;

        /// <summary>
        /// Kind picks the result type. ValueKind builds a value result, casting the record's int
        /// member kind and visibility to their enums. GroupKind builds a group with its description
        /// and tag. Any other kind is read as an error carrying the record's message.
        /// </summary>
        internal static EvaluationResult ToResult(EvaluationData data)
        {
            switch (data.Kind)
            {
                case EvaluationData.ValueKind:
                    return new ValueEvaluationResult(data.Expression, data.Name,
                        new EvaluatedMemberMetadata(data.TypeFullName, (EvaluatedMemberKind)data.MemberKind, (EvaluatedMemberVisibility)data.Visibility, data.IsStatic),
                        data.Value, data.HasChildren);
                case EvaluationData.GroupKind:
                    return new GroupEvaluationResult(data.Expression, data.Name, data.Description, data.Tag);
                default:
                    return new ErrorEvaluationResult(data.Expression, data.Name, data.ErrorMessage);
            }
        }
    }

    /// <summary>
    /// Completion asked of the agent in the script's process.
    /// </summary>
    internal sealed class AgentCodeCompletionService : ICodeCompletionService, ISymbolRecommender, IParameterInfoProvider
    {
        private readonly ScriptDebugger debugger;

        public AgentCodeCompletionService(ScriptDebugger debugger, KeyConfiguration keyConfiguration)
        {
            this.debugger = debugger;
            KeyConfiguration = keyConfiguration;
        }

        /// <summary>
        /// One object serves as the service, its symbol recommender and its parameter-info
        /// provider, so each shares the same debugger and key configuration.
        /// </summary>
        public ISymbolRecommender SymbolRecommender => this;

        public IParameterInfoProvider ParameterInfoProvider => this;

        public KeyConfiguration KeyConfiguration { get; private set; }

        public IEnumerable<Symbol> GetRecommendedSymbols(string expressionToEvaluate, int positionInExpression, bool excludeKeywords)
        {
            var agent = debugger.Agent;
            // When not stopped, completion offers nothing instead of an error.
            if (agent == null || debugger.EvaluationThreadId < 0)
                return Enumerable.Empty<Symbol>();
            try
            {
                // The definition and summary arrive with each symbol, and the documentation
                // delegate only wraps them when asked. ToList runs the conversion inside the try
                // block.
                return agent.GetRecommendedSymbols(debugger.EvaluationThreadId, debugger.EvaluationFrameIndex, expressionToEvaluate,
                        positionInExpression, excludeKeywords, debugger.Language == ScriptLanguage.VisualBasic)
                    .Select(s => new Symbol((SymbolKind)s.Kind, s.Name, () => new SymbolDocumentation(s.Definition, s.Summary)))
                    .ToList();
            }
            catch (RemotingException)
            {
                return Enumerable.Empty<Symbol>();
            }
        }

        public ParameterInfo GetParameterInfo(string expressionToEvaluate, int positionInExpression)
        {
            var agent = debugger.Agent;
            if (agent == null || debugger.EvaluationThreadId < 0)
                return null;
            SignatureData[] signatures;
            try
            {
                signatures = agent.GetSignatures(debugger.EvaluationThreadId, debugger.EvaluationFrameIndex, expressionToEvaluate,
                    positionInExpression, debugger.Language == ScriptLanguage.VisualBasic);
            }
            catch (RemotingException)
            {
                return null;
            }
            // Having no signatures is treated the same as not being stopped: no parameter info.
            if (signatures.Length == 0)
                return null;
            // Parameter types are matched to parameter names by position, so each signature needs
            // at least as many types as names. Documentation strings are left empty.
            return new ParameterInfo(signatures.Select(s => new ParameterInfo.Symbol(s.Name, string.Empty, s.ReturnType,
                s.ParameterNames.Select((n, i) => new ParameterInfo.Symbol.Parameter(n, string.Empty, s.ParameterTypes[i])).ToList(),
                s.CurrentParameterIndex)).ToList(), 0);
        }

        /// <summary>
        /// Formatting reuses the script editor's static formatter, so both show parameter info the
        /// same way.
        /// </summary>
        public string GetFormattedParameterInfoSymbolString(ParameterInfo parameterInfo, int currentSymbolIndex)
        {
            return ScriptCodeCompletionService.FormatParameterInfo(parameterInfo, currentSymbolIndex);
        }
    }
}
