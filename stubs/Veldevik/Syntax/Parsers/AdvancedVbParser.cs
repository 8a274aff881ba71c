// Stand-in for Veldevik.Syntax.Parsers.Advanced.VbParser (Veldevik library): the Visual Basic
// parser of the editor. Its outline (types, members, variables) and syntax errors come from
// Roslyn's Visual Basic parser; keywords are capitalized and blocks closed as the language does.
using System;
using System.Collections;
using System.Drawing;
using System.Linq;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.Text;
using Veldevik.Common;
using Veldevik.Syntax.Advanced;
using SyntaxNode = Veldevik.Syntax.Advanced.SyntaxNode;
using Veldevik.Syntax.CodeCompletion;
using VB = Microsoft.CodeAnalysis.VisualBasic;
using VBS = Microsoft.CodeAnalysis.VisualBasic.Syntax;
using RoslynNode = Microsoft.CodeAnalysis.SyntaxNode;

namespace Veldevik.Syntax.Parsers.Advanced
{
    /// <summary>Token kinds of the Visual Basic lexer; a keyword's kind has the keyword's name.</summary>
    public enum VbLexerToken
    {
        Symbol,
        Identifier,
        Number,
        String,
        Comment,
        AddHandler, AddressOf, Alias, And, AndAlso, As, Boolean, ByRef, Byte, ByVal, Call, Case, Catch, CBool, CByte,
        CChar, CDate, CDbl, CDec, Char, CInt, Class, CLng, CObj, Const, Continue, CSByte, CShort, CSng, CStr, CType,
        CUInt, CULng, CUShort, Date, Decimal, Declare, Default, Delegate, Dim, DirectCast, Do, Double, Each, Else,
        ElseIf, End, EndIf, Enum, Erase, Error, Event, Exit, False, Finally, For, Friend, Function, Get, GetType,
        Global, GoTo, Handles, If, Implements, Imports, In, Inherits, Integer, Interface, Is, IsNot, Let, Lib, Like,
        Long, Loop, Me, Mod, Module, MustInherit, MustOverride, MyBase, MyClass, Namespace, Narrowing, New, Next, Not,
        Nothing, NotInheritable, NotOverridable, Object, Of, On, Operator, Option, Optional, Or, OrElse, Overloads,
        Overridable, Overrides, ParamArray, Partial, Private, Property, Protected, Public, RaiseEvent, ReadOnly, ReDim,
        RemoveHandler, Resume, Return, SByte, Select, Set, Shadows, Shared, Short, Single, Static, Step, Stop, Structure,
        Sub, SyncLock, Then, Throw, To, True, Try, TryCast, TypeOf, UInteger, ULong, UShort, Using, When, While,
        Widening, With, WithEvents, WriteOnly, Xor,
    }

    public class VbParser : Parser
    {
        /// <summary>Keywords, lower case, and their token kinds.</summary>
        protected Hashtable reswords = new Hashtable();

        public VbParser()
        {
            InitReswords();
        }

        public override bool CaseSensitive => false;

        protected virtual void InitReswords()
        {
            reswords.Clear();
            foreach (VbLexerToken token in Enum.GetValues(typeof(VbLexerToken)))
            {
                if (token > VbLexerToken.Comment)
                    reswords[token.ToString().ToLowerInvariant()] = token;
            }
        }

        public override ICodeCompletionRepository CreateRepository()
        {
            var repository = new ReflectionRepository(CaseSensitive, SyntaxTree);
            foreach (var pair in new[]
                     {
                         Tuple.Create("Boolean", typeof(bool)), Tuple.Create("Byte", typeof(byte)), Tuple.Create("Char", typeof(char)),
                         Tuple.Create("Date", typeof(DateTime)), Tuple.Create("Decimal", typeof(decimal)), Tuple.Create("Double", typeof(double)),
                         Tuple.Create("Single", typeof(float)), Tuple.Create("Integer", typeof(int)), Tuple.Create("Long", typeof(long)),
                         Tuple.Create("Object", typeof(object)), Tuple.Create("Short", typeof(short)), Tuple.Create("String", typeof(string)),
                     })
                repository.RegisterType(pair.Item1, pair.Item2);
            InitGlobalModules(repository);
            repository.RegisterDefaultAssemblies(TechnologyEnvironment.DotNet);
            return repository;
        }

