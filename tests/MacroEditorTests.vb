Imports System.IO
Imports System.Reflection
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies

Public Class MacroEditorTests

    ''' <summary>An estimate window answering every call with its default (the estimate window is not needed here).</summary>
    Private Class NullWindow
        Inherits RealProxy
        Public Sub New()
            MyBase.New(GetType(QDAPI.IMacrosFrmEstimate))
        End Sub
        Public Overrides Function Invoke(msg As IMessage) As IMessage
            Dim callMessage = CType(msg, IMethodCallMessage)
            Dim method = CType(callMessage.MethodBase, MethodInfo)
            Dim value As Object = If(method.ReturnType IsNot GetType(Void) AndAlso method.ReturnType.IsValueType, Activator.CreateInstance(method.ReturnType), Nothing)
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
        es._InterfaceFrmEstimate = CType(New NullWindow().GetTransparentProxy(), QDAPI.IMacrosFrmEstimate)
        Dim owner = QDVUserAPI.MacroOwnerExtensionMethods.GetMacroOwner(QDVUserAPI.UserApiObjectFactory.CreateQdvEstimate(es, Nothing))
        ' the user names the new macro in the editor's dialog (any other question on the way is closed)
        Dim answer = EstimateWindowTests.AnswerDialogsSoon(New List(Of String), Function(f)
                                                                                  If f.GetType().Name <> "CreateMacro" Then Return False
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
            Assert.True(provider.WaitUntilEditorIsConnected(5))
            client.OpenNewMacro(owner)
        Finally
            answer.Stop()
        End Try
        Dim editor = CType(EstimateModulesTests.Friendly(client, "editorForm"), Form)
        Assert.Contains(owner.GetAllMacros().Values, Function(name) name = "Job1")
        Dim edit = CType(EstimateModulesTests.Friendly(editor, "ActiveEdit"), Veldevik.Editor.SyntaxEdit)
        edit.Source.Text = String.Join(vbCrLf, {"Imports Ixdaza.UserApi", "Namespace QDV_Macro", "    Public Class Startup",
            "        Public Shared Sub EntryMethod(ByVal Es As Ixdaza.UserApi.IEstimate, ByVal Context As Ixdaza.UserApi.ICallingContext)",
            "            Dim total As Integer = Twice(3) + undefinedValue", "        End Sub",
            "        Public Shared Function Twice(x As Integer) As Integer", "            Return x * 2", "        End Function",
            "    End Class", "End Namespace", ""})
        edit.Modified = True
        CType(EstimateModulesTests.Friendly(editor, "mnuCompile"), ToolStripMenuItem).PerformClick()
        Dim errors = CType(EstimateModulesTests.Friendly(editor, "lvErrors"), ListView).Items.Cast(Of ListViewItem)().
            Select(Function(item) String.Join(";", item.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text)))
        Assert.Contains(errors, Function(line) line.ToLower().Contains("undefinedvalue"))
        editor.GetType().GetMethod("UpdateCodeViews", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public, Nothing, Type.EmptyTypes, Nothing).Invoke(editor, Nothing)
        Dim symbols As New List(Of String)
        Dim walk As Action(Of TreeNodeCollection) = Sub(nodes)
                                                        For Each n As TreeNode In nodes
                                                            symbols.Add(n.Text.Trim())
                                                            walk(n.Nodes)
                                                        Next
                                                    End Sub
        walk(CType(EstimateModulesTests.Friendly(EstimateModulesTests.Friendly(editor, "codeExplorer"), "tvSyntax"), TreeView).Nodes)
        Assert.Contains("Startup", symbols)
        Assert.Contains(symbols, Function(s) s.StartsWith("Twice"))
        ' mended, the macro runs from the editor against its estimate (the no-licence notice it shows first is closed)
        edit.Source.Text = edit.Source.Text.Replace("Dim total As Integer = Twice(3) + undefinedValue",
            "Es.CurrentVersion.GlobalVariables.SetVariableValue(""GLV_Run"", Twice(3), Ixdaza.UserApi.GlobalVariableType.TypeNumeric)")
        edit.Modified = True
        Dim shown As New List(Of String)
        Dim closer = EstimateWindowTests.AnswerDialogsSoon(shown)
        Try
            CType(EstimateModulesTests.Friendly(editor, "mnuRun"), ToolStripMenuItem).PerformClick()
        Finally
            closer.Stop()
        End Try
        Assert.Equal(6.0, CDbl(es.GetGlobalVariables()("GLV_Run").Value))
        editor.Close()
        es.CloseEstimate()
    End Sub

End Class
