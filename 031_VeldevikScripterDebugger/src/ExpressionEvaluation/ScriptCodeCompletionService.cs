/*
 * Supplies completion and parameter hints for expressions typed in the debugger while a frame is
 * stopped. Both features cut the text at the cursor and scan backwards. Member completion finds
 * the operand before a dot with GetOperandStart, evaluates it through FrameEvaluator.TryEvaluate
 * in the current context, and lists public members of its runtime or referenced type by
 * reflection. Parameter info finds the unclosed call and counts the commas before the cursor. Then
 * it lists the public overloads of that method name on the operand or on Me/this.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Veldevik.Scripter.Debugger.ExpressionEvaluation.CodeCompletion;
using ParameterInfo = Veldevik.Scripter.Debugger.ExpressionEvaluation.CodeCompletion.ParameterInfo;

namespace Veldevik.Scripter.Debugger.ExpressionEvaluation
{
    /// <summary>
    /// Completion for expressions typed while the script is stopped, in the script's process:
    /// after a dot, the members of the value before it; otherwise the variables of the frame, the
    /// members of Me/this and the language's keywords. Parameter info lists the overloads of the
    /// method being called.
    /// </summary>
    internal sealed class ScriptCodeCompletionService : ICodeCompletionService, ISymbolRecommender, IParameterInfoProvider
    {
        /// <summary>
        /// Only one of the two keyword lists is offered, chosen by the context's IsVisualBasic
        /// flag.
        /// </summary>
        private static readonly string[] VisualBasicKeywords = { "Me", "Nothing", "True", "False", "Not", "And", "Or", "AndAlso", "OrElse", "Mod", "Is", "IsNot" };
        private static readonly string[] CSharpKeywords = { "this", "null", "true", "false" };

        private readonly FrameEvaluator service;

        public ScriptCodeCompletionService(FrameEvaluator service, KeyConfiguration keyConfiguration)
        {
            this.service = service;
            KeyConfiguration = keyConfiguration;
        }

        public ISymbolRecommender SymbolRecommender => this;

        public IParameterInfoProvider ParameterInfoProvider => this;

        public KeyConfiguration KeyConfiguration { get; private set; }

        public IEnumerable<Symbol> GetRecommendedSymbols(string expressionToEvaluate, int positionInExpression, bool excludeKeywords)
        {
            var context = service.CreateContext();
            // The cursor position is clamped to the text length and null is read as empty. For
            // "abc" at position 10 the text is "abc".
            var text = (expressionToEvaluate ?? string.Empty).Substring(0, Math.Max(0, Math.Min(positionInExpression, (expressionToEvaluate ?? string.Empty).Length)));
            var wordStart = text.Length;
            // Steps back over letters, digits and '_' to find the start of the word being typed.
            // The partial word itself is not used to filter the results here.
            while (wordStart > 0 && (char.IsLetterOrDigit(text[wordStart - 1]) || text[wordStart - 1] == '_'))
                wordStart--;

            var symbols = new List<Symbol>();
            // For "foo.Ba", wordStart is 4 and the character before it is '.', so member
            // completion is used.
            if (wordStart > 0 && text[wordStart - 1] == '.')
            {
                // For "x + list[0].Co", GetOperandStart returns 4 and the operand evaluated is
                // "list[0]". If evaluation fails, the list stays empty.
                var target = service.TryEvaluate(text.Substring(GetOperandStart(text, wordStart - 1), wordStart - 1 - GetOperandStart(text, wordStart - 1)), context);
                // A type reference has no instance, so only its static members are offered.
                if (target != null)
                    AddMembers(symbols, target.IsTypeReference ? null : target.Value, target.Type, target.IsTypeReference);
                // Member completion returns early, without locals or keywords. Overloads share a
                // name and collapse to a single entry.
                return symbols.GroupBy(s => s.Name).Select(g => g.First()).OrderBy(s => s.Name, StringComparer.OrdinalIgnoreCase).ToList();
            }

            if (context.Frame != null)
            {
                // The value is captured so the documentation, built lazily, can show the runtime
                // type. A null or missing value shows "?".
                foreach (var name in context.Frame.Names.Distinct())
                {
                    object value;
                    context.Frame.TryGetValue(name, context.IsVisualBasic, out value);
                    var captured = value;
                    symbols.Add(new Symbol(SymbolKind.LocalOrParameter, name,
                        () => new SymbolDocumentation(name + " : " + (captured == null ? "?" : captured.GetType().FullName), string.Empty)));
                }
                object self;
                // Members of Me/this are added so that unqualified member names complete.
                if (context.Frame.TryGetValue(context.IsVisualBasic ? "Me" : "this", context.IsVisualBasic, out self) && self != null)
                    AddMembers(symbols, self, self.GetType(), false);
            }
            if (!excludeKeywords)
            {
                foreach (var keyword in context.IsVisualBasic ? VisualBasicKeywords : CSharpKeywords)
                    symbols.Add(new Symbol(SymbolKind.Keyword, keyword, () => new SymbolDocumentation(keyword, string.Empty)));
            }
            // GroupBy keeps the first symbol in source order, so a local hides a member or keyword
            // with the same name.
            return symbols.GroupBy(s => s.Name).Select(g => g.First()).OrderBy(s => s.Name, StringComparer.OrdinalIgnoreCase).ToList();
        }

        public ParameterInfo GetParameterInfo(string expressionToEvaluate, int positionInExpression)
        {
            var text = (expressionToEvaluate ?? string.Empty).Substring(0, Math.Max(0, Math.Min(positionInExpression, (expressionToEvaluate ?? string.Empty).Length)));
            var depth = 0;
            var commas = 0;
            var open = -1;
            // Scans left from the cursor. Each closing bracket raises the depth and its matching
            // opener lowers it. The first '(' at depth 0 is the call, and commas at depth 0 count
            // the arguments already typed. For "Max(a, f(b), " this gives open = 3 and commas = 2.
            for (var i = text.Length - 1; i >= 0 && open < 0; i--)
            {
                var c = text[i];
                if (c == ')' || c == ']')
                    depth++;
                else if ((c == '(' || c == '[') && depth > 0)
                    depth--;
                else if (c == '(' && depth == 0)
                    open = i;
                else if (c == ',' && depth == 0)
                    commas++;
            }
            // No unclosed '(' was found, or it sits at position 0 with no method name before it.
            if (open <= 0)
                return null;

            var nameEnd = open;
            var nameStart = nameEnd;
            while (nameStart > 0 && (char.IsLetterOrDigit(text[nameStart - 1]) || text[nameStart - 1] == '_'))
                nameStart--;
            if (nameStart == nameEnd)
                return null;
            var name = text.Substring(nameStart, nameEnd - nameStart);

            var context = service.CreateContext();
            EvaluatedValue target = null;
            // A dotted call evaluates the operand before the dot; an unqualified call is looked up
            // on Me/this.
            if (nameStart > 0 && text[nameStart - 1] == '.')
            {
                var start = GetOperandStart(text, nameStart - 1);
                target = service.TryEvaluate(text.Substring(start, nameStart - 1 - start), context);
            }
            else if (context.Frame != null)
            {
                object self;
                if (context.Frame.TryGetValue(context.IsVisualBasic ? "Me" : "this", context.IsVisualBasic, out self) && self != null)
                    target = new EvaluatedValue(self, self.GetType());
            }
            if (target == null)
                return null;

            // Visual Basic names match regardless of case.
            var comparison = context.IsVisualBasic ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal;
            // Only overloads that still have a parameter at the cursor are kept: with 2 commas, at
            // least 3 parameters are needed.
            var methods = target.Type.GetMethods(BindingFlags.Public | BindingFlags.Instance | BindingFlags.Static)
                .Where(m => string.Equals(m.Name, name, comparison) && m.GetParameters().Length > commas)
                .ToList();
            if (methods.Count == 0)
                return null;
            // Every overload marks the argument at index commas as current, and the first overload
            // is selected.
            var symbols = methods.Select(m => new ParameterInfo.Symbol(m.Name, string.Empty, m.ReturnType.Name,
                m.GetParameters().Select(p => new ParameterInfo.Symbol.Parameter(p.Name, string.Empty, p.ParameterType.Name)).ToList(), commas)).ToList();
            return new ParameterInfo(symbols, 0);
        }

        public string GetFormattedParameterInfoSymbolString(ParameterInfo parameterInfo, int currentSymbolIndex)
        {
            return FormatParameterInfo(parameterInfo, currentSymbolIndex);
        }

        /// <summary>
        /// "ReturnType Name(Type a, [Type b])", the parameter being typed in brackets, with the
        /// overload's number when there are several.
        /// </summary>
        internal static string FormatParameterInfo(ParameterInfo parameterInfo, int currentSymbolIndex)
        {
            if (parameterInfo == null || parameterInfo.Symbols.Count == 0)
                return string.Empty;
            // The overload index is clamped into the list's range.
            var symbol = parameterInfo.Symbols[Math.Max(0, Math.Min(currentSymbolIndex, parameterInfo.Symbols.Count - 1))];
            var parameters = symbol.Parameters.Select((p, i) =>
            {
                var text = p.Type + " " + p.Name;
                return i == symbol.CurrentParameterIndex ? "[" + text + "]" : text;
            });
            // Two overloads at index 0, with the second argument being typed, give "Int32
            // Max(Int32 val1, [Int32 val2]) (1 of 2)".
            var overloads = parameterInfo.Symbols.Count > 1
                ? string.Format(" ({0} of {1})", currentSymbolIndex + 1, parameterInfo.Symbols.Count)
                : string.Empty;
            return string.Format("{0} {1}({2}){3}", symbol.ReturnType, symbol.Name, string.Join(", ", parameters), overloads);
        }

        private static void AddMembers(List<Symbol> symbols, object value, Type type, bool staticOnly)
        {
            // Type references get public statics only; values get public instance and static
            // members.
            var flags = BindingFlags.Public | (staticOnly ? BindingFlags.Static : BindingFlags.Instance | BindingFlags.Static);
            // Fields with IsLiteral, which are constants, are marked as Constant rather than
            // Field.
            foreach (var field in type.GetFields(flags))
                symbols.Add(new Symbol(field.IsLiteral ? SymbolKind.Constant : SymbolKind.Field, field.Name,
                    () => new SymbolDocumentation(field.FieldType.Name + " " + field.Name, string.Empty)));
            foreach (var property in type.GetProperties(flags).Where(p => p.GetIndexParameters().Length == 0))
                symbols.Add(new Symbol(SymbolKind.Property, property.Name,
                    () => new SymbolDocumentation(property.PropertyType.Name + " " + property.Name, string.Empty)));
            // Special-name methods, such as property and event accessors and operators, are left
            // out.
            foreach (var method in type.GetMethods(flags).Where(m => !m.IsSpecialName))
                symbols.Add(new Symbol(SymbolKind.Method, method.Name,
                    () => new SymbolDocumentation(method.ToString(), string.Empty)));
            foreach (var e in type.GetEvents(flags))
                symbols.Add(new Symbol(SymbolKind.Event, e.Name, () => new SymbolDocumentation(e.Name, string.Empty)));
        }

        /// <summary>
        /// Where the operand ending at the given position starts: back over names, dots and
        /// bracketed parts.
        /// </summary>
        private static int GetOperandStart(string text, int end)
        {
            // Stops at an unmatched '(' or '[', or at a character outside brackets that is not a
            // letter, digit, '_', '.', '$' or '#'. Any character inside brackets is accepted, and
            // '#' keeps group suffixes within the operand.
            var i = end;
            var depth = 0;
            while (i > 0)
            {
                var c = text[i - 1];
                if (c == ')' || c == ']')
                    depth++;
                else if (c == '(' || c == '[')
                {
                    if (depth == 0)
                        break;
                    depth--;
                }
                else if (depth == 0 && !(char.IsLetterOrDigit(c) || c == '_' || c == '.' || c == '$' || c == '#'))
                    break;
                i--;
            }
            return i;
        }
    }
}
