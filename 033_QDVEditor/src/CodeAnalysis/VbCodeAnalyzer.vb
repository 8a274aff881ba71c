' Works out which methods of a VB class handle which events, and where handlers are registered or
' methods are called, using Roslyn syntax trees and semantic models. FindEventHandler walks each
' method block and asks IsMethodEventHandler for its events. IsMethodEventHandler gathers them
' from Handles clauses (by symbol first, then by syntax as a fallback) and from AddHandler
' statements in the class's constructors. ListContainsEvent then matches them against the
' requested event. Each event found becomes an EventInfo whose EventTargetDescriptor marks whether
' the class itself is the target. The remaining methods locate method blocks and invocations and
' wrap them in analysis contexts tied to the caller's semantic model.
Option Strict On

Imports System.Collections.Generic
Imports System.Collections.Immutable
Imports System.Linq
Imports Microsoft.CodeAnalysis
Imports Microsoft.CodeAnalysis.Diagnostics
Imports Microsoft.CodeAnalysis.VisualBasic
Imports Microsoft.CodeAnalysis.VisualBasic.Syntax
Imports QDV_Editor.CodeGeneration

Namespace CodeAnalysis
	''' <summary>
	''' VB.Net code analyzer
	''' </summary>
	Friend Class VbCodeAnalyzer
		Inherits CodeAnalyzer
		''' <summary>
		''' Returns False because Visual Basic identifiers are case-insensitive.
		''' </summary>
		Public Overrides ReadOnly Property CaseSensitive As Boolean
			Get
				Return False
			End Get
		End Property

