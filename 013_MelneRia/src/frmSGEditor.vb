' Dialog for editing a cell's text in a multi-line text box. The caller sets EditedString before
' showing it. OK, or F2 in the form or the box, stores the text without trailing line breaks and
' sets WasValidated, while Cancel clears WasValidated. The dialog's size comes from the module
' settings, where -1 means keep the designer size, and is saved back there on close.
Imports SpreadsheetGear
Imports LorsaTro.Common
Imports QDAPI
Public Class frmSGEditor
    Friend EditedString As String = ""
    Friend WasValidated As Boolean = False

    Private Settings As QDVSettingsMain

    Private Sub BtnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        WasValidated = False
        Me.Dispose()
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        AcceptData()

    End Sub

    Private Sub frmSGEditor_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F2 Then
            AcceptData()
        End If
    End Sub

    Private Sub frmSGEditor_Load(sender As Object, e As EventArgs) Handles Me.Load
        TextBox1.Text = EditedString
        ' Puts the caret after the last character so typing continues at the end.
        TextBox1.SelectionStart = Len(EditedString) + 1
        TextBox1.SelectionLength = 0
    End Sub

    Private Sub AcceptData()
        WasValidated = True
        EditedString = TextBox1.Text

        ' Walks back from the end past CR and LF and cuts the text at the first other character;
        ' for example "abc" & vbCrLf becomes "abc". Text made only of line breaks is left as it
        ' is.
        For i = Len(EditedString) To 1 Step -1
            Select Case Mid(EditedString, i, 1)
                Case Chr(13), Chr(10)
                Case Else
                    EditedString = Strings.Left(EditedString, i)
                    Exit For
            End Select
        Next
        ' Close raises FormClosed, which saves the size, before the form is disposed.
        Me.Close()
        Me.Dispose()

    End Sub

    Private Sub TextBox1_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox1.KeyDown
        If e.KeyCode = Keys.F2 Then
            AcceptData()
        End If

    End Sub

    Public Sub New()
        InitializeComponent()
        Settings = Common.SingleAPI.QDVModuleSettings
        ' A saved size of -1 keeps the designer size. The resulting bounds are then passed to
        ' ConstrainToScreen.
        Me.Width = If(Settings.SGEditorWidth = -1, Me.Width, Settings.SGEditorWidth)
        Me.Height = If(Settings.SGEditorHeight = -1, Me.Height, Settings.SGEditorHeight)
        Me.Bounds = CommonUtility.ConstrainToScreen(Me.Bounds)
    End Sub

    Private Sub frmSGEditor_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Stored in the shared settings so the next dialog opens at this size, read back in New.
        Settings.SGEditorWidth = Me.Width
        Settings.SGEditorHeight = Me.Height
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs)
        MsgBox(Asc(Mid(TextBox1.Text, 1, 1)) & vbCrLf &
               Asc(Mid(TextBox1.Text, 2, 1)) & vbCrLf &
               Asc(Mid(TextBox1.Text, 3, 1)))
    End Sub
End Class
