' Drives the macro editor in process. A macro is created through its naming dialog, compiled with
' an error, its symbols are read from the code explorer, and once mended it is run against a new
' estimate. Event-handler generation is also checked for both C# and VB forms. Private controls
' and results are reached by reflection through EstimateModulesTests.Friendly. Modal dialogs are
' answered by EstimateWindowTests.AnswerDialogsSoon timers, which each test stops in Finally.
' NullWindow answers the estimate-window interface with defaults, so the estimate can be used
' without a window.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies

Public Class MacroEditorTests

    ''' <summary>An estimate window answering every call with its default (the estimate window is not needed here).</summary>
    Private Class NullWindow
        Inherits RealProxy
        ''' <summary>
        ''' The proxy is built over the IMacrosFrmEstimate interface, so the object it hands out
        ''' implements that interface.
        ''' </summary>
        Public Sub New()
            MyBase.New(GetType(QDAPI.IMacrosFrmEstimate))
        End Sub
        Public Overrides Function Invoke(msg As IMessage) As IMessage
            Dim callMessage = CType(msg, IMethodCallMessage)
            Dim method = CType(callMessage.MethodBase, MethodInfo)
            ' Value-type results get their default, such as 0 or False, because a null cannot be
            ' returned for them. Void methods and reference types get Nothing.
            Dim value As Object = If(method.ReturnType IsNot GetType(Void) AndAlso method.ReturnType.IsValueType, Activator.CreateInstance(method.ReturnType), Nothing)
            ' No out arguments are returned, and the caller's context is passed back, so every
            ' call ends at once without doing anything.
            Return New ReturnMessage(value, Nothing, 0, callMessage.LogicalCallContext, callMessage)
        End Function
    End Class

    <Fact>
    Public Sub TheEditorCreatesAMacroListsItsCompileErrorsAndItsSymbols()
        Dim folder As String = Nothing
        Dim api = QdapiTests.NewApi(folder)
        Dim file = Path.Combine(folder, "est.qdv")
        api.CreateEstimate(file, True)
        Dim es = api.OpenEstimate(file, 1, True)
        ' a new estimate holds no WBS workbook until its window builds it from the program's template
        es.SetWBSWorkbook(SpreadsheetGear.Factory.GetWorkbook(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "defaultboq.xlsx")))
        ' The transparent proxy sends every call made through the interface to Invoke above.
        es._InterfaceFrmEstimate = CType(New NullWindow().GetTransparentProxy(), QDAPI.IMacrosFrmEstimate)
        Dim owner = QDVUserAPI.MacroOwnerExtensionMethods.GetMacroOwner(QDVUserAPI.UserApiObjectFactory.CreateQdvEstimate(es, Nothing))
        ' the user names the new macro in the editor's dialog (any other question on the way is closed)
        Dim answer = EstimateWindowTests.AnswerDialogsSoon(New List(Of String), Function(f)
                                                                                  ' Returning False for any other form lets the timer
                                                                                  ' close it. Returning True marks the naming dialog
                                                                                  ' as handled.
                                                                                  If f.GetType().Name <> "CreateMacro" Then Return False
                                                                                  ' The timer ticks again while the dialog is still
                                                                                  ' open. Tag makes sure the name is typed and Save is
                                                                                  ' clicked only once.
                                                                                  If f.Tag Is Nothing Then
                                                                                      f.Tag = "done"
                                                                                      CType(EstimateModulesTests.Friendly(f, "txtMacroName"), TextBox).Text = "Job1"
                                                                                      CType(EstimateModulesTests.Friendly(f, "btnSave"), Button).PerformClick()
                                                                                  End If
                                                                                  Return True
                                                                              End Function)
        Dim provider As New QDV_Editor.LocalEditorProvider(New Ixdaza.EditorConnector.RemotingQdvEnvironment(api))
        Dim client = provider.CreateEditor()
        Try
            ' The editor must connect within the limit of 5 before a macro can be opened in it.
            Assert.True(provider.WaitUntilEditorIsConnected(5))
            ' Opening a new macro shows the naming dialog, which the timer answers with Job1.
            client.OpenNewMacro(owner)
        Finally
            answer.Stop()
        End Try
        Dim editor = CType(EstimateModulesTests.Friendly(client, "editorForm"), Form)
        ' The saved name must be among the owner's macros.
        Assert.Contains(owner.GetAllMacros().Values, Function(name) name = "Job1")
        Dim edit = CType(EstimateModulesTests.Friendly(editor, "ActiveEdit"), Veldevik.Editor.SyntaxEdit)
        edit.Source.Text = String.Join(vbCrLf, {"Imports Ixdaza.UserApi", "Namespace QDV_Macro", "    Public Class Startup",
            "        Public Shared Sub EntryMethod(ByVal Es As Ixdaza.UserApi.IEstimate, ByVal Context As Ixdaza.UserApi.ICallingContext)",
            "            Dim total As Integer = Twice(3) + undefinedValue", "        End Sub",
            "        Public Shared Function Twice(x As Integer) As Integer", "            Return x * 2", "        End Function",
            "    End Class", "End Namespace", ""})
        ' Marks the text as changed, as typing would, so compiling uses the new source.
        edit.Modified = True
        CType(EstimateModulesTests.Friendly(editor, "mnuCompile"), ToolStripMenuItem).PerformClick()
        ' Each error row's columns are joined with ";", giving one string per row.
        Dim errors = CType(EstimateModulesTests.Friendly(editor, "lvErrors"), ListView).Items.Cast(Of ListViewItem)().
            Select(Function(item) String.Join(";", item.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text)))
        ' The comparison is in lower case, so a match does not depend on how the message cases the
        ' identifier.
        Assert.Contains(errors, Function(line) line.ToLower().Contains("undefinedvalue"))
        ' Calls the refresh of the code views directly, so the symbol tree reflects the current
        ' source.
        editor.GetType().GetMethod("UpdateCodeViews", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public, Nothing, Type.EmptyTypes, Nothing).Invoke(editor, Nothing)
        Dim symbols As New List(Of String)
        ' The lambda is declared before it is assigned so that it can call itself. It collects
        ' every node's text, depth first.
        Dim walk As Action(Of TreeNodeCollection) = Sub(nodes)
                                                        For Each n As TreeNode In nodes
                                                            symbols.Add(n.Text.Trim())
                                                            walk(n.Nodes)
                                                        Next
                                                    End Sub
        walk(CType(EstimateModulesTests.Friendly(EstimateModulesTests.Friendly(editor, "codeExplorer"), "tvSyntax"), TreeView).Nodes)
        Assert.Contains("Startup", symbols)
        ' StartsWith is used because the function's node text can carry more than its name.
        Assert.Contains(symbols, Function(s) s.StartsWith("Twice"))
        ' mended, the macro runs from the editor against its estimate (the no-licence notice it shows first is closed)
        edit.Source.Text = edit.Source.Text.Replace("Dim total As Integer = Twice(3) + undefinedValue",
            "Es.CurrentVersion.GlobalVariables.SetVariableValue(""GLV_Run"", Twice(3), Ixdaza.UserApi.GlobalVariableType.TypeNumeric)")
        ' The replaced text must again be marked as modified, so that Run compiles the mended
        ' code.
        edit.Modified = True
        Dim shown As New List(Of String)
        Dim closer = EstimateWindowTests.AnswerDialogsSoon(shown)
        Try
            CType(EstimateModulesTests.Friendly(editor, "mnuRun"), ToolStripMenuItem).PerformClick()
        Finally
            closer.Stop()
        End Try
        ' Twice(3) gives 6, stored as a numeric global variable. Reading 6.0 back shows that the
        ' macro ran against this estimate.
        Assert.Equal(6.0, CDbl(es.GetGlobalVariables()("GLV_Run").Value))
        editor.Close()
        es.CloseEstimate()
    End Sub

    ''' <summary>
    ''' What the editor does when the user picks an event of the form or of one of its fields in the navigation bar (033
    ''' CodeGeneration): the generator of the macro's language shows the handler, or writes it first; returns its result.
    ''' </summary>
    Private Shared Function ShowOrWriteHandler(generator As Object, code As String, target As String, root As Boolean, control As Type, eventName As String) As Object
        ' Builds the descriptor by reflection from the target's name, the control type (or Nothing
        ' when the target is the root form) and the root flag.
        Dim descriptor = Activator.CreateInstance(GetType(QDV_Editor.LocalEditorProvider).Assembly.GetType("QDV_Editor.CodeGeneration.EventTargetDescriptor"), target, If(root, Nothing, control), root)
        ' The event comes from the control type's event list by name, and the generator returns an
        ' object whose FinalCode and UserData the tests read.
        Return generator.GetType().GetMethod("GetOrInsertEventhandler").Invoke(generator, {code, descriptor, ComponentModel.TypeDescriptor.GetEvents(control)(eventName)})
    End Function

    Private Shared Function NewGenerator(name As String) As Object
        ' The True argument allows a non-public parameterless constructor to be used.
        Return Activator.CreateInstance(GetType(QDV_Editor.LocalEditorProvider).Assembly.GetType("QDV_Editor.CodeGeneration." & name), True)
    End Function

    <Fact>
    Public Sub AButtonHandlerIsWrittenInACsharpFormWhoseConstructorHandlesItsLoad()
        Dim code = String.Join(vbCrLf, {"namespace QDV_Macro", "{", "    public class Form1 : System.Windows.Forms.Form", "    {",
            "        private System.Windows.Forms.Button button1 = new System.Windows.Forms.Button();",
            "        public Form1()", "        {", "            InitializeComponent();", "            Load += new System.EventHandler(Form1_Load);", "        }",
            "        private void InitializeComponent() { }",
            "        private void Form1_Load(object sender, System.EventArgs e) { }", "    }", "}", ""})
        ' The form's constructor already hooks Load. The button's hook must still be added with
        ' "this." and its handler method written.
        Dim final = CStr(EstimateModulesTests.Friendly(ShowOrWriteHandler(NewGenerator("CsharpRoslynCodeGenerator"), code, "button1", False, GetType(Button), "Click"), "FinalCode"))
        Assert.Contains("this.button1.Click += new System.EventHandler(this.button1_Click);", final)
        Assert.Contains("private void button1_Click(object sender, System.EventArgs e)", final)
    End Sub

    <Fact>
    Public Sub TheFormsHandlerAddedInItsConstructorIsShownNotWrittenAgain()
        Dim code = String.Join(vbCrLf, {"Namespace QDV_Macro", "    Public Class Form1", "        Inherits System.Windows.Forms.Form",
            "        Public Sub New()", "            AddHandler MyBase.Load, New System.EventHandler(AddressOf Form1_Load)", "        End Sub",
            "        Private Sub Form1_Load(sender As Object, e As System.EventArgs)", "        End Sub",
            "    End Class", "End Namespace", ""})
        Dim result = ShowOrWriteHandler(NewGenerator("VbRoslynCodeGenerator"), code, "Form1", True, GetType(Form), "Load")
        ' The Load handler already hooked in the constructor is found, so the code comes back
        ' unchanged and UserData names that handler.
        Assert.Equal(code, CStr(EstimateModulesTests.Friendly(result, "FinalCode")))
        Assert.Equal("Form1_Load", CStr(EstimateModulesTests.Friendly(result, "UserData")))
    End Sub

    <Fact>
    Public Sub AHandlerWrittenAfterTheUserChangedTheCaseOfTheCodeKeepsTheChange()
        Dim generator = NewGenerator("VbRoslynCodeGenerator")
        Dim code = String.Join(vbCrLf, {"Namespace QDV_Macro", "    Public Class Form1", "        Inherits System.Windows.Forms.Form",
            "        Friend WithEvents Button1 As New System.Windows.Forms.Button()",
            "        Private Sub Form1_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load", "            Text = ""hello""", "        End Sub",
            "    End Class", "End Namespace", ""})
        ' the editor keeps the code written in its text source
        Dim source As New Veldevik.Editor.TextSource.TextSource()
        ' The first request writes a Click handler for Button1, and the result is kept in the text
        ' source as the editor would keep it.
        source.Text = CStr(EstimateModulesTests.Friendly(ShowOrWriteHandler(generator, code, "Button1", False, GetType(Button), "Click"), "FinalCode"))
        ' the user writes the form's title with a capital, then picks another event of the button
        source.Text = source.Text.Replace("""hello""", """Hello""")
        ' The second request starts from the user's edited text, so the output must contain both
        ' the Leave handler and the capital the user typed.
        Dim final = CStr(EstimateModulesTests.Friendly(ShowOrWriteHandler(generator, source.Text, "Button1", False, GetType(Button), "Leave"), "FinalCode"))
        Assert.Contains("Handles Button1.Leave", final)
        Assert.Contains("Text = ""Hello""", final)
    End Sub

End Class