#Region "Find event handler methods in a class"
		''' <summary>
		''' Returns the first method block, in document order, whose handled events include
		''' handledEvent; when none matches, the default context is returned, whose Node is Nothing.
		''' </summary>
		Public Overrides Function FindEventHandler(typ As SyntaxNodeAnalysisContext, handledEvent As EventInfo) As SyntaxNodeAnalysisContext
			For Each method In typ.Node.DescendantNodes().OfType(Of MethodBlockSyntax)()
				Dim methodContext As SyntaxNodeAnalysisContext = RoslynHelper.CreateAnalysisContext(method, typ.SemanticModel)
				If DoesMethodHandleEvent(typ, methodContext, handledEvent) Then
					Return methodContext
				End If
			Next
			Return Nothing
		End Function

		''' <summary>
		''' The list created here is replaced anyway, because IsMethodEventHandler assigns a new
		''' list to its ByRef parameter.
		''' </summary>
		Private Function DoesMethodHandleEvent(typ As SyntaxNodeAnalysisContext, method As SyntaxNodeAnalysisContext, handledEvent As EventInfo) As Boolean
			Dim events As IList(Of EventInfo) = New List(Of EventInfo)
			If IsMethodEventHandler(typ, method, events) AndAlso ListContainsEvent(events, handledEvent) Then
				Return True
			Else
				Return False
			End If
		End Function

		''' <summary>
		''' Two events match when their names are equal and either both targets are the root
		''' component, whatever their names, or the target names are equal; e.g. a handler recorded
		''' for "MyBase" matches a request for "Me" because both are root.
		''' </summary>
		Private Function ListContainsEvent(events As IList(Of EventInfo), eventToFind As EventInfo) As Boolean
			For Each eventInfo In events
				If SymbolEqual(eventInfo.EventName, eventToFind.EventName) Then
					If eventToFind.EventTarget.IsRootComponent AndAlso eventInfo.EventTarget.IsRootComponent Then
						Return True
					Else
						If SymbolEqual(eventInfo.EventTarget.Name, eventToFind.EventTarget.Name) Then
							Return True
						End If
					End If
				End If
			Next

			Return False
		End Function

		''' <summary>
		''' Fills events with everything the method handles and returns True when at least one was
		''' found; events is reset first, so callers get an empty list when either node is Nothing.
		''' </summary>
		Public Overrides Function IsMethodEventHandler(typ As SyntaxNodeAnalysisContext, method As SyntaxNodeAnalysisContext, ByRef events As IList(Of EventInfo)) As Boolean
			events = New List(Of EventInfo)

			If typ.Node Is Nothing OrElse method.Node Is Nothing Then
				Return False
			End If

			'find by handles statement
			Try
				' If the symbol is not a method, or any later step throws, the exception is
				' swallowed and the events collected up to that point decide the result.
				Dim methodSymbol As IMethodSymbol = TryCast(method.SemanticModel.GetDeclaredSymbol(method.Node), IMethodSymbol)
				Dim handledEvents As ImmutableArray(Of HandledEvent) = methodSymbol.HandledEvents()
				For Each handledEvent In handledEvents
					events.Add(CreateHandledEventInfo(typ, handledEvent))
				Next

				'as a fallback try the plain node (sometimes there are some complications with symbols - should have been fixed now though
				If handledEvents.Count() = 0 Then
					' The syntax route reads each "Handles x.Y" item directly and runs only when
					' the symbol reported no handled events.
					Dim fallback As MethodBlockSyntax = TryCast(method.Node, MethodBlockSyntax)
					If fallback IsNot Nothing Then
						Dim [handles] As HandlesClauseSyntax = fallback.SubOrFunctionStatement.HandlesClause
						If [handles] IsNot Nothing Then
							For Each handlesItem In [handles].Events
								events.Add(CreateHandledEventInfo(typ, handlesItem))
							Next
						End If
					End If
				End If

				'find by adding handler statement in constructor
				Dim eventsViaCtor As IList(Of EventInfo) = New List(Of EventInfo)
				' Constructor-based AddHandler registrations are added on top of any Handles
				' clause events, so one method can report both kinds.
				If IsEventHandlerViaConstructor(typ, methodSymbol, eventsViaCtor) Then
					For Each eventInfo In eventsViaCtor
						events.Add(eventInfo)
					Next
				End If
			Catch ex As Exception
			End Try

			Return events.Count > 0
		End Function

		''' <summary>
		''' Builds an EventInfo from a symbol-level handled event; Me, MyBase and MyClass always
		''' count as the root component and get those fixed names.
		''' </summary>
		Private Function CreateHandledEventInfo(typ As SyntaxNodeAnalysisContext, handledEvent As HandledEvent) As EventInfo
			Dim eventContainerName As String = ""
			If handledEvent.EventContainer IsNot Nothing Then
				eventContainerName = handledEvent.EventContainer.Name
			End If

			Dim isMe As Boolean = False
			Select Case handledEvent.HandlesKind
				Case HandledEventKind.Me
					eventContainerName = "Me"
					isMe = True
				Case HandledEventKind.MyBase
					eventContainerName = "MyBase"
					isMe = True
				Case HandledEventKind.MyClass
					eventContainerName = "MyClass"
					isMe = True
				Case Else
					' For a named container, the target is root only when that container symbol is
					' the class being analysed.
					Dim typSymbol As ISymbol = typ.SemanticModel.GetDeclaredSymbol(typ.Node)
					isMe = SymbolEqual(handledEvent.EventContainer, typSymbol)
			End Select

			Dim eventTarget As EventTargetDescriptor
			If isMe Then
				eventTarget = New EventTargetDescriptor(eventContainerName, Nothing, True)
			Else
				eventTarget = New EventTargetDescriptor(eventContainerName, Nothing, False)
			End If

			Dim eventName As String = handledEvent.EventSymbol.Name
			Return New EventInfo(eventName, eventTarget)
		End Function

		''' <summary>
		''' Syntax counterpart of the symbol overload; here root status comes purely from the
		''' container text being Me, MyBase or MyClass.
		''' </summary>
		Private Function CreateHandledEventInfo(typ As SyntaxNodeAnalysisContext, handledEvent As HandlesClauseItemSyntax) As EventInfo
			Dim eventContainerName As String = ""
			If handledEvent.EventContainer IsNot Nothing Then
				eventContainerName = RoslynHelper.GetName(handledEvent.EventContainer)
				If eventContainerName = "" Then
					' When no name can be read, the text of the container's first child node or
					' token is used instead.
					eventContainerName = handledEvent.EventContainer.DescendantNodesAndTokens().FirstOrDefault.ToString()
				End If
			End If

			Dim isMe As Boolean = False
			If eventContainerName = "Me" OrElse eventContainerName = "MyBase" OrElse eventContainerName = "MyClass" Then
				isMe = True
			End If

			Dim eventTarget As EventTargetDescriptor
			If isMe Then
				eventTarget = New EventTargetDescriptor(eventContainerName, Nothing, True)
			Else
				eventTarget = New EventTargetDescriptor(eventContainerName, Nothing, False)
			End If

			Dim eventName As String = RoslynHelper.GetName(handledEvent.EventMember)
			Return New EventInfo(eventName, eventTarget)
		End Function

		''' <summary>
		''' Looks only inside constructor blocks and only at AddHandler statements; RemoveHandler
		''' statements are filtered out.
		''' </summary>
		Private Function IsEventHandlerViaConstructor(typ As SyntaxNodeAnalysisContext, method As ISymbol, ByRef events As IList(Of EventInfo)) As Boolean
			events = New List(Of EventInfo)
			Dim ctors = typ.Node.DescendantNodes().OfType(Of ConstructorBlockSyntax)()
			For Each ctor As MethodBlockBaseSyntax In ctors
				Dim addRemoveStmts = ctor.DescendantNodes().OfType(Of AddRemoveHandlerStatementSyntax)().Where(Function(item As AddRemoveHandlerStatementSyntax) item.Kind() = SyntaxKind.AddHandlerStatement)
				For Each addStmt In addRemoveStmts
					Dim addressOfExpr As UnaryExpressionSyntax = addStmt.DelegateExpression.DescendantNodes().OfType(Of UnaryExpressionSyntax)().Where(Function(item As UnaryExpressionSyntax) item.Kind() = SyntaxKind.AddressOfExpression).FirstOrDefault()
					If addressOfExpr IsNot Nothing Then
						' For "AddressOf Me.OnClick" the first identifier below the AddressOf is
						' OnClick, since Me is not an identifier name node.
						Dim identifier As IdentifierNameSyntax = addressOfExpr.DescendantNodes().OfType(Of IdentifierNameSyntax)().FirstOrDefault()
						If identifier IsNot Nothing Then
							Dim eventHandlerSymbol As ISymbol = typ.SemanticModel.GetSymbolInfo(identifier).Symbol
							If SymbolEqual(eventHandlerSymbol, method) Then
								Dim eventSymbol = TryCast(typ.SemanticModel.GetSymbolInfo(addStmt.EventExpression).Symbol, IEventSymbol)
								If eventSymbol IsNot Nothing Then
									Dim eventTarget As EventTargetDescriptor = Nothing
									Dim eventName As String = eventSymbol.Name
									' The target name is the full display name of the type
									' declaring the event, not the receiver expression, so
									' "AddHandler btn.Click, AddressOf OnClick" names the type
									' that declares Click.
									Dim eventOwner As String = eventSymbol.ContainingType.ToDisplayString()
									Dim typeSymbol As ISymbol = typ.SemanticModel.GetDeclaredSymbol(typ.Node)
									Dim eventAccess As MemberAccessExpressionSyntax = TryCast(addStmt.EventExpression, MemberAccessExpressionSyntax)
									Dim eventReceiver As ExpressionSyntax = If(eventAccess IsNot Nothing, eventAccess.Expression, Nothing)
									' The target is the root component when the event is declared
									' by this class itself or is raised by Me, MyBase or MyClass.
									If TypeOf addStmt.EventExpression Is IdentifierNameSyntax OrElse TypeOf eventReceiver Is InstanceExpressionSyntax OrElse SymbolEqual(eventSymbol.ContainingType, typeSymbol) Then
										eventTarget = New EventTargetDescriptor(eventOwner, Nothing, True)
									Else
										eventTarget = New EventTargetDescriptor(eventOwner, Nothing, False)
									End If

									' One EventInfo is added per matching AddHandler, so
									' registering the same method twice yields two entries.
									events.Add(New EventInfo(eventName, eventTarget))
								End If
							End If
						End If
					End If
				Next
			Next

			Return events.Count > 0
		End Function

		''' <summary>
		''' Scans the method's AddHandler statements for the named event whose declaring type's
		''' display name equals component.Name, the same naming IsEventHandlerViaConstructor uses,
		''' and takes the handler identifier's name.
		''' </summary>
		Public Overrides Function FindEventHandlerAddition(method As SyntaxNodeAnalysisContext, component As EventTargetDescriptor, eventName As String) As String
			Dim methodAdded As String = Nothing
			Dim addRemoveStmts = method.Node.DescendantNodes().OfType(Of AddRemoveHandlerStatementSyntax)().Where(Function(item As AddRemoveHandlerStatementSyntax) item.Kind() = SyntaxKind.AddHandlerStatement)
			For Each addStmt In addRemoveStmts
				Dim eventSymbol = TryCast(method.SemanticModel.GetSymbolInfo(addStmt.EventExpression).Symbol, IEventSymbol)

				If eventSymbol IsNot Nothing Then
					Dim eventType As String = eventSymbol.ContainingType.ToDisplayString()
					If SymbolEqual(eventSymbol.Name, eventName) AndAlso SymbolEqual(eventType, component.Name) Then
						Dim addressOfExpr As UnaryExpressionSyntax = addStmt.DelegateExpression.DescendantNodes().OfType(Of UnaryExpressionSyntax)().Where(Function(item As UnaryExpressionSyntax) item.Kind() = SyntaxKind.AddressOfExpression).FirstOrDefault()
						If addressOfExpr IsNot Nothing Then
							Dim identifier As IdentifierNameSyntax = addressOfExpr.DescendantNodes().OfType(Of IdentifierNameSyntax)().FirstOrDefault()
							If identifier IsNot Nothing Then
								methodAdded = RoslynHelper.GetName(identifier)
							End If
						End If
					End If
				End If
			Next

			' The loop does not stop at a match, so with several matching statements the last
			' one's handler name wins; the result is Nothing if none match.
			Return methodAdded
		End Function

