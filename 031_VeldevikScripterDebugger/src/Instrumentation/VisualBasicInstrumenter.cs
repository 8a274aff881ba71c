/*
 * Rewrites a Visual Basic syntax tree like the C# rewriter does: a Step call goes before each
 * statement in an instrumented member's statement lists, and each member block's statements move
 * into a Try with a Catch When filter and a Finally, after a Dim of the frame from Enter.
 * Generated code is parsed from strings and given explicit line ends, since Visual Basic separates
 * statements by newlines. Eligibility is cached per member block. Lambdas, async members,
 * iterators and members using On Error or Resume are left as they are.
 */
using System.Collections.Generic;
using System.Linq;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.Text;
using Microsoft.CodeAnalysis.VisualBasic;
using Microsoft.CodeAnalysis.VisualBasic.Syntax;

namespace Veldevik.Scripter.Debugger
{
    /// <summary>
    /// Instruments the methods, constructors, accessors and operators of a Visual Basic script.
    /// Lambdas, iterators, async methods and methods with On Error or Resume run without stops.
    /// </summary>
    internal sealed class VisualBasicInstrumenter : VisualBasicSyntaxRewriter
    {
        private readonly SemanticModel model;
        /// <summary>
        /// Keyed by member blocks of the original tree.
        /// </summary>
        private readonly Dictionary<SyntaxNode, bool> instrumentedMembers = new Dictionary<SyntaxNode, bool>();

        public VisualBasicInstrumenter(SemanticModel model)
        {
            this.model = model;
        }

        /// <summary>
        /// In Visual Basic, If blocks, loops and similar block statements keep their bodies as
        /// statement lists, so unlike C# no separate handling of embedded statements is needed.
        /// Lists of single-line If and Else, lambdas, and file, namespace or type level
        /// declarations are excluded.
        /// </summary>
        public override SyntaxList<TNode> VisitList<TNode>(SyntaxList<TNode> list)
        {
            if (typeof(TNode) != typeof(StatementSyntax) || list.Count == 0 || !IsStatementBlock(list[0].Parent) ||
                !IsInInstrumentedBody(list[0]))
                return base.VisitList(list);

            var result = new List<TNode>();
            foreach (var node in list)
            {
                var statement = (StatementSyntax)(SyntaxNode)node;
                // Taken from the original node, whose spans and symbols the semantic model knows.
                var step = MakeStep(statement);
                var visited = (TNode)Visit(node);
                if (step != null)
                    result.Add((TNode)(SyntaxNode)step);
                result.Add(visited);
            }
            return SyntaxFactory.List(result);
        }

        /// <summary>
        /// Each of the four member kinds is rewritten inside first, then wrapped by WrapBody using
        /// the original node for symbol lookup.
        /// </summary>
        public override SyntaxNode VisitMethodBlock(MethodBlockSyntax node)
        {
            return WrapBody(node, (MethodBlockSyntax)base.VisitMethodBlock(node));
        }

        public override SyntaxNode VisitConstructorBlock(ConstructorBlockSyntax node)
        {
            return WrapBody(node, (ConstructorBlockSyntax)base.VisitConstructorBlock(node));
        }

        public override SyntaxNode VisitAccessorBlock(AccessorBlockSyntax node)
        {
            return WrapBody(node, (AccessorBlockSyntax)base.VisitAccessorBlock(node));
        }

        public override SyntaxNode VisitOperatorBlock(OperatorBlockSyntax node)
        {
            return WrapBody(node, (OperatorBlockSyntax)base.VisitOperatorBlock(node));
        }

