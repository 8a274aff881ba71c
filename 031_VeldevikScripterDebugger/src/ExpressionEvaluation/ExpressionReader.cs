/*
 * Parses and evaluates a debugger watch expression with a recursive-descent reader. The
 * constructor splits the text into tokens once. Evaluate starts at ReadOr, and each Read method
 * calls the next tighter level, down to ReadPostfix and ReadPrimary, all advancing one shared
 * token index. Values are computed while parsing, mostly through Visual Basic's late-bound
 * Operators and Conversions, whichever the language. Names are looked up first among the frame's
 * locals, then among members of Me/this, and last among loaded types by reflection. Errors surface
 * as EvaluationException, and Invoke rewraps exceptions thrown by the evaluated code. Because
 * index is never reset, a reader serves one evaluation.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Text;
using Microsoft.VisualBasic.CompilerServices;

namespace Veldevik.Scripter.Debugger.ExpressionEvaluation
{
    /// <summary>
    /// A value met while evaluating: the object, its declared type, the member it was read from,
    /// and the group view asked for with a "#Group" suffix.
    /// </summary>
    internal sealed class EvaluatedValue
    {
        /// <summary>
        /// Type is the runtime type when there is a value, otherwise the given type, otherwise
        /// object. For example, a null string field keeps typeof(string), while Value(5) gets
        /// Int32.
        /// </summary>
        public EvaluatedValue(object value, Type type, MemberInfo member = null)
        {
            Value = value;
            Type = value != null ? value.GetType() : type ?? typeof(object);
            Member = member;
        }

        public object Value { get; private set; }

        public Type Type { get; private set; }

        /// <summary>
        /// Null for values computed by operators, literals or method calls.
        /// </summary>
        public MemberInfo Member { get; private set; }

        /// <summary>
        /// NonPublic, Static, Raw or Results; null for the value itself.
        /// </summary>
        public string Group { get; set; }

        /// <summary>
        /// True when the value names a type, whose static members follow.
        /// </summary>
        public bool IsTypeReference { get; set; }
    }

    /// <summary>
    /// The one exception type callers need to expect; its message is the text shown for a failed
    /// evaluation.
    /// </summary>
    internal sealed class EvaluationException : Exception
    {
        public EvaluationException(string message)
            : base(message)
        {
        }
    }

    /// <summary>
    /// Reads and evaluates an expression of the script's language against a stopped frame:
    /// variables, Me/this, $exception, member access, calls, indexing, literals, and the usual
    /// arithmetic, comparison and logical operators (with Visual Basic's late-bound rules).
    /// </summary>
    internal sealed class ExpressionReader
    {
        /// <summary>
        /// The view names accepted after '#'; each is stored in EvaluatedValue.Group. Only Results
        /// changes the value itself.
        /// </summary>
        public const string ResultsGroup = "Results";
        public const string NonPublicGroup = "NonPublic";
        public const string StaticGroup = "Static";
        public const string RawGroup = "Raw";

        private readonly EvaluationContext context;
        private readonly List<string> tokens;
        /// <summary>
        /// Position of the next unread token; every Read, Accept and Peek method moves it forward.
        /// </summary>
        private int index;

        public ExpressionReader(string expression, EvaluationContext context)
        {
            this.context = context;
            // A null expression tokenizes to nothing, which Evaluate rejects as empty.
            tokens = Tokenize(expression ?? string.Empty, context.IsVisualBasic);
        }

        public EvaluatedValue Evaluate()
        {
            if (tokens.Count == 0)
                throw new EvaluationException("The expression is empty.");
            var result = ReadOr();
            // Leftover tokens mean the expression did not parse as a whole; for example, "a b"
            // fails with "Unexpected 'b'".
            if (index < tokens.Count)
                throw new EvaluationException(string.Format("Unexpected '{0}'.", tokens[index]));
            // A bare type such as System.DateTime is rejected, while System.DateTime.Now goes on
            // to read a static member.
            if (result.IsTypeReference)
                throw new EvaluationException(string.Format("'{0}' is a type, not a value.", result.Type.FullName));
            return result;
        }

        #region Operators

        /// <summary>
        /// Lowest precedence level: logical and bitwise or and xor, folded left to right.
        /// </summary>
        private EvaluatedValue ReadOr()
        {
            var left = ReadAnd();
            while (true)
            {
                if (Accept("||") || Accept("OrElse"))
                {
                    if (!Conversions.ToBoolean(left.Value))
                        left = Value(Conversions.ToBoolean(ReadAnd().Value));
                    else
                    {
                        // When the left side is already true, the right operand is still read so
                        // that its tokens are used up; the result is true whatever it gives.
                        ReadAnd();
                        left = Value(true);
                    }
                }
                else if (Accept("Or") || Accept("|"))
                    left = Value(Operators.OrObject(left.Value, ReadAnd().Value));
                else if (Accept("Xor") || (!context.IsVisualBasic && Accept("^")))
                    left = Value(Operators.XorObject(left.Value, ReadAnd().Value));
                else
                    return left;
            }
        }

        private EvaluatedValue ReadAnd()
        {
            // Both sides of && are always read and evaluated, then combined as Booleans.
            var left = ReadNot();
            while (true)
            {
                if (Accept("&&") || Accept("AndAlso"))
                {
                    var right = ReadNot();
                    left = Value(Conversions.ToBoolean(left.Value) && Conversions.ToBoolean(right.Value));
                }
                else if (Accept("And") || (!context.IsVisualBasic && Accept("&")))
                    left = Value(Operators.AndObject(left.Value, ReadNot().Value));
                else
                    return left;
            }
        }

        /// <summary>
        /// Not binds more loosely than comparison, so "!a == b" reads as !(a == b).
        /// </summary>
        private EvaluatedValue ReadNot()
        {
            if (Accept("!") || Accept("Not"))
                return Value(Operators.NotObject(ReadNot().Value));
            return ReadComparison();
        }

        private EvaluatedValue ReadComparison()
        {
            var left = ReadConcatenation();
            while (true)
            {
                string op = null;
                // Word operators such as Is and IsNot match only in Visual Basic, through IsToken.
                // "=" means equality in both languages.
                foreach (var candidate in new[] { "==", "!=", "<>", "<=", ">=", "=", "<", ">", "IsNot", "Is" })
                {
                    if (Accept(candidate))
                    {
                        op = candidate;
                        break;
                    }
                }
                if (op == null)
                    return left;

                // Comparisons chain left to right: the Boolean result becomes the left operand of
                // the next operator.
                var right = ReadConcatenation();
                object result;
                switch (op)
                {
                    case "Is":
                        // Is and IsNot compare references, so "1 Is 1" gives False, because each
                        // literal is boxed separately.
                        result = ReferenceEquals(left.Value, right.Value);
                        break;
                    case "IsNot":
                        result = !ReferenceEquals(left.Value, right.Value);
                        break;
                    case "=":
                    case "==":
                        result = AreEqual(left.Value, right.Value);
                        break;
                    case "!=":
                    case "<>":
                        result = !AreEqual(left.Value, right.Value);
                        break;
                    case "<":
                        // The last argument asks for binary text comparison, so string ordering is
                        // case-sensitive and ordinal.
                        result = Operators.CompareObjectLess(left.Value, right.Value, false);
                        break;
                    case ">":
                        result = Operators.CompareObjectGreater(left.Value, right.Value, false);
                        break;
                    case "<=":
                        result = Operators.CompareObjectLessEqual(left.Value, right.Value, false);
                        break;
                    default:
                        result = Operators.CompareObjectGreaterEqual(left.Value, right.Value, false);
                        break;
                }
                left = Value(result);
            }
        }

        private EvaluatedValue ReadConcatenation()
        {
            var left = ReadAdditive();
            // In Visual Basic, "&" binds more loosely than + and -, so "1 + 2 & 3" gives "33".
            while (context.IsVisualBasic && Accept("&"))
                left = Value(Operators.ConcatenateObject(left.Value, ReadAdditive().Value));
            return left;
        }

        private EvaluatedValue ReadAdditive()
        {
            var left = ReadMultiplicative();
            while (true)
            {
                if (Accept("+"))
                    left = Value(Operators.AddObject(left.Value, ReadMultiplicative().Value));
                else if (Accept("-"))
                    left = Value(Operators.SubtractObject(left.Value, ReadMultiplicative().Value));
                else
                    return left;
            }
        }

        /// <summary>
        /// Second-tightest level: *, /, \, % and Mod, folded left to right.
        /// </summary>
        private EvaluatedValue ReadMultiplicative()
        {
            var left = ReadUnary();
            while (true)
            {
                if (Accept("*"))
                    left = Value(Operators.MultiplyObject(left.Value, ReadUnary().Value));
                else if (Accept("/"))
                {
                    var right = ReadUnary();
                    // C# divides whole numbers as whole numbers; Visual Basic's "/" always gives a
                    // fraction.
                    left = Value(!context.IsVisualBasic && IsWholeNumber(left.Value) && IsWholeNumber(right.Value)
                        ? Operators.IntDivideObject(left.Value, right.Value)
                        : Operators.DivideObject(left.Value, right.Value));
                }
                else if (Accept("\\"))
                    left = Value(Operators.IntDivideObject(left.Value, ReadUnary().Value));
                else if (Accept("%") || Accept("Mod"))
                    left = Value(Operators.ModObject(left.Value, ReadUnary().Value));
                else
                    return left;
            }
        }

        /// <summary>
        /// The tokenizer has no "--" token, so "--x" reads as two negations.
        /// </summary>
        private EvaluatedValue ReadUnary()
        {
            if (Accept("-"))
                return Value(Operators.NegateObject(ReadUnary().Value));
            if (Accept("+"))
                return Value(Operators.PlusObject(ReadUnary().Value));
            return ReadPostfix();
        }

        #endregion

        #region Primary and postfix

        /// <summary>
        /// Applies member access, indexing, calls and '#' views left to right, as in
        /// a.Items[0].Name#Raw. A "(" directly after a value indexes it, while ".Name(" passes its
        /// arguments to ReadMember.
        /// </summary>
        private EvaluatedValue ReadPostfix()
        {
            var value = ReadPrimary();
            while (index < tokens.Count)
            {
                if (Accept("."))
                {
                    var name = ReadIdentifier();
                    object[] arguments = null;
                    if (Peek("("))
                    {
                        Accept("(");
                        arguments = ReadArguments(")");
                    }
                    value = ReadMember(value, name, arguments);
                }
                else if (Accept("["))
                {
                    value = Index(value, ReadArguments("]"));
                }
                else if (Peek("("))
                {
                    Accept("(");
                    value = Index(value, ReadArguments(")"));
                }
                else if (Accept("#"))
                {
                    var group = ReadIdentifier();
                    // Results replaces the value with a list of at most 1000 items. The other
                    // views keep value, type and member and only set Group.
                    if (group == ResultsGroup)
                        value = new EvaluatedValue(Materialize(value.Value), typeof(List<object>)) { Group = ResultsGroup };
                    else if (group == NonPublicGroup || group == StaticGroup || group == RawGroup)
                        value = new EvaluatedValue(value.Value, value.Type, value.Member) { Group = group };
                    else
                        throw new EvaluationException(string.Format("'#{0}' is not a view of a value.", group));
                }
                else
                {
                    break;
                }
            }
            return value;
        }

        /// <summary>
        /// Tries, in order: parentheses, number, string, verbatim string, C# char, true/false/null,
        /// the exception name, frame locals, members of Me/this, and finally a type name.
        /// </summary>
        private EvaluatedValue ReadPrimary()
        {
            if (index >= tokens.Count)
                throw new EvaluationException("The expression is incomplete.");

            var token = tokens[index];
            if (Accept("("))
            {
                var inner = ReadOr();
                Expect(")");
                return inner;
            }

            // A token is a number if it starts with a digit, or with '.' followed by more text, as
            // in ".5".
            if (token.Length > 0 && (char.IsDigit(token[0]) || (token[0] == '.' && token.Length > 1)))
            {
                index++;
                return Value(ParseNumber(token));
            }

            // Tokens are never empty, because each tokenizer step takes at least one character.
            if (token[0] == '"')
            {
                index++;
                // A Visual Basic char literal such as "a"c loses its trailing c and keeps the
                // first character of the string.
                if (token.EndsWith("\"c", StringComparison.OrdinalIgnoreCase) && context.IsVisualBasic)
                    return Value(UnquoteVisualBasic(token.Substring(0, token.Length - 1))[0]);
                return Value(context.IsVisualBasic || token.StartsWith("@") ? UnquoteVisualBasic(token) : UnquoteCSharp(token));
            }

            // C# verbatim strings double their quotes as Visual Basic does, so the same unquoting
            // applies once the '@' is dropped.
            if (token[0] == '@' && token.Length > 1 && token[1] == '"')
            {
                index++;
                return Value(UnquoteVisualBasic(token.Substring(1)));
            }

            if (token[0] == '\'' && !context.IsVisualBasic)
            {
                index++;
                // The char body is wrapped in quotes so that C# escape handling can be reused; an
                // empty body gives '\0'.
                var text = UnquoteCSharp("\"" + token.Substring(1, token.Length - 2) + "\"");
                return Value(text.Length > 0 ? text[0] : '\0');
            }

            var name = ReadIdentifier();
            // In Visual Basic these keywords ignore case, so TRUE works there but only true works
            // in C#. They are checked before locals, so a local cannot hide them.
            if (IsKeyword(name, "true"))
                return Value(true);
            if (IsKeyword(name, "false"))
                return Value(false);
            if (IsKeyword(name, context.IsVisualBasic ? "Nothing" : "null"))
                return new EvaluatedValue(null, typeof(object));
            if (name == DebuggerConsts.ExceptionEvaluationExpression)
            {
                if (context.Exception == null)
                    throw new EvaluationException("There is no current exception.");
                return new EvaluatedValue(context.Exception, context.Exception.GetType());
            }

            object local;
            // Locals and parameters are looked up before members, so they hide members of Me/this
            // with the same name.
            if (context.Frame != null && context.Frame.TryGetValue(name, context.IsVisualBasic, out local))
                return new EvaluatedValue(local, null);

            // Reached only with no frame, after keywords and the exception name have been ruled
            // out.
            if (context.Frame == null)
                throw new EvaluationException(context.NotStoppedMessage);

            // A member of the object or class the frame runs in, named without Me/this.
            object self;
            // A field or property found by FindMember, or a method with that name, counts as an
            // implicit member. Any following "(...)" is consumed as the arguments.
            if (context.Frame.TryGetValue(context.IsVisualBasic ? "Me" : "this", context.IsVisualBasic, out self) && self != null)
            {
                var member = FindMember(self.GetType(), name, BindingFlags.Instance | BindingFlags.Static);
                var comparison = context.IsVisualBasic ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal;
                if (member != null || self.GetType().GetMethods(BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static)
                        .Any(m => string.Equals(m.Name, name, comparison)))
                    return ReadMember(new EvaluatedValue(self, self.GetType()), name, ReadOptionalArguments());
            }

            // Last resort: the name, possibly dotted, may be a type whose static members follow.
            var type = ReadTypeName(name);
            if (type != null)
                return new EvaluatedValue(null, type) { IsTypeReference = true };

            throw new EvaluationException(string.Format("The name '{0}' does not exist in the current context.", name));
        }

        /// <summary>
        /// Null here, meaning no parentheses, differs from an empty array: for fields and
        /// properties ReadMember returns the value unindexed only when the arguments are null.
        /// </summary>
        private object[] ReadOptionalArguments()
        {
            if (!Peek("("))
                return null;
            Accept("(");
            return ReadArguments(")");
        }

        /// <summary>
        /// A dotted name that is a type, for example System.DateTime; the dots it takes up are
        /// consumed.
        /// </summary>
        private Type ReadTypeName(string first)
        {
            // Tries longer and longer dotted names. For System.DateTime.Now, "System" fails,
            // "System.DateTime" is found, and index stops before ".Now". If nothing matches, index
            // is restored so that no tokens are lost.
            var name = first;
            var consumed = index;
            Type found = FindType(name);
            var foundAt = index;
            while (found == null && index + 1 < tokens.Count && tokens[index] == "." && IsIdentifier(tokens[index + 1]))
            {
                name += "." + tokens[index + 1];
                index += 2;
                found = FindType(name);
                foundAt = index;
            }
            if (found == null)
            {
                index = consumed;
                return null;
            }
            index = foundAt;
            return found;
        }

        private Type FindType(string name)
        {
            // Tries the name as written, then with "System." in front, so DateTime finds
            // System.DateTime. It searches every loaded assembly, ignores case in Visual Basic,
            // and takes the first match.
            foreach (var candidate in new[] { name, "System." + name })
            {
                foreach (var assembly in AppDomain.CurrentDomain.GetAssemblies())
                {
                    var type = assembly.GetType(candidate, false, context.IsVisualBasic);
                    if (type != null)
                        return type;
                }
            }
            return null;
        }

        private EvaluatedValue ReadMember(EvaluatedValue target, string name, object[] arguments)
        {
            var type = target.Type;
            // A type reference allows only static members; a value allows instance or static ones.
            var flags = target.IsTypeReference ? BindingFlags.Static : BindingFlags.Instance | BindingFlags.Static;
            if (!target.IsTypeReference && target.Value == null)
                throw new EvaluationException(string.Format("Object reference not set to an instance of an object ('{0}').", name));

            // Lookup order: field, property without index parameters, indexed property, method,
            // then nested type.
            var member = FindMember(type, name, flags);
            var field = member as FieldInfo;
            if (field != null)
            {
                var value = new EvaluatedValue(field.GetValue(field.IsStatic ? null : target.Value), field.FieldType, field);
                // A field or property followed by arguments is indexed, so obj.items(0) reads
                // element 0 of the field.
                return arguments == null ? value : Index(value, arguments);
            }

            var property = member as PropertyInfo;
            if (property != null && property.GetIndexParameters().Length == 0)
            {
                // A static getter is called with no target. Invoke turns any exception thrown by
                // the getter into an evaluation error.
                var value = new EvaluatedValue(Invoke(() => property.GetValue(property.GetGetMethod(true).IsStatic ? null : target.Value, null)),
                    property.PropertyType, property);
                return arguments == null ? value : Index(value, arguments);
            }

            // Non-public members are included. IgnoreCase is added only for Visual Basic.
            var bindingFlags = BindingFlags.Public | BindingFlags.NonPublic | flags |
                               (context.IsVisualBasic ? BindingFlags.IgnoreCase : BindingFlags.Default);
            if (property != null)
                return new EvaluatedValue(Invoke(() => type.InvokeMember(property.Name, bindingFlags | BindingFlags.GetProperty, null, target.Value, arguments ?? new object[0])), property.PropertyType, property);

            // IgnoreCase is removed here because the name itself is matched by the string
            // comparison below.
            var hasMethod = type.GetMethods(bindingFlags & ~BindingFlags.IgnoreCase)
                .Any(m => string.Equals(m.Name, name, context.IsVisualBasic ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal));
            if (hasMethod)
            {
                // The default binder picks the overload from the runtime types of the arguments.
                // Conversions use the invariant culture, and the result's type comes from its
                // runtime value.
                var result = Invoke(() => type.InvokeMember(name, bindingFlags | BindingFlags.InvokeMethod, null,
                    target.IsTypeReference ? null : target.Value, arguments ?? new object[0], CultureInfo.InvariantCulture));
                return new EvaluatedValue(result, null);
            }

            if (target.IsTypeReference)
            {
                // Lets type chains such as Outer.Inner continue as type references.
                var nested = type.GetNestedType(name, BindingFlags.Public | BindingFlags.NonPublic);
                if (nested != null)
                    return new EvaluatedValue(null, nested) { IsTypeReference = true };
            }

            throw new EvaluationException(string.Format("'{0}' is not a member of '{1}'.", name, type.FullName));
        }

        /// <summary>
        /// A field or a property without parameters named so, public or not; the most derived
        /// first.
        /// </summary>
        internal MemberInfo FindMember(Type type, string name, BindingFlags flags)
        {
            // Walks from the given type up through its base types, using DeclaredOnly, so the most
            // derived match wins and private members of base types are found too. At each level
            // fields come before properties, and a property needs a getter of any visibility.
            var comparison = context.IsVisualBasic ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal;
            for (var t = type; t != null; t = t.BaseType)
            {
                var all = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.DeclaredOnly | flags;
                var field = t.GetFields(all).FirstOrDefault(f => string.Equals(f.Name, name, comparison));
                if (field != null)
                    return field;
                var property = t.GetProperties(all).FirstOrDefault(p => string.Equals(p.Name, name, comparison) && p.GetGetMethod(true) != null);
                if (property != null)
                    return property;
            }
            return null;
        }

        private EvaluatedValue Index(EvaluatedValue target, object[] arguments)
        {
            if (target.Value == null)
                throw new EvaluationException("Object reference not set to an instance of an object.");
            var list = target.Value as IList;
            // A single index into an IList or one-dimensional array reads the item directly.
            // Anything else goes to late binding: arrays with more than one dimension,
            // dictionaries and default properties.
            if (list != null && !(target.Value is Array && ((Array)target.Value).Rank > 1) && arguments.Length == 1)
            {
                // The argument is converted to Integer and checked against Count; for example,
                // a[3] on a three-item list fails.
                var position = Conversions.ToInteger(arguments[0]);
                if (position < 0 || position >= list.Count)
                    throw new EvaluationException("Index was outside the bounds of the array.");
                // For arrays the element type is kept, so a null element still has a declared
                // type.
                return new EvaluatedValue(list[position], target.Type.IsArray ? target.Type.GetElementType() : null);
            }
            return new EvaluatedValue(Invoke(() => NewLateBinding.LateIndexGet(target.Value, arguments, null)), null);
        }

        private object[] ReadArguments(string close)
        {
            var arguments = new List<object>();
            // A closing token right after the opening one gives an empty argument array.
            if (Accept(close))
                return arguments.ToArray();
            do
            {
                // Each argument is a full expression read from the lowest level, so f(a, b + 1)
                // works. Only values are kept, so a type reference passes as null.
                arguments.Add(ReadOr().Value);
            }
            while (Accept(","));
            Expect(close);
            return arguments.ToArray();
        }

        /// <summary>
        /// Unwraps reflection's TargetInvocationException to report the evaluated code's own
        /// exception, as in "The evaluation threw NullReferenceException: ...". An
        /// EvaluationException passes through unchanged, and any other exception keeps only its
        /// message.
        /// </summary>
        private static object Invoke(Func<object> call)
        {
            try
            {
                return call();
            }
            catch (TargetInvocationException ex)
            {
                throw new EvaluationException(string.Format("The evaluation threw {0}: {1}", ex.InnerException.GetType().Name, ex.InnerException.Message));
            }
            catch (EvaluationException)
            {
                throw;
            }
            catch (Exception ex)
            {
                throw new EvaluationException(ex.Message);
            }
        }

        /// <summary>
        /// The items of a sequence (the first 1000), read into a list.
        /// </summary>
        internal static List<object> Materialize(object value)
        {
            // Null is not IEnumerable, so it also fails as "not a sequence".
            var sequence = value as IEnumerable;
            if (sequence == null)
                throw new EvaluationException("The value is not a sequence.");
            var items = new List<object>();
            foreach (var item in sequence)
            {
                items.Add(item);
                // The 1000-item cap stops endless sequences; enumerating runs the sequence's own
                // code in the stopped process.
                if (items.Count >= 1000)
                    break;
            }
            return items;
        }

        #endregion

        #region Tokens

        private static EvaluatedValue Value(object value)
        {
            // An untyped value, whose Type comes from the runtime object, or object when it is
            // null.
            return new EvaluatedValue(value, null);
        }

        private bool Peek(string token)
        {
            return index < tokens.Count && IsToken(tokens[index], token);
        }

        /// <summary>
        /// Moves past the token only when it matches.
        /// </summary>
        private bool Accept(string token)
        {
            if (!Peek(token))
                return false;
            index++;
            return true;
        }

        private void Expect(string token)
        {
            if (!Accept(token))
                throw new EvaluationException(string.Format("'{0}' expected.", token));
        }

        /// <summary>
        /// Word operators are matched only in Visual Basic, so in C# "a And b" fails with
        /// "Unexpected 'And'".
        /// </summary>
        private bool IsToken(string actual, string expected)
        {
            // Word operators are Visual Basic's and ignore case; symbols match exactly.
            if (char.IsLetter(expected[0]))
                return context.IsVisualBasic && string.Equals(actual, expected, StringComparison.OrdinalIgnoreCase);
            return actual == expected;
        }

        private bool IsKeyword(string actual, string keyword)
        {
            return string.Equals(actual, keyword, context.IsVisualBasic ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal);
        }

        private string ReadIdentifier()
        {
            if (index >= tokens.Count || !IsIdentifier(tokens[index]))
                throw new EvaluationException(index >= tokens.Count ? "A name is expected." : string.Format("Unexpected '{0}'.", tokens[index]));
            var token = tokens[index++];
            if (token.StartsWith("[") && token.EndsWith("]"))
                return token.Substring(1, token.Length - 2);
            return token.TrimStart('@');
        }

        private static bool IsIdentifier(string token)
        {
            // '$' may start a name, as in the exception name. '@' counts only when no quote
            // follows it. Brackets count only around at least one character.
            return token.Length > 0 && (char.IsLetter(token[0]) || token[0] == '_' || token[0] == '$' ||
                   (token[0] == '@' && token.Length > 1 && token[1] != '"') || (token[0] == '[' && token.Length > 2 && token.EndsWith("]")));
        }

        /// <summary>
        /// Single pass over the text. Names run over letters, digits and '_'. A '.' joins a number
        /// only when a digit follows it, so 1.ToString() gives "1", ".", "ToString". Two-character
        /// operators from the list form one token, and anything else is one character.
        /// </summary>
        private static List<string> Tokenize(string text, bool visualBasic)
        {
            var result = new List<string>();
            var i = 0;
            while (i < text.Length)
            {
                var c = text[i];
                if (char.IsWhiteSpace(c))
                {
                    i++;
                    continue;
                }

                var start = i;
                if (char.IsLetter(c) || c == '_' || c == '$' || (c == '@' && i + 1 < text.Length && text[i + 1] != '"'))
                {
                    i++;
                    while (i < text.Length && (char.IsLetterOrDigit(text[i]) || text[i] == '_'))
                        i++;
                }
                else if (visualBasic && c == '[' && text.IndexOf(']', i) > i + 1 && IsEscapedName(text, i))
                {
                    i = text.IndexOf(']', i) + 1;
                }
                else if (char.IsDigit(c) || (c == '.' && i + 1 < text.Length && char.IsDigit(text[i + 1])))
                {
                    i++;
                    // Letters stay inside number tokens, so suffixes such as 10L are part of the
                    // token.
                    while (i < text.Length && (char.IsLetterOrDigit(text[i]) || (text[i] == '.' && i + 1 < text.Length && char.IsDigit(text[i + 1]))))
                        i++;
                }
                else if (c == '"' || (c == '@' && i + 1 < text.Length && text[i + 1] == '"'))
                {
                    var verbatim = visualBasic || c == '@';
                    i += c == '@' ? 2 : 1;
                    while (i < text.Length)
                    {
                        // In C# regular strings a backslash skips the next character, so \" does
                        // not end the string. In verbatim and Visual Basic strings a doubled quote
                        // is kept instead.
                        if (!verbatim && text[i] == '\\')
                        {
                            i += 2;
                            continue;
                        }
                        if (text[i] == '"')
                        {
                            if (verbatim && i + 1 < text.Length && text[i + 1] == '"')
                            {
                                i += 2;
                                continue;
                            }
                            i++;
                            break;
                        }
                        i++;
                    }
                    // A Visual Basic c or C right after the closing quote makes the token a char
                    // literal.
                    if (visualBasic && i < text.Length && (text[i] == 'c' || text[i] == 'C'))
                        i++;
                }
                else if (c == '\'' && !visualBasic)
                {
                    i++;
                    while (i < text.Length && text[i] != '\'')
                        i += text[i] == '\\' ? 2 : 1;
                    // An unterminated char literal runs to the end of the text.
                    i = Math.Min(text.Length, i + 1);
                }
                else
                {
                    var two = i + 1 < text.Length ? text.Substring(i, 2) : null;
                    i += two != null && new[] { "==", "!=", "<>", "<=", ">=", "&&", "||" }.Contains(two) ? 2 : 1;
                }
                result.Add(text.Substring(start, i - start));
            }
            return result;
        }

        private static bool IsEscapedName(string text, int start)
        {
            // The text between '[' and the next ']' must look like a name, so [Date] qualifies but
            // [1] does not.
            var end = text.IndexOf(']', start);
            var inner = text.Substring(start + 1, end - start - 1);
            return inner.Length > 0 && (char.IsLetter(inner[0]) || inner[0] == '_') && inner.All(ch => char.IsLetterOrDigit(ch) || ch == '_');
        }

        private static object ParseNumber(string token)
        {
            // Suffix letters are stripped, and the type follows from the size of the number: 5
            // gives Int32, 3000000000 gives Int64, and 2.5 gives Double.
            var text = token.TrimEnd('L', 'l', 'D', 'd', 'F', 'f', 'M', 'm', 'U', 'u', 'R', 'r', 'S', 's', 'I', 'i');
            if (text.StartsWith("0x", StringComparison.OrdinalIgnoreCase))
                return Convert.ToInt64(text.Substring(2), 16);
            int whole;
            if (int.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, out whole))
                return whole;
            long wide;
            if (long.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, out wide))
                return wide;
            double real;
            if (double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out real))
                return real;
            throw new EvaluationException(string.Format("'{0}' is not a number.", token));
        }

        private static string UnquoteVisualBasic(string token)
        {
            // Drops the outer quotes and turns each doubled quote into one.
            var inner = token.Length >= 2 ? token.Substring(1, token.Length - 2) : string.Empty;
            return inner.Replace("\"\"", "\"");
        }

        private static string UnquoteCSharp(string token)
        {
            var inner = token.Length >= 2 ? token.Substring(1, token.Length - 2) : string.Empty;
            var builder = new StringBuilder();
            for (var i = 0; i < inner.Length; i++)
            {
                if (inner[i] != '\\' || i + 1 >= inner.Length)
                {
                    builder.Append(inner[i]);
                    continue;
                }
                // \n, \r, \t and \0 are translated; any other escaped character is kept as itself,
                // so \\ gives \ and \" gives a quote.
                var next = inner[++i];
                switch (next)
                {
                    case 'n': builder.Append('\n'); break;
                    case 'r': builder.Append('\r'); break;
                    case 't': builder.Append('\t'); break;
                    case '0': builder.Append('\0'); break;
                    default: builder.Append(next); break;
                }
            }
            return builder.ToString();
        }

        private static bool IsWholeNumber(object value)
        {
            // Integral types only, which decides whether C# "/" divides as whole numbers; char and
            // decimal are not included.
            return value is int || value is long || value is short || value is byte || value is sbyte ||
                   value is uint || value is ulong || value is ushort;
        }

        /// <summary>
        /// Null equals only null. Simple values compare through Visual Basic's rules, so 1 == 1L is
        /// true, where Object.Equals would say false. Other objects use their Equals.
        /// </summary>
        private static bool AreEqual(object left, object right)
        {
            if (left == null || right == null)
                return left == null && right == null;
            if (IsSimple(left) && IsSimple(right))
                return Conversions.ToBoolean(Operators.CompareObjectEqual(left, right, false));
            return Equals(left, right);
        }

        private static bool IsSimple(object value)
        {
            // Strings, chars, Booleans, decimals, dates, primitives and enums get value comparison
            // in AreEqual.
            return value is string || value is char || value is bool || value is decimal || value is DateTime ||
                   value.GetType().IsPrimitive || value.GetType().IsEnum;
        }

        #endregion
    }
}
