' Handles row and cell insertion and deletion on the bill-of-quantities view, rebuilds the header
' and free area of the condensed and expanded worksheets from a template workbook, and runs the
' interactive linking of tasks. Undoable edits take a PositionInfo from GetPositionInfo, and
' SetPosition later replays it to restore the tab and selection. Linking is a two-step flow.
' CreateStandardLink or AssignParent records the child task from the active cell, sets a busy flag
' and changes the cursor. The next click reaches Clicked, which passes the clicked task on as the
' other end of the link. The members share state through wbView, ChildTaskIndex, CreateLinkBusy,
' AssignLinkBusy and CreateLinkCell.
Imports LorsaTro.CsCommon
Imports LorsaTro.Common
Imports MelneRia
Imports Dispatcher
Imports SpreadsheetGear

Namespace Quick_Devis.NET

    Partial Public Class clBoq
        Implements ISpecialCommands
#Region "ReadBoqCategory"


#End Region 'Reading BOQ
        ''' <summary>
        ''' Does nothing when whole columns are selected. A row is inserted only while the ribbon's
        ''' InsertRowBefore command is enabled, so the ribbon state acts as the gate.
        ''' </summary>
        Friend Sub InsertGeneral()
            If wbView.RangeSelection.IsEntireColumns Then Exit Sub
            If Elegant.Ui.ApplicationCommands.InsertRowBefore.Enabled Then InsertRow(Nothing, False, Nothing)
        End Sub
        ''' <summary>
        ''' Same whole-column guard as InsertGeneral, but DeleteRows is called without checking any
        ''' ribbon command state.
        ''' </summary>
        Friend Sub DeleteGeneral()
            If wbView.RangeSelection.IsEntireColumns Then Exit Sub
            DeleteRows(Nothing, Nothing, False)
        End Sub
        ''' <summary>
        ''' Records the selected tab, selection range and active cell. SetPosition is registered as
        ''' both the undo and the redo callback, so either direction brings the user back to this
        ''' spot.
        ''' </summary>
        Private Function GetPositionInfo() As clUndoBase2.PositionInfo
            Dim Pos_Info As New clUndoBase2.PositionInfo
            With Pos_Info
                .UndoFunction = New clUndoBase2.UndoRedoFunction(AddressOf SetPosition)
                .RedoFunction = New clUndoBase2.UndoRedoFunction(AddressOf SetPosition)
                .SelectedTab = frmEstimate.TabControl1.SelectedIndex
                .SelectedRange = wbView.RangeSelection
                .SelectedCell = wbView.ActiveCell
            End With
            Return Pos_Info
        End Function
        ''' <summary>
        ''' Replays a saved position. The column tables and headers are rebuilt while the BOQ is
        ''' unprotected and screen updates are suspended. The Finally block re-protects the sheet
        ''' and resumes updates even when the rebuild throws, so the view is never left frozen or
        ''' unprotected.
        ''' </summary>
        Private Sub SetPosition(ByVal Pos_Info As clUndoBase2.PositionInfo)
            With Pos_Info
                frmEstimate.TabControl1.SelectedIndex = .SelectedTab
                ' After the tab switch, wbView is always rebound to the BoQ view, whatever view it
                ' pointed to before.
                wbView = frmEstimate.wbViewBoQ
                wbView.SelectAndBringToFront()
                Try
                    wbView.BeginUpdate()
                    frmEstimate.UnprotectBOQ()

                    FillColumnTables()
                    ' The header rebuild depends on the context of the saved selection. Expanded
                    ' free rows go through ConformCondensedHeaderToExpandedHeader, and every other
                    ' context gets FillColumnHeaders.
                    Dim ActiveContext = GetContext2(.SelectedRange, False, False)
                    If ActiveContext <> QDAPI.Common.Context.QDV_FreeRows_Expanded Then
                        FillColumnHeaders()
                    Else
                        ConformCondensedHeaderToExpandedHeader()
                    End If
                Catch ex As Exception
                    MyError(ex, True)
                Finally
                    frmEstimate.ProtectBOQ()
                    wbView.EndUpdate()
                End Try
                ' The selection is restored only after EndUpdate, so it is applied to the
                ' refreshed sheet.
                wbView.RangeSelection = .SelectedRange
                .SelectedCell.Activate()
            End With
        End Sub
        Friend Sub Scroll(ByVal Positions As Integer)
        End Sub
        Private Sub LocalizeWBSWorkbook(workbook As IWorkbook)
            'IN GroupsDefaultWorkbook bestaan een aantal variabelen met naam BoQXLS_... maar die zijn nog niet lokaal aangepast naar de gebruikte taal.
            'vb "Item Spacing" moet worden "Interlignes"
            'vb "Closed Boq" moet worden "BoQ fermé"
            'hier worden deze unieke namen overschreven met deze die in de taal van de resource staat.
            'in het document is deze variabel beschikbaar. Echter niet als naam gebasseerd op de resource aanroep.
            'Dus moeten we hier eerst de resource-aanrpep omzetten in effectieve celwaarde en naam om deze eventueel toe te voegen in het werkboek.
            Dim names As INames = workbook.Names

            ' Enumerates the resource set of the current UI culture; because tryParents is True, a
            ' parent culture's set is used when that culture has none. Each string resource whose
            ' key starts with BoQXLS_ becomes a workbook name defined as a string formula. For
            ' example, a value Interlignes gives the name the formula ="Interlignes".
            Dim myEnum = My.Resources.Resources.ResourceManager.GetResourceSet(System.Threading.Thread.CurrentThread.CurrentUICulture, True, True).GetEnumerator
            While myEnum.MoveNext
                Dim data As DictionaryEntry = myEnum.Current
                Dim key = data.Key.ToString
                If key.StartsWith("BoQXLS_") AndAlso TypeOf data.Value Is String Then
                    names.Add(key, $"=""{data.Value.ToString}""")
                End If
            End While
        End Sub
        ''' <summary>
        ''' Rebuilds both BoQ worksheets from defaultboq.xlsx in the startup folder. Without a
        ''' source estimate, the current free area is copied through the command manager and its row
        ''' heights are saved, then both are put back after the rebuild. With a source estimate,
        ''' that estimate's WBS fields are imported and its free-area rows are copied from its WBS
        ''' workbook.
        ''' </summary>
        Friend Sub ReIndexWbs(Optional ByVal sourceEstimate As QDAPI.Estimate = Nothing)
            ' On an MTA thread with a free area to keep, the method reruns itself on a new STA
            ' thread and Join blocks until it finishes. The Copy and PasteSpecial commands below
            ' go through the clipboard, which needs an STA thread.
            If (System.Threading.Thread.CurrentThread.GetApartmentState() = System.Threading.ApartmentState.MTA AndAlso sourceEstimate Is Nothing AndAlso frmEstimate.FreeAreaSize > 0) Then
                Dim reIndexThread = New System.Threading.Thread(Sub() ReIndexWbs(Nothing))
                reIndexThread.Name = "ReIndexWbs"
                reIndexThread.SetApartmentState(System.Threading.ApartmentState.STA)
                reIndexThread.Start()
                reIndexThread.Join()
                Return
            End If
            Dim sourceWbsWorkBook As IWorkbook = Nothing
            Dim sourceFreeAreaSize As Integer = 0


            If (Not sourceEstimate Is Nothing) Then
                sourceWbsWorkBook = sourceEstimate.GetWBSWorkbook
                Try
                    ' A missing or non-numeric value is swallowed and leaves the size at 0, which
                    ' later removes the free area entirely.
                    sourceFreeAreaSize = CInt(sourceEstimate.GetInformationValue("FreeAreaSize", False))
                Catch ex As Exception

                End Try
            End If

            estimate = frmEstimate.MatchingEstimate
            If (sourceEstimate Is Nothing) Then
                Initialize(True)
            Else
                ' The source's WBS fields are imported before Initialize, so initialization
                ' already sees them.
                WbsFieldsRepository.ImportWbsFieldsFromRepository(sourceEstimate.WbsFieldsRepository)
                Initialize(True)
            End If
            estimate.CleanUpTaskOwners()
            estimate.CleanUpMergingDates()
            estimate.CleanUpMergingVersions()
            estimate.CleanUpMergingSourceFiles()

            Dim oldFreeAreaRowHeights As Double() = Nothing
            Try
                wbView.BeginUpdate()
                Dim rowInfo = GetRowsInfo()
                Dim cm As SpreadsheetGear.Commands.CommandManager = wbView.ActiveCommandManager
                ' Copies rows FreeArea through OptionHeaderRow - 1 across all columns up to
                ' MaxCol. Row heights are stored by offset: with FreeAreaSize 3, indices 0..2 hold
                ' the heights of rows FreeArea..FreeArea+2 for the restore below.
                If frmEstimate.FreeAreaSize > 0 And sourceEstimate Is Nothing Then
                    Dim cmdrCopy As New Commands.CommandRange.Copy(ExpandedWorksheet.Range(rowInfo.FreeArea, 0, rowInfo.OptionHeaderRow - 1, MaxCol))
                    cm.Execute(cmdrCopy)
                    ReDim oldFreeAreaRowHeights(frmEstimate.FreeAreaSize - 1)
                    For i = 0 To frmEstimate.FreeAreaSize - 1
                        oldFreeAreaRowHeights(i) = ExpandedWorksheet.Range(rowInfo.FreeArea + i, 0).EntireRow.RowHeight
                    Next
                End If
                'verwijder shape embeddedcover
                For Each sp As SpreadsheetGear.Shapes.IShape In ExpandedWorksheet.Shapes
                    If sp.Name = "EmbeddedCover" Then sp.Delete()
                Next
                CondensedWorksheet.Unprotect("")
                ExpandedWorksheet.Unprotect("")
                ' The description cell of the options header row is copied to row index 9, which
                ' lies above the rows deleted next, so its content survives the clear.
                ExpandedWorksheet.Cells(rowInfo.OptionHeaderRow, ColumnDesc).Copy(ExpandedWorksheet.Cells(9, ColumnDesc))

                ' The A1-style ranges are 1-based. The condensed sheet keeps its first 4 rows and
                ' the expanded sheet its first 14. Locking every cell means that, once protection
                ' returns, only cells later unlocked can be edited.
                CondensedWorksheet.Range("5:65535").Delete()
                ExpandedWorksheet.Range("15:65535").Delete()
                CondensedWorksheet.Cells.Locked = True
                ExpandedWorksheet.Cells.Locked = True
                ExpandedWorksheet.Range("13:14").ClearContents()
                ExpandedWorksheet.Range("13:17").Borders(BordersIndex.EdgeBottom).LineStyle = LineStyle.Double
                ExpandedWorksheet.Range("13:13").Borders(BordersIndex.EdgeTop).LineStyle = LineStyle.None
                ExpandedWorksheet.Range("14:14").Borders(BordersIndex.EdgeRight).LineStyle = LineStyle.None
                Dim TemplateFilesPath As String = $"{CommonUtility.ApplicationStartupPath()}\defaultboq.xlsx"
                ' Template worksheet 1 supplies the expanded header A1:Y21, and worksheet 0
                ' supplies condensed rows 3-4 across A:HX.
                Dim bqTemplateWorkBook = Factory.GetWorkbook(TemplateFilesPath)

                bqTemplateWorkBook.Worksheets(1).Range("A1:Y21").Copy(ExpandedWorksheet.Range("A1:Y21"), PasteType.All, PasteOperation.None, False, False)
                ExpandedWorksheet.Range("19:21").Borders(BordersIndex.EdgeBottom).LineStyle = LineStyle.Double
                ExpandedWorksheet.Range("21:21").Borders(BordersIndex.EdgeTop).LineStyle = LineStyle.Double
                bqTemplateWorkBook.Worksheets(0).Range("A3:HX4").Copy(CondensedWorksheet.Range("A3:HX4"), PasteType.All, PasteOperation.None, False, False)
                CondensedWorksheet.Cells("HU3").Formula = "=expanded_boq!G15"
                ExpandedWorksheet.Range("A13:J17").EntireRow.AutoFit()
                ' Names returns Nothing for an absent name, so SYS_Lang_UI is either created or
                ' repointed to the UI language code as a string literal.
                If ExpandedWorksheet.Workbook.Names("SYS_Lang_UI") Is Nothing Then
                    ExpandedWorksheet.Workbook.Names.Add("SYS_Lang_UI", $"=""{estimate.MyAPI.CommonSettings.UserInterfaceLanguageCode}""")
                Else
                    ExpandedWorksheet.Workbook.Names("SYS_Lang_UI").RefersTo = $"=""{estimate.MyAPI.CommonSettings.UserInterfaceLanguageCode}"""
                End If
                ' For each column from index 26 to the last used column, rows 14-16 take row 13's
                ' number format and alignment. A column marked Condensed in row 0 with a number in
                ' row 1 also pushes that format to the condensed column it names. For example,
                ' row1 = 5 formats condensed column index 5, while condensed column 1 is skipped.
                For i As Integer = 26 To ExpandedWorksheet.UsedRange.ColumnCount - 1
                    ExpandedWorksheet.Cells(14, i, 16, i).NumberFormat = ExpandedWorksheet.Cells(13, i).NumberFormat
                    ExpandedWorksheet.Cells(14, i, 16, i).HorizontalAlignment = ExpandedWorksheet.Cells(13, i).HorizontalAlignment
                    If ExpandedWorksheet.Cells(0, i).Text = "Condensed" AndAlso IsNumeric(ExpandedWorksheet.Cells(1, i).Value) Then
                        Dim condensedCol As Integer = CInt(ExpandedWorksheet.Cells(1, i).Value)
                        If condensedCol <> 1 Then 'artikelnaam
                            CondensedWorksheet.Cells(0, condensedCol).EntireColumn.NumberFormat = ExpandedWorksheet.Cells(13, i).NumberFormat
                        End If
                    End If
                    ExpandedWorksheet.Cells(13, i).Interior.Color = ExpandedWorksheet.Cells(12, i).Interior.Color
                Next
                ' Only the formulas and number formats of rows 12-13 are repeated in rows 19-20;
                ' values and styles are not copied.
                ExpandedWorksheet.Cells(12, 0, 13, 0).EntireRow.Copy(ExpandedWorksheet.Cells(19, 0, 20, 0).EntireRow, PasteType.FormulasAndNumberFormats, PasteOperation.None, False, False)
                ' *** Create Free Area ***
                If sourceWbsWorkBook Is Nothing Then
                    ' Row index 17 is the single free-area placeholder row. A size of 0 deletes
                    ' it. A size n > 1 inserts n - 1 rows at 18, so rows 17..17+n-1 exist; for n =
                    ' 3, rows 18-19 are inserted and the paste fills 17-19.
                    If frmEstimate.FreeAreaSize = 0 Then
                        ExpandedWorksheet.Range(17, 0).EntireRow.Delete()
                    Else
                        If frmEstimate.FreeAreaSize > 1 Then ExpandedWorksheet.Range(18, 0, 18 + frmEstimate.FreeAreaSize - 2, 0).EntireRow.Insert()
                        Logger.LogEventToAzure("before PasteSpecial", Nothing, Nothing)

                        ' Pastes the free area copied at the start of the method into the new
                        ' rows. Saved height i is then applied to row 17 + i. Outside web mode,
                        ' the sheet is unprotected again before the heights are written.
                        Dim CmdrPasteSpecial As New Commands.CommandRange.PasteSpecial(ExpandedWorksheet.Range(17, 0, 17 + frmEstimate.FreeAreaSize - 1, MaxCol), PasteType.All, PasteOperation.None, False, False)
                        cm.Execute(CmdrPasteSpecial)
                        Logger.LogEventToAzure("after cmd1", Nothing, Nothing)
                        If Not WebSettings.isWeb Then
                            ExpandedWorksheet.Unprotect("")
                            Logger.LogEventToAzure("after Unprotect", Nothing, Nothing)
                        End If
                        For i = 0 To frmEstimate.FreeAreaSize - 1
                            ExpandedWorksheet.Range(17 + i, 0).EntireRow.RowHeight = oldFreeAreaRowHeights(i)
                        Next
                        Logger.LogEventToAzure($"after frmEstimate.FreeAreaSize {frmEstimate.FreeAreaSize}", Nothing, Nothing)
                    End If
                Else
                    ' The source free area starts at the value read from source sheet 0, minus 1,
                    ' plus 3. For example, a value of 20 gives a start of 22, and with
                    ' sourceFreeAreaSize 4 source rows 22..25 are copied to rows 17..20.
                    Dim BeginOfFreeAreaTemplate As Integer = CInt(sourceWbsWorkBook.Worksheets(0).Cells(2, 228).Value - 1) + 3 'Freearea begint na 2 lege rijen die volgen op de options rij
                    Dim EndOfFreeAreaTemplate As Object = BeginOfFreeAreaTemplate + sourceFreeAreaSize

                    If sourceFreeAreaSize = 0 Then
                        ExpandedWorksheet.Range(17, 0).EntireRow.Delete()
                    Else
                        If sourceFreeAreaSize > 1 Then ExpandedWorksheet.Range(18, 0, 18 + sourceFreeAreaSize - 2, 0).EntireRow.Insert()
                        sourceWbsWorkBook.Worksheets(1).Range(BeginOfFreeAreaTemplate, 0, EndOfFreeAreaTemplate - 1, 0).EntireRow.Copy(ExpandedWorksheet.Range(17, 0, 17 + sourceFreeAreaSize - 1, 0).EntireRow)
                    End If
                    ' Both the form and the estimate information take the source size, so later
                    ' calls that read FreeAreaSize match the rebuilt sheet.
                    frmEstimate.FreeAreaSize = sourceFreeAreaSize
                    estimate.SetInformation("FreeAreaSize", sourceFreeAreaSize, "", False, True)
                End If

                ' Protection is restored with the same empty password used for Unprotect above.
                CondensedWorksheet.Protect("")
                ExpandedWorksheet.Protect("")

                bqTemplateWorkBook.Close()
            Finally
                ' Updates resume even on failure. ConformCondensedHeaderToExpandedHeader runs only
                ' after a successful rebuild, once the view is live again.
                wbView.EndUpdate()
            End Try
            ConformCondensedHeaderToExpandedHeader()
        End Sub

        ''' <summary>
        ''' The insert runs inside an undo transaction that is committed only when the launcher
        ''' reports success and is rolled back otherwise or on an exception. The BOQ is re-protected
        ''' in every case.
        ''' </summary>
        Friend Sub InsertCells()
            Try
                frmEstimate.UnprotectBOQ()
                clUndo.BeginTransaction(My.Resources.Resources.Undo_InsertCells, GetPositionInfo(), False)
                If commandLauncher.ExcelInsertCells(wbView.RangeSelection, False) = True Then
                    clUndo.CommitTransaction(Nothing)
                Else
                    clUndo.RollBackTransaction()
                End If
            Catch ex As Exception
                clUndo.RollBackTransaction()
                MyError(ex, True)
            Finally
                frmEstimate.ProtectBOQ()
            End Try
        End Sub
        ''' <summary>
        ''' Mirrors InsertCells for deletion: the same transaction, commit or rollback rule, and
        ''' protection handling.
        ''' </summary>
        Friend Sub DeleteCells()
            Try
                frmEstimate.UnprotectBOQ()
                clUndo.BeginTransaction(My.Resources.Resources.Undo_DeleteCells, GetPositionInfo(), False)
                If commandLauncher.ExcelDeleteCells(wbView.RangeSelection, False) = True Then
                    clUndo.CommitTransaction(Nothing)
                Else
                    clUndo.RollBackTransaction()
                End If
            Catch ex As Exception
                clUndo.RollBackTransaction()
                MyError(ex, True)
            Finally
                frmEstimate.ProtectBOQ()
            End Try
        End Sub

#Region "Links"


        ''' <summary>
        ''' Switching on takes the active cell's task as the child; an index that is not 24
        ''' characters long stops here without entering the mode. Assign mode is switched off first
        ''' because both modes share ChildTaskIndex and CreateLinkCell. Switching off clears the
        ''' cursor, the flag and the child index.
        ''' </summary>
        Friend Sub CreateStandardLink(ByVal LinkModeOn As Boolean)
            If LinkModeOn Then
                'Create Standard Link
                ChildTaskIndex = GetTaskOfActiveCell(-1)
                If ChildTaskIndex.Length <> 24 Then Exit Sub
                If AssignLinkBusy Then AssignParent(False)
                wbView.ActiveCell.Activate()
                wbView.MyCursor = System.Windows.Forms.Cursors.UpArrow
                CreateLinkBusy = True
                CreateLinkCell = wbView.ActiveCell
                AdaptRibbon()
            Else
                wbView.MyCursor = Nothing
                CreateLinkBusy = False
                ChildTaskIndex = ""
                AdaptRibbon()
            End If
        End Sub
        ''' <summary>
        ''' Mirror of CreateStandardLink for choosing a parent. The difference shows in Clicked,
        ''' which calls AssignLink at once instead of going through the timer.
        ''' </summary>
        Friend Sub AssignParent(ByVal AssignModeOn As Boolean)
            If AssignModeOn Then
                'AssignParent

                ChildTaskIndex = GetTaskOfActiveCell(-1)
                If ChildTaskIndex.Length <> 24 Then Exit Sub
                If CreateLinkBusy Then CreateStandardLink(False)
                wbView.MyCursor = System.Windows.Forms.Cursors.UpArrow
                AssignLinkBusy = True
                CreateLinkCell = wbView.ActiveCell
                AdaptRibbon()
            Else
                wbView.MyCursor = Nothing
                AssignLinkBusy = False
                ChildTaskIndex = ""
                AdaptRibbon()
            End If
        End Sub
        ''' <summary>
        ''' Ends only create-link mode; an active assign mode is left running.
        ''' </summary>
        Friend Sub LeaveLinkMode()
            If CreateLinkBusy Then CreateStandardLink(False)
        End Sub
        ''' <summary>
        ''' The task comes from the active cell when no index is given. CheckIfParent fills
        ''' NrOfLinks. estimate.DeleteLink returns the former parent, or an empty string, and each
        ''' affected row is rewritten. The undo history is reset because the link change runs
        ''' outside any undo transaction.
        ''' </summary>
        Friend Sub DeleteLink(ByVal ShowMessages As Boolean, Optional ByVal TaskIndex As String = "")
            stopWatch = Stopwatch.StartNew()
            If TaskIndex = "" Then
                TaskIndex = GetTaskOfActiveCell(-1)
            End If
            If TaskIndex.Length <> 24 Then Exit Sub
            Dim NrOfLinks As Integer = 0
            estimate.CheckIfParent(TaskIndex, NrOfLinks)
            Dim OldParent As String = ""


            ' With more than two links and messages on, the user picks a task in a dialog, and
            ' cancelling leaves everything unchanged. With messages off, OldParent stays empty
            ' when passed to DeleteLink.
            If NrOfLinks > 2 Then
                If ShowMessages Then
                    Dim frmMyForm As frmSelectNewParentTask = New frmSelectNewParentTask(TaskIndex, Me.frmEstimate)
                    If frmMyForm.ShowDialog() = DialogResult.OK Then
                        OldParent = frmMyForm.SelectedTask
                        frmMyForm.Dispose()
                    Else
                        frmMyForm.Dispose()
                        Exit Sub
                    End If
                End If
            End If

            OldParent = estimate.DeleteLink(TaskIndex, OldParent)
            WriteRowToWorkbook(TaskIndex, False, False, False)

            If OldParent <> "" Then
                WriteRowToWorkbook(OldParent, False, False, False)
            End If
            AdaptRibbon()
            clUndo.InitUndoStack()
            frmEstimate.ComputeAllIfNeeded()
        End Sub
        Friend Sub DeleteAllLinks()
            ' Child tasks of the current progress statement, those whose BoQHexIndex differs from
            ' BoQLinkedToParent, are collected before the links are removed, so their rows can be
            ' rewritten afterwards.
            Dim CmdAllChildTasks As New SQLite.SQLiteCommand("Select BoQHexIndex From BOQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BoQHexIndex <> BoQLinkedToParent", estimate.EstimateConnection)
            Dim daAllChildTasks As New SQLite.SQLiteDataAdapter(CmdAllChildTasks)
            Dim dtAllChildTasks As New DataTable
            daAllChildTasks.Fill(dtAllChildTasks)
            ' The default button is Yes, and the answer becomes the Boolean passed to
            ' estimate.DeleteAllLinks.
            If MsgBox(My.Resources.Resources.DoYouWishToCopyParent, MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                estimate.DeleteAllLinks(True)
            Else
                estimate.DeleteAllLinks(False)
            End If
            Try
                ' Calculation is manual while the rows are rewritten one by one, and the Finally
                ' block sets it back to automatic even if a write fails.
                wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual
                For Each dr As DataRow In dtAllChildTasks.Rows
                    WriteRowToWorkbook(CStr(dr(0)), False, False, False)
                Next
            Finally
                wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Automatic
            End Try
            AdaptLinkShapes()
            clUndo.InitUndoStack()
            frmEstimate.ComputeAllIfNeeded()
        End Sub
        ''' <summary>
        ''' Opens the linked-task dialog modally, only for a 24-character task index, and disposes
        ''' it after it closes.
        ''' </summary>
        Friend Sub DisplayLinks()
            Dim TaskIndex As String = GetTaskOfActiveCell(-1)
            If TaskIndex.Length <> 24 Then
                Exit Sub
            End If
            Dim frmMyForm As frmSelectLinkedTask = New frmSelectLinkedTask(TaskIndex, Me.frmEstimate)
            frmMyForm.ShowDialog()
            frmMyForm.Dispose()
        End Sub

        ''' <summary>
        ''' Ignored unless a link mode is active. The clicked task is read from column 220 on the
        ''' condensed sheet (worksheet index 0) or from column 0 on the expanded sheet, and only
        ''' 24-character values count. A click outside a linkable row cancels whichever mode is
        ''' active.
        ''' </summary>
        Friend Sub Clicked(Cell As IRange)
            If Not CreateLinkBusy And Not AssignLinkBusy Then Exit Sub
            If OnLinkableObject(Cell) Then
                Dim tmpTask As String = ""
                If Cell.Worksheet.Index = 0 Then
                    If CondensedWorksheet.Cells(Cell.Row, 220).Value IsNot Nothing Then   'taakindex kolom 220 hier
                        If CondensedWorksheet.Cells(Cell.Row, 220).Value.ToString.Length = 24 Then
                            tmpTask = CStr(CondensedWorksheet.Cells(Cell.Row, 220).Value)
                        End If
                    End If
                Else
                    Dim nr As Integer = Cell.Row
                    If ExpandedWorksheet.Cells(nr, 0).Value Is Nothing Then Exit Sub
                    If ExpandedWorksheet.Cells(nr, 0).Value.ToString.Length = 24 Then
                        tmpTask = CStr(ExpandedWorksheet.Cells(nr, 0).Value)
                    End If
                End If
                If tmpTask <> "" Then
                    ' Clicking the child task itself is rejected only in create mode; in assign
                    ' mode it is passed to AssignLink.
                    If tmpTask <> ChildTaskIndex Or AssignLinkBusy Then
                        If CreateLinkBusy Then
                            ' The pair is handed to CreateLinkTimer as "clickedTask|childTask",
                            ' and only while the timer is idle, so further clicks during a pending
                            ' link are ignored.
                            If frmEstimate.CreateLinkTimer.Enabled = False Then
                                frmEstimate.CreateLinkTimer.Tag = tmpTask & "|" & ChildTaskIndex
                                frmEstimate.CreateLinkTimer.Enabled = True
                            End If
                        Else
                            AssignLink(tmpTask, ChildTaskIndex)
                        End If
                    Else
                        MsgBox(My.Resources.Resources.CannotLinkToOwnTask, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                    End If
                End If
            Else
                If CreateLinkBusy Then
                    CreateStandardLink(False)
                Else
                    AssignParent(False)
                End If
            End If
        End Sub
        ''' <summary>
        ''' True only for collapsed chapter headers, task headers and article rows, and for expanded
        ''' task and chapter rows.
        ''' </summary>
        Private Function OnLinkableObject(ByVal Selection As IRange) As Boolean
            GetContext2(Selection, False, False)
            Select Case GetContext2(Selection, False, False)
                Case QDAPI.Common.Context.QDV_ChapterHeader_Collapsed, QDAPI.Common.Context.QDV_TaskRow_Expanded, QDAPI.Common.Context.QDV_TaskHeader_Collapsed, QDAPI.Common.Context.QDV_ChapterRow_Expanded, QDAPI.Common.Context.QDV_ArticleRow_Collapsed
                    Return True
                Case Else
                    Return False
            End Select
        End Function
        Private Function CheckIfTaskHasMinutes(task As String) As Boolean
            Dim CmdMinute As New SQLite.SQLiteCommand("Select Count(*) from Minutes m Inner Join DataMinutesMT d ON m.RowID = d.IDInMinutes AND ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND TaskIndex = @task", estimate.EstimateConnection)
            CmdMinute.Parameters.AddWithValue("@task", task)
            Dim MinuteCount As Integer = CmdMinute.ExecuteScalar
            If MinuteCount = 0 Then
                CmdMinute.CommandText = "Select Count(*) from Minutes m Inner Join DataMinutesWF d ON m.RowID = d.IDInMinutes AND ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND TaskIndex = @task"
                MinuteCount = CmdMinute.ExecuteScalar
                If MinuteCount = 0 Then
                    CmdMinute.CommandText = "Select Count(*) from Minutes m Inner Join DataMinutesExtended d ON m.RowID = d.IDInMinutes AND ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND TaskIndex = @task"
                    MinuteCount = CmdMinute.ExecuteScalar
                    If MinuteCount = 0 Then
                        CmdMinute.CommandText = "Select Count(*) from Minutes m Inner Join DataMinutesPL d ON m.RowID = d.IDInMinutes AND ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND TaskIndex = @task"
                        MinuteCount = CmdMinute.ExecuteScalar
                    End If
                End If
            End If
            If MinuteCount > 0 Then
                Return True
            Else
                Return False
            End If
        End Function
#End Region 'Links

    End Class

End Namespace
