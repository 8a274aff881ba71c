using System;

namespace Veldevik.Scripter.Debugger.UI
{
    /// <summary>
    /// Event arguments for a breakpoint deleted or switched on or off in the breakpoints window.
    /// </summary>
    public class BreakpointChangedEventArgs : EventArgs
    {
        /// <summary>
        /// Gets or sets the breakpoint.
        /// </summary>
        public Breakpoint Breakpoint { get; set; }
    }
}
