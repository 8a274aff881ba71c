Imports System.IO
Imports QDAPI
Imports Quick_Devis.NET

''' <summary>
''' What the program hands on to others, run from behind the licence check on the program of
''' EstimateWindowTests.TheProgram(): the management database an estimate is linked to.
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

End Class
