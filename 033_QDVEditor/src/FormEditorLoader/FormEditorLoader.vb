Imports System.CodeDom
Imports System.CodeDom.Compiler
Imports System.IO
Imports Microsoft.CodeAnalysis
Imports CS = Microsoft.CodeAnalysis.CSharp
Imports CSS = Microsoft.CodeAnalysis.CSharp.Syntax
Imports VB = Microsoft.CodeAnalysis.VisualBasic
Imports VBS = Microsoft.CodeAnalysis.VisualBasic.Syntax

Namespace Global.QDV_FormEditorLoader.FormEditorLoader

    ''' <summary>
    ''' The languages the form editor reads and writes the code of macro forms in.
    ''' </summary>
    Public Enum SupportedLanguage
        VB
        CSharp
    End Enum

    ''' <summary>
    ''' Reads the code file of a macro form into a CodeDom tree (the CodeDom providers of the
    ''' framework generate code but do not parse it). What the form editor changes is modelled:
    ''' namespaces, imports, types with their base types, constructors with their calls and event
    ''' wirings; every other member and statement is kept as a snippet of its source text.
    ''' </summary>
    Public Class Parser
        Inherits CodeParser

        ''' <summary>
        ''' Set once in the constructor; it decides which Roslyn parser Parse runs.
        ''' </summary>
        Private ReadOnly language As SupportedLanguage

        Public Sub New(language As SupportedLanguage)
            Me.language = language
        End Sub

        ''' <summary>
        ''' The reader is consumed to its end. Roslyn parsing does not throw on malformed code: it
        ''' returns a tree that carries diagnostics, and those diagnostics are not checked here.
        ''' </summary>
        Public Overrides Function Parse(codeStream As TextReader) As CodeCompileUnit
            Dim code As String = codeStream.ReadToEnd()
            If language = SupportedLanguage.CSharp Then
                Return ReadCsharp(CS.SyntaxFactory.ParseCompilationUnit(code))
            Else
                Return ReadVb(VB.SyntaxFactory.ParseCompilationUnit(code))
            End If
        End Function

