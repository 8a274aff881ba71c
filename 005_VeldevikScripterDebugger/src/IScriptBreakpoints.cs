using System.Collections.Generic;

namespace Veldevik.Scripter.Debugger
{
    /// <summary>
    /// Provides method for breakpoint registration.
    /// </summary>
	public interface IScriptBreakpoints
	{
        /// <summary>
        /// Gets an array of added breakpoints.
        /// </summary>
        Breakpoint[] Breakpoints { get; }

        /// <summary>
        /// Adds a breakpoint in a specific file position.
        /// </summary>
        void AddBreakpoint(string filePath, int lineNumber);

        /// <summary>
        /// Removes breakpoint from the collection of added breakpints.
        /// </summary>
        void RemoveBreakpoint(Breakpoint breakpoint);

        /// <summary>
        /// Removes breakpoints from the collection of added breakpints.
        /// </summary>
        void RemoveBreakpoints(IList<Breakpoint> breakpoints);

        /// <summary>
        /// Toggle enable/disable breakpoint.
        /// </summary>
        void EnableBreakpoint(Breakpoint breakpoint, bool enable);

        /// <summary>
        /// Clears all breakpoints.
        /// </summary>
        void Clear();

    }
}
