''' <summary>
''' Ties processes started by the program to its life: those still running when the program ends
''' are ended with it.
''' </summary>
Friend Class ChildProcessManager

    ''' <summary>
    ''' Children added and not yet pruned. Every access is under lock, since AddProcess and the
    ''' ProcessExit handler may run on different threads.
    ''' </summary>
    Private ReadOnly processes As New List(Of Process)
    Private ReadOnly lock As New Object

    Public Sub New()
        ' The handler is never removed, so the domain keeps this manager alive until the program
        ' ends.
        AddHandler AppDomain.CurrentDomain.ProcessExit, AddressOf EndChildProcesses
    End Sub

    Public Sub AddProcess(childProcess As Process)
        If childProcess Is Nothing Then Throw New ArgumentNullException(NameOf(childProcess))
        SyncLock lock
            ' Drops children that have already ended before adding, so the list holds only
            ' processes still worth killing.
            processes.RemoveAll(Function(p) HasExited(p))
            processes.Add(childProcess)
        End SyncLock
    End Sub

    Private Sub EndChildProcesses(sender As Object, e As EventArgs)
        SyncLock lock
            For Each childProcess As Process In processes
                Try
                    ' Any failure is swallowed so that one process that cannot be killed does not
                    ' stop the others.
                    If Not childProcess.HasExited Then childProcess.Kill()
                Catch ex As Exception
                End Try
            Next
            processes.Clear()
        End SyncLock
    End Sub

    Private Shared Function HasExited(childProcess As Process) As Boolean
        Try
            Return childProcess.HasExited
        Catch ex As Exception
            Return True
        End Try
    End Function

End Class
