/*
 * Maps a line and column in a script file to a display name of the enclosing method, such as
 * Macro.Run(int a), by parsing the file's syntax alone, without a compilation. Parsed trees are
 * cached per path, ignoring case, until Reset, so a file edited afterwards is still read from the
 * cached tree. Paths under the current directory can also be shortened to relative form.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using Microsoft.CodeAnalysis;
using CS = Microsoft.CodeAnalysis.CSharp;
using VB = Microsoft.CodeAnalysis.VisualBasic;

namespace Veldevik.Scripter.Debugger
{
    /// <summary>
    /// Finds the method around a position of a script file by reading the file's syntax (C# for
    /// .cs files, Visual Basic otherwise).
    /// </summary>
    internal sealed class ScopeResolutionService : IScopeResolutionService
    {
        /// <summary>
        /// Holds one tree per path for concurrent callers; GetOrAdd keeps a single tree even if two
        /// calls parse the same file at once.
        /// </summary>
        private readonly ConcurrentDictionary<string, SyntaxTree> trees = new ConcurrentDictionary<string, SyntaxTree>(StringComparer.OrdinalIgnoreCase);

        public void Reset()
        {
            trees.Clear();
        }

        /// <param name="position">0-based column (X) and line (Y).</param>
        /// <param name="parameters">When not empty, the number of parameters the method must have.</param>
        public string GetMethodName(string fileName, Point position, IList<string> parameters, bool includeParamNames = true, bool includeParamTypes = true)
        {
            var tree = GetTree(fileName);
            if (tree == null)
                return null;
            var text = tree.GetText();
            // A line outside the file gives null. The column is clamped to the line: a negative X
            // goes to the line start, and X = 200 on a 10-character line goes to its end.
            if (position.Y < 0 || position.Y >= text.Lines.Count)
                return null;
            var line = text.Lines[position.Y];
            var offset = Math.Min(line.Start + Math.Max(0, position.X), line.End);
            var node = tree.GetRoot().FindToken(offset).Parent;

            // Walks from the innermost node outward and takes the first member TryDescribe
            // recognizes whose parameter count fits.
            foreach (var ancestor in node.AncestorsAndSelf())
            {
                string name;
                IEnumerable<Tuple<string, string>> methodParameters;
                if (!TryDescribe(ancestor, out name, out methodParameters))
                    continue;
                var list = methodParameters.ToList();
                // A mismatch moves on to an outer member. If none fits, the result is null.
                if (parameters != null && parameters.Count > 0 && parameters.Count != list.Count)
                    continue;
                // With both flags set a parameter shows as "int a", with types only as "int", with
                // names only as "a". With neither, the bare name is returned without parentheses.
                var shown = list.Select(p => includeParamTypes && includeParamNames ? p.Item2 + " " + p.Item1
                    : includeParamTypes ? p.Item2 : includeParamNames ? p.Item1 : null).Where(p => p != null);
                return includeParamNames || includeParamTypes ? name + "(" + string.Join(", ", shown) + ")" : name;
            }
            return null;
        }

        public string GetRelativeFilePath(string fileName)
        {
            if (string.IsNullOrEmpty(fileName))
                return fileName;
            // A trailing separator is added so a directory named work does not match paths in a
            // sibling work2. Paths outside the directory come back in full form.
            var current = Environment.CurrentDirectory.TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar;
            var full = Path.GetFullPath(fileName);
            return full.StartsWith(current, StringComparison.OrdinalIgnoreCase) ? full.Substring(current.Length) : full;
        }

        private SyntaxTree GetTree(string fileName)
        {
            // Missing files return null and are not cached, so they are retried on later calls.
            if (string.IsNullOrEmpty(fileName) || !File.Exists(fileName))
                return null;
            // The extension alone picks the parser: .cs is C#, anything else Visual Basic.
            return trees.GetOrAdd(fileName, f => string.Equals(Path.GetExtension(f), ".cs", StringComparison.OrdinalIgnoreCase)
                ? CS.CSharpSyntaxTree.ParseText(File.ReadAllText(f), path: f)
                : VB.VisualBasicSyntaxTree.ParseText(File.ReadAllText(f), path: f));
        }

        /// <summary>
        /// The name is prefixed by the nearest enclosing type's own identifier only, without
        /// namespace or outer types. C# methods and constructors use their identifiers. Visual
        /// Basic's Sub New shows as New. Other kinds, such as operators or accessors, show their
        /// syntax kind name.
        /// </summary>
        private static bool TryDescribe(SyntaxNode node, out string name, out IEnumerable<Tuple<string, string>> parameters)
        {
            name = null;
            parameters = null;
            var csMethod = node as CS.Syntax.BaseMethodDeclarationSyntax;
            if (csMethod != null)
            {
                var type = node.Ancestors().OfType<CS.Syntax.BaseTypeDeclarationSyntax>().FirstOrDefault();
                var method = csMethod as CS.Syntax.MethodDeclarationSyntax;
                var memberName = method != null ? method.Identifier.ValueText : (csMethod as CS.Syntax.ConstructorDeclarationSyntax)?.Identifier.ValueText ?? csMethod.Kind().ToString();
                name = (type != null ? type.Identifier.ValueText + "." : string.Empty) + memberName;
                // A parameter with no type syntax gives an empty type text.
                parameters = csMethod.ParameterList.Parameters.Select(p => Tuple.Create(p.Identifier.ValueText, p.Type?.ToString() ?? string.Empty));
                return true;
            }
            var vbMethod = node as VB.Syntax.MethodBlockBaseSyntax;
            if (vbMethod != null)
            {
                var type = node.Ancestors().OfType<VB.Syntax.TypeBlockSyntax>().FirstOrDefault();
                var statement = vbMethod.BlockStatement;
                var memberName = (statement as VB.Syntax.MethodStatementSyntax)?.Identifier.ValueText ??
                                 (statement is VB.Syntax.SubNewStatementSyntax ? "New" : statement.Kind().ToString());
                name = (type != null ? type.BlockStatement.Identifier.ValueText + "." : string.Empty) + memberName;
                // A Visual Basic member without a parameter list has no parameters. A parameter
                // without an As clause is reported as Object.
                parameters = statement.ParameterList == null
                    ? Enumerable.Empty<Tuple<string, string>>()
                    : statement.ParameterList.Parameters.Select(p => Tuple.Create(p.Identifier.Identifier.ValueText, p.AsClause?.Type.ToString() ?? "Object"));
                return true;
            }
            return false;
        }
    }
}
