using System.Collections.Generic;

namespace Veldevik.Scripter.Debugger.ExpressionEvaluation.CodeCompletion
{
	/// <summary>
	/// Provides structure regarding usage of keys by <see cref="ICodeCompletionService"/> (<see cref="IParameterInfoProvider"/> and <see cref="ISymbolRecommender"/>).
	/// </summary>
	/// <example>
	/// An example is the debugger immediate window. When parameter info gets complete when a '<code>)</code>' character 
	/// gets typed to the command text box, the most obvious way to accomplish this is listening to the 
	/// '<code>)</code>' key all the time to determine when to complete. Using <see cref="KeyConfiguration"/> though, 
	/// the inventer of the service can determine which kind of characters to subscribe response to, 
	/// which can yield performance improvement due to less keys that gets subscribed to. Further, 
	/// if we want to focus primarily on quality recommendation in debugger watch expression window, 
	/// we could similarly determine a bunch of special characters to subscribe actions to, using this class.
	/// </example>
	public class KeyConfiguration
	{
		/// <summary>
		/// Typing any of these characters may open completion; letters are included so that typing
		/// an identifier offers matches.
		/// </summary>
		public static readonly char[] DefaultCompletionKeys = ".(<[/abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ= ".ToCharArray();
		/// <summary>
		/// An alternative set for Visual Basic, which adds comma, quote and greater-than and leaves
		/// out the bracket and slash.
		/// </summary>
		public static readonly char[] VisualBasicCompletionKeys = ".(=,<>'abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ ".ToCharArray();

		char[] completionKeys = null;
		ISet<char> codeCompletionKeys = null;
		readonly char[] expressionSeparators = "{}[]().,:;+-*/%&|^!=<>?@#\\ ".ToCharArray();
		/// <summary>
		/// Only a dot triggers completion without keywords, since after member access only members
		/// are valid.
		/// </summary>
		readonly ISet<char> excludeKeywordsCodeCompletionKeys = new HashSet<char>(".".ToCharArray());

		public char[] CompletionKeys
		{
			// A null value falls back to the defaults, so assigning null restores the default
			// keys.
			get { return this.completionKeys ?? DefaultCompletionKeys; }
			set { this.completionKeys = value; }
		}

		/// <summary>
		/// Determines which keys a command insert feature (parameter info recommender) is to subscribe to.
		/// </summary>
		public ISet<char> CodeCompletionKeys
		{
			get
			{
				// The set is built once on first read; CompletionKeys assigned later does not
				// change it.
				if (this.codeCompletionKeys == null)
					this.codeCompletionKeys = new HashSet<char>(this.CompletionKeys);
				return this.codeCompletionKeys;
			}
		}

		public virtual char[] ExpressionSeparators { get { return this.expressionSeparators; } }
		public virtual ISet<char> ExcludeKeywordsCodeCompletionKeys { get { return this.excludeKeywordsCodeCompletionKeys; } }
		public bool PrioritizeCaseSensitiveMatch { get; set; }
	}
}