        /// <summary>Registers the modules of the Visual Basic runtime whose members are used
        /// without a qualifier.</summary>
        protected virtual void InitGlobalModules(ReflectionRepository repository)
        {
            repository.RegisterAssembly(typeof(Microsoft.VisualBasic.Strings).Assembly);
            repository.RegisterType("Strings", typeof(Microsoft.VisualBasic.Strings));
            repository.RegisterType("Conversion", typeof(Microsoft.VisualBasic.Conversion));
            repository.RegisterType("DateAndTime", typeof(Microsoft.VisualBasic.DateAndTime));
            repository.RegisterType("Interaction", typeof(Microsoft.VisualBasic.Interaction));
            repository.RegisterType("Information", typeof(Microsoft.VisualBasic.Information));
        }

        /// <summary>The outline of the whole file: types, members and their variables, with
        /// Roslyn's syntax errors.</summary>
        protected override bool ParseUnit()
        {
            var text = Strings.Text;
            var tree = VB.VisualBasicSyntaxTree.ParseText(text, path: FileName ?? string.Empty);
            AddErrors(SyntaxTree.Root, tree.GetDiagnostics(), 0);
            AddOutline(tree.GetRoot(), tree.GetText(), 0);
            return true;
        }

        /// <summary>Reads the whole text as the statements of a method body: its variables become
        /// nodes of the method, its syntax errors errors of the method.</summary>
        protected bool ParseMethodBody(ISyntaxNode method, VbLexerToken endToken)
        {
            var text = "Module __M\r\nSub __B()\r\n" + Strings.Text + "\r\nEnd Sub\r\nEnd Module";
            var tree = VB.VisualBasicSyntaxTree.ParseText(text, path: FileName ?? string.Empty);
            AddErrors(method, tree.GetDiagnostics(), -2);
            var source = tree.GetText();
            foreach (var declarator in tree.GetRoot().DescendantNodes().OfType<VBS.VariableDeclaratorSyntax>())
                AddVariables(method, declarator, source, -2);
            prevPosition = Strings.Count == 0 ? Point.Empty : new Point(Strings[Strings.Count - 1].Length, Strings.Count - 1);
            return true;
        }

        public override StringItemInfo[] GetColorData(string line)
        {
            line = line ?? string.Empty;
            var result = new StringItemInfo[line.Length];
            var inString = false;
            for (var i = 0; i < line.Length; i++)
            {
                var c = line[i];
                if (!inString && c == '\'')
                {
                    for (var j = i; j < line.Length; j++)
                        result[j].Data = (int)VbLexerToken.Comment;
                    break;
                }
                if (c == '"')
                {
                    inString = !inString;
                    result[i].Data = (int)VbLexerToken.String;
                    continue;
                }
                result[i].Data = inString ? (int)VbLexerToken.String
                    : IsWordCharacter(c) ? (int)VbLexerToken.Identifier
                    : (int)VbLexerToken.Symbol;
            }
            return result;
        }

        public override string SmartFormatLine(string line)
        {
            var operations = new TextUndoList();
            SmartCapitalize(line ?? string.Empty, GetColorData(line), operations);
            return operations.Apply(line ?? string.Empty);
        }

        /// <summary>Spells the keywords of a line as the language does, for example "end if" as
        /// "End If".</summary>
        protected virtual void SmartCapitalize(string s, StringItemInfo[] colorData, ITextUndoList operations)
        {
            var i = 0;
            while (i < s.Length)
            {
                if (colorData[i].Data != (int)VbLexerToken.Identifier)
                {
                    i++;
                    continue;
                }
                var j = i;
                while (j < s.Length && colorData[j].Data == (int)VbLexerToken.Identifier)
                    j++;
                var word = s.Substring(i, j - i);
                var token = reswords[word.ToLowerInvariant()];
                if (token != null)
                {
                    var spelled = token.ToString() == VbLexerToken.EndIf.ToString() ? "End If" : token.ToString();
                    if (spelled != word)
                        operations.Add(new TextUndo(i, word.Length, spelled));
                }
                i = j;
            }
        }