#Region "Visual Basic"

        ''' <summary>
        ''' The unit starts with an unnamed namespace that holds the file-level imports and any
        ''' top-level types. Only simple Imports clauses without an alias are kept; aliased clauses
        ''' and XML namespace clauses are not SimpleImportsClauseSyntax with a null Alias, so they
        ''' are skipped.
        ''' </summary>
        Private Shared Function ReadVb(root As VBS.CompilationUnitSyntax) As CodeCompileUnit
            Dim unit As New CodeCompileUnit
            Dim globalNamespace As New CodeNamespace("")
            unit.Namespaces.Add(globalNamespace)
            For Each importsStatement As VBS.ImportsStatementSyntax In root.Imports
                For Each clause As VBS.ImportsClauseSyntax In importsStatement.ImportsClauses
                    Dim simple = TryCast(clause, VBS.SimpleImportsClauseSyntax)
                    If simple IsNot Nothing AndAlso simple.Alias Is Nothing Then
                        globalNamespace.Imports.Add(New CodeNamespaceImport(simple.Name.ToString().Trim()))
                    End If
                Next
            Next
            For Each member As VBS.StatementSyntax In root.Members
                ReadVbMember(unit, globalNamespace, "", member)
            Next
            Return WithoutEmptyGlobalNamespace(unit)
        End Function

        ''' <summary>
        ''' CodeDom namespaces are flat, so nested VB namespaces are flattened here. The prefix is
        ''' the dotted name of the enclosing namespace: Namespace A containing Namespace B yields
        ''' "A.B". A name written as Global.X keeps that text.
        ''' </summary>
        Private Shared Sub ReadVbMember(unit As CodeCompileUnit, current As CodeNamespace, prefix As String, member As VBS.StatementSyntax)
            Dim namespaceBlock = TryCast(member, VBS.NamespaceBlockSyntax)
            If namespaceBlock IsNot Nothing Then
                Dim name As String = prefix & namespaceBlock.NamespaceStatement.Name.ToString().Trim()
                Dim ns As New CodeNamespace(name)
                ' Each namespace gets a copy of its parent's imports, so the file-level imports
                ' still reach its types once the global namespace is dropped.
                For Each import As CodeNamespaceImport In current.Imports
                    ns.Imports.Add(import)
                Next
                ' The namespace is added before its children, so the order is parent first;
                ' WithoutEmptyGlobalNamespace relies on the global namespace staying at index 0.
                unit.Namespaces.Add(ns)
                For Each inner As VBS.StatementSyntax In namespaceBlock.Members
                    ReadVbMember(unit, ns, name & ".", inner)
                Next
                Return
            End If
            ' Any top-level statement that is neither a namespace nor a type block nor an enum,
            ' such as a delegate declaration, gets Nothing here and is dropped.
            Dim type As CodeTypeDeclaration = ReadVbType(member)
            If type IsNot Nothing Then current.Types.Add(type)
        End Sub

        ''' <summary>
        ''' Returns Nothing for members that are not types, so the caller can keep them as snippets
        ''' instead. A Module block is a TypeBlockSyntax and reaches Case Else, so it is read as a
        ''' class.
        ''' </summary>
        Private Shared Function ReadVbType(member As VBS.StatementSyntax) As CodeTypeDeclaration
            Dim typeBlock = TryCast(member, VBS.TypeBlockSyntax)
            If typeBlock Is Nothing Then
                Dim enumBlock = TryCast(member, VBS.EnumBlockSyntax)
                If enumBlock Is Nothing Then Return Nothing
                Dim enumType As New CodeTypeDeclaration(enumBlock.EnumStatement.Identifier.Text) With {.IsEnum = True}
                For Each enumMember As VBS.StatementSyntax In enumBlock.Members
                    ' Enum members are kept as full-text snippets, leading comments and line break
                    ' included, rather than as fields.
                    enumType.Members.Add(New CodeSnippetTypeMember(enumMember.ToFullString()))
                Next
                Return enumType
            End If

            Dim statement As VBS.TypeStatementSyntax = typeBlock.BlockStatement
            Dim type As New CodeTypeDeclaration(statement.Identifier.Text)
            Select Case typeBlock.Kind
                Case VB.SyntaxKind.StructureBlock
                    type.IsStruct = True
                Case VB.SyntaxKind.InterfaceBlock
                    type.IsInterface = True
                Case Else
                    type.IsClass = True
            End Select
            type.IsPartial = statement.Modifiers.Any(Function(m) m.IsKind(VB.SyntaxKind.PartialKeyword))
            ' Only an explicit Friend gives NotPublic. No modifier, or any other one, gives
            ' Public: "Partial Class Form1" is read as Public.
            type.TypeAttributes = If(statement.Modifiers.Any(Function(m) m.IsKind(VB.SyntaxKind.FriendKeyword)),
                                     Reflection.TypeAttributes.NotPublic, Reflection.TypeAttributes.Public)
            ' Inherits types go into BaseTypes first and Implements types after them, each as its
            ' source text, generic arguments included.
            For Each inheritsStatement As VBS.InheritsStatementSyntax In typeBlock.Inherits
                For Each baseType As VBS.TypeSyntax In inheritsStatement.Types
                    type.BaseTypes.Add(New CodeTypeReference(baseType.ToString().Trim()))
                Next
            Next
            For Each implementsStatement As VBS.ImplementsStatementSyntax In typeBlock.Implements
                For Each baseType As VBS.TypeSyntax In implementsStatement.Types
                    type.BaseTypes.Add(New CodeTypeReference(baseType.ToString().Trim()))
                Next
            Next
            ' Constructors are modelled, nested types are read recursively, and every other member
            ' is kept through ToFullString, so its leading comments and trailing line break travel
            ' with it.
            For Each typeMember As VBS.StatementSyntax In typeBlock.Members
                Dim constructor = TryCast(typeMember, VBS.ConstructorBlockSyntax)
                If constructor IsNot Nothing Then
                    type.Members.Add(ReadVbConstructor(constructor))
                Else
                    Dim nested As CodeTypeDeclaration = ReadVbType(typeMember)
                    If nested IsNot Nothing Then
                        type.Members.Add(nested)
                    Else
                        type.Members.Add(New CodeSnippetTypeMember(typeMember.ToFullString()))
                    End If
                End If
            Next
            Return type
        End Function

        Private Shared Function ReadVbConstructor(constructor As VBS.ConstructorBlockSyntax) As CodeConstructor
            Dim result As New CodeConstructor With {.Name = ".ctor"}
            ' An access modifier decides visibility through VisibilityOf; when there is none, the
            ' constructor is Public.
            result.Attributes = VisibilityOf(constructor.SubNewStatement.Modifiers.Select(Function(m) m.Text))
            For Each parameter As VBS.ParameterSyntax In constructor.SubNewStatement.ParameterList.Parameters
                ' Only the type and the name are carried over. ByRef, Optional and default values
                ' are not, and a parameter without an As clause is typed System.Object.
                Dim parameterType As String = If(parameter.AsClause IsNot Nothing, parameter.AsClause.Type.ToString().Trim(), "System.Object")
                result.Parameters.Add(New CodeParameterDeclarationExpression(parameterType, parameter.Identifier.Identifier.Text))
            Next
            For Each statement As VBS.StatementSyntax In constructor.Statements
                result.Statements.Add(ReadVbStatement(statement))
            Next
            Return result
        End Function

        ''' <summary>
        ''' The tests run in order: event wiring first, then a call with no arguments, and anything
        ''' else becomes a snippet. RemoveHandler has the same syntax type but is filtered out by
        ''' its kind, so it ends up as a snippet.
        ''' </summary>
        Private Shared Function ReadVbStatement(statement As VBS.StatementSyntax) As CodeStatement
            ' AddHandler [Me.]component.Event, [New Handler(]AddressOf [Me.]Method[)]
            Dim handlerStatement = TryCast(statement, VBS.AddRemoveHandlerStatementSyntax)
            If handlerStatement IsNot Nothing AndAlso handlerStatement.IsKind(VB.SyntaxKind.AddHandlerStatement) Then
                ' Only an event written as a member access (btnOk.Click, Me.btnOk.Click) is
                ' modelled; AddHandler with a bare event name stays a snippet.
                Dim eventAccess = TryCast(handlerStatement.EventExpression, VBS.MemberAccessExpressionSyntax)
                Dim handlerName As String = VbAddressOfTarget(handlerStatement.DelegateExpression)
                If eventAccess IsNot Nothing AndAlso handlerName IsNot Nothing Then
                    ' For "AddHandler Me.btnOk.Click, AddressOf Me.OnOk" this gives component
                    ' btnOk, event Click and handler OnOk. For "AddHandler Me.Load, ..." the
                    ' expression is "Me" alone, which has no "Me." prefix, so the component stays
                    ' "Me".
                    Dim componentName As String = WithoutThis(eventAccess.Expression.ToString().Trim(), "Me.")
                    Return EventAttach(componentName, eventAccess.Name.Identifier.Text, handlerName)
                End If
            End If
            ' [Me.]InitializeComponent() and other calls without arguments on the form itself
            Dim callStatement = TryCast(statement, VBS.ExpressionStatementSyntax)
            If callStatement IsNot Nothing Then
                Dim invocation = TryCast(callStatement.Expression, VBS.InvocationExpressionSyntax)
                ' A VB call written without parentheses, such as "InitializeComponent", has no
                ' ArgumentList at all, hence the null test.
                If invocation IsNot Nothing AndAlso (invocation.ArgumentList Is Nothing OrElse invocation.ArgumentList.Arguments.Count = 0) Then
                    Dim target As String = WithoutThis(invocation.Expression.ToString().Trim(), "Me.")
                    ' After "Me." is stripped, a target that still holds a dot, such as
                    ' MyBase.OnLoad, is not a call on the form itself and stays a snippet.
                    If Not target.Contains(".") Then
                        Return New CodeExpressionStatement(New CodeMethodInvokeExpression(New CodeThisReferenceExpression(), target))
                    End If
                End If
            End If
            ' ToString leaves out the node's leading and trailing trivia, so a comment directly
            ' above the statement is not carried. Type-member snippets use ToFullString and keep
            ' it.
            Return New CodeSnippetStatement(statement.ToString().Trim())
        End Function

        ''' <summary>
        ''' Accepts either "AddressOf X" or "New Handler(AddressOf X)" with exactly one argument,
        ''' and returns X without "Me.". A lambda or a delegate variable returns Nothing, so the
        ''' caller keeps the statement as a snippet.
        ''' </summary>
        Private Shared Function VbAddressOfTarget(expression As VBS.ExpressionSyntax) As String
            Dim creation = TryCast(expression, VBS.ObjectCreationExpressionSyntax)
            If creation IsNot Nothing AndAlso creation.ArgumentList IsNot Nothing AndAlso creation.ArgumentList.Arguments.Count = 1 Then
                expression = creation.ArgumentList.Arguments(0).GetExpression()
            End If
            Dim addressOfExpression = TryCast(expression, VBS.UnaryExpressionSyntax)
            If addressOfExpression IsNot Nothing AndAlso addressOfExpression.IsKind(VB.SyntaxKind.AddressOfExpression) Then
                Return WithoutThis(addressOfExpression.Operand.ToString().Trim(), "Me.")
            End If
            Return Nothing
        End Function

