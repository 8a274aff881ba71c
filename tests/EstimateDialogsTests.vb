' Tests drive the estimate window's dialogs through EstimateWindowTests.Click, which runs a ribbon
' command and hands each form shown to an optional callback. The same form can come back to a
' callback more than once, so each callback keeps a flag or a captured result and queues its
' actions only on the first visit. The actions are posted with BeginInvoke onto the form's own
' message loop, where they press buttons and read controls as a user would. Values they capture
' are asserted once Click returns. Controls and child forms are reached by field name through
' Friendly. Every test closes the estimate window in Finally.
Imports Quick_Devis.NET

''' <summary>
''' Windows of the estimate window (037 frmEstimate) opened as a user opens them: the ribbon command or the context-menu
''' item, the window shown, its first action. Modal windows are driven from the dialog timer (EstimateWindowTests.Click).
''' </summary>
Public Class EstimateDialogsTests

    ''' <summary>
    ''' Shortcut to EstimateModulesTests.Friendly, used to reach a form's controls and child windows
    ''' by their field names.
    ''' </summary>
    Private Shared Function Friendly(o As Object, name As String) As Object
        Return EstimateModulesTests.Friendly(o, name)
    End Function

    <Fact>
    Public Sub NumberingRulesAreKeptInTheEstimateAndNumberTheWbs()
        Dim w = EstimateWindowTests.NewEstimateInFront()
        Try
            ' With the root selected, InsertSubTask adds 1.1 and InsertTask adds its sibling 1.2,
            ' the numbers the Undo test expects back.
            w.TreeView1.SelectedNode = w.TreeView1.Nodes(0)
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.InsertSubTask)
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.InsertTask)
            ' the rules window opens on the defaults; the user numbers level 2 in letters from A and presses OK
            Dim level2 As String = Nothing
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.NumberingRulesMain,
                Function(f)
                    If f.GetType().Name <> "frmAutoNumbering" Then Return False
                    ' Nothing marks the first visit. Setting it to "" before queuing keeps later
                    ' visits to the same form from queuing the actions again.
                    If level2 Is Nothing Then
                        level2 = ""
                        f.BeginInvoke(Sub()
                                          CType(Friendly(f, "PlusLevel"), Button).PerformClick()
                                          ' Read after PlusLevel adds level 2 and before any
                                          ' change: the start text and the variable text together
                                          ' give the defaults asserted below, ".1".
                                          level2 = CType(Friendly(f, "TextBoxBegins"), TextBox).Text & CType(Friendly(f, "TextBoxVariable"), TextBox).Text
                                          CType(Friendly(f, "RadioButtonText"), RadioButton).Checked = True
                                          ' Text numbering from "A" turns the tasks 1.1 and 1.2
                                          ' into 1.A and 1.B once the whole estimate is
                                          ' renumbered.
                                          CType(Friendly(f, "TextBoxVariable"), TextBox).Text = "A"
                                          CType(Friendly(f, "BtnOK"), Button).PerformClick()
                                      End Sub)
                    End If
                    ' Every visit to frmAutoNumbering answers True, whether or not the actions are
                    ' still pending.
                    Return True
                End Function)
            Assert.Equal(".1", level2)
            ' the whole estimate renumbered from the ribbon follows the rules kept in the estimate
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.NumberEntireEstimate)
            ' The letters follow the tasks' order under the root: the first child gets A and the
            ' second B.
            Assert.Equal({"1.A", "1.B"}, w.TreeView1.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>The rules of the test above, the whole estimate renumbered, then the ribbon's Undo: the tasks take back their numbers.</summary>
    <Fact>
    Public Sub UndoingTheRenumberingOfTheEstimateGivesBackTheFormerNumbers()
        Dim w = EstimateWindowTests.NewEstimateInFront()
        Try
            w.TreeView1.SelectedNode = w.TreeView1.Nodes(0)
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.InsertSubTask)
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.InsertTask)
            ' Has the same role as level2 in the test above: only the first visit queues the
            ' actions.
            Dim done As Boolean = False
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.NumberingRulesMain,
                Function(f)
                    If f.GetType().Name <> "frmAutoNumbering" Then Return False
                    If Not done Then
                        done = True
                        f.BeginInvoke(Sub()
                                          CType(Friendly(f, "PlusLevel"), Button).PerformClick()
                                          CType(Friendly(f, "RadioButtonText"), RadioButton).Checked = True
                                          CType(Friendly(f, "TextBoxVariable"), TextBox).Text = "A"
                                          CType(Friendly(f, "BtnOK"), Button).PerformClick()
                                      End Sub)
                    End If
                    Return True
                End Function)
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.NumberEntireEstimate)
            Assert.Equal({"1.A", "1.B"}, w.TreeView1.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            ' A single Undo gives both tasks back their former numbers, so the renumbering of the
            ' whole estimate is undone as one step.
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.Undo)
            Assert.Equal({"1.1", "1.2"}, w.TreeView1.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub TheFontsWindowSetsTheFontOfItsPreview()
        Dim w = EstimateWindowTests.NewEstimateInFront()
        Try
            ' The last installed family is picked by name. shown stays Nothing until frmFonts has
            ' been handled.
            Dim family = Drawing.FontFamily.Families.Last().Name, shown As String = Nothing
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.ApplyFonts,
                Function(f)
                    ' Once shown is set, later visits return False without touching the combo
                    ' again.
                    If f.GetType().Name <> "frmFonts" OrElse shown IsNot Nothing Then Return False
                    Dim combo = CType(Friendly(f, "cmbFontFamily1"), Elegant.Ui.FontComboBox)
                    ' Single needs the family to appear exactly once among the combo's items. The
                    ' preview is read on the next line with no message processing between, so the
                    ' selection must update the preview at once.
                    combo.SelectedItem = combo.Items.Cast(Of Drawing.FontFamily).Single(Function(x) x.Name = family)
                    shown = CType(Friendly(f, "WorkbookView1"), SpreadsheetGear.Windows.Forms.WorkbookView).RangeSelection.Font.Name
                    Return False
                End Function)
            Assert.Equal(family, shown)
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub TheGlossaryListsItsSlots()
        Dim w = EstimateWindowTests.NewEstimateInFront()
        Try
            ' The glossary is found afterwards as a field of the estimate window.
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.Glossary)
            Dim glossary = CType(Friendly(w, "Glossary"), Form)
            Assert.NotNull(glossary)
            ' Messages queued by the opening are handled before the sheet is read.
            Application.DoEvents()
            Dim sheet = CType(Friendly(glossary, "WorkbookView1"), SpreadsheetGear.Windows.Forms.WorkbookView).ActiveWorksheet
            ' The header is in row 0 with Description in column 1; the first slot is in row 1,
            ' column 0, shown as "01".
            Assert.Equal("Description", sheet.Cells(0, 1).Text)
            Assert.Equal("01", sheet.Cells(1, 0).Text)
            glossary.Close()
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>
    ''' The technical documents window: a template added from a file (its New button, the file dialog answered) is the
    ''' selected item of the list, so its edit button can be used at once.
    ''' </summary>
    <Fact>
    Public Sub ATemplateAddedToTheTechnicalDocumentsIsSelected()
        Dim w = EstimateWindowTests.NewEstimateInFront()
        ' A file name that is new on every run, placed in the program's folder.
        Dim file = IO.Path.Combine(EstimateWindowTests.TheProgram().Folder, "offer_" & Guid.NewGuid().ToString("N") & ".docx")
        IO.File.WriteAllBytes(file, {80, 75, 3, 4})
        Try
            ' selected stays Nothing until the queued actions have run, and it also decides the
            ' callback's answer.
            Dim selected As String() = Nothing, editable As Boolean, started As Boolean
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.NewTechnicalDocument,
                Function(f)
                    ' The file dialog opened by btnNew is answered with the path before the type
                    ' check, since it is not frmTechnicalDocuments.
                    If EstimateWindowTests.TypeFileName(f, file) Then Return True
                    If f.GetType().Name <> "frmTechnicalDocuments" Then Return False
                    If Not started Then
                        started = True
                        f.BeginInvoke(Sub()
                                          CType(Friendly(f, "btnNew"), Button).PerformClick()
                                          ' Read in the same queued action, right after btnNew
                                          ' returns, so it is the selection left by adding the
                                          ' file.
                                          selected = CType(Friendly(f, "ListView1"), ListView).SelectedItems.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray()
                                          editable = CType(Friendly(f, "btnEditTemplate"), Button).Enabled
                                      End Sub)
                    End If
                    ' True until the actions have filled selected, False afterwards.
                    Return selected Is Nothing
                End Function)
            ' The list item shows only the file name, without its folder.
            Assert.Equal({IO.Path.GetFileName(file)}, selected)
            Assert.True(editable)
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub TheSummaryOfTheWbsShowsTheTotalsOfTheEstimate()
        Dim w = EstimateWindowTests.NewEstimateInFront()
        Try
            ' ComputeAll runs before the summary opens so that the estimate's totals are computed.
            EstimateModulesTests.AddWallsWithCables(w)
            w.ComputeAll()
            w.TreeView1.SelectedNode = w.TreeView1.Nodes(0)
            ' ErrorLength records the current size of the error log, and ErrorsSince returns what
            ' was added after it; "" means the command logged no error.
            Dim errors = EstimateModulesTests.ErrorLength()
            ' The context-menu item is clicked directly, not through Click, and the summary is
            ' then found as the frmSum field of the window.
            CType(Friendly(w, "SummaryToolStripMenuItem"), ToolStripMenuItem).PerformClick()
            Dim summary = CType(Friendly(w, "frmSum"), Form)
            Assert.Equal("", EstimateModulesTests.ErrorsSince(errors))
            Assert.True(summary.Visible)
            Dim sheet = CType(Friendly(summary, "WorkbookView1"), SpreadsheetGear.Windows.Forms.WorkbookView).ActiveWorkbook.Worksheets(0)
            ' the estimate's title, the cables under the material header's titles, the grand total
            Assert.StartsWith("Full estimate", sheet.Cells(0, 0).Text)
            Assert.Equal("Description", sheet.Cells(3, 0).Text)
            ' Row 11, column 1 holds the grand total, the same cell the breakdown test reads.
            Assert.Equal("60", sheet.Cells(11, 1).Text)
            summary.Close()
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>The ribbon's "Breakdown of the entire estimate" on an estimate of three tasks: the summary window, no error box.</summary>
    <Fact>
    Public Sub TheBreakdownOfTheEntireEstimateShowsItsTotals()
        Dim w = EstimateWindowTests.NewEstimateInFront()
        Try
            Dim es = w.MatchingEstimate
            ' Each triple gives the task's description, its quantity, and the material cost per
            ' unit of its single detail row.
            For Each t In {({"Excavation", "12", "390"}), ({"Foundations", "8", "848"}), ({"Brick walls", "30", "1255"})}
                ' Each task is a new child of the root. GetTaskInfo fills info first, so fields
                ' other than description and quantity keep the values read when WriteTaskInfo
                ' writes it back.
                Dim task = es.CreateNewSubTask(QDAPI.Estimate.RootTaskIndex)
                Dim info As New QDAPI.Estimate.TaskInfo
                es.GetTaskInfo(task, info)
                info.Description = t(0) : info.Quantity = CDbl(t(1))
                es.WriteTaskInfo(info, task)
                ' One row is inserted at row 1 of the task's detail before it is written. Its
                ' quantity of 1 makes the task's total its quantity times the row cost.
                es.InsertRowsIntoDetail(task, 1, 1)
                es.WriteRowInfo(New Dictionary(Of String, Object) From {{"Description", t(0)}, {"Quantity", 1.0}, {"MATERIAL_CostPerUnit", CDbl(t(2))}}, task, 1)
            Next
            w.ComputeAll()
            Dim errors = EstimateModulesTests.ErrorLength()
            Dim shown = EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.BreakdownEntireEstimate)
            Assert.Equal("", EstimateModulesTests.ErrorsSince(errors))
            ' Nothing is reported as shown during the command, although frmSum opens afterwards as
            ' a window of its own.
            Assert.Empty(shown)
            Dim summary = CType(Friendly(w, "frmSum"), Form)
            Dim sheet = CType(Friendly(summary, "WorkbookView1"), SpreadsheetGear.Windows.Forms.WorkbookView).ActiveWorkbook.Worksheets(0)
            ' 12 x 390 + 8 x 848 + 30 x 1,255
            Assert.StartsWith("Full estimate", sheet.Cells(0, 0).Text)
            ' 12 x 390 = 4,680, 8 x 848 = 6,784 and 30 x 1,255 = 37,650, which add up to 49,114.
            Assert.Equal("49114", sheet.Cells(11, 1).Text)
            summary.Close()
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>
    ''' The report's Allowance window: a new password typed, its confirmation typed otherwise and OK pressed; the warning
    ''' shown, the window stays open for the user to type them again; OK then keeps the new password.
    ''' </summary>
    <Fact>
    Public Sub AnUnconfirmedNewPasswordKeepsTheAllowanceWindowOpen()
        Dim w = EstimateModulesTests.OpenNewEstimate("allowance_" & Guid.NewGuid().ToString("N"))
        ' The waiting bar's window is taken before the report opens and given back in Finally
        ' before the estimate closes.
        Dim mainWindow = ReportsTests.TakeTheWaitingBarsWindow()
        Try
            ReportsTests.OpenReportOfANewUser(w)
            ' Nothing until the form is first seen. Abort then marks that the actions are queued
            ' but have not run. Afterwards the value is the DialogResult left by the first OK.
            Dim result As DialogResult? = Nothing
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.ReportAllowance,
                Function(f)
                    If f.GetType().Name <> "frmLockProfile" Then Return False
                    If result Is Nothing Then
                        result = DialogResult.Abort
                        f.BeginInvoke(Sub()
                                          CType(Friendly(f, "btnChangePW"), Button).PerformClick()
                                          CType(Friendly(f, "txtNew"), TextBox).Text = "north"
                                          CType(Friendly(f, "txtConfirm"), TextBox).Text = "south"
                                          CType(Friendly(f, "btnOK"), Button).PerformClick()
                                          ' The first OK, with a confirmation that differs, leaves
                                          ' the DialogResult at None, so the window stays open for
                                          ' the second try.
                                          result = f.DialogResult
                                          CType(Friendly(f, "txtNew"), TextBox).Text = "north"
                                          CType(Friendly(f, "txtConfirm"), TextBox).Text = "north"
                                          ' With matching texts the second OK closes the window
                                          ' and keeps north, which the assertion reads from the
                                          ' window's report settings.
                                          CType(Friendly(f, "btnOK"), Button).PerformClick()
                                      End Sub)
                    End If
                    ' True only while the actions are pending.
                    Return result = DialogResult.Abort
                End Function)
            ' the warning (kept silent by the program under test)
            Assert.Single(QDAPI.Common.GetSilentMessageStack())
            Assert.Equal(DialogResult.None, result.Value)
            Assert.Equal("north", CType(Friendly(Friendly(w, "clReports"), "ReportSettings"), clReportSettings).ReportPassWord)
        Finally
            ReportsTests.GiveTheWaitingBarItsWindow(mainWindow)
            EstimateModulesTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>The ribbon's user management: the user empties the name of contributor "a_b" and presses OK; "axb" stays.</summary>
    <Fact>
    Public Sub AContributorDeletedLeavesTheOneItsNameWouldMatchAsAPattern()
        Dim w = EstimateWindowTests.NewEstimateInFront()
        Try
            ' Two contributors are written straight into the estimate's UserNames table, each with
            ' a trailing backslash and an upper-case copy of the name.
            Using cmd = w.MatchingEstimate.EstimateConnection.CreateCommand()
                ' In SQL LIKE an underscore matches any one character, so a_b used as a pattern
                ' would also match axb; the test checks that only a_b's row goes.
                cmd.CommandText = "INSERT INTO UserNames (UserName, UpperUserName) VALUES ('a_b\', 'A_B\'), ('axb\', 'AXB\')"
                cmd.ExecuteNonQuery()
            End Using
            Dim pressed = False
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.UserManagement,
                Function(f)
                    If f.GetType().Name <> "frmUserNames" Then Return False
                    If Not pressed Then
                        pressed = True
                        f.BeginInvoke(Sub()
                                          Dim sheet = CType(Friendly(f, "MyWorkbookView1"), SpreadsheetGear.Windows.Forms.WorkbookView).ActiveWorksheet
                                          ' The grid shows the names without their trailing
                                          ' backslash, which is why the row is looked up as "a_b".
                                          ' Single fails unless exactly one of rows 1 and 2
                                          ' matches.
                                          Dim row = Enumerable.Range(1, 2).Single(Function(r) sheet.Cells(r, 1).Text = "a_b")
                                          ' An emptied name followed by OK deletes that
                                          ' contributor.
                                          sheet.Cells(row, 1).Value = ""
                                          CType(Friendly(f, "btnOK"), Button).PerformClick()
                                      End Sub)
                    End If
                    Return True
                End Function)
            ' Proves that frmUserNames appeared and its actions were queued.
            Assert.True(pressed)
            Using cmd = w.MatchingEstimate.EstimateConnection.CreateCommand()
                ' group_concat joins the remaining names with "|"; one name left gives "axb\" with
                ' no separator.
                cmd.CommandText = "SELECT group_concat(UserName, '|') FROM UserNames"
                Assert.Equal("axb\", Convert.ToString(cmd.ExecuteScalar()))
            End Using
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

End Class
