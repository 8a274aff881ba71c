' Factory that returns a new LocalEditorClient, and so a new editor form, on each CreateEditor
' call. Every client gets the environment passed to this constructor.
#Region "QDV Editor: LocalEditorProvider"
Imports Ixdaza.EditorConnector


Public Class LocalEditorProvider
    Implements IEditorProvider
    Private ReadOnly qdvEnvironment As IQdvEnvironment

    Public Sub New(qdvEnvironment As IQdvEnvironment)
        MyBase.New()
        Me.qdvEnvironment = qdvEnvironment
    End Sub

    Public Function CreateEditor() As IEditor Implements IEditorProvider.CreateEditor
        Return New LocalEditorClient(qdvEnvironment)
    End Function


End Class
#End Region
