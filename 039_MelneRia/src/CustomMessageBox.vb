Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Gives the buttons of the next message box other captions: CustomMsgBox is called with the
''' captions in the order of the buttons (e.g. Yes / No / All), then the message box is shown as
''' usual (MsgBox, QDAPI.Common.MsgBox). While the box waits for the user, a timer of the UI thread
''' finds it and relabels its buttons from left to right; the answers keep their meaning.
''' </summary>
Public Class CustomMessageBox

    Private Shared _Captions As String()
    Private Shared WithEvents _Timer As System.Windows.Forms.Timer
    Private Shared _TicksLeft As Integer

    ''' <summary>Number of timer ticks the next message box is waited for.</summary>
    Private Const TicksToWait As Integer = 100

    Public Shared Sub CustomMsgBox(captions As String())
        _Captions = captions
        _TicksLeft = TicksToWait
        If _Timer Is Nothing Then
            _Timer = New System.Windows.Forms.Timer With {.Interval = 20}
        End If
        _Timer.Start()
    End Sub

    Private Shared Sub _Timer_Tick(sender As Object, e As EventArgs) Handles _Timer.Tick
        _TicksLeft -= 1
        If _Captions Is Nothing OrElse _TicksLeft < 0 OrElse RelabelOpenMessageBox() Then
            _Timer.Stop()
            _Captions = Nothing
        End If
    End Sub

    ''' <summary>True when a message box of this thread was found and relabelled.</summary>
    Private Shared Function RelabelOpenMessageBox() As Boolean
        ' A message box drawn by the Windows Forms library itself (as under Mono) is a form.
        For Each frm As Form In Application.OpenForms
            If frm.GetType.Name = "MessageBoxForm" Then
                Dim buttons = frm.Controls.OfType(Of Button).OrderBy(Function(b) b.Left).ToList
                For i As Integer = 0 To Math.Min(buttons.Count, _Captions.Length) - 1
                    buttons(i).Text = _Captions(i)
                Next
                Return True
            End If
        Next
        If Type.GetType("Mono.Runtime") IsNot Nothing Then Return False
        ' The system message box of Windows is a dialog window of class #32770.
        Dim dialog As IntPtr = IntPtr.Zero
        EnumThreadWindows(GetCurrentThreadId(), Function(hWnd, lParam)
                                                    If GetWindowClassName(hWnd) = "#32770" Then
                                                        dialog = hWnd
                                                        Return False
                                                    End If
                                                    Return True
                                                End Function, IntPtr.Zero)
        If dialog = IntPtr.Zero Then Return False
        Dim buttonHandles As New List(Of IntPtr)
        EnumChildWindows(dialog, Function(hWnd, lParam)
                                     If GetWindowClassName(hWnd) = "Button" Then buttonHandles.Add(hWnd)
                                     Return True
                                 End Function, IntPtr.Zero)
        For i As Integer = 0 To Math.Min(buttonHandles.Count, _Captions.Length) - 1
            SetWindowText(buttonHandles(i), _Captions(i))
        Next
        Return True
    End Function

    Private Shared Function GetWindowClassName(hWnd As IntPtr) As String
        Dim name As New StringBuilder(64)
        GetClassName(hWnd, name, name.Capacity)
        Return name.ToString
    End Function

    Private Delegate Function EnumWindowsProc(hWnd As IntPtr, lParam As IntPtr) As Boolean

    <DllImport("user32.dll")>
    Private Shared Function EnumThreadWindows(threadId As Integer, callback As EnumWindowsProc, lParam As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll")>
    Private Shared Function EnumChildWindows(parent As IntPtr, callback As EnumWindowsProc, lParam As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Auto)>
    Private Shared Function GetClassName(hWnd As IntPtr, className As StringBuilder, maxCount As Integer) As Integer
    End Function

    <DllImport("user32.dll", CharSet:=CharSet.Auto)>
    Private Shared Function SetWindowText(hWnd As IntPtr, text As String) As Boolean
    End Function

    <DllImport("kernel32.dll")>
    Private Shared Function GetCurrentThreadId() As Integer
    End Function

End Class
