Imports System.IO
Imports QDAPI
Imports Quick_Devis.NET

''' <summary>The versions of an estimate (037 frmVersions) driven as the program joins it: the modal dialogs are answered by a timer as a user would.</summary>
Public Class VersionsTests

    ''' <summary>Presses the OK / Yes button of a message box; False when f has none.</summary>
    Private Shared Function Accept(f As Form) As Boolean
        For Each b In f.Controls.OfType(Of Button)()
            If b.DialogResult = DialogResult.OK OrElse b.DialogResult = DialogResult.Yes Then
                b.PerformClick()
                Return True
            End If
        Next
        Return False
    End Function

    <Fact>
    Public Sub AnEarlierVersionIsMadeCurrentAgainFromTheVersionsWindow()
        Dim p = EstimateWindowTests.TheProgram()
        ' the waiting bar shows no window while the long work runs (see EstimateWindowTests.ANewVersionIsCreatedFromTheVersionsWindow)
        Dim barWindow = GetType(Elegant.Ui.QDV.WaitingBar).GetField("_mainform", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        barWindow.SetValue(Elegant.Ui.MainForm.MainWaitingBar, Nothing)
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Dim again As frmEstimate = Nothing
        Dim t As Timer = Nothing
        Try
            w.Form_Activate(Nothing, Nothing)
            Dim file = w.MatchingEstimate.FullPathOnDisk
            ' version A (the root task alone) is kept; version B gets a sub-task
            w.MatchingEstimate.CreateNewProgressStatement(0, "", Now, "", Environment.UserName, Now)
            w.TreeView1.SelectedNode = w.TreeView1.Nodes(0)
            Elegant.Ui.ApplicationCommands.InsertSubTask.Execute()
            Assert.Equal(2, w.MatchingEstimate.GetWBSGUIDsAndHexIndexes().Count)
            ' the versions window: the user selects version A (first row) and makes it current, accepting every question
            Dim enabled = False, done = False
            t = EstimateWindowTests.AnswerDialogsSoon(New List(Of String),
                Function(f)
                    If TypeOf f Is MelneRia.frmEnterTextVersion Then
                        CType(f.GetType().GetProperty("btnOK", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).GetValue(f), Button).PerformClick()
                        Return True
                    End If
                    If TypeOf f Is frmVersions Then
                        If done Then Return False
                        done = True
                        f.BeginInvoke(Sub()
                                          Try
                                              Dim flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public
                                              Dim sheet = f.GetType().GetField("wsheet", flags).GetValue(f)
                                              sheet.WindowInfo.SetSelection(sheet.Cells(1, 0).EntireRow, sheet.Cells(1, 0), 0)
                                              f.GetType().GetMethod("MyWorkbookView1_RangeSelectionChanged", flags).Invoke(f, {Nothing, Nothing})
                                              Dim makeCurrent = CType(f.GetType().GetProperty("btnMakeCurrent", flags).GetValue(f), Button)
                                              enabled = makeCurrent.Enabled
                                              If enabled Then makeCurrent.PerformClick() Else f.Close()
                                          Catch ex As Exception
                                              Console.WriteLine("versions window: " & ex.ToString())
                                              f.Close()
                                          End Try
                                      End Sub)
                        Return True
                    End If
                    Return Accept(f)
                End Function)
            Elegant.Ui.ApplicationCommands.SelectProgressVersion.Execute()
            t.Stop()
            Assert.True(enabled)
            ' the window asked to close is closed; unshown, it skipped the closing work of a shown one, run here: it is left (gives the
            ' ribbon's commands back) and closes as CloseAndRelease does, after the user's Yes to its question (save the estimate)
            Assert.True(w.IsDisposed)
            GetType(frmEstimate).GetMethod("frmEstimate_Deactivate", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(w, {Nothing, EventArgs.Empty})
            w.MatchingEstimate.SaveEstimate()
            w.ESTIMATEForm_FormClosing(w, Nothing)
            ' the estimate was closed; opened again it holds version A's tasks, as version C
            t = EstimateWindowTests.AnswerDialogsSoon(New List(Of String), Function(f) EstimateWindowTests.TypeFileName(f, file))
            Elegant.Ui.ApplicationCommands.Open.Execute()
            t.Stop()
            again = MelneRia.MDIChildHandler.GetChilds.OfType(Of frmEstimate)().Single(Function(x) x IsNot w AndAlso x.MatchingEstimate.FullPathOnDisk = file)
            Assert.Empty(again.TreeView1.Nodes(0).Nodes)
            Assert.Equal(1, again.MatchingEstimate.GetWBSGUIDsAndHexIndexes().Count)
            Assert.Equal("C", again.MatchingEstimate.GetVersionID())
        Finally
            If t IsNot Nothing Then t.Stop()
            barWindow.SetValue(Elegant.Ui.MainForm.MainWaitingBar, p.MainWindow)
            EstimateWindowTests.CloseWindow(w)
            EstimateWindowTests.CloseWindow(again)
        End Try
    End Sub

End Class
