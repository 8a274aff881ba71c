Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' File and window helpers of the macro packaging.
''' </summary>
Friend Module Utils

    ''' <summary>
    ''' Copies a file, creating the destination folder when needed and replacing an existing file.
    ''' </summary>
    Public Sub CopyFile(sourceFile As String, destinationFile As String)
        Dim destinationFolder As String = Path.GetDirectoryName(destinationFile)
        If Not String.IsNullOrEmpty(destinationFolder) AndAlso Not Directory.Exists(destinationFolder) Then
            Directory.CreateDirectory(destinationFolder)
        End If
        File.Copy(sourceFile, destinationFile, True)
    End Sub

    ''' <summary>
    ''' The window the user works in (the active form, else the last open form), brought to the
    ''' front, to own the messages and dialogs shown; Nothing when no form is open.
    ''' </summary>
    Public Function ShowActiveWindow() As Form
        Dim activeWindow As Form = Form.ActiveForm
        If activeWindow Is Nothing AndAlso Application.OpenForms.Count > 0 Then
            activeWindow = Application.OpenForms(Application.OpenForms.Count - 1)
        End If
        If activeWindow IsNot Nothing AndAlso activeWindow.Visible Then activeWindow.Activate()
        Return activeWindow
    End Function

End Module
