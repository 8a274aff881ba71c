/*
 * Rewrites a C# syntax tree so that each statement in an instrumented member is preceded by a Step
 * call on the frame, carrying the statement's header position and the names and values of this and
 * the definitely assigned locals and parameters. Each instrumented member body first assigns the
 * frame from ScriptDebuggee.Enter, then runs its statements inside a try whose exception filter
 * calls OnException and whose finally calls Exit. Whether a member qualifies is decided once per
 * declaration node and cached. Statements in lambdas, local functions, async members and iterators
 * are left as they are.
 */
using System.Collections.Generic;
using System.Linq;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using Microsoft.CodeAnalysis.Text;

namespace Veldevik.Scripter.Debugger
{
    /// <summary>
    /// Instruments the methods, constructors, accessors and operators of a C# script. Lambdas,
    /// local functions, iterators and async methods run without stops.
    /// </summary>
    internal sealed class CSharpInstrumenter : CSharpSyntaxRewriter
    {
        /// <summary>
        /// The global:: prefix keeps a script's own names from shadowing the debugger type.
        /// </summary>
        private const string DebuggeeType = "global::Veldevik.Scripter.Debugger.ScriptDebuggee";

        private readonly SemanticModel model;
        /// <summary>
        /// Keys are declaration nodes of the original tree; every lookup passes original nodes,
        /// taken before they are rewritten.
        /// </summary>
        private readonly Dictionary<SyntaxNode, bool> instrumentedMembers = new Dictionary<SyntaxNode, bool>();

        public CSharpInstrumenter(SemanticModel model)
        {
            this.model = model;
        }

        /// <summary>
        /// Only statement lists directly inside a block or switch section of an instrumented body
        /// get steps. Each step goes right before its statement, so the debugger stops before the
        /// statement runs.
        /// </summary>
        public override SyntaxList<TNode> VisitList<TNode>(SyntaxList<TNode> list)
        {
            if (typeof(TNode) != typeof(StatementSyntax) || list.Count == 0 ||
                !(list[0].Parent is BlockSyntax || list[0].Parent is SwitchSectionSyntax) || !IsInInstrumentedBody(list[0]))
                return base.VisitList(list);

            var result = new List<TNode>();
            foreach (var node in list)
            {
                var statement = (StatementSyntax)(SyntaxNode)node;
                // Built from the original node, because the semantic model and spans belong to the
                // original tree and not to the rewritten one.
                var step = MakeStep(statement);
                var visited = (TNode)Visit(node);
                if (step != null)
                    result.Add((TNode)(SyntaxNode)step);
                result.Add(visited);
            }
            return SyntaxFactory.List(result);
        }

        /// <summary>
        /// Handles statements that sit in no list, such as the body of an if without braces. The
        /// step and the statement are wrapped in a new block so they still form one embedded
        /// statement: if (x) y(); becomes if (x) { step; y(); }. Blocks are skipped because
        /// VisitList handles their contents.
        /// </summary>
        public override SyntaxNode Visit(SyntaxNode node)
        {
            var statement = node as StatementSyntax;
            if (statement == null || statement is BlockSyntax || !IsEmbedded(statement) || !IsInInstrumentedBody(statement))
                return base.Visit(node);

            var step = MakeStep(statement);
            var visited = (StatementSyntax)base.Visit(node);
            return step == null ? visited : SyntaxFactory.Block(step, visited);
        }

