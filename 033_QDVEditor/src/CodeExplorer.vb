' Shows the C# or Visual Basic declarations of a Roslyn document as a tree, giving each node an
' icon chosen by its declaration kind and accessibility. UpdateExplorer obtains a semantic model
' and syntax tree and passes the root to BuildSyntaxTree. BuildSyntaxTree records the current
' tree's expanded, selected and top node paths, rebuilds every node through BuildNode, and then
' restores that view state by matching full paths. Each node keeps its analysis context in Tag, so
' a double-click can publish the chosen SyntaxNode through SelectedCodeElement and re-raise
' DoubleClick for the hosting form.
Imports Microsoft.CodeAnalysis
Imports Microsoft.CodeAnalysis.CSharp
Imports Microsoft.CodeAnalysis.CSharp.Syntax
Imports Microsoft.CodeAnalysis.Diagnostics
Imports QDV_Editor.CodeAnalysis
Partial Friend Class CodeExplorer
    Inherits UserControl

    ''' <summary>
    ''' Icon indices come mostly in runs of five: the base kind, then its Internal, Private,
    ''' Protected and Sealed variants. Adding the 0–3 offset from GetImageIndexScopeOffset to a base
    ''' value picks the variant; for example, Method 42 plus the Private offset 2 gives 44,
    ''' MethodPrivate.
    ''' </summary>
    Friend Enum MemberImageIndex
        None = 0
        [Class] = 1
        ClassInternal = 2
        ClassPrivate = 3
        ClassProtected = 4
        ClassSealed = 5
        [Constant] = 6
        Constantnternal = 7
        ConstantPrivate = 8
        ConstantProtected = 9
        ConstantSealed = 10
        [Delegate] = 11
        DelegateInternal = 12
        DelegatePrivate = 13
        DelegateProtected = 14
        DelegateSealed = 15
        [Enum] = 16
        EnumInternal = 17
        EnumPrivate = 18
        EnumProtected = 19
        EnumSealed = 20
        EnumItem = 21
        EnumItemInternal = 22
        EnumItemPrivate = 23
        EnumItemProtected = 24
        EnumItemSealed = 25
        [Event] = 26
        EventInternal = 27
        EventPrivate = 28
        EventProtected = 29
        EventSealed = 30
        Field = 31
        FieldInternal = 32
        FieldPrivate = 33
        FieldProtected = 34
        FieldSealed = 35
        [Interface] = 36
        InterfaceInternal = 37
        InterfacePrivate = 38
        InterfaceProtected = 39
        InterfaceSealed = 40
        MethodExtension = 41
        Method = 42
        MethodInternal = 43
        MethodPrivate = 44
        MethodProtected = 45
        MethodSealed = 46
        [Namespace] = 47
        NamespaceInternal = 48
        NamespacePrivate = 49
        NamespaceProtected = 50
        NamespaceSealed = 51
        [Property] = 52
        PropertyInternal = 53
        PropertyPrivate = 54
        PropertyProtected = 55
        PropertySealed = 56
        Struct = 57
        StructInternal = 58
        StructPrivate = 59
        StructProtected = 60
        StructSealed = 61
        Keyword = 62
        Snippet = 63
    End Enum


    ''' <summary>
    ''' Set only by tvSyntax_DoubleClick, so it stays Nothing until the user double-clicks a node
    ''' that carries an analysis context.
    ''' </summary>
    Private _SelectedCodeElement As SyntaxNode

    Private explorerTree As TreeView

    Public ReadOnly Property SelectedCodeElement As SyntaxNode
        Get
            Return _SelectedCodeElement
        End Get
    End Property

    Private Shared _DefaultImageList As ImageList = Nothing

    ''' <summary>
    ''' Built on first access by constructing a throwaway CodeExplorer and taking its designer image
    ''' list, so later callers share that one ImageList without needing a live explorer.
    ''' </summary>
    Public Shared ReadOnly Property DefaultImages As ImageList
        Get
            If _DefaultImageList Is Nothing Then
                _DefaultImageList = New CodeExplorer().imageList

            End If

            Return _DefaultImageList
        End Get
    End Property

