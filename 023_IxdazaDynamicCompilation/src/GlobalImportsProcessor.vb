' Finds the project file inside a macro's temporary source folder and reads the namespace imports
' declared in it. CreateForMacro returns Nothing when the folder is null or doesn't exist.
' Otherwise it records the first .vbproj found anywhere below the folder, or failing that the
' first .csproj. ImportedNamespaces reads that file's Import items through the MSBuild
' construction API on first access. It then keeps the result, and gives an empty list when no
' project file was found.
Imports System.Collections.Generic
Imports System.Linq
Imports Microsoft.Build.Evaluation
Imports Microsoft.Build.Construction
Imports System.IO

Friend Class GlobalImportsProcessor
    ''' <summary>
    ''' Nothing means the project has not been read yet. After the first read the list is reused, so
    ''' later edits to the project file are not picked up.
    ''' </summary>
    Dim _ImportedNamespaces As IEnumerable(Of String) = Nothing
    Public ReadOnly Property ImportedNamespaces As IEnumerable(Of String)
        Get
            If _ImportedNamespaces Is Nothing Then _ImportedNamespaces = GetImportedNamespaces()
            Return _ImportedNamespaces
        End Get
    End Property

    Dim _MacroId As String
    Public ReadOnly Property MacroId As String
        Get
            Return _MacroId
        End Get
    End Property

    Dim _MacroTmpFolder As String
    Public ReadOnly Property MacroTmpFolder As String
        Get
            Return _MacroTmpFolder
        End Get
    End Property

    Dim _VsProjectFile As String
    Public ReadOnly Property VsProjectFile As String
        Get
            Return _VsProjectFile
        End Get
    End Property

    Private Sub New()
    End Sub

    Public Shared Function CreateForMacro(macroID As String, srcMacroTmpFolder As String) As GlobalImportsProcessor
        Dim p As New GlobalImportsProcessor
        p._MacroId = macroID
        If srcMacroTmpFolder Is Nothing OrElse Not Directory.Exists(srcMacroTmpFolder) Then Return Nothing
        p._MacroTmpFolder = srcMacroTmpFolder
        p.InitializeFromTmpFolder()
        Return p
    End Function

    Private Sub InitializeFromTmpFolder()
        _VsProjectFile = Nothing
        ' A .csproj is looked for only when no .vbproj exists, so a folder holding both yields the
        ' VB project. Of several matches, the first one returned is used.
        Dim files As String() = Directory.GetFiles(MacroTmpFolder, "*.vbproj", SearchOption.AllDirectories)
        If files.Length = 0 Then
            files = Directory.GetFiles(MacroTmpFolder, "*.csproj", SearchOption.AllDirectories)
        End If
        If files.Length > 0 Then _VsProjectFile = files(0)
    End Sub

    Private Function GetImportedNamespaces() As IEnumerable(Of String)
        Dim list As New List(Of String)
        If VsProjectFile Is Nothing Then Return list

        Dim p As New ProjectCollection
        ' The raw project XML is opened without evaluation, so every Import item is listed
        ' whatever its condition. For example, <Import Include="System.Linq" /> adds
        ' "System.Linq".
        For Each importItem As ProjectItemElement In ProjectRootElement.Open(VsProjectFile, p).Items.Where(Function(item) item.ItemType = "Import")
            list.Add(importItem.Include)
        Next
        Return list
    End Function

End Class
