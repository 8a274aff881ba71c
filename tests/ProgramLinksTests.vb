Imports System.IO
Imports QDAPI
Imports Quick_Devis.NET

''' <summary>
''' What the program hands on to others, run from behind the licence check on the program of
''' EstimateWindowTests.TheProgram(): the management database an estimate is linked to, a web-services database.
''' </summary>
Public Class ProgramLinksTests

    <Fact>
    Public Sub UpdateManagementDatabaseReadsTheLinkedProject()
        Dim p = EstimateWindowTests.TheProgram()
        Dim projectGuid As String = Nothing
        Dim management = ManagementTests.NewManagementDatabase(p.Folder, projectGuid)
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Try
            w.MatchingEstimate.StoreProjectInfo(0, management, projectGuid)
            w.MatchingEstimate.StoreProjectSettings(True, True, False, False)
            w.Form_Activate(Nothing, Nothing)
            Dim shown As New List(Of String)
            Dim t = EstimateWindowTests.AnswerDialogsSoon(shown)
            Try
                Elegant.Ui.ApplicationCommands.UpdateManagementDatabase.Execute()
            Finally
                t.Stop()
            End Try
            Dim budget = w.MatchingEstimate.GlobalVars.Rows.Find("MGT_budget")
            Assert.NotNull(budget)
            Assert.Equal(1234.5, CDbl(budget("DoubleValue")))
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub AWebServicesDatabaseConnectsThroughTheProviderBesideTheProgram()
        ' OK tests the connection through the provider (003) the program's config registers, found beside the program (037 brings it)
        Using server As New LorsaTroServerApi.ApiServer(Path.Combine(EstimateWindowTests.TheProgram().Folder, "api"))
            server.Start()
            Dim dialog As New MelneRia.AddConnectWebServices(Common.RemoteDatabaseServiceProviderName, Nothing, EstimateWindowTests.TheProgram().Api) With {.ServerName = server.Address, .DatabaseName = "Articles"}
            Dim clicked = False, shown As New List(Of String)
            Dim t = EstimateWindowTests.AnswerDialogsSoon(shown, Function(f)
                                                                      If f IsNot dialog OrElse clicked Then Return False
                                                                      clicked = True
                                                                      CType(f.Controls.Find("btnOK", True)(0), Button).PerformClick()
                                                                      Return True
                                                                  End Function)
            Try
                Assert.Equal(DialogResult.OK, dialog.ShowDialog())
            Finally
                t.Stop()
            End Try
            ' no message on the way (a failed test shows one, and the dialog stays open)
            Assert.Equal({"MelneRia.AddConnectWebServices: " & dialog.Text}, shown)
        End Using
    End Sub

End Class
