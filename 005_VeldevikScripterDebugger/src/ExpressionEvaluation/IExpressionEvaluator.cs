using Veldevik.Common;
using Veldevik.Scripter.Debugger.ExpressionEvaluation.CodeCompletion;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace Veldevik.Scripter.Debugger.ExpressionEvaluation
{
	/// <summary>
	/// Children can only be asked for once their parent expression has been evaluated.
	/// </summary>
	public interface IExpressionEvaluator
	{
		/// <summary>
		/// Evaluates the given expression and returns structured result.
		/// </summary>
		Task<EvaluationResult> EvaluateExpressionAsync(string expression, System.Threading.CancellationToken cancellationToken = default(System.Threading.CancellationToken));

		/// <summary>
		/// Evaluates current exception and returns structured result with its details.
		/// </summary>
		/// <remarks>
		/// Usual evaluation expression is $exception.
		/// </remarks>
		Task<EvaluationResult> EvaluateCurrentExceptionAsync(System.Threading.CancellationToken cancellationToken = default(System.Threading.CancellationToken));

		/// <summary>
		/// Evaluates child nodes for a evaluated expression (it should be evaluated before as a parent).
		/// </summary>
		/// <param name="expression">Parent expression to find child nodes per.</param>
		/// <returns>Collection of structured evalution result objects.</returns>
		Task<IEnumerable<EvaluationResult>> EvaluateChildrenAsync(string expression, System.Threading.CancellationToken cancellationToken = default(System.Threading.CancellationToken));

        /// <summary>
        /// Gets code completion service for <see cref="IExpressionEvaluator"/>
        /// </summary>
        /// <param name="position">Position to obtain the code complention service for.
        ///  Can be null to use default settings.
        /// </param>
        ICodeCompletionService GetCodeCompletionService(ExecutionPosition position, KeyConfiguration keyConfiguration = null);
    }
}
