using System;

namespace Veldevik.Scripter.Debugger.ExpressionEvaluation.CodeCompletion
{
	/// <summary>
	/// The kind of a symbol.
	/// </summary>
	public enum SymbolKind
	{
		/// <summary>
		/// The member order fixes the numeric values of the enum, so keep new kinds at the end.
		/// </summary>
		Class, Method, Property, Field, Namespace, Constant, Keyword, Struct, Interface, Delegate, LocalOrParameter, Event, GenericParameter
	}
}