        /// <summary>
        /// Children are rewritten first, then a method or accessor body is replaced by the Enter
        /// declaration followed by a try holding all the rewritten statements. The frame is
        /// declared outside the try so finally can call Exit. Expression-bodied members have no
        /// block and get no frame.
        /// </summary>
        public override SyntaxNode VisitBlock(BlockSyntax node)
        {
            var visited = (BlockSyntax)base.VisitBlock(node);
            if (!IsMemberBody(node) || !IsInstrumentedMember(node.Parent))
                return visited;

            var symbol = model.GetDeclaredSymbol(node.Parent);
            var enter = SyntaxFactory.ParseStatement(string.Format("var {0} = {1}.Enter({2}, {3});",
                ScriptInstrumenter.FrameVariableName, DebuggeeType,
                ScriptInstrumenter.QuoteCSharp(node.SyntaxTree.FilePath),
                ScriptInstrumenter.QuoteCSharp(ScriptInstrumenter.GetMethodName(symbol))));
            // Braces are doubled for string.Format. The template is parsed with an empty try
            // block, which is then replaced. The filter runs OnException while the exception is in
            // flight; whether it returns true (then throw; rethrows) or false, the exception still
            // leaves the method.
            var guard = (TryStatementSyntax)SyntaxFactory.ParseStatement(string.Format(
                "try {{ }} catch (global::System.Exception {1}) when ({0}.OnException({1})) {{ throw; }} finally {{ {0}.Exit(); }}",
                ScriptInstrumenter.FrameVariableName, ScriptInstrumenter.ExceptionVariableName));
            guard = guard.WithBlock(SyntaxFactory.Block(visited.Statements));
            return visited.WithStatements(SyntaxFactory.List(new StatementSyntax[] { enter, guard }));
        }

        /// <summary>
        /// Covers methods, constructors, operators, conversions and destructors, plus property,
        /// indexer and event accessors.
        /// </summary>
        private static bool IsMemberBody(BlockSyntax block)
        {
            return block.Parent is BaseMethodDeclarationSyntax || block.Parent is AccessorDeclarationSyntax;
        }

        /// <summary>
        /// Parents whose child statement is a single embedded statement rather than part of a list.
        /// </summary>
        private static bool IsEmbedded(StatementSyntax statement)
        {
            var parent = statement.Parent;
            return parent is IfStatementSyntax || parent is ElseClauseSyntax || parent is WhileStatementSyntax ||
                   parent is ForStatementSyntax || parent is CommonForEachStatementSyntax || parent is DoStatementSyntax ||
                   parent is UsingStatementSyntax || parent is LockStatementSyntax || parent is FixedStatementSyntax ||
                   parent is LabeledStatementSyntax;
        }

        /// <summary>
        /// True inside the body of an instrumented member, outside lambdas and local functions.
        /// </summary>
        private bool IsInInstrumentedBody(SyntaxNode node)
        {
            // Walks outward: a lambda or local function reached first excludes the node, the
            // nearest member body decides, and any other member declaration reached first (for
            // example a field initializer) means the node is not in a body.
            foreach (var ancestor in node.Ancestors())
            {
                if (ancestor is AnonymousFunctionExpressionSyntax || ancestor is LocalFunctionStatementSyntax)
                    return false;
                if (ancestor is BlockSyntax && IsMemberBody((BlockSyntax)ancestor))
                    return IsInstrumentedMember(ancestor.Parent);
                if (ancestor is MemberDeclarationSyntax)
                    return false;
            }
            return false;
        }

        /// <summary>
        /// A member qualifies only if its symbol is a method, it is not async and it has no yield.
        /// The yield search does not descend into lambdas or local functions, since their iterators
        /// do not make the member one.
        /// </summary>
        private bool IsInstrumentedMember(SyntaxNode member)
        {
            bool result;
            if (instrumentedMembers.TryGetValue(member, out result))
                return result;

            var method = model.GetDeclaredSymbol(member) as IMethodSymbol;
            result = method != null && !method.IsAsync &&
                     !member.DescendantNodes(n => !(n is AnonymousFunctionExpressionSyntax || n is LocalFunctionStatementSyntax))
                         .OfType<YieldStatementSyntax>().Any();
            instrumentedMembers[member] = result;
            return result;
        }

