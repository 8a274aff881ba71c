using System;

namespace Veldevik.Scripter.Debugger.UI
{
    /// <summary>
    /// Event arguments for the call stack click event.
    /// </summary>
    public class CallStackClickEventArgs : EventArgs
    {
        /// <summary>
        /// Gets or sets the stack frame.
        /// </summary>
        public StackFrame StackFrame { get; set; }
    }
}
