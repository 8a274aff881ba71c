''' <summary>
''' A list item of the mini-macro editor: one request (mini macro) or the events macro of a macro
''' owner, as EditorTreeNode is one node of the macro editor's project tree.
''' </summary>
Public Class EditorListViewItem
    Inherits System.Windows.Forms.ListViewItem

    Public Property NodeMacroProject As MacroProject

    ''' <summary>
    ''' The same numbers as EditorTreeNode.NodeTypeEnum; the value doubles as the image index.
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
        NODE_VB_FILE = 12
        NODE_CS_FILE = 11
        NODE_VB_PROJECT = 14
        NODE_CS_PROJECT = 13
        NODE_ARTICLE_DB = 16
    End Enum

    Public Property NodeType As NodeTypeEnum

    ''' <summary>
    ''' The macro ID followed by a dot, prefix of the macro's file names; empty until the macro is
    ''' created or opened.
    ''' </summary>
    Public Property FilePrefix As String = ""

    Public Property MacroID As String

    Public Property IsForReadOnly As Boolean = False

    ''' <summary>
    ''' The code file opened for this item; empty until one is assigned.
    ''' </summary>
    Public Property CodeFileFullName As String = ""

    ''' <summary>
    ''' "VB.NET" or "C#": mini macros are written in VB.
    ''' </summary>
    Public Property MacroLanguage As String = "VB.NET"

End Class
