/*
 * Models the result of evaluating a debugger expression: an abstract base holds the expression and
 * result name, and subclasses distinguish a failure with its message, a named group of members
 * identified by a tag, and a value with its rendered string, a children flag and type metadata.
 * The metadata adds the value's full type name, member kind, visibility and whether it is static.
 */
using Veldevik.Common;

namespace Veldevik.Scripter.Debugger.ExpressionEvaluation
{
	public class EvaluatedMemberMetadata
	{
		public EvaluatedMemberMetadata(string typeFullName, EvaluatedMemberKind kind, EvaluatedMemberVisibility visibility, bool isStatic)
		{
			TypeFullName = typeFullName;
			MemberKind = kind;
			Visibility = visibility;
			this.IsStatic = isStatic;
		}

		/// <summary>
		/// The fully qualified name of a type of the evaluated expression value.
		/// </summary>
		public string TypeFullName { get; private set; }

		public EvaluatedMemberKind MemberKind { get; private set; }

		public EvaluatedMemberVisibility Visibility { get; private set; }

		public bool IsStatic { get; }
	}

	public class ErrorEvaluationResult : EvaluationResult
	{
		/// <summary>
		/// The error message which evaluation is failed.
		/// </summary>
		public string ErrorMessage { get; private set; }

		public ErrorEvaluationResult(string expression, string name, string errorMessage) : base(expression, name)
		{
			ErrorMessage = errorMessage;
		}
	}

	/// <summary>
	/// Well-known tags for <see cref="GroupEvaluationResult"/>.
	/// </summary>
	public static class GroupEvaluationResultTags
	{
		/// <summary>
		/// Tags are plain strings matched against GroupEvaluationResult.Tag; its constructor
		/// accepts any string, not only these.
		/// </summary>
		public const string NonPublicMembers = "NonPublicMembers";
		public const string RawView = "RawView";
		public const string ResultsView = "ResultsView";
		public const string StaticMembers = "StaticMembers";
	}

	public class GroupEvaluationResult : EvaluationResult
	{
		public GroupEvaluationResult(string expression, string name, string description, string tag)
			: base(expression, name)
		{
			Description = description;
			Tag = tag;
		}

		public string Description { get; private set; }

		public string Tag { get; private set; }
	}

	public class ValueEvaluationResult : EvaluationResult
	{
		public ValueEvaluationResult(string expression, string name, EvaluatedMemberMetadata metadata, string valueString, bool hasChildren)
			: base(expression, name)
		{
			Metadata = metadata;
			ValueString = valueString;
			HasChildren = hasChildren;
		}

		public EvaluatedMemberMetadata Metadata { get; private set; }

		public string ValueString { get; private set; }

		/// <summary>
		/// This only signals that children exist; they are not held here and are fetched by a
		/// separate call such as EvaluateChildrenAsync.
		/// </summary>
		public bool HasChildren { get; private set; }
	}

	public enum EvaluatedMemberKind
	{
		/// <summary>
		/// Unknown comes first, so a default value of this enum, as of the visibility enum, reads
		/// as Unknown.
		/// </summary>
		Unknown,

		Property,

		Field
	}

	public enum EvaluatedMemberVisibility
	{
		Unknown,

		Public,

		Protected,

		Internal,

		Private
	}

	public abstract class EvaluationResult
	{
		/// <summary>
		/// Protected so only subclasses create results; neither argument is checked, so null values
		/// pass through unchanged.
		/// </summary>
		protected EvaluationResult(string expression, string name)
		{
			Expression = expression;
			Name = name;
		}

		/// <summary>
		/// The expression which used for evaluation.
		/// </summary>
		public string Expression { get; private set; }

		/// <summary>
		/// The name of the result value (if any).
		/// </summary>
		public string Name { get; private set; }
	}
}
