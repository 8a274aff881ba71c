''' <summary>
''' What every connector shares: the editor connected to it (IEditorServer), whether that editor is
''' still open, the API of the program and a Guid naming this connector. A connector lives as long
''' as the program (it is never collected by the remoting lease).
''' </summary>
Public MustInherit Class EditorConnectorBase
    Inherits MarshalByRefObject
    Implements IEditorConnector, IEditorServer

    Protected ReadOnly QdvApi As QDAPI.Common

    Private ReadOnly _Guid As String = System.Guid.NewGuid().ToString("N")
    ''' <summary>
    ''' Names the channel and port of this connector.
    ''' </summary>
    Public ReadOnly Property Guid As String
        Get
            Return _Guid
        End Get
    End Property

    Private _Editor As IEditor = Nothing
    ''' <summary>
    ''' The connected editor; Nothing until one connects.
    ''' </summary>
    Protected ReadOnly Property Editor As IEditor
        Get
            Return _Editor
        End Get
    End Property

    Protected Sub New(qdvApi As QDAPI.Common)
        Me.QdvApi = qdvApi
    End Sub

    Public ReadOnly Property IsEditorConnected As Boolean Implements IEditorConnector.IsEditorConnected
        Get
            Return _Editor IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property IsEditorOpened As Boolean Implements IEditorConnector.IsEditorOpened
        Get
            Dim connectedEditor As IEditor = _Editor
            If connectedEditor Is Nothing Then Return False
            Try
                Return Not connectedEditor.IsClosed
            Catch ex As Runtime.Remoting.RemotingException
                ' The editor's process is gone.
                Return False
            Catch ex As Net.Sockets.SocketException
                Return False
            Catch ex As IO.IOException
                Return False
            End Try
        End Get
    End Property

    Public Overridable Sub ConnectEditor(editor As IEditor) Implements IEditorServer.ConnectEditor
        _Editor = editor
    End Sub

    Public Overridable Sub DisconnectEditor() Implements IEditorServer.DisconnectEditor
        _Editor = Nothing
    End Sub

    Public MustOverride ReadOnly Property QdvEnvironment As IQdvEnvironment Implements IEditorConnector.QdvEnvironment
    Public MustOverride ReadOnly Property Url As String Implements IEditorConnector.Url
    Public MustOverride Sub OpenMacro(macroOwner As QDVUserAPI.IMacroOwner, macroName As String, macroID As String) Implements IEditorConnector.OpenMacro
    Public MustOverride Sub OpenNewMacro(macroOwner As QDVUserAPI.IMacroOwner) Implements IEditorConnector.OpenNewMacro
    Public MustOverride Sub CloseMacro(macroOwner As QDVUserAPI.IMacroOwner, macroID As String) Implements IEditorConnector.CloseMacro
    Public MustOverride Sub CloseAllMacrosInMacroOwner(macroOwner As QDVUserAPI.IMacroOwner) Implements IEditorConnector.CloseAllMacrosInMacroOwner
    Public MustOverride Sub CloseEditor() Implements IEditorConnector.CloseEditor

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

End Class
