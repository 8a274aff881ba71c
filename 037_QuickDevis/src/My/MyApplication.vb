Namespace My

    ''' <summary>
    ''' The start of the program: it creates the API, then the main window on it, then the estimate
    ''' handler (the ribbon's New, Open and database commands reach it) and the managers of the child
    ''' windows, and runs the main window. The licence check runs in the main window once it is shown.
    ''' A file named on the command line opens once the main window is shown, as from the file explorer.
    ''' </summary>
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Dim api As New QDAPI.Common()
            api.InitializeAPI("", "QuickDevis", Application.Info.Version.ToString(), "", "", "", "", QDAPI.Common.Usage.MainApplication, False, False, "")
            Dim mainWindow As New Elegant.Ui.MainForm(QDAPI.CommonFunctions.EQDVModule.LorsaTro, api)
            Dim estimateHandler As New Quick_Devis.NET.clEstimateHandler(api)
            estimateHandler.Initialize(api, mainWindow)
            Quick_Devis.NET.MdlCommonQDV.Mainform = mainWindow
            MelneRia.MDIChildHandler.Initialize(mainWindow)
            SyveVik.clArticleManagement.Initialize(mainWindow)
            LorsaTroGroupManager.clSetManagement.Initialize(mainWindow)
            Dim files As New List(Of String)(Me.CommandLineArgs)
            If files.Count > 0 Then
                AddHandler Elegant.Ui.MainForm.MyMainformCreated,
                    Sub(sender, e)
                        If files.Exists(Function(file) file.ToLower.EndsWith(".qdv")) Then sender.SelectHomePage() Else sender.SelectDataPage()
                        For Each file In files
                            estimateHandler.CallOpenFileForQDBAndGRPCommandLine(file)
                        Next
                    End Sub
            End If
            Me.MainForm = mainWindow
        End Sub

    End Class

End Namespace