#End Region

#Region "C#"

        Private Shared Function ReadCsharp(root As CSS.CompilationUnitSyntax) As CodeCompileUnit
            Dim unit As New CodeCompileUnit
            Dim globalNamespace As New CodeNamespace("")
            unit.Namespaces.Add(globalNamespace)
            ' As in VB, only directives without an alias are kept. A "using static" directive has
            ' no alias, so it is taken as a plain import of its type name.
            For Each usingDirective As CSS.UsingDirectiveSyntax In root.Usings
                If usingDirective.Alias Is Nothing Then
                    globalNamespace.Imports.Add(New CodeNamespaceImport(usingDirective.Name.ToString().Trim()))
                End If
            Next
            For Each member As CSS.MemberDeclarationSyntax In root.Members
                ReadCsharpMember(unit, globalNamespace, "", member)
            Next
            Return WithoutEmptyGlobalNamespace(unit)
        End Function

        Private Shared Sub ReadCsharpMember(unit As CodeCompileUnit, current As CodeNamespace, prefix As String, member As CSS.MemberDeclarationSyntax)
            ' BaseNamespaceDeclarationSyntax covers both block and file-scoped namespaces, so both
            ' are read the same way and get the same dotted prefix.
            Dim namespaceDeclaration = TryCast(member, CSS.BaseNamespaceDeclarationSyntax)
            If namespaceDeclaration IsNot Nothing Then
                Dim name As String = prefix & namespaceDeclaration.Name.ToString().Trim()
                Dim ns As New CodeNamespace(name)
                For Each import As CodeNamespaceImport In current.Imports
                    ns.Imports.Add(import)
                Next
                ' C# namespaces can hold their own usings; these are added after the inherited
                ' ones and reach only this namespace and the namespaces nested in it.
                For Each usingDirective As CSS.UsingDirectiveSyntax In namespaceDeclaration.Usings
                    If usingDirective.Alias Is Nothing Then ns.Imports.Add(New CodeNamespaceImport(usingDirective.Name.ToString().Trim()))
                Next
                unit.Namespaces.Add(ns)
                For Each inner As CSS.MemberDeclarationSyntax In namespaceDeclaration.Members
                    ReadCsharpMember(unit, ns, name & ".", inner)
                Next
                Return
            End If
            ' A top-level declaration that is not a type, such as a delegate, gets Nothing here
            ' and is dropped. Inside a type the same declaration becomes a snippet.
            Dim type As CodeTypeDeclaration = ReadCsharpType(member)
            If type IsNot Nothing Then current.Types.Add(type)
        End Sub

        Private Shared Function ReadCsharpType(member As CSS.MemberDeclarationSyntax) As CodeTypeDeclaration
            Dim enumDeclaration = TryCast(member, CSS.EnumDeclarationSyntax)
            If enumDeclaration IsNot Nothing Then
                Dim enumType As New CodeTypeDeclaration(enumDeclaration.Identifier.Text) With {.IsEnum = True}
                For Each enumMember As CSS.EnumMemberDeclarationSyntax In enumDeclaration.Members
                    ' Each enum member becomes a field typed by the enum name, with the name only:
                    ' explicit values (= 5) and attributes are not carried, unlike the VB side,
                    ' which keeps snippets.
                    enumType.Members.Add(New CodeMemberField(enumType.Name, enumMember.Identifier.Text))
                Next
                Return enumType
            End If
            ' Any TypeDeclarationSyntax kind other than struct or interface reaches Case Else and
            ' is read as a class.
            Dim typeDeclaration = TryCast(member, CSS.TypeDeclarationSyntax)
            If typeDeclaration Is Nothing Then Return Nothing

            Dim type As New CodeTypeDeclaration(typeDeclaration.Identifier.Text)
            Select Case typeDeclaration.Kind
                Case CS.SyntaxKind.StructDeclaration
                    type.IsStruct = True
                Case CS.SyntaxKind.InterfaceDeclaration
                    type.IsInterface = True
                Case Else
                    type.IsClass = True
            End Select
            type.IsPartial = typeDeclaration.Modifiers.Any(Function(m) m.IsKind(CS.SyntaxKind.PartialKeyword))
            ' This is the reverse of the VB default: only an explicit public gives Public, so
            ' "partial class Form1" is NotPublic.
            type.TypeAttributes = If(typeDeclaration.Modifiers.Any(Function(m) m.IsKind(CS.SyntaxKind.PublicKeyword)),
                                     Reflection.TypeAttributes.Public, Reflection.TypeAttributes.NotPublic)
            ' The base class and the interfaces share one BaseList; all of them go into BaseTypes
            ' in source order.
            If typeDeclaration.BaseList IsNot Nothing Then
                For Each baseType As CSS.BaseTypeSyntax In typeDeclaration.BaseList.Types
                    type.BaseTypes.Add(New CodeTypeReference(baseType.Type.ToString().Trim()))
                Next
            End If
            For Each typeMember As CSS.MemberDeclarationSyntax In typeDeclaration.Members
                Dim constructor = TryCast(typeMember, CSS.ConstructorDeclarationSyntax)
                ' An expression-bodied or bodiless constructor has no Body. It fails this test,
                ' ReadCsharpType returns Nothing for it, and it becomes a snippet.
                If constructor IsNot Nothing AndAlso constructor.Body IsNot Nothing Then
                    type.Members.Add(ReadCsharpConstructor(constructor))
                Else
                    Dim nested As CodeTypeDeclaration = ReadCsharpType(typeMember)
                    If nested IsNot Nothing Then
                        type.Members.Add(nested)
                    Else
                        type.Members.Add(New CodeSnippetTypeMember(typeMember.ToFullString()))
                    End If
                End If
            Next
            Return type
        End Function

        ''' <summary>
        ''' A ": base(...)" or ": this(...)" initializer is not read. A static constructor has no
        ''' access modifier, so VisibilityOf gives it Public.
        ''' </summary>
        Private Shared Function ReadCsharpConstructor(constructor As CSS.ConstructorDeclarationSyntax) As CodeConstructor
            Dim result As New CodeConstructor With {.Name = ".ctor"}
            result.Attributes = VisibilityOf(constructor.Modifiers.Select(Function(m) m.Text))
            For Each parameter As CSS.ParameterSyntax In constructor.ParameterList.Parameters
                Dim parameterType As String = If(parameter.Type IsNot Nothing, parameter.Type.ToString().Trim(), "System.Object")
                result.Parameters.Add(New CodeParameterDeclarationExpression(parameterType, parameter.Identifier.Text))
            Next
            For Each statement As CSS.StatementSyntax In constructor.Body.Statements
                result.Statements.Add(ReadCsharpStatement(statement))
            Next
            Return result
        End Function

        Private Shared Function ReadCsharpStatement(statement As CSS.StatementSyntax) As CodeStatement
            Dim expressionStatement = TryCast(statement, CSS.ExpressionStatementSyntax)
            If expressionStatement IsNot Nothing Then
                ' [this.]component.Event += [new Handler(][this.]Method[)];
                Dim assignment = TryCast(expressionStatement.Expression, CSS.AssignmentExpressionSyntax)
                ' Only += is modelled; -= and plain assignments fall through to the invocation
                ' test and then to a snippet.
                If assignment IsNot Nothing AndAlso assignment.IsKind(CS.SyntaxKind.AddAssignmentExpression) Then
                    Dim eventAccess = TryCast(assignment.Left, CSS.MemberAccessExpressionSyntax)
                    Dim handler As CSS.ExpressionSyntax = assignment.Right
                    Dim creation = TryCast(handler, CSS.ObjectCreationExpressionSyntax)
                    If creation IsNot Nothing AndAlso creation.ArgumentList IsNot Nothing AndAlso creation.ArgumentList.Arguments.Count = 1 Then
                        handler = creation.ArgumentList.Arguments(0).Expression
                    End If
                    ' The handler must be a name or a member access after unwrapping. Lambdas and
                    ' anonymous methods stay snippets. "this.btnOk.Click += new
                    ' System.EventHandler(this.OnOk);" gives btnOk, Click and OnOk.
                    If eventAccess IsNot Nothing AndAlso (TypeOf handler Is CSS.IdentifierNameSyntax OrElse TypeOf handler Is CSS.MemberAccessExpressionSyntax) Then
                        Dim componentName As String = WithoutThis(eventAccess.Expression.ToString().Trim(), "this.")
                        Return EventAttach(componentName, eventAccess.Name.Identifier.Text, WithoutThis(handler.ToString().Trim(), "this."))
                    End If
                End If
                ' [this.]InitializeComponent(); and other calls without arguments on the form itself
                Dim invocation = TryCast(expressionStatement.Expression, CSS.InvocationExpressionSyntax)
                ' C# invocations always have an argument list, even when it is empty, so only the
                ' count is tested.
                If invocation IsNot Nothing AndAlso invocation.ArgumentList.Arguments.Count = 0 Then
                    Dim target As String = WithoutThis(invocation.Expression.ToString().Trim(), "this.")
                    If Not target.Contains(".") Then
                        Return New CodeExpressionStatement(New CodeMethodInvokeExpression(New CodeThisReferenceExpression(), target))
                    End If
                End If
            End If
            ' As on the VB side, trivia such as a comment above the statement is not part of
            ' ToString.
            Return New CodeSnippetStatement(statement.ToString().Trim())
        End Function

