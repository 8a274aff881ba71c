using Veldevik.Common;

namespace Veldevik.Scripter.Debugger.ExpressionEvaluation.CodeCompletion
{
	/// <summary>
	/// Provides method that produces parameter name list in some context.
	/// </summary>
	/// <seealso cref="ICodeCompletionService"/>
	public interface IParameterInfoProvider
	{
		/// <summary>
		/// Gets parameter info symbols in some context based on the expression and position in the expression.
		/// </summary>
		/// <param name="expressionToEvaluate">The expression to produce symbol results per.</param>
		/// <param name="positionInExpression">The position in the expression to produce symbol results per.</param>
		ParameterInfo GetParameterInfo(string expressionToEvaluate, int positionInExpression);

		/// <summary>
		/// Constructs formatted string that represents parameter info symbols based on current symbol index.
		/// </summary>
		/// <param name="parameterInfo">Parameter info with parameter symbols</param>
		/// <param name="currentSymbolIndex">Current parameter symbol index</param>
		string GetFormattedParameterInfoSymbolString(ParameterInfo parameterInfo, int currentSymbolIndex);
	}
}
