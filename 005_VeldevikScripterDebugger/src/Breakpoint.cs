/*
 * A breakpoint keyed by file path, compared ignoring case, and line number; each change of its
 * enabled flag is passed to the owning breakpoint collection.
 */
using System;
using Veldevik.Common;

namespace Veldevik.Scripter.Debugger
{
	public class Breakpoint: ValueObject<Breakpoint>
	{
		IScriptBreakpoints owner;
		bool enabled = true;

		public Breakpoint(IScriptBreakpoints owner, string fileName, int lineNumber)
		{
			this.owner = owner;
			FilePath = fileName;
			LineNumber = lineNumber;
		}

		public bool Enabled
		{
			get
			{
				return this.enabled;
			}
			set
			{
				// The early return means the owner is told only of real changes.
				if (this.enabled == value)
					return;

				this.enabled = value;
				owner.EnableBreakpoint(this, this.enabled);
			}
		}

		public string FilePath { get; private set; }

		public int LineNumber { get; private set; }

		protected override bool EqualsCore(Breakpoint other)
		{
			return
				string.Equals(FilePath, other.FilePath, StringComparison.OrdinalIgnoreCase) &&
				(LineNumber == other.LineNumber);
		}

		protected override int GetHashCodeCore()
		{
			return (FilePath.ToLowerInvariant() + LineNumber).GetHashCode();
		}
	}
}
