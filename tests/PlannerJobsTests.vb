Imports System.IO
Imports System.Reflection
Imports QDAPI
Imports Quick_Devis.NET
Imports SpreadsheetGear

''' <summary>
''' Jobs of the distribution curves editor (027), the scenarios (037 frmScenarios), the macro editor (033) with its
''' watches window (030), and the workbook files (the SpreadsheetGear stand-in), driven as the program drives them.
''' </summary>
Public Class PlannerJobsTests

    ''' <summary>A new estimate in its window, as the New command of the program opens it.</summary>
    Private Shared Function NewEstimateWindow(name As String) As frmEstimate
        Dim p = EstimateWindowTests.TheProgram()
        Dim file = Path.Combine(p.Folder, name & "_" & Guid.NewGuid().ToString("N") & ".qdv")
        Dim before = MelneRia.MDIChildHandler.GetChilds.OfType(Of frmEstimate)().ToList()
        Dim shown As New List(Of String)
        Dim t = EstimateWindowTests.AnswerDialogsSoon(shown, Function(f) EstimateWindowTests.TypeFileName(f, file))
        Try
            Elegant.Ui.ApplicationCommands.NewEstimate.Execute()
        Finally
            t.Stop()
        End Try
        Dim w = MelneRia.MDIChildHandler.GetChilds.OfType(Of frmEstimate)().Single(Function(x) Not before.Contains(x))
        ' the user brings the window to the front: it takes the ribbon's commands
        w.Form_Activate(Nothing, Nothing)
        Return w
    End Function

    ''' <summary>The user leaves the window (it gives the ribbon's commands back) and closes it without saving.</summary>
    Private Shared Sub CloseWindow(w As frmEstimate)
        GetType(frmEstimate).GetMethod("frmEstimate_Deactivate", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(w, {Nothing, EventArgs.Empty})
        Dim shown As New List(Of String)
        Dim t = EstimateWindowTests.AnswerDialogsSoon(shown)
        ' as the program closes a window (an unshown form's Close would dispose it without its closing)
        w.CloseAndRelease()
        t.Stop()
    End Sub

    ''' <summary>
    ''' The user sets a distribution curve on the overhead sheet: in the curves dialog he makes two new curves defined
    ''' by points, types their points, saves each under a name and selects the second. The cell gets the curve, and the
    ''' estimate reads both curves with their points back.
    ''' </summary>
    <Fact>
    Public Sub ACurveEditedOnTheOverheadSheetGivesBackItsPoints()
        Dim w = NewEstimateWindow("curves")
        Try
        w.SelectMainView("O")
        Dim view = CType(EstimateModulesTests.Friendly(EstimateModulesTests.Friendly(w, "clOverhead"), "wbView"), SpreadsheetGear.Windows.Forms.WorkbookView)
        view.ActiveWorksheet.Cells("C5").Select()
        Dim steps = {"NewCurve", "SaveCurveAs", "NewCurve", "SaveCurveAs", "SelectCurve"}
        Dim done As Integer = 0
        Dim names As New Queue(Of String)({"fast", "Fast start", "slow", "Slow start"})
        Dim busy As Boolean = False
        Dim shown As New List(Of String)
        Dim t = EstimateWindowTests.AnswerDialogsSoon(shown,
            Function(f)
                Select Case f.GetType().Name
                    Case "RepartitionCurves"
                        If busy Then Return True
                        ' left open after the last step (a step refused), it is closed
                        If done = steps.Length Then Return False
                        Dim nextButton = steps(done)
                        done += 1
                        busy = True
                        f.BeginInvoke(New Action(Sub()
                                                     CType(EstimateModulesTests.Friendly(f, nextButton), Button).PerformClick()
                                                     busy = False
                                                 End Sub))
                    Case "TypeOfCurve"
                        CType(EstimateModulesTests.Friendly(f, "ListBox1"), ListBox).SelectedIndex = 0
                        CType(EstimateModulesTests.Friendly(f, "ButtonOK"), Button).PerformClick()
                    Case "frmEditPoints"
                        Dim ws = CType(EstimateModulesTests.Friendly(f, "WorkbookView1"), SpreadsheetGear.Windows.Forms.WorkbookView).ActiveWorksheet
                        ws.Cells(1, 0).Value = 0 : ws.Cells(1, 1).Value = 0
                        ws.Cells(2, 0).Value = 50 : ws.Cells(2, 1).Value = 80
                        ws.Cells(3, 0).Value = 100 : ws.Cells(3, 1).Value = 100
                        CType(EstimateModulesTests.Friendly(f, "ButtonOK"), Button).PerformClick()
                    Case "SaveCurveAs"
                        CType(EstimateModulesTests.Friendly(f, "TextBoxMnemonic"), TextBox).Text = names.Dequeue()
                        CType(EstimateModulesTests.Friendly(f, "TextBoxFullName"), TextBox).Text = names.Dequeue()
                        CType(EstimateModulesTests.Friendly(f, "ButtonOK"), Button).PerformClick()
                    Case Else
                        Return False
                End Select
                Return True
            End Function)
        Try
            Elegant.Ui.ApplicationCommands.SetDistributionCurve.Execute()
        Finally
            t.Stop()
        End Try
        Console.WriteLine("shown: " & String.Join(" | ", shown.Distinct()))
        Assert.Equal("SLOW", view.ActiveWorksheet.Cells("C5").Comment?.ToString())
        Dim curves = New clReadCurves().GetListOfRepartitionCurves(w.MatchingEstimate)
        For Each saved In {"FAST|Fast start", "SLOW|Slow start"}
            Dim curve = curves.Single(Function(c) c.CurveMnemonic = saved.Split("|"c)(0))
            Assert.Equal(saved.Split("|"c)(1), curve.CurveFullName)
            Assert.Equal(clReadCurves.TypeOfRepartitionCurve.PointsCurve, curve.CurveMode)
            Assert.Equal({0.0, 0, 50, 80, 100, 100}, curve.CurveAsPoints.Cast(Of Double)().ToArray())
        Next
        Finally
            CloseWindow(w)
        End Try
    End Sub


    ''' <summary>Types a text into a cell of a view as the user does (select the cell, type, Enter).</summary>
    Private Shared Sub TypeInto(view As SpreadsheetGear.Windows.Forms.WorkbookView, row As Integer, column As Integer, text As String)
        view.ActiveWorksheet.Cells(row, column).Select()
        GetType(SpreadsheetGear.Windows.Forms.WorkbookView).GetMethod("EnterFromBar", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(view, {text})
    End Sub

    ''' <summary>
    ''' The user opens the scenarios of a new estimate (one item), defines a scenario "Variants / Big" giving the item
    ''' the quantity 5, saves it into the estimate and closes the window; then he applies that scenario: the item
    ''' takes its quantity.
    ''' </summary>
    <Fact>
    Public Sub AScenarioDefinedForAnEstimateIsSavedAndApplied()
        Dim w = NewEstimateWindow("scenarios")
        Try
            Dim es = w.MatchingEstimate
            ' the first item of the new estimate
            Dim task = Estimate.RootTaskIndex
            Dim info As New Estimate.TaskInfo
            w.SelectMainView("A")
            Dim steps As New List(Of String)
            Dim busy As Boolean = False
            Dim shown As New List(Of String)
            Dim t = EstimateWindowTests.AnswerDialogsSoon(shown,
                Function(f)
                    Select Case f.GetType().Name
                        Case "frmScenarios"
                            If busy OrElse Not CBool(EstimateModulesTests.Friendly(f, "formloaded")) Then Return True
                            Dim view = CType(EstimateModulesTests.Friendly(f, "WorkbookView1"), SpreadsheetGear.Windows.Forms.WorkbookView)
                            ' the free columns start at AF (31): row 2 the heading, row 3 the name, then one row per item
                            Dim nextStep = {"type", "save", "close"}.FirstOrDefault(Function(s) Not steps.Contains(s))
                            If nextStep Is Nothing Then Return True
                            steps.Add(nextStep)
                            busy = True
                            f.BeginInvoke(New Action(Sub()
                                                         Select Case nextStep
                                                             Case "type"
                                                                 TypeInto(view, 1, 31, "Variants")
                                                                 TypeInto(view, 2, 31, "Big")
                                                                 TypeInto(view, 3, 31, "5")
                                                             Case "save" : CType(EstimateModulesTests.Friendly(f, "Button1"), Button).PerformClick()
                                                             Case "close" : CType(EstimateModulesTests.Friendly(f, "Button2"), Button).PerformClick()
                                                         End Select
                                                         busy = False
                                                     End Sub))
                        Case "frmListOfScenarios"
                            Dim list = CType(EstimateModulesTests.Friendly(f, "lstScenarios"), ListBox)
                            list.SelectedIndex = list.Items.IndexOf("Variants - Big")
                            CType(EstimateModulesTests.Friendly(f, "btnOK"), Button).PerformClick()
                        Case Else
                            Return False
                    End Select
                    Return True
                End Function)
            Dim scenarios As clScenarios
            Try
                Elegant.Ui.ApplicationCommands.EditScenarios.Execute()
                scenarios = New clScenarios(es, Nothing)
                Assert.Contains("VARIANTS / BIG", scenarios.GetAvailableScenarios().Keys)
                Assert.Equal(5.0, scenarios.GetScenarioQuantityValues("VARIANTS / BIG")(task))
                Elegant.Ui.ApplicationCommands.ApplyScenario.Execute()
            Finally
                t.Stop()
                Console.WriteLine("shown: " & String.Join(" | ", shown.Distinct()))
            End Try
            es.GetTaskInfo(task, info)
            Assert.Equal(5.0, info.Quantity)
        Finally
            CloseWindow(w)
        End Try
    End Sub

    ''' <summary>
    ''' The documents of scenarios (022 ScenariosGenerator): the dialog opens on saved settings that list a report of
    ''' another kind beside a Stimulsoft one; the user checks the Stimulsoft report and closes the dialog. The settings
    ''' keep both reports and the check.
    ''' </summary>
    <Fact>
    Public Sub TheScenariosDocumentsDialogSavesSettingsListingAReportOfAnotherKind()
        Dim profile = Path.Combine(Path.GetTempPath(), "scenarios_" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(profile)
        Dim reports = {Path.Combine(profile, "notes.txt"), Path.Combine(profile, "prices.mrt")}
        Dim generator As New LorsaTro.Ui.Scenarios.ScenariosGenerator(New Dictionary(Of String, clScenarios.ScenarioInfo),
            New Dictionary(Of String, String) From {{"WBS_Quantity", "Quantity"}}, profile, Nothing)
        generator.SaveSettings(New LorsaTro.Ui.Scenarios.ScenariosGenerator.ScenariosSettings With {.targetFolder = profile, .Reports = reports.ToList()})
        Dim shown As New List(Of String)
        Dim t = EstimateWindowTests.AnswerDialogsSoon(shown,
            Function(f)
                If f.GetType().Name <> "CreateScenariosDocumentsForm" Then Return False
                Dim list = CType(EstimateModulesTests.Friendly(f, "listViewReports"), ListView)
                list.Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = "prices.mrt").Checked = True
                CType(EstimateModulesTests.Friendly(f, "buttonClose"), Button).PerformClick()
                Return True
            End Function)
        Try
            generator.ShowCreateScenariosDocumentsForm(False)
        Finally
            t.Stop()
        End Try
        Dim settings = generator.LoadSettings()
        Assert.Equal(reports, settings.Reports)
        Assert.Equal({reports(1)}, settings.SelectedReports)
    End Sub

    ''' <summary>The macro editor of the program (033) in this process, with its window.</summary>
    Private Shared Function OpenEditor(api As Common) As Ixdaza.EditorConnector.IEditor
        Dim provider As New QDV_Editor.LocalEditorProvider(New Ixdaza.EditorConnector.RemotingQdvEnvironment(api))
        Dim client = provider.CreateEditor()
        Assert.True(provider.WaitUntilEditorIsConnected(5))
        Return client
    End Function

    ''' <summary>
    ''' The user opens a macro of his estimate in the macro editor, changes its code and saves it: the estimate keeps
    ''' the changed code, and the macro opened again shows it.
    ''' </summary>
    <Fact>
    Public Sub AMacroOfTheEstimateIsOpenedEditedAndSavedInTheEditor()
        Dim w = NewEstimateWindow("macro")
        ' the editor's output pane takes the console of the process (030 Output): given back at the end
        Dim console = System.Console.Out
        Dim shown As New List(Of String)
        Dim t = EstimateWindowTests.AnswerDialogsSoon(shown,
            Function(f)
                If f.GetType().Name <> "CreateMacro" Then Return False
                CType(EstimateModulesTests.Friendly(f, "txtMacroName"), TextBox).Text = "Rename"
                CType(EstimateModulesTests.Friendly(f, "btnSave"), Button).PerformClick()
                Return True
            End Function)
        Try
            Dim owner = CType(EstimateModulesTests.Friendly(w, "MacroOwner"), QDVUserAPI.IMacroOwner)
            ' the macro is made with the editor, which stores it into the estimate
            Dim first = OpenEditor(w.MatchingEstimate.MyAPI)
            first.OpenNewMacro(owner)
            Dim id = owner.GetAllMacros().Single(Function(kv) kv.Value = "Rename").Key
            first.Close()

            Dim client = OpenEditor(w.MatchingEstimate.MyAPI)
            client.OpenMacro(owner, "Rename", id)
            Dim editor = CType(EstimateModulesTests.Friendly(client, "editorForm"), Form)
            Dim edit = CType(EstimateModulesTests.Friendly(editor, "ActiveEdit"), Veldevik.Editor.SyntaxEdit)
            Assert.Contains("Public Shared Sub EntryMethod", edit.Source.Text)
            edit.Source.Text = edit.Source.Text.Replace("MessageBox.Show(""Hello World!"")", "Es.CurrentVersion.Wbs.Root.SubTasks(0).SetFieldValue(""WBS_Description"", ""Renamed"")")
            edit.Modified = True
            CType(EstimateModulesTests.Friendly(editor, "mnuSave"), ToolStripMenuItem).PerformClick()
            client.Close()

            Dim again = OpenEditor(w.MatchingEstimate.MyAPI)
            again.OpenMacro(owner, "Rename", id)
            Dim code = CType(EstimateModulesTests.Friendly(CType(EstimateModulesTests.Friendly(again, "editorForm"), Form), "ActiveEdit"), Veldevik.Editor.SyntaxEdit).Source.Text
            again.Close()
            Assert.Contains("SetFieldValue(""WBS_Description"", ""Renamed"")", code)
            Assert.DoesNotContain("Hello World!", code)
        Finally
            t.Stop()
            CloseWindow(w)
            System.Console.SetOut(console)
        End Try
    End Sub

    ''' <summary>
    ''' The editor's watches window (030) on the script debugger (005/031), as the macro debugger joins them: stopped at a
    ''' breakpoint, a watch added by the user shows the value of its expression, and again after a step.
    ''' </summary>
    <Fact>
    Public Sub AWatchShowsTheValueOfItsExpressionWhereTheDebuggerStops()
        Dim file = Path.Combine(Path.GetTempPath(), "watch_" & Guid.NewGuid().ToString("N") & ".cs")
        IO.File.WriteAllText(file, "public class Macro
{
    public static void Main()
    {
        int total = 0;
        for (int i = 0; i < 3; i++)
        {
            total += i * 10;
        }
    }
}")
        Dim run As New Veldevik.Scripter.ScriptRun With {.ScriptLanguage = Veldevik.Scripter.ScriptLanguage.CSharp, .ScriptMode = Veldevik.Scripter.ScriptMode.Debug, .AssemblyKind = Veldevik.Scripter.ScriptAssemblyKind.DynamicLibrary}
        run.ScriptSource.Files.Add(file)
        Using frm As New Form, dbg As New Veldevik.Scripter.Debugger.ScriptDebugger With {.ScriptRun = run}
            Dim watches As New Veldevik.Scripter.Debugger.UI.Watches With {.Dock = DockStyle.Fill}
            frm.Controls.Add(watches)
            frm.Show()
            watches.Debugger = dbg
            ' as the macro debugger (033 MacroDebugger) has its events run on the window's thread
            dbg.EventsSyncAction = Sub(action) frm.BeginInvoke(action)
            Assert.True(run.Compile())
            Dim stops As Integer = 0
            AddHandler dbg.ExecutionStopped, Sub(s, e) Threading.Interlocked.Increment(stops)
            Dim waitFor = Function(condition As Func(Of Boolean)) As Boolean
                              Dim until = DateTime.Now.AddSeconds(20)
                              While Not condition() AndAlso DateTime.Now < until
                                  Application.DoEvents()
                                  Threading.Thread.Sleep(20)
                              End While
                              Return condition()
                          End Function
            Dim tree = CType(EstimateModulesTests.Friendly(watches, "watchesTreeView"), TreeView)
            Dim shown = Function() String.Join(" | ", tree.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
            dbg.Breakpoints.AddBreakpoint(file, 8)
            dbg.StartDebugging(New Veldevik.Scripter.Debugger.StartDebuggingOptions With {.BreakOnStart = False})
            Assert.True(waitFor(Function() stops = 1))
            watches.AddWatch("i * 10 + total")
            Assert.True(waitFor(Function() shown() = "i * 10 + total = 0"), shown())
            dbg.Continue()
            Assert.True(waitFor(Function() stops = 2))
            ' as the macro debugger (033 MacroDebugger) does at each stop
            watches.EvaluateWatchExpressions()
            Assert.True(waitFor(Function() shown() = "i * 10 + total = 10"), shown())
            dbg.Breakpoints.Clear()
            dbg.Continue()
            Assert.True(waitFor(Function() Not dbg.IsStarted))
        End Using
    End Sub

    ''' <summary>
    ''' In the watches window, the user edits a member of an expanded watch (OK in the watch dialog): the member becomes
    ''' a watch of its own.
    ''' </summary>
    <Fact>
    Public Sub EditingAMemberOfAWatchAddsItAsAWatch()
        Dim file = Path.Combine(Path.GetTempPath(), "member_" & Guid.NewGuid().ToString("N") & ".cs")
        IO.File.WriteAllText(file, "public class Macro
{
    public static void Main()
    {
        int[] values = { 1, 2 };
        int total = values[0] + values[1];
    }
}")
        Dim run As New Veldevik.Scripter.ScriptRun With {.ScriptLanguage = Veldevik.Scripter.ScriptLanguage.CSharp, .ScriptMode = Veldevik.Scripter.ScriptMode.Debug, .AssemblyKind = Veldevik.Scripter.ScriptAssemblyKind.DynamicLibrary}
        run.ScriptSource.Files.Add(file)
        Using frm As New Form, dbg As New Veldevik.Scripter.Debugger.ScriptDebugger With {.ScriptRun = run}
            Dim watches As New Veldevik.Scripter.Debugger.UI.Watches With {.Dock = DockStyle.Fill}
            frm.Controls.Add(watches)
            frm.Show()
            watches.Debugger = dbg
            dbg.EventsSyncAction = Sub(action) frm.BeginInvoke(action)
            Assert.True(run.Compile())
            Dim stops As Integer = 0
            AddHandler dbg.ExecutionStopped, Sub(s, e) Threading.Interlocked.Increment(stops)
            Dim waitFor = Function(condition As Func(Of Boolean)) As Boolean
                              Dim until = DateTime.Now.AddSeconds(20)
                              While Not condition() AndAlso DateTime.Now < until
                                  Application.DoEvents()
                                  Threading.Thread.Sleep(20)
                              End While
                              Return condition()
                          End Function
            Dim tree = CType(EstimateModulesTests.Friendly(watches, "watchesTreeView"), TreeView)
            Dim shownTree = Function() String.Join(" | ", tree.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
            dbg.Breakpoints.AddBreakpoint(file, 6)
            dbg.StartDebugging(New Veldevik.Scripter.Debugger.StartDebuggingOptions With {.BreakOnStart = False})
            Assert.True(waitFor(Function() stops = 1))
            watches.AddWatch("values")
            Assert.True(waitFor(Function() tree.Nodes.Count = 1 AndAlso tree.Nodes(0).Text.StartsWith("values =")), shownTree())
            tree.Nodes(0).Expand()
            Dim member = Function() tree.Nodes(0).Nodes.Cast(Of TreeNode)().FirstOrDefault(Function(n) n.Text.EndsWith(" = 2"))
            Assert.True(waitFor(Function() member() IsNot Nothing))
            tree.SelectedNode = member()
            ' the watch dialog is answered with OK
            Dim shown As New List(Of String)
            Dim answer = EstimateWindowTests.AnswerDialogsSoon(shown, Function(f)
                                                                          CType(EstimateModulesTests.Friendly(f, "okButton"), Button).PerformClick()
                                                                          Return True
                                                                      End Function)
            Try
                ' the member's node double-clicked
                GetType(Veldevik.Scripter.Debugger.UI.Watches).GetMethod("WatchesTreeView_NodeMouseDoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic).
                    Invoke(watches, {tree, New TreeNodeMouseClickEventArgs(tree.SelectedNode, MouseButtons.Left, 2, 0, 0)})
            Finally
                answer.Stop()
            End Try
            Assert.True(waitFor(Function() tree.Nodes.Count = 2 AndAlso tree.Nodes(1).Text.EndsWith(" = 2")), shownTree())
            dbg.Breakpoints.Clear()
            dbg.Continue()
            Assert.True(waitFor(Function() Not dbg.IsStarted))
        End Using
    End Sub

    <Fact>
    Public Sub AWorkbookWithAFormulaComputesAndOpensAgainFromItsFile()
        Dim file = Path.Combine(Path.GetTempPath(), "formula_" & Guid.NewGuid().ToString("N") & ".xlsx")
        Dim wb = Factory.GetWorkbook()
        Dim ws = wb.Worksheets(0)
        ws.Cells("A1").Value = 2
        ws.Cells("A2").Formula = "=A1*21"
        Assert.Equal(42.0, CDbl(ws.Cells("A2").Value))
        ' the way the program exports a sheet (overhead, BoQ...) to a file
        MelneRia.Utility.StoreWorkbookWithoutLocalFormulas(file, wb)
        Dim again = Factory.GetWorkbook(file)
        Dim back = again.Worksheets(0)
        Assert.Equal("=A1*21", back.Cells("A2").Formula)
        Assert.Equal(42.0, CDbl(back.Cells("A2").Value))
        back.Cells("A1").Value = 3
        Assert.Equal(63.0, CDbl(back.Cells("A2").Value))
        IO.File.Delete(file)
    End Sub

End Class
