' Wraps common Roslyn chores for the editor. It fetches a document's syntax tree and semantic
' model by blocking on the async calls, converts between editor points (X is the column, Y is the
' line) and absolute text offsets, and builds analysis contexts by hand. Name lookup goes to the
' C# or VB helper according to the node's language. It also enumerates a type together with its
' base types.
Imports Microsoft.CodeAnalysis
Imports Microsoft.CodeAnalysis.Text
Imports Microsoft.CodeAnalysis.Diagnostics

Namespace CodeAnalysis
Module RoslynHelper

#Region "Public methods"

    ''' <summary>
    ''' Both ByRef outputs are cleared first, so a Nothing document leaves them Nothing. Each async
    ''' call is waited on with .Result, which blocks the caller. An error is traced whenever either
    ''' the model or the tree is missing.
    ''' </summary>
    Public Function GetModelAndTree(ByVal document As Document,
        ByRef model As SemanticModel, ByRef tree As SyntaxTree) As Boolean
        Dim Result As Boolean = False
        model = Nothing
        tree = Nothing
        If document IsNot Nothing Then
            model = document.GetSemanticModelAsync().Result
            tree = document.GetSyntaxTreeAsync().Result
            Result = model IsNot Nothing AndAlso tree IsNot Nothing
        End If
        If (Not Result) Then
            Trace.TraceError("Failed try to get semantic model and syntax tree")
        End If
        Return Result
    End Function

    Public Function GetTree(ByVal document As Document) As SyntaxTree
        Dim Result As SyntaxTree = Nothing
        If document IsNot Nothing Then
            Result = document.GetSyntaxTreeAsync().Result
        End If
        Return Result
    End Function

    Public Function GetModel(ByVal document As Document) As SemanticModel
        Dim Result As SemanticModel = Nothing
        If document IsNot Nothing Then
            Result = document.GetSemanticModelAsync().Result
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Converts a zero-based (column, line) point to an offset. For example, Point(4, 2) means the
    ''' start of the third line plus 4. A line outside the text, or a resulting offset outside
    ''' 0..Length, returns -1.
    ''' </summary>
    Public Function GetPositionFromPoint(document As Document, position As Point) As Integer
        Dim text As SourceText = GetDocumentText(document)
        If (text IsNot Nothing AndAlso position.Y >= 0 AndAlso position.Y < text.Lines.Count) Then
            Dim res = text.Lines.GetPosition(New LinePosition(position.Y, position.X))
            If (res >= 0 AndAlso res <= text.Length) Then
                Return res
            End If
        End If
        Return -1
    End Function

    ''' <summary>
    ''' The reverse of GetPositionFromPoint: Point.Empty if the text is not available. Otherwise pos
    ''' must lie within the text, and the result holds the column in X and the line in Y.
    ''' </summary>
    Public Function GetPointFromPosition(document As Document, pos As Integer) As Point
        Dim text As SourceText = GetDocumentText(document)
        If (text Is Nothing) Then
            Return Point.Empty
        End If
        Dim linePos As LinePosition = text.Lines.GetLinePosition(pos)
        Return New Point(linePos.Character, linePos.Line)
    End Function

    ''' <summary>
    ''' TryGetText only hands back text that is already available, so this can return Nothing even
    ''' for a real document. Both point conversions then fall back to their failure values.
    ''' </summary>
    Private Function GetDocumentText(ByVal document As Document) As SourceText
        If (document Is Nothing) Then
            Return Nothing
        End If
        Dim text As SourceText = Nothing
        document.TryGetText(text)
        Return text
    End Function

    ''' <summary>
    ''' Builds a context with no options, no diagnostic reporting and a default cancellation token.
    ''' </summary>
    Public Function CreateAnalysisContext(ByVal node As SyntaxNode,
        ByVal model As SemanticModel) As SyntaxNodeAnalysisContext
        Return New SyntaxNodeAnalysisContext(node, model, Nothing, Nothing, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Keeps the options and cancellation token of an existing context but swaps in a new node and
    ''' model.
    ''' </summary>
    Public Function CreateAnalysisContext(ByVal node As SyntaxNode, ByVal model As SemanticModel,
            ByVal context As SyntaxNodeAnalysisContext) As SyntaxNodeAnalysisContext
        Return New SyntaxNodeAnalysisContext(node, model, context.Options, Nothing, Nothing, context.CancellationToken)
    End Function

    ''' <summary>
    ''' Any node whose language is not "C#" is sent to the VB helper.
    ''' </summary>
    Public Function GetName(node As SyntaxNode) As String
        If IsCsharp(node) Then
            Return RoslynCsHelper.GetNodeName(node)
        Else
            Return RoslynVbHelper.GetNodeName(node)
        End If
    End Function

#End Region

#Region "Code analysis"

    Public Function IsCsharp(ByVal node As SyntaxNode) As Boolean
        Return node.Language = "C#"
    End Function


    ''' <summary>
    ''' Lazily yields the type and then each base type in turn, stopping when BaseType is Nothing.
    ''' For a class this ends at Object; for an interface only the interface itself is yielded.
    ''' </summary>
    Public Iterator Function GetBaseTypesAndThis(type As ITypeSymbol) As IEnumerable(Of ITypeSymbol)

        Dim current = type
        While current IsNot Nothing
            Yield current
            current = current.BaseType
        End While
    End Function


#End Region
End Module
End Namespace
