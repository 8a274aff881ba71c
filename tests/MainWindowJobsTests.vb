Imports System.IO
Imports QDAPI
Imports Quick_Devis.NET

''' <summary>
''' The jobs of the main window (034 Elegant.Ui.MainForm) as the program joins them (037 My.MyApplication), run from behind
''' the licence check on the program of EstimateWindowTests.TheProgram(): through the ribbon buttons and commands, the
''' backstage and the status bar. Where a job needs the window on screen (the backstage), it is shown without its delayed
''' start, which holds the licence check (MainWindowTests shows that check refusing), and hidden again afterwards.
''' </summary>
Public Class MainWindowJobsTests
    Implements IDisposable

    ''' <summary>The dialog answers of the test now running (EstimateWindowTests.AnswerDialogsSoon): stopped after it, also when it failed.</summary>
    Private Shared ReadOnly Answers As New List(Of Timer)

    Private Shared Function Answering(shown As List(Of String), Optional answer As Func(Of Form, Boolean) = Nothing) As Timer
        Dim t = EstimateWindowTests.AnswerDialogsSoon(shown, answer)
        Answers.Add(t)
        Return t
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each t In Answers
            t.Stop()
        Next
        Answers.Clear()
    End Sub

    Private Const Flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public

    ''' <summary>A control or member of a window that is Friend or Private to its part.</summary>
    Private Shared Function Member(o As Object, name As String) As Object
        Dim t = o.GetType()
        While t IsNot Nothing
            Dim p = t.GetProperty(name, Flags Or Reflection.BindingFlags.DeclaredOnly)
            If p IsNot Nothing Then Return p.GetValue(o)
            Dim f = t.GetField(name, Flags Or Reflection.BindingFlags.DeclaredOnly)
            If f IsNot Nothing Then Return f.GetValue(o)
            t = t.BaseType
        End While
        Throw New MissingMemberException(o.GetType().Name, name)
    End Function

    ''' <summary>A new estimate in its window (EstimateWindowTests.OpenNewEstimateWindow), made the active one.</summary>
    Private Shared Function OpenNewEstimate() As frmEstimate
        Dim window = EstimateWindowTests.OpenNewEstimateWindow()
        ' it becomes the active window: the one active before is deactivated
        For Each other In MelneRia.MDIChildHandler.GetChilds.OfType(Of frmEstimate)().Where(Function(w) w IsNot window AndAlso Not w.IsDisposed).ToList()
            Deactivate(other)
        Next
        Watch(window)
        window.Form_Activate(Nothing, Nothing)
        Count(window, 1)
        Return window
    End Function

    ''' <summary>
    ''' How often each window took the ribbon's commands (each activation subscribes them: by hand here, and by the window
    ''' manager while the main window is on screen) without giving them back (each deactivation unsubscribes them once).
    ''' </summary>
    Private Shared ReadOnly Activations As New Dictionary(Of frmEstimate, Integer)

    Private Shared Sub Count(window As frmEstimate, change As Integer)
        Dim n As Integer
        Activations.TryGetValue(window, n)
        Activations(window) = n + change
    End Sub

    Private Shared Sub Watch(window As frmEstimate)
        If window Is Nothing OrElse Activations.ContainsKey(window) Then Return
        Activations(window) = 0
        AddHandler window.Activated, Sub() Count(window, 1)
        AddHandler window.Deactivate, Sub() Count(window, -1)
    End Sub

    ''' <summary>
    ''' Closes a window as EstimateWindowTests does (which deactivates it once more), after it gave back the commands of every
    ''' activation counted (one more deactivation takes nothing away: for an activation before it was watched).
    ''' </summary>
    Private Shared Sub CloseWindow(window As frmEstimate)
        Dim n As Integer
        If window IsNot Nothing AndAlso Activations.TryGetValue(window, n) Then
            For i = 1 To n
                Deactivate(window)
            Next
            Activations.Remove(window)
        End If
        EstimateWindowTests.CloseWindow(window)
    End Sub

    Private Shared Function EstimateOf(file As String) As frmEstimate
        Return MelneRia.MDIChildHandler.GetChilds.OfType(Of frmEstimate)().FirstOrDefault(Function(w) Not w.IsDisposed AndAlso String.Equals(w.MatchingEstimate.FullPathOnDisk, file, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>What an estimate window does when it loses activation (its handlers leave the ribbon commands).</summary>
    Private Shared Sub Deactivate(window As frmEstimate)
        window.GetType().GetMethod("frmEstimate_Deactivate", Flags).Invoke(window, {window, EventArgs.Empty})
        Count(window, -1)
    End Sub

    ''' <summary>
    ''' Shows the main window as the program does once its licence is checked: the delayed start (TimerDelayLoad, the
    ''' licence check) is stopped before it runs.
    ''' </summary>
    Friend Shared Sub ShowMainWindow(main As Elegant.Ui.MainForm)
        ' on screen the windows are activated by the window manager: the one made active unshown gives its activation back
        For Each window In MelneRia.MDIChildHandler.GetChilds.OfType(Of frmEstimate)().Where(Function(w) Not w.IsDisposed).ToList()
            Deactivate(window)
        Next
        main.Show()
        CType(Member(main, "TimerDelayLoad"), Timer).Enabled = False
    End Sub

    ''' <summary>Hides the main window again without closing it: the other tests use it unshown (its window handle destroyed).</summary>
    Friend Shared Sub HideMainWindow(main As Elegant.Ui.MainForm)
        main.Hide()
        GetType(Control).GetMethod("DestroyHandle", Flags).Invoke(main, Nothing)
    End Sub

    Private Shared Function WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 30) As Boolean
        Dim until = Date.Now.AddSeconds(seconds)
        While Not condition() AndAlso Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return condition()
    End Function

    <Fact>
    Public Sub TheZoomSliderZoomsTheActiveEstimate()
        Dim p = EstimateWindowTests.TheProgram()
        Dim window = OpenNewEstimate()
        Try
            Dim view = CType(Member(window, "wbViewBoQ"), SpreadsheetGear.Windows.Forms.WorkbookView)
            ' 0..200 with 100 in the middle: 150 is 100% + 150%
            CType(Member(p.MainWindow, "ZoomSlider"), Elegant.Ui.Slider).Value = 150
            Assert.Equal(250, view.ActiveWorksheet.WindowInfo.Zoom)
        Finally
            CloseWindow(window)
        End Try
    End Sub

    <Fact>
    Public Sub TheWindowButtonsArrangeTheEstimates()
        Dim p = EstimateWindowTests.TheProgram()
        Dim first = OpenNewEstimate()
        Dim second = OpenNewEstimate()
        Try
            ShowMainWindow(p.MainWindow)
            CType(Member(p.MainWindow, "ButtonWindowVertical"), Elegant.Ui.Button).PerformClick()
            Assert.Equal(first.Top, second.Top)
            Assert.NotEqual(first.Left, second.Left)
            CType(Member(p.MainWindow, "ButtonWindowHorizontal"), Elegant.Ui.Button).PerformClick()
            Assert.Equal(first.Left, second.Left)
            Assert.NotEqual(first.Top, second.Top)
        Finally
            HideMainWindow(p.MainWindow)
            CloseWindow(first)
            CloseWindow(second)
        End Try
    End Sub

    <Fact>
    Public Sub AnOpenedEstimateIsARecentDocumentThatReopens()
        Dim p = EstimateWindowTests.TheProgram()
        Dim window = OpenNewEstimate()
        Dim file = window.MatchingEstimate.FullPathOnDisk
        CloseWindow(window)
        Assert.Null(EstimateOf(file))
        Try
            ShowMainWindow(p.MainWindow)
            CType(Member(p.MainWindow, "MainRibbon"), Elegant.Ui.Ribbon).BackstageViewVisible = True
            Dim pins = CType(Member(p.MainWindow, "PinListRecentDocuments"), Elegant.Ui.PinList)
            Dim index = pins.Items.ToList().FindIndex(Function(i) i.ButtonTooltipText = file)
            Assert.True(index >= 0)
            ' a click on the entry
            Dim t = Answering(New List(Of String))
            GetType(Control).GetMethod("OnMouseClick", Flags).Invoke(pins, {New MouseEventArgs(MouseButtons.Left, 1, 10, index * 36 + 10, 0)})
            t.Stop()
            window = EstimateOf(file)
            Assert.NotNull(window)
            Watch(window)
        Finally
            HideMainWindow(p.MainWindow)
            CloseWindow(window)
        End Try
    End Sub

    <Fact>
    Public Sub ARecentDocumentThatNoLongerExistsIsDropped()
        Dim window = OpenNewEstimate()
        Dim file = window.MatchingEstimate.FullPathOnDisk
        CloseWindow(window)
        IO.File.Delete(file)
        Dim t = Answering(New List(Of String))
        With Elegant.Ui.ApplicationCommands.PinListRecentDocuments
            .Data = file
            .Execute()
        End With
        t.Stop()
        Assert.Null(EstimateOf(file))
        Assert.DoesNotContain(file, Elegant.Ui.MainForm.RecentDocuments.RecentDocumentsList)
    End Sub

    <Fact>
    Public Sub TheOptionsSetTheVatOfTheActiveEstimate()
        Dim p = EstimateWindowTests.TheProgram()
        Dim window = OpenNewEstimate()
        Try
            ShowMainWindow(p.MainWindow)
            window.Activate()
            Dim options As Form = Nothing
            Dim t = Answering(New List(Of String), Function(f)
                                                                                  If TypeOf f IsNot frmOptions OrElse options IsNot Nothing Then Return False
                                                                                  options = f
                                                                                  CType(Member(f, "chkVAT"), CheckBox).Checked = True
                                                                                  CType(Member(f, "txtVATRate"), TextBox).Text = "20"
                                                                                  Dim ok = CType(Member(f, "btnOK"), Button)
                                                                                  f.BeginInvoke(New Action(AddressOf ok.PerformClick))
                                                                                  Return True
                                                                              End Function)
            Elegant.Ui.ApplicationCommands.Options.Execute()
            t.Stop()
            Assert.NotNull(options)
            Assert.Equal(20.0, CDbl(Member(window, "VATRate")))
            Assert.True(CBool(Member(window, "VATEnabled")))
        Finally
            HideMainWindow(p.MainWindow)
            CloseWindow(window)
        End Try
    End Sub

    <Fact>
    Public Sub TheAnalyticsWindowOpensOnTheActiveEstimate()
        ' the installed sample reports (none here)
        For Each folder In {"Reports", "GenericReports", "DataSource"}
            Directory.CreateDirectory(Path.Combine(LorsaTro.Common.CommonUtility.ApplicationStartupPath(), "Samples", "Reports", "Analytics", folder))
        Next
        Dim window = OpenNewEstimate()
        Try
            Dim analytics As New List(Of Form)
            Dim t = Answering(New List(Of String), Function(f)
                                                                                  If TypeOf f IsNot QDVAnalytics.frmAnalyticsReports OrElse analytics.Contains(f) Then Return False
                                                                                  analytics.Add(f)
                                                                                  Dim close = CType(Member(f, "ButtonClose"), Button)
                                                                                  f.BeginInvoke(New Action(AddressOf close.PerformClick))
                                                                                  Return True
                                                                              End Function)
            Elegant.Ui.ApplicationCommands.ButtonReportingEngine.Execute()
            t.Stop()
            Assert.Single(analytics)
            Assert.Same(window.MatchingEstimate, Member(analytics(0), "_Estimate"))
        Finally
            CloseWindow(window)
        End Try
    End Sub

    <Fact>
    Public Sub ThemesSwitchAndAreKept()
        Dim p = EstimateWindowTests.TheProgram()
        Try
            ShowMainWindow(p.MainWindow)
            Dim themes = CType(Member(p.MainWindow, "ComboBoxThemes"), Elegant.Ui.ComboBox)
            themes.SelectedItem = Elegant.Ui.MainForm.Office2010BlackTheme.Name
            Assert.Equal(Drawing.Color.FromArgb(115, 115, 115).ToArgb(), p.MainWindow.BackColor.ToArgb())
            Assert.Equal(Elegant.Ui.MainForm.Office2010BlackTheme.Name, p.Api.CommonSettings.Theme)
            ' the settings are written when the backstage closes
            Dim ribbon = CType(Member(p.MainWindow, "MainRibbon"), Elegant.Ui.Ribbon)
            ribbon.BackstageViewVisible = True
            ribbon.BackstageViewVisible = False
            Assert.Contains(Elegant.Ui.MainForm.Office2010BlackTheme.Name, File.ReadAllText(p.Api.CommonSettings.FileName))
        Finally
            HideMainWindow(p.MainWindow)
        End Try
    End Sub

    <Fact>
    Public Sub ThePrintPageListsThePrintersAndPreviewsTheEstimate()
        Dim p = EstimateWindowTests.TheProgram()
        Dim window = OpenNewEstimate()
        Try
            ShowMainWindow(p.MainWindow)
            Dim printers = CType(Member(p.MainWindow, "ComboPrinter"), Elegant.Ui.ComboBox)
            Assert.True(WaitFor(Function() printers.Items.Count > 0), "no printer listed")
            Dim backstage = CType(Member(p.MainWindow, "SampleBackstageView"), Elegant.Ui.BackstageView)
            CType(Member(p.MainWindow, "MainRibbon"), Elegant.Ui.Ribbon).BackstageViewVisible = True
            backstage.CurrentPage = CType(Member(p.MainWindow, "BackstageViewPage2"), Elegant.Ui.BackstageViewPage)
            Dim what = CType(Member(p.MainWindow, "ComboBoxPrintWhat"), Elegant.Ui.ComboBox)
            If what.SelectedItem Is Nothing Then what.SelectedIndex = 0
            Dim preview = Member(Member(p.MainWindow, "PrintPreviewControl"), "PrintPreviewControl")
            ' a refresh clears the document for 100 ms before it sets the new one
            Assert.True(WaitFor(Function() CInt(Member(preview, "PageCount")) > 0 AndAlso Member(preview, "Document") IsNot Nothing), "no page previewed")
            ' the pane draws it: a white page over much of the preview (a preview left at its first size shows nothing)
            Dim pane = CType(preview, Control)
            Dim shot As New Drawing.Bitmap(Math.Max(1, pane.Width), Math.Max(1, pane.Height))
            pane.DrawToBitmap(shot, New Drawing.Rectangle(Drawing.Point.Empty, shot.Size))
            Dim white = Aggregate x In Enumerable.Range(0, shot.Width \ 8), y In Enumerable.Range(0, shot.Height \ 8)
                        Where shot.GetPixel(x * 8, y * 8).ToArgb() = Drawing.Color.White.ToArgb() Into Count()
            Assert.True(white * 64 > shot.Width * shot.Height \ 4, "the preview pane shows no page")
            ' the page of the expanded WBS (the new estimate's item) prints its rows (the print area set for it: column titles,
            ' items, totals), not only the header and footer above and below them: more than two rows of text (about ten dark
            ' lines each) between the top and bottom tenth of the page
            Assert.Equal("Expanded WBS", CStr(what.SelectedItem))
            Dim document = CType(Member(preview, "Document"), Drawing.Printing.PrintDocument)
            Dim pages As New Drawing.Printing.PreviewPrintController
            document.PrintController = pages
            document.Print()
            Dim page = CType(pages.GetPreviewPageInfo()(0).Image, Drawing.Bitmap)
            Dim lines = Enumerable.Range(page.Height \ 10, page.Height * 8 \ 10).Count(Function(y) Enumerable.Range(0, page.Width \ 2).Any(Function(x) page.GetPixel(x * 2, y).GetBrightness() < 0.5))
            Assert.True(lines > 30, "the page shows no rows")
        Finally
            HideMainWindow(p.MainWindow)
            CloseWindow(window)
        End Try
    End Sub

    ''' <summary>A sheet given to the print page with no estimate is previewed too.</summary>
    <Fact>
    Public Sub ThePrintPagePreviewsASheetGivenWithoutAnEstimate()
        Dim p = EstimateWindowTests.TheProgram()
        Dim sheet = SpreadsheetGear.Factory.GetWorkbook().Worksheets(0)
        sheet.Cells("A1").Value = "A sheet"
        Try
            ShowMainWindow(p.MainWindow)
            Dim printers = CType(Member(p.MainWindow, "ComboPrinter"), Elegant.Ui.ComboBox)
            Assert.True(WaitFor(Function() printers.Items.Count > 0), "no printer listed")
            CType(Member(p.MainWindow, "MainRibbon"), Elegant.Ui.Ribbon).BackstageViewVisible = True
            CType(Member(p.MainWindow, "SampleBackstageView"), Elegant.Ui.BackstageView).CurrentPage = CType(Member(p.MainWindow, "BackstageViewPage2"), Elegant.Ui.BackstageViewPage)
            p.MainWindow.AddPrintObject("A sheet", Nothing, sheet)
            CType(Member(p.MainWindow, "ComboBoxPrintWhat"), Elegant.Ui.ComboBox).SelectedItem = "A sheet"
            Dim preview = Member(Member(p.MainWindow, "PrintPreviewControl"), "PrintPreviewControl")
            Assert.True(WaitFor(Function() CInt(Member(preview, "PageCount")) > 0), "no page previewed")
        Finally
            p.MainWindow.RemovePrintObject("A sheet")
            HideMainWindow(p.MainWindow)
        End Try
    End Sub

    ''' <summary>Ranges of two sheets given to the print page print each page in its own sheet's orientation, also when printed again after the preview.</summary>
    <Fact>
    Public Sub PrintablesPrintedAgainKeepTheOrientationOfEachPage()
        Dim p = EstimateWindowTests.TheProgram()
        Dim book = SpreadsheetGear.Factory.GetWorkbook()
        Dim upright = book.Worksheets(0)
        Dim wide = book.Worksheets.Add()
        upright.Cells("A1").Value = "Upright"
        wide.Cells("A1").Value = "Wide"
        wide.PageSetup.Orientation = SpreadsheetGear.PageOrientation.Landscape
        Try
            ShowMainWindow(p.MainWindow)
            Dim printers = CType(Member(p.MainWindow, "ComboPrinter"), Elegant.Ui.ComboBox)
            Assert.True(WaitFor(Function() printers.Items.Count > 0), "no printer listed")
            CType(Member(p.MainWindow, "MainRibbon"), Elegant.Ui.Ribbon).BackstageViewVisible = True
            CType(Member(p.MainWindow, "SampleBackstageView"), Elegant.Ui.BackstageView).CurrentPage = CType(Member(p.MainWindow, "BackstageViewPage2"), Elegant.Ui.BackstageViewPage)
            p.MainWindow.AddPrintablesObject("Two sheets", New List(Of SpreadsheetGear.IPrintable) From {upright.Cells("A1"), wide.Cells("A1")})
            CType(Member(p.MainWindow, "ComboBoxPrintWhat"), Elegant.Ui.ComboBox).SelectedItem = "Two sheets"
            Dim preview = Member(Member(p.MainWindow, "PrintPreviewControl"), "PrintPreviewControl")
            Assert.True(WaitFor(Function() CInt(Member(preview, "PageCount")) > 0), "no page previewed")
            ' printed again (as the print button does after the preview): page by page, the orientation of its sheet
            Dim document = CType(Member(preview, "Document"), Drawing.Printing.PrintDocument)
            Dim landscape As New List(Of Boolean)
            Dim onPage As Drawing.Printing.PrintPageEventHandler = Sub(sender, e) landscape.Add(e.PageSettings.Landscape)
            AddHandler document.PrintPage, onPage
            document.PrintController = New Drawing.Printing.PreviewPrintController
            document.Print()
            RemoveHandler document.PrintPage, onPage
            Assert.Equal({False, True}, landscape.ToArray())
        Finally
            p.MainWindow.RemovePrintObject("Two sheets")
            HideMainWindow(p.MainWindow)
        End Try
    End Sub

    ''' <summary>Ticks (or unticks) a ribbon tab in the customisation dialog and saves it for the current user.</summary>
    Private Shared Function CustomiseRibbon(main As Elegant.Ui.MainForm, tab As String, hidden As Boolean) As Boolean
        Dim listed As Boolean = False
        Dim t = Answering(New List(Of String), Function(f)
                                                                 If TypeOf f IsNot Elegant.Ui.frmCustomizeRibbon Then Return False
                                                                 Dim tree = CType(Member(f, "TreeListSettings"), DevExpress.XtraTreeList.TreeList)
                                                                 Dim node = tree.Nodes.Cast(Of DevExpress.XtraTreeList.Nodes.TreeListNode).FirstOrDefault(Function(n) CStr(n.GetValue(1)) = tab)
                                                                 If node Is Nothing Then Return False
                                                                 listed = node.Nodes.Count > 0
                                                                 node.Item(2) = hidden
                                                                 ' clicked after this answer, so that the messages it shows are answered too
                                                                 Dim save = CType(Member(f, "ButtonSaveSettingsUserOnly"), Button)
                                                                 f.BeginInvoke(New Action(AddressOf save.PerformClick))
                                                                 Return True
                                                             End Function)
        CType(Member(main, "ButtonCustomizeRibbon"), Elegant.Ui.Button).PerformClick()
        t.Stop()
        Return listed
    End Function

    <Fact>
    Public Sub TheRibbonIsNotCustomisedWhileAnEstimateIsOpen()
        Dim p = EstimateWindowTests.TheProgram()
        Dim window = OpenNewEstimate()
        Try
            Dim shown As New List(Of String)
            Dim t = Answering(shown)
            CType(Member(p.MainWindow, "ButtonCustomizeRibbon"), Elegant.Ui.Button).PerformClick()
            t.Stop()
            Assert.DoesNotContain(shown, Function(s) s.StartsWith("Elegant.Ui.frmCustomizeRibbon"))
        Finally
            CloseWindow(window)
        End Try
    End Sub

    <Fact>
    Public Sub TheToolsThatCustomiseTheRibbonCannotBeHidden()
        Dim p = EstimateWindowTests.TheProgram()
        For Each w In p.MainWindow.MdiChildren.OfType(Of frmEstimate)().ToList()
            CloseWindow(w)
        Next
        Directory.CreateDirectory(p.Api.GetUserProfilePath())
        Dim userFile = Path.Combine(p.Api.GetUserProfilePath(), "DerogationMenus_Main.xml")
        Dim refused As Boolean = False
        Dim t = Answering(New List(Of String), Function(f)
                                                                              If TypeOf f IsNot Elegant.Ui.frmCustomizeRibbon OrElse refused Then Return False
                                                                              Dim tree = CType(Member(f, "TreeListSettings"), DevExpress.XtraTreeList.TreeList)
                                                                              Dim tools = tree.Nodes.Cast(Of DevExpress.XtraTreeList.Nodes.TreeListNode).SelectMany(Function(n) n.Nodes.Cast(Of DevExpress.XtraTreeList.Nodes.TreeListNode)).First(Function(n) CStr(n.GetValue(1)) = "BackstageViewPageTools")
                                                                              tools.Item(2) = True
                                                                              CType(Member(f, "ButtonSaveSettingsUserOnly"), Button).PerformClick()
                                                                              ' refused: the dialog stays open and nothing is written
                                                                              refused = Not f.IsDisposed AndAlso Not IO.File.Exists(userFile)
                                                                              Return False
                                                                          End Function)
        CType(Member(p.MainWindow, "ButtonCustomizeRibbon"), Elegant.Ui.Button).PerformClick()
        t.Stop()
        Assert.True(refused)
    End Sub

    ''' <summary>The tree of the ribbon the user API reads gives each entry the type of the control it sits in.</summary>
    <Fact>
    Public Sub TheMenuTreeOfTheUserApiGivesTheTypeOfEachParent()
        Dim p = EstimateWindowTests.TheProgram()
        ' the backstage view and its pages and buttons, the tabs, their groups and the controls in them
        Dim checkChildren As Action(Of QDVMenus_APIControl) = Nothing
        checkChildren = Sub(parent)
                            For Each child In If(parent.Controls, New List(Of QDVMenus_APIControl))
                                Assert.Equal(parent.Type, child.ParentControlType)
                                checkChildren(child)
                            Next
                        End Sub
        Dim tree = p.MainWindow.GetImageOfControlsForAPI()
        Assert.Contains(tree, Function(c) c.Name = "SampleBackstageView" AndAlso c.Controls.Count > 0)
        Assert.Contains(tree, Function(c) c.Name = "TabPageCash" AndAlso c.Controls.Count > 0)
        For Each top In tree
            checkChildren(top)
        Next
    End Sub

    <Fact>
    Public Sub TheRibbonCustomisationHidesATickedTab()
        Dim p = EstimateWindowTests.TheProgram()
        ' the ribbon can only be customised while no window is open
        For Each w In p.MainWindow.MdiChildren.OfType(Of frmEstimate)().ToList()
            CloseWindow(w)
        Next
        ' the user's profile folder, where the customisation is kept (the API makes it when it chooses it itself)
        Directory.CreateDirectory(p.Api.GetUserProfilePath())
        Dim hiddenTabs = CType(Member(p.MainWindow, "HiddenMenuTabsByDerogation"), List(Of String))
        ' the customised ribbon is adapted to no open window, which disables the commands of an estimate's window: they are
        ' given back afterwards, as the other tests (their main window unshown adapts no ribbon) find them
        Dim enabled = GetType(Elegant.Ui.ApplicationCommands).GetFields().Select(Function(f) TryCast(f.GetValue(Nothing), Elegant.Ui.Command)).Where(Function(c) c IsNot Nothing).Distinct().ToDictionary(Function(c) c, Function(c) c.Enabled)
        Try
            ShowMainWindow(p.MainWindow)
            Assert.True(CustomiseRibbon(p.MainWindow, "TabPageCash", True), "the Cash tab and its groups are listed")
            Assert.Contains("TabPageCash", hiddenTabs)
            Assert.False(CType(Member(p.MainWindow, "TabPageCash"), Control).Visible)
            ' shown again (nothing hidden: the user's file is removed)
            CustomiseRibbon(p.MainWindow, "TabPageCash", False)
            Assert.DoesNotContain("TabPageCash", hiddenTabs)
        Finally
            HideMainWindow(p.MainWindow)
            For Each state In enabled
                state.Key.Enabled = state.Value
            Next
        End Try
    End Sub

End Class
