Imports System.IO
Imports QDAPI
Imports Quick_Devis.NET

''' <summary>
''' The estimate window (037 frmEstimate) driven as the program drives it from behind the licence check: the ribbon
''' commands raise Elegant.Ui.ApplicationCommands, the estimate handler answers New and Open, the window's own
''' handlers answer the rest. Modal dialogs are answered by a timer as a user would.
''' </summary>
Public Class EstimateWindowTests

    ''' <summary>The program as its start joins it (037 My.MyApplication.OnCreateMainForm): one API, one main window, one estimate handler.</summary>
    Friend Class Program
        Friend Api As Common
        Friend MainWindow As Elegant.Ui.MainForm
        Friend Handler As clEstimateHandler
        Friend Folder As String
    End Class

    Private Shared _program As Program

    Friend Shared Function TheProgram() As Program
        If _program Is Nothing Then
            Dim p As New Program
            p.Api = QdapiTests.NewApi(p.Folder)
            Directory.CreateDirectory(Path.Combine(p.Folder, "log"))
            p.MainWindow = New Elegant.Ui.MainForm(CommonFunctions.EQDVModule.LorsaTro, p.Api)
            p.Handler = New clEstimateHandler(p.Api)
            p.Handler.Initialize(p.Api, p.MainWindow)
            ' MdlCommonQDV is the program's own (Friend) module
            GetType(clEstimateHandler).Assembly.GetType("Quick_Devis.NET.MdlCommonQDV").GetField("Mainform", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).SetValue(Nothing, p.MainWindow)
            MelneRia.MDIChildHandler.Initialize(p.MainWindow)
            SyveVik.clArticleManagement.Initialize(p.MainWindow)
            LorsaTroGroupManager.clSetManagement.Initialize(p.MainWindow)
            _program = p
        End If
        Return _program
    End Function

    ''' <summary>
    ''' Answers the modal dialogs shown while it runs, as a user would: each one is noted ("type: title") and handed to
    ''' answer; one that answer leaves (False) is closed.
    ''' </summary>
    Friend Shared Function AnswerDialogsSoon(shown As List(Of String), Optional answer As Func(Of Form, Boolean) = Nothing) As Timer
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   If f.Modal AndAlso f.Visible Then
                                       shown.Add(f.GetType().FullName & ": " & f.Text)
                                       If answer Is Nothing OrElse Not answer(f) Then f.Close()
                                   End If
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

    ''' <summary>Types a file name into a file dialog and presses its Open/Save button. False when f is no file dialog.</summary>
    Friend Shared Function TypeFileName(f As Form, file As String) As Boolean
        Dim ownerField = f.GetType().GetField("owner", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Dim dialog = If(ownerField Is Nothing, Nothing, TryCast(ownerField.GetValue(f), FileDialog))
        If dialog Is Nothing Then Return False
        Dim flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
        CType(GetType(FileDialog).GetField("fileNameComboBox", flags).GetValue(dialog), ComboBox).Text = file
        CType(GetType(FileDialog).GetField("openSaveButton", flags).GetValue(dialog), Button).PerformClick()
        Return True
    End Function

    ''' <summary>
    ''' A new estimate in its own window, as the ribbon's New command creates it (clEstimateHandler.CreateNewEstimate):
    ''' the save dialog is given a fresh file name in the program's folder; other dialogs shown on the way are closed.
    ''' </summary>
    Friend Shared Function OpenNewEstimateWindow(Optional shown As List(Of String) = Nothing) As frmEstimate
        Dim p = TheProgram()
        If shown Is Nothing Then shown = New List(Of String)
        Dim file = Path.Combine(p.Folder, "estimate_" & Guid.NewGuid().ToString("N") & ".qdv")
        Dim t = AnswerDialogsSoon(shown, Function(f) TypeFileName(f, file))
        Try
            Return p.Handler.CreateNewEstimate(False)
        Finally
            t.Stop()
        End Try
    End Function

    ''' <summary>The user leaves the window (it gives the ribbon's commands back) and closes it; a question on the way is closed.</summary>
    Friend Shared Sub CloseWindow(w As frmEstimate)
        If w Is Nothing OrElse w.IsDisposed Then Return
        GetType(frmEstimate).GetMethod("frmEstimate_Deactivate", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(w, {Nothing, EventArgs.Empty})
        Dim t = AnswerDialogsSoon(New List(Of String))
        w.CloseAndRelease()
        t.Stop()
    End Sub

    ''' <summary>A new estimate in its window, brought to the front by the user: the window takes the ribbon's commands.</summary>
    Friend Shared Function NewEstimateInFront(Optional shown As List(Of String) = Nothing) As frmEstimate
        Dim w = OpenNewEstimateWindow(shown)
        ' a shown main window activates its new child itself (Activated); an unshown one does not
        If TheProgram().MainWindow.Visible Then Application.DoEvents() Else w.Form_Activate(Nothing, Nothing)
        Return w
    End Function

    ''' <summary>
    ''' Runs a ribbon command as a click does, the dialogs it shows answered by answer (else closed); gives the dialogs
    ''' shown. The messages the program keeps silent are those of this click.
    ''' </summary>
    Friend Shared Function Click(command As Elegant.Ui.Command, Optional answer As Func(Of Form, Boolean) = Nothing, Optional shown As List(Of String) = Nothing) As List(Of String)
        If shown Is Nothing Then shown = New List(Of String)
        Common.EmptySilentMessageStack()
        Dim t = AnswerDialogsSoon(shown, answer)
        Try
            command.Execute()
        Finally
            t.Stop()
        End Try
        Return shown
    End Function

    ''' <summary>Writes to the test output what went wrong silently (messages, error file), to tell a failure's cause.</summary>
    Private Shared Sub Tell(what As String)
        Console.WriteLine("== " & what & " silent: " & String.Join(" | ", If(Common.GetSilentMessageStack(), {})))
        Common.EmptySilentMessageStack()
        If IO.File.Exists(Common.ErrorFileName) Then
            Console.WriteLine(IO.File.ReadAllText(Common.ErrorFileName))
            IO.File.Delete(Common.ErrorFileName)
        End If
    End Sub

    <Fact>
    Public Sub ANewEstimateOpensInItsWindow()
        Dim p = TheProgram()
        Dim file = Path.Combine(p.Folder, "new.qdv")
        Dim before = MelneRia.MDIChildHandler.GetChilds.OfType(Of frmEstimate)().ToList()
        Click(Elegant.Ui.ApplicationCommands.NewEstimate, Function(f) TypeFileName(f, file))
        Dim windows = MelneRia.MDIChildHandler.GetChilds.OfType(Of frmEstimate)().Except(before).ToList()
        Tell("new")
        Assert.Single(windows)
        Assert.Equal(file, windows(0).MatchingEstimate.FullPathOnDisk)
        CloseWindow(windows(0))
    End Sub

    <Fact>
    Public Sub TasksAndSubtasksGrowTheWbsTree()
        Dim w = NewEstimateInFront()
        Try
            w.TreeView1.SelectedNode = w.TreeView1.Nodes(0)
            ' a sub-task of the root, a task beside it (the new task is the selected one), a sub-task of that one
            Click(Elegant.Ui.ApplicationCommands.InsertSubTask)
            Click(Elegant.Ui.ApplicationCommands.InsertTask)
            Click(Elegant.Ui.ApplicationCommands.InsertSubTask)
            Tell("tasks")
            Dim root = w.TreeView1.Nodes(0)
            Assert.Equal({"1.1", "1.2"}, root.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            Assert.Equal({"1.2.1"}, root.Nodes(1).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            Assert.Equal(4, w.MatchingEstimate.GetWBSGUIDsAndHexIndexes().Count)
        Finally
            CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub AnEstimateSavedClosedAndOpenedAgainHasItsTasks()
        Dim p = TheProgram()
        Dim w = NewEstimateInFront()
        w.TreeView1.SelectedNode = w.TreeView1.Nodes(0)
        Click(Elegant.Ui.ApplicationCommands.InsertSubTask)
        ' the first save of a new estimate asks where to save it
        Dim saved = Path.Combine(p.Folder, "saved_" & Guid.NewGuid().ToString("N") & ".qdv")
        Click(Elegant.Ui.ApplicationCommands.Save, Function(f) TypeFileName(f, saved))
        CloseWindow(w)
        Click(Elegant.Ui.ApplicationCommands.Open, Function(f) TypeFileName(f, saved))
        Tell("reopen")
        Dim again = MelneRia.MDIChildHandler.GetChilds.OfType(Of frmEstimate)().Single(Function(x) x.MatchingEstimate.FullPathOnDisk = saved)
        Try
            Assert.Equal({"1.1"}, again.TreeView1.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            Assert.Equal(2, again.MatchingEstimate.GetWBSGUIDsAndHexIndexes().Count)
        Finally
            CloseWindow(again)
        End Try
    End Sub

    Private Shared Function Member(obj As Object, name As String) As Object
        Dim t = obj.GetType()
        While t IsNot Nothing
            Dim flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.DeclaredOnly
            Dim p = t.GetProperty(name, flags)
            If p IsNot Nothing Then Return p.GetValue(obj)
            Dim f = t.GetField(name, flags)
            If f IsNot Nothing Then Return f.GetValue(obj)
            t = t.BaseType
        End While
        Throw New MissingMemberException(obj.GetType().Name, name)
    End Function

    <Fact>
    Public Sub AnArticleOfADatabaseBecomesAMinuteRowOfTheTask()
        Dim p = TheProgram()
        ' an article database in a database folder of the program
        Dim folder = Path.Combine(p.Folder, "articles")
        Directory.CreateDirectory(folder)
        p.Api.WriteDatabasePath(1, folder)
        Dim file = Path.Combine(folder, "articles_" & Guid.NewGuid().ToString("N").Substring(0, 6) & ".qdb")
        Common.CreateArticleDatabase(file, True)
        p.Api.OpenArticleDatabase(file, False).CreateArticle("C325", "Cable 3x2.5", "Cables")
        Dim w = NewEstimateInFront()
        Dim manager As SyveVik.frmArticleManager = Nothing
        Try
            w.TreeView1.SelectedNode = w.TreeView1.Nodes(0)
            Click(Elegant.Ui.ApplicationCommands.InsertSubTask)
            Dim task = Strings.Left(CStr(w.TreeView1.SelectedNode.Tag), 24)
            ' the user goes to the minutes of the task
            w.SelectMainView("M")
            ' the user clicks the first minute row, below the task's header row
            Dim minutes = CType(Member(w, "wbViewMinutes"), SpreadsheetGear.Windows.Forms.WorkbookView)
            minutes.ActiveWorksheet.Cells(3, 1).Select()
            ' the database opened as the estimate handler opens a .qdb of a database folder (OpenFile, whose folder test joins a "\")
            manager = SyveVik.clArticleManagement.OpenNewArticleManager(1, Path.GetFileName(file), file, p.Api)
            ' the user inserts the article of the current row
            CType(Member(manager, "btnIns"), Object).PerformClick()
            Tell("insert")
            Dim row As New Dictionary(Of String, Object)
            w.MatchingEstimate.GetRowInfo(task, 1, Estimate.GetRowInfoMode.Normal, row)
            Assert.Equal("C325", row("Reference"))
            Assert.Equal("Cable 3x2.5", row("Description"))
        Finally
            If manager IsNot Nothing Then manager.Close()
            CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub AnInsertedTaskIsUndoneAndRedone()
        Dim w = NewEstimateInFront()
        Try
            w.TreeView1.SelectedNode = w.TreeView1.Nodes(0)
            Click(Elegant.Ui.ApplicationCommands.InsertSubTask)
            Click(Elegant.Ui.ApplicationCommands.InsertTask)
            Assert.Equal(3, w.MatchingEstimate.GetWBSGUIDsAndHexIndexes().Count)
            Click(Elegant.Ui.ApplicationCommands.Undo)
            Tell("undo")
            Assert.Equal(2, w.MatchingEstimate.GetWBSGUIDsAndHexIndexes().Count)
            Assert.Equal({"1.1"}, w.TreeView1.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            Click(Elegant.Ui.ApplicationCommands.Redo)
            Tell("redo")
            Assert.Equal(3, w.MatchingEstimate.GetWBSGUIDsAndHexIndexes().Count)
            Assert.Equal({"1.1", "1.2"}, w.TreeView1.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        Finally
            CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub AWordIsReplacedInTheMinutes()
        Dim w = NewEstimateInFront()
        Try
            w.TreeView1.SelectedNode = w.TreeView1.Nodes(0)
            Click(Elegant.Ui.ApplicationCommands.InsertSubTask)
            Dim task = Strings.Left(CStr(w.TreeView1.SelectedNode.Tag), 24)
            w.MatchingEstimate.WriteRowInfo(New Dictionary(Of String, Object) From {{"Description", "Cable 3x2.5"}}, task, 1)
            w.SelectMainView("M")
            ' Replace opens the search window of the minutes: the user picks the field, types the word and its replacement
            Click(Elegant.Ui.ApplicationCommands.Replace)
            Dim search = CType(Member(w, "MinutesSearch"), Form)
            Try
                Dim field As Elegant.Ui.ComboBox = Member(search, "cmbField")
                field.SelectedItem = "Description"
                CType(Member(search, "cmbText2"), ComboBox).Text = "Cable"
                CType(Member(search, "cmbReplace"), ComboBox).Text = "Wire"
                CType(Member(search, "BtnReplaceAll"), Button).PerformClick()
            Finally
                search.Close()
            End Try
            Tell("replace")
            Dim row As New Dictionary(Of String, Object)
            w.MatchingEstimate.GetRowInfo(task, 1, Estimate.GetRowInfoMode.Normal, row)
            Assert.Equal("Wire 3x2.5", row("Description"))
        Finally
            CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub AWordIsReplacedInAFieldOfTheUserMatchingTheCase()
        Dim w = NewEstimateInFront()
        Try
            w.TreeView1.SelectedNode = w.TreeView1.Nodes(0)
            Click(Elegant.Ui.ApplicationCommands.InsertSubTask)
            Dim task = Strings.Left(CStr(w.TreeView1.SelectedNode.Tag), 24)
            ' a text field of the user, as the field manager adds it, shown after the other columns of the minutes
            Dim es = w.MatchingEstimate
            Dim last = es.GetColumnDefinitionMap(Estimate.View.Minute).Values.Where(Function(d) d.PositionOfField < 1000).Max(Function(d) d.PositionOfField + Math.Max(d.NrOfPositions, 1) - 1)
            es.FieldsAdd(New Dictionary(Of String, ColumnDefiner) From {{"MYTEXT", New ColumnDefiner With {.ColumnId = "MYTEXT", .HardColumnName = "MYTEXT", .ShownFieldName = "MYTEXT",
                                                                                 .FromWhichTable = FromWhichTableEnum.DataMinutesExtended, .FieldFormat = Ixdaza.CommonApi.FieldFormat.formatText}}})
            es.SetColumnPositions(Estimate.View.AllColumns, New Dictionary(Of String, Integer) From {{"MYTEXT", last + 1}})
            es.ColumnDefinitionAdapted()
            es.WriteRowInfo(New Dictionary(Of String, Object) From {{"MYTEXT", "Cable 3x2.5"}}, task, 1)
            w.SelectMainView("M")
            ' the user replaces the word in that field, the case matching
            Click(Elegant.Ui.ApplicationCommands.Replace)
            Dim search = CType(Member(w, "MinutesSearch"), Form)
            Dim match = CType(Member(search, "chkMatch"), CheckBox)
            Try
                Dim field As Elegant.Ui.ComboBox = Member(search, "cmbField")
                field.SelectedItem = "MYTEXT"
                match.Checked = True
                CType(Member(search, "cmbText2"), ComboBox).Text = "Cable"
                CType(Member(search, "cmbReplace"), ComboBox).Text = "Wire"
                CType(Member(search, "BtnReplaceAll"), Button).PerformClick()
            Finally
                match.Checked = False
                search.Close()
            End Try
            Tell("replace")
            Dim row As New Dictionary(Of String, Object)
            w.MatchingEstimate.GetRowInfo(task, 1, Estimate.GetRowInfoMode.Normal, row)
            Assert.Equal("Wire 3x2.5", row("MYTEXT"))
        Finally
            CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub AColumnLayoutSavedIsLoadedBackAfterAColumnIsRemoved()
        Dim p = TheProgram()
        Dim w = NewEstimateInFront()
        Try
            w.TreeView1.SelectedNode = w.TreeView1.Nodes(0)
            Click(Elegant.Ui.ApplicationCommands.InsertSubTask)
            w.SelectMainView("M")
            Dim position = Function() w.MatchingEstimate.GetColumnDefinitionMap(Estimate.View.Minute)("Reference").PositionOfField
            Dim layout = Path.Combine(p.Folder, "layout_" & Guid.NewGuid().ToString("N") & ".cla")
            Click(Elegant.Ui.ApplicationCommands.SaveColumnLayout, Function(f) TypeFileName(f, layout))
            Assert.True(IO.File.Exists(layout))
            ' the user takes the column Reference out of the minutes
            Dim minutes = CType(Member(w, "wbViewMinutes"), SpreadsheetGear.Windows.Forms.WorkbookView)
            minutes.ActiveWorksheet.Cells(3, 2).EntireColumn.Select()
            Click(Elegant.Ui.ApplicationCommands.DeleteSelectedColumns)
            Tell("remove")
            Assert.Equal(0, position())
            Click(Elegant.Ui.ApplicationCommands.LoadColumnLayout, Function(f) TypeFileName(f, layout))
            Tell("load")
            Assert.Equal(2, position())
        Finally
            CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub ATaskBesideTheRootAndTheUndoOfTheLastBranchAreRefused()
        Dim w = NewEstimateInFront()
        Try
            ' a task beside the root: refused, a sub-task of the root is the first task
            w.TreeView1.SelectedNode = w.TreeView1.Nodes(0)
            Click(Elegant.Ui.ApplicationCommands.InsertTask)
            Assert.Equal(1, w.MatchingEstimate.GetWBSGUIDsAndHexIndexes().Count)
            Click(Elegant.Ui.ApplicationCommands.InsertSubTask)
            Common.EmptySilentMessageStack()
            ' undoing it would leave the estimate without a branch: refused
            Click(Elegant.Ui.ApplicationCommands.Undo)
            Assert.Contains(If(Common.GetSilentMessageStack(), {}), Function(m) m.Contains("last branch"))
            Assert.Equal(2, w.MatchingEstimate.GetWBSGUIDsAndHexIndexes().Count)
        Finally
            CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub AUserMacroRunsInTheEstimateWindowAndCountsItsTasks()
        Dim p = TheProgram()
        Dim w = NewEstimateInFront()
        w.TreeView1.SelectedNode = w.TreeView1.Nodes(0)
        Click(Elegant.Ui.ApplicationCommands.InsertSubTask)
        Dim saved = Path.Combine(p.Folder, "macro_" & Guid.NewGuid().ToString("N") & ".qdv")
        ' an estimate saved and opened again: its window's user-API estimate is made from the WBS workbook the file holds
        Click(Elegant.Ui.ApplicationCommands.Save, Function(f) TypeFileName(f, saved))
        CloseWindow(w)
        Click(Elegant.Ui.ApplicationCommands.Open, Function(f) TypeFileName(f, saved))
        Dim again = MelneRia.MDIChildHandler.GetChilds.OfType(Of frmEstimate)().Single(Function(x) x.MatchingEstimate.FullPathOnDisk = saved)
        Try
            ' the window's macro owner compiles and runs the user's macro (the no-licence notice on the way is closed)
            Dim owner = DirectCast(GetType(frmEstimate).GetProperty("MacroOwner", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(again), QDVUserAPI.IMacroOwner)
            Dim folder = Path.Combine(p.Folder, "macros", "Describe")
            Directory.CreateDirectory(folder)
            Dim file = Path.Combine(folder, "Describe.vb")
            IO.File.WriteAllText(file,
"Namespace QDV_Macro
Public Class Startup
    Public Shared Sub EntryMethod(ByVal Es As Ixdaza.UserApi.IEstimate, ByVal Context As Ixdaza.UserApi.ICallingContext)
        Es.CurrentVersion.GlobalVariables.SetVariableValue(""GLV_Tasks"", Es.CurrentVersion.Wbs.Root.SubTasks.Count, Ixdaza.UserApi.GlobalVariableType.TypeNumeric)
    End Sub
End Class
End Namespace
")
            Dim messages As String() = Nothing, errors As CodeDom.Compiler.CompilerErrorCollection = Nothing, errorMet As Boolean
            Dim t = AnswerDialogsSoon(New List(Of String))
            Application.DoEvents()
            owner.CompileAndRunNormalMacro("Describe", folder, {file}, "M_Describe", "VB.NET", messages, False, Path.Combine(p.Folder, "Describe_" & Guid.NewGuid().ToString("N") & ".dll"),
                                           False, Nothing, Ixdaza.DynamicCompilation.CompileOptions.Normal, errors, errorMet)
            t.Stop()
            Tell("macro " & String.Join(" | ", If(messages, {})))
            Assert.False(errorMet)
            Assert.Equal(1.0, CDbl(again.MatchingEstimate.GetGlobalVariables()("GLV_Tasks").Value))
        Finally
            CloseWindow(again)
        End Try
    End Sub

    <Fact>
    Public Sub ANewVersionIsCreatedFromTheVersionsWindow()
        Dim p = TheProgram()
        Dim w = NewEstimateInFront()
        Try
            w.TreeView1.SelectedNode = w.TreeView1.Nodes(0)
            Click(Elegant.Ui.ApplicationCommands.InsertSubTask)
            Dim before = w.MatchingEstimate.GetCollectionOfVersions().Count
            ' the waiting bar of the long work below shows no window (under mono the message loop of its own window thread takes the X
            ' events the main thread's tree waits for when it scrolls, which then waits forever): the bar is given no main window
            Dim barWindow = GetType(Elegant.Ui.QDV.WaitingBar).GetField("_mainform", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            barWindow.SetValue(Elegant.Ui.MainForm.MainWaitingBar, Nothing)
            ' the versions window: the user clicks New version, accepts the comments of the versions, then closes the window
            Dim clicked = False, created = False
            Click(Elegant.Ui.ApplicationCommands.SelectProgressVersion,
                  Function(f)
                      If TypeOf f Is MelneRia.frmEnterTextVersion Then
                          CType(Member(f, "btnOK"), Button).PerformClick()
                          Return True
                      End If
                      If TypeOf f Is frmVersions AndAlso Not clicked Then
                          clicked = True
                          f.BeginInvoke(Sub()
                                            Try
                                                CType(Member(f, "btnNew"), Button).PerformClick()
                                            Catch ex As Exception
                                                Console.WriteLine("btnNew: " & ex.ToString())
                                            Finally
                                                created = True
                                            End Try
                                        End Sub)
                          Return True
                      End If
                      Return TypeOf f Is frmVersions AndAlso Not created
                  End Function)
            Tell("version")
            Assert.True(created)
            Assert.Equal(before + 1, w.MatchingEstimate.GetCollectionOfVersions().Count)
        Finally
            GetType(Elegant.Ui.QDV.WaitingBar).GetField("_mainform", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(Elegant.Ui.MainForm.MainWaitingBar, p.MainWindow)
            CloseWindow(w)
        End Try
    End Sub

End Class
