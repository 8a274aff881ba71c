// Stand-in for Veldevik.Syntax.Parsers.Roslyn (Veldevik library): C# and Visual Basic parsers
// that keep the edited text as a document of a Roslyn workspace, for syntax errors, outline and
// completion from the semantic model.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.Text;
using Veldevik.Common;
using Veldevik.Syntax.Advanced;
using SyntaxNode = Veldevik.Syntax.Advanced.SyntaxNode;
using Veldevik.Syntax.CodeCompletion;
using RoslynNode = Microsoft.CodeAnalysis.SyntaxNode;

namespace Veldevik.Syntax.Parsers.Roslyn
{
    /// <summary>A Roslyn workspace and the project edited documents belong to.</summary>
    public interface IRoslynSolution
    {
        Workspace Workspace { get; }

        ProjectId ProjectId { get; }
    }

    /// <summary>A workspace of its own with one project of the given language, referring to the
    /// framework's main assemblies.</summary>
    public class RoslynSolution : IRoslynSolution
    {
        private static readonly Type[] referencedTypes =
        {
            typeof(object), typeof(Uri), typeof(Enumerable), typeof(System.Data.DataTable), typeof(System.Drawing.Point),
            typeof(System.Windows.Forms.Form), typeof(System.Xml.XmlDocument), typeof(Microsoft.VisualBasic.Strings),
        };

        public RoslynSolution(string language)
        {
            var workspace = new AdhocWorkspace();
            var references = referencedTypes.Select(t => t.Assembly.Location).Distinct()
                .Select(path => (MetadataReference)MetadataReference.CreateFromFile(path)).ToList();
            var project = workspace.AddProject(ProjectInfo.Create(ProjectId.CreateNewId(), VersionStamp.Create(), "Script", "Script",
                language, metadataReferences: references));
            Workspace = workspace;
            ProjectId = project.Id;
        }

        public Workspace Workspace { get; private set; }

        public ProjectId ProjectId { get; private set; }

        /// <summary>Refers the project to an assembly file.</summary>
        public void AddReference(string path)
        {
            var solution = Workspace.CurrentSolution.AddMetadataReference(ProjectId, MetadataReference.CreateFromFile(path));
            Workspace.TryApplyChanges(solution);
        }
    }

    /// <summary>The parser's document in the workspace, and completion from its semantic
    /// model.</summary>
    public class RoslynRepository : ICodeCompletionRepository
    {
        private readonly RoslynParser parser;

        internal RoslynRepository(RoslynParser parser)
        {
            this.parser = parser;
        }

        public Document Document => parser.Document;

        public void RegisterSyntaxTree(ISyntaxTree syntaxTree)
        {
        }

        public void UnregisterSyntaxTree(ISyntaxTree syntaxTree)
        {
        }

        public IListMembers GetMembers(string expression)
        {
            return new ListMembers();
        }

        public IListMembers GetGlobalNames()
        {
            return new ListMembers();
        }

        /// <summary>The symbols usable at a position: the members of what stands before a dot, or
        /// every name in scope.</summary>
        internal IListMembers GetSymbolsAt(int position)
        {
            var result = new ListMembers();
            var document = Document;
            if (document == null)
                return result;
            var model = document.GetSemanticModelAsync().Result;
            var root = document.GetSyntaxRootAsync().Result;
            var text = document.GetTextAsync().Result.ToString();

            var wordStart = position;
            while (wordStart > 0 && (char.IsLetterOrDigit(text[wordStart - 1]) || text[wordStart - 1] == '_'))
                wordStart--;
            IEnumerable<ISymbol> symbols;
            if (wordStart > 0 && text[wordStart - 1] == '.')
            {
                var token = root.FindToken(wordStart - 1);
                var expression = token.Parent?.ChildNodes().FirstOrDefault();
                var info = expression == null ? default(SymbolInfo) : model.GetSymbolInfo(expression);
                var type = expression == null ? null : model.GetTypeInfo(expression).Type;
                var container = info.Symbol as INamespaceOrTypeSymbol ?? type;
                symbols = container == null ? Enumerable.Empty<ISymbol>() : model.LookupSymbols(wordStart, container, includeReducedExtensionMethods: true);
            }
            else
            {
                symbols = model.LookupSymbols(wordStart);
            }

            foreach (var group in symbols.Where(s => s.CanBeReferencedByName).GroupBy(s => s.Name).OrderBy(g => g.Key, StringComparer.OrdinalIgnoreCase))
            {
                var symbol = group.First();
                var member = result.AddListMember();
                member.Name = symbol.Name;
                member.Description = symbol.ToDisplayString();
                member.Attributes = symbol.Kind == SymbolKind.Method ? MemberAttribute.Method
                    : symbol.Kind == SymbolKind.Property ? MemberAttribute.Property
                    : symbol.Kind == SymbolKind.Field || symbol.Kind == SymbolKind.Local || symbol.Kind == SymbolKind.Parameter ? MemberAttribute.Field
                    : symbol.Kind == SymbolKind.Event ? MemberAttribute.Event
                    : MemberAttribute.Type;
            }
            return result;
        }
    }