        /// <summary>
        /// Puts the statements of a member into a frame: enter, Try the statements, report an
        /// exception passing by, exit in Finally. A constructor's call of another constructor
        /// stays first.
        /// </summary>
        private SyntaxNode WrapBody(MethodBlockBaseSyntax original, MethodBlockBaseSyntax visited)
        {
            if (!IsInstrumentedMember(original))
                return visited;

            var statements = visited.Statements.ToList();
            var leading = new List<StatementSyntax>();
            // Visual Basic requires a constructor's MyBase.New, Me.New or MyClass.New call to be
            // its first statement, so it must stay ahead of the frame. The original list is
            // checked, because the rewritten one begins with a step.
            if (original is ConstructorBlockSyntax && statements.Count > 0 && IsConstructorCall(FirstOriginalStatement(original)))
            {
                // The step of the constructor call and the call itself stay ahead of the frame.
                var callIndex = statements.FindIndex(IsConstructorCall);
                // Everything up to and including the call is moved ahead of the frame, but the
                // Where drops step calls, so the constructor call itself leads the body.
                leading.AddRange(statements.Take(callIndex + 1).Where(s => !IsStep(s)));
                statements = statements.Skip(callIndex + 1).ToList();
            }

            var symbol = model.GetDeclaredSymbol(original);
            // Parsed statements carry no line end, and Visual Basic needs one between statements.
            var newLine = SyntaxFactory.EndOfLineTrivia("\r\n");
            var enter = SyntaxFactory.ParseExecutableStatement(string.Format("Dim {0} = {1}.Enter({2}, {3})",
                    ScriptInstrumenter.FrameVariableName, ScriptInstrumenter.DebuggeeTypeName,
                    ScriptInstrumenter.QuoteVisualBasic(original.SyntaxTree.FilePath),
                    ScriptInstrumenter.QuoteVisualBasic(ScriptInstrumenter.GetMethodName(symbol))))
                .WithTrailingTrivia(newLine);
            var guardText = string.Format(
                "Try\r\nCatch {1} As Global.System.Exception When {0}.OnException({1})\r\nThrow\r\nFinally\r\n{0}.Exit()\r\nEnd Try\r\n",
                ScriptInstrumenter.FrameVariableName, ScriptInstrumenter.ExceptionVariableName);
            // The template is parsed with an empty Try, whose statements are then replaced. Throw
            // inside the Catch rethrows after OnException has seen the exception.
            var guard = (TryBlockSyntax)SyntaxFactory.ParseExecutableStatement(guardText);
            guard = guard.WithStatements(SyntaxFactory.List(statements)).WithTrailingTrivia(newLine);

            var body = new List<StatementSyntax>(leading) { enter, guard };
            return visited.WithStatements(SyntaxFactory.List(body));
        }

        private static StatementSyntax FirstOriginalStatement(MethodBlockBaseSyntax block)
        {
            return block.Statements.FirstOrDefault();
        }

        /// <summary>
        /// Matches a call to New on MyBase, Me or MyClass, written either as a Call statement or as
        /// an expression statement, with or without an argument list.
        /// </summary>
        private static bool IsConstructorCall(StatementSyntax statement)
        {
            var call = statement as CallStatementSyntax;
            var expression = call != null ? call.Invocation : (statement as ExpressionStatementSyntax)?.Expression;
            var invocation = expression as InvocationExpressionSyntax;
            var access = (invocation?.Expression ?? expression) as MemberAccessExpressionSyntax;
            return access != null && access.Name.Identifier.ValueText == "New" &&
                   (access.Expression is MyBaseExpressionSyntax || access.Expression is MeExpressionSyntax ||
                    access.Expression is MyClassExpressionSyntax);
        }

        /// <summary>
        /// Recognizes a generated step by its receiver text being the frame variable name.
        /// </summary>
        private static bool IsStep(StatementSyntax statement)
        {
            var expression = (statement as ExpressionStatementSyntax)?.Expression as InvocationExpressionSyntax;
            var access = expression?.Expression as MemberAccessExpressionSyntax;
            return access != null && access.Expression.ToString() == ScriptInstrumenter.FrameVariableName;
        }

        private static bool IsStatementBlock(SyntaxNode parent)
        {
            return parent != null && !(parent is SingleLineIfStatementSyntax) && !(parent is SingleLineElseClauseSyntax) &&
                   !(parent is SingleLineLambdaExpressionSyntax) && !(parent is MultiLineLambdaExpressionSyntax) &&
                   !(parent is CompilationUnitSyntax) && !(parent is TypeBlockSyntax) && !(parent is NamespaceBlockSyntax);
        }

        /// <summary>
        /// The nearest member block decides; a lambda or a type block reached first means the node
        /// is not in an instrumented body.
        /// </summary>
        private bool IsInInstrumentedBody(SyntaxNode node)
        {
            foreach (var ancestor in node.Ancestors())
            {
                if (ancestor is LambdaExpressionSyntax)
                    return false;
                if (ancestor is MethodBlockBaseSyntax)
                    return IsInstrumentedMember(ancestor);
                if (ancestor is TypeBlockSyntax)
                    return false;
            }
            return false;
        }

