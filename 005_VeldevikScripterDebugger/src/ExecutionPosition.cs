/*
 * Locates the current execution point as a file, a line, and a span of start and end lines and
 * columns.
 */
namespace Veldevik.Scripter.Debugger
{
	public class ExecutionPosition
	{
		public string File { get; set; }

		public int Line { get; set; }

		public int StartLine { get; set; }

		public int EndLine { get; set; }
		public int StartColumn { get; set; }
		public int EndColumn { get; set; }
	}
}
