' Answers questions about C# source for the editor through Roslyn: which method handles a given
' event, which handler name is attached to an event, which methods a type declares, and where a
' method is called. A method counts as an event handler only when a constructor of the type
' subscribes it with +=. FindEventHandler walks the type's methods, IsMethodEventHandler collects
' the EventInfo records for each, and ListContainsEvent matches them against the requested event.
' Lookups that find nothing return a default SyntaxNodeAnalysisContext rather than Nothing. Name
' and symbol comparisons go through the inherited SymbolEqual.
Imports Microsoft.CodeAnalysis
Imports Microsoft.CodeAnalysis.CSharp
Imports Microsoft.CodeAnalysis.CSharp.Syntax
Imports Microsoft.CodeAnalysis.Diagnostics
Imports QDV_Editor.CodeGeneration

Namespace CodeAnalysis
    Friend Class CsharpCodeAnalyzer
        Inherits CodeAnalyzer

        ''' <summary>
        ''' C# identifiers differ by case, so this analyzer reports True.
        ''' </summary>
        Public Overrides ReadOnly Property CaseSensitive As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Because DescendantNodes is used, methods of nested types are scanned too; the first
        ''' method whose constructor subscriptions include handledEvent wins.
        ''' </summary>
        Public Overrides Function FindEventHandler(typ As SyntaxNodeAnalysisContext, handledEvent As EventInfo) As SyntaxNodeAnalysisContext
            For Each descendantNode As MethodDeclarationSyntax In typ.Node.DescendantNodes().OfType(Of MethodDeclarationSyntax)()
                Dim analysisContext As SyntaxNodeAnalysisContext = RoslynHelper.CreateAnalysisContext(descendantNode, typ.SemanticModel)
                If Me.DoesMethodHandleEvent(typ, analysisContext, handledEvent) Then
                    Return analysisContext
                End If
            Next
            Return New SyntaxNodeAnalysisContext()
        End Function

        Private Function DoesMethodHandleEvent(typ As SyntaxNodeAnalysisContext, method As SyntaxNodeAnalysisContext, handledEvent As EventInfo) As Boolean
            ' IsMethodEventHandler takes the list ByRef and replaces it, so this allocation is
            ' only overwritten.
            Dim events As IList(Of EventInfo) = New List(Of EventInfo)()
            ' AndAlso skips the list search when no subscriptions were found.
            Return Me.IsMethodEventHandler(typ, method, events) AndAlso Me.ListContainsEvent(events, handledEvent)
        End Function

        ''' <summary>
        ''' A match needs equal event names plus either both targets being the root component or
        ''' equal target names; for example, a found Click on "this" marked root matches a requested
        ''' root Click even though the target names differ.
        ''' </summary>
        Private Function ListContainsEvent(events As IList(Of EventInfo), eventToFind As EventInfo) As Boolean
            For Each eventInfo As EventInfo In events
                If Me.SymbolEqual(eventInfo.EventName, eventToFind.EventName) Then
                    If eventToFind.EventTarget.IsRootComponent AndAlso eventInfo.EventTarget.IsRootComponent Then
                        Return True
                    End If
                    If Me.SymbolEqual(eventInfo.EventTarget.Name, eventToFind.EventTarget.Name) Then
                        Return True
                    End If
                End If
            Next
            Return False
        End Function

        Public Overrides Function IsMethodEventHandler(typ As SyntaxNodeAnalysisContext, method As SyntaxNodeAnalysisContext, ByRef events As IList(Of EventInfo)) As Boolean
            ' Reset before the early return so callers get an empty list, not a stale one, when
            ' the answer is False.
            events = New List(Of EventInfo)()
            If typ.Node Is Nothing OrElse method.Node Is Nothing Then
                Return False
            End If
            Dim declaredSymbol As IMethodSymbol = TryCast(method.SemanticModel.GetDeclaredSymbol(method.Node), IMethodSymbol)
            ' The Boolean result is ignored; the filled list alone decides the answer.
            Me.IsEventHandlerViaConstructor(typ, declaredSymbol, events)
            Return events.Count > 0
        End Function

        Private Function IsEventHandlerViaConstructor(typ As SyntaxNodeAnalysisContext, method As ISymbol, ByRef events As IList(Of EventInfo)) As Boolean
            events = New List(Of EventInfo)()
            ' Constructors of nested types are included, since DescendantNodes reaches them.
            For Each descendantNode As ConstructorDeclarationSyntax In typ.Node.DescendantNodes().OfType(Of ConstructorDeclarationSyntax)()
                ' Only compound += assignments count, such as button1.Click += OnClick; a plain =
                ' or -= is ignored.
                For Each leftChilde As AssignmentExpressionSyntax In descendantNode.DescendantNodes().OfType(Of AssignmentExpressionSyntax)().Where(Function(item) item.Kind() = SyntaxKind.AddAssignmentExpression)
                    ' The left side must resolve to an event, so += on a field or property is
                    ' skipped.
                    Dim eventSymbol As IEventSymbol = TryCast(typ.SemanticModel.GetSymbolInfo(leftChilde.Left).Symbol, IEventSymbol)
                    If eventSymbol IsNot Nothing Then
                        ' Every identifier on the right is checked, so OnClick, new
                        ' EventHandler(OnClick) and a lambda that calls OnClick all count as
                        ' subscribing the method.
                        For Each descendantNode1 As IdentifierNameSyntax In leftChilde.Right.DescendantNodes().OfType(Of IdentifierNameSyntax)()
                            Dim symbol As ISymbol = typ.SemanticModel.GetSymbolInfo(descendantNode1).Symbol
                            If Me.SymbolEqual(symbol, method) Then
                                Dim eventTargetDescriptor As EventTargetDescriptor = Nothing
                                Dim name1 As String = eventSymbol.Name
                                Dim name2 As String
                                ' For button1.Click the first child is button1; a bare Click has
                                ' no child nodes, giving Nothing and falling back to the event's
                                ' containing type name.
                                Dim targetNode As SyntaxNode = leftChilde.Left.ChildNodes().FirstOrDefault()
                                Dim targetSymbol As ISymbol = If(targetNode Is Nothing, Nothing, typ.SemanticModel.GetSymbolInfo(targetNode).Symbol)
                                If targetSymbol IsNot Nothing Then
                                    name2 = targetSymbol.Name
                                Else
                                    name2 = eventSymbol.ContainingType.ToDisplayString()
                                End If
                                Dim declaredSymbol As ISymbol = typ.SemanticModel.GetDeclaredSymbol(typ.Node)
                                ' The target is the root when written as this, or when the event
                                ' is declared on the analysed type itself, as with a bare Load +=
                                ' handler where Load belongs to this type.
                                If Me.SymbolEqual(name2, "this") OrElse Me.SymbolEqual(eventSymbol.ContainingType, declaredSymbol) Then
                                    eventTargetDescriptor = New EventTargetDescriptor(name2, Nothing, True)
                                Else
                                    eventTargetDescriptor = New EventTargetDescriptor(name2, Nothing, False)
                                End If
                                ' One entry is added per matching identifier, so subscribing the
                                ' same method twice yields duplicate entries.
                                events.Add(New EventInfo(name1, eventTargetDescriptor))
                            End If
                        Next
                    End If
                Next
            Next
            Return events.Count > 0
        End Function

        ''' <summary>
        ''' The loop does not stop at a match, so the last matching += in the method decides the
        ''' returned name; Nothing means no subscription to eventName on a type whose display string
        ''' equals component.Name.
        ''' </summary>
        Public Overrides Function FindEventHandlerAddition(method As SyntaxNodeAnalysisContext, component As EventTargetDescriptor, eventName As String) As String
            Dim str As String = Nothing
            For Each descendantNode1 As AssignmentExpressionSyntax In method.Node.DescendantNodes().OfType(Of AssignmentExpressionSyntax)().Where(Function(item) item.Kind() = SyntaxKind.AddAssignmentExpression)
                Dim eventSymbol As IEventSymbol = TryCast(method.SemanticModel.GetSymbolInfo(descendantNode1.Left).Symbol, IEventSymbol)
                If eventSymbol IsNot Nothing Then
                    Dim displayString As String = eventSymbol.ContainingType.ToDisplayString()
                    If Me.SymbolEqual(eventSymbol.Name, eventName) AndAlso Me.SymbolEqual(displayString, component.Name) Then
                        Dim source As IEnumerable(Of IdentifierNameSyntax) = descendantNode1.Right.DescendantNodes().OfType(Of IdentifierNameSyntax)()
                        ' The last identifier is taken so that handlers.OnLoad or new
                        ' EventHandler(OnLoad) both give OnLoad rather than a qualifier or
                        ' delegate type.
                        Dim identifierNameSyntax As IdentifierNameSyntax = source.LastOrDefault()
                        If identifierNameSyntax IsNot Nothing Then
                            str = RoslynHelper.GetName(identifierNameSyntax)
                        End If
                    End If
                End If
            Next
            Return str
        End Function

        Public Overrides Function FindMethods(typeNode As SyntaxNode) As IEnumerable(Of SyntaxNode)
            ' Methods of nested types are returned as well, and the sequence is evaluated lazily.
            Return typeNode.DescendantNodes().OfType(Of MethodDeclarationSyntax)()
        End Function

        Protected Overrides Function FindMethod(t As SyntaxNodeAnalysisContext, method As ISymbol) As SyntaxNodeAnalysisContext
            ' Matching uses the declared symbol, so overloads with the same name are told apart;
            ' the first match wins.
            Dim node As MethodDeclarationSyntax = (
                From item In t.Node.DescendantNodes().OfType(Of MethodDeclarationSyntax)()
                Where method.Equals(t.SemanticModel.GetDeclaredSymbol(item))
                Select item
                ).FirstOrDefault()
            If node Is Nothing Then
                Return New SyntaxNodeAnalysisContext()
            Else
                Return RoslynHelper.CreateAnalysisContext(node, t.SemanticModel)
            End If
        End Function

        Public Overrides Function FindMethodInvocation(callingMethod As SyntaxNodeAnalysisContext, invokedMethod As SyntaxNodeAnalysisContext) As SyntaxNodeAnalysisContext
            Dim descendantNodes As IEnumerable(Of InvocationExpressionSyntax) = callingMethod.Node.DescendantNodes().OfType(Of InvocationExpressionSyntax)()
            Dim symbol As ISymbol = invokedMethod.SemanticModel.GetDeclaredSymbol(invokedMethod.Node)
            ' Only the first call whose target resolves to exactly this method symbol is returned.
            Dim node As InvocationExpressionSyntax = descendantNodes.Where(Function(item) symbol.Equals(callingMethod.SemanticModel.GetSymbolInfo(item.Expression).Symbol)).FirstOrDefault()
            If node Is Nothing Then
                Return New SyntaxNodeAnalysisContext()
            Else
                Return RoslynHelper.CreateAnalysisContext(node, callingMethod.SemanticModel)
            End If
        End Function

        Public Overrides Function FindMethodInvocation(callingMethod As SyntaxNodeAnalysisContext, invokedMethodName As String) As SyntaxNodeAnalysisContext
            ' Matching here is by name only, so a call to any overload, or to a same-named method
            ' on another type, is accepted.
            Dim node As InvocationExpressionSyntax = callingMethod.Node.DescendantNodes().OfType(Of InvocationExpressionSyntax)().Where(
                Function(item)
                    Dim invokedSymbol As ISymbol = callingMethod.SemanticModel.GetSymbolInfo(item.Expression).Symbol
                    ' Calls that do not bind to a symbol cannot be named and are skipped.
                    If invokedSymbol IsNot Nothing Then
                        Return Me.SymbolEqual(invokedSymbol.Name, invokedMethodName)
                    Else
                        Return False
                    End If
                End Function).FirstOrDefault()
            If node Is Nothing Then
                Return New SyntaxNodeAnalysisContext()
            Else
                Return RoslynHelper.CreateAnalysisContext(node, callingMethod.SemanticModel)
            End If
        End Function

    End Class
End Namespace
