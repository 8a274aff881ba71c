Imports Microsoft.CodeAnalysis
Imports Microsoft.CodeAnalysis.Diagnostics
Imports QDV_Editor.CodeGeneration

Namespace CodeAnalysis
Friend MustInherit Class CodeAnalyzer
Implements IEventResolver

    ''' <summary>
    ''' Contains true, if the language is case sensitive.
    ''' </summary>
    Public MustOverride ReadOnly Property CaseSensitive As Boolean Implements IEventResolver.CaseSensitive

    Public MustOverride Function FindEventHandler(typ As SyntaxNodeAnalysisContext, handledEvent As EventInfo) As SyntaxNodeAnalysisContext Implements IEventResolver.FindEventHandler

    ''' <summary>
    ''' Checks, if the method is a handler for an event of the specified type.
    ''' </summary>
    ''' <param name="typ">Type containing the method.</param>
    ''' <param name="method">Method to check.</param>
    Public MustOverride Function IsMethodEventHandler(typ As SyntaxNodeAnalysisContext, method As SyntaxNodeAnalysisContext, ByRef events As IList(Of EventInfo)) As Boolean Implements IEventResolver.IsMethodEventHandler

    Public MustOverride Function FindMethods(typeNode As SyntaxNode) As IEnumerable(Of SyntaxNode)

    Protected MustOverride Function FindMethod(t As SyntaxNodeAnalysisContext, method As ISymbol) As SyntaxNodeAnalysisContext

    Public MustOverride Function FindMethodInvocation(callingMethod As SyntaxNodeAnalysisContext, invokedMethod As SyntaxNodeAnalysisContext) As SyntaxNodeAnalysisContext

    Public MustOverride Function FindMethodInvocation(callingMethod As SyntaxNodeAnalysisContext, invokedMethodName As String) As SyntaxNodeAnalysisContext

    ''' <summary>
    ''' Finds the event handler addition statement.
    ''' </summary>
    ''' <param name="method">Container if the event handler addition statement.</param>
    ''' <param name="component">Component containing the event to be handled.</param>
    ''' <param name="eventName">Name of the handled event.</param>
    ''' <returns>Code inside ( and ).</returns>
    Public MustOverride Function FindEventHandlerAddition(method As SyntaxNodeAnalysisContext, component As EventTargetDescriptor, eventName As String) As String Implements IEventResolver.FindEventHandlerAddition

    ''' <summary>
    ''' Finds the first node of the specified <paramref name="nodeKind"></paramref>.
    ''' </summary>
    ''' <param name="rootNode">Node to process.</param>
    ''' <param name="nodeKind">Syntax kind of node to find.</param>
    Public Function FindFirstNodeRecursively(rootNode As SyntaxNode, nodeKind As Integer) As SyntaxNode
        ' The search is depth-first in document order, and the root itself is checked first. The
        ' first match found is returned, so an outer match wins over any nested one. nodeKind is
        ' RawKind, so the language's own SyntaxKind value must be passed as Integer.
        If rootNode.RawKind = nodeKind Then
            Return rootNode
        End If
        ' Only child nodes are walked, so tokens and trivia are never matched.
        For Each currNode In rootNode.ChildNodes()
            Dim match = FindFirstNodeRecursively(currNode, nodeKind)
            If match IsNot Nothing Then Return match
        Next
        ' Returns Nothing when no node in the subtree matches.
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds the all nodes of the specified <paramref name="nodeKind"></paramref>.
    ''' </summary>
    ''' <param name="rootNode">Node to process.</param>
    ''' <param name="nodeKind">Syntax kind of node to find.</param>
    Public Function FindNodesRecursively(rootNode As SyntaxNode, nodeKind As Integer) As IList(Of SyntaxNode)
        Dim found As New List(Of SyntaxNode)
        ' Matches are collected in document order, with a parent ahead of its descendants. If
        ' nothing matches, the result is an empty list rather than Nothing.
        If rootNode.RawKind = nodeKind Then
            found.Add(rootNode)
        End If
        For Each currNode In rootNode.ChildNodes()
            found.AddRange(FindNodesRecursively(currNode, nodeKind))
        Next
        Return found
    End Function

    ''' <summary>
    ''' Compares two strings with respect to language case rules.
    ''' </summary>
    ''' <param name="str1">First string.</param>
    ''' <param name="str2">Second string.</param>
    Protected Function SymbolEqual(str1 As String, str2 As String) As Boolean
        ' A Nothing string compares equal only to another Nothing. When CaseSensitive is False,
        ' "Form1" and "form1" match. The comparison uses the current culture's rules.
        Return String.Compare(str1, str2, Not CaseSensitive) = 0
    End Function

    ''' <summary>
    ''' Compares two symbols with respect to language case rules.
    ''' </summary>
    ''' <param name="symbol1">First symbol.</param>
    ''' <param name="symbol2">Second symbol.</param>
    Protected Function SymbolEqual(symbol1 As ISymbol, symbol2 As ISymbol) As Boolean
        ' If either symbol is Nothing the result is False, so two Nothing symbols never count as
        ' equal. CaseSensitive plays no part here.
        If symbol1 Is Nothing OrElse symbol2 Is Nothing Then Return False
        Return symbol1.Equals(symbol2)
    End Function
End Class
End Namespace
