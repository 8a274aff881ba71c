' Checks that the main window, opened with no licence, brings up the licence manager while its
' home tab stays disabled. A WinForms timer looks at the open forms while the test pumps messages.
' When the manager appears, the timer records it, reads the window's private HomeTab by reflection
' and closes the manager. The shared fields the main window overwrites are read first and written
' back after the window is disposed.
Imports System.IO

Public Class MainWindowTests

    ''' <summary>
    ''' Reads an instance property, public or not, by reflection. A name that matches no property
    ''' makes GetProperty return Nothing, and the GetValue call then throws.
    ''' </summary>
    Private Shared Function Member(o As Object, name As String) As Object
        Return o.GetType().GetProperty(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).GetValue(o)
    End Function

    <Fact>
    Public Sub WithoutALicenceTheMainWindowLocksItsMenusAndShowsTheLicenceManager()
        Dim folder As String = Nothing
        Dim api = QdapiTests.NewApi(folder)
        Dim licenceManagerShown As Boolean = False, homeTabEnabled As Boolean = True
        ' a main window keeps the program's recent documents, waiting bar and its own wrapper (the ribbon the estimate windows
        ' adapt) in shared fields: this second one gives them back
        Dim recent = Elegant.Ui.MainForm.RecentDocuments, waitingBar = Elegant.Ui.MainForm.MainWaitingBar, apiWaitingBar = QDAPI.clGuiWrapper.MainWaitingBar, ribbon = QDAPI.Common.Mainform
        Using main As New Elegant.Ui.MainForm(QDAPI.CommonFunctions.EQDVModule.LorsaTro, api)
            ' A Windows Forms timer ticks on the UI thread, so it fires during the DoEvents loop
            ' below and also while any modal loop runs.
            Dim watch As New Timer With {.Interval = 200}
            AddHandler watch.Tick, Sub()
                                       Dim manager = Application.OpenForms.OfType(Of Elegant.Ui.LicenseManager)().FirstOrDefault()
                                       If manager IsNot Nothing Then
                                           licenceManagerShown = True
                                           ' The tab state is read while the manager is still
                                           ' open, which is the moment the menus must be locked.
                                           homeTabEnabled = CType(Member(main, "HomeTab"), Control).Enabled
                                           manager.Close()
                                       End If
                                       ' Every other form except the main window and the manager
                                       ' is closed. ToList takes a copy first, because closing
                                       ' forms changes Application.OpenForms while it is being
                                       ' walked.
                                       For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot main AndAlso Not TypeOf f Is Elegant.Ui.LicenseManager).ToList()
                                           box.Close()
                                       Next
                                   End Sub
            watch.Start()
            main.Show()
            ' Pumping stops after 60 seconds, so a manager that never appears fails the assertion
            ' instead of hanging the run.
            Dim until = Date.Now.AddSeconds(60)
            While Not licenceManagerShown AndAlso Date.Now < until
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            End While
            watch.Stop()
            Assert.NotNull(Member(main, "MainRibbon"))
            Assert.True(licenceManagerShown)
            Assert.False(homeTabEnabled)
        End Using
        ' without a licence the main window asks the application to quit: let that pass here
        Application.DoEvents()
        ' Each saved value is written back, so tests that run later see the shared fields as they
        ' were before this window.
        Elegant.Ui.MainForm.RecentDocuments = recent
        Elegant.Ui.MainForm.MainWaitingBar = waitingBar
        QDAPI.clGuiWrapper.MainWaitingBar = apiWaitingBar
        QDAPI.Common.Mainform = ribbon
    End Sub

End Class
