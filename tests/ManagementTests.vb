' Exercises the management database through DB_API, through the user API macros use, and through
' the bridge that links an estimate to a managed project. NewManagementDatabase builds a fresh
' file holding one estimate with a numeric free column Budget, and hands back the estimate's Guid
' by reference. Each DB_API test reopens that file with its own DB_API, loads columns and
' estimates in the order they need, and ends with RemoveAll. The bridge tests call Initialize
' before any query and CloseConnection last. The final test stands alone: it sets a temporary
' SQLite connection and a descriptor as shared state in PMGlobal before building the UCC it
' checks.
Imports System.IO
Imports Database_Management_API
Imports LorsaTro.ManagementBridge

Public Class ManagementTests

    ''' <summary>A new management database holding one estimate (project) "E-001" with the extended field Budget = 1234.5.</summary>
    Friend Shared Function NewManagementDatabase(folder As String, ByRef projectGuid As String) As String
        Dim file = Path.Combine(folder, "management.db")
        Dim db As New DB_API(file)
        ' FillColumns runs once before the new column is saved and again after it, so LstColumns
        ' holds Budget for the lookup further down.
        db.CreateDatabase(file)
        db.FillColumns()
        ' Numeric and free, with BelongsToID 0, the same value the Title column found in the
        ' filter test carries.
        db.SaveColumnToDB(New Column(file) With {.Mnemonic = "Budget", .FirstHeader = "Budget", .BelongsToID = 0, .UseWhatEnum = UseWhat.numeric, .IsFreeField = True, .Position = 20, .Width = 15})
        db.FillColumns()
        Dim estimate As New Estimate2(file) With {.EstimateNumber = "E-001", .Title = "Bridge"}
        ' The estimate is saved both before and after its Budget value is set. The Guid handed
        ' back is read only after both saves.
        db.Save(estimate)
        estimate.SetFieldValue(db.LstColumns.First(Function(c) c.Mnemonic = "Budget"), "1234.5")
        db.Save(estimate)
        projectGuid = estimate.Guid
        db.RemoveAll()
        Return file
    End Function

    <Fact>
    Public Sub TheManagementDatabaseListsAnEstimateWithItsExtendedFields()
        Dim folder As String = Nothing, projectGuid As String = Nothing
        Dim api = QdapiTests.NewApi(folder)
        Dim file = NewManagementDatabase(folder, projectGuid)

        ' Reload order: columns first, then FillTables assigned to LstWorkBooks, then the estimate
        ' list refreshed from the file.
        Dim db As New DB_API(file)
        db.FillColumns()
        db.LstWorkBooks = db.FillTables()
        db.LstEstimates.Refresh(file)
        Dim budget = db.LstColumns.First(Function(c) c.Mnemonic = "Budget")
        Assert.Equal("E-001", Assert.Single(db.LstEstimates).EstimateNumber)
        ' The value was stored as the text "1234.5" and reads back as something CDbl turns into
        ' 1234.5.
        Assert.Equal(1234.5, CDbl(db.LstEstimates(0).GetFieldValue(budget)))

        ' the same through the user API macros use
        Dim userDb = QDVUserAPI.UserApiObjectFactory.CreateManagementDatabase(db, api, Nothing)
        Dim listed = Assert.Single(userDb.EstimateTable.Estimates)
        Assert.Equal("Bridge", listed.Title)
        Assert.Equal(1234.5, CDbl(listed.GetFieldValue("Budget")))
        db.RemoveAll()
    End Sub

    <Fact>
    Public Sub ANumberTypedAsTextIntoAnExtendedFieldReadsBackAsThatNumber()
        Dim folder As String = Nothing, projectGuid As String = Nothing
        QdapiTests.NewApi(folder)
        Dim file = NewManagementDatabase(folder, projectGuid)
        Dim db As New DB_API(file)
        db.FillColumns()
        Dim budget = db.LstColumns.First(Function(c) c.Mnemonic = "Budget")
        ' This estimate is never saved: SetFieldValue must return True, and the number must read
        ' back from the object itself.
        Dim estimate As New Estimate2(file) With {.EstimateNumber = "E-002"}
        Assert.True(estimate.SetFieldValue(budget, "99.5"))
        Assert.Equal(99.5, CDbl(estimate.GetFieldValue(budget)))
        db.RemoveAll()
    End Sub

    <Fact>
    Public Sub AFilterWithOnlySecondarySubtotalsStillListsTheEstimates()
        Dim folder As String = Nothing, projectGuid As String = Nothing
        QdapiTests.NewApi(folder)
        Dim file = NewManagementDatabase(folder, projectGuid)
        Dim db As New DB_API(file)
        db.FillColumns()
        db.LstWorkBooks = db.FillTables()
        db.LstEstimates.Refresh(file)
        Dim title = db.LstColumns.First(Function(c) c.BelongsToID = 0 AndAlso c.Mnemonic = "Title")
        ' The filter's only column filter is on Title and uses secondary subtotals. Its indexer,
        ' called with that column and True, must still yield E-001 among the Estimate2 rows.
        Dim filter As New Filter(file) With {.ColumnFilters = New List(Of ColumnFilter) From {New ColumnFilter With {.Col = title, .UseSecSubTotals = True}}}
        Assert.Contains(filter(title, True), Function(row) TypeOf row Is Estimate2 AndAlso CType(row, Estimate2).EstimateNumber = "E-001")
        db.RemoveAll()
    End Sub

    <Fact>
    Public Sub AMacroWhoseNameHasAQuoteIsSavedAgainOverItself()
        Dim folder As String = Nothing, projectGuid As String = Nothing
        QdapiTests.NewApi(folder)
        Dim file = NewManagementDatabase(folder, projectGuid)
        Dim db As New DB_API(file)
        ' Macro support is added before the first SaveMacro. The zip holds three arbitrary bytes,
        ' since only the stored record is checked.
        db.AddMacroSupportIfNeeded()
        Dim source = Path.Combine(folder, "macro.zip")
        IO.File.WriteAllBytes(source, {1, 2, 3})
        ' The name holds an apostrophe and is saved twice. The second save must replace the first,
        ' leaving one macro whose value is Second.
        db.SaveMacro("O'Neil", source, "First")
        db.SaveMacro("O'Neil", source, "Second")
        Assert.Equal("Second", Assert.Single(db.GetAllMacros()).Value)
        db.RemoveAll()
    End Sub

    <Fact>
    Public Sub AnEstimateIsLinkedToAManagedProjectThroughTheBridge()
        Dim folder As String = Nothing, projectGuid As String = Nothing
        Dim api = QdapiTests.NewApi(folder)
        Dim management = NewManagementDatabase(folder, projectGuid)
        Dim file = Path.Combine(folder, "linked.qdv")
        api.CreateEstimate(file, True)
        Dim es = api.OpenEstimate(file, 1, True)
        ' Source 0, the management file and the project Guid are written into the estimate, then
        ' read back below for the bridge to use.
        es.StoreProjectInfo(0, management, projectGuid)

        ' as the calculation engine (038 InitializeMgmtBridge, CodePoint.Initial) joins them
        Dim source As Integer, database As String = Nothing, projectID As String = Nothing
        es.GetProjectInfo(source, database, projectID)
        Dim bridge As IManagementBridge = New DatabaseManagement(es.MyAPI)
        bridge.Initialize(database, True, "", "")
        ' The free column shows up among the project columns under the key projects.budget.
        Assert.Contains("projects.budget", bridge.GetProjectColumns("").Keys)
        ' Assigning the project records this estimate's path, which GetProjectData then reports
        ' under projects.lastqdvpath.
        bridge.AssignProject(New Guid(projectID), es.FullPathOnDisk)
        Dim data = bridge.GetProjectData(New Guid(projectID), -1, New List(Of String) From {"projects.lastqdvpath", "projects.budget"})
        Assert.Equal(es.FullPathOnDisk, CStr(data("projects.lastqdvpath")))
        Assert.Equal(1234.5, CDbl(data("projects.budget")))
        bridge.UnAssignProject(New Guid(projectID))
        ' After UnAssignProject, the stored path converts to an empty string.
        Assert.Equal("", CStr(bridge.GetProjectData(New Guid(projectID), -1, New List(Of String) From {"projects.lastqdvpath"})("projects.lastqdvpath")))
        bridge.CloseConnection()
        es.CloseEstimate()
    End Sub

    <Fact>
    Public Sub PurgingTheHistoryOfAProjectWithoutHistoryKeepsTheProject()
        Dim folder As String = Nothing, projectGuid As String = Nothing
        Dim api = QdapiTests.NewApi(folder)
        Dim management = NewManagementDatabase(folder, projectGuid)
        Dim bridge As IManagementBridge = New DatabaseManagement(api)
        bridge.Initialize(management, True, "", "")
        ' The purge runs with both numeric arguments 0 on a project that never had a history. The
        ' project must still report the single version 0.
        bridge.PurgeProjectHistory(New Guid(projectGuid), 0, 0)
        Assert.Equal({0}, bridge.GetProjectVersions(New Guid(projectGuid)))
        bridge.CloseConnection()
    End Sub

    <Fact>
    Public Sub AnInactiveProMoPlusProjectIsNotReportedValid()
        ' A unique file name in the temp folder, so separate runs never share the database.
        Dim file = Path.Combine(Path.GetTempPath(), "pm_" & Guid.NewGuid().ToString("N") & ".s3db")
        ProMoPlus.Apps.PMGlobal.MasterConMgr = New LorsaTro.Data.ConnectionManager(LorsaTro.Data.EProvider.SQLite, file)
        ProMoPlus.Apps.PMGlobal.MasterConMgr.ExecuteNonQuery("CREATE TABLE projects (id INTEGER, isactive INTEGER, lastchgdate DATETIME)")
        ' Project 1 is stored inactive, with a last change equal to the UCC's ProjectLastChange,
        ' so the isactive column is the one difference from a current project.
        ProMoPlus.Apps.PMGlobal.MasterConMgr.ExecuteNonQuery("INSERT INTO projects VALUES (1, 0, '2024-01-01 10:00:00')")
        ProMoPlus.Apps.PMGlobal.PMDesc = New ProMoPlus.Apps.PMDescriptor(Nothing)
        ProMoPlus.Apps.PMGlobal.PMDesc.CurrentProject.id = 1
        Dim ucc As New ProMoPlus.Apps.UCC(Nothing, "") With {.ProjectLastChange = New Date(2024, 1, 1, 10, 0, 0)}
        Assert.False(ucc.IsCurrentProjectValid)
    End Sub

End Class
