// Stand-in for Veldevik.Syntax.CodeCompletion (Veldevik library): the lists and quick info a
// parser gives the editor, and a completion repository that reads members by reflection.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;

namespace Veldevik.Syntax.CodeCompletion
{
    /// <summary>Kinds of syntax nodes and attributes of .NET languages.</summary>
    public enum NetNodeType
    {
        Node,
        Namespace,
        ClassNode,
        Interface,
        Structure,
        Enum,
        MethodNode,
        Property,
        Field,
        Event,
        LocalVariable,
        FieldType,
        Modifier,
        Comment,
    }

    [Flags]
    public enum MemberAttribute
    {
        None = 0,
        Public = 1,
        Protected = 2,
        Private = 4,
        Internal = 8,
        Static = 16,
        Method = 32,
        Property = 64,
        Field = 128,
        Event = 256,
        Type = 512,
        Keyword = 1024,
    }

    public enum TechnologyEnvironment
    {
        DotNet,
    }

    public interface IListMember
    {
        string Name { get; set; }

        string Description { get; set; }

        /// <summary>The text put in the editor when the member is chosen (the name when empty).</summary>
        string Qualifier { get; set; }

        MemberAttribute Attributes { get; set; }

        int ImageIndex { get; set; }
    }

    public class ListMember : IListMember
    {
        public string Name { get; set; }

        public string Description { get; set; }

        public string Qualifier { get; set; }

        public MemberAttribute Attributes { get; set; }

        public int ImageIndex { get; set; } = -1;

        public override string ToString()
        {
            return Name;
        }
    }

    public interface IListMembers : IList<IListMember>
    {
        IListMember AddListMember();
    }

    public class ListMembers : List<IListMember>, IListMembers
    {
        public IListMember AddListMember()
        {
            var member = new ListMember();
            Add(member);
            return member;
        }
    }

    /// <summary>What the editor shows about the symbol under the pointer or caret.</summary>
    public interface IQuickInfo
    {
        /// <summary>The expression of the symbol, for example "order.Total".</summary>
        string Symbol { get; set; }

        /// <summary>True when the symbol is an expression a debugger can evaluate.</summary>
        bool CanEvaluateSymbol { get; set; }

        string Text { get; set; }
    }

    public class QuickInfo : IQuickInfo
    {
        public string Symbol { get; set; }

        public bool CanEvaluateSymbol { get; set; }

        public string Text { get; set; }
    }

    public interface ICodeCompletionRepository
    {
        void RegisterSyntaxTree(ISyntaxTree syntaxTree);

        void UnregisterSyntaxTree(ISyntaxTree syntaxTree);

        /// <summary>The members of what the expression names (a type, a variable, a field...).</summary>
        IListMembers GetMembers(string expression);

        /// <summary>The names usable where no qualifier is typed.</summary>
        IListMembers GetGlobalNames();
    }

    /// <summary>
    /// Completion from types read by reflection: registered type names, the fields and variables
    /// of registered syntax trees (their FieldType attribute names the type), and the public types
    /// of the default assemblies.
    /// </summary>
    public class ReflectionRepository : ICodeCompletionRepository
    {
        private readonly Dictionary<string, Type> types;
        private readonly Dictionary<string, bool> snippets;
        private readonly List<ISyntaxTree> syntaxTrees = new List<ISyntaxTree>();
        private readonly List<Assembly> assemblies = new List<Assembly>();

        public ReflectionRepository(bool caseSensitive, ISyntaxTree syntaxTree)
        {
            CaseSensitive = caseSensitive;
            var comparer = caseSensitive ? StringComparer.Ordinal : StringComparer.OrdinalIgnoreCase;
            types = new Dictionary<string, Type>(comparer);
            snippets = new Dictionary<string, bool>(comparer);
            if (syntaxTree != null)
                syntaxTrees.Add(syntaxTree);
        }

        public bool CaseSensitive { get; private set; }

        public void RegisterType(string name, Type type)
        {
            types[name] = type;
        }

        /// <summary>A word offered in the global list; the flag tells whether it is a keyword.</summary>
        public void RegisterSnippet(string name, bool isKeyword)
        {
            snippets[name] = isKeyword;
        }

        public void RegisterAssembly(Assembly assembly)
        {
            if (assembly != null && !assemblies.Contains(assembly))
                assemblies.Add(assembly);
        }

        public void RegisterDefaultAssemblies(TechnologyEnvironment environment)
        {
            RegisterAssembly(typeof(object).Assembly);
            RegisterAssembly(typeof(Uri).Assembly);
            RegisterAssembly(typeof(Enumerable).Assembly);
        }

        public void RegisterSyntaxTree(ISyntaxTree syntaxTree)
        {
            if (syntaxTree != null && !syntaxTrees.Contains(syntaxTree))
                syntaxTrees.Add(syntaxTree);
        }

        public void UnregisterSyntaxTree(ISyntaxTree syntaxTree)
        {
            syntaxTrees.Remove(syntaxTree);
        }

