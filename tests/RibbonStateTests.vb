Imports System.IO

''' <summary>
''' The ribbon of the main window in the program's main module (037 My.MyApplication creates it with EQDVModule.LorsaTro),
''' shown as the program shows it once its licence is checked (MainWindowJobsTests.ShowMainWindow): its Load reads the
''' table of its controls, which gives them their state in each view.
''' </summary>
Public Class RibbonStateTests

    <Fact>
    Public Sub SelectFunctionOpensTheWindowOfTheExtendedFunctions()
        Dim p = EstimateWindowTests.TheProgram()
        ' the folder of the extended functions, as the program is installed (none is installed here)
        Directory.CreateDirectory(Path.Combine(LorsaTro.Common.CommonUtility.ApplicationStartupPath(), "Extended Functions"))
        MainWindowJobsTests.ShowMainWindow(p.MainWindow)
        Dim shown As New List(Of String)
        Dim t = EstimateWindowTests.AnswerDialogsSoon(shown)
        Try
            CType(EstimateModulesTests.Friendly(p.MainWindow, "ButtonSelectFunction"), Elegant.Ui.Button).PerformClick()
        Finally
            t.Stop()
            MainWindowJobsTests.HideMainWindow(p.MainWindow)
        End Try
        Assert.Contains(shown, Function(s) s.StartsWith("Elegant.Ui.frmSelectExtendedFunctions:"))
    End Sub

    <Fact>
    Public Sub ALockedEstimateWithdrawsACondensedBoQButtonMarkedL()
        Dim p = EstimateWindowTests.TheProgram()
        Dim check = GetType(Elegant.Ui.MainForm).GetMethod("CheckIfEnabled", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        ' a button of the condensed BoQ enabled in the BoQ ("B") but not while the estimate is locked ("L")
        Dim info As New QDAPI.Common.ControlInfo With {.BoQCondensed = "BL"}
        Dim enabled = Function(locked As Boolean, context2 As QDAPI.Common.Context) CBool(check.Invoke(p.MainWindow, {QDAPI.Common.QDVView.BoQCondensed, info, info, QDAPI.Common.Context.BoQ, locked, context2, Nothing, Nothing}))
        Assert.True(enabled(False, QDAPI.Common.Context.BoQ))
        Assert.False(enabled(True, QDAPI.Common.Context.BoQ))
        ' "L" enables it in no other context
        Assert.False(enabled(False, QDAPI.Common.Context.BoQDetail))
    End Sub

    <Fact>
    Public Sub ShowTotalRowsShowsTheSettingOfTheReportAndOneClickTurnsItOff()
        Dim p = EstimateWindowTests.TheProgram()
        Dim w = EstimateModulesTests.OpenNewEstimate("ribbon")
        ' the report's waiting bar is given no main window meanwhile (see ReportsTests)
        Dim mainWindow = ReportsTests.TakeTheWaitingBarsWindow()
        ' shown, the main window activates the estimate's window itself
        MainWindowJobsTests.ShowMainWindow(p.MainWindow)
        Try
            ReportsTests.OpenReportOfANewUser(w)
            ' the report shows its total rows (its setting by default): the View tab's toggle shows them on
            Dim settings = EstimateModulesTests.Friendly(EstimateModulesTests.Friendly(w, "clReports"), "ReportSettings")
            Dim toggle = CType(EstimateModulesTests.Friendly(p.MainWindow, "ToggleButtonShowTotalRows"), Elegant.Ui.ToggleButton)
            Assert.True(settings.ReportShowTotals)
            ' the report's own tab (Reporting) shows with it
            Assert.True(CType(EstimateModulesTests.Friendly(p.MainWindow, "ReportingContextualTab"), Elegant.Ui.RibbonContextualTabGroup).Visible)
            Assert.True(toggle.Enabled AndAlso toggle.Pressed)
            toggle.PerformClick()
            Assert.False(settings.ReportShowTotals)
            Assert.False(toggle.Pressed)
        Finally
            MainWindowJobsTests.HideMainWindow(p.MainWindow)
            ReportsTests.GiveTheWaitingBarItsWindow(mainWindow)
            EstimateModulesTests.CloseWindow(w)
        End Try
    End Sub

End Class