#Region "Private"

    ''' <summary>
    ''' Both hold TreeNode.FullPath strings written by BeforeRefresh and read by AfterRefresh; an
    ''' empty string means there was no selected or top node.
    ''' </summary>
    Private selectedNode As String = String.Empty
    Private topNode As String = String.Empty

    Public Sub New()

        Me.InitializeComponent()
        explorerTree = tvSyntax
    End Sub

    Public Sub Clear()
        tvSyntax.Nodes.Clear()
    End Sub

    ''' <summary>
    ''' Descends only into expanded nodes, so an expanded child under a collapsed parent is not
    ''' recorded and will come back collapsed.
    ''' </summary>
    Private Sub BeforeRefresh(ByVal list As ArrayList, ByVal nodes As TreeNodeCollection)
        For Each node As TreeNode In nodes
            If node.IsExpanded Then
                list.Add(node.FullPath)
                Me.BeforeRefresh(list, node.Nodes)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Must run before the nodes are cleared, because the top node, the selection and the expansion
    ''' state are all lost once the tree is emptied.
    ''' </summary>
    Private Sub BeforeRefresh(ByVal list As ArrayList)
        If explorerTree.TopNode IsNot Nothing Then
            topNode = explorerTree.TopNode.FullPath
        Else
            topNode = String.Empty
        End If

        If explorerTree.SelectedNode IsNot Nothing Then
            selectedNode = explorerTree.SelectedNode.FullPath
        Else
            selectedNode = String.Empty
        End If

        list.Clear()
        BeforeRefresh(list, explorerTree.Nodes)
    End Sub

    ''' <summary>
    ''' selNode and tNode are passed ByRef and set only while still Nothing, so in a pre-order walk
    ''' the first node whose path matches wins and later duplicate paths are ignored.
    ''' </summary>
    Private Sub AfterRefresh(ByVal list As ArrayList, ByVal nodes As TreeNodeCollection, _
                             ByRef selNode As TreeNode, ByRef tNode As TreeNode)
        For Each node As TreeNode In nodes
            Dim path As String = node.FullPath

            If selNode Is Nothing AndAlso path = selectedNode Then
                selNode = node
            End If

            If tNode Is Nothing AndAlso path = topNode Then
                tNode = node
            End If

            ' Only nodes that have children and whose path was recorded are expanded; the
            ' recursion below still visits every child, expanded or not.
            If node.Nodes.Count > 0 AndAlso list.IndexOf(path) >= 0 Then
                node.Expand()
            End If
            Me.AfterRefresh(list, node.Nodes, selNode, tNode)
        Next
    End Sub

    Private Sub AfterRefresh(ByVal list As ArrayList)
        ' This local TreeNode hides the topNode field of the same name, which holds the recorded
        ' path string compared inside the recursive overload.
        Dim topNode As TreeNode = Nothing
        Dim selNode As TreeNode = Nothing

        AfterRefresh(list, explorerTree.Nodes, selNode, topNode)

        If selNode IsNot Nothing Then
            explorerTree.SelectedNode = selNode
        End If

        If topNode IsNot Nothing Then
            topNode.EnsureVisible()
        End If
    End Sub

    ''' <summary>
    ''' A known symbol supplies its declared accessibility. Without one, a namespace gets offset 0
    ''' and every other kind is treated as Private, offset 2.
    ''' </summary>
    Public Shared Function GetImageIndexScopeOffset(ByVal symbol As ISymbol, ByVal baseImageIndex As Integer) As Integer
        If symbol IsNot Nothing Then
            Return GetImageIndexScopeOffset(symbol.DeclaredAccessibility)
        ElseIf baseImageIndex = MemberImageIndex.[Namespace] Then
            Return GetImageIndexScopeOffset(Accessibility.NotApplicable)
        Else
            Return GetImageIndexScopeOffset(Accessibility.Private)
        End If
    End Function

    ''' <summary>
    ''' Returns 0 for public or unknown, 1 for any internal form, 2 for private and 3 for protected;
    ''' the Sealed slot at offset 4 is never returned. Example: Protected on Property 52 gives 55,
    ''' PropertyProtected.
    ''' </summary>
    Public Shared Function GetImageIndexScopeOffset(ByVal accessibility As Accessibility) As Integer
        Select Case accessibility
            Case Accessibility.Private
                Return 2
            Case Accessibility.ProtectedAndInternal, Accessibility.Internal, _
                 Accessibility.ProtectedOrInternal
                Return 1
            Case Accessibility.Protected
                Return 3
            Case Accessibility.Public
                Return 0
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Returns a base icon index for declaration kinds and -1 for everything else. C# is matched on
    ''' *Declaration kinds and Visual Basic on *Block kinds, except Visual Basic delegates, which
    ''' are statements. Constructors and C# destructors reuse the Method icon.
    ''' </summary>
    Public Shared Function GetNodeImageIndex(ByVal node As SyntaxNode) As Integer
        If RoslynHelper.IsCsharp(node) Then
            Select Case CType(node.RawKind, CSharp.SyntaxKind)
                Case CSharp.SyntaxKind.ClassDeclaration
                    Return MemberImageIndex.[Class]
                Case CSharp.SyntaxKind.ConstructorDeclaration
                    Return MemberImageIndex.Method
                Case CSharp.SyntaxKind.DelegateDeclaration
                    Return MemberImageIndex.[Delegate]
                Case CSharp.SyntaxKind.DestructorDeclaration
                    Return MemberImageIndex.Method
                Case CSharp.SyntaxKind.EnumDeclaration
                    Return MemberImageIndex.[Enum]
                Case CSharp.SyntaxKind.EventDeclaration
                    Return MemberImageIndex.[Event]
                Case CSharp.SyntaxKind.FieldDeclaration
                    Return MemberImageIndex.Field
                Case CSharp.SyntaxKind.IndexerDeclaration
                    Return MemberImageIndex.[Property]
                Case CSharp.SyntaxKind.InterfaceDeclaration
                    Return MemberImageIndex.[Interface]
                Case CSharp.SyntaxKind.MethodDeclaration
                    Return MemberImageIndex.Method
                Case CSharp.SyntaxKind.NamespaceDeclaration
                    Return MemberImageIndex.[Namespace]
                Case CSharp.SyntaxKind.PropertyDeclaration
                    Return MemberImageIndex.[Property]
                Case CSharp.SyntaxKind.StructDeclaration
                    Return MemberImageIndex.Struct
                Case Else
                    Return -1
            End Select
        Else
            Select Case CType(node.RawKind, VisualBasic.SyntaxKind)
                Case VisualBasic.SyntaxKind.ClassBlock
                    Return MemberImageIndex.[Class]
                Case VisualBasic.SyntaxKind.ConstructorBlock
                    Return MemberImageIndex.Method
                Case VisualBasic.SyntaxKind.DelegateSubStatement, VisualBasic.SyntaxKind.DelegateFunctionStatement
                    Return MemberImageIndex.[Delegate]
                Case VisualBasic.SyntaxKind.EnumBlock
                    Return MemberImageIndex.[Enum]
                Case VisualBasic.SyntaxKind.EventBlock
                    Return MemberImageIndex.[Event]
                Case VisualBasic.SyntaxKind.FieldDeclaration
                    Return MemberImageIndex.Field
                Case VisualBasic.SyntaxKind.InterfaceBlock
                    Return MemberImageIndex.[Interface]
                Case VisualBasic.SyntaxKind.SubBlock, VisualBasic.SyntaxKind.FunctionBlock
                    Return MemberImageIndex.Method
                Case VisualBasic.SyntaxKind.NamespaceBlock
                    Return MemberImageIndex.[Namespace]
                Case VisualBasic.SyntaxKind.PropertyBlock
                    Return MemberImageIndex.[Property]
                Case VisualBasic.SyntaxKind.StructureBlock
                    Return MemberImageIndex.Struct
                Case Else
                    Return -1
            End Select
        End If
    End Function

    ''' <summary>
    ''' A tree node is created only when the syntax kind has an icon. Children of an unrecognised
    ''' node, such as the compilation unit root, are added to the same collection, which flattens
    ''' them one level up.
    ''' </summary>
    Private Sub BuildNode(ByVal nodes As TreeNodeCollection, ByVal snode As SyntaxNodeAnalysisContext)
        Dim text As String
        Dim node As TreeNode = Nothing
        Dim imageIndex As Integer = GetNodeImageIndex(snode.Node)

        If imageIndex > -1 Then

            If RoslynHelper.IsCsharp(snode.Node) Then
                text = RoslynCsHelper.GetFormattedText(snode.Node)
            Else
                text = RoslynVbHelper.GetFormattedText(snode.Node)
            End If

            node = nodes.Add(text)
            node.Text = text
            Dim symbol As ISymbol = snode.SemanticModel.GetDeclaredSymbol(snode.Node)
            If symbol Is Nothing AndAlso imageIndex = MemberImageIndex.Field Then
                ' A field declaration has no symbol of its own, so its first declared variable is used.
                Dim declarator As SyntaxNode = snode.Node.DescendantNodes().FirstOrDefault( _
                    Function(n) TypeOf n Is VariableDeclaratorSyntax OrElse TypeOf n Is VisualBasic.Syntax.ModifiedIdentifierSyntax)
                If declarator IsNot Nothing Then symbol = snode.SemanticModel.GetDeclaredSymbol(declarator)
            End If
            ' If the field lookup above still finds no symbol, the fallback offset makes the field
            ' show as private: 31 + 2 = 33, FieldPrivate.
            imageIndex += GetImageIndexScopeOffset(symbol, imageIndex)

            node.ImageIndex = imageIndex
            node.SelectedImageIndex = imageIndex
            ' The analysis context is kept in Tag so that a double-click can recover the exact
            ' SyntaxNode this tree node was built from.
            node.Tag = snode
        End If

        ' Every child syntax node is walked, including statements and expressions inside method
        ' bodies, because a declaration can sit at any depth.
        For Each syntexNode As SyntaxNode In snode.Node.ChildNodes
            Dim snodeChild As SyntaxNodeAnalysisContext = RoslynHelper.CreateAnalysisContext(syntexNode, snode.SemanticModel)
            If node IsNot Nothing Then
                Me.BuildNode(node.Nodes, snodeChild)
            Else
                Me.BuildNode(nodes, snodeChild)
            End If
        Next
    End Sub

    ''' <summary>
    ''' BeginUpdate and EndUpdate suppress repainting during the rebuild. The Finally block restores
    ''' the view state and ends the update even if building throws. The state helpers act on
    ''' explorerTree, which is the same control as treeView when this is called from UpdateExplorer.
    ''' </summary>
    Private Sub BuildSyntaxTree(ByVal treeRoot As SyntaxNodeAnalysisContext, ByVal treeView As TreeView)
        Dim list As ArrayList = New ArrayList
        treeView.BeginUpdate()
        Me.BeforeRefresh(list)

        Try
            treeView.Nodes.Clear()
            If treeRoot.Node IsNot Nothing Then
                Me.BuildNode(treeView.Nodes, treeRoot)
            End If
        Finally
            Me.AfterRefresh(list)
            treeView.EndUpdate()
        End Try
    End Sub

