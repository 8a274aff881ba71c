Imports System.IO

''' <summary>
''' The recently used pivot templates, most recent first, kept in a file of the user folder
''' (RecentPivotTemplates.dat): one full template path per line.
''' </summary>
Public Class clRecentTemplates
    Private _ProfileFiles As New List(Of String)
    Private FileNameDat As String

    Public ReadOnly Property ProfileFiles As List(Of String)
        Get
            ' A copy is returned, so callers cannot change the stored list without a save.
            Return New List(Of String)(_ProfileFiles)
        End Get
    End Property

    Public Sub New(FileName As String)
        FileNameDat = FileName
        If FileNameDat <> "" AndAlso File.Exists(FileNameDat) Then
            For Each line As String In File.ReadAllLines(FileNameDat)
                If line.Trim <> "" AndAlso Not _ProfileFiles.Contains(line.Trim) Then _ProfileFiles.Add(line.Trim)
            Next
        End If
    End Sub

    Sub SaveRecentTemplates()
        If FileNameDat = "" Then Exit Sub
        File.WriteAllLines(FileNameDat, _ProfileFiles)
    End Sub

    ''' <summary>
    ''' The template goes first in the list, which keeps at most 25 entries.
    ''' </summary>
    Sub ProfileUsed(FileName As String)
        If _ProfileFiles.Contains(FileName) Then _ProfileFiles.Remove(FileName)
        _ProfileFiles.Insert(0, FileName)
        Do While _ProfileFiles.Count > 25
            _ProfileFiles.RemoveAt(25)
        Loop
        SaveRecentTemplates()
    End Sub
End Class
