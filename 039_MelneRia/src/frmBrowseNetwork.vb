Imports System.IO

''' <summary>
''' Chooses a folder, local or on the network: the path can be typed (a UNC path such as
''' \\server\share\folder) or picked with the folder browser.
''' </summary>
Public Class frmBrowseNetwork

    ''' <summary>
    ''' When set, OK is refused for a folder that does not exist.
    ''' </summary>
    Public Property PathMustExist As Boolean = False

    Private _canceled As Boolean = True

    Public Sub New()
        InitializeComponent()
        btnOK.Text = My.Resources.BUTTON_OK
        btnCancel.Text = My.Resources.BUTTON_CANCEL
    End Sub

    Public Property SelectedPath As String
        Get
            Return txtPath.Text
        End Get
        Set(value As String)
            txtPath.Text = If(value, "")
        End Set
    End Property

    ''' <summary>
    ''' True unless the dialog was closed with OK.
    ''' </summary>
    Public ReadOnly Property Canceled As Boolean
        Get
            Return _canceled
        End Get
    End Property

    Private Sub btnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click
        Using dlg As New FolderBrowserDialog
            If Directory.Exists(txtPath.Text) Then dlg.SelectedPath = txtPath.Text
            If dlg.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then txtPath.Text = dlg.SelectedPath
        End Using
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If PathMustExist AndAlso Not Directory.Exists(txtPath.Text.Trim) Then
            MsgBox("The folder does not exist: " & txtPath.Text, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            Exit Sub
        End If
        _canceled = False
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

End Class