        public IListMembers GetMembers(string expression)
        {
            var result = new ListMembers();
            var type = ResolveType(expression);
            if (type == null)
                return result;
            var index = 0;
            foreach (var group in type.GetMembers(BindingFlags.Public | BindingFlags.Instance | BindingFlags.Static)
                         .Where(m => !(m is MethodInfo) || !((MethodInfo)m).IsSpecialName)
                         .Where(m => !(m is ConstructorInfo))
                         .GroupBy(m => m.Name)
                         .OrderBy(g => g.Key, StringComparer.OrdinalIgnoreCase))
            {
                var member = group.First();
                var attributes = AttributesOf(member);
                if (CanAddMember(result, attributes, member.Name, index, group.Count() > 1))
                {
                    var item = result.AddListMember();
                    item.Name = member.Name;
                    item.Attributes = attributes;
                    item.Description = member.ToString();
                    index++;
                }
            }
            return result;
        }

        public IListMembers GetGlobalNames()
        {
            var result = new ListMembers();
            var index = 0;
            var names = new SortedDictionary<string, MemberAttribute>(CaseSensitive ? StringComparer.Ordinal : StringComparer.OrdinalIgnoreCase);
            foreach (var tree in syntaxTrees)
                foreach (var node in Flatten(tree.Root))
                    if (!string.IsNullOrEmpty(node.Name) && node.NodeType != (int)NetNodeType.Node)
                        names[node.Name] = MemberAttribute.Field;
            foreach (var snippet in snippets)
                names[snippet.Key] = snippet.Value ? MemberAttribute.Keyword : MemberAttribute.Type;
            foreach (var name in names)
            {
                if (CanAddMember(result, name.Value, name.Key, index, false))
                {
                    var item = result.AddListMember();
                    item.Name = name.Key;
                    item.Attributes = name.Value;
                    index++;
                }
            }
            return result;
        }

        /// <summary>Whether a member goes into the list being filled.</summary>
        protected virtual bool CanAddMember(IListMembers members, MemberAttribute attributes, string name, int index, bool overloads)
        {
            return !members.Any(m => string.Equals(m.Name, name, CaseSensitive ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>The type of a dotted expression: a registered or known type name, or a field or
        /// variable of the syntax trees, followed by members.</summary>
        protected virtual Type ResolveType(string expression)
        {
            var parts = (expression ?? string.Empty).Split('.').Select(p => p.Trim()).Where(p => p.Length > 0).ToArray();
            if (parts.Length == 0)
                return null;
            var comparison = CaseSensitive ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;

            Type type = null;
            var start = 0;
            for (var i = parts.Length; i > 0 && type == null; i--)
            {
                var name = string.Join(".", parts.Take(i));
                type = FindType(name);
                start = i;
            }
            if (type == null)
            {
                var node = syntaxTrees.SelectMany(t => Flatten(t.Root)).FirstOrDefault(n => string.Equals(n.Name, parts[0], comparison));
                var typeName = node?.FindAttribute(NetNodeType.FieldType.ToString())?.Value;
                type = typeName == null ? null : FindType(typeName);
                start = 1;
            }
            for (var i = start; i < parts.Length && type != null; i++)
            {
                var member = type.GetMember(parts[i], BindingFlags.Public | BindingFlags.Instance | BindingFlags.Static |
                    (CaseSensitive ? BindingFlags.Default : BindingFlags.IgnoreCase)).FirstOrDefault();
                type = member is PropertyInfo ? ((PropertyInfo)member).PropertyType
                    : member is FieldInfo ? ((FieldInfo)member).FieldType
                    : member is MethodInfo ? ((MethodInfo)member).ReturnType
                    : null;
            }
            return type;
        }

        private Type FindType(string name)
        {
            Type type;
            if (types.TryGetValue(name, out type))
                return type;
            foreach (var assembly in assemblies.Concat(AppDomain.CurrentDomain.GetAssemblies()))
            {
                foreach (var candidate in new[] { name, "System." + name })
                {
                    try
                    {
                        type = assembly.GetType(candidate, false, !CaseSensitive);
                    }
                    catch (Exception)
                    {
                        type = null;
                    }
                    if (type != null)
                        return type;
                }
            }
            return null;
        }

        private static IEnumerable<ISyntaxNode> Flatten(ISyntaxNode node)
        {
            foreach (var child in node.Nodes)
            {
                yield return child;
                foreach (var inner in Flatten(child))
                    yield return inner;
            }
        }

        private static MemberAttribute AttributesOf(MemberInfo member)
        {
            if (member is MethodInfo)
                return MemberAttribute.Public | MemberAttribute.Method | (((MethodInfo)member).IsStatic ? MemberAttribute.Static : 0);
            if (member is PropertyInfo)
                return MemberAttribute.Public | MemberAttribute.Property;
            if (member is FieldInfo)
                return MemberAttribute.Public | MemberAttribute.Field | (((FieldInfo)member).IsStatic ? MemberAttribute.Static : 0);
            if (member is EventInfo)
                return MemberAttribute.Public | MemberAttribute.Event;
            return MemberAttribute.Public | MemberAttribute.Type;
        }
    }
}