    /// <summary>A parser whose text is a document of a Roslyn workspace.</summary>
    public abstract class RoslynParser : Parser
    {
        private IRoslynSolution roslynSolution;
        private DocumentId documentId;
        private RoslynRepository repository;

        protected RoslynParser()
        {
        }

        protected RoslynParser(IRoslynSolution roslynSolution)
        {
            this.roslynSolution = roslynSolution;
        }

        /// <summary>LanguageNames.CSharp or LanguageNames.VisualBasic.</summary>
        protected abstract string Language { get; }

        /// <summary>The workspace the document lives in; one of its own when none was given.</summary>
        protected IRoslynSolution RoslynSolution
        {
            get
            {
                if (roslynSolution == null)
                    roslynSolution = new RoslynSolution(Language);
                return roslynSolution;
            }
        }

        public RoslynRepository Repository
        {
            get
            {
                if (repository == null)
                    repository = new RoslynRepository(this);
                return repository;
            }
        }

        /// <summary>The document with the parser's current text.</summary>
        internal Document Document
        {
            get
            {
                var solution = RoslynSolution.Workspace.CurrentSolution;
                if (documentId == null || solution.GetDocument(documentId) == null)
                {
                    var name = string.IsNullOrEmpty(FileName) ? "Script" + (Language == LanguageNames.CSharp ? ".cs" : ".vb") : Path.GetFileName(FileName);
                    var document = solution.GetProject(RoslynSolution.ProjectId).AddDocument(name, SourceText.From(Strings.Text), filePath: FileName);
                    RoslynSolution.Workspace.TryApplyChanges(document.Project.Solution);
                    documentId = document.Id;
                }
                var current = RoslynSolution.Workspace.CurrentSolution.GetDocument(documentId);
                // The document follows the parser's lines, whoever changed them.
                var text = Strings.Text;
                SourceText sourceText;
                if (!current.TryGetText(out sourceText) || sourceText.ToString() != text)
                {
                    RoslynSolution.Workspace.TryApplyChanges(current.Project.Solution.WithDocumentText(documentId, SourceText.From(text)));
                    current = RoslynSolution.Workspace.CurrentSolution.GetDocument(documentId);
                }
                return current;
            }
        }

        public override ICodeCompletionRepository CreateRepository()
        {
            return Repository;
        }

        protected override ISyntaxParser CreateThreadParser()
        {
            return this;
        }

        /// <summary>Puts the text into the document, and reads the outline and syntax errors.</summary>
        public override void ReparseText()
        {
            ParseText();
        }

        protected override bool ParseUnit()
        {
            var document = Document;
            var tree = document.GetSyntaxTreeAsync().Result;
            var text = tree.GetText();
            foreach (var diagnostic in tree.GetDiagnostics().Where(d => d.Severity == DiagnosticSeverity.Error))
            {
                var span = diagnostic.Location.GetLineSpan();
                var start = new Point(span.StartLinePosition.Character, span.StartLinePosition.Line);
                SyntaxTree.Root.AddError(new SyntaxError(start, diagnostic.GetMessage(), SyntaxErrorType.Error)
                {
                    Range = new Range(start, new Point(span.EndLinePosition.Character, span.EndLinePosition.Line)),
                });
            }
            var model = document.GetSemanticModelAsync().Result;
            AddOutline(tree.GetRoot(), model, text);
            return true;
        }

