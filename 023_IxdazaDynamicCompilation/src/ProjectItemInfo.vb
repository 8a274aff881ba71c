' Holds one project file entry: its path as shown in the project hierarchy, its absolute path on
' disk, the project folder, and a free-form metadata dictionary that callers fill. Both
' constructors resolve the given path against the project folder through Uri. The two-argument
' form also derives the hierarchy path as the path relative to that folder.
Imports System.Collections.Generic

Public Class ProjectItemInfo

    Private _Metadata As New Dictionary(Of String, String)
    Public ReadOnly Property Metadata As IDictionary(Of String, String)
        Get
            Return _Metadata
        End Get
    End Property

    Private _HierarchyPathInProject As String
    Public ReadOnly Property HierarchyPathInProject As String
        Get
            Return _HierarchyPathInProject
        End Get
    End Property

    Private _RealPath As String
    Public ReadOnly Property RealPath As String
        Get
            Return _RealPath
        End Get
    End Property

    Private _ProjectFolder As String
    Public ReadOnly Property ProjectFolder As String
        Get
            Return _ProjectFolder
        End Get
    End Property

    Public Sub New(hierarchyPathInProject As String, realPath As String, projectFolder As String)
        _HierarchyPathInProject = hierarchyPathInProject
        ' The folder is stored before the backslash is appended, so ProjectFolder keeps the
        ' caller's form.
        _ProjectFolder = projectFolder
        ' Without the trailing backslash, Uri drops the last folder when resolving: "C:\proj" with
        ' "a.vb" gives "C:\a.vb", while "C:\proj\" gives "C:\proj\a.vb".
        If Not projectFolder.EndsWith("\") Then projectFolder &= "\"
        _RealPath = GetAbsolutePath(projectFolder, realPath)
    End Sub

    Public Sub New(realPath As String, projectFolder As String)
        _ProjectFolder = projectFolder
        If Not projectFolder.EndsWith("\") Then projectFolder &= "\"
        _RealPath = GetAbsolutePath(projectFolder, realPath)
        ' Example: "C:\proj\src\a.vb" against "C:\proj\" gives "src\a.vb".
        _HierarchyPathInProject = GetRelativePath(RealPath, projectFolder)
    End Sub

    Public Shared Function GetRelativePath(absoluteFilePath As String, basePath As String) As String
        Dim relativePath As String = Nothing

        ' On any failure, such as a relative absoluteFilePath that Uri rejects, the result stays
        ' Nothing.
        Try
            Dim fileUri As New Uri(absoluteFilePath)
            If Not basePath.EndsWith("\") Then basePath &= "\"
            Dim referencePath = New Uri(basePath)
            relativePath = referencePath.MakeRelativeUri(fileUri).ToString()

            ' MakeRelativeUri yields forward slashes and escapes such as %20. For Windows paths
            ' they become backslashes and plain characters again.
            If basePath.Contains("\") Then
                relativePath = relativePath.Replace("/", "\")
                relativePath = Uri.UnescapeDataString(relativePath)
            End If
        Catch ex As Exception
        End Try

        Return relativePath
    End Function

    Public Shared Function GetAbsolutePath(basePath As String, relativePath As String) As String
        Try
            ' If relativePath is already absolute, the base is ignored and that path is returned.
            Dim absoluteUri As New Uri(New Uri(basePath), relativePath)
            Return absoluteUri.LocalPath
        Catch ex As Exception
            ' When either path cannot be parsed as a Uri, the base path is returned unchanged.
            Return basePath
        End Try
    End Function

End Class
