Imports System.IO

''' <summary>
''' What Process does not tell of a running process: its command line and its parent, read from the
''' system's process table (/proc). Empty and 0 when they cannot be read.
''' </summary>
Friend Class ProcessEx

    Private ReadOnly processId As Integer

    Public Sub New(process As Process)
        If process Is Nothing Then Throw New ArgumentNullException(NameOf(process))
        processId = process.Id
    End Sub

    ''' <summary>
    ''' The program and its arguments, separated by spaces.
    ''' </summary>
    Public ReadOnly Property CommandLine As String
        Get
            Try
                Dim raw As String = File.ReadAllText(String.Format("/proc/{0}/cmdline", processId))
                Return raw.TrimEnd(ControlChars.NullChar).Replace(ControlChars.NullChar, " "c)
            Catch ex As Exception
                Return ""
            End Try
        End Get
    End Property

    Public ReadOnly Property ParentProcessId As Integer
        Get
            Try
                ' /proc/<pid>/stat: "pid (name) state ppid ..."; the name may hold spaces, so the
                ' fields are read after its closing parenthesis.
                Dim stat As String = File.ReadAllText(String.Format("/proc/{0}/stat", processId))
                Dim fields As String() = stat.Substring(stat.LastIndexOf(")"c) + 1).Trim().Split(" "c)
                Return Integer.Parse(fields(1))
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property

End Class
