using System;

namespace Veldevik.Scripter.Debugger.ExpressionEvaluation
{
	/// <summary>
	/// How the children of an evaluated value are listed.
	/// </summary>
	[Flags]
	public enum EvaluationOptions
	{
		/// <summary>
		/// Public instance members, with non-public and static members, raw and results views in
		/// groups of their own.
		/// </summary>
		None = 0,

		/// <summary>
		/// Every member, public or not, instance or static, in one flat list without groups.
		/// </summary>
		LegacyAllMembersMode = 1,
	}
}
