Imports Microsoft.CodeAnalysis
Imports Microsoft.CodeAnalysis.VisualBasic
Imports Microsoft.CodeAnalysis.VisualBasic.Syntax

Namespace CodeAnalysis
''' <summary>
''' The Visual Basic side of RoslynCsHelper: names and display texts of VB declarations for the code
''' explorer and the navigation bar.
''' </summary>
Class RoslynVbHelper

    Private Sub New()

    End Sub

    ''' <summary>
    ''' Kinds treated as type declarations: GetFormattedText shows these without indentation or a
    ''' parameter list.
    ''' </summary>
    Private Shared ReadOnly TypeNodeKindsVb As SyntaxKind() = {SyntaxKind.ClassBlock, SyntaxKind.ModuleBlock,
                SyntaxKind.StructureBlock, SyntaxKind.InterfaceBlock, SyntaxKind.EnumBlock,
                SyntaxKind.DelegateSubStatement, SyntaxKind.DelegateFunctionStatement}

    ''' <summary>
    ''' Builds a parenthesised, comma-separated list of the parameter types of a method block or
    ''' statement ("(String, Integer)"); parameters without an As clause show as Object. With no
    ''' parameters it returns an empty string.
    ''' </summary>
    Private Shared Function GetParamText(ByVal node As SyntaxNode) As String
        Dim parameters As ParameterListSyntax = Nothing
        Dim block As MethodBlockBaseSyntax = TryCast(node, MethodBlockBaseSyntax)
        If block IsNot Nothing Then
            parameters = block.BlockStatement.ParameterList
        Else
            Dim statement As MethodBaseSyntax = TryCast(node, MethodBaseSyntax)
            If statement IsNot Nothing Then parameters = statement.ParameterList
        End If

        Dim types As New List(Of String)
        If parameters IsNot Nothing Then
            For Each parameter As ParameterSyntax In parameters.Parameters
                If parameter.AsClause IsNot Nothing Then
                    types.Add(GetTypeShortName(parameter.AsClause.Type.ToString().Trim()))
                Else
                    types.Add("Object")
                End If
            Next
        End If

        If types.Count = 0 Then Return String.Empty
        Return String.Format("({0})", String.Join(", ", types))
    End Function

    ''' <summary>
    ''' "System.Collections.Generic.List(Of String)" gives "List(Of String)": dots inside the type
    ''' arguments are kept.
    ''' </summary>
    Private Shared Function GetTypeShortName(fullname As String) As String
        Dim open As Integer = fullname.IndexOf("(")
        Dim dot As Integer = If(open >= 0, fullname.LastIndexOf("."c, open), fullname.LastIndexOf("."c))
        Return fullname.Substring(dot + 1)
    End Function

    Private Shared Function IsParamNode(ByVal kind As SyntaxKind) As Boolean
        Select Case kind
            Case SyntaxKind.SubBlock, SyntaxKind.FunctionBlock, SyntaxKind.ConstructorBlock,
                 SyntaxKind.SubStatement, SyntaxKind.FunctionStatement, SyntaxKind.SubNewStatement
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Type and namespace nodes show their bare name; every other node is indented by two spaces
    ''' and methods get their parameter types. A Nothing node gives an empty string.
    ''' </summary>
    Public Shared Function GetFormattedText(ByVal node As SyntaxNode) As String
        Dim Result As String = String.Empty
        If node IsNot Nothing Then
            If IsNodeOfKind(node, TypeNodeKindsVb) OrElse node.Kind = SyntaxKind.NamespaceBlock Then
                Result = GetNodeName(node)
            Else
                Dim baseName As String = GetNodeName(node)
                Dim paramText As String = If(IsParamNode(node.Kind), GetParamText(node), String.Empty)
                Result = "  " & baseName & paramText
            End If
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Depth-first, pre-order, as RoslynCsHelper.GetNodeList: a matching node is added before its
    ''' descendants, and the search goes on inside matches.
    ''' </summary>
    Public Shared Sub GetNodeList(ByRef list As IList(Of SyntaxNode),
            root As SyntaxNode, ParamArray kinds As SyntaxKind())
        If root IsNot Nothing Then
            If IsNodeOfKind(root, kinds) Then
                list.Add(root)
            End If

            For Each item As SyntaxNode In root.ChildNodes()
                GetNodeList(list, item, kinds)
            Next
        End If
    End Sub

    Public Shared Function IsNodeOfKind(ByVal node As SyntaxNode, ParamArray kinds As SyntaxKind()) As Boolean
        If node Is Nothing Then Return False
        For Each kind As SyntaxKind In kinds
            If node.Kind = kind Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Shared Function IsNodeOfKind(ByVal node As SyntaxNode, kind As SyntaxKind) As Boolean
        Return node IsNot Nothing AndAlso node.Kind = kind
    End Function

    ''' <summary>
    ''' Returns the declared identifier of a declaration (the block or its statement) and an empty
    ''' string for any other kind. Constructors are named "New"; a field declaring several variables
    ''' gives "a , b" as in C#.
    ''' </summary>
    Public Shared Function GetNodeName(ByVal node As SyntaxNode) As String
        If node Is Nothing Then Return String.Empty

        Select Case node.Kind
            Case SyntaxKind.ClassBlock, SyntaxKind.ModuleBlock, SyntaxKind.StructureBlock, SyntaxKind.InterfaceBlock
                Return DirectCast(node, TypeBlockSyntax).BlockStatement.Identifier.Text

            Case SyntaxKind.ClassStatement, SyntaxKind.ModuleStatement, SyntaxKind.StructureStatement, SyntaxKind.InterfaceStatement
                Return DirectCast(node, TypeStatementSyntax).Identifier.Text

            Case SyntaxKind.EnumBlock
                Return DirectCast(node, EnumBlockSyntax).EnumStatement.Identifier.Text

            Case SyntaxKind.EnumStatement
                Return DirectCast(node, EnumStatementSyntax).Identifier.Text

            Case SyntaxKind.EnumMemberDeclaration
                Return DirectCast(node, EnumMemberDeclarationSyntax).Identifier.Text

            Case SyntaxKind.SubBlock, SyntaxKind.FunctionBlock
                Return DirectCast(DirectCast(node, MethodBlockSyntax).BlockStatement, MethodStatementSyntax).Identifier.Text

            Case SyntaxKind.SubStatement, SyntaxKind.FunctionStatement
                Return DirectCast(node, MethodStatementSyntax).Identifier.Text

            Case SyntaxKind.ConstructorBlock, SyntaxKind.SubNewStatement
                Return "New"

            Case SyntaxKind.DelegateSubStatement, SyntaxKind.DelegateFunctionStatement
                Return DirectCast(node, DelegateStatementSyntax).Identifier.Text

            Case SyntaxKind.DeclareSubStatement, SyntaxKind.DeclareFunctionStatement
                Return DirectCast(node, DeclareStatementSyntax).Identifier.Text

            Case SyntaxKind.PropertyBlock
                Return DirectCast(node, PropertyBlockSyntax).PropertyStatement.Identifier.Text

            Case SyntaxKind.PropertyStatement
                Return DirectCast(node, PropertyStatementSyntax).Identifier.Text

            Case SyntaxKind.EventBlock
                Return DirectCast(node, EventBlockSyntax).EventStatement.Identifier.Text

            Case SyntaxKind.EventStatement
                Return DirectCast(node, EventStatementSyntax).Identifier.Text

            Case SyntaxKind.OperatorBlock
                Return DirectCast(DirectCast(node, OperatorBlockSyntax).BlockStatement, OperatorStatementSyntax).OperatorToken.Text

            Case SyntaxKind.FieldDeclaration
                Dim names As New List(Of String)
                For Each declarator As VariableDeclaratorSyntax In DirectCast(node, FieldDeclarationSyntax).Declarators
                    For Each name As ModifiedIdentifierSyntax In declarator.Names
                        names.Add(name.Identifier.Text)
                    Next
                Next
                Return String.Join(" , ", names)

            Case SyntaxKind.Parameter
                Return DirectCast(node, ParameterSyntax).Identifier.Identifier.Text

            Case SyntaxKind.NamespaceBlock
                Return DirectCast(node, NamespaceBlockSyntax).NamespaceStatement.Name.ToString().Trim()

            Case SyntaxKind.NamespaceStatement
                Return DirectCast(node, NamespaceStatementSyntax).Name.ToString().Trim()

            Case SyntaxKind.ImportsStatement
                Dim names As New List(Of String)
                For Each clause As ImportsClauseSyntax In DirectCast(node, ImportsStatementSyntax).ImportsClauses
                    names.Add(clause.ToString().Trim())
                Next
                Return String.Join(", ", names)

            Case Else
                Return String.Empty
        End Select
    End Function
End Class
End Namespace
