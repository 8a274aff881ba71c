/*
 * Evaluates debugger expressions against the current frame and expands their values into child
 * rows for a watch tree. Each public call first takes an EvaluationContext from the provider. It
 * then parses the text with ExpressionReader and turns values into results through
 * MakeValueResult. Child rows carry expressions built as text, such as "a.b", "a[0]" or "a#" plus
 * a group name, so that expanding a row later goes back through EvaluateChildren with that text.
 * Members are read by reflection, and a member that throws becomes an error row instead of ending
 * the list.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Threading;
using Veldevik.Scripter.Debugger.ExpressionEvaluation.CodeCompletion;

namespace Veldevik.Scripter.Debugger.ExpressionEvaluation
{
    /// <summary>
    /// Evaluates expressions and lists the children of their values in a stopped frame, in the
    /// process that runs the script.
    /// </summary>
    internal class FrameEvaluator
    {
        /// <summary>
        /// Caps only list items and dictionary entries; member lists from AddMembers are not
        /// capped.
        /// </summary>
        private const int MaxChildren = 1000;

        /// <summary>
        /// Called once at the start of each public operation, so every evaluation uses whatever
        /// context the provider returns at that moment.
        /// </summary>
        private readonly Func<EvaluationContext> contextProvider;

        public FrameEvaluator(Func<EvaluationContext> contextProvider)
        {
            this.contextProvider = contextProvider;
        }

        /// <summary>
        /// Evaluates an expression; a failure gives an <see cref="ErrorEvaluationResult"/>.
        /// </summary>
        public EvaluationResult EvaluateExpression(string expression, CancellationToken cancellationToken)
        {
            // Cancellation is checked only before parsing; the reader is not given the token.
            cancellationToken.ThrowIfCancellationRequested();
            var context = CreateContext();
            try
            {
                // Only EvaluationException becomes an error result; any other exception from the
                // reader propagates to the caller.
                var value = new ExpressionReader(expression, context).Evaluate();
                return MakeValueResult(expression, expression, value, context);
            }
            catch (EvaluationException ex)
            {
                return new ErrorEvaluationResult(expression, expression, ex.Message);
            }
        }

        /// <summary>
        /// Lists the children of an expression's value: members, items, and the views of them.
        /// </summary>
        public IEnumerable<EvaluationResult> EvaluateChildren(string expression, EvaluationOptions options, CancellationToken cancellationToken)
        {
            var context = CreateContext();
            EvaluatedValue parent;
            try
            {
                // The parent is evaluated again from its text, so the rows reflect the frame's
                // values at the time of expansion.
                parent = new ExpressionReader(expression, context).Evaluate();
            }
            catch (EvaluationException ex)
            {
                return new EvaluationResult[] { new ErrorEvaluationResult(expression, expression, ex.Message) };
            }

            // Children of a NonPublic, Static or Raw group are addressed from the underlying
            // value: "obj#" + NonPublicGroup yields child expressions like "obj.field".
            var baseExpression = StripGroup(expression);
            var results = new List<EvaluationResult>();
            var value = parent.Value;
            var type = parent.Type;
            // In legacy mode all members are listed flat and no Raw, Non-Public, Static or Results
            // group rows are added.
            var legacy = (options & EvaluationOptions.LegacyAllMembersMode) != 0;

            // When the expression ends in a group, only that group's contents are listed. Static
            // members need no instance, so null is passed. The Results case keeps the full
            // expression, so items read as "seq#" + ResultsGroup + "[0]" and are reached again
            // through the enumerated sequence.
            switch (parent.Group)
            {
                case ExpressionReader.NonPublicGroup:
                    AddMembers(results, baseExpression, value, type, BindingFlags.Instance | BindingFlags.NonPublic, context, cancellationToken);
                    return results;
                case ExpressionReader.StaticGroup:
                    AddMembers(results, baseExpression, null, type, BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic, context, cancellationToken);
                    return results;
                case ExpressionReader.RawGroup:
                    AddObjectMembers(results, baseExpression, value, type, legacy, context, cancellationToken);
                    return results;
                case ExpressionReader.ResultsGroup:
                    AddItems(results, expression, (IList)value, context, cancellationToken);
                    return results;
            }

            // Null and scalar values (see HasChildren) expand to an empty list.
            if (value == null || !HasChildren(value))
                return results;

            var list = value as IList;
            var dictionary = value as IDictionary;
            // A single index cannot address a multi-dimensional array, so such arrays skip item
            // listing. They fall to the object branch, which also offers a Results View because
            // Array is enumerable.
            if (list != null && !(value is Array && ((Array)value).Rank > 1))
            {
                AddItems(results, baseExpression, list, context, cancellationToken);
                // Arrays get no Raw View; other lists get one after their items.
                if (!legacy && !(value is Array))
                    results.Add(new GroupEvaluationResult(baseExpression + "#" + ExpressionReader.RawGroup, "Raw View", "The members of the list", GroupEvaluationResultTags.RawView));
            }
            else if (dictionary != null)
            {
                foreach (DictionaryEntry entry in dictionary)
                {
                    cancellationToken.ThrowIfCancellationRequested();
                    if (results.Count >= MaxChildren)
                        break;
                    // If the key has no literal form, the row is named from Convert.ToString and
                    // its expression points to the dictionary's Raw group instead of an indexer.
                    // Example: a C# string key a"b gives name ["a\"b"] and expression d["a\"b"].
                    var key = FormatLiteral(entry.Key, context);
                    var name = "[" + (key ?? Convert.ToString(entry.Key, CultureInfo.InvariantCulture)) + "]";
                    var childExpression = key != null ? baseExpression + "[" + key + "]" : baseExpression + "#" + ExpressionReader.RawGroup;
                    results.Add(MakeValueResult(childExpression, name, new EvaluatedValue(entry.Value, null), context));
                }
                if (!legacy)
                    results.Add(new GroupEvaluationResult(baseExpression + "#" + ExpressionReader.RawGroup, "Raw View", "The members of the dictionary", GroupEvaluationResultTags.RawView));
            }
            else
            {
                AddObjectMembers(results, baseExpression, value, type, legacy, context, cancellationToken);
                if (!legacy && value is IEnumerable && !(value is string))
                    results.Add(new GroupEvaluationResult(baseExpression + "#" + ExpressionReader.ResultsGroup, "Results View", "Expanding the Results View enumerates the sequence", GroupEvaluationResultTags.ResultsView));
            }
            return results;
        }

        /// <summary>
        /// Internal so the completion service can evaluate with the same context source.
        /// </summary>
        internal EvaluationContext CreateContext()
        {
            return contextProvider();
        }

        /// <summary>
        /// Evaluates an expression for completion; null when it has no value.
        /// </summary>
        internal EvaluatedValue TryEvaluate(string expression, EvaluationContext context)
        {
            // Returns null only for EvaluationException; other exceptions still propagate.
            try
            {
                return new ExpressionReader(expression, context).Evaluate();
            }
            catch (EvaluationException)
            {
                return null;
            }
        }

        private void AddObjectMembers(List<EvaluationResult> results, string baseExpression, object value, Type type, bool legacy,
            EvaluationContext context, CancellationToken cancellationToken)
        {
            // Legacy mode puts instance and static members of every visibility into one list.
            if (legacy)
            {
                AddMembers(results, baseExpression, value, type, BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic, context, cancellationToken);
                return;
            }

            AddMembers(results, baseExpression, value, type, BindingFlags.Instance | BindingFlags.Public, context, cancellationToken);
            // GetMembers is called here only to decide whether the group row is worth showing; the
            // members themselves are listed when the group is expanded.
            if (GetMembers(type, BindingFlags.Instance | BindingFlags.NonPublic).Any())
                results.Add(new GroupEvaluationResult(baseExpression + "#" + ExpressionReader.NonPublicGroup, "Non-Public members", "Members that are not public", GroupEvaluationResultTags.NonPublicMembers));
            if (GetMembers(type, BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic).Any())
                results.Add(new GroupEvaluationResult(baseExpression + "#" + ExpressionReader.StaticGroup, "Static members", "Members shared by the type", GroupEvaluationResultTags.StaticMembers));
        }

        private void AddMembers(List<EvaluationResult> results, string baseExpression, object value, Type type, BindingFlags flags,
            EvaluationContext context, CancellationToken cancellationToken)
        {
            // The cancellation check runs before each member because getters can be slow.
            foreach (var member in GetMembers(type, flags))
            {
                cancellationToken.ThrowIfCancellationRequested();
                var childExpression = baseExpression + "." + member.Name;
                try
                {
                    var field = member as FieldInfo;
                    object memberValue;
                    Type memberType;
                    if (field != null)
                    {
                        // Static fields are read with a null target.
                        memberValue = field.GetValue(field.IsStatic ? null : value);
                        memberType = field.FieldType;
                    }
                    else
                    {
                        var property = (PropertyInfo)member;
                        // GetMembers returns only properties that have a getter, so
                        // GetGetMethod(true) is not null here; the getter's static flag decides
                        // the target.
                        memberValue = property.GetValue(property.GetGetMethod(true).IsStatic ? null : value, null);
                        memberType = property.PropertyType;
                    }
                    // The member is passed along so the row's metadata can report its kind,
                    // visibility and static flag.
                    results.Add(MakeValueResult(childExpression, member.Name, new EvaluatedValue(memberValue, memberType, member), context));
                }
                catch (Exception ex)
                {
                    // Reflection wraps a getter's exception in TargetInvocationException. The
                    // inner exception is reported instead, giving messages like "The evaluation
                    // threw InvalidOperationException: …".
                    var inner = ex is TargetInvocationException && ex.InnerException != null ? ex.InnerException : ex;
                    results.Add(new ErrorEvaluationResult(childExpression, member.Name,
                        string.Format("The evaluation threw {0}: {1}", inner.GetType().Name, inner.Message)));
                }
            }
        }

        private void AddItems(List<EvaluationResult> results, string baseExpression, IList list, EvaluationContext context, CancellationToken cancellationToken)
        {
            // The declared element type is known only for arrays; items of other lists get a null
            // type.
            var elementType = list.GetType().IsArray ? list.GetType().GetElementType() : null;
            for (var i = 0; i < list.Count && i < MaxChildren; i++)
            {
                cancellationToken.ThrowIfCancellationRequested();
                // Visual Basic indexes with parentheses. Item 3 of "xs" becomes "xs(3)" in VB and
                // "xs[3]" in C#; the display name is always "[3]".
                var index = context.IsVisualBasic ? "(" + i + ")" : "[" + i + "]";
                results.Add(MakeValueResult(baseExpression + index, "[" + i + "]", new EvaluatedValue(list[i], elementType), context));
            }
        }

        /// <summary>
        /// The fields and readable properties without parameters, sorted by name; compiler-made
        /// fields are left out.
        /// </summary>
        internal static IEnumerable<MemberInfo> GetMembers(Type type, BindingFlags flags)
        {
            var members = new List<MemberInfo>();
            var seen = new HashSet<string>();
            // Walks from the type up through its base types with DeclaredOnly, so each level
            // contributes only its own members. Because derived levels are visited first, the seen
            // set keeps the most derived member when names repeat.
            for (var t = type; t != null; t = t.BaseType)
            {
                var declared = flags | BindingFlags.DeclaredOnly;
                foreach (var field in t.GetFields(declared))
                {
                    // Skips compiler-made fields: those marked CompilerGenerated, names containing
                    // '<' (such as backing fields), and names starting with '$'.
                    if (field.IsDefined(typeof(CompilerGeneratedAttribute), false) || field.Name.Contains("<") || field.Name.StartsWith("$"))
                        continue;
                    if (seen.Add(field.Name))
                        members.Add(field);
                }
                foreach (var property in t.GetProperties(declared))
                {
                    var getter = property.GetGetMethod(true);
                    // Skips write-only properties, indexers, and names containing '.', which are
                    // explicit interface implementations.
                    if (getter == null || property.GetIndexParameters().Length > 0 || property.Name.Contains("."))
                        continue;
                    // The property's group is decided by its getter's visibility, not by the
                    // visibility flags passed to GetProperties. A property with a private getter
                    // and a public setter therefore counts as non-public.
                    if (((flags & BindingFlags.Public) == 0) && getter.IsPublic)
                        continue;
                    if (((flags & BindingFlags.NonPublic) == 0) && !getter.IsPublic)
                        continue;
                    if (seen.Add(property.Name))
                        members.Add(property);
                }
                // A static-only request lists only the type's own statics; base types are not
                // walked.
                if ((flags & BindingFlags.Static) != 0 && (flags & BindingFlags.Instance) == 0)
                    break;
            }
            // Sorted by name with an ordinal, case-insensitive comparison, and materialized once.
            return members.OrderBy(m => m.Name, StringComparer.OrdinalIgnoreCase).ToList();
        }

        private static string StripGroup(string expression)
        {
            // Only the text after the last '#' is checked. A suffix that is not a NonPublic,
            // Static or Raw group name, including the Results group, leaves the expression
            // unchanged.
            var position = expression.LastIndexOf('#');
            if (position < 0)
                return expression;
            var group = expression.Substring(position + 1);
            return group == ExpressionReader.NonPublicGroup || group == ExpressionReader.StaticGroup || group == ExpressionReader.RawGroup
                ? expression.Substring(0, position)
                : expression;
        }

        internal static bool HasChildren(object value)
        {
            if (value == null)
                return false;
            var type = value.GetType();
            // Any other value, including structs not named here, counts as expandable.
            return !(type.IsPrimitive || type.IsEnum || value is string || value is decimal || value is DateTime ||
                     value is TimeSpan || value is Guid || value is DBNull);
        }

        private static ValueEvaluationResult MakeValueResult(string expression, string name, EvaluatedValue value, EvaluationContext context)
        {
            // FullName is null for some types, such as generic parameters, so Name is used then.
            // Rows for items and whole expressions have no member, so they get Unknown kind and
            // visibility and a false static flag.
            var metadata = new EvaluatedMemberMetadata(
                value.Type.FullName ?? value.Type.Name,
                value.Member is PropertyInfo ? EvaluatedMemberKind.Property : value.Member is FieldInfo ? EvaluatedMemberKind.Field : EvaluatedMemberKind.Unknown,
                GetVisibility(value.Member),
                IsStatic(value.Member));
            // A group row is always expandable, even if its own value is a scalar.
            var hasChildren = value.Group != null || HasChildren(value.Value);
            return new ValueEvaluationResult(expression, name, metadata, ValueFormatter.Format(value.Value, context.IsVisualBasic), hasChildren);
        }

        private static EvaluatedMemberVisibility GetVisibility(MemberInfo member)
        {
            var field = member as FieldInfo;
            var method = field == null ? (member as PropertyInfo)?.GetGetMethod(true) : null;
            if (field == null && method == null)
                return EvaluatedMemberVisibility.Unknown;
            if (field != null ? field.IsPublic : method.IsPublic)
                return EvaluatedMemberVisibility.Public;
            // Protected also covers protected internal. Private protected falls through to
            // Private.
            if (field != null ? field.IsFamily || field.IsFamilyOrAssembly : method.IsFamily || method.IsFamilyOrAssembly)
                return EvaluatedMemberVisibility.Protected;
            if (field != null ? field.IsAssembly : method.IsAssembly)
                return EvaluatedMemberVisibility.Internal;
            return EvaluatedMemberVisibility.Private;
        }

        private static bool IsStatic(MemberInfo member)
        {
            var field = member as FieldInfo;
            if (field != null)
                return field.IsStatic;
            var getter = (member as PropertyInfo)?.GetGetMethod(true);
            return getter != null && getter.IsStatic;
        }

        /// <summary>
        /// A key written as a literal the reader understands, or null.
        /// </summary>
        private static string FormatLiteral(object key, EvaluationContext context)
        {
            // Quotes are escaped per language: doubled in VB and backslash-escaped in C#.
            if (key is string)
                return "\"" + ((string)key).Replace("\"", context.IsVisualBasic ? "\"\"" : "\\\"") + "\"";
            // Only these integer types are written as literals; every other key type gives null.
            if (key is int || key is long || key is short || key is byte)
                return Convert.ToString(key, CultureInfo.InvariantCulture);
            return null;
        }
    }
}
