' Drives MelneRia's spreadsheet dialogs through the Elegant.Ui ribbon commands, as a user would.
' Each test first sets up either a Sheet or an estimate window brought to the front, and then
' executes a command. Run starts a timer from EstimateWindowTests.AnswerDialogsSoon that hands
' each dialog to a predicate. It then executes the command, stops the timer, and adds the messages
' the program kept silent. The predicates fill controls found by name and press buttons. Some
' defer their presses with BeginInvoke, so the predicate returns before the press opens the next
' window. The assertions read back cells, workbook names, the estimate's stored variables or the
' list of dialogs shown.
Imports System.IO
Imports SpreadsheetGear

''' <summary>
''' The spreadsheet library's dialogs (039/013 MelneRia, 020) reached as a user reaches them from the program's start
''' (EstimateWindowTests.TheProgram): its ribbon commands on a spreadsheet window, the estimate window.
''' </summary>
Public Class MelneRiaJobsTests

    ''' <summary>
    ''' A spreadsheet window joined to the main window's ribbon as the program's own workbook window (037
    ''' frmNativeWorkbook) joins it: a view, its undo, the library's connector. That window itself needs the main
    ''' window loaded, which runs only when the main window is shown, in front of the licence check.
    ''' </summary>
    Private Class Sheet
        Implements IDisposable
        ''' <summary>
        ''' Owned by the Sheet: Dispose disconnects the connector first and then disposes this form.
        ''' </summary>
        Friend Window As New Form With {.Width = 900, .Height = 600}
        Friend View As New MelneRia.MyWorkbookView With {.Dock = DockStyle.Fill}
        Friend Connector As MelneRia.clGuiConnector

        Friend Sub New()
            ' p supplies the Api and the main window the connector is attached to.
            Dim p = EstimateWindowTests.TheProgram()
            Window.Controls.Add(View)
            Window.Show()
            ' A fresh SpreadsheetGear workbook holds a single blank worksheet named Sheet1, which
            ' the name and move-sheet tests rely on.
            View.ActiveWorkbook = Factory.GetWorkbook()
            ' The undo object is given the application-wide undo and redo menus, which every Sheet
            ' shares.
            Dim undo As New MelneRia.clUndoBase2(Window, View, Nothing, Elegant.Ui.ApplicationCommands.UndoMenu, Elegant.Ui.ApplicationCommands.RedoMenu)
            Connector = New MelneRia.clGuiConnector(p.Api, p.MainWindow, View, undo, "XLTempNative.xlsx", False, Nothing)
            ' After ConnectAll, the ribbon commands act on this view. DoEvents lets pending
            ' messages run before a test executes its first command.
            Connector.ConnectAll(False)
            Application.DoEvents()
        End Sub

        Friend ReadOnly Property Cells As IRange
            Get
                Return View.ActiveWorksheet.Cells
            End Get
        End Property

        ''' <summary>
        ''' The connector is released before the form, so the ribbon no longer targets the view once
        ''' the view is disposed.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Connector.DisConnectAll()
            Window.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' Runs a command while a timer answers its dialogs; gives the dialogs shown ("type: title") and the messages the
    ''' program kept silent meanwhile.
    ''' </summary>
    Private Shared Function Run(command As Elegant.Ui.Command, answer As Func(Of Form, Boolean)) As List(Of String)
        Dim shown As New List(Of String)
        ' The silent stack is emptied first, so only the messages of this command are appended
        ' after the dialog entries.
        QDAPI.Common.EmptySilentMessageStack()
        ' The timer starts before Execute, because Execute does not return while a modal dialog
        ' stays open, and the timer is what answers it.
        Dim t = EstimateWindowTests.AnswerDialogsSoon(shown, answer)
        Try
            command.Execute()
        Finally
            ' The timer is stopped in Finally, so a command that throws leaves no timer answering
            ' the dialogs of later tests.
            t.Stop()
        End Try
        ' A Nothing stack is replaced by an empty array, so AddRange always gets a sequence.
        shown.AddRange(If(QDAPI.Common.GetSilentMessageStack(), {}))
        Return shown
    End Function

    Private Shared Function Find(f As Control, name As String) As Control
        ' Searches nested controls too. Single throws unless exactly one control carries the name,
        ' so a renamed control fails the test at once.
        Return f.Controls.Find(name, True).Single()
    End Function

    Private Shared Sub Press(f As Control, name As String)
        ' PerformClick raises the button's click as a user click would.
        CType(Find(f, name), IButtonControl).PerformClick()
    End Sub

    <Fact>
    Public Sub FormatCellsChangesTheCellFormat()
        Using sheet As New Sheet
            ' Worked example: 0.25 with the format 0.0% is multiplied by 100 and shown with one
            ' decimal, as 25.0%.
            sheet.Cells("B2").Value = 0.25
            sheet.Cells("B2").Select()
            Dim shown = Run(Elegant.Ui.ApplicationCommands.FormatCells,
                            Function(f)
                                If Not TypeOf f Is MelneRia.FormatCells.FormatCellsDialog Then Return False
                                Find(f, "txtFormat").Text = "0.0%"
                                Press(f, "btnOk")
                                Return True
                            End Function)
            ' Each entry starts with the dialog's full type name, followed by its title.
            Assert.Contains(shown, Function(s) s.StartsWith("MelneRia.FormatCells.FormatCellsDialog"))
            Assert.Equal("0.0%", sheet.Cells("B2").NumberFormat)
            Assert.Equal("25.0%", sheet.Cells("B2").Text)
        End Using
    End Sub

    <Fact>
    Public Sub FormatCellsLeavesMixedFillPatternsAlone()
        Using sheet As New Sheet
            ' Two cells with different patterns give the selection a mixed fill.
            sheet.Cells("B2").Interior.Pattern = Pattern.Gray50
            sheet.Cells("C2").Interior.Pattern = Pattern.Solid
            sheet.Cells("B2:C2").Select()
            ' the user opens the Fill tab and presses OK without choosing a pattern; the second time
            ' the dialog opens on that tab
            For Each visit In {1, 2}
                Run(Elegant.Ui.ApplicationCommands.FormatCells,
                    Function(f)
                        If Not TypeOf f Is MelneRia.FormatCells.FormatCellsDialog Then Return False
                        CType(Find(f, "tabControl1"), Elegant.Ui.TabControl).SelectedTabPage = CType(Find(f, "tabFill"), Elegant.Ui.TabPage)
                        Press(f, "btnOk")
                        Return True
                    End Function)
                ' Both patterns are checked after each of the two visits, so neither the first OK
                ' nor the reopened Fill tab may overwrite them.
                Assert.Equal(Pattern.Gray50, sheet.Cells("B2").Interior.Pattern)
                Assert.Equal(Pattern.Solid, sheet.Cells("C2").Interior.Pattern)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub MovingTheOnlySheetToTheEndLeavesItInPlace()
        Using sheet As New Sheet
            Dim shown = Run(Elegant.Ui.ApplicationCommands.MoveSheet,
                            Function(f)
                                If Not TypeOf f Is MelneRia.frmMoveSheet Then Return False
                                ' The sole entry of lstSheets is chosen. With one sheet, the move
                                ' leaves the sheet where it was.
                                CType(Find(f, "lstSheets"), ListBox).SelectedIndex = 0
                                Press(f, "BtnOK")
                                Return True
                            End Function)
            ' Splitting at ':' keeps the type part of each entry. Any message box or silent
            ' message would add an entry and break the equality.
            Assert.Equal({"MelneRia.frmMoveSheet"}, shown.Select(Function(s) s.Split(":"c)(0)))
        End Using
    End Sub

    <Fact>
    Public Sub ColumnsAreInsertedAndDeleted()
        Using sheet As New Sheet
            sheet.Cells("B2").Value = "b"
            sheet.Cells("C2").Formula = "=B2&""c"""
            sheet.Cells("B5").Select()
            ' Inserting at B5 shifts column B right. B2's value moves to C2, and C2's formula
            ' moves to D2 with its reference rewritten to C2.
            Elegant.Ui.ApplicationCommands.InsertColumns.Execute()
            Assert.Equal("b", CStr(sheet.Cells("C2").Value))
            Assert.Equal("=C2&""c""", sheet.Cells("D2").Formula)
            Assert.Null(sheet.Cells("B2").Value)
            sheet.Cells("C5").Select()
            ' Deleting column C removes the cell the D2 formula refers to. The formula shifts left
            ' into C2 and its reference becomes #REF!.
            Elegant.Ui.ApplicationCommands.DeleteColumns.Execute()
            Assert.Equal("=#REF!&""c""", sheet.Cells("C2").Formula)
        End Using
    End Sub

    <Fact>
    Public Sub TheNameManagerAddsAName()
        Using sheet As New Sheet
            sheet.Cells("B2").Value = 7
            ' C3 refers to Rate before the name exists. Once Rate points at B2, which holds 7, C3
            ' recalculates to 7 × 2 = 14.
            sheet.Cells("C3").Formula = "=Rate*2"
            Dim newPressed = False, added = False
            Dim shown = Run(Elegant.Ui.ApplicationCommands.ManageNames,
                            Function(f)
                                ' The new-name dialog is answered directly: name, reference, OK.
                                ' Setting added makes later sightings of the manager return False.
                                If TypeOf f Is MelneRia.frmNewName Then
                                    Find(f, "txtName").Text = "Rate"
                                    Find(f, "txtRefersto").Text = "=Sheet1!$B$2"
                                    Press(f, "btnOK")
                                    added = True
                                    Return True
                                End If
                                If Not TypeOf f Is MelneRia.frmNameManager OrElse added Then Return False
                                ' btnNew is pressed only once, through BeginInvoke, so this
                                ' predicate returns before the press opens frmNewName.
                                If Not newPressed Then f.BeginInvoke(Sub() Press(f, "btnNew"))
                                newPressed = True
                                Return True
                            End Function)
            ' Distinct, because the manager can be recorded more than once while the timer keeps
            ' meeting it.
            Assert.Equal({"MelneRia.frmNameManager", "MelneRia.frmNewName"}, shown.Select(Function(s) s.Split(":"c)(0)).Distinct())
            Assert.Equal("=Sheet1!$B$2", sheet.View.ActiveWorkbook.Names("Rate").RefersTo)
            Assert.Equal(14.0, CDbl(sheet.Cells("C3").Value))
        End Using
    End Sub

    <Fact>
    Public Sub TheSearchFindsACell()
        Using sheet As New Sheet
            sheet.Cells("D7").Value = "needle here"
            sheet.Cells("F9").Value = "a needle"
            sheet.Cells("A1").Select()
            ' Execute returns with frmSearch still open, so the window is fetched from the open
            ' forms and closed in Finally.
            Elegant.Ui.ApplicationCommands.Find.Execute()
            Dim search = Application.OpenForms.OfType(Of MelneRia.frmSearch)().Single()
            Try
                Find(search, "cmbText").Text = "needle"
                Dim said As New List(Of String)
                ' Each press clears said and the silent stack and runs under its own timer, so
                ' said holds only what that one press reported.
                Dim pressNext = Sub()
                                    said.Clear()
                                    QDAPI.Common.EmptySilentMessageStack()
                                    Dim t = EstimateWindowTests.AnswerDialogsSoon(said)
                                    Try
                                        Press(search, "btnSearch")
                                    Finally
                                        t.Stop()
                                    End Try
                                    said.AddRange(If(QDAPI.Common.GetSilentMessageStack(), {}))
                                End Sub
                pressNext()
                ' Searching from A1, D7 is met before F9.
                Assert.Equal("$D$7", sheet.View.ActiveCell.Address)
                ' Next goes on to the second cell, and the press after it tells that the search came round
                pressNext()
                Assert.Equal("$F$9", sheet.View.ActiveCell.Address)
                Assert.Empty(said)
                pressNext()
                Assert.Equal({"End of search reached"}, said)
                ' Replace all with a replacement that holds the searched text changes each cell once; past a bound the
                ' cells are emptied, which ends a search that keeps coming round
                Dim moves = 0
                ' A correct replace-all moves the selection about twice here, so 20 moves lies far
                ' beyond it.
                AddHandler sheet.View.RangeSelectionChanged, Sub(s, e)
                                                                 moves += 1
                                                                 If moves > 20 Then sheet.Cells("D7:F9").ClearContents()
                                                             End Sub
                CType(Find(search, "TabFind"), TabControl).SelectedTab = CType(Find(search, "Tab2Replace"), TabPage)
                Find(search, "cmbReplace").Text = "needles"
                Press(search, "BtnReplaceAll")
                ' Another pass would turn needles into needless, and an endless one would clear
                ' the cells, so these exact texts show one change per cell.
                Assert.Equal({"needles here", "a needles"}, {sheet.Cells("D7").Text, sheet.Cells("F9").Text})
            Finally
                search.Close()
            End Try
        End Using
    End Sub

    ''' <summary>A new estimate in its window, brought to the front: the window takes the ribbon's commands.</summary>
    Private Shared Function EstimateInFront() As Quick_Devis.NET.frmEstimate
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        ' The activation handler is called directly with Nothing arguments, so the window takes
        ' the ribbon's commands.
        w.Form_Activate(Nothing, Nothing)
        Return w
    End Function

    <Fact>
    Public Sub GlobalVariablesAreStoredInTheEstimate()
        Dim w = EstimateInFront()
        Try
            Dim shown = Run(Elegant.Ui.ApplicationCommands.EditGlobalVariables,
                            Function(f)
                                If Not TypeOf f Is MelneRia.frmGlobalVars Then Return False
                                Dim grid = CType(Find(f, "MyWorkbookView1"), MelneRia.MyWorkbookView).ActiveWorksheet.Cells
                                ' Row 1 of the dialog's grid gets a name, a type and a value, each
                                ' in the column given by frmGlobalVars.Cols.
                                grid(1, MelneRia.frmGlobalVars.Cols.Name).Value = "Rate"
                                grid(1, MelneRia.frmGlobalVars.Cols.Type2).Value = "Double"
                                grid(1, MelneRia.frmGlobalVars.Cols.Value).Value = 12.5
                                Press(f, "btnOK")
                                Return True
                            End Function)
            Assert.Contains(shown, Function(s) s.StartsWith("MelneRia.frmGlobalVars"))
            Dim stored = w.MatchingEstimate.GetGlobalVariables(-1)
            ' The stored key is the typed name with GLV_ in front. The list of keys becomes the
            ' failure message.
            Assert.True(stored.ContainsKey("GLV_Rate"), String.Join(", ", stored.Keys))
            Assert.Equal(12.5, CDbl(stored("GLV_Rate").Value))
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub WithoutALicenceTheWbsFieldManagerAddsNoField()
        Dim w = EstimateInFront()
        Try
            Dim fieldsBefore = w.MatchingEstimate.WbsFieldsRepository.GetAllFields().Count()
            ' Nullable, so only the first visit acts: once it holds a value, later sightings of
            ' the manager return False.
            Dim newEnabled As Boolean? = Nothing
            Dim shown = Run(Elegant.Ui.ApplicationCommands.WBSFieldsManager,
                            Function(f)
                                If Not TypeOf f Is MelneRia.WbsFieldManager OrElse newEnabled.HasValue Then Return False
                                ' Enabled is read before the press. Pressing btnNew anyway then
                                ' shows that the disabled button adds nothing.
                                newEnabled = Find(f, "btnNew").Enabled
                                Press(f, "btnNew")
                                Press(f, "btnOK")
                                Return True
                            End Function)
            Assert.Contains(shown, Function(s) s.StartsWith("MelneRia.WbsFieldManager"))
            Assert.False(newEnabled)
            ' The repository is reloaded before the second count, so the count reflects what the
            ' manager stored.
            w.MatchingEstimate.WbsFieldsRepository.Reload()
            Assert.Equal(fieldsBefore, w.MatchingEstimate.WbsFieldsRepository.GetAllFields().Count())
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub ANewArticleDatabaseIsCreatedAndOpened()
        Dim p = EstimateWindowTests.TheProgram()
        ' the database folder the user set in the settings
        If p.Api.GetDatabasePath(1, False, False) = "" Then p.Api.WriteDatabasePath(1, Directory.CreateDirectory(Path.Combine(p.Folder, "databases")).FullName)
        ' A unique file name inside the database folder, so repeated runs never collide.
        Dim file = Path.Combine(p.Api.GetDatabasePath(1, False, False), "articles_" & Guid.NewGuid().ToString("N") & ".qdb")
        ' A snapshot of the open article managers. Whatever appears beyond it afterwards is what
        ' this command opened.
        Dim before = SyveVik.clArticleManagement.ArticleManagers.ToList()
        Dim newPressed = False, openPressed = False
        Dim shown = Run(Elegant.Ui.ApplicationCommands.OpenAllDatabases,
                        Function(f)
                            ' A form that TypeFileName handles with this path counts as answered.
                            If EstimateWindowTests.TypeFileName(f, file) Then Return True
                            ' The select dialog is met several times. The first visit presses New;
                            ' later visits wait until the file exists, then press Open once; after
                            ' that the dialog is declined.
                            If Not TypeOf f Is MelneRia.frmSelectDatabase OrElse openPressed Then Return False
                            If Not newPressed Then
                                newPressed = True
                                f.BeginInvoke(Sub() Press(f, "btnNew"))
                            ElseIf IO.File.Exists(file) Then
                                ' the new database is the selected one: the user opens it
                                openPressed = True
                                f.BeginInvoke(Sub() Press(f, "btnOpen"))
                            End If
                            Return True
                        End Function)
        Dim opened = SyveVik.clArticleManagement.ArticleManagers.Except(before).ToList()
        Try
            ' The file on disk must be an article database, and exactly one new manager must be
            ' open on that path.
            Assert.Equal(QDAPI.Common.DatabaseType.ArticleDb, QDAPI.Common.GetDatabaseType(file))
            Assert.Equal(file, opened.Single().FullPathToDb())
        Finally
            ' Every manager this command opened is closed, even when an assertion fails.
            opened.ForEach(Sub(m) m.Close())
        End Try
    End Sub

    ''' <summary>
    ''' The description builder opened from the data page (the ribbon's Open all databases) on a description file of the
    ''' database folder: a cable (level 1) and its section (level 2, after a space); the user double-clicks the cable,
    ''' then its section (the description "Cable " and the section, in its tab EN).
    ''' </summary>
    Friend Shared Function BuildCableDescription(section As String) As Description_Builder.frmDescriptionBuilder
        Dim p = EstimateWindowTests.TheProgram()
        If p.Api.GetDatabasePath(1, False, False) = "" Then p.Api.WriteDatabasePath(1, Directory.CreateDirectory(Path.Combine(p.Folder, "databases")).FullName)
        ' A unique description file in the database folder, where the select dialog lists it.
        Dim file = Path.Combine(p.Api.GetDatabasePath(1, False, False), "cables_" & Guid.NewGuid().ToString("N") & ".qdvdes")
        Dim book = Factory.GetWorkbook()
        Dim cells = book.Worksheets(0).Cells
        ' A header row, then the cable (id 1 under parent 0) and the section (id 2 under parent
        ' 1). The section's [SP] in the insert-first column gives the space between the two.
        Dim rows = {New Object() {"#", "#Parent", "Sorting Order", "Character to insert first", "LANG:EN"},
                    New Object() {1, 0, 1, "", "Cable"},
                    New Object() {2, 1, 1, "[SP]", section}}
        For r = 0 To rows.Length - 1
            For c = 0 To rows(r).Length - 1
                cells(r, c).Value = rows(r)(c)
            Next
        Next
        ' The workbook is written before the command runs, so the file is already there when the
        ' dialog lists the folder.
        book.SaveAs(file, FileFormat.OpenXMLWorkbook)

        Dim shown = Run(Elegant.Ui.ApplicationCommands.OpenAllDatabases,
                        Function(f)
                            ' Tag marks the dialog as handled, so later sightings return False.
                            If Not TypeOf f Is MelneRia.frmSelectDatabase OrElse f.Tag IsNot Nothing Then Return False
                            f.Tag = "opened"
                            For Each item As ListViewItem In CType(Find(f, "lwDatabases"), ListView).Items
                                ' Only the item whose Tag is this file's path is selected. Other
                                ' files in the folder stay unselected.
                                item.Selected = (CStr(item.Tag) = file)
                            Next
                            f.BeginInvoke(Sub() Press(f, "btnOpen"))
                            Return True
                        End Function)
        ' Nothing fails the assertion with the dialogs shown; more than one builder makes
        ' SingleOrDefault throw.
        Dim builder = Application.OpenForms.OfType(Of Description_Builder.frmDescriptionBuilder)().SingleOrDefault()
        Assert.True(builder IsNot Nothing, "shown: " & String.Join(" | ", shown))
        Dim level1 = CType(Find(builder, "ListBox1"), Elegant.Ui.ListBox)
        Dim until = Date.Now.AddSeconds(10)
        ' The first-level list can fill after the builder appears, so messages are pumped for up
        ' to 10 seconds until it has items.
        While level1.Items.Count = 0 AndAlso Date.Now < until
            Application.DoEvents()
        End While
        ' OnDoubleClick is protected, so it is invoked by reflection to raise DoubleClick as a
        ' user's double-click would.
        Dim doubleClick = GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        level1.SelectedIndex = 0
        doubleClick.Invoke(level1, {EventArgs.Empty})
        Dim level2 = CType(Find(builder, "ListBox2"), Elegant.Ui.ListBox)
        ' The second-level list holds the section once the cable has been double-clicked, so index
        ' 0 is that section.
        level2.SelectedIndex = 0
        doubleClick.Invoke(level2, {EventArgs.Empty})
        Return builder
    End Function

    <Fact>
    Public Sub TheDescriptionBuilderBuildsADescription()
        Dim builder = BuildCableDescription("3x2.5 mm2")
        Try
            ' Worked example: "Cable", the [SP] space and "3x2.5 mm2" give "Cable 3x2.5 mm2".
            Assert.Equal("Cable 3x2.5 mm2", Find(builder, "EN").Text)
        Finally
            builder.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ColumnsAreNotInsertedIntoWholeRows()
        Using sheet As New Sheet
            sheet.Cells("B2").Value = "b"
            ' A whole row is selected. The command must refuse with a message and leave B2 where
            ' it was.
            sheet.Cells("2:2").Select()
            ' No predicate is given: the check rests on the silent message, not on a dialog.
            Dim said = Run(Elegant.Ui.ApplicationCommands.InsertColumns, Nothing)
            Assert.Contains(said, Function(m) m.Contains("Insert columns not possible"))
            Assert.Equal("b", CStr(sheet.Cells("B2").Value))
        End Using
    End Sub

    <Fact>
    Public Sub AGlobalVariableWithoutTypeIsNotStored()
        Dim w = EstimateInFront()
        Try
            Dim visits = 0
            Dim said = Run(Elegant.Ui.ApplicationCommands.EditGlobalVariables,
                           Function(f)
                               If Not TypeOf f Is MelneRia.frmGlobalVars Then Return False
                               visits += 1
                               ' First visit: Name and Value are filled and Type2 is left empty
                               ' before OK. The refusal reaches said as a silent message.
                               If visits = 1 Then
                                   Dim grid = CType(Find(f, "MyWorkbookView1"), MelneRia.MyWorkbookView).ActiveWorksheet.Cells
                                   grid(1, MelneRia.frmGlobalVars.Cols.Name).Value = "Rate"
                                   grid(1, MelneRia.frmGlobalVars.Cols.Value).Value = 3
                                   f.BeginInvoke(Sub() Press(f, "btnOK"))
                               ElseIf visits = 2 Then
                                   ' the message answered, the window stays open: the user cancels
                                   f.BeginInvoke(Sub() Press(f, "btnCancel"))
                               End If
                               Return True
                           End Function)
            Assert.Contains(said, Function(m) m.Contains("Valid type must be provided"))
            Assert.False(w.MatchingEstimate.GetGlobalVariables(-1).ContainsKey("GLV_Rate"))
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub ACaptionPastedOnAnotherSheetLeavesTheCopiedSheetsCaptions()
        Dim p = EstimateWindowTests.TheProgram()
        Dim file = Path.Combine(p.Folder, "wbs_" & Guid.NewGuid().ToString("N") & ".qdv")
        p.Api.CreateEstimate(file, True)
        Dim es = p.Api.OpenEstimate(file, 1, True)
        Try
            ' a free field, so the free fields' sheet has a row with a shown name
            es.WbsFieldsRepository.AddField(es.WbsFieldsRepository.CreateFieldInstance(Ixdaza.CommonApi.WbsFieldKind.FreeField, "MyFree"))
            ' The manager is built directly and shown through ShowDialog instead of the ribbon.
            ' Its worksheet 0 holds the free fields and worksheet 2 the native ones.
            Dim manager As New MelneRia.WbsFieldManager(p.Api, es.WbsFieldsRepository, es)
            Dim view = CType(Find(manager, "wbView"), MelneRia.MyWorkbookView)
            Dim natives = view.ActiveWorkbook.Worksheets(2).Cells, frees = view.ActiveWorkbook.Worksheets(0).Cells
            Dim before As String = Nothing
            Dim t = EstimateWindowTests.AnswerDialogsSoon(New List(Of String),
                        Function(f)
                            If f IsNot manager OrElse before IsNot Nothing Then Return False
                            ' natives(2, 20) is recorded before the paste, to check afterwards
                            ' that it did not change.
                            before = natives(2, 20).Text
                            ' the second native field's shown name is copied onto the free field's
                            view.ActiveWorkbook.Worksheets(2).Select()
                            natives(3, 3).Select()
                            ' Copy and paste go through the view's context menu items.
                            view.ContextMenuStrip.Items("CopyToolStripMenuItem").PerformClick()
                            view.ActiveWorkbook.Worksheets(0).Select()
                            frees(2, 3).Select()
                            view.ContextMenuStrip.Items("PasteToolStripMenuItem").PerformClick()
                            Press(f, "btnCancel")
                            Return True
                        End Function)
            Try
                ' ShowDialog returns once the predicate presses btnCancel. The timer is stopped in
                ' Finally.
                manager.ShowDialog(False, -1)
            Finally
                t.Stop()
            End Try
            ' The pasted caption appears in frees(2, 3). natives(2, 20) keeps its text, and
            ' frees(2, 20) ends up equal to natives(3, 20).
            Assert.Equal(natives(3, 3).Text, frees(2, 3).Text)
            Assert.Equal(before, natives(2, 20).Text)
            Assert.Equal(natives(3, 20).Text, frees(2, 20).Text)
            manager.Dispose()
        Finally
            es.CloseEstimate()
        End Try
    End Sub

    <Fact>
    Public Sub TheFormulaEditorOpensOnAFieldsFormulaCell()
        Dim p = EstimateWindowTests.TheProgram()
        Dim file = Path.Combine(p.Folder, "wbs_" & Guid.NewGuid().ToString("N") & ".qdv")
        p.Api.CreateEstimate(file, True)
        Dim es = p.Api.OpenEstimate(file, 1, True)
        Try
            es.WbsFieldsRepository.AddField(es.WbsFieldsRepository.CreateFieldInstance(Ixdaza.CommonApi.WbsFieldKind.FreeField, "MyFree"))
            Dim manager As New MelneRia.WbsFieldManager(p.Api, es.WbsFieldsRepository, es)
            Dim view = CType(Find(manager, "wbView"), MelneRia.MyWorkbookView)
            Dim shown As New List(Of String), asked = False
            Dim t = EstimateWindowTests.AnswerDialogsSoon(shown,
                        Function(f)
                            If f IsNot manager Then Return False
                            ' Once asked, every later sighting of the manager returns True without
                            ' acting again.
                            If asked Then Return True
                            asked = True
                            ' the free field's formula cell, then the menu's formula editor
                            view.ActiveWorkbook.Worksheets(0).Cells(2, 10).Select()
                            ' The menu click and the Cancel run after the predicate returns. The
                            ' formula editor the click opens is recorded in shown.
                            f.BeginInvoke(Sub()
                                              view.ContextMenuStrip.Items("FormulaEditorToolStripMenuItem").PerformClick()
                                              Press(f, "btnCancel")
                                          End Sub)
                            Return True
                        End Function)
            Try
                manager.ShowDialog(False, -1)
            Finally
                t.Stop()
            End Try
            Assert.Contains(shown, Function(s) s.StartsWith("MelneRia.frmFormulaEditor"))
            manager.Dispose()
        Finally
            es.CloseEstimate()
        End Try
    End Sub

    <Fact>
    Public Sub TheBreakdownTabShowsTheNameOfAFieldWithoutBreakdownOptions()
        Dim p = EstimateWindowTests.TheProgram()
        Dim file = Path.Combine(p.Folder, "wbs_" & Guid.NewGuid().ToString("N") & ".qdv")
        p.Api.CreateEstimate(file, True)
        Dim es = p.Api.OpenEstimate(file, 1, True)
        Try
            ' a breakdown field expanded per level: a row of its own on the breakdown tab, without breakdown options
            Dim fld = es.WbsFieldsRepository.CreateFieldInstance(Ixdaza.CommonApi.WbsFieldKind.BreakdownField, "MyLevel")
            fld.BreakdownInfo.Kind = Ixdaza.CommonApi.WbsBreakdownFieldKind.FieldPerLevelExpanded
            es.WbsFieldsRepository.AddField(fld)
            Dim manager As New MelneRia.WbsFieldManager(p.Api, es.WbsFieldsRepository, es)
            Dim view = CType(Find(manager, "wbView"), MelneRia.MyWorkbookView)
            Dim shownName As String = Nothing
            Dim t = EstimateWindowTests.AnswerDialogsSoon(New List(Of String),
                        Function(f)
                            If f IsNot manager OrElse shownName IsNot Nothing Then Return False
                            view.ActiveWorkbook.Worksheets(1).Select()
                            ' The text is read from worksheet 1, row 2, column 3 before Cancel
                            ' closes the manager.
                            shownName = view.ActiveWorkbook.Worksheets(1).Cells(2, 3).Text
                            Press(f, "btnCancel")
                            Return True
                        End Function)
            Try
                manager.ShowDialog(False, -1)
            Finally
                t.Stop()
            End Try
            ' The field's own name must show there even though it has no breakdown options.
            Assert.Equal("MyLevel", shownName)
            manager.Dispose()
        Finally
            es.CloseEstimate()
        End Try
    End Sub

End Class