#End Region


    ''' <summary>
    ''' A Nothing document, or a failed model and tree lookup, leaves the current tree unchanged
    ''' rather than clearing it.
    ''' </summary>
    Public Sub UpdateExplorer(ByVal document As Document)
        If document IsNot Nothing Then
            Dim semanticModel As SemanticModel = Nothing
            Dim tree As SyntaxTree = Nothing
            If RoslynHelper.GetModelAndTree(document, semanticModel, tree) Then
                Dim root As SyntaxNode = tree.GetRoot()
                Me.BuildSyntaxTree(RoslynHelper.CreateAnalysisContext(root, semanticModel), explorerTree)
            End If

        End If

    End Sub

    Private Sub tvSyntax_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles tvSyntax.DoubleClick
        Try
            Dim node As TreeNode = tvSyntax.SelectedNode
            ' Only nodes created by BuildNode carry a SyntaxNodeAnalysisContext in Tag, so a
            ' double-click on empty space or on an untagged node does nothing.
            If (node IsNot Nothing) AndAlso TypeOf (node.Tag) Is SyntaxNodeAnalysisContext Then
                _SelectedCodeElement = CType(node.Tag, SyntaxNodeAnalysisContext).Node
                ' Raising the control's own DoubleClick lets the host react after
                ' SelectedCodeElement has been updated; any exception from that handler is caught
                ' and discarded here.
                Me.OnDoubleClick(e)
            End If
        Catch ex As Exception

        End Try
    End Sub


End Class
