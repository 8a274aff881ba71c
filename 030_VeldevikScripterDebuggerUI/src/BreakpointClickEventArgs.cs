using System;

namespace Veldevik.Scripter.Debugger.UI
{
    /// <summary>
    /// Event arguments for the breakpoint click event.
    /// </summary>
    public class BreakpointClickEventArgs : EventArgs
    {
        /// <summary>
        /// Gets or sets the breakpoint profile.
        /// </summary>
        public Breakpoint Breakpoint { get; set; }
    }
}