#End Region

#Region "Finding methods in a type"
		''' <summary>
		''' Returns only Sub and Function blocks, including those of nested types; constructors and
		''' property accessors are other node kinds and are left out.
		''' </summary>
		Public Overrides Function FindMethods(typeNode As SyntaxNode) As IEnumerable(Of SyntaxNode)
			Return typeNode.DescendantNodes().OfType(Of MethodBlockSyntax)()
		End Function

		''' <summary>
		''' Compares using the symbol's own Equals rather than SymbolEqual, and returns the default
		''' context when no declaration matches.
		''' </summary>
		Protected Overrides Function FindMethod(t As SyntaxNodeAnalysisContext, method As ISymbol) As SyntaxNodeAnalysisContext
			Dim foundMethod As MethodBlockSyntax = t.Node.DescendantNodes().
													OfType(Of MethodBlockSyntax)().
													Where(Function(item As MethodBlockSyntax) method.Equals(t.SemanticModel.GetDeclaredSymbol(item))).
													FirstOrDefault()
			If foundMethod Is Nothing Then
				Return Nothing
			Else
				Return RoslynHelper.CreateAnalysisContext(foundMethod, t.SemanticModel)
			End If
		End Function

		''' <summary>
		''' Finds the first call, in document order, whose resolved symbol is the method declared by
		''' invokedMethod; invokedMethod's model resolves the declaration and callingMethod's model
		''' resolves the calls.
		''' </summary>
		Public Overrides Function FindMethodInvocation(callingMethod As SyntaxNodeAnalysisContext, invokedMethod As SyntaxNodeAnalysisContext) As SyntaxNodeAnalysisContext
			Dim invocations = callingMethod.Node.DescendantNodes().OfType(Of InvocationExpressionSyntax)()
			Dim invokedMeth = invokedMethod.SemanticModel.GetDeclaredSymbol(invokedMethod.Node)

			Dim firstFound = invocations.Where(Function(item As InvocationExpressionSyntax) invokedMeth.Equals(callingMethod.SemanticModel.GetSymbolInfo(item).Symbol)).FirstOrDefault()
			If firstFound Is Nothing Then
				Return Nothing
			Else
				Return RoslynHelper.CreateAnalysisContext(firstFound, callingMethod.SemanticModel)
			End If
		End Function

		''' <summary>
		''' Name-based variant: calls that do not resolve to a symbol are skipped, and the first
		''' whose symbol name matches wins, regardless of which overload or type it belongs to.
		''' </summary>
		Public Overrides Function FindMethodInvocation(callingMethod As SyntaxNodeAnalysisContext, invokedMethodName As String) As SyntaxNodeAnalysisContext
			Dim invocations = callingMethod.Node.DescendantNodes().OfType(Of InvocationExpressionSyntax)()
			Dim firstFound = invocations.Where(Function(item As InvocationExpressionSyntax)
												   Dim invokedSymbol As ISymbol = callingMethod.SemanticModel.GetSymbolInfo(item).Symbol
												   Return invokedSymbol IsNot Nothing AndAlso SymbolEqual(invokedSymbol.Name, invokedMethodName)
											   End Function).FirstOrDefault()
			If firstFound Is Nothing Then
				Return Nothing
			Else
				Return RoslynHelper.CreateAnalysisContext(firstFound, callingMethod.SemanticModel)
			End If
		End Function

#End Region

	End Class

End Namespace
