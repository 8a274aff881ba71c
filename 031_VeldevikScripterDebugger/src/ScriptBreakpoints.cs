/*
 * Keeps the script's breakpoint list and forwards each add, remove and enable to the debugger only
 * while the debugger is started, so breakpoints set beforehand stay in the list.
 */
using System.Collections.Generic;
using System.Linq;

namespace Veldevik.Scripter.Debugger
{
    /// <summary>
    /// Implements an interface to control script's breakpoints.
    /// </summary>
    public class ScriptBreakpoints : IScriptBreakpoints
    {
        private List<Breakpoint> breakpoints = new List<Breakpoint>();

        public ScriptBreakpoints(ScriptDebugger debugger)
        {
            Debugger = debugger;
        }

        public ScriptDebugger Debugger { get; private set; }

        public Breakpoint[] Breakpoints
        {
            // Returns a copy, so callers can iterate it while breakpoints are removed.
            get { return breakpoints.ToArray(); }
        }
        
        public void AddBreakpoint(string filePath, int lineNumber)
        {
            breakpoints.Add(new Breakpoint(this, filePath, lineNumber));

            if (Debugger.IsStarted)
                Debugger.AddBreakpoint(filePath, lineNumber);
        }

        public void RemoveBreakpoint(Breakpoint breakpoint)
        {
            // Matches by file and line rather than by reference and removes the first match; First
            // throws if nothing matches.
            breakpoints.Remove(breakpoints.First(x => x.LineNumber == breakpoint.LineNumber && x.FilePath == breakpoint.FilePath));

            if (Debugger.IsStarted)
                Debugger.RemoveBreakpoint(breakpoint.FilePath, breakpoint.LineNumber);
        }

        public void RemoveBreakpoints(IList<Breakpoint> breakpoints)
        {
            // Iterates the argument, which hides the field of the same name.
            foreach (var item in breakpoints)
                RemoveBreakpoint(item);
        }

        public void Clear()
        {
            // Loops over the copied array, so removing from the list inside the loop is allowed.
            foreach (var item in Breakpoints)
                RemoveBreakpoint(item);
        }

        public void EnableBreakpoint(Breakpoint breakpoint, bool enable)
        {
            if (Debugger.IsStarted)
                Debugger.EnableBreakpoint(breakpoint.FilePath, breakpoint.LineNumber, enable);
        }
    }
}
