''' <summary>
''' A prompt showing a reference that offers Overwrite, Skip or Create New, optionally with "always"
''' variants of each. Every button stores its choice in result and closes the form. The caller reads
''' result afterwards, and NotAnswered means the form was closed without pressing any button.
''' </summary>
Public Class frmCopyPrompting

    Public result As PromptResult = PromptResult.NotAnswered

    Private Sub btnOverwrite_Click(sender As Object, e As EventArgs) Handles btnOverwrite.Click
        result = PromptResult.Overwrite
        Me.Close()
    End Sub

    Private Sub btnSkip_Click(sender As Object, e As EventArgs) Handles btnSkip.Click
        result = PromptResult.Skip
        Me.Close()
    End Sub

    Private Sub btnCreateNew_Click(sender As Object, e As EventArgs) Handles btnCreateNew.Click
        result = PromptResult.CreateNew

        Me.Close()
    End Sub

    Private Sub btnOverwriteAllways_Click(sender As Object, e As EventArgs) Handles btnOverwriteAllways.Click
        result = PromptResult.OverwriteAlways
        Me.Close()
    End Sub

    Private Sub btnSkipAllways_Click(sender As Object, e As EventArgs) Handles btnSkipAllways.Click
        result = PromptResult.SkipAlways
        Me.Close()
    End Sub

    Private Sub btnCreateNewAlways_Click(sender As Object, e As EventArgs) Handles btnCreateNewAlways.Click
        result = PromptResult.CreateNewAlways
        Me.Close()
    End Sub

    ''' <summary>
    ''' When ShowAlsoAlwaysButtons is False, the three "always" buttons are hidden so only
    ''' single-item choices remain.
    ''' </summary>
    Public Sub New(ShowAlsoAlwaysButtons As Boolean, reference As String)

        ' De aanroep naar de procedure is vereist voor de Windows Form Designer.
        InitializeComponent()

        ' Voeg alle initialisaties toe na de aanroep van InitializeComponent().
        If Not ShowAlsoAlwaysButtons Then
            btnOverwriteAllways.Visible = False
            btnSkipAllways.Visible = False
            btnCreateNewAlways.Visible = False
        End If

        txtReference.Text = reference

    End Sub

    ''' <summary>
    ''' NotAnswered is the first member, value 0, which makes it the default before any button is
    ''' pressed.
    ''' </summary>
    Public Enum PromptResult
        NotAnswered
        Overwrite
        Skip
        CreateNew
        OverwriteAlways
        SkipAlways
        CreateNewAlways
    End Enum

End Class
