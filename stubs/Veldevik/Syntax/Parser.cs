// Stand-in for Veldevik.Syntax.Parser and its contracts (Veldevik library): a lexer and parser
// bound to an editor's lines, giving the editor a syntax tree, errors, colour data and code
// completion.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using Veldevik.Common;
using Veldevik.Syntax.Advanced;
using Veldevik.Syntax.CodeCompletion;

namespace Veldevik.Syntax
{
    public enum CodeCompletionType
    {
        None,
        ListMembers,
        CompleteWord,
        ParameterInfo,
        QuickInfo,
    }

    /// <summary>A request for completion or quick info at a position of the text; whoever
    /// answers it puts a list (IListMembers) or an IQuickInfo into Provider.</summary>
    public class CodeCompletionArgs : EventArgs
    {
        public CodeCompletionArgs()
        {
            Notify = true;
            AllowAsync = true;
        }

        public CodeCompletionType CompletionType { get; set; }

        /// <summary>Column (X) and line (Y), 0-based.</summary>
        public Point StartPosition { get; set; }

        public object Provider { get; set; }

        public bool NeedShow { get; set; }

        public bool Handled { get; set; }

        public bool ToolTip { get; set; }

        /// <summary>Delay in milliseconds before the request runs.</summary>
        public int Interval { get; set; }

        public bool Notify { get; set; }

        public bool AllowAsync { get; set; }

        public char KeyChar { get; set; }

        public void Init(CodeCompletionType completionType, Point position)
        {
            CompletionType = completionType;
            StartPosition = position;
            Provider = null;
            NeedShow = false;
            Handled = false;
        }
    }

    public delegate void CodeCompletionEvent(object sender, CodeCompletionArgs e);

    /// <summary>How a parser treats its text.</summary>
    [Flags]
    public enum SyntaxOptions
    {
        None = 0,
        /// <summary>Parse text that is not a whole compilation unit (for example a method body)
        /// and keep going after errors. The Roslyn-based parsers always recover from errors.</summary>
        AllowInvalidInput = 1,
    }

    public interface ILexer
    {
        IStringList Strings { get; set; }

        string FileName { get; set; }

        /// <summary>The token kind of each character of a line.</summary>
        StringItemInfo[] GetColorData(string line);
    }

    public interface ISyntaxParser : ILexer
    {
        ISyntaxTree SyntaxTree { get; }

        ICodeCompletionRepository CompletionRepository { get; }

        bool CaseSensitive { get; }

        /// <summary>Binds the parser to a file and its lines; parses them when asked.</summary>
        void Prepare(string fileName, IList<string> strings, object formatText, bool reparse);

        void ReparseText();

        bool ReparseBlock(Point position);

        /// <summary>Answers a completion or quick info request at a position.</summary>
        void ProcessCodeCompletion(Point position, CodeCompletionArgs e);

        /// <summary>The text to add after a line break at the position (for example the end of a
        /// block just opened); false when there is none.</summary>
        bool ProcessAutoComplete(string text, Point position, ref string code);

        /// <summary>A line with keywords spelled as the language spells them.</summary>
        string SmartFormatLine(string line);
    }

    /// <summary>
    /// A parser of words: it colours identifiers, keeps an empty syntax tree and completes names
    /// from its repository. Language parsers derive from it.
    /// </summary>
    [ToolboxItem(true)]
    public class Parser : Component, ISyntaxParser
    {
        public const int IdentifierTokenKind = 1;
        public const int SymbolTokenKind = 0;

        private IStringList strings = new StringList();
        private ICodeCompletionRepository completionRepository;
        private readonly SyntaxTree syntaxTree = new SyntaxTree();

        public Parser()
        {
        }

        public Parser(IContainer container)
            : this()
        {
            container?.Add(this);
        }

        /// <summary>The lexer scheme, as XML; kept with the parser.</summary>
        [DefaultValue("")]
        public string XmlScheme { get; set; }

        public IStringList Strings
        {
            get { return strings; }
            set { strings = value ?? new StringList(); }
        }

        public string FileName { get; set; }

        /// <summary>How the text is parsed.</summary>
        [DefaultValue(SyntaxOptions.None)]
        public SyntaxOptions Options { get; set; }

        public ISyntaxTree SyntaxTree => syntaxTree;

        public virtual bool CaseSensitive => false;

        public ICodeCompletionRepository CompletionRepository
        {
            get
            {
                if (completionRepository == null)
                    completionRepository = CreateRepository();
                return completionRepository;
            }
        }

        /// <summary>Position of the token being read, while parsing.</summary>
        protected Point TokenPosition { get; set; }

        /// <summary>End of the last token read, while parsing.</summary>
        protected Point prevPosition;

        /// <summary>Takes over the text, file and scheme of another parser.</summary>
        public virtual void Assign(Parser source)
        {
            if (source == null)
                return;
            XmlScheme = source.XmlScheme;
            FileName = source.FileName;
            Options = source.Options;
            Strings = new StringList(source.Strings);
        }

