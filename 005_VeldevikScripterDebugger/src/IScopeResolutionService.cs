using System.Collections.Generic;
using System.Drawing;
using Veldevik.Scripter;
using Veldevik.Scripter.Common;

namespace Veldevik.Scripter.Debugger
{
	/// <summary>
	/// Provides scope extension to debugger's breakpoint resolution mechanism.
	/// </summary>
	/// <remarks>
	/// The debugger only has resolution on statement level. This means that you
	/// can place a breakpoint in any position in a source code file in statements.
	/// This service can be used to determine method-level position within a source code file.
	/// </remarks>
	public interface IScopeResolutionService
	{
		/// <summary>
		/// Drops state held about the scripts, so results after a reset reflect their current
		/// contents.
		/// </summary>
		void Reset();

		/// <summary>
		/// Gets method for a specific position in a script.
		/// </summary>
		/// <param name="fileName">File name to get the method name for.</param>
		/// <param name="position">Position within a file.</param>
		/// <param name="parameters">Parameters to search a method per.</param>
		/// <param name="includeParamNames">True if parameter names should be included within resulting method name.</param>
		/// <param name="includeParamTypes">True if parameter types should be included within resulting method name.</param>
		/// <returns>Found method name or null if none found.</returns>
		string GetMethodName(string fileName, System.Drawing.Point position, IList<string> parameters,
			bool includeParamNames = true, bool includeParamTypes = true);

		/// <summary>
		/// Gets file path relative to the current path.
		/// </summary>		
		string GetRelativeFilePath(string fileName);
	}
}