        /// <summary>After a line break, the end of the block the previous line opens, when it is
        /// not closed yet.</summary>
        public override bool ProcessAutoComplete(string text, Point position, ref string code)
        {
            code = string.Empty;
            var lineIndex = position.Y - 1;
            if (text == null && (lineIndex < 0 || lineIndex >= Strings.Count))
                return false;
            var line = (text ?? Strings[lineIndex]).Trim();
            var lower = line.ToLowerInvariant();
            string closer = null;
            if (lower.StartsWith("if ") && lower.EndsWith(" then"))
                closer = "End If";
            else if (lower.StartsWith("for "))
                closer = "Next";
            else if (lower.StartsWith("while "))
                closer = "End While";
            else if (lower == "do" || lower.StartsWith("do "))
                closer = "Loop";
            else if (lower.StartsWith("select case "))
                closer = "End Select";
            else if (lower == "try")
                closer = "End Try";
            else if (lower.StartsWith("with "))
                closer = "End With";
            else if (lower.StartsWith("using "))
                closer = "End Using";
            else if (System.Text.RegularExpressions.Regex.IsMatch(lower, @"^((public|private|friend|protected|shared|overrides|overridable)\s+)*sub\s"))
                closer = "End Sub";
            else if (System.Text.RegularExpressions.Regex.IsMatch(lower, @"^((public|private|friend|protected|shared|overrides|overridable)\s+)*function\s"))
                closer = "End Function";
            if (closer == null)
                return false;

            // Not when the block is already closed further down at the same indentation.
            var indent = (text ?? (lineIndex >= 0 && lineIndex < Strings.Count ? Strings[lineIndex] : string.Empty)).Length -
                         (text ?? (lineIndex >= 0 && lineIndex < Strings.Count ? Strings[lineIndex] : string.Empty)).TrimStart().Length;
            for (var i = position.Y; i < Strings.Count; i++)
            {
                var next = Strings[i];
                if (next.Trim().Length == 0)
                    continue;
                var nextIndent = next.Length - next.TrimStart().Length;
                if (nextIndent < indent)
                    break;
                if (nextIndent == indent && next.Trim().StartsWith(closer, StringComparison.OrdinalIgnoreCase))
                    return false;
                if (nextIndent == indent)
                    break;
            }
            code = closer;
            return true;
        }

        private void AddErrors(ISyntaxNode node, System.Collections.Generic.IEnumerable<Diagnostic> diagnostics, int lineOffset)
        {
            foreach (var diagnostic in diagnostics.Where(d => d.Severity == DiagnosticSeverity.Error))
            {
                var span = diagnostic.Location.GetLineSpan();
                var start = new Point(span.StartLinePosition.Character, span.StartLinePosition.Line + lineOffset);
                if (start.Y < 0 || start.Y >= Math.Max(1, Strings.Count))
                    continue;
                node.AddError(new SyntaxError(start, diagnostic.GetMessage(), SyntaxErrorType.Error)
                {
                    Range = new Range(start, new Point(span.EndLinePosition.Character, span.EndLinePosition.Line + lineOffset)),
                });
            }
        }

