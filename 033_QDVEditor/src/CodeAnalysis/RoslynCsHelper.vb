' Turns C# syntax nodes into display strings. GetNodeList walks a tree and collects nodes of the
' chosen kinds, GetNodeName reads each node's identifier, and GetFormattedText adds a shortened
' parameter-type list for methods, constructors and destructors. Members get a two-space prefix,
' while types and namespaces stay flush. The private helpers shorten type names and join the
' parameter pieces, and the only shared state is the fixed array of type-declaration kinds.
Imports System.Linq
Imports Microsoft.CodeAnalysis
Imports Microsoft.CodeAnalysis.CSharp
Imports Microsoft.CodeAnalysis.Text
Imports Microsoft.CodeAnalysis.CSharp.Syntax


Namespace CodeAnalysis
Partial Class RoslynCsHelper

    Private Sub New()

    End Sub

    ''' <summary>
    ''' Kinds that GetFormattedText treats as types: they show as a bare name, with no indent and no
    ''' parameter list.
    ''' </summary>
    Private Shared ReadOnly TypeNodeKindsCs As SyntaxKind() = {SyntaxKind.ClassDeclaration, SyntaxKind.StructDeclaration,
                SyntaxKind.InterfaceDeclaration, SyntaxKind.EnumDeclaration, SyntaxKind.DelegateDeclaration}


    ''' <summary>
    ''' Joins items with single spaces, skipping empty items after the first. For {"a", "", "b"} the
    ''' result is "a b". An empty first item is replaced by the next item, so {"", "int"} gives
    ''' "int" with no leading space.
    ''' </summary>
    Private Shared Function JoinWithSpace(arr As String()) As String
        Dim Result As String = String.Empty
        For Each item As String In arr
            If Result = String.Empty Then
                Result = item
            ElseIf item <> String.Empty Then
                Result += Convert.ToString(" "c) & item
            End If
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Builds "(T1, T2)" from the types of the node's first ParameterList child, ignoring names,
    ''' modifiers and defaults. For F(System.Collections.Generic.List&lt;int&gt; a, ref int b) it
    ''' returns "(List&lt;int&gt;, int)". With no parameters, or no parameter list, it returns an
    ''' empty string rather than "()".
    ''' </summary>
    Private Shared Function GetParamText(ByVal node As SyntaxNode) As String
        Dim Result As String = String.Empty
        Dim param As SyntaxNode = Nothing
        'search parameter list
        For Each item As SyntaxNode In node.ChildNodes()
            If item.Kind = SyntaxKind.ParameterList Then
                param = item
                Exit For
            End If
        Next

        If param IsNot Nothing Then
            For Each item As SyntaxNode In param.ChildNodes
                If item.Kind = SyntaxKind.Parameter Then
                    Dim syntPar As ParameterSyntax = TryCast(item, ParameterSyntax)
                    Dim str_type As String = String.Empty
                    Dim str_param As String = String.Empty

                    ' Only the declared type text is used, so a ref or params modifier does not
                    ' appear. Because str_type stays empty, JoinWithSpace returns just this short
                    ' type name.
                    str_param = syntPar.Type.GetText().ToString().Trim()

                    str_param = GetTypeShortName(str_param)
                    Dim res As String = JoinWithSpace(New String() {str_type, str_param})
                    If Result <> String.Empty Then
                        Result = String.Format("{0}, {1}", Result, res)
                    Else
                        Result = res
                    End If
                End If
            Next
        End If

        If Result <> "" Then
            Result = String.Format("({0})", Result)
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Drops any namespace qualifier before the generic part. Searching backward from the first
    ''' "&lt;" keeps dots inside type arguments, so
    ''' "System.Collections.Generic.Dictionary&lt;string, System.Int32&gt;" becomes
    ''' "Dictionary&lt;string, System.Int32&gt;". With no dot, dot is -1 and Substring(0) returns
    ''' the whole string.
    ''' </summary>
    Private Shared Function GetTypeShortName(fullname As String) As String
        'extract  short name from full type name
        Try

            Dim genericStart As Integer = fullname.IndexOf("<")
            Dim dot As Integer

            If genericStart >= 0 Then
                dot = fullname.LastIndexOf("."c, genericStart)
            Else
                dot = fullname.LastIndexOf("."c)
            End If

            fullname = fullname.Substring(dot + 1)

        Catch ex As Exception
        End Try
        Return fullname
    End Function

    ''' <summary>
    ''' Only these three kinds get a parameter list in GetFormattedText; indexers and all other
    ''' members show their name alone.
    ''' </summary>
    Private Shared Function IsParamNode(ByVal nodeType As SyntaxKind) As Boolean
        Select Case nodeType
            Case SyntaxKind.MethodDeclaration, SyntaxKind.ConstructorDeclaration, SyntaxKind.DestructorDeclaration
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Returns "" for Nothing. A type or namespace node yields its bare name, for example "Foo".
    ''' Any other node yields "  " plus its name and parameter list, so a method Run(string s)
    ''' becomes "  Run(string)", and a property P becomes "  P".
    ''' </summary>
    Public Shared Function GetFormattedText(ByVal node As SyntaxNode) As String
        Dim Result As String = String.Empty
        If node IsNot Nothing Then
            If IsNodeOfKind(node, TypeNodeKindsCs) OrElse node.Kind = SyntaxKind.NamespaceDeclaration Then
                Result = GetNodeName(node)
            Else
                Dim baseName As String = GetNodeName(node)
                Dim paramText As String = If(IsParamNode(node.Kind), GetParamText(node), String.Empty)
                Result = If(paramText <> String.Empty, String.Format("{0}{1}", baseName, paramText), baseName)
                Result = "  " & Result
            End If
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Depth-first and pre-order: the root is added if it matches any kind, and then every child is
    ''' searched, even below a match. Nested classes are therefore collected after their outer
    ''' class. The list must already exist; an empty kinds array adds nothing.
    ''' </summary>
    Public Shared Sub GetNodeList(ByRef list As IList(Of SyntaxNode),
            root As SyntaxNode, ParamArray kinds As SyntaxKind())
        If root IsNot Nothing Then
            For Each kind As SyntaxKind In kinds
                If root.Kind = kind Then
                    list.Add(root)
                    Exit For
                End If
            Next

            For Each item As SyntaxNode In root.ChildNodes()
                GetNodeList(list, item, kinds)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The node must not be Nothing; with an empty kinds array the result is False.
    ''' </summary>
    Public Shared Function IsNodeOfKind(ByVal node As SyntaxNode, kinds As SyntaxKind()) As Boolean
        For Each kind As SyntaxKind In kinds
            If node.Kind = kind Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Shared Function IsNodeOfKind(ByVal node As SyntaxNode, kind As SyntaxKind) As Boolean
        Return node.Kind = kind
    End Function

    ''' <summary>
    ''' Reads the identifier for each supported declaration kind, and every unlisted kind returns an
    ''' empty string. The node must not be Nothing, because its Kind is read first.
    ''' </summary>
    Public Shared Function GetNodeName(ByVal node As SyntaxNode) As String
        Dim Result As String = String.Empty
        Select Case node.Kind
            Case SyntaxKind.Parameter
                Dim param As ParameterSyntax = TryCast(node, ParameterSyntax)
                If param IsNot Nothing Then
                    Result = param.Identifier.Text
                Else
                    Result = String.Empty
                End If

            Case SyntaxKind.ClassDeclaration
                Dim syntClass As ClassDeclarationSyntax = TryCast(node, ClassDeclarationSyntax)
                If syntClass IsNot Nothing Then
                    Result = syntClass.Identifier.Text
                Else
                    Result = String.Empty
                End If

            Case SyntaxKind.ConstructorDeclaration
                Dim constr As ConstructorDeclarationSyntax = TryCast(node, ConstructorDeclarationSyntax)
                If constr IsNot Nothing Then
                    Result = constr.Identifier.Text
                Else
                    Result = String.Empty
                End If

            Case SyntaxKind.DelegateDeclaration
                Dim deleg As DelegateDeclarationSyntax = TryCast(node, DelegateDeclarationSyntax)
                If deleg IsNot Nothing Then
                    Result = deleg.Identifier.Text
                Else
                    Result = String.Empty
                End If

            Case SyntaxKind.DestructorDeclaration
                Dim Destr As DestructorDeclarationSyntax = TryCast(node, DestructorDeclarationSyntax)
                If Destr IsNot Nothing Then
                    Result = Destr.Identifier.Text
                Else
                    Result = String.Empty
                End If

            Case SyntaxKind.EnumDeclaration
                Dim syntEnum As EnumDeclarationSyntax = TryCast(node, EnumDeclarationSyntax)
                If syntEnum IsNot Nothing Then
                    Result = syntEnum.Identifier.Text
                Else
                    Result = String.Empty
                End If

            Case SyntaxKind.EventDeclaration
                Dim evnt As EventDeclarationSyntax = TryCast(node, EventDeclarationSyntax)
                If evnt IsNot Nothing Then
                    Result = evnt.Identifier.Text
                Else
                    Result = String.Empty
                End If

            Case SyntaxKind.FieldDeclaration
                Dim field As FieldDeclarationSyntax = TryCast(node, FieldDeclarationSyntax)
                If field IsNot Nothing Then
                    Dim str As String = String.Empty
                    ' Every declarator in one field statement is listed, so "int a, b;" gives "a ,
                    ' b", with a space before each comma.
                    For i As Integer = 0 To field.Declaration.Variables.Count - 1
                        str = If(str <> String.Empty, String.Format("{0} , {1}", str, field.Declaration.Variables(i).Identifier.Text), field.Declaration.Variables(i).Identifier.Text)
                    Next
                    Result = str
                Else
                    Result = String.Empty
                End If

            Case SyntaxKind.IndexerDeclaration
                Dim indx As IndexerDeclarationSyntax = TryCast(node, IndexerDeclarationSyntax)
                If indx IsNot Nothing Then
                    ' An indexer has no identifier, so its name is the keyword text "this".
                    Result = indx.ThisKeyword.Text
                Else
                    Result = String.Empty
                End If

            Case SyntaxKind.InterfaceDeclaration
                Dim syntinter As InterfaceDeclarationSyntax = TryCast(node, InterfaceDeclarationSyntax)
                If syntinter IsNot Nothing Then
                    Result = syntinter.Identifier.Text
                Else
                    Result = String.Empty
                End If

            Case SyntaxKind.MethodDeclaration
                Dim syntMeth As MethodDeclarationSyntax = TryCast(node, MethodDeclarationSyntax)
                If syntMeth IsNot Nothing Then
                    Result = syntMeth.Identifier.Text
                Else
                    Result = String.Empty
                End If

            Case SyntaxKind.NamespaceDeclaration
                Dim syntnamsp As NamespaceDeclarationSyntax = TryCast(node, NamespaceDeclarationSyntax)
                ' Only a single-identifier namespace name is read. A dotted name such as A.B is
                ' not an IdentifierNameSyntax, so the result is an empty string.
                If syntnamsp IsNot Nothing AndAlso TypeOf (syntnamsp.Name) Is IdentifierNameSyntax Then
                    Result = TryCast(syntnamsp.Name, IdentifierNameSyntax).Identifier.Text
                Else
                    Result = String.Empty
                End If

            Case SyntaxKind.PropertyDeclaration
                Dim prop As PropertyDeclarationSyntax = TryCast(node, PropertyDeclarationSyntax)
                If prop IsNot Nothing Then
                    Result = prop.Identifier.Text
                Else
                    Result = String.Empty
                End If

            Case SyntaxKind.StructDeclaration
                Dim syntstruct As StructDeclarationSyntax = TryCast(node, StructDeclarationSyntax)
                If syntstruct IsNot Nothing Then
                    Result = syntstruct.Identifier.Text
                Else
                    Result = String.Empty
                End If

            Case SyntaxKind.UsingDirective
                Dim syntuse As UsingDirectiveSyntax = TryCast(node, UsingDirectiveSyntax)
                If syntuse IsNot Nothing Then
                    Result = GetIdentifierName(syntuse.Name)
                Else
                    Result = String.Empty
                End If

            Case Else
                Result = String.Empty
        End Select
        Return Result
    End Function
End Class
End Namespace
