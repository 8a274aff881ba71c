using System;

namespace Veldevik.Scripter.Debugger.ExpressionEvaluation
{
    /// <summary>
    /// What an expression is evaluated against: the selected frame, the current exception and the
    /// script's language.
    /// </summary>
    internal sealed class EvaluationContext
    {
        public EvaluationContext(ScriptDebuggeeFrame frame, Exception exception, bool isVisualBasic, string notStoppedMessage)
        {
            Frame = frame;
            Exception = exception;
            IsVisualBasic = isVisualBasic;
            NotStoppedMessage = notStoppedMessage;
        }

        public ScriptDebuggeeFrame Frame { get; private set; }

        public Exception Exception { get; private set; }

        public bool IsVisualBasic { get; private set; }

        /// <summary>
        /// The message given when there is no frame to evaluate in.
        /// </summary>
        public string NotStoppedMessage { get; private set; }
    }
}
