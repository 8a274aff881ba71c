using System.Collections.Generic;

namespace Veldevik.Scripter.Debugger.ExpressionEvaluation.CodeCompletion
{
	/// <summary>
	/// Provides method for producing symbol recommendation list in some context.
	/// </summary>
	/// <seealso cref="ICodeCompletionService"/>
	public interface ISymbolRecommender
	{
		/// <summary>
		/// Gets recommended symbols for a given context.
		/// </summary>
		/// <param name="expressionToEvaluate">The expression to produce symbol results per.</param>
		/// <param name="positionInExpression">The position in the expression to produce symbol results per.</param>
		/// <param name="excludeKeywords">Whether to exclude keywords from symbol evaluation results.</param>
		IEnumerable<Symbol> GetRecommendedSymbols(string expressionToEvaluate, int positionInExpression, bool excludeKeywords);
	}
}
