Imports System.IO
Imports QDAPI
Imports Quick_Devis.NET

''' <summary>
''' Macro jobs as a user runs them from the program's start, behind the licence check: an estimate window, its macros
''' made, compiled and run in the macro editor (033, in process), its requests in the request editor the ribbon opens
''' (033 EditorMini); a custom table of a management database through the user API.
''' </summary>
Public Class MacroJobsTests

    ''' <summary>
    ''' The macro editor (033) on the window's macro owner with a new macro of the language chosen in its dialog, its code
    ''' typed in; returns the editor's window.
    ''' </summary>
    Private Shared Function NewMacroInEditor(w As frmEstimate, name As String, csharp As Boolean, code As String) As Form
        Dim t = EstimateWindowTests.AnswerDialogsSoon(New List(Of String),
            Function(f)
                If f.GetType().Name <> "CreateMacro" Then Return False
                CType(EstimateModulesTests.Friendly(f, "txtMacroName"), TextBox).Text = name
                CType(EstimateModulesTests.Friendly(f, If(csharp, "RadioButton2", "RadioButton1")), RadioButton).Checked = True
                CType(EstimateModulesTests.Friendly(f, "btnSave"), Button).PerformClick()
                Return True
            End Function)
        Dim provider As New QDV_Editor.LocalEditorProvider(New Ixdaza.EditorConnector.RemotingQdvEnvironment(w.MatchingEstimate.MyAPI))
        Dim client = provider.CreateEditor()
        Try
            Assert.True(provider.WaitUntilEditorIsConnected(5))
            client.OpenNewMacro(CType(EstimateModulesTests.Friendly(w, "MacroOwner"), QDVUserAPI.IMacroOwner))
        Finally
            t.Stop()
        End Try
        Dim editor = CType(EstimateModulesTests.Friendly(client, "editorForm"), Form)
        Dim edit = CType(EstimateModulesTests.Friendly(editor, "ActiveEdit"), Veldevik.Editor.SyntaxEdit)
        edit.Source.Text = code
        edit.Modified = True
        Return editor
    End Function

    ''' <summary>Clicks an item of the editor's menu (the no-licence notice and other questions on the way are closed).</summary>
    Private Shared Sub ClickMenu(editor As Form, item As String)
        Dim t = EstimateWindowTests.AnswerDialogsSoon(New List(Of String))
        Try
            Application.DoEvents()
            CType(EstimateModulesTests.Friendly(editor, item), ToolStripMenuItem).PerformClick()
        Finally
            t.Stop()
        End Try
    End Sub

    ''' <summary>The user saves the macro and closes the editor.</summary>
    Private Shared Sub CloseEditor(editor As Form)
        ClickMenu(editor, "mnuSave")
        editor.Close()
    End Sub

    ''' <summary>The rows of the editor's error list: file;line;column;description.</summary>
    Private Shared Function ErrorList(editor As Form) As List(Of String)
        Return CType(EstimateModulesTests.Friendly(editor, "lvErrors"), ListView).Items.Cast(Of ListViewItem)().
            Select(Function(item) String.Join(";", item.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text))).ToList()
    End Function

    ''' <summary>A macro run from the editor makes a task and writes its fields: the estimate, the window's tree and another user-API view have it.</summary>
    <Fact>
    Public Sub AMacroMakesATaskAndWritesItsFields()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Dim editor = NewMacroInEditor(w, "Tasks", False,
"Imports Ixdaza.UserApi
Namespace QDV_Macro
    Public Class Startup
        Public Shared Sub EntryMethod(ByVal Es As Ixdaza.UserApi.IEstimate, ByVal Context As Ixdaza.UserApi.ICallingContext)
            Dim t = Es.CurrentVersion.Wbs.Root.CreateNewSubTask()
            t.SetFieldValue(""WBS_Description"", ""Excavation"")
            t.SetFieldValue(""WBS_Quantity"", 12)
        End Sub
    End Class
End Namespace
")
        Try
            ClickMenu(editor, "mnuRun")
            Assert.Empty(ErrorList(editor))
            Dim es = w.MatchingEstimate
            Dim task = es.GetWBSGUIDsAndHexIndexes().Keys.Cast(Of String)().Single(Function(h) h <> Estimate.RootTaskIndex)
            Dim info As New Estimate.TaskInfo
            es.GetTaskInfo(task, info)
            Assert.Equal("Excavation", info.Description)
            Assert.Equal(12.0, info.Quantity)
            Assert.Single(w.TreeView1.Nodes(0).Nodes.Cast(Of TreeNode))
            Assert.Single(DirectCast(QDVUserAPI.UserApiObjectFactory.CreateQdvEstimate(es, Nothing), Ixdaza.UserApi.IEstimate).CurrentVersion.Wbs.Root.SubTasks)
        Finally
            CloseEditor(editor)
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>Compile errors of a C# and a VB macro reach the editor's error list at the macro's own file and line.</summary>
    <Fact>
    Public Sub CompileErrorsAreListedAtTheMacrosLines()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Dim cs = NewMacroInEditor(w, "CsError", True,
"using Ixdaza.UserApi;
namespace QDV_Macro {
public class Startup {
    public static void EntryMethod(Ixdaza.UserApi.IEstimate es, Ixdaza.UserApi.ICallingContext context)
    {   int y = 1;
        int x = ;
    }
}
}
")
        Dim vb = NewMacroInEditor(w, "VbError", False,
"Imports Ixdaza.UserApi
Namespace QDV_Macro
    Public Class Startup
        Public Shared Sub EntryMethod(ByVal Es As Ixdaza.UserApi.IEstimate, ByVal Context As Ixdaza.UserApi.ICallingContext)
            Dim total As Integer = 0
            total = undefinedValue
        End Sub
    End Class
End Namespace
")
        Try
            ClickMenu(cs, "mnuCompile")
            Assert.Equal({"Startup.cs;6"}, ErrorList(cs).Select(Function(e) String.Join(";", e.Split(";"c).Take(2))))
            ClickMenu(vb, "mnuCompile")
            Assert.Equal({"Startup.vb;6"}, ErrorList(vb).Select(Function(e) String.Join(";", e.Split(";"c).Take(2))))
        Finally
            CloseEditor(cs)
            CloseEditor(vb)
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>A macro calling Run_Macro is refused, and the user is told why.</summary>
    <Fact>
    Public Sub AMacroCallingAnotherMacroIsRefusedWithItsReason()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Dim editor = NewMacroInEditor(w, "Caller", False,
"Namespace QDV_Macro
    Public Class Startup
        Public Shared Sub EntryMethod(ByVal Es As Ixdaza.UserApi.IEstimate, ByVal Context As Ixdaza.UserApi.ICallingContext)
            Run_Macro(""Other"")
        End Sub
    End Class
End Namespace
")
        Try
            Common.EmptySilentMessageStack()
            ClickMenu(editor, "mnuCompile")
            Assert.Contains(If(Common.GetSilentMessageStack(), {}), Function(m) m.Contains("Run_Macro"))
        Finally
            CloseEditor(editor)
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>
    ''' A mini-macro of the request editor the ribbon opens (033 EditorMini), typed by the user for the task's minutes and
    ''' run on its scope, multiplies each row's quantity.
    ''' </summary>
    <Fact>
    Public Sub AMiniMacroMultipliesTheQuantitiesOfTheMinutes()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Try
            Dim es = w.MatchingEstimate
            Dim task = w.CreateNewSubTask(Estimate.RootTaskIndex)
            es.InsertRowsIntoDetail(task, 1, 2)
            es.WriteRowInfo(New Dictionary(Of String, Object) From {{"Description", "Cement"}, {"Quantity", 4}}, task, 1)
            es.WriteRowInfo(New Dictionary(Of String, Object) From {{"Description", "Sand"}, {"Quantity", 9}}, task, 2)
            w.Form_Activate(Nothing, Nothing)
            w.TreeView1.SelectedNode = w.TreeView1.Nodes(0).Nodes(0)
            w.SelectMainView("M")
            ' in the request editor: a new request, its code, the root of the WBS as its scope, Proceed; then the editor is closed
            Dim t = EstimateWindowTests.AnswerDialogsSoon(New List(Of String),
                Function(f)
                    Select Case f.GetType().Name
                        Case "CreateMacro"
                            CType(EstimateModulesTests.Friendly(f, "txtMacroName"), TextBox).Text = "Times10"
                            CType(EstimateModulesTests.Friendly(f, "btnSave"), Button).PerformClick()
                        Case "EditorMini"
                            If f.Tag Is Nothing Then
                                f.Tag = "typed"
                                f.BeginInvoke(Sub()
                                                  CType(EstimateModulesTests.Friendly(f, "btnNewRequests"), Button).PerformClick()
                                                  CType(EstimateModulesTests.Friendly(f, "edit"), Veldevik.Editor.SyntaxEdit).Source.Text = "Minutes.[Quantity] = Minutes.[Quantity] * 10"
                                                  CType(EstimateModulesTests.Friendly(f, "tbTabs"), TabControl).SelectedTab = CType(EstimateModulesTests.Friendly(f, "TabScope"), TabPage)
                                                  Dim scope = CType(EstimateModulesTests.Friendly(f, "trScope"), TreeView)
                                                  scope.SelectedNode = scope.Nodes(0)
                                                  CType(EstimateModulesTests.Friendly(f, "btnProceed"), Button).PerformClick()
                                                  f.Tag = "run"
                                              End Sub)
                            ElseIf CStr(f.Tag) = "run" Then
                                Return False
                            End If
                        Case Else
                            Return False
                    End Select
                    Return True
                End Function)
            Try
                Elegant.Ui.ApplicationCommands.RequestEditor.Execute()
            Finally
                t.Stop()
            End Try
            Dim row1 As New Dictionary(Of String, Object), row2 As New Dictionary(Of String, Object)
            es.GetRowInfo(task, 1, Estimate.GetRowInfoMode.Normal, row1)
            es.GetRowInfo(task, 2, Estimate.GetRowInfoMode.Normal, row2)
            Assert.Equal({40.0, 90.0}, {CDbl(row1("Quantity")), CDbl(row2("Quantity"))})
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>
    ''' After the request editor was opened and closed, an events macro written and saved in Events management (033
    ''' EditorMini) runs when its event comes: macro button 1 of the ribbon shows its message, the message saved last
    ''' once the macro was changed, and no error box (none either before an events macro was saved).
    ''' </summary>
    <Fact>
    Public Sub AnEventsMacroSavedAfterTheRequestEditorRunsOnMacroButton1()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Try
            w.CreateNewSubTask(Estimate.RootTaskIndex)
            w.Form_Activate(Nothing, Nothing)
            w.TreeView1.SelectedNode = w.TreeView1.Nodes(0).Nodes(0)
            w.SelectMainView("M")
            Dim messages As New List(Of String)
            Dim clickButton1 = Sub()
                                   EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.UserMacro1,
                                       Function(f)
                                           If f.GetType().Name = "MessageBoxForm" Then messages.Add(CStr(EstimateModulesTests.Friendly(f, "msgbox_text")))
                                           Return False
                                       End Function)
                                   ' the program's error boxes are kept silent in the tests
                                   messages.AddRange(If(Common.GetSilentMessageStack(), {}))
                               End Sub
            ' in Events management: the event of macro button 1, the message typed for it, Save; then the editor is closed
            Dim saveEventsMacro = Sub(text As String)
                                      EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.EventsManagement,
                                          Function(f)
                                              If f.GetType().Name <> "EditorMini" OrElse EstimateModulesTests.Friendly(f, "_MacroProject") Is Nothing Then Return f.GetType().Name = "EditorMini"
                                              Dim events = CType(EstimateModulesTests.Friendly(f, "LstEvents"), ListBox)
                                              events.SelectedIndex = events.Items.Cast(Of Object)().ToList().FindIndex(Function(i) CStr(EstimateModulesTests.Friendly(i, "CanonicalName")) = "On_Macro_Button_1")
                                              CType(EstimateModulesTests.Friendly(f, "edit"), Veldevik.Editor.SyntaxEdit).Source.Text = "Display_Message(""" & text & """, 0)"
                                              CType(EstimateModulesTests.Friendly(f, "btnSaveRequests"), Button).PerformClick()
                                              Return False
                                          End Function)
                                  End Sub
            ' no events macro yet: the button shows nothing
            clickButton1()
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.RequestEditor)
            saveEventsMacro("Button 1 pressed")
            clickButton1()
            ' the events macro changed after it ran: the button runs the new one
            saveEventsMacro("Button 1 again")
            clickButton1()
            Assert.Equal({"Button 1 pressed", "Button 1 again"}, messages)
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>
    ''' In the macro list (ribbon "Open macro") the name column is sorted descending, then a macro package is imported:
    ''' the rebuilt list is sorted ascending and its header carries that one mark.
    ''' </summary>
    <Fact>
    Public Sub AMacroImportedIntoAListSortedDescendingLeavesOneMarkOnTheHeader()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Dim package = Path.Combine(EstimateWindowTests.TheProgram().Folder, "costs_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(package)
        File.WriteAllText(Path.Combine(package, "Costs.vb"), "Namespace QDV_Macro" & vbCrLf & "End Namespace" & vbCrLf)
        w.MatchingEstimate.MyAPI.StretchDirectory(package, package & ".QDVMACRO")
        Dim name As String = Nothing, header As String = Nothing
        Dim answer = EstimateWindowTests.AnswerDialogsSoon(New List(Of String),
            Function(f)
                If f.GetType().Name <> "frmOpenMacro" Then Return False
                Dim list = CType(EstimateModulesTests.Friendly(f, "lstFiles"), ListView)
                name = list.Columns(0).Text.TrimStart(">"c)
                ' the user clicks the name header until it sorts descending
                For i = 1 To 2
                    If list.Columns(0).Text.StartsWith("<<") Then Exit For
                    GetType(ListView).GetMethod("OnColumnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(list, {New ColumnClickEventArgs(0)})
                Next
                ' the file dialog of Import is given the package
                Dim files = EstimateWindowTests.AnswerDialogsSoon(New List(Of String), Function(d) d Is f OrElse EstimateWindowTests.TypeFileName(d, package & ".QDVMACRO"))
                Try
                    CType(EstimateModulesTests.Friendly(f, "btnImport"), Button).PerformClick()
                Finally
                    files.Stop()
                End Try
                header = list.Columns(0).Text
                f.Close()
                Return True
            End Function)
        Try
            w.Form_Activate(Nothing, Nothing)
            Elegant.Ui.ApplicationCommands.OpenQDVMacro.Execute()
        Finally
            answer.Stop()
            EstimateWindowTests.CloseWindow(w)
        End Try
        Assert.Equal(">>" & name, header)
    End Sub

    ''' <summary>The first row inserted through the user API into a custom table of a management database whose rows were never read.</summary>
    <Fact>
    Public Sub ARowIsInsertedIntoACustomTableOfTheManagementDatabase()
        Dim folder As String = Nothing
        Dim api = QdapiTests.NewApi(folder)
        Dim file = IO.Path.Combine(folder, "management.db")
        Dim db As New Database_Management_API.DB_API(file)
        db.CreateDatabase(file)
        db.FillColumns()
        db.LstWorkBooks = db.FillTables()
        ' a new database has its custom tables (customers, project managers...), still empty
        Dim table = QDVUserAPI.UserApiObjectFactory.CreateManagementDatabase(db, api, Nothing).CustomTables.First(Function(t) t.Name = "Customer")
        Dim row = table.InsertRow(Nothing)
        Assert.Equal({row.Guid}, table.GetAllRowGuids())
        db.RemoveAll()
    End Sub

End Class
