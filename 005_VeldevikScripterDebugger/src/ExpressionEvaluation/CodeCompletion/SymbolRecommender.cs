using System;

namespace Veldevik.Scripter.Debugger.ExpressionEvaluation.CodeCompletion
{
	/// <summary>
	/// Definition holds the signature text and Summary the describing text of a symbol.
	/// </summary>
	public class SymbolDocumentation
	{
		public SymbolDocumentation(string definition, string summary)
		{
			Definition = definition;
			Summary = summary;
		}

		public string Definition { get; private set; }

		public string Summary { get; private set; }
	}

	public class Symbol
	{
		public Symbol(SymbolKind kind, string name, Func<SymbolDocumentation> documentationFactory)
		{
			Kind = kind;
			Name = name;
			// The factory runs at most once and only when Documentation.Value is first read, so
			// costly parsing is skipped for symbols never shown.
			Documentation = new Lazy<SymbolDocumentation>(documentationFactory);
		}

		/// <summary>
		/// Gets the kind of the symbol.
		/// </summary>
		public SymbolKind Kind { get; private set; }

		/// <summary>
		/// Gets the name of the symbol.
		/// </summary>
		public string Name { get; private set; }

		/// <summary>
		/// Gets a lazy documentation producer object for the given symbol. 
		/// </summary>
		/// <remarks>
		/// Although not the case for all hosts, documentation is sometimes emitted in a markup format 
		/// that is not trivial to parse. In host (client) code, these kind of documentation strings 
		/// are usually parsed and formatted to be suitable for the client's context. Since documentation 
		/// might be costly to produce and translate to client's context, it is lazily produced. 
		/// If client does not access the property documentation, the parsing and emitting actually only stores a delegate.
		/// </remarks>
		public Lazy<SymbolDocumentation> Documentation { get; private set; }
	}
}
