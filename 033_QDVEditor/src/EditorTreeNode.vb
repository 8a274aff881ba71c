Public Class EditorTreeNode
    Inherits System.Windows.Forms.TreeNode

    Public Property NodeMacroProject As MacroProject

    ''' <summary>
    ''' Each member has a fixed number that does not follow declaration order, so a new member needs
    ''' a number not already taken.
    ''' </summary>
    Enum NodeTypeEnum
        NODE_QDV = 0
        NODE_PROJECT = 1
        NODE_MODULE = 2
        NODE_CLASS = 3
        NODE_FORM = 4
        NODE_REPORT = 5
        NODE_ESTIMATE = 8
        NODE_SET_DB = 7
        NODE_MACRO = 15

        'March2018
        NODE_VB_FILE = 12
        NODE_CS_FILE = 11
        NODE_VB_PROJECT = 14
        NODE_CS_PROJECT = 13
        NODE_ARTICLE_DB = 16
    End Enum

    Public Property NodeType As NodeTypeEnum

    'Project Name
    Public Property FilePrefix As String
    Public Property MacroID As String

    Public Property IsForReadOnly As Boolean = False

    ''' <summary>
    ''' Starts as an empty string, not Nothing, until a file name is assigned.
    ''' </summary>
    Public Property CodeFileFullName As String = ""

    'Pointer vers le TabPage Matching (Pour Tous les Nodes de Type NODE_FORM, NODE_REPORT)
    Private _MatchingTabPage As TabPage = Nothing

    ''' <summary>
    ''' Reading this can clear the link itself, so check the result for Nothing on every read
    ''' instead of keeping an earlier value.
    ''' </summary>
    Public Property MatchingTabPage As TabPage
        Get
            If _MatchingTabPage IsNot Nothing AndAlso
                (_MatchingTabPage.Parent Is Nothing) Then
                ' This node has previously been added to the containing form,
                ' but the form was subsequently closed.Set the reference to Nothing
                '  to force this node to be set up again.
                _MatchingTabPage = Nothing
            End If

            Return _MatchingTabPage
        End Get
        Set(value As TabPage)
            _MatchingTabPage = value
        End Set
    End Property
    Private _MatchingTabPageDesigner As TabPage = Nothing

    ''' <summary>
    ''' This is cleared independently of MatchingTabPage, so a node may keep its editor tab while
    ''' its designer tab link is already gone.
    ''' </summary>
    Public Property MatchingTabPageDesigner As TabPage
        Get
            If _MatchingTabPageDesigner IsNot Nothing AndAlso
                (_MatchingTabPageDesigner.Parent Is Nothing) Then
                ' This node has previously been added to the containing form,
                ' but the form was subsequently closed.Set the reference to Nothing
                '  to force this node to be set up again.
                _MatchingTabPageDesigner = Nothing
            End If

            Return _MatchingTabPageDesigner
        End Get
        Set(value As TabPage)
            _MatchingTabPageDesigner = value
        End Set
    End Property
End Class
