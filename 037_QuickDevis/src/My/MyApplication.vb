Namespace My

    ''' <summary>
    ''' The start of the program: it creates the API, then the main window on it, and runs the main
    ''' window. The licence check runs in the main window once it is shown.
    ''' </summary>
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Dim api As New QDAPI.Common()
            api.InitializeAPI("", "QuickDevis", Application.Info.Version.ToString(), "", "", "", "", QDAPI.Common.Usage.MainApplication, False, False, "")
            Me.MainForm = New Elegant.Ui.MainForm(QDAPI.CommonFunctions.EQDVModule.LorsaTro, api)
        End Sub

    End Class

End Namespace
