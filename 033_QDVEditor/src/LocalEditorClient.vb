' Wraps one Editor form behind the IEditor interface. The constructor creates the form, and each
' open or close call is passed on to it unless the form has already been disposed. OpenNewMacro
' and CloseAllMacrosInMacroOwner call the same form methods as OpenMacro and CloseMacro, passing
' empty strings for name and ID.
#Region "QDV Editor: LocalEditorClient short Editor"

Imports Ixdaza.EditorConnector
Imports QDVUserAPI

Friend Class LocalEditorClient
    Implements IEditor
    Private ReadOnly editorForm As Editor = Nothing


    ''' <summary>
    ''' Closed means the form is disposed. Once that is true, each method below returns without
    ''' touching the form.
    ''' </summary>
    Public ReadOnly Property IsClosed As Boolean Implements IEditor.IsClosed
        Get
            Return editorForm.IsDisposed
        End Get
    End Property

    Public Sub New(ByVal qdvEnvironment As IQdvEnvironment)
        editorForm = New Editor(qdvEnvironment)
    End Sub
    Public Sub OpenMacro(macroOwner As QDVUserAPI.IMacroOwner, macroName As String, macroID As String) Implements IEditor.OpenMacro
        If IsClosed Then
            Return
        End If

        editorForm.OpenMacroFromMacroOwner(macroOwner, macroName, macroID)
    End Sub

    Public Sub OpenNewMacro(macroOwner As QDVUserAPI.IMacroOwner) Implements IEditor.OpenNewMacro
        If IsClosed Then
            Return
        End If

        editorForm.OpenMacroFromMacroOwner(macroOwner, "", "")
    End Sub

    Public Sub CloseMacro(macroOwner As QDVUserAPI.IMacroOwner, macroID As String) Implements IEditor.CloseMacro
        If IsClosed Then
            Return
        End If

        editorForm.CloseMacroBelongingToMacroOwner(macroOwner, macroID)
    End Sub

    Public Sub CloseAllMacrosInMacroOwner(macroOwner As QDVUserAPI.IMacroOwner) Implements IEditor.CloseAllMacrosInMacroOwner
        If IsClosed Then
            Return
        End If

        editorForm.CloseMacroBelongingToMacroOwner(macroOwner, "")
    End Sub

    Public Sub Close() Implements IEditor.Close
        If IsClosed Then
            Return
        End If

        editorForm.Close()
    End Sub
End Class
#End Region