#End Region

        ''' <summary>
        ''' An event wiring as the form editor writes it: the component's event gets a new
        ''' System.EventHandler on the form's method.
        ''' </summary>
        Private Shared Function EventAttach(componentName As String, eventName As String, handlerName As String) As CodeAttachEventStatement
            ' The component is referenced as a variable named by its text, and the delegate is
            ' always System.EventHandler, whatever delegate type the source created.
            Dim eventReference As New CodeEventReferenceExpression(New CodeVariableReferenceExpression(componentName), eventName)
            Dim listener As New CodeObjectCreateExpression("System.EventHandler", New CodeMethodReferenceExpression(New CodeThisReferenceExpression(), handlerName))
            Return New CodeAttachEventStatement(eventReference, listener)
        End Function

        ''' <summary>
        ''' The test ignores case, so "ME.btnOk" gives "btnOk"; only one leading prefix is removed.
        ''' </summary>
        Private Shared Function WithoutThis(text As String, thisPrefix As String) As String
            If text.StartsWith(thisPrefix, StringComparison.OrdinalIgnoreCase) Then Return text.Substring(thisPrefix.Length)
            Return text
        End Function

        ''' <summary>
        ''' The first access modifier in source order decides. "Protected Friend" gives Family and
        ''' "Friend Protected" gives Assembly, while "Shared" or "static" alone gives Public.
        ''' </summary>
        Private Shared Function VisibilityOf(modifiers As IEnumerable(Of String)) As MemberAttributes
            For Each modifier As String In modifiers
                Select Case modifier.ToLowerInvariant()
                    Case "private"
                        Return MemberAttributes.Private
                    Case "friend", "internal"
                        Return MemberAttributes.Assembly
                    Case "protected"
                        Return MemberAttributes.Family
                End Select
            Next
            Return MemberAttributes.Public
        End Function

        ''' <summary>
        ''' The first namespace of the unit holds the form class: a global namespace left without
        ''' types (the code declares its own namespace) is dropped, its imports handed on.
        ''' </summary>
        Private Shared Function WithoutEmptyGlobalNamespace(unit As CodeCompileUnit) As CodeCompileUnit
            ' A unit with only one namespace keeps it even when it is empty. For a file with
            ' "Imports System" and Namespace A holding Form1, the namespaces are ["", "A"]: "" has
            ' no types and is removed, and A already carries System through the copy.
            If unit.Namespaces.Count > 1 AndAlso unit.Namespaces(0).Types.Count = 0 Then
                unit.Namespaces.RemoveAt(0)
            End If
            Return unit
        End Function

    End Class

    ''' <summary>
    ''' Turns the code of a form into its CodeDom tree and back, in the language of the macro ("C#"
    ''' or "VB.NET").
    ''' </summary>
    Public NotInheritable Class CodeDomHostLoader

        ''' <summary>
        ''' The class has only Shared members and is never instantiated.
        ''' </summary>
        Private Sub New()
        End Sub

        Private Shared Function LanguageOf(langCode As String) As SupportedLanguage
            ' The match is exact and case-sensitive. "c#", an empty string or Nothing all select
            ' VB.
            Return If(langCode = "C#", SupportedLanguage.CSharp, SupportedLanguage.VB)
        End Function

        Private Shared Function ProviderOf(langCode As String) As CodeDomProvider
            ' A new provider is made on each call; GetCode disposes it through its Using block.
            If LanguageOf(langCode) = SupportedLanguage.CSharp Then Return New Microsoft.CSharp.CSharpCodeProvider()
            Return New Microsoft.VisualBasic.VBCodeProvider()
        End Function

        Public Shared Function GetCodeCompileUnit(code As String, langCode As String) As CodeCompileUnit
            ' Nothing is read as empty code. That parses to a unit holding only the unnamed global
            ' namespace, which stays because the count is not above one.
            Using reader As New StringReader(If(code, ""))
                Return New Parser(LanguageOf(langCode)).Parse(reader)
            End Using
        End Function

        ''' <summary>
        ''' Snippets hold source text and are written out unchanged, so langCode should match the
        ''' language the unit was parsed from. Modelled parts take the generator's layout: C bracing
        ''' and blank lines between members.
        ''' </summary>
        Public Shared Function GetCode(langCode As String, unit As CodeCompileUnit) As String
            Dim options As New CodeGeneratorOptions With {.BracingStyle = "C", .BlankLinesBetweenMembers = True}
            Using provider As CodeDomProvider = ProviderOf(langCode), writer As New StringWriter()
                provider.GenerateCodeFromCompileUnit(unit, writer, options)
                Return writer.ToString()
            End Using
        End Function

    End Class

End Namespace
