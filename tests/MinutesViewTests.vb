' Drives the estimate window's minutes view end to end. Each fact opens a new estimate with one
' task through NewTaskInMinutes, and all but the last close the window in a Finally block. Cells
' are filled through TypeIntoCell, or written straight into the estimate with InsertRowsIntoDetail
' and WriteRowInfo. Results are read back through RowInfo and Column, which map a task line and a
' field name to the estimate's row data and to the sheet column. Dialogs shown by menu items,
' ribbon buttons and the set manager are answered by timers from
' EstimateWindowTests.AnswerDialogsSoon, started before the action that shows them and stopped
' afterwards; private handlers and controls are reached through reflection and
' EstimateModulesTests.Friendly.
Imports QDAPI
Imports Quick_Devis.NET

''' <summary>
''' The estimate window's minutes view (037 clMinutes) as a user works in it: a new estimate (EstimateWindowTests.OpenNewEstimateWindow),
''' a task made with the ribbon's Insert sub-task, rows typed into the minutes.
''' </summary>
Public Class MinutesViewTests

    ''' <summary>
    ''' A new estimate in front with one task, shown in the minutes view (its first row is row 3, below the headers): the
    ''' task's index. The dialogs shown once the window is open are noted in shown and closed, and so are the messages
    ''' the program keeps silent in the minutes view.
    ''' </summary>
    Private Shared Function NewTaskInMinutes(ByRef w As frmEstimate, Optional shown As List(Of String) = Nothing) As String
        ' The timer starts right after the window opens, so dialogs from activation, the sub-task
        ' insert or the view switch are answered; a Nothing list is replaced by a throwaway one.
        w = EstimateWindowTests.OpenNewEstimateWindow()
        Dim t = EstimateWindowTests.AnswerDialogsSoon(If(shown, New List(Of String)))
        Try
            ' Form_Activate is called directly with no sender or arguments, and the root node is
            ' selected before the sub-task insert.
            w.Form_Activate(Nothing, Nothing)
            w.TreeView1.SelectedNode = w.TreeView1.Nodes(0)
            Elegant.Ui.ApplicationCommands.InsertSubTask.Execute()
            ' The task key is the first 24 characters of the Tag of the node selected after the
            ' insert; Column, RowInfo and the estimate calls take this key.
            Dim task = Strings.Left(CStr(w.TreeView1.SelectedNode.Tag), 24)
            ' Emptying the stack here means only messages raised from the view switch on are
            ' gathered into shown.
            Common.EmptySilentMessageStack()
            w.SelectMainView("M")
            Return task
        Finally
            t.Stop()
            ' This runs even when a step throws, with the timer stopped first; a Nothing stack
            ' adds nothing.
            If shown IsNot Nothing Then shown.AddRange(If(Common.GetSilentMessageStack(), {}))
        End Try
    End Function

    Private Shared Function Column(w As frmEstimate, field As String) As Integer
        ' The field's position in the Minute view's column map is used as its column index on the
        ' minutes sheet in every Cells call below.
        Return w.MatchingEstimate.GetColumnDefinitionMap(Estimate.View.Minute)(field).PositionOfField
    End Function

    Private Shared Function RowInfo(w As frmEstimate, task As String, line As Integer) As Dictionary(Of String, Object)
        Dim row As New Dictionary(Of String, Object)
        ' GetRowInfo's Boolean result is dropped, so the caller cannot tell a missing line from an
        ' empty one; the set-manager fact reads that result directly instead.
        w.MatchingEstimate.GetRowInfo(task, line, Estimate.GetRowInfoMode.Normal, row)
        Return row
    End Function

    <Fact>
    Public Sub ADescriptionAndACostAreTypedIntoAPlainRow()
        Dim w As frmEstimate = Nothing
        Try
            Dim task = NewTaskInMinutes(w)
            Dim view = w.wbViewMinutes
            Assert.True(TypeIntoCell(view, 3, Column(w, "Description"), "Cable 3x2.5"))
            Assert.True(TypeIntoCell(view, 3, Column(w, "MATERIAL_CostPerUnit"), "2.5"))
            Dim row = RowInfo(w, task, 1)
            Assert.Equal("Cable 3x2.5", row("Description"))
            ' The typed text 2.5 comes back as a value convertible to the Double 2.5.
            Assert.Equal(2.5, CDbl(row("MATERIAL_CostPerUnit")))
            ' a plain row shows no set symbol
            Assert.Equal("", view.ActiveWorksheet.Cells(3, 0).Text)
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub ARowMadeBoldOnTheRibbonIsDrawnBoldAndNotStruckThrough()
        Dim w As frmEstimate = Nothing
        Try
            NewTaskInMinutes(w)
            Dim view = w.wbViewMinutes
            Assert.True(TypeIntoCell(view, 3, Column(w, "Description"), "Cable 3x2.5"))
            ' The Bold button is found on the program's main window, not on the estimate form, and
            ' is clicked with this cell selected.
            view.ActiveWorksheet.Cells(3, Column(w, "Description")).Select()
            CType(EstimateModulesTests.Friendly(EstimateWindowTests.TheProgram().MainWindow, "ToggleButtonBold"), Elegant.Ui.ToggleButton).PerformClick()
            Dim font = view.ActiveWorksheet.Cells(3, Column(w, "Description")).Font
            ' Both flags are compared in one array, so a failure reports both.
            Assert.Equal({True, False}, {font.Bold, font.Strikethrough})
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub SwitchingToTheMinutesShowsNoMessage()
        Dim w As frmEstimate = Nothing
        Dim shown As New List(Of String)
        Try
            NewTaskInMinutes(w, shown)
            ' shown gathers both answered dialogs and silent messages from NewTaskInMinutes, so
            ' neither may occur.
            Assert.Empty(shown)
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub EachArticleOfTheMinutesIsALineOfTheNomenclatures()
        Dim w As frmEstimate = Nothing
        Try
            Dim task = NewTaskInMinutes(w)
            Dim es = w.MatchingEstimate
            es.InsertRowsIntoDetail(task, 1, 2)
            ' three articles, lines 1 to 3: BR1, MO1, TI1 (quantities 1, 2, 3)
            For line = 1 To 3
                Dim reference = {"BR1", "MO1", "TI1"}(line - 1)
                es.WriteRowInfo(New Dictionary(Of String, Object) From {{"Reference", reference}, {"Quantity", line}, {"MATERIAL_CostPerUnit", 10.0}}, task, line)
            Next
            ' ComputeAll runs before switching to the nomenclatures view "N", whose first
            ' worksheet is then read.
            w.ComputeAll()
            w.SelectMainView("N")
            Dim sheet As SpreadsheetGear.IWorksheet = w.wbViewNomen.ActiveWorkbook.Worksheets(0)
            ' Finds a column by exact title in header row 1, scanning columns 0 to 39; First
            ' throws if the title is absent.
            Dim columnOf = Function(title As String) Enumerable.Range(0, 40).First(Function(c) sheet.Cells(1, c).Text = title)
            ' the three articles (no manufacturer) under one header
            Assert.Equal({"BR1", "MO1", "TI1"}, Enumerable.Range(3, 3).Select(Function(r) sheet.Cells(r, columnOf("Reference")).Text))
            ' Sheet rows 3 to 5 hold the articles in the order written, with quantities read as
            ' the Doubles 1, 2 and 3.
            Assert.Equal({1.0, 2.0, 3.0}, Enumerable.Range(3, 3).Select(Function(r) CDbl(sheet.Cells(r, columnOf("Quantity")).Value)))
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub CopyDownOfAnEmptyCellEmptiesTheCellsBelow()
        Dim w As frmEstimate = Nothing
        Dim shown As New List(Of String)
        Dim t As Timer = Nothing
        Try
            Dim task = NewTaskInMinutes(w)
            Dim es = w.MatchingEstimate
            ' three lines: the first with no description, the two below with one
            es.InsertRowsIntoDetail(task, 1, 2)
            For line = 2 To 3
                es.WriteRowInfo(New Dictionary(Of String, Object) From {{"Description", "Cable 3x2.5"}}, task, line)
            Next
            Dim minutes = EstimateModulesTests.Friendly(w, "clMinutes")
            ' The private RepaintView(Boolean) is reached by reflection and called with True, so
            ' the sheet shows the lines written straight into the estimate before cells are
            ' selected.
            minutes.GetType().GetMethod("RepaintView", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic, Nothing, {GetType(Boolean)}, Nothing).Invoke(minutes, {True})
            ' the user selects the three description cells and copies the top one down (context menu)
            Dim view = w.wbViewMinutes
            view.RangeSelection = view.ActiveWorksheet.Cells(3, Column(w, "Description"), 5, Column(w, "Description"))
            ' The timer starts only now, so dialogs from the copy-down, not from setup, land in
            ' shown.
            t = EstimateWindowTests.AnswerDialogsSoon(shown)
            ' The private context-menu handler is invoked with no sender and works on the
            ' RangeSelection set above.
            GetType(frmEstimate).GetMethod("cmCopyDown_Click", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(w, {Nothing, EventArgs.Empty})
            Assert.Empty(shown)
            Assert.Equal({"", ""}, {CStr(RowInfo(w, task, 2)("Description")), CStr(RowInfo(w, task, 3)("Description"))})
        Finally
            If t IsNot Nothing Then t.Stop()
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub ARowIsReplacedByASetOfTheSetManager()
        Dim p = SetManagerTests.TheProgram()
        ' A set database is created in the program's folder; its path is passed twice to
        ' OpenGroupManager below.
        Dim file = SetManagerTests.NewSetDatabase(p.Api, p.Folder)
        Dim w As frmEstimate = Nothing
        Dim manager As LorsaTroGroupManager.frmSetManager = Nothing
        Dim shown As New List(Of String)
        Dim t As Timer = Nothing
        Try
            Dim task = NewTaskInMinutes(w)
            Assert.True(TypeIntoCell(w.wbViewMinutes, 3, Column(w, "Description"), "Cable 3x2.5"))
            w.wbViewMinutes.RangeSelection = w.wbViewMinutes.ActiveWorksheet.Cells(3, 1)
            ' the set manager of the database, as the estimate opens it: the row is replaced by REF2, its fields too (the window
            ' that follows the insertion closes itself when done)
            t = EstimateWindowTests.AnswerDialogsSoon(shown, Function(f)
                                                                 ' In the keep-fields dialog Replace all is clicked;
                                                                 ' the callback returns True for that dialog and the
                                                                 ' follow-up window, and False for any other form.
                                                                 If TypeOf f Is frmKeepFields Then CType(EstimateModulesTests.Friendly(f, "btnReplaceAll"), Button).PerformClick()
                                                                 Return TypeOf f Is frmInsertSetFollowUp OrElse TypeOf f Is frmKeepFields
                                                             End Function)
            manager = LorsaTroGroupManager.clSetManagement.OpenGroupManager(0, file, file, p.Api)
            ' REF2 is picked in the manager, then its insert-with-replace button acts on the
            ' estimate's selected row.
            SetManagerTests.SelectSet(manager, "REF2")
            CType(EstimateModulesTests.Friendly(manager, "btnInsWithReplace"), Elegant.Ui.Button).PerformClick()
            ' Pump(500) gives the insertion and its dialogs time to run before the row is read.
            SetManagerTests.Pump(500)
            Dim row = RowInfo(w, task, 1)
            ' Both the reference and the description come from set REF2.
            Assert.Equal({"REF2", "Set number 2"}, {CStr(row("Reference")), CStr(row("Description"))})
            ' the row was replaced, none added
            Assert.False(w.MatchingEstimate.GetRowInfo(task, 2, Estimate.GetRowInfoMode.Normal, New Dictionary(Of String, Object)))
        Finally
            If t IsNot Nothing Then t.Stop()
            If manager IsNot Nothing Then manager.Close()
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub AFieldAddedInTheFieldManagerBecomesAColumnOfTheMinutes()
        Dim w As frmEstimate = Nothing
        Dim shown As New List(Of String)
        Dim t As Timer = Nothing
        Try
            NewTaskInMinutes(w)
            ' the field manager of the minutes (its menu item): Add, the mnemonic typed, OK in the manager
            ' (a manager that OK does not close is closed)
            Dim stage = 0
            t = EstimateWindowTests.AnswerDialogsSoon(shown, Function(f)
                                                                 If TypeOf f Is MelneRia.frmEnterText Then
                                                                     CType(EstimateModulesTests.Friendly(f, "TextBox1"), TextBox).Text = "MYFIELD"
                                                                     CType(EstimateModulesTests.Friendly(f, "btnOK"), Button).PerformClick()
                                                                     stage = 2
                                                                 ElseIf TypeOf f IsNot MelneRia.frmFieldManager OrElse stage = 3 Then
                                                                     Return False
                                                                 ElseIf stage = 0 Then
                                                                     stage = 1
                                                                     ' BeginInvoke posts the Add click to the manager's
                                                                     ' thread, so it runs after this callback returns
                                                                     ' instead of inside it.
                                                                     f.BeginInvoke(Sub() CType(EstimateModulesTests.Friendly(f, "btnAdd"), Button).PerformClick())
                                                                 ElseIf stage = 2 Then
                                                                     stage = 3
                                                                     CType(EstimateModulesTests.Friendly(f, "btnOK"), Button).PerformClick()
                                                                 End If
                                                                 Return True
                                                             End Function)
            CType(EstimateModulesTests.Friendly(w, "FieldManagerToolStripMenuItem"), ToolStripMenuItem).PerformClick()
            ' The first timer is stopped once the menu click returns, before a second one answers
            ' the insert-column dialog.
            t.Stop()
            ' a new field is shown as its other fields are: the minutes' Insert column offers it, ticked, OK
            t = EstimateWindowTests.AnswerDialogsSoon(shown, Function(f)
                                                                 If TypeOf f IsNot MelneRia.frmInsertColumns Then Return False
                                                                 Dim list = CType(EstimateModulesTests.Friendly(f, "ListView1"), ListView)
                                                                 ' Single requires exactly one MYFIELD entry in the
                                                                 ' list; that entry is ticked before OK.
                                                                 list.Items.Cast(Of ListViewItem).Single(Function(i) i.Text = "MYFIELD").Checked = True
                                                                 CType(EstimateModulesTests.Friendly(f, "btnOK"), Button).PerformClick()
                                                                 Return True
                                                             End Function)
            CType(EstimateModulesTests.Friendly(w, "InsertColumnToolStripMenuItem"), ToolStripMenuItem).PerformClick()
            t.Stop()
            ' Column finds MYFIELD in the Minute column map, and header row 1 of that sheet column
            ' must show its name.
            Assert.Equal("MYFIELD", w.wbViewMinutes.ActiveWorksheet.Cells(1, Column(w, "MYFIELD")).Text)
        Finally
            If t IsNot Nothing Then t.Stop()
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub AColumnWidthDialogClosedAfterAWrongWidthLeavesTheWidths()
        Dim w As frmEstimate = Nothing
        Dim t As Timer = Nothing
        Try
            NewTaskInMinutes(w)
            Dim sheet = w.wbViewMinutes.ActiveWorksheet
            Dim c = Column(w, "Description")
            ' The widths of the Description column and the column to its right are read on row 0
            ' and must differ.
            Dim before = {sheet.Cells(0, c).ColumnWidth, sheet.Cells(0, c + 1).ColumnWidth}
            Assert.NotEqual(before(0), before(1))
            ' two columns of different widths: the dialog starts empty; the user types a wrong width, OK warns, then the
            ' user closes the dialog
            sheet.Cells(3, c, 3, c + 1).Select()
            ' The list passed in is never read, so messages and dialogs in this fact go unchecked.
            t = EstimateWindowTests.AnswerDialogsSoon(New List(Of String), Function(f)
                                                                               If TypeOf f IsNot MelneRia.frmColumnWidth Then Return False
                                                                               ' After the non-numeric text and OK, Close ends the
                                                                               ' dialog, so neither column may change.
                                                                               EstimateModulesTests.Friendly(f, "txtWidth").Text = "abc"
                                                                               CType(EstimateModulesTests.Friendly(f, "btnOK"), Button).PerformClick()
                                                                               f.Close()
                                                                               Return True
                                                                           End Function)
            CType(EstimateModulesTests.Friendly(w, "ColumnWidthToolStripMenuItem"), ToolStripMenuItem).PerformClick()
            t.Stop()
            ' Both widths must equal the values read before the dialog opened.
            Assert.Equal(before, {sheet.Cells(0, c).ColumnWidth, sheet.Cells(0, c + 1).ColumnWidth})
        Finally
            If t IsNot Nothing Then t.Stop()
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub ADescriptionOfTheBuilderIsInsertedAsALineOfTheMinutes()
        Dim w As frmEstimate = Nothing
        Dim builder As Description_Builder.frmDescriptionBuilder = Nothing
        Try
            Dim task = NewTaskInMinutes(w)
            builder = MelneRiaJobsTests.BuildCableDescription("5x6 mm2")
            ' the user drags "Insert as line" onto the first minute row: the builder offers the texts of its tabs
            ' (QDV_LineFromBuilder), the view takes the drop at the mouse
            Dim tabs = CType(EstimateModulesTests.Friendly(builder, "TabControl1"), TabControl)
            Dim boxes = CType(EstimateModulesTests.Friendly(builder, "RichTextBoxes"), RichTextBox())
            ' The data object maps each tab's title to the text of the rich text box with the same
            ' index.
            Dim data As New DataObject("QDV_LineFromBuilder", Enumerable.Range(0, tabs.TabCount).ToDictionary(Function(i) tabs.TabPages(i).Text, Function(i) boxes(i).Text))
            Dim view = w.wbViewMinutes
            Dim x1, y1, x2, y2 As Double
            ' The points for cells (3, 1) and (4, 2) bound cell (3, 1), so their midpoint falls
            ' inside it; it is converted to screen coordinates for the cursor.
            view.RangeToLocation(3, 1, x1, y1)
            view.RangeToLocation(4, 2, x2, y2)
            Cursor.Position = view.PointToScreen(New Drawing.Point(CInt((x1 + x2) / 2), CInt((y1 + y2) / 2)))
            For Each handler In {"OnDragEnter", "OnDragOver", "OnDragDrop"}
                ' A new DragEventArgs with the same data, key state 1, Copy allowed and no effect
                ' set is passed to each protected handler in the order enter, over, drop.
                Dim e As New DragEventArgs(data, 1, Cursor.Position.X, Cursor.Position.Y, DragDropEffects.Copy, DragDropEffects.None)
                GetType(MelneRia.MyWorkbookView).GetMethod(handler, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(view, {e})
            Next
            ' the new row (before the row dropped on) holds the description
            Assert.Equal("Cable 5x6 mm2", CStr(RowInfo(w, task, 1)("Description")))
            Assert.Equal("", CStr(RowInfo(w, task, 2)("Description")))
        Finally
            If builder IsNot Nothing Then builder.Dispose()
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub TheWindowClosesWhileACellIsBeingTyped()
        Dim w As frmEstimate = Nothing
        ' There is no Try block here, since closing the window is itself the step under test.
        NewTaskInMinutes(w)
        ' the user starts typing a description (a key press opens the view's edit box) and closes the window without Enter
        Dim view = w.wbViewMinutes
        view.ActiveWorksheet.Cells(3, Column(w, "Description")).Select()
        ' OnKeyPress is looked up on the base WorkbookView type, where it is declared protected,
        ' and invoked with the character C.
        GetType(SpreadsheetGear.Windows.Forms.WorkbookView).GetMethod("OnKeyPress", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(view, {New KeyPressEventArgs("C"c)})
        EstimateWindowTests.CloseWindow(w)
        ' The window must end up disposed even though the edit was never confirmed.
        Assert.True(w.IsDisposed)
    End Sub

End Class
