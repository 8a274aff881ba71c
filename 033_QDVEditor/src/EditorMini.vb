' Declares a Windows Forms form's disposal logic and the fields that hold its controls, editor
' components and per-instance state. Dispose releases the designer component container before
' handing off to the base form, so everything registered in that container is torn down together
' with the window. Most control fields are declared Friend WithEvents, which lets event handlers
' bind to them by name and keeps that binding when a field is reassigned. The remaining private
' fields carry data with no event wiring.
Imports QdvEditorConnector
Imports QDVUserAPI
Imports QDAPI
Imports Qdv.QdvEditor

Partial Public Class EditorMini
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on an explicit Dispose. On the finalizer path, where
        ' disposing is False, other managed objects may already be finalized, so they are left
        ' alone. components stays Nothing when the designer placed nothing in a container.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs on both paths, so the window handle is released even when components
        ' is Nothing.
        MyBase.Dispose(disposing)
    End Sub


    ''' <summary>
    ''' Unlike the fields below, this ImageList is Private and not WithEvents, so no Handles clause
    ''' can bind to its events and only code inside this class can reach it.
    ''' </summary>
    Private imageList As System.Windows.Forms.ImageList
    ''' <summary>
    ''' Each Friend WithEvents field is reachable from the whole assembly. Assigning a new object to
    ''' one detaches handlers declared with Handles from the old instance and attaches them to the
    ''' new one, and assigning Nothing leaves them unattached.
    ''' </summary>
    Friend WithEvents pnlCenter As System.Windows.Forms.Panel
    Friend WithEvents ProjImageList As System.Windows.Forms.ImageList
    Friend WithEvents cmNewRequests As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmNewRequest As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Parser1 As Veldevik.Syntax.Parser
    Friend WithEvents cmMacroFile As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mmuItmDeleteFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnNewRequests As System.Windows.Forms.Button
    Friend WithEvents btnProceed As System.Windows.Forms.Button
    Friend WithEvents pnlLeft As System.Windows.Forms.Panel
    Friend WithEvents tbTabs As System.Windows.Forms.TabControl
    Friend WithEvents TabConditions As System.Windows.Forms.TabPage
    Friend WithEvents TabFields As System.Windows.Forms.TabPage
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents Splitter2 As System.Windows.Forms.Splitter
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabScope As System.Windows.Forms.TabPage
    Friend WithEvents tsClassDeclaration As Veldevik.Editor.TextSource.TextSource
    Friend WithEvents tsClassEnd As Veldevik.Editor.TextSource.TextSource
    Friend WithEvents tsMethodBody As Veldevik.Editor.TextSource.TextSource
    Friend WithEvents pnlUp As System.Windows.Forms.Panel
    Friend WithEvents progTick As ProgressBar
    Friend WithEvents EditEN As Veldevik.Editor.SyntaxEdit
    Friend WithEvents ImageList2 As ImageList
    Friend WithEvents LblScope As Label
    Friend WithEvents PnlBottomTab1 As Panel
    Friend WithEvents lstConditions As ListBox
    Friend WithEvents PnlTopTab1 As Panel
    Friend WithEvents LblConditions As Label
    Friend WithEvents Panel5 As Panel
    Friend WithEvents TabFiles As TabPage
    Friend WithEvents Panel8 As Panel
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label3 As Label
    Friend WithEvents Panel4 As Panel
    Friend WithEvents LblBlueScope As Label
    Friend WithEvents Panel9 As Panel
    Friend WithEvents Label7 As Label
    Friend WithEvents pnlEditor As Panel
    Friend WithEvents LstFiles As ListView
    Friend WithEvents ColumnHeader5 As ColumnHeader
    Friend WithEvents ColumnHeader6 As ColumnHeader
    Friend WithEvents ImlFiles As ImageList
    Friend WithEvents cmSaveRequest As ToolStripMenuItem
    Friend WithEvents cmRenameRequest As ToolStripMenuItem
    Friend WithEvents cmImportRequest As ToolStripMenuItem
    Friend WithEvents cmLoadRequest As ToolStripMenuItem
    Friend WithEvents cmDeleteRequest As ToolStripMenuItem
    Friend WithEvents btnSaveRequests As Button
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents SaveInEstimateToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SaveInFileToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ButtonRunRequest As Button
    Friend WithEvents LstFields As ListView
    Friend WithEvents ColumnHeader8 As ColumnHeader
    Friend WithEvents ColumnHeader9 As ColumnHeader
    Friend WithEvents ColumnHeader10 As ColumnHeader
    Friend WithEvents TabVariables As TabPage
    Friend WithEvents LstGlobalVariables As ListView
    Friend WithEvents ColumnHeader11 As ColumnHeader
    Friend WithEvents ColumnHeader13 As ColumnHeader
    Friend WithEvents Panel7 As Panel
    Friend WithEvents Label1 As Label
    Friend WithEvents ColumnHeader12 As ColumnHeader
    Friend WithEvents ProgressBar1 As ProgressBar
    Friend WithEvents TabEvents As TabPage
    Friend WithEvents SplitContainer2 As SplitContainer
    Friend WithEvents Panel3 As Panel
    Friend WithEvents Label4 As Label
    Friend WithEvents LstEvents As ListBox
    ''' <summary>
    ''' Besides Windows Forms, the controls here also come from the Elegant.Ui and Veldevik
    ''' libraries, so those assemblies must be referenced for this class to compile.
    ''' </summary>
    Friend WithEvents NavigationBarGroupItemsContainer1 As Elegant.Ui.NavigationBarGroupItemsContainer
    Friend WithEvents NavigationBarItem1 As Elegant.Ui.NavigationBarItem
    Friend WithEvents NavigationBarItem2 As Elegant.Ui.NavigationBarItem
    Friend WithEvents Timer1 As Timer
    Friend WithEvents TabMacros As TabPage
    Friend WithEvents LstMacros As ListView
    Friend WithEvents ColumnHeader15 As ColumnHeader
    Friend WithEvents ColumnHeader18 As ColumnHeader
    Friend WithEvents TabVerbs As TabPage
    Friend WithEvents LstVerbs As ListBox
    Friend WithEvents Panel6 As Panel
    Friend WithEvents LblVerbs As Label
    Friend WithEvents SplitContainer3 As SplitContainer
    Friend WithEvents BtnExport As Button
    Friend WithEvents btnImport As Button
    Friend WithEvents btnOpen As Button
    Friend WithEvents ButtonStopRequest As Button
    Friend WithEvents RequestOrEventNameLbl As Label

    ''' <summary>
    ''' Private and not WithEvents, so no Handles clause can bind to this parser's events. It holds
    ''' Nothing until code assigns it.
    ''' </summary>
    Private methodParser As CodeAnalysis.MiniMacroParser

    ''' <summary>
    ''' Keyed by String. The field is Nothing until a dictionary is constructed and assigned, so any
    ''' lookup made before then throws NullReferenceException.
    ''' </summary>
    Private _GlobalVariables As Dictionary(Of String, QDVUserAPI.GlobalVariableInfo)

    ''' <summary>
    ''' A Const is fixed at compile time, so every use in the class sees the same string and it
    ''' cannot be changed at run time.
    ''' </summary>
    Private Const sPartialMethodName = "EntryMethod"

    ''' <summary>
    ''' Starts as Nothing until assigned, so String instance methods called on it before then throw
    ''' NullReferenceException.
    ''' </summary>
    Private _SmallName As String


    ''' <summary>
    ''' These private reference fields hold Nothing when the form is constructed and keep that value
    ''' until code assigns them. Being neither WithEvents nor Friend, none of them takes part in
    ''' event wiring or is visible outside the class.
    ''' </summary>
    Private globalEditOptions As Veldevik.Editor.Dialogs.SyntaxSettings
    Private references As Veldevik.Syntax.SyntaxNodes
    Private _MacroProject As MacroProject
    Private _MacroName As String
    Private _MacroID As String

End Class
