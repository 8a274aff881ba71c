' Contract for the debugging editor window: it exposes the host environment, the tab control of
' open editors, the active project and editor, and one property per debug tool window, and
' ActiveDebugWindowChanged signals changes to ActiveDebugWindow.
Imports Veldevik.Scripter.Debugger.UI
Imports QDV_Editor.Editor
Imports Ixdaza.EditorConnector

Friend Interface IDebugEditor
    Event ActiveDebugWindowChanged As EventHandler

    ReadOnly Property QdvEnvironment As IQdvEnvironment
    ReadOnly Property OpenedEditors As TabControl
    ReadOnly Property Form As Form

    ReadOnly Property ActiveMacroProject As MacroProject

    ReadOnly Property ActiveSyntaxEdit As IDebugEdit
    Property ActiveDebugWindow As DebugWindowKind
    ReadOnly Property CallstackWindow As CallStack
    ReadOnly Property WatchesWindow As Watches
    ReadOnly Property BreakpointsWindow As Breakpoints
    ReadOnly Property LocalsWindow As Locals
    ReadOnly Property ThreadsWindow As Threads
    ReadOnly Property OutputWindow As Output

    Function GetEditedFileInfo(tabPage As TabPage) As EditedFileInfo

    Sub UpdateDebugButtons()
    ''' <summary>
    ''' Maps a file name to the debug editor for that file.
    ''' </summary>
    Function OpenOrShowFile(filename As String) As IDebugEdit

End Interface
