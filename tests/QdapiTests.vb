Imports System.IO
Imports QDAPI

Public Class QdapiTests

    Friend Shared Function NewApi(ByRef folder As String) As Common
        folder = Path.Combine(Path.GetTempPath(), "qdapi_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim api As New Common()
        api.InitializeAPI(Path.Combine(folder, "user"), "Tests", "1.0", Path.Combine(folder, "temp"), Path.Combine(folder, "cache"),
                          Path.Combine(folder, "db"), Path.Combine(folder, "log"), Common.Usage.MainApplication, True, True, "")
        Return api
    End Function

    <Fact>
    Public Sub ANewEstimateGivesBackItsWbsMinutesAndSettings()
        Dim folder As String = Nothing
        Dim api = NewApi(folder)
        Dim file = Path.Combine(folder, "new.qdv")
        api.CreateEstimate(file, True)
        Dim es = api.OpenEstimate(file, 1, True)
        Dim task = es.CreateNewSubTask(Estimate.RootTaskIndex)
        Dim info As New Estimate.TaskInfo
        es.GetTaskInfo(task, info)
        info.Description = "Walls" : info.Quantity = 5 : info.Unit = "m2"
        Assert.True(es.WriteTaskInfo(info, task))
        es.InsertRowsIntoDetail(task, 1, 1)
        Assert.Equal("", es.WriteRowInfo(New Dictionary(Of String, Object) From {{"Description", "Cable 3x2.5"}, {"Quantity", 12.5}}, task, 1))
        es.SetInformation("BoQZoomA", 123, "", False, False)
        es.SaveEstimate(file, True)
        es.CloseEstimate()

        Dim again = api.OpenEstimate(file, 1, True)
        Assert.Equal(2, again.GetRecordCountInBoQ())
        Dim back As New Estimate.TaskInfo
        again.GetTaskInfo(task, back)
        Assert.Equal("Walls", back.Description)
        Assert.Equal(5.0, back.Quantity)
        Dim row As New Dictionary(Of String, Object)
        again.GetRowInfo(task, 1, Estimate.GetRowInfoMode.Normal, row)
        Assert.Equal("Cable 3x2.5", row("Description"))
        Assert.Equal(12.5, CDbl(row("Quantity")))
        Assert.Equal(123.0, again.GetInformationValue("BoQZoomA"))
        again.CloseEstimate()
    End Sub

    <Fact>
    Public Sub AnArticleDatabaseGivesBackItsArticles()
        Dim folder As String = Nothing
        Dim api = NewApi(folder)
        Dim file = Path.Combine(folder, "articles.qdb")
        Common.CreateArticleDatabase(file, True)
        Dim db = api.OpenArticleDatabase(file, False)
        db.CreateArticle("C325", "Cable 3x2.5", "Cables")
        Dim again = api.OpenArticleDatabase(file, True)
        Dim id = again.FindArticle("C325")
        Assert.True(id.HasValue)
        Dim fields As New Dictionary(Of String, Object)
        again.GetArticleInfo(id.Value, fields, False)
        Assert.Equal("Cable 3x2.5", fields("Description"))
        Assert.Throws(Of QDAPIException)(Sub() again.CreateArticle("X"))
    End Sub

End Class
