' Tracks nested long-running operations and mirrors the topmost one to a waiting handler, a status
' label and the main form's cursor. StartProcess saves the live progress of the current top entry,
' shows the new operation and pushes its state. StopProcess pops, and PeekProcess restores the
' entry below, or resets everything through StopAllProcesses once the stack is empty. Named blocks
' record a stack depth so EndBlock can unwind several processes at once. Optional logging appends
' each started process name to a file.
Namespace QDV
Public Class WaitingBar
    Implements QDAPI.INotifyProgress
    Private _waitingHandler As WaitingHandler
    Public AddDotsToOperationName As Boolean = True
    Sub New(ByVal mainForm As Form, ByVal progressStatus As IProgressStatus)
        _mainform = mainForm
        _progressStatus = progressStatus
    End Sub

    ''' <summary>
    ''' Stack of started processes; the top entry is the one displayed, and entries below hold the
    ''' state restored when it stops.
    ''' </summary>
    Private _runningProcesses As New Stack(Of WaitingBarState)

    ''' <summary>
    ''' Maps a block name to the stack depth recorded by BeginBlock; StopAllProcesses sets it to
    ''' Nothing.
    ''' </summary>
    Dim _blocks As Dictionary(Of String, Integer)
    Private _autoProgress As Boolean

    Private _operationName As String = ""

    Private _progressValue As Integer
    Private _progressMaxValue As Integer

    Private _mainform As Form

    Private _progressStatus As IProgressStatus
    Public Property OperationName As String Implements QDAPI.INotifyProgress.OperationName
        Set(ByVal value As String)
            _operationName = value
            ' The stored states keep the raw name, so restoring one through this setter adds the
            ' dots once instead of accumulating them.
            If AddDotsToOperationName Then _operationName += "..."
            If _waitingHandler IsNot Nothing Then _waitingHandler.SetStatusLabelText(_operationName)
        End Set
        Get
            Return _operationName
        End Get
    End Property

    Public WriteOnly Property ProgressValue As Integer
        Set(ByVal value As Integer)
            _progressValue = value
            If _waitingHandler IsNot Nothing Then
                _waitingHandler.SetProgressBarValue(value)
            End If

        End Set
    End Property

    Public Property ProgressMaxValue As Integer Implements QDAPI.INotifyProgress.ProgressMaxValue
        Set(ByVal value As Integer)
            _progressMaxValue = value
            If _waitingHandler IsNot Nothing Then
                _waitingHandler.SetProgressBarMaxValue(value)
            End If
        End Set
        Get
            Return _progressMaxValue
        End Get
    End Property

    Public WriteOnly Property AutoProgress As Boolean
        Set(ByVal value As Boolean)

            _autoProgress = value

            If _waitingHandler IsNot Nothing Then
                _waitingHandler.SetAutoProgress(value)
            End If
        End Set
    End Property

    Public Sub StartProcess(ByVal name As String, Optional ByVal maxValue As Integer = 100, Optional ByVal autoProgress As Boolean = True, Optional ByVal stopRunningProcess As Boolean = False, Optional ByVal timeBeforeShowing As Integer = 5000) Implements QDAPI.INotifyProgress.StartProcess

        Try
            If stopRunningProcess Then StopProcess()

            If _mainform IsNot Nothing Then _mainform.Cursor = Cursors.WaitCursor

            Log(name)
            If _runningProcesses.Count = 0 Then
                OperationName = name

                updateProgressStatusLabel()

                ProgressMaxValue = maxValue

                Me.AutoProgress = autoProgress
                ' The handler is created only after the setters above have run, so on the first
                ' start they skip it and the values reach it through the constructor instead;
                ' timeBeforeShowing is forwarded unchanged.
                If _waitingHandler Is Nothing AndAlso _mainform IsNot Nothing Then
                    _waitingHandler = New WaitingHandler(_operationName, maxValue, autoProgress, _mainform.Right, _mainform.Bottom, timeBeforeShowing)
                End If


            Else
                ' Saves the live progress of the process being interrupted into its stack entry so
                ' PeekProcess can restore it when the new one stops.
                _runningProcesses.Peek.ProcessValue = If(_waitingHandler Is Nothing, 0, _waitingHandler.GetProgressValue)

                OperationName = name

                updateProgressStatusLabel()

                ProgressValue = 0

                ProgressMaxValue = maxValue

                Me.AutoProgress = autoProgress
            End If


            _runningProcesses.Push(New WaitingBarState(name, 0, maxValue, autoProgress))

        Catch
            ' Any failure drops the whole stack and resets the display.
            StopAllProcesses()

        End Try
    End Sub

    Public Sub StopProcess() Implements QDAPI.INotifyProgress.StopProcess
        Try


            If _runningProcesses.Count > 0 Then
                _runningProcesses.Pop()
            End If

            PeekProcess()


        Catch
            StopAllProcesses()
        End Try

    End Sub

    Private Sub PeekProcess()

        If _runningProcesses.Count > 0 Then
            With _runningProcesses.Peek
                OperationName = .ProcessName
                updateProgressStatusLabel()
                ProgressValue = .ProcessValue
                ProgressMaxValue = .ProcessMaxValue
                AutoProgress = .ProcessAutoProgress
            End With
        Else
            ' Popping the last entry ends the waiting display entirely.
            StopAllProcesses()
        End If
    End Sub

    Public Sub StopAllProcesses() Implements QDAPI.INotifyProgress.StopAllProcesses

        Try
            _runningProcesses.Clear()
            ' Cleared through the field, bypassing the setter, so no dots are appended.
            _operationName = ""
            If _progressStatus IsNot Nothing Then _progressStatus.ProgressStatus = My.Resources.STATUS_Ready

            If _mainform IsNot Nothing Then _mainform.Cursor = Cursors.Default

            If _waitingHandler IsNot Nothing Then
                _waitingHandler.StopWaiting()
            End If

            _waitingHandler = Nothing
            _blocks = Nothing

        Catch
        End Try
    End Sub


    Public Sub UpdateProgress(ByVal name As String, ByVal value As Integer)
        OperationName = name
        ProgressValue = value
    End Sub


    Private Sub updateProgressStatusLabel()
        If _progressStatus IsNot Nothing Then _progressStatus.ProgressStatus = _operationName
    End Sub

    Private _loggingOn As Boolean
    Private _logFileName As String
    Public Sub SetLogging(ByVal loggingOn As Boolean, ByVal fileName As String, ByVal clearLogFile As Boolean)
        _loggingOn = loggingOn
        _logFileName = fileName
        Try
            If Not String.IsNullOrEmpty(_logFileName) Then
                ' Writes a timestamp line, appending unless clearLogFile is set; this also creates
                ' the file, which Log requires to exist before it writes anything.
                My.Computer.FileSystem.WriteAllText(_logFileName, Date.Now.ToString + Environment.NewLine, Not clearLogFile)
            End If
        Catch

        End Try
    End Sub

    Public Sub Log(ByVal text As String)
        Try
            If _loggingOn AndAlso IO.File.Exists(_logFileName) Then
                My.Computer.FileSystem.WriteAllText(_logFileName, Date.Now & ": " & text & Environment.NewLine, True)
            End If
        Catch
        End Try
    End Sub

    Public Sub BeginBlock(ByVal blockName As String)
        If _blocks Is Nothing Then _blocks = New Dictionary(Of String, Integer)
        ' Dictionary.Add throws if the name is already open, so each block name must be ended
        ' before it is begun again.
        _blocks.Add(blockName, _runningProcesses.Count)
    End Sub

    Public Sub EndBlock(ByVal blockName As String)
        If _blocks IsNot Nothing AndAlso _blocks.ContainsKey(blockName) Then
            Dim attendedCount As Integer = _blocks(blockName)
            ' Pops down to the recorded depth, since the end bound is read once: with 2 recorded
            ' and 5 running, x runs from 2 to 4 and three entries are popped. If fewer than
            ' recorded are running, the loop does nothing.
            For x As Integer = attendedCount To _runningProcesses.Count - 1
                _runningProcesses.Pop()
            Next
            PeekProcess()
            ' PeekProcess may have reached StopAllProcesses and set the dictionary to Nothing,
            ' hence the second check.
            If _blocks IsNot Nothing Then _blocks.Remove(blockName)
        End If
    End Sub
End Class
End Namespace
