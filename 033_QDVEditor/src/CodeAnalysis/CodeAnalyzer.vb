Imports System.Reflection
Imports Microsoft.CodeAnalysis
Imports Microsoft.CodeAnalysis.Diagnostics
Imports QDV_Editor.CodeGeneration

Namespace CodeAnalysis
''' <summary>
''' Subclasses supply the event, method and invocation lookups; this base holds only the tree
''' searches and symbol comparison.
''' </summary>
Friend MustInherit Class CodeAnalyzer
    Implements IEventResolver

    Public MustOverride Function FindEventHandler(typ As SyntaxNodeAnalysisContext, handledEvent As EventInfo) As SyntaxNodeAnalysisContext Implements IEventResolver.FindEventHandler
    Public MustOverride Function IsMethodEventHandler(typ As SyntaxNodeAnalysisContext, method As SyntaxNodeAnalysisContext, ByRef events As IList(Of EventInfo)) As Boolean Implements IEventResolver.IsMethodEventHandler
    Public MustOverride Function FindMethods(typeNode As SyntaxNode) As IEnumerable(Of SyntaxNode)
    ''' <summary>
    ''' If the given method found, returns the given method passed, as a method symbol.
    ''' Or, return Nothing
    ''' </summary>
    ''' <param name="t">The accessible type</param>
    ''' <param name="method">The method symbol signature</param>
    Protected MustOverride Function FindMethod(t As SyntaxNodeAnalysisContext, method As ISymbol) As SyntaxNodeAnalysisContext
    Public MustOverride Function FindMethodInvocation(callingMethod As SyntaxNodeAnalysisContext, invokedMethod As SyntaxNodeAnalysisContext) As SyntaxNodeAnalysisContext
    Public MustOverride Function FindMethodInvocation(callingMethod As SyntaxNodeAnalysisContext, invokedMethodName As String) As SyntaxNodeAnalysisContext

    Public MustOverride Function FindEventHandlerAddition(method As SyntaxNodeAnalysisContext, component As EventTargetDescriptor, eventName As String) As String
    ''' <summary>
    ''' Decides whether the string overload of SymbolEqual ignores case.
    ''' </summary>
    Public MustOverride ReadOnly Property CaseSensitive As Boolean

    ''' <summary>
    ''' This function searches recursively the first syntax node matching the given node kind,
    ''' Starting form the given root node.
    ''' </summary>
    ''' <param name="rootNode">The root node from which to start searching</param>
    ''' <param name="nodeKind">The syntax node kind searched for</param>
    ''' <returns>The first syntax node that matches the given node kind, or nothing if non found</returns>
    Public Function FindFirstNodeRecursively(rootNode As SyntaxNode, nodeKind As Integer) As SyntaxNode
        ' Pre-order depth-first search: the root itself is tested before its children, and
        ' ChildNodes skips tokens and trivia. rootNode must not be Nothing.
        If rootNode.RawKind = nodeKind Then Return rootNode
        For Each child As SyntaxNode In rootNode.ChildNodes
            Dim result = FindFirstNodeRecursively(child, nodeKind)
            If result IsNot Nothing Then Return result
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' This function searches recursively for all the syntax nodes matching the given node kind,
    ''' Starting form the given root node.
    ''' </summary>
    ''' <param name="rootNode">The root node from which to start searching</param>
    ''' <param name="nodeKind">The syntax node kind searched for</param>
    ''' <returns>All the syntax nodes that match the given node kind, or an empty list if non found</returns>
    Public Function FindNodesRecursively(rootNode As SyntaxNode, nodeKind As Integer) As IList(Of SyntaxNode)
        Dim resultSyntaxNodes = New List(Of SyntaxNode)
        ' Adding the parent before recursing keeps matches in source order, and matches nested
        ' inside other matches are kept too.
        If rootNode.RawKind = nodeKind Then resultSyntaxNodes.Add(rootNode)
        For Each child As SyntaxNode In rootNode.ChildNodes
            resultSyntaxNodes.AddRange(FindNodesRecursively(child, nodeKind))
        Next
        Return resultSyntaxNodes
    End Function


    Protected Function SymbolEqual(str1 As String, str2 As String) As Boolean
        ' String.Compare's third argument means ignore case, hence the negation; with
        ' CaseSensitive False, "Button1_Click" and "button1_click" match. Two Nothing strings
        ' compare equal and so match.
        Return String.Compare(str1, str2, Not CaseSensitive) = 0
    End Function

    Protected Function SymbolEqual(symbol1 As ISymbol, symbol2 As ISymbol) As Boolean
        ' Unlike the string overload, two Nothing symbols never match, and CaseSensitive plays no
        ' part here.
        If symbol1 Is Nothing OrElse symbol2 Is Nothing Then Return False
        Return symbol1.Equals(symbol2)
    End Function

End Class
End Namespace
