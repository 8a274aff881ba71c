using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.Text;
using Veldevik.Scripter;

namespace Veldevik.Scripter.Debugger
{
    /// <summary>
    /// Prepares a Debug build of a script for the debugger: every statement of the script's
    /// methods reports itself, with the variables in scope, to <see cref="ScriptDebuggee"/> before
    /// it runs. Positions are those of the script as written.
    /// </summary>
    internal static class ScriptInstrumenter
    {
        internal const string FrameVariableName = "__vdbgFrame";
        internal const string ExceptionVariableName = "__vdbgException";
        internal const string DebuggeeTypeName = "Global.Veldevik.Scripter.Debugger.ScriptDebuggee";

        /// <summary>
        /// Rewrites every syntax tree of a compilation that has no errors, and refers the result
        /// to this assembly.
        /// </summary>
        public static Compilation Instrument(Compilation compilation, ScriptRun scriptRun)
        {
            var result = compilation;
            foreach (var tree in compilation.SyntaxTrees)
            {
                var model = compilation.GetSemanticModel(tree);
                var root = tree.GetRoot();
                SyntaxNode newRoot = scriptRun.ScriptLanguage == ScriptLanguage.VisualBasic
                    ? new VisualBasicInstrumenter(model).Visit(root)
                    : new CSharpInstrumenter(model).Visit(root);
                if (newRoot != root)
                    result = result.ReplaceSyntaxTree(tree, tree.WithRootAndOptions(newRoot, tree.Options));
            }

            var location = typeof(ScriptDebuggee).Assembly.Location;
            if (!result.References.OfType<PortableExecutableReference>().Any(r => string.Equals(r.FilePath, location, StringComparison.OrdinalIgnoreCase)))
                result = result.AddReferences(MetadataReference.CreateFromFile(location));
            return result;
        }

        /// <summary>
        /// 1-based start line and column, end line and column (the end column is the last
        /// character's, 1-based) of a span of the original tree.
        /// </summary>
        public static int[] GetPosition(SyntaxTree tree, TextSpan span)
        {
            var lineSpan = tree.GetLineSpan(span);
            return new[]
            {
                lineSpan.StartLinePosition.Line + 1,
                lineSpan.StartLinePosition.Character + 1,
                lineSpan.EndLinePosition.Line + 1,
                lineSpan.EndLinePosition.Character,
            };
        }

        /// <summary>
        /// A name for a method as shown in the call stack, for example "Macro.Run".
        /// </summary>
        public static string GetMethodName(ISymbol symbol)
        {
            if (symbol == null)
                return "?";
            var type = symbol.ContainingType;
            return type == null ? symbol.Name : type.ToDisplayString(SymbolDisplayFormat.CSharpErrorMessageFormat) + "." + symbol.Name;
        }

        /// <summary>
        /// True for a variable whose value may be put into an object array at any point where it
        /// is in scope.
        /// </summary>
        public static bool CanCapture(ISymbol symbol)
        {
            ITypeSymbol type;
            var local = symbol as ILocalSymbol;
            if (local != null)
            {
                if (local.IsRef || local.IsFunctionValue || string.IsNullOrEmpty(local.Name) || local.Name == "_" ||
                    local.Name.StartsWith("__vdbg", StringComparison.Ordinal))
                    return false;
                type = local.Type;
            }
            else
            {
                var parameter = symbol as IParameterSymbol;
                if (parameter == null || string.IsNullOrEmpty(parameter.Name) || parameter.RefKind == RefKind.Out)
                    return false;
                type = parameter.Type;
            }

            return type != null && !type.IsRefLikeType && type.TypeKind != TypeKind.Pointer &&
                   type.TypeKind != TypeKind.FunctionPointer && type.SpecialType != SpecialType.System_Void;
        }

        public static string QuoteCSharp(string text)
        {
            return "@\"" + (text ?? string.Empty).Replace("\"", "\"\"") + "\"";
        }

        public static string QuoteVisualBasic(string text)
        {
            return "\"" + (text ?? string.Empty).Replace("\"", "\"\"") + "\"";
        }

        public static string JoinPosition(int[] position)
        {
            return string.Join(", ", position.Select(p => p.ToString(CultureInfo.InvariantCulture)));
        }
    }
}