        public override void ProcessCodeCompletion(Point position, CodeCompletionArgs e)
        {
            if (e.CompletionType == CodeCompletionType.QuickInfo)
            {
                base.ProcessCodeCompletion(position, e);
                return;
            }
            if (e.CompletionType != CodeCompletionType.ListMembers && e.CompletionType != CodeCompletionType.CompleteWord)
                return;
            var text = Document.GetTextAsync().Result;
            if (position.Y < 0 || position.Y >= text.Lines.Count)
                return;
            var line = text.Lines[position.Y];
            var offset = line.Start + Math.Min(position.X, line.Span.Length);
            var members = Repository.GetSymbolsAt(offset);
            e.Provider = members;
            e.NeedShow = members.Count > 0;
        }

        private void AddOutline(RoslynNode roslynNode, SemanticModel model, SourceText text)
        {
            var parentSymbol = model.GetDeclaredSymbol(roslynNode);
            foreach (var child in roslynNode.ChildNodes())
            {
                var symbol = model.GetDeclaredSymbol(child);
                if (symbol != null && SymbolEqualityComparer.Default.Equals(symbol, parentSymbol))
                    continue;
                var kind = symbol == null ? (NetNodeType?)null
                    : symbol is INamespaceSymbol ? NetNodeType.Namespace
                    : symbol is INamedTypeSymbol ? (((INamedTypeSymbol)symbol).TypeKind == TypeKind.Interface ? NetNodeType.Interface
                        : ((INamedTypeSymbol)symbol).TypeKind == TypeKind.Struct ? NetNodeType.Structure
                        : ((INamedTypeSymbol)symbol).TypeKind == TypeKind.Enum ? NetNodeType.Enum : NetNodeType.ClassNode)
                    : symbol is IMethodSymbol ? NetNodeType.MethodNode
                    : symbol is IPropertySymbol ? NetNodeType.Property
                    : symbol is IFieldSymbol ? NetNodeType.Field
                    : symbol is IEventSymbol ? NetNodeType.Event
                    : (NetNodeType?)null;
                if (kind == null)
                {
                    AddOutline(child, model, text);
                    continue;
                }
                var span = text.Lines.GetLinePositionSpan(child.Span);
                var start = new Point(span.Start.Character, span.Start.Line);
                var node = new SyntaxNode(start, symbol.Name, (int)kind.Value,
                    kind == NetNodeType.ClassNode || kind == NetNodeType.MethodNode || kind == NetNodeType.Namespace ? SyntaxNodeOptions.Outlining : SyntaxNodeOptions.None)
                {
                    Range = new Range(start, new Point(span.End.Character, span.End.Line)),
                };
                var typed = symbol as IFieldSymbol != null ? ((IFieldSymbol)symbol).Type : (symbol as IPropertySymbol)?.Type;
                if (typed != null)
                    node.AddAttribute(new SyntaxAttribute(start, NetNodeType.FieldType.ToString(), typed.ToDisplayString()));
                node.AddAttribute(new SyntaxAttribute(start, NetNodeType.Modifier.ToString(), symbol.DeclaredAccessibility.ToString()));
                AddNode(node);
                if (kind != NetNodeType.MethodNode && kind != NetNodeType.Field && kind != NetNodeType.Property)
                {
                    SyntaxTree.Push(node);
                    AddOutline(child, model, text);
                    SyntaxTree.Pop();
                }
            }
        }
    }

    public class VbParser : RoslynParser
    {
        public VbParser()
        {
        }

        public VbParser(IRoslynSolution roslynSolution)
            : base(roslynSolution)
        {
        }

        protected override string Language => LanguageNames.VisualBasic;
    }

    public class CsParser : RoslynParser
    {
        public CsParser()
        {
        }

        public CsParser(IRoslynSolution roslynSolution)
            : base(roslynSolution)
        {
        }

        public override bool CaseSensitive => true;

        protected override string Language => LanguageNames.CSharp;
    }
}
