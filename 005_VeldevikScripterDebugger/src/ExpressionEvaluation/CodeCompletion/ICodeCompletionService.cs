using Veldevik.Scripter.Debugger.ExpressionEvaluation.CodeCompletion;

namespace Veldevik.Scripter.Debugger.ExpressionEvaluation.CodeCompletion
{
	/// <summary>
	/// Provides code completion information based on evaluation context.
	/// </summary>
	/// <remarks>
	/// Code completion service is based on evaluation context which used to initialize <see cref="IExpressionEvaluator"/>.
	/// If evaluation context loses some information (like source file or line number) then
	/// code completion service is not available.
	/// </remarks>
	public interface ICodeCompletionService
	{
		/// <summary>
		/// Gets recommendation service that produces list of symbols in some context.
		/// </summary>
		ISymbolRecommender SymbolRecommender { get; }

		/// <summary>
		/// Gets parameter info service that produces list of parameter names in some context.
		/// </summary>
		IParameterInfoProvider ParameterInfoProvider { get; }

		/// <summary>
		/// Gets <see cref="KeyConfiguration"/>.
		/// </summary>
		KeyConfiguration KeyConfiguration { get; }
	}
}
