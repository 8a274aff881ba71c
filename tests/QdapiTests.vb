' Tests the QDAPI library directly, with no window. NewApi gives each test an initialized Common
' rooted in a new temporary folder. Each test creates a file there, writes through one opened
' handle, then reads back through a second opening. The estimate and merge tests save and close
' before reopening, so only what reached the file is checked. The merge test builds a source and a
' destination estimate, drives frmMergeEstimate with scripted dialog answers, and then reads the
' destination's task header cost back from disk.
Imports System.IO
Imports QDAPI

Public Class QdapiTests

    ''' <summary>
    ''' The folder is returned ByRef so the caller can put its files beside the API's own paths. The
    ''' "N" GUID format gives 32 hex digits with no hyphens, so every call gets a new folder and
    ''' tests never share files.
    ''' </summary>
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
        ' The returned task key is kept and used again after reopening, so it must still name the
        ' same task once the file is saved and read back.
        Dim task = es.CreateNewSubTask(Estimate.RootTaskIndex)
        Dim info As New Estimate.TaskInfo
        es.GetTaskInfo(task, info)
        info.Description = "Walls" : info.Quantity = 5 : info.Unit = "m2"
        Assert.True(es.WriteTaskInfo(info, task))
        ' Makes room for one detail row at position 1 of the task. WriteRowInfo then fills it and
        ' returns an empty string when it succeeds, which the assertion checks.
        es.InsertRowsIntoDetail(task, 1, 1)
        Assert.Equal("", es.WriteRowInfo(New Dictionary(Of String, Object) From {{"Description", "Cable 3x2.5"}, {"Quantity", 12.5}}, task, 1))
        es.SetInformation("BoQZoomA", 123, "", False, False)
        es.SaveEstimate(file, True)
        es.CloseEstimate()

        Dim again = api.OpenEstimate(file, 1, True)
        ' The count is 2: the BoQ's root plus the one sub-task created above.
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
        ' CreateArticle with only a code is expected to throw QDAPIException on the second
        ' opening, rather than add an article.
        Assert.Throws(Of QDAPIException)(Sub() again.CreateArticle("X"))
    End Sub

    ''' <summary>
    ''' The merge of estimates (022 frmMergeEstimate) on two files the window opens itself: the user copies the tasks
    ''' of the source into the matching tasks of the destination and closes the window. The destination file keeps the
    ''' task computed with the copied row.
    ''' </summary>
    <Fact>
    Public Sub TheMergeOfEstimatesKeepsTheCopiedTasksComputedInTheDestinationFile()
        Dim folder As String = Nothing
        Dim api = NewApi(folder)
        Dim files As New List(Of String)
        ' The key left after the loop comes from the destination iteration, which is the file
        ' reopened at the end.
        Dim task As String = Nothing
        For Each name In {"source", "destination"}
            Dim file = Path.Combine(folder, name & ".qdv")
            api.CreateEstimate(file, True)
            Dim es = api.OpenEstimate(file, 1, True)
            task = es.CreateNewSubTask(Estimate.RootTaskIndex)
            Dim info As New Estimate.TaskInfo
            es.GetTaskInfo(task, info)
            info.Description = "Walls"
            es.WriteTaskInfo(info, task)
            If name = "source" Then
                es.InsertRowsIntoDetail(task, 1, 1)
                es.WriteRowInfo(New Dictionary(Of String, Object) From {{"Description", "Cable 3x2.5"}, {"Quantity", 3.0}, {"MATERIAL_CostPerUnit", 10.0}}, task, 1)
            End If
            es.SaveEstimate(file, True)
            es.CloseEstimate()
            files.Add(file)
        Next
        ' The queue order is source then destination, the same order in which the merge window
        ' asks for the files.
        Dim toOpen As New Queue(Of String)(files)
        Dim shown As New List(Of String)
        ' the two file dialogs get the source and then the destination; the question is answered Yes
        Dim t = EstimateWindowTests.AnswerDialogsSoon(shown,
            Function(f)
                ' Peek comes before Dequeue, so a dialog that does not take a file name leaves the
                ' name waiting for the next dialog.
                If toOpen.Count > 0 AndAlso EstimateWindowTests.TypeFileName(f, toOpen.Peek()) Then
                    toOpen.Dequeue()
                    Return True
                End If
                Dim yes = f.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = "Yes")
                ' A form with no pending file name and no Yes button is not answered here.
                If yes Is Nothing Then Return False
                yes.PerformClick()
                Return True
            End Function)
        Dim form As New LorsaTro.Ui.frmMergeEstimate(api)
        Try
            form.Show()
            CType(EstimateModulesTests.Friendly(form, "btnSelectEstimates"), Button).PerformClick()
            For Each tree In {"twSource", "twDest"}
                Dim tw = CType(EstimateModulesTests.Friendly(form, tree), TreeView)
                ' The root node of each tree is selected so that the copy works on the matching
                ' tasks from the top of both trees.
                tw.SelectedNode = tw.Nodes(0)
            Next
            CType(EstimateModulesTests.Friendly(form, "btnCopyMatchingTasks"), Button).PerformClick()
        Finally
            ' The answering timer is stopped before the form closes, including when a click
            ' throws, so no scripted answer reaches a later test.
            t.Stop()
            form.Close()
        End Try
        Console.WriteLine("shown: " & String.Join(" | ", shown))
        Dim again = api.OpenEstimate(files(1), 1, True)
        ' Only the TotalCost key is seeded. Row 0 is the task's header row, where the copied row's
        ' cost is summed.
        Dim row As New Dictionary(Of String, Object) From {{"TotalCost", Nothing}}
        again.GetRowInfo(task, 0, Estimate.GetRowInfoMode.Normal, row)
        again.CloseEstimate()
        ' the header row of the task: 3 cables at 10
        Assert.Equal(30.0, CDbl(row("TotalCost")))
    End Sub

End Class
