Imports System.IO
Imports System.Reflection
Imports QDAPI
Imports LorsaTroGroupManager

''' <summary>
''' The set manager (040) and the article manager (021) as the program reaches them from behind the licence check:
''' a .grp or .qdb file opened through the estimate handler, the managers' own buttons and lists.
''' </summary>
Public Class SetManagerTests

    Friend Shared Sub Pump(ms As Integer)
        Dim until = Date.Now.AddMilliseconds(ms)
        While Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    Private Shared Sub Report(shown As List(Of String))
        Console.WriteLine("shown: " & String.Join(" | ", shown))
        Console.WriteLine("silent: " & String.Join(" | ", If(Common.GetSilentMessageStack(), {})))
        Common.EmptySilentMessageStack()
        If File.Exists(Common.ErrorFileName) Then
            Console.WriteLine(File.ReadAllText(Common.ErrorFileName))
            File.Delete(Common.ErrorFileName)
        End If
    End Sub

    ''' <summary>
    ''' The program with what its main window reads in its Load (shown by the program once the licence check is passed; not shown here):
    ''' the table of its ribbon controls, which every window's ribbon update reads.
    ''' </summary>
    Friend Shared Function TheProgram() As EstimateWindowTests.Program
        Dim p = EstimateWindowTests.TheProgram()
        Dim controlInfo = GetType(Elegant.Ui.MainForm).GetField("ControlInfoMain", BindingFlags.Instance Or BindingFlags.NonPublic)
        If controlInfo.GetValue(p.MainWindow) Is Nothing Then
            controlInfo.SetValue(p.MainWindow, p.Api.LoadControlInfo("GUI_Controls_" & p.MainWindow.CurrentQDVModule.ToString & ".xlsx"))
        End If
        Return p
    End Function

    ''' <summary>A set database with the sets REF1..REF3, each holding the default set workbook.</summary>
    Friend Shared Function NewSetDatabase(api As Common, folder As String) As String
        Dim file = Path.Combine(folder, "sets_" & Guid.NewGuid().ToString("N").Substring(0, 6) & ".grp")
        Common.CreateGroupDataBase(file, True)
        Dim db = api.OpenGroupDatabase(file, False)
        For i = 1 To 3
            Dim id = db.CreateGroup("REF" & i, "Set number " & i, "FAM" & i)
            Dim image = MelneRia.clGroupSupport.CreateDefaultWbook(Nothing, 0, False, False, False)
            db.WriteGroupInfo(New Dictionary(Of String, Object) From {{"RowID", id}, {"SetImage", api.CompressByteArray(image, "MyName")}})
        Next
        db.Close()
        Return file
    End Function

    Private Shared Function RowOf(manager As frmSetManager, reference As String) As Integer
        Dim sheet As SpreadsheetGear.IWorksheet = EstimateModulesTests.Friendly(manager, "GroupSheet")
        Dim column As Integer = EstimateModulesTests.Friendly(manager, "ColReference")
        For row = 1 To CInt(EstimateModulesTests.Friendly(manager, "MaxRow"))
            If sheet.Cells(row, column).Text = reference Then Return row
        Next
        Return -1
    End Function

    ''' <summary>Opens the set database as the program does for a .grp file (the ribbon's Open, the command line): an editing set manager.</summary>
    Private Shared Function OpenSetManager(p As EstimateWindowTests.Program, file As String) As frmSetManager
        p.Handler.CallOpenFileForQDBAndGRPCommandLine(file)
        Pump(300)
        Return clSetManagement.GroupManagers.SingleOrDefault(Function(m) m.GetdatabaseName.ToLower = file.ToLower)
    End Function

    Friend Shared Sub SelectSet(manager As frmSetManager, reference As String)
        Dim list As MelneRia.MyWorkbookView = EstimateModulesTests.Friendly(manager, "wbView1")
        Dim sheet As SpreadsheetGear.IWorksheet = EstimateModulesTests.Friendly(manager, "GroupSheet")
        list.RangeSelection = sheet.Cells(RowOf(manager, reference), CInt(EstimateModulesTests.Friendly(manager, "ColReference"))).EntireRow
        Pump(300)
    End Sub

    <Fact>
    Public Sub ASetDatabaseOpensAndItsSetsAreBrowsedAndFiltered()
        Dim p = TheProgram()
        Dim file = NewSetDatabase(p.Api, p.Folder)
        Dim shown As New List(Of String)
        Dim t = EstimateWindowTests.AnswerDialogsSoon(shown)
        Dim manager As frmSetManager = Nothing
        Try
            manager = OpenSetManager(p, file)
            Assert.NotNull(manager)
            Assert.Same(p.MainWindow, manager.MdiParent)
            Assert.Equal(4, CInt(EstimateModulesTests.Friendly(manager, "MaxRow")))
            Dim row2 = RowOf(manager, "REF2")
            Assert.True(row2 > 1)

            ' browse: selecting a set in the list loads its workbook
            SelectSet(manager, "REF2")
            Dim db = p.Api.OpenGroupDatabase(file, True)
            Assert.Equal(db.GetGroupRowID("REF2"), CLng(EstimateModulesTests.Friendly(manager, "CurrentGroupID")))
            db.Close()

            ' filter: a filter picked in the filter list keeps the sets whose sort column (the description) matches
            Dim filter As Elegant.Ui.ComboBox = EstimateModulesTests.Friendly(manager, "cmbFilter")
            filter.Items.Add("*2")
            filter.SelectedIndex = filter.Items.Count - 1
            Pump(200)
            Report(shown)
            Assert.Equal(2, CInt(EstimateModulesTests.Friendly(manager, "MaxRow")))
            Assert.Equal(2, RowOf(manager, "REF2"))
        Finally
            t.Stop()
            If manager IsNot Nothing Then manager.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheWorkbookOfASetIsEditedAndStored()
        Dim p = TheProgram()
        Dim file = NewSetDatabase(p.Api, p.Folder)
        Dim shown As New List(Of String)
        Dim t = EstimateWindowTests.AnswerDialogsSoon(shown)
        Dim manager As frmSetManager = Nothing
        Try
            manager = OpenSetManager(p, file)
            SelectSet(manager, "REF3")
            Dim editedId As Long = CLng(EstimateModulesTests.Friendly(manager, "CurrentGroupID"))
            ' the set's articles are typed into the first sheet of its workbook (row 2: quantity, description, reference)
            Dim content As MelneRia.MyWorkbookView = EstimateModulesTests.Friendly(manager, "wbView2")
            ' the user clicks into the workbook of the set (the main window is not shown, so focus is raised by hand)
            GetType(Control).GetMethod("OnGotFocus", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(content, {EventArgs.Empty})
            Dim connector As MelneRia.clGuiConnector = EstimateModulesTests.Friendly(manager, "clMyGuiConnector2")
            Dim articles = content.ActiveWorkbook.Worksheets(0)
            Assert.True(connector.EndEdit(articles.Cells(2, 2), "ART-1"))
            Assert.True(connector.EndEdit(articles.Cells(2, 1), "Edited article"))
            Assert.True(connector.EndEdit(articles.Cells(2, 0), "3"))
            ' going to another set stores the workbook
            SelectSet(manager, "REF1")
            Report(shown)
            Dim db = p.Api.OpenGroupDatabase(file, True)
            Dim stored = db.GetSetContent(editedId)
            db.Close()
            Assert.Equal("ART-1", stored.Articles.Single().Reference)
            Assert.Equal(3.0, stored.Articles.Single().Quantity)
        Finally
            t.Stop()
            If manager IsNot Nothing Then manager.Close()
        End Try
    End Sub

    <Fact>
    Public Sub MoreArticlesThanSelectedRowsAreAddedAfterTheReplacedRows()
        Dim p = TheProgram()
        Dim file = NewSetDatabase(p.Api, p.Folder)
        Dim shown As New List(Of String)
        Dim t = EstimateWindowTests.AnswerDialogsSoon(shown)
        Dim manager As frmSetManager = Nothing
        Try
            manager = OpenSetManager(p, file)
            SelectSet(manager, "REF1")
            Dim content As MelneRia.MyWorkbookView = EstimateModulesTests.Friendly(manager, "wbView2")
            Dim articles = content.ActiveWorkbook.Worksheets(0)
            Dim image = Function(refs As String()) As ArticleDatabase.ArticlesImage
                            Dim img As New ArticleDatabase.ArticlesImage
                            For Each r In refs
                                img.Articles.Add(New ArticleDatabase.ArticlesImage.ArticlesImg With {.Reference = r, .Description = r, .Quantity = 1})
                            Next
                            Return img
                        End Function
            Dim completed As Boolean
            ' the article manager's Insert on the header row: A and B become the set's articles
            content.RangeSelection = articles.Cells(0, 0).EntireRow
            manager.DetailCopyArticles(Nothing, image({"A", "B"}), False, completed)
            ' its Insert with replace of X, Y and Z over both rows: Z follows them
            content.RangeSelection = articles.Range(2, 0, 3, 0).EntireRow
            completed = False
            manager.DetailCopyArticles(Nothing, image({"X", "Y", "Z"}), True, completed)
            Report(shown)
            Assert.True(completed)
            Assert.Equal({"X", "Y", "Z", ""}, Enumerable.Range(2, 4).Select(Function(r) articles.Cells(r, 2).Text))
        Finally
            t.Stop()
            If manager IsNot Nothing Then manager.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheSetListGetsItsScrollBarBackWhenTheInRowWorkbookCloses()
        Dim p = TheProgram()
        Dim file = NewSetDatabase(p.Api, p.Folder)
        Dim shown As New List(Of String)
        Dim t = EstimateWindowTests.AnswerDialogsSoon(shown)
        Dim manager As frmSetManager = Nothing
        Try
            manager = OpenSetManager(p, file)
            SelectSet(manager, "REF2")
            Dim list As MelneRia.MyWorkbookView = EstimateModulesTests.Friendly(manager, "wbView1")
            ' the user creates the in-row workbook of REF2, then closes it
            GetType(frmSetManager).GetMethod("CreateInRowWorkbook", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(manager, Nothing)
            Pump(300)
            Dim embedded = EstimateModulesTests.Friendly(manager, "clEmbed")
            Assert.NotNull(embedded)
            Assert.False(list.ActiveWorkbookWindowInfo.DisplayHorizontalScrollBar)
            CType(EstimateModulesTests.Friendly(embedded, "CloseToolStripMenuItem"), ToolStripMenuItem).PerformClick()
            Pump(300)
            Report(shown)
            Assert.Null(EstimateModulesTests.Friendly(manager, "clEmbed"))
            Assert.True(list.ActiveWorkbookWindowInfo.DisplayHorizontalScrollBar)
        Finally
            t.Stop()
            If manager IsNot Nothing Then manager.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheSetManagerSwitchesBetweenReducedStandardAndEditingViews()
        Dim p = TheProgram()
        Dim file = NewSetDatabase(p.Api, p.Folder)
        Dim shown As New List(Of String)
        Dim t = EstimateWindowTests.AnswerDialogsSoon(shown)
        Dim manager As frmSetManager = Nothing
        Try
            ' as an estimate opens the set database of one of its rows (037 clMinutes): a window of the main window
            manager = clSetManagement.OpenGroupManager(0, file, file, p.Api)
            Assert.Equal(LorsaTro.Common.ViewMode.Standard, manager.CurrentViewMode)
            Assert.Same(p.MainWindow, manager.Owner)
            CType(EstimateModulesTests.Friendly(manager, "btnReducedView"), Elegant.Ui.Button).PerformClick()
            Assert.Equal(LorsaTro.Common.ViewMode.Reduced, manager.CurrentViewMode)
            Assert.Equal(New Drawing.Size(242, 70), manager.Size)
            CType(EstimateModulesTests.Friendly(manager, "btnStandardView"), Elegant.Ui.Button).PerformClick()
            Assert.Equal(LorsaTro.Common.ViewMode.Standard, manager.CurrentViewMode)
            ' the editing view is a new manager, a child window of the main window
            CType(EstimateModulesTests.Friendly(manager, "btnEditingView"), Elegant.Ui.Button).PerformClick()
            Pump(300)
            Report(shown)
            manager = clSetManagement.GroupManagers.Single(Function(m) m.GetdatabaseName.ToLower = file.ToLower)
            Assert.Equal(LorsaTro.Common.ViewMode.Editing, manager.CurrentViewMode)
            Assert.Same(p.MainWindow, manager.MdiParent)
        Finally
            t.Stop()
            If manager IsNot Nothing Then manager.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AClickOnTheFieldNameOfAnEmptyColumnInTheEditingViewGivesNoError()
        Dim p = TheProgram()
        Dim file = NewSetDatabase(p.Api, p.Folder)
        Dim shown As New List(Of String)
        Dim t = EstimateWindowTests.AnswerDialogsSoon(shown)
        Dim manager As frmSetManager = Nothing
        Try
            manager = OpenSetManager(p, file)
            Assert.Equal(LorsaTro.Common.ViewMode.Editing, manager.CurrentViewMode)
            Dim list As MelneRia.MyWorkbookView = EstimateModulesTests.Friendly(manager, "wbView1")
            Dim sheet As SpreadsheetGear.IWorksheet = EstimateModulesTests.Friendly(manager, "GroupSheet")
            Dim before = EstimateModulesTests.ErrorLength()
            ' row 1 (the field names) of a column right of the used ones
            list.RangeSelection = sheet.Cells(1, sheet.UsedRange.Column + sheet.UsedRange.ColumnCount + 1)
            Pump(200)
            Dim errors = EstimateModulesTests.ErrorsSince(before)
            Report(shown)
            Assert.Equal("", errors)
            Assert.True(CBool(EstimateModulesTests.Friendly(manager, "ColumnSelected")))
        Finally
            t.Stop()
            If manager IsNot Nothing Then manager.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ASetIsInsertedIntoTheMinutesAndANewSetIsCreatedFromThem()
        Dim p = TheProgram()
        ' a set database in the first database folder of the program (as set in its options), where the selection dialog lists it
        If p.Api.GetDatabasePath(1) = "" Then p.Api.WriteDatabasePath(1, Path.Combine(p.Folder, "databases"))
        Directory.CreateDirectory(p.Api.GetDatabasePath(1))
        Dim file = NewSetDatabase(p.Api, p.Api.GetDatabasePath(1))
        Dim shown As New List(Of String)
        Dim w = EstimateWindowTests.OpenNewEstimateWindow(shown)
        Report(shown)
        Assert.NotNull(w)
        Dim t As Timer = Nothing
        Try
            ' a task (the ribbon's Insert sub-task) with one new minute row (the ribbon's Insert row after its header), in the minutes view
            w.Form_Activate(Nothing, Nothing)
            w.TreeView1.SelectedNode = w.TreeView1.Nodes(0)
            Elegant.Ui.ApplicationCommands.InsertSubTask.Execute()
            w.SelectMainView("M")
            Pump(200)
            Dim minutes = w.wbViewMinutes.ActiveWorkbook.Worksheets(0)
            ' rows 2 and 3: the headers of the estimate and of the task
            w.wbViewMinutes.RangeSelection = minutes.Cells(3, 1)
            Elegant.Ui.ApplicationCommands.InsertRowAfter.Execute()
            Pump(200)
            w.wbViewMinutes.RangeSelection = minutes.Cells(4, 1)
            Pump(200)
            ' the set manager of the database, as the estimate opens it: REF2 is inserted at the selected row
            ' (the window that follows the insertion closes itself when done)
            t = EstimateWindowTests.AnswerDialogsSoon(shown, Function(f)
                                                                 If TypeOf f IsNot Quick_Devis.NET.frmInsertSetFollowUp Then Return False
                                                                 ' an error of the insertion (shown in the window) waits for Continue or Stop: stopped
                                                                 If CType(EstimateModulesTests.Friendly(f, "txtError"), TextBox).Visible AndAlso CType(EstimateModulesTests.Friendly(f, "txtError"), TextBox).Text <> "" Then CType(EstimateModulesTests.Friendly(f, "btnStop"), Button).PerformClick()
                                                                 Return True
                                                             End Function)
            Dim manager = clSetManagement.OpenGroupManager(0, file, file, p.Api)
            SelectSet(manager, "REF2")
            CType(EstimateModulesTests.Friendly(manager, "btnIns"), Elegant.Ui.Button).PerformClick()
            Pump(500)
            manager.Close()
            t.Stop()
            Assert.Equal({"Set number 2", "REF2"}, {minutes.Cells(4, 1).Text, minutes.Cells(4, 2).Text})
            Assert.Equal("", minutes.Cells(5, 1).Text)

            ' that row recorded as a new set of the database
            w.wbViewMinutes.RangeSelection = minutes.Cells(4, 1)
            Pump(200)
            ' Record set: the set database is picked in the selection dialog, the new set gets its reference in the creation dialog
            t = EstimateWindowTests.AnswerDialogsSoon(shown, Function(f)
                                                                 If TypeOf f Is MelneRia.frmSelectDatabase Then
                                                                     Dim list As ListView = EstimateModulesTests.Friendly(f, "lwDatabases")
                                                                     Dim item = list.Items.Cast(Of ListViewItem).FirstOrDefault(Function(it) CStr(it.Tag).EndsWith(Path.GetFileName(file)))
                                                                     If item Is Nothing Then Return False
                                                                     item.Selected = True
                                                                     CType(EstimateModulesTests.Friendly(f, "btnOpen"), Button).PerformClick()
                                                                     Return True
                                                                 ElseIf TypeOf f Is frmCreateSet Then
                                                                     Dim sheet As SpreadsheetGear.IWorksheet = EstimateModulesTests.Friendly(f, "GroupSheet")
                                                                     Dim editRow As Integer = EstimateModulesTests.Friendly(f, "EditRow")
                                                                     sheet.Cells(editRow, CInt(EstimateModulesTests.Friendly(f, "ColReference"))).Value = "NEWSET"
                                                                     ' "keep depths" unticked: the row is content, not the set's own row
                                                                     sheet.Cells(editRow, CInt(EstimateModulesTests.Friendly(f, "ColKeepDepth"))).Value = False
                                                                     CType(EstimateModulesTests.Friendly(f, "btnOK"), Button).PerformClick()
                                                                     Return True
                                                                 End If
                                                                 Return False
                                                             End Function)
            Elegant.Ui.ApplicationCommands.RecordSet.Execute()
            Pump(300)
            Report(shown)
            Dim db = p.Api.OpenGroupDatabase(file, True)
            Dim id = db.GetGroupRowID("NEWSET")
            Dim content = db.GetSetContent(id)
            db.Close()
            Assert.Equal({"REF2"}, content.Articles.Select(Function(a) a.Reference).ToArray())
        Finally
            If t IsNot Nothing Then t.Stop()
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>An article database with the articles CAB-1, CAB-2 and BOX-1.</summary>
    Private Shared Function NewArticleDatabase(api As Common, folder As String) As String
        Dim file = Path.Combine(folder, "articles_" & Guid.NewGuid().ToString("N").Substring(0, 6) & ".qdb")
        Common.CreateArticleDatabase(file, True)
        Dim db = api.OpenArticleDatabase(file, False)
        db.CreateArticle("CAB-1", "Cable 3x1.5", "Cables")
        db.CreateArticle("CAB-2", "Cable 3x2.5", "Cables")
        db.CreateArticle("BOX-1", "Junction box", "Boxes")
        db.Close()
        Return file
    End Function

    ''' <summary>Opens the article database as the program does for a .qdb file (the ribbon's Open, the command line).</summary>
    Private Shared Function OpenArticleManager(p As EstimateWindowTests.Program, file As String) As SyveVik.frmArticleManager
        p.Handler.CallOpenFileForQDBAndGRPCommandLine(file)
        Pump(300)
        Return SyveVik.clArticleManagement.ArticleManagers.SingleOrDefault(Function(m) m.FullPathToDb.ToLower = file.ToLower)
    End Function

    <Fact>
    Public Sub AnArticleDatabaseOpensAndAnArticleIsFound()
        Dim p = TheProgram()
        Dim file = NewArticleDatabase(p.Api, p.Folder)
        Dim shown As New List(Of String)
        Dim t = EstimateWindowTests.AnswerDialogsSoon(shown)
        Dim manager As SyveVik.frmArticleManager = Nothing
        Try
            manager = OpenArticleManager(p, file)
            Assert.NotNull(manager)
            Dim ww As Object = EstimateModulesTests.Friendly(manager, "ww")
            ' find: typing in the search box goes to the first article whose sort column (the reference) starts so
            Dim search As Elegant.Ui.TextBox = EstimateModulesTests.Friendly(manager, "txtField")
            search.Text = "CAB-2"
            Pump(1000)
            Assert.Equal("Cable 3x2.5", CStr(ww.GetCurrentFieldValue("Description")))
            ' filter: a filter picked in the filter list keeps the matching articles only
            Dim filter As Elegant.Ui.ComboBox = EstimateModulesTests.Friendly(manager, "cmbFilter")
            filter.Items.Add("CAB*")
            filter.SelectedIndex = filter.Items.Count - 1
            Pump(300)
            Dim sheet As SpreadsheetGear.IWorksheet = ww.ActiveWorksheet
            Dim first As Integer = ww.FirstDataRow
            Assert.Equal({"CAB-1", "CAB-2", ""}, Enumerable.Range(first, 3).Select(Function(r) sheet.Cells(r, 1).Text))
        Finally
            t.Stop()
            If manager IsNot Nothing Then manager.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CtrlEndInAListOfFewArticlesShowsThem()
        Dim p = TheProgram()
        Dim file = NewArticleDatabase(p.Api, p.Folder)
        Dim shown As New List(Of String)
        Dim t = EstimateWindowTests.AnswerDialogsSoon(shown)
        Dim manager As SyveVik.frmArticleManager = Nothing
        Try
            manager = OpenArticleManager(p, file)
            Dim ww As Object = EstimateModulesTests.Friendly(manager, "ww")
            Dim reader As Object = EstimateModulesTests.Friendly(EstimateModulesTests.Friendly(ww, "Scrolling"), "reader")
            Dim sheet As SpreadsheetGear.IWorksheet = ww.ActiveWorksheet
            Dim first As Integer = ww.FirstDataRow
            ' the search goes to CAB-1: the list starts there
            Dim search As Elegant.Ui.TextBox = EstimateModulesTests.Friendly(manager, "txtField")
            search.Text = "CAB-1"
            Pump(1000)
            Assert.Equal({"CAB-1", "CAB-2", ""}, Enumerable.Range(first, 3).Select(Function(r) sheet.Cells(r, 1).Text))
            ' Ctrl+End: with fewer than five articles the list shows them all from the first one
            reader.ScrollEnd()
            Pump(300)
            Report(shown)
            Assert.Equal({"BOX-1", "CAB-1", "CAB-2"}, Enumerable.Range(first, 3).Select(Function(r) sheet.Cells(r, 1).Text))
        Finally
            t.Stop()
            If manager IsNot Nothing Then manager.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AnArticleGetsAnInRowWorkbookWithNoEstimateOpen()
        Dim p = TheProgram()
        Dim file = NewArticleDatabase(p.Api, p.Folder)
        Dim shown As New List(Of String)
        Dim t = EstimateWindowTests.AnswerDialogsSoon(shown)
        Dim manager As SyveVik.frmArticleManager = Nothing
        Try
            manager = OpenArticleManager(p, file)
            Dim search As Elegant.Ui.TextBox = EstimateModulesTests.Friendly(manager, "txtField")
            search.Text = "CAB-2"
            Pump(1000)
            ' the user creates the in-row workbook of CAB-2: it opens in the embedded view
            manager.CreateInRowWorkbook()
            Pump(300)
            Report(shown)
            Assert.NotNull(EstimateModulesTests.Friendly(manager, "clEmbed"))
            Dim view As SpreadsheetGear.Windows.Forms.WorkbookView = EstimateModulesTests.Friendly(manager, "wbViewEmbedded")
            Assert.True(view.Visible)
            Assert.NotNull(view.ActiveWorkbook)
        Finally
            ' the user closes the in-row workbook (its commands leave the ribbon), then the manager
            Dim embedded = If(manager Is Nothing, Nothing, EstimateModulesTests.Friendly(manager, "clEmbed"))
            If embedded IsNot Nothing Then CType(EstimateModulesTests.Friendly(embedded, "CloseToolStripMenuItem"), ToolStripMenuItem).PerformClick()
            t.Stop()
            If manager IsNot Nothing Then manager.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AnArticleIsEditedInTheEditingViewAndStored()
        Dim p = TheProgram()
        Dim file = NewArticleDatabase(p.Api, p.Folder)
        Dim shown As New List(Of String)
        ' an estimate is open: the editing view joins its window among the main window's children
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Dim t = EstimateWindowTests.AnswerDialogsSoon(shown)
        Dim manager As SyveVik.frmArticleManager = Nothing
        Try
            manager = OpenArticleManager(p, file)
            Dim ww As Object = EstimateModulesTests.Friendly(manager, "ww")
            CType(EstimateModulesTests.Friendly(manager, "btnEditingView"), Elegant.Ui.Button).PerformClick()
            Pump(200)
            Report(shown)
            Assert.True(CBool(ww.EditMode))
            Assert.Same(p.MainWindow, manager.MdiParent)
            Dim search As Elegant.Ui.TextBox = EstimateModulesTests.Friendly(manager, "txtField")
            search.Text = "CAB-2"
            Pump(1000)
            ' the user gives CAB-2 a new description
            Dim sheet As SpreadsheetGear.IWorksheet = ww.ActiveWorksheet
            Dim header As Integer = CInt(ww.FirstDataRow) - 1
            Dim column = Enumerable.Range(0, 20).First(Function(c) sheet.Cells(header, c).Text = "Description")
            Dim row As Integer = ww.ActiveCell.Row
            Assert.True(TypeIntoCell(ww, row, column, "Cable 3x4"))
            Report(shown)
            Assert.Equal("Cable 3x4", sheet.Cells(row, column).Text)
            Dim db = p.Api.OpenArticleDatabase(file, True)
            Dim info As Dictionary(Of String, Object) = Nothing
            db.GetArticleInfo(db.FindArticle("CAB-2").Value, info, True)
            db.Close()
            Assert.Equal("Cable 3x4", CStr(info("Description")))
        Finally
            t.Stop()
            If manager IsNot Nothing Then manager.Close()
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub TheArticlesAreExportedToAWorkbook()
        Dim p = TheProgram()
        Dim file = NewArticleDatabase(p.Api, p.Folder)
        Dim shown As New List(Of String)
        Dim manager As SyveVik.frmArticleManager = Nothing
        Dim before = Directory.GetFiles(p.Api.GeneralTempDirectory, "*.xlsx")
        ' the export dialog is answered with its OK button (the whole database)
        Dim t = EstimateWindowTests.AnswerDialogsSoon(shown, Function(f)
                                                                 If TypeOf f IsNot SyveVik.frmArticleExport Then Return False
                                                                 CType(EstimateModulesTests.Friendly(f, "btnOk"), Button).PerformClick()
                                                                 Return True
                                                             End Function)
        Try
            manager = OpenArticleManager(p, file)
            CType(EstimateModulesTests.Friendly(manager, "btnExport"), Elegant.Ui.Button).PerformClick()
            Report(shown)
            Dim exported = Directory.GetFiles(p.Api.GeneralTempDirectory, "*.xlsx").Except(before).Single()
            Dim book = SpreadsheetGear.Factory.GetWorkbook(exported)
            Dim sheet = book.Worksheets(0)
            Dim references = Enumerable.Range(0, 10).Select(Function(r) sheet.Cells(r, 0).Text).Where(Function(x) x <> "").ToList()
            book.Close()
            Console.WriteLine(String.Join("|", references))
            Assert.Equal({"Reference", "BOX-1", "CAB-1", "CAB-2"}, references)
        Finally
            t.Stop()
            If manager IsNot Nothing Then manager.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The estimate's Build contract database with its contract articles appended to the sets: the user declines the
    ''' contract database; the sets, which take their prices from it, are not built, and no error is shown.
    ''' </summary>
    <Fact>
    Public Sub SetsPricedByTheContractDatabaseAreNotBuiltWhenItIsDeclined()
        Dim p = TheProgram()
        If p.Api.GetDatabasePath(1) = "" Then p.Api.WriteDatabasePath(1, Path.Combine(p.Folder, "databases"))
        Directory.CreateDirectory(p.Api.GetDatabasePath(1))
        Dim sets = NewSetDatabase(p.Api, p.Api.GetDatabasePath(1))
        ' picked in this order: the sets, the contract articles, the cost articles
        Dim picks As New Queue(Of String)({sets, NewArticleDatabase(p.Api, p.Api.GetDatabasePath(1)), NewArticleDatabase(p.Api, p.Api.GetDatabasePath(1))})
        Dim w = EstimateWindowTests.NewEstimateInFront()
        Try
            ' a task of the WBS, inserted from the tree as the user does
            w.TreeView1.SelectedNode = w.TreeView1.Nodes(0)
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.InsertSubTask)
            Dim before = EstimateModulesTests.ErrorLength()
            Dim state = ""
            Dim shown = EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.BuildContractDatabase,
                Function(f)
                    If TypeOf f Is MelneRia.frmSelectDatabase Then
                        Dim item = CType(EstimateModulesTests.Friendly(f, "lwDatabases"), ListView).Items.Cast(Of ListViewItem).FirstOrDefault(Function(it) CStr(it.Tag).EndsWith(Path.GetFileName(picks.Peek())))
                        If item Is Nothing Then Return False
                        picks.Dequeue()
                        item.Selected = True
                        CType(EstimateModulesTests.Friendly(f, "btnOpen"), Button).PerformClick()
                        Return True
                    ElseIf f.GetType().Name = "MessageBoxForm" Then
                        ' the question on the contract database answered No
                        f.Controls.OfType(Of Button).Single(Function(b) b.Text = "No").PerformClick()
                        Return True
                    ElseIf TypeOf f Is Quick_Devis.NET.frmContractBuild Then
                        ' the rows of a set build, all recorded
                        CType(EstimateModulesTests.Friendly(f, "btnRecordAll"), Button).PerformClick()
                        Return True
                    ElseIf TypeOf f Is Quick_Devis.NET.frmContractDatabase Then
                        If state = "" Then
                            state = "building"
                            f.BeginInvoke(Sub()
                                              CType(EstimateModulesTests.Friendly(f, "ckbCreateContract"), CheckBox).Checked = True
                                              CType(EstimateModulesTests.Friendly(f, "ckbAppendArticles"), CheckBox).Checked = True
                                              ' the sets added to the set database, the cost database kept as it is
                                              CType(EstimateModulesTests.Friendly(f, "CheckBoxEmptySetDb"), CheckBox).Checked = False
                                              CType(EstimateModulesTests.Friendly(f, "CheckBoxEmptyCostDb"), CheckBox).Checked = False
                                              For Each b In {"btnSetsDatabase", "btnContractArticles", "btnLinkedArticles"}
                                                  CType(EstimateModulesTests.Friendly(f, b), Button).PerformClick()
                                              Next
                                              CType(EstimateModulesTests.Friendly(f, "btnBuild"), Button).PerformClick()
                                              state = "built"
                                          End Sub)
                        End If
                        Return state <> "built"
                    End If
                    Return False
                End Function)
            Dim errors = EstimateModulesTests.ErrorsSince(before)
            Report(shown)
            Assert.Equal("built", state)
            Assert.Empty(picks)
            Assert.Equal("", errors)
            Dim db = p.Api.OpenGroupDatabase(sets, True)
            Assert.Equal(-1L, db.GetGroupRowID("1.1"))
            db.Close()
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

End Class
