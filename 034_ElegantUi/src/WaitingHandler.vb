' Shows a progress dialog on its own STA background thread only if the operation is still running
' after a delay, five seconds by default. The constructor starts the thread; StopWaiting clears
' the shared _startWaiting flag and stops any dialog, and the setters forward to the dialog once
' it exists, caching operation name, maximum and auto-progress in fields so a dialog created later
' starts with the latest values.
Imports System.Threading

Friend Class WaitingHandler

    Private _waitingBarDlg As WaitingBarDialog
    Private _trd As Thread = Nothing
    Private _operationName As String
    Private _maxValue As Integer
    Private _autoProgress As Boolean
    Private _parentRight As Integer
    Private _parentBottom As Integer
    Private _startWaiting As Boolean = True
    Private _timeBeforeShowing As Integer
    Sub New(ByVal operationName As String, ByVal maxValue As Integer, ByVal autoProgress As Boolean, parentRight As Integer, parentBottom As Integer, Optional ByVal timeBeforeShowing As Integer = 5000)
        Try
            _parentRight = parentRight
            _parentBottom = parentBottom
            _operationName = operationName
            _maxValue = maxValue
            _autoProgress = autoProgress
            _timeBeforeShowing = timeBeforeShowing
            ' Exceptions here and in the thread body are swallowed, so a failure only means no
            ' dialog appears.
            _trd = New Threading.Thread(AddressOf StartWaiting)
            _trd.Name = "WaitingBar"
            _trd.SetApartmentState(ApartmentState.STA)
            _trd.IsBackground = True
            _trd.Start()
        Catch
        End Try
    End Sub

    Private Sub StartWaiting()
        Try
            ' A StopWaiting call during this sleep means the dialog is never created.
            Threading.Thread.Sleep(_timeBeforeShowing)
            If _startWaiting Then
                _waitingBarDlg = New WaitingBarDialog(_operationName, _maxValue, _autoProgress)
                With _waitingBarDlg
                    .StartPosition = FormStartPosition.Manual
                    ' Places the dialog 100 pixels in from the parent's right and bottom edges:
                    ' with parentRight 1200 and width 300, Left is 800.
                    .Left = _parentRight - 100 - .Width
                    .Top = _parentBottom - 100 - .Height
                    .TopMost = True
                    .StartWaiting()
                End With
            End If
            ' Checked again because StopWaiting may run between creation and here; Application.Run
            ' gives the dialog a message loop on this thread until it closes.
            If _startWaiting Then
                Application.Run(_waitingBarDlg)
            End If
            _waitingBarDlg = Nothing
        Catch
        End Try
    End Sub

    Public Sub StopWaiting()
        Try
            _startWaiting = False
            If _waitingBarDlg IsNot Nothing Then
                _waitingBarDlg.StopWaiting()
            End If
        Catch
        End Try
    End Sub

    Public Sub SetStatusLabelText(ByVal operationName As String)
        _operationName = operationName
        If _startWaiting AndAlso _waitingBarDlg IsNot Nothing Then
            _waitingBarDlg.SetStatusLabelText(operationName)
        End If
    End Sub

    Public Sub SetProgressBarValue(ByVal value As Integer)
        If _startWaiting AndAlso _waitingBarDlg IsNot Nothing Then
            _waitingBarDlg.SetProgressBarValue(value)
        End If
    End Sub

    Public Sub SetProgressBarMaxValue(ByVal value As Integer)
        _maxValue = value
        If _startWaiting AndAlso _waitingBarDlg IsNot Nothing Then
            _waitingBarDlg.SetProgressBarMaxValue(value)
        End If
    End Sub

    Public Sub SetAutoProgress(ByVal value As Boolean)
        _autoProgress = value
        If _startWaiting AndAlso _waitingBarDlg IsNot Nothing Then
            _waitingBarDlg.SetAutoProgress(value)
        End If
    End Sub

    ''' <summary>
    ''' Returns 0, the Integer default, when no dialog is showing.
    ''' </summary>
    Public Function GetProgressValue() As Integer
        If _startWaiting AndAlso _waitingBarDlg IsNot Nothing Then
            Return _waitingBarDlg.GetProgressValue()
        End If
    End Function

End Class
