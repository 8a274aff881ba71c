''' <summary>
''' Shows a modal-style waiting dialog with a status label and a progress bar that other threads can
''' update. Each setter checks InvokeRequired and, off the UI thread, re-posts itself with
''' BeginInvoke so that only the UI thread touches the controls. GetProgressValue uses the blocking
''' Invoke instead, because it must return a value. Callers construct the dialog, call StartWaiting,
''' which starts Timer1 when auto-progress was requested, and finish with StopWaiting, which stops
''' the timer and closes the dialog.
''' </summary>
Public Class WaitingBarDialog
    Delegate Sub IntegerValueDelegate(ByVal value As Integer)
    Delegate Sub BooleanValueDelegate(ByVal value As Boolean)
    Delegate Sub StringValueDelegate(ByVal value As String)
    Delegate Sub SubDelegate()
    Delegate Function IntegerFunctionDelegate() As Integer

    Private _autoProgress As Boolean

    Public Sub New(ByVal operationName As String, ByVal maxValue As Integer, ByVal autoProgress As Boolean)
        MyBase.New()
        InitializeComponent()
        Me.SetStatusLabelText(operationName)
        Me.SetProgressBarMaxValue(maxValue)
        ' Only StartWaiting reads this flag. SetAutoProgress switches the timer directly and
        ' leaves this field unchanged.
        _autoProgress = autoProgress
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Try
            Dim value As Integer = ProgressBar1.Value + 1
            ' The bar cycles instead of stopping. With Maximum 100, a value of 100 becomes 101,
            ' which exceeds 100, so the bar restarts at Minimum.
            If (value > ProgressBar1.Maximum) Then
                value = ProgressBar1.Minimum
            End If
            ProgressBar1.Value = value
        Catch
        End Try
    End Sub

    Public Sub StartWaiting()
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            If (_autoProgress) Then
                Timer1.Enabled = True
            End If
        Catch
        End Try
    End Sub

    Public Sub StopWaiting()
        Try
            If Me.InvokeRequired Then
                ' BeginInvoke returns at once, so callers on worker threads do not wait for the
                ' dialog to close.
                Dim dele As SubDelegate = AddressOf StopWaiting
                Me.BeginInvoke(dele)
            Else
                Timer1.Enabled = False
                Me.Close()
            End If
        Catch
        End Try
    End Sub

    Public Sub SetStatusLabelText(ByVal value As String)
        Try
            If Me.InvokeRequired Then
                Dim dele As StringValueDelegate = AddressOf SetStatusLabelText
                Me.BeginInvoke(dele, New Object() {value})
            Else
                StatusLabel.Text = value
            End If
        Catch
        End Try
    End Sub

    Public Sub SetProgressBarValue(ByVal value As Integer)
        Try
            If Me.InvokeRequired Then
                Dim dele As IntegerValueDelegate = AddressOf SetProgressBarValue
                Me.BeginInvoke(dele, New Object() {value})
            Else
                Dim valueToUse As Integer = value
                ' An overflowing value resets to Minimum rather than clamping. With Maximum 50, a
                ' value of 60 becomes Minimum. Values below Minimum pass through unchanged.
                If (valueToUse > ProgressBar1.Maximum) Then
                    valueToUse = ProgressBar1.Minimum
                End If
                ProgressBar1.Value = valueToUse
            End If
        Catch
        End Try
    End Sub

    Public Function GetProgressValue() As Integer
        Dim result As Integer
        Try
            If Me.InvokeRequired Then
                Dim dele As IntegerFunctionDelegate = AddressOf GetProgressValue
                ' Invoke waits for the UI thread to return the value. If anything throws, result
                ' keeps its default of 0.
                result = CInt(Me.Invoke(dele))
            Else
                result = ProgressBar1.Value
            End If
        Catch
        End Try
        Return result
    End Function

    Public Sub SetProgressBarMaxValue(ByVal value As Integer)
        Try
            If Me.InvokeRequired Then
                Dim dele As IntegerValueDelegate = AddressOf SetProgressBarMaxValue
                Me.BeginInvoke(dele, New Object() {value})
            Else
                ProgressBar1.Maximum = value
            End If
        Catch
        End Try
    End Sub

    Public Sub SetAutoProgress(ByVal value As Boolean)
        Try
            If Me.InvokeRequired Then
                Dim dele As BooleanValueDelegate = AddressOf SetAutoProgress
                Me.BeginInvoke(dele, New Object() {value})
            Else
                Timer1.Enabled = value
            End If
        Catch
        End Try
    End Sub

End Class
