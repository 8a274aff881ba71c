/*
 * Holds an exception's type, message and evaluation expression; ToString joins type and message
 * with a colon.
 */
namespace Veldevik.Scripter.Debugger
{
	public class ExceptionDescription
	{
		public string ExceptionType { get; set; }

		public string Message { get; set; }

		public string ExceptionEvaluationExpression { get; set; }

		public override string ToString()
		{
			return $"{ExceptionType}: {Message}";
		}
	}
}