        public virtual ICodeCompletionRepository CreateRepository()
        {
            var repository = new ReflectionRepository(CaseSensitive, SyntaxTree);
            repository.RegisterDefaultAssemblies(TechnologyEnvironment.DotNet);
            return repository;
        }

        public virtual void Prepare(string fileName, IList<string> lines, object formatText, bool reparse)
        {
            if (fileName != null)
                FileName = fileName;
            Strings = lines as IStringList ?? new StringList(lines ?? new string[0]);
            if (reparse)
                ReparseText();
        }

        /// <summary>Parses the whole text again, in a parser made for the purpose; the tree it
        /// builds becomes this parser's tree.</summary>
        public virtual void ReparseText()
        {
            var threadParser = CreateThreadParser() as Parser;
            if (threadParser == null || threadParser == this)
            {
                ParseText();
                return;
            }
            threadParser.Strings = Strings;
            threadParser.FileName = FileName;
            threadParser.ParseText();
            syntaxTree.Adopt(threadParser.syntaxTree);
        }

        public virtual bool ReparseBlock(Point position)
        {
            ReparseText();
            return true;
        }

        /// <summary>A parser like this one, to parse with while this one stays in use.</summary>
        protected virtual ISyntaxParser CreateThreadParser()
        {
            try
            {
                return (ISyntaxParser)Activator.CreateInstance(GetType());
            }
            catch (MissingMethodException)
            {
                return this;
            }
        }

        protected void ParseText()
        {
            syntaxTree.Clear();
            TokenPosition = Point.Empty;
            prevPosition = Strings.Count == 0 ? Point.Empty : new Point(Strings[Strings.Count - 1].Length, Strings.Count - 1);
            var root = syntaxTree.Root;
            root.Range = new Range(Point.Empty, prevPosition);
            ParseUnit();
        }

        /// <summary>Builds the tree of the whole text; the word parser builds none.</summary>
        protected virtual bool ParseUnit()
        {
            return true;
        }

        protected void AddNode(ISyntaxNode node)
        {
            SyntaxTree.Current.AddChild(node);
        }

        /// <summary>Closes every node left open.</summary>
        protected bool ClearStack()
        {
            while (SyntaxTree.Current != SyntaxTree.Root)
                SyntaxTree.Pop();
            return true;
        }

        /// <summary>Makes region nodes cover their content; the stand-in builds no regions.</summary>
        protected bool FixupRegions(ISyntaxNode node)
        {
            return node != null;
        }

        public virtual StringItemInfo[] GetColorData(string line)
        {
            line = line ?? string.Empty;
            var result = new StringItemInfo[line.Length];
            for (var i = 0; i < line.Length; i++)
                result[i].Data = char.IsLetterOrDigit(line[i]) || line[i] == '_' ? IdentifierTokenKind : SymbolTokenKind;
            return result;
        }

        public virtual void ProcessCodeCompletion(Point position, CodeCompletionArgs e)
        {
            var line = position.Y >= 0 && position.Y < Strings.Count ? Strings[position.Y] : string.Empty;
            var column = Math.Max(0, Math.Min(position.X, line.Length));
            if (e.CompletionType == CodeCompletionType.QuickInfo)
            {
                var symbol = GetExpressionAt(line, column, includeWordEnd: true);
                e.Provider = new QuickInfo { Symbol = symbol, CanEvaluateSymbol = !string.IsNullOrEmpty(symbol), Text = symbol };
                e.NeedShow = !string.IsNullOrEmpty(symbol);
                return;
            }
            if (e.CompletionType != CodeCompletionType.ListMembers && e.CompletionType != CodeCompletionType.CompleteWord)
                return;

            var wordStart = column;
            while (wordStart > 0 && IsWordCharacter(line[wordStart - 1]))
                wordStart--;
            var members = wordStart > 0 && line[wordStart - 1] == '.'
                ? CompletionRepository.GetMembers(GetExpressionAt(line, wordStart - 1, includeWordEnd: false))
                : CompletionRepository.GetGlobalNames();
            e.Provider = members;
            e.NeedShow = members.Count > 0;
        }

        public virtual bool ProcessAutoComplete(string text, Point position, ref string code)
        {
            code = string.Empty;
            return false;
        }

        public virtual string SmartFormatLine(string line)
        {
            return line;
        }

        /// <summary>The dotted expression that ends at (or, with includeWordEnd, runs through) a
        /// column, for example "order.Lines(2).Total".</summary>
        protected static string GetExpressionAt(string line, int column, bool includeWordEnd)
        {
            var end = column;
            if (includeWordEnd)
                while (end < line.Length && IsWordCharacter(line[end]))
                    end++;
            var start = end;
            var depth = 0;
            while (start > 0)
            {
                var c = line[start - 1];
                if (c == ')' || c == ']')
                    depth++;
                else if (c == '(' || c == '[')
                {
                    if (depth == 0)
                        break;
                    depth--;
                }
                else if (depth == 0 && !(IsWordCharacter(c) || c == '.'))
                    break;
                start--;
            }
            return line.Substring(start, end - start).Trim('.');
        }

        protected static bool IsWordCharacter(char c)
        {
            return char.IsLetterOrDigit(c) || c == '_';
        }
    }
}