        private void AddOutline(RoslynNode roslynNode, SourceText text, int lineOffset)
        {
            foreach (var child in roslynNode.ChildNodes())
            {
                var type = child as VBS.TypeBlockSyntax;
                var method = child as VBS.MethodBlockBaseSyntax;
                var field = child as VBS.FieldDeclarationSyntax;
                var property = child as VBS.PropertyStatementSyntax;
                if (type != null)
                {
                    var node = MakeNode(type, type.BlockStatement.Identifier.ValueText,
                        type is VBS.ModuleBlockSyntax || type is VBS.ClassBlockSyntax ? NetNodeType.ClassNode
                        : type is VBS.StructureBlockSyntax ? NetNodeType.Structure : NetNodeType.Interface, text, lineOffset);
                    AddNode(node);
                    SyntaxTree.Push(node);
                    AddOutline(child, text, lineOffset);
                    SyntaxTree.Pop();
                }
                else if (method != null)
                {
                    var statement = method.BlockStatement as VBS.MethodStatementSyntax;
                    var name = statement != null ? statement.Identifier.ValueText : method.BlockStatement is VBS.SubNewStatementSyntax ? "New" : method.BlockStatement.Kind().ToString();
                    var node = MakeNode(method, name, NetNodeType.MethodNode, text, lineOffset);
                    AddNode(node);
                    foreach (var declarator in method.DescendantNodes().OfType<VBS.VariableDeclaratorSyntax>())
                        AddVariables(node, declarator, text, lineOffset);
                    if (method.BlockStatement.ParameterList != null)
                        foreach (var parameter in method.BlockStatement.ParameterList.Parameters)
                            AddVariable(node, parameter.Identifier.Identifier.ValueText, parameter.AsClause?.Type.ToString(), parameter, text, lineOffset);
                }
                else if (field != null)
                {
                    foreach (var declarator in field.Declarators)
                        AddVariables(SyntaxTree.Current, declarator, text, lineOffset, NetNodeType.Field);
                }
                else if (property != null)
                {
                    var node = MakeNode(property, property.Identifier.ValueText, NetNodeType.Property, text, lineOffset);
                    if (property.AsClause != null)
                        node.AddAttribute(new SyntaxAttribute(node.Position, NetNodeType.FieldType.ToString(), ((property.AsClause as VBS.SimpleAsClauseSyntax)?.Type.ToString() ?? property.AsClause.ToString())));
                    AddNode(node);
                }
                else if (child is VBS.NamespaceBlockSyntax || child is VBS.CompilationUnitSyntax)
                {
                    AddOutline(child, text, lineOffset);
                }
            }
        }

        private void AddVariables(ISyntaxNode parent, VBS.VariableDeclaratorSyntax declarator, SourceText text, int lineOffset,
            NetNodeType kind = NetNodeType.LocalVariable)
        {
            string typeName = null;
            var simple = declarator.AsClause as VBS.SimpleAsClauseSyntax;
            var asNew = declarator.AsClause as VBS.AsNewClauseSyntax;
            if (simple != null)
                typeName = simple.Type.ToString();
            else if (asNew != null && asNew.NewExpression is VBS.ObjectCreationExpressionSyntax)
                typeName = ((VBS.ObjectCreationExpressionSyntax)asNew.NewExpression).Type.ToString();
            foreach (var name in declarator.Names)
                AddVariable(parent, name.Identifier.ValueText, typeName, name, text, lineOffset, kind);
        }

        private void AddVariable(ISyntaxNode parent, string name, string typeName, RoslynNode at, SourceText text, int lineOffset,
            NetNodeType kind = NetNodeType.LocalVariable)
        {
            var node = MakeNode(at, name, kind, text, lineOffset);
            if (!string.IsNullOrEmpty(typeName))
                node.AddAttribute(new SyntaxAttribute(node.Position, NetNodeType.FieldType.ToString(), typeName));
            parent.AddChild(node);
        }

        private static ISyntaxNode MakeNode(RoslynNode roslynNode, string name, NetNodeType kind, SourceText text, int lineOffset)
        {
            var span = text.Lines.GetLinePositionSpan(roslynNode.Span);
            var start = new Point(span.Start.Character, span.Start.Line + lineOffset);
            var node = new SyntaxNode(start, name, (int)kind,
                kind == NetNodeType.ClassNode || kind == NetNodeType.MethodNode ? SyntaxNodeOptions.Outlining : SyntaxNodeOptions.None);
            node.Range = new Range(start, new Point(span.End.Character, span.End.Line + lineOffset));
            return node;
        }
    }
}
