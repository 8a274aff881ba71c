' Contract for a macro project: read-only identity, version and path data, an editable type,
' startup class and comments, bindings to the tree and list views that show macros, and operations
' to open and create macros and to add file nodes.
Imports QDVUserAPI

Friend Interface IMacroProject
    ReadOnly Property ProxyVersionNumber As Integer
    ReadOnly Property MacroVersionNumber As Integer
    ReadOnly Property QDVName As String
    ReadOnly Property MacroPath As String
    ReadOnly Property QDVFolderPath As String
    ReadOnly Property ZipFileFullName As String
    ReadOnly Property QDVFullPath As String
    Property MacroType As MacroProject.MacroTypeEnum
    ReadOnly Property MacroName As String
    ReadOnly Property MacroID As String
    ReadOnly Property DllFullName As String
    Property StartupClass As String
    Property MacroTreeView As TreeView
    Property MacroListView As ListView
    Function MakeNameSystemCompatible(Name As String) As String
    Function RemoveMacroIdPrefix(MacroID As String) As String
    ''' <summary>
    ''' Reports success as the result and the macro's language through the ByRef argument;
    ''' MacroFileName may be left at its empty default.
    ''' </summary>
    Function OpenMacro(MacroName As String, MacroID As String, ForEditing As Boolean,
                               ByRef MacroLanguage As String,
                               Optional MacroFileName As String = "") As Boolean
    ''' <summary>
    ''' Takes the ID before the name, the reverse of OpenMacro's order, so arguments must be passed
    ''' with care.
    ''' </summary>
    Function OpenMacroMini(MacroID As String, MacroName As String, ForEditing As Boolean,
                                   Item As EditorListViewItem, ForCreation As Boolean,
                                   Optional ForEvents As Boolean = False) As Boolean

    ''' <summary>
    ''' One overload builds under a tree node, the other under a list view item with an extra short
    ''' name; each returns the new item.
    ''' </summary>
    Function NewMacro(QDVNode As EditorTreeNode, _MacroName As String, MacroID As String) As EditorTreeNode
    Function NewMacro(QDVNode As EditorListViewItem, _MacroName As String, MacroID As String,
                              SmallName As String) As EditorListViewItem

    Function AddMacroFileNode(ParentNode As EditorTreeNode, CodeFullFileName As String, NodeText As String,
                                       NodeType As EditorTreeNode.NodeTypeEnum, IsReadOnly As Boolean) As EditorTreeNode
    Property MacroComments As String
    Property MacroOwner As IMacroOwner
End Interface
