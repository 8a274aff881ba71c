using System;
using System.Collections.Generic;

namespace Veldevik.Scripter.Debugger.ExpressionEvaluation.CodeCompletion
{
	public class ParameterInfo
	{
		public ParameterInfo(IReadOnlyList<Symbol> symbols, int deducedCurrentSymbolIndex)
		{
			Symbols = symbols;
			DeducedCurrentSymbolIndex = deducedCurrentSymbolIndex;
		}

		/// <summary>
		/// Gets the list of symbols identified by the parameter info provider.
		/// </summary>
		public IReadOnlyList<Symbol> Symbols { get; private set; }

		/// <summary>
		/// Gets the deduced index of the current symbol (parameter decleration). 
		/// This is deduced by the provider based on the position in the expression, 
		/// but the host may set it based on other criteria.
		/// </summary>
		public int DeducedCurrentSymbolIndex { get; private set; }

		/// <summary>
		/// Returns a new instance with the index kept; ParameterInfo and its symbols never change
		/// after construction.
		/// </summary>
		public ParameterInfo WithSymbols(IReadOnlyList<Symbol> symbols)
		{
			return new ParameterInfo(symbols, DeducedCurrentSymbolIndex);
		}

		/// <summary>
		/// One candidate signature; CurrentParameterIndex marks the parameter being typed.
		/// </summary>
		public class Symbol
		{
			public Symbol(string name, string description, string returnType, IReadOnlyList<Parameter> parameters, int currentParameterIndex)
			{
				Name = name;
				Description = description;
				ReturnType = returnType;
				Parameters = parameters;
				CurrentParameterIndex = currentParameterIndex;
			}

			public string Name { get; private set; }

			public string Description { get; private set; }

			public string ReturnType { get; private set; }

			public IReadOnlyList<Parameter> Parameters { get; private set; }

			public int CurrentParameterIndex { get; private set; }

			public Symbol WithDescription(string description)
			{
				return new Symbol(Name, description, ReturnType, Parameters, CurrentParameterIndex);
			}

			public Symbol WithParameters(IReadOnlyList<Parameter> parameters)
			{
				return new Symbol(Name, Description, ReturnType, parameters, CurrentParameterIndex);
			}

			public class Parameter
			{
				public Parameter(string name, string description, string type)
				{
					Name = name;
					Description = description;
					Type = type;
				}

				public string Name { get; private set; }

				public string Description { get; private set; }

				public string Type { get; private set; }

				public Parameter WithDescription(string description)
				{
					return new Parameter(Name, description, Type);
				}
			}
		}
	}
}
