' Exposes a UTF-8 .restext file as an IResourceReader that yields one name/value entry per
' "name=value" line. The file is read lazily: each MoveNext of the nested enumerator reads lines
' from the shared StreamReader until it finds one that parses. GetEnumerator returns the same
' enumerator every time, so entries can be walked only once, and a second loop continues from
' where the stream stands. Close and Dispose close the stream the enumerator reads from.
Imports System.Collections
Imports System.IO
Imports System.Resources

Friend Class RestextResourceReader
    Implements IResourceReader

    Dim enumerator As RestextEnumerator
    Dim restextStreamReader As StreamReader

    Public Sub New(restextFile As String)
        restextStreamReader = New StreamReader(restextFile, System.Text.Encoding.UTF8)
        enumerator = New RestextEnumerator(restextStreamReader)
    End Sub

    Public Sub Close() Implements IResourceReader.Close
        Dispose()
    End Sub

    Public Function GetEnumerator() As IDictionaryEnumerator Implements IResourceReader.GetEnumerator
        Return enumerator
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Me.GetEnumerator()
    End Function

#Region "IDisposable Support"
    ''' <summary>
    ''' Makes Dispose idempotent, so the stream is closed only once however often Close or Dispose
    ''' is called.
    ''' </summary>
    Private disposedValue As Boolean  ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If restextStreamReader IsNot Nothing Then restextStreamReader.Close()
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Private Class RestextEnumerator
        Implements IDictionaryEnumerator

        Dim reader As StreamReader
        Dim currentEntry As DictionaryEntry

        Public Sub New(reader As StreamReader)
            Me.reader = reader
            ' A Nothing key marks "no current entry", so Entry throws until MoveNext has returned
            ' True.
            currentEntry.Key = Nothing
        End Sub

        Private Function ParseEntry(line As String) As DictionaryEntry
            Dim emptyEntry As New DictionaryEntry()
            emptyEntry.Key = Nothing

            ' Only leading whitespace is removed. A line indented before "#" is still a comment,
            ' and trailing spaces stay in the value.
            line = line.TrimStart()
            If line.StartsWith("#") Then Return emptyEntry
            ' Lines without "=" give an empty entry, which MoveNext skips.
            Dim equalsSignIndex As Integer = line.IndexOf("="c)
            If equalsSignIndex < 0 Then Return emptyEntry

            ' The split is at the first "=" only, and neither side is trimmed. "Greeting =
            ' Hi=there" gives key "Greeting " and value " Hi=there". A line starting with "="
            ' gives an empty-string key, which still counts as an entry.
            emptyEntry.Key = line.Substring(0, equalsSignIndex)
            emptyEntry.Value = line.Substring(equalsSignIndex + 1)
            Return emptyEntry
        End Function

        Public ReadOnly Property Entry As DictionaryEntry Implements IDictionaryEnumerator.Entry
            Get
                If currentEntry.Key Is Nothing Then Throw New InvalidOperationException()
                Return currentEntry
            End Get
        End Property

        Public ReadOnly Property Key As Object Implements IDictionaryEnumerator.Key
            Get
                Return Entry.Key
            End Get
        End Property

        Public ReadOnly Property Value As Object Implements IDictionaryEnumerator.Value
            Get
                Return Entry.Value
            End Get
        End Property

        Public ReadOnly Property Current As Object Implements IEnumerator.Current
            Get
                Return Entry
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            ' Comment and non-entry lines are consumed silently. At end of stream, False is
            ' returned and the last entry stays current.
            Do While Not reader.EndOfStream
                Dim line As String = reader.ReadLine()
                Dim parsedEntry As DictionaryEntry = ParseEntry(line)
                If parsedEntry.Key IsNot Nothing Then
                    currentEntry = parsedEntry
                    Return True
                End If
            Loop
            Return False
        End Function

        Private Sub Reset() Implements IEnumerator.Reset
        End Sub
    End Class

End Class
