using System;
using Veldevik.Scripter;

namespace Veldevik.Scripter.Debugger.UI
{
    /// <summary>
    /// Event arguments for the error click event.
    /// </summary>
    public class ErrorClickEventArgs : EventArgs
    {
        /// <summary>
        /// Gets or sets the error.
        /// </summary>
        public ScriptCompilationDiagnostic Error { get; set; }
    }
}