        private StatementSyntax MakeStep(StatementSyntax statement)
        {
            if (statement is BlockSyntax || statement is EmptyStatementSyntax || statement is LocalFunctionStatementSyntax)
                return null;

            var position = ScriptInstrumenter.GetPosition(statement.SyntaxTree, GetHeaderSpan(statement));
            var names = new List<string>();
            var values = new List<string>();

            var method = GetContainingMethod(statement);
            if (method != null && !method.IsStatic && method.ContainingType != null &&
                method.ContainingType.TypeKind == TypeKind.Class)
            {
                names.Add("this");
                values.Add("this");
            }

            foreach (var variable in GetCapturableVariables(statement))
            {
                names.Add(variable.Name);
                values.Add("@" + variable.Name);
            }

            return SyntaxFactory.ParseStatement(string.Format("{0}.Step({1}, new string[] {{ {2} }}, new object[] {{ {3} }});",
                ScriptInstrumenter.FrameVariableName, ScriptInstrumenter.JoinPosition(position),
                string.Join(", ", names.Select(n => "\"" + n + "\"")), string.Join(", ", values)));
        }

        private IMethodSymbol GetContainingMethod(SyntaxNode node)
        {
            var member = node.Ancestors().FirstOrDefault(a => a is BaseMethodDeclarationSyntax || a is AccessorDeclarationSyntax);
            return member == null ? null : model.GetDeclaredSymbol(member) as IMethodSymbol;
        }

        /// <summary>
        /// The locals and parameters declared before the statement and definitely assigned when
        /// it starts.
        /// </summary>
        private IEnumerable<ISymbol> GetCapturableVariables(StatementSyntax statement)
        {
            // LookupSymbols gives everything in scope at the statement. A C# local is in scope
            // over its whole block, so locals declared by this statement or later ones are dropped
            // by comparing declaration ends. Parameters are always kept.
            var candidates = model.LookupSymbols(statement.SpanStart)
                .Where(s => (s is ILocalSymbol || s is IParameterSymbol) && ScriptInstrumenter.CanCapture(s))
                .Where(s => s is IParameterSymbol ||
                            s.DeclaringSyntaxReferences.All(r => r.Span.End <= statement.SpanStart))
                .ToList();
            if (candidates.Count == 0)
                return candidates;

            // Data-flow analysis can throw ArgumentException for some statements. When it throws
            // or fails, only parameters are kept, because they are assigned on entry. Out
            // parameters were already removed by CanCapture.
            DataFlowAnalysis flow = null;
            try
            {
                flow = model.AnalyzeDataFlow(statement);
            }
            catch (System.ArgumentException)
            {
            }
            if (flow == null || !flow.Succeeded)
                return candidates.Where(s => s is IParameterSymbol);

            var assigned = new HashSet<ISymbol>(flow.DefinitelyAssignedOnEntry, SymbolEqualityComparer.Default);
            // Constants are kept even when the analysis does not list them as assigned.
            return candidates.Where(s => assigned.Contains(s) || (s is ILocalSymbol && ((ILocalSymbol)s).IsConst));
        }

        /// <summary>
        /// The part of a statement shown as current: a compound statement's head, for example
        /// "if (a > b)", or the whole of a simple statement.
        /// </summary>
        private static TextSpan GetHeaderSpan(StatementSyntax statement)
        {
            // The header runs from the statement's start to the token before its first child
            // statement, switch section or catch clause. For if (a > b) x(); that token is ")",
            // giving "if (a > b)". For a switch, the token before the first section is "{", so one
            // more step back reaches ")". When no token of the statement precedes that child, the
            // whole statement is used.
            var body = statement.ChildNodes().FirstOrDefault(c => c is StatementSyntax || c is SwitchSectionSyntax || c is CatchClauseSyntax);
            if (body == null)
                return statement.Span;
            var previous = body.GetFirstToken().GetPreviousToken();
            if (previous.Span.End <= statement.SpanStart)
                return statement.Span;
            if (statement is SwitchStatementSyntax)
                previous = previous.GetPreviousToken();
            return TextSpan.FromBounds(statement.SpanStart, previous.Span.End);
        }
    }
}
