''' <summary>
''' A modal dialog that asks for a macro name and closes with OK only when the name is not blank, or
''' with Cancel. The constructor sets two options: a false language flag hides the radio buttons and
''' their label and switches the title and prompt to the request wording, and a non-empty forced
''' name is trimmed into the box and locked so it cannot be edited. A name that is empty or only
''' whitespace shows a warning and returns before DialogResult is set.
''' </summary>
Friend Class CreateMacro

    Private _ShowLanguageChoice As Boolean = True
    Private _ForcedMacroName As String = ""

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click

        If String.IsNullOrWhiteSpace(txtMacroName.Text) Then
            MessageBox.Show(
                My.Resources.Resources.MacroNameNeeded,
                My.Resources.Resources.MacroNameMissing,
                MessageBoxButtons.OK,
                MessageBoxIcon.Exclamation)

            Exit Sub
        End If

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub


    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Public Sub New(ShowLanguageChoice As Boolean, Optional ForcedMacroName As String = "")
        MyBase.New()
        InitializeComponent()
        FormFontAndScaleFixer.FixFont(Me)
        FormFontAndScaleFixer.FixDpiScale(Me)

        _ShowLanguageChoice = ShowLanguageChoice
        _ForcedMacroName = ForcedMacroName

        If Not _ShowLanguageChoice Then
            Me.Text = My.Resources.Resources.CreateRequest
            Me.Label1.Text = My.Resources.Resources.RequestName

            Me.RadioButton1.Visible = False
            Me.RadioButton2.Visible = False
            Me.Label2.Visible = False
        End If

        If _ForcedMacroName <> "" Then
            txtMacroName.Text = _ForcedMacroName.Trim
            txtMacroName.Enabled = False
        End If
    End Sub

End Class
