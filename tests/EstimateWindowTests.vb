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

    <Fact>
    Public Sub ANewEstimateOpensInItsWindow()
        Dim p = TheProgram()
        Dim shown As New List(Of String)
        Dim file = Path.Combine(p.Folder, "new.qdv")
        Dim t = AnswerDialogsSoon(shown, Function(f) TypeFileName(f, file))
        Elegant.Ui.ApplicationCommands.NewEstimate.Execute()
        t.Stop()
        Dim windows = MelneRia.MDIChildHandler.GetChilds.OfType(Of frmEstimate)().ToList()
        Console.WriteLine("shown: " & String.Join(" | ", shown))
        Console.WriteLine("silent: " & String.Join(" | ", If(Common.GetSilentMessageStack(), {})))
        If IO.File.Exists(Common.ErrorFileName) Then Console.WriteLine(IO.File.ReadAllText(Common.ErrorFileName))
        Assert.Single(windows)
    End Sub

End Class
