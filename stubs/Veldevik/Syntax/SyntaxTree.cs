// Stand-in for the syntax tree types of Veldevik.Syntax (Veldevik library): nodes with names,
// kinds, ranges, attributes and errors, as parsers build them for outlining, completion and error
// lists.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Veldevik.Common;

namespace Veldevik.Syntax
{
    using Veldevik.Syntax.Advanced;

    [Flags]
    public enum SyntaxNodeOptions
    {
        None = 0,
        Outlining = 1,
        IsGenerated = 2,
        Empty = 4,
        UseName = 8,
    }

    public enum SyntaxErrorType
    {
        Error,
        Warning,
    }

    public interface ISyntaxError
    {
        /// <summary>Column (X) and line (Y), 0-based.</summary>
        Point Position { get; set; }

        Range Range { get; set; }

        string Description { get; set; }

        SyntaxErrorType ErrorType { get; set; }

        string Name { get; set; }
    }

    public class SyntaxError : ISyntaxError
    {
        public SyntaxError()
        {
            Range = new Range();
        }

        public SyntaxError(Point position, string description, SyntaxErrorType errorType)
            : this()
        {
            Position = position;
            Description = description;
            ErrorType = errorType;
            Range = new Range(position, position);
        }

        public Point Position { get; set; }

        public Range Range { get; set; }

        public string Description { get; set; }

        public SyntaxErrorType ErrorType { get; set; }

        public string Name { get; set; }

        public override string ToString()
        {
            return string.Format("({0},{1}) {2}", Position.Y + 1, Position.X + 1, Description);
        }
    }


    public interface ISyntaxNode
    {
        string Name { get; set; }

        /// <summary>A kind, usually a Veldevik.Syntax.CodeCompletion.NetNodeType value.</summary>
        int NodeType { get; set; }

        SyntaxNodeOptions Options { get; set; }

        Point Position { get; set; }

        Range Range { get; set; }

        ISyntaxNode Parent { get; set; }

        SyntaxNodes Nodes { get; }

        IList<SyntaxAttribute> Attributes { get; }

        /// <summary>The errors found in this node (not in its children).</summary>
        ISyntaxError[] Errors { get; }

        bool HasErrors { get; }

        bool HasChildren { get; }

        /// <summary>The child nodes (the same as Nodes).</summary>
        IList<ISyntaxNode> ChildList { get; }

        void AddAttribute(SyntaxAttribute attribute);

        SyntaxAttribute FindAttribute(string name);

        void AddChild(ISyntaxNode node);

        void AddError(ISyntaxError error);
    }


    public class SyntaxNodes : List<ISyntaxNode>
    {
    }

    /// <summary>The tree a parser builds: a root, and a stack of the nodes being filled.</summary>
    public interface ISyntaxTree
    {
        ISyntaxNode Root { get; }

        /// <summary>The node new nodes are added to: the top of the stack.</summary>
        ISyntaxNode Current { get; }

        void Push(ISyntaxNode node);

        ISyntaxNode Pop();

        void Clear();

        /// <summary>The innermost node whose range holds the position.</summary>
        ISyntaxNode FindNode(Point position);
    }


    /// <summary>The lexer's colour data of one character: its token kind.</summary>
    public struct StringItemInfo
    {
        public int Data;
    }
}

namespace Veldevik.Syntax.Advanced
{
    public class SyntaxAttribute
    {
        public SyntaxAttribute(Point position, string name, string value)
        {
            Position = position;
            Name = name;
            Value = value;
        }

        public Point Position { get; set; }

        public string Name { get; set; }

        public string Value { get; set; }
    }

    public class SyntaxNode : ISyntaxNode
    {
        private readonly List<ISyntaxError> errors = new List<ISyntaxError>();

        public SyntaxNode()
        {
            Nodes = new SyntaxNodes();
            Attributes = new List<SyntaxAttribute>();
            Range = new Range();
            Name = string.Empty;
        }

        public SyntaxNode(Point position, string name, int nodeType, SyntaxNodeOptions options)
            : this()
        {
            Position = position;
            Name = name ?? string.Empty;
            NodeType = nodeType;
            Options = options;
            Range = new Range(position, position);
        }

        public string Name { get; set; }

        public int NodeType { get; set; }

        public SyntaxNodeOptions Options { get; set; }

        public Point Position { get; set; }

        public Range Range { get; set; }

        public ISyntaxNode Parent { get; set; }

        public SyntaxNodes Nodes { get; private set; }

        public IList<SyntaxAttribute> Attributes { get; private set; }

        public ISyntaxError[] Errors => errors.ToArray();

        public bool HasErrors => errors.Count > 0;

        public bool HasChildren => Nodes.Count > 0;

        public IList<ISyntaxNode> ChildList => Nodes;

        public void AddAttribute(SyntaxAttribute attribute)
        {
            Attributes.Add(attribute);
        }

        public SyntaxAttribute FindAttribute(string name)
        {
            return Attributes.FirstOrDefault(a => string.Equals(a.Name, name, StringComparison.OrdinalIgnoreCase));
        }

        public void AddChild(ISyntaxNode node)
        {
            node.Parent = this;
            Nodes.Add(node);
        }

        public void AddError(ISyntaxError error)
        {
            errors.Add(error);
        }

        public override string ToString()
        {
            return Name;
        }
    }

    public class SyntaxTree : ISyntaxTree
    {
        private readonly Stack<ISyntaxNode> stack = new Stack<ISyntaxNode>();

        public SyntaxTree()
        {
            Clear();
        }

        public ISyntaxNode Root { get; private set; }

        public ISyntaxNode Current => stack.Count > 0 ? stack.Peek() : Root;

        public void Push(ISyntaxNode node)
        {
            stack.Push(node);
        }

        public ISyntaxNode Pop()
        {
            return stack.Count > 0 ? stack.Pop() : null;
        }

        public void Clear()
        {
            stack.Clear();
            Root = new SyntaxNode(Point.Empty, string.Empty, 0, SyntaxNodeOptions.None);
        }

        /// <summary>Takes over the root another tree has built.</summary>
        internal void Adopt(SyntaxTree other)
        {
            stack.Clear();
            Root = other.Root;
        }

        public ISyntaxNode FindNode(Point position)
        {
            ISyntaxNode found = Root;
            var nodes = Root.Nodes;
            while (true)
            {
                var inner = nodes.LastOrDefault(n => Contains(n.Range, position));
                if (inner == null)
                    return found;
                found = inner;
                nodes = inner.Nodes;
            }
        }

        private static bool Contains(Range range, Point position)
        {
            return Compare(range.StartPoint, position) <= 0 && Compare(position, range.EndPoint) <= 0;
        }

        private static int Compare(Point a, Point b)
        {
            return a.Y != b.Y ? a.Y.CompareTo(b.Y) : a.X.CompareTo(b.X);
        }
    }
}
