''' <summary>
''' A Windows Forms tree node carrying the editor's state for one entry: its macro project, a kind
''' from the nested enum, file prefix, macro ID, read-only flag, code file path and up to two linked
''' tab pages. Most properties just read and write their fields. The two tab-page getters drop a
''' remembered page once it has no parent, so callers get Nothing instead of a detached page.
''' </summary>
Friend Class EditorTreeNode
    Inherits TreeNode


    Private _NodeMacroProject As MacroProject
    Private _NodeType As NodeTypeEnum
    Private _FilePrefix As String
    Private _MacroID As String
    Private _IsForReadOnly As Boolean = False
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so reading CodeFileFullName before it is set
    ''' returns "".
    ''' </summary>
    Private _CodeFileFullName As String = ""
    Private _MatchingTabPage As System.Windows.Forms.TabPage = Nothing
    Private _MatchingTabPageDesigner As System.Windows.Forms.TabPage = Nothing

    Public Property NodeMacroProject() As MacroProject
        Get
            Return _NodeMacroProject
        End Get
        Set(ByVal Value As MacroProject)
            _NodeMacroProject = Value
        End Set
    End Property

    Public Property NodeType() As NodeTypeEnum
        Get
            Return _NodeType
        End Get
        Set(ByVal value As NodeTypeEnum)
            _NodeType = value
        End Set
    End Property

    Public Property FilePrefix() As String
        Get
            Return _FilePrefix
        End Get
        Set(ByVal Value As String)
            _FilePrefix = Value
        End Set
    End Property

    ' Macro ID to run code for when in Script
    Public Property MacroID() As String
        Get
            Return _MacroID
        End Get
        Set(ByVal Value As String)
            _MacroID = Value
        End Set
    End Property

    ' Determines if the node should be for read only code
    Public Property IsForReadOnly() As Boolean
        Get
            Return _IsForReadOnly
        End Get
        Set(ByVal Value As Boolean)
            _IsForReadOnly = Value
        End Set
    End Property

    ' The full file name of the module or class
    Public Property CodeFileFullName() As String
        Get
            Return _CodeFileFullName
        End Get
        Set(ByVal Value As String)
            _CodeFileFullName = Value
        End Set
    End Property

    Public Property MatchingTabPage() As System.Windows.Forms.TabPage
        Get
            'When hiding and then showing,
            'Tabs were detached from their parents
            'This caused the code to fail.
            'This is to vallidate the Tab pages before use

            If _MatchingTabPage IsNot Nothing Then
                ' A page with no Parent has been detached from its tab control. Clearing the field
                ' here means later reads also return Nothing until the setter assigns a page
                ' again.
                If _MatchingTabPage.Parent Is Nothing Then
                    _MatchingTabPage = Nothing
                End If
            End If

            Return _MatchingTabPage
        End Get
        Set(ByVal Value As System.Windows.Forms.TabPage)
            _MatchingTabPage = Value
        End Set
    End Property
    Public Property MatchingTabPageDesigner() As System.Windows.Forms.TabPage
        Get

            ' Same parent check as MatchingTabPage, but for the designer page, so each link is
            ' cleared on its own.
            If _MatchingTabPageDesigner IsNot Nothing Then
                If _MatchingTabPageDesigner.Parent Is Nothing Then
                    _MatchingTabPageDesigner = Nothing
                End If
            End If

            Return _MatchingTabPageDesigner
        End Get
        Set(ByVal Value As System.Windows.Forms.TabPage)
            _MatchingTabPageDesigner = Value
        End Set
    End Property
    ''' <summary>
    ''' Values are explicit and not sequential: 6, 9 and 10 are unused, and NODE_ESTIMATE (8) is
    ''' listed before NODE_SET_DB (7). Code that stores or compares the numbers relies on these
    ''' exact values.
    ''' </summary>
    Public Enum NodeTypeEnum
        NODE_QDV = 0
        NODE_PROJECT = 1
        NODE_MODULE = 2
        NODE_CLASS = 3
        NODE_FORM = 4
        NODE_REPORT = 5
        NODE_ESTIMATE = 8
        NODE_SET_DB = 7
        NODE_MACRO = 15
        NODE_VB_FILE = 12
        NODE_CS_FILE = 11
        NODE_VB_PROJECT = 14
        NODE_CS_PROJECT = 13
        NODE_ARTICLE_DB = 16
    End Enum
End Class