        private bool IsInstrumentedMember(SyntaxNode member)
        {
            bool result;
            if (instrumentedMembers.TryGetValue(member, out result))
                return result;

            var method = model.GetDeclaredSymbol(member) as IMethodSymbol;
            // The scan does not descend into lambdas, so only the member's own statements count.
            var descendants = member.DescendantNodes(n => !(n is LambdaExpressionSyntax)).ToList();
            result = method != null && !method.IsAsync &&
                     !descendants.Any(n => n is OnErrorGoToStatementSyntax || n is OnErrorResumeNextStatementSyntax ||
                                           n is ResumeStatementSyntax || n is YieldStatementSyntax);
            instrumentedMembers[member] = result;
            return result;
        }

        /// <summary>
        /// Empty statements, labels, nested member blocks and declarations other than Dim get no
        /// step. Values are written as [name] escaped identifiers, so names that are keywords still
        /// compile. Me is left out for static members, structures, and the constructor call of a
        /// constructor. A result looks like __vdbgFrame.Step(3, 5, 3, 14, New String() {"Me", "x"},
        /// New Object() {Me, [x]}).
        /// </summary>
        private StatementSyntax MakeStep(StatementSyntax statement)
        {
            if (statement is EmptyStatementSyntax || statement is LabelStatementSyntax ||
                statement is MethodBlockBaseSyntax || statement is DeclarationStatementSyntax && !(statement is LocalDeclarationStatementSyntax))
                return null;

            var position = ScriptInstrumenter.GetPosition(statement.SyntaxTree, GetHeaderSpan(statement));
            var names = new List<string>();
            var values = new List<string>();

            var method = statement.Ancestors().OfType<MethodBlockBaseSyntax>().Select(m => model.GetDeclaredSymbol(m) as IMethodSymbol).FirstOrDefault();
            if (method != null && !method.IsStatic && method.ContainingType != null &&
                method.ContainingType.TypeKind == TypeKind.Class && !(statement is ConstructorBlockSyntax) &&
                !(method.MethodKind == MethodKind.Constructor && IsConstructorCall(statement)))
            {
                names.Add("Me");
                values.Add("Me");
            }

            foreach (var variable in GetCapturableVariables(statement))
            {
                names.Add(variable.Name);
                values.Add("[" + variable.Name + "]");
            }

            return SyntaxFactory.ParseExecutableStatement(string.Format("{0}.Step({1}, New String() {{{2}}}, New Object() {{{3}}})",
                    ScriptInstrumenter.FrameVariableName, ScriptInstrumenter.JoinPosition(position),
                    string.Join(", ", names.Select(ScriptInstrumenter.QuoteVisualBasic)), string.Join(", ", values)))
                .WithTrailingTrivia(SyntaxFactory.EndOfLineTrivia("\r\n"));
        }

        /// <summary>
        /// The locals declared before the statement, and the parameters, in scope where it starts.
        /// </summary>
        private IEnumerable<ISymbol> GetCapturableVariables(StatementSyntax statement)
        {
            // Keeps parameters and the locals whose declarations end before the statement starts.
            // Unlike C#, no data-flow check is made. Visual Basic names ignore case, so the
            // grouping keeps at most one symbol per name regardless of case.
            return model.LookupSymbols(statement.SpanStart)
                .Where(s => (s is ILocalSymbol || s is IParameterSymbol) && ScriptInstrumenter.CanCapture(s))
                .Where(s => s is IParameterSymbol ||
                            s.DeclaringSyntaxReferences.All(r => r.Span.End <= statement.SpanStart))
                .GroupBy(s => s.Name, System.StringComparer.OrdinalIgnoreCase)
                .Select(g => g.First());
        }

        /// <summary>
        /// The opening statement of a block statement, for example "If a > b Then", or the whole of
        /// a simple statement.
        /// </summary>
        private static TextSpan GetHeaderSpan(StatementSyntax statement)
        {
            // Block kinds such as MultiLineIfBlock hold their opening statement as the first
            // child, so "If a > b Then … End If" yields the span of "If a > b Then". Any other
            // statement uses its whole span.
            var children = statement.ChildNodes().ToList();
            if (children.Count > 1 && children[0] is StatementSyntax && statement.Kind().ToString().EndsWith("Block"))
                return children[0].Span;
            return statement.Span;
        }
    }
}
