namespace Veldevik.Scripter.Debugger
{
	public class DebuggerConsts
	{
		/// <summary>
		/// Expression which used to evaluate the current exception of the debugger.
		/// </summary>
		public const string ExceptionEvaluationExpression = "$exception";

		/// <summary>
		/// A mutable static, not a constant, so hosts can change it at run time for every debugger
		/// in the process.
		/// </summary>
		public static int WaitForUserCodeInSeconds = 16;
	}
}
