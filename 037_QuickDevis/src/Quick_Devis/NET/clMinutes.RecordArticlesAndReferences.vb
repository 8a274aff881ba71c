' Handles the minutes sheet's Home and Page Up/Down keys, decides where drags may start and where
' drops are accepted, and moves data between minutes rows and article or set databases. Every
' routine works on the shared view (wbView), its sheet (wsheet), the estimate object and the
' owning estimate form, so selection, sheet protection and undo state are shared across calls. The
' database flows read a row through the estimate API, open the matching article or set manager, or
' record rows back as articles after a chain of confirmation dialogs. The insert routines open an
' undo transaction before any row is changed and then commit it or roll it back.
Imports QDAPI
Imports QDAPI.clEditingOptions
Imports QDV
Imports LorsaTro.Common
Imports MelneRia
Imports LorsaTroGroupManager
Imports SyveVik
Imports Elegant.Ui
Imports SpreadsheetGear
Imports Dispatcher
Imports LorsaTro.Data
Imports QDAPI.Common
Imports SpreadsheetGear.Drawing
Imports SpreadsheetGear.Advanced.Cells
Imports EditorConnector
Imports LorsaTroAPI
Imports QDVMacro

Namespace Quick_Devis.NET
Partial Public Class clMinutes
    Implements IEditColumns

    ''' <summary>
    ''' Home without Alt or Ctrl moves to the first visible column of the active row; with Shift it
    ''' selects the whole selected row band from column 0 to Maxcol, keeping the active cell at that
    ''' first column. Returns True when the key is handled and False for Alt or Ctrl combinations.
    ''' </summary>
    Friend Function ArrowHome(e As KeyEventArgs) As Boolean
        If Me.IsEmbeddedWorkbook = True Then
            ' Returning Nothing from a Boolean function yields False, so embedded workbooks never
            ' handle the key here.
            Return Nothing
        End If
        Dim Selection = wbView.RangeSelection
        If Not e.Alt And Not e.Control Then

            ' Already at the first visible column: the key is reported as handled, but the
            ' selection is left as it is.
            If wbView.ActiveCell.Column = Me.FirstVisiblecolumn Then
                Return True
            End If
            ' The band covers every row of the current selection, so Shift+Home on a three-row
            ' selection keeps all three rows selected across the full column span.
            Dim range = wsheet.Cells(Selection.Row, 0, Selection.Row + Selection.RowCount - 1, Maxcol)
            Dim cell = wsheet.Cells(wbView.ActiveCell.Row, Me.FirstVisiblecolumn)
            If e.Shift = False Then
                wsheet.WindowInfo.SetSelection(cell, cell)
            Else
                wsheet.WindowInfo.SetSelection(range, cell)
            End If
            ' The view is refreshed explicitly after the selection is set through WindowInfo.
            wbView.Refresh()
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Page Up moves up by half a screen of rows through ArrowUp instead of by a full page.
    ''' </summary>
    Friend Function ArrowPageUp(e As KeyEventArgs) As Boolean
        If Me.IsEmbeddedWorkbook = True Then
            Return Nothing
        End If
        ' Protection is lifted for the move and restored in Finally, so it comes back even when
        ' the method returns early or ArrowUp throws.
        frmEstimate.UnprotectBOQ()
        Try
            ' Integer division rounds down: with 25 rows on screen, the step is 12 lines.
            Dim NrLines As Integer = RowsOnScreen \ 2
            If Not e.Alt And Not e.Control Then
                ArrowUp(e, NrLines)
                Return True
            Else
                Return False
            End If
        Finally
            frmEstimate.ProtectBOQ()
        End Try
    End Function

    ''' <summary>
    ''' Mirror of ArrowPageUp: it moves down by half the visible rows through ArrowDown, inside the
    ''' same unprotect and protect pair.
    ''' </summary>
    Friend Function ArrowPageDown(e As KeyEventArgs) As Boolean
        If Me.IsEmbeddedWorkbook = True Then
            Return Nothing
        End If
        frmEstimate.UnprotectBOQ()
        Try
            Dim NrLines As Integer = RowsOnScreen \ 2
            If Not e.Alt And Not e.Control Then
                ArrowDown(e, NrLines)
                Return True
            Else
                Return False
            End If
        Finally
            frmEstimate.ProtectBOQ()
        End Try
    End Function

    ''' <summary>
    ''' Decides whether dragged data may be dropped on the selection and where it lands. First, in
    ''' edit mode with tasks used as children, it refuses any task that owns its own minutes
    ''' workbook. Then it maps each accepted data format to a drop position. Each accepted format
    ''' also requires a valid selection and row rights on the "M" tab profile.
    ''' </summary>
    Friend Function OnDropableDestination(data As IDataObject, selection As SpreadsheetGear.IRange, ByRef PositionToDrop As MelneRia.MyWorkbookView.DropPosition) As Boolean

        If  frmEstimate.EditEnabled = False OrElse frmEstimate.clUserProfile.Model = True _
            OrElse estimate.EditingOptions.GetFlag(FL.UseTasksAsChildren) = False Then
            'In model it's possible to drop anywhere, because Minutes will be added
        Else
            ' GetLineNrAndPosition fills Position by reference; only the returned line number is
            ' used below.
            Dim Position As Integer = 0
            Dim TaskId = GetParentTaskId(selection.Row)
            Dim LineNr = GetLineNrAndPosition(selection.Row, Position)
            If data.GetDataPresent(MelneRia.DragDrop.DragWordFromBuilder) = False Then
                'En faisant un copy, via l'icone, si on a pas sélectionné la total ou la première ligne, alors
                'on doit pouvoir ajouter une tâche en fin (en première)
                If MinutesShowTotal = False AndAlso MinutesShowFirstRow = False AndAlso LineNr = 1 AndAlso selection.Row > 2 Then 'If not first row, cannot take the previous row (because empty)
                    TaskId = GetParentTaskId(selection.Row - 1)
                ElseIf MinutesShowTotal = False AndAlso MinutesShowFirstRow = True AndAlso LineNr = 0 AndAlso selection.Row > 2 Then
                    TaskId = GetParentTaskId(selection.Row - 1)
                End If
            End If

            ' Tasks with their own minutes workbook are edited there, so dropping rows into them
            ' from this sheet is refused.
            If TasksLoaded.ContainsKey(TaskId) AndAlso
                TasksLoaded(TaskId).HasMinutesWbook = True Then
                Return False
            End If
        End If

        If data.GetDataPresent(MelneRia.DragDrop.DragArticleRefs) OrElse data.GetDataPresent(MelneRia.DragDrop.DragMinutes) _
            OrElse data.GetDataPresent(MelneRia.DragDrop.DragLineFromBuilder) Then
            PositionToDrop = MelneRia.MyWorkbookView.DropPosition.InRange
            ' The True argument asks CheckSelectionIsOK for the in-range check used by every
            ' format except words from the builder.
            Return CheckSelectionIsOK(selection, True) _
                AndAlso frmEstimate.clUserProfile.GetTabProfile("M", False).RowsAllowed

        ElseIf data.GetDataPresent(MelneRia.DragDrop.DragArticles) Then
            PositionToDrop = MelneRia.MyWorkbookView.DropPosition.InRange
            Return CheckSelectionIsOK(selection, True) _
                AndAlso frmEstimate.clUserProfile.GetTabProfile("M", False).RowsAllowed

        ElseIf data.GetDataPresent(MelneRia.DragDrop.DragWordFromBuilder) Then
            ' Words coming from the builder are placed at the bottom of the selection, and the
            ' selection is validated with False instead of True.
            PositionToDrop = MelneRia.MyWorkbookView.DropPosition.InBottom
            Return CheckSelectionIsOK(selection, False) _
                AndAlso frmEstimate.clUserProfile.GetTabProfile("M", False).RowsAllowed

        ElseIf data.GetDataPresent(MelneRia.DragDrop.DragBufferID) Then
            PositionToDrop = MelneRia.MyWorkbookView.DropPosition.InRange
            Return CheckSelectionIsOK(selection, True) _
                AndAlso frmEstimate.clUserProfile.GetTabProfile("M", False).RowsAllowed
        Else
            ' Any other data format is rejected.
            Return False
        End If
    End Function

    ''' <summary>
    ''' A drag may start only from a single minutes cell whose line number is below 10000. In normal
    ''' views the current location must be "C1M" with an editable WBS. In the database view a
    ''' glossary must be open and the row must not already carry a reference to a base.
    ''' </summary>
    Friend Function OnDragableObject(SelectedRange As SpreadsheetGear.IRange, MouseDown As Boolean) As Boolean
        If SelectedRange IsNot Nothing AndAlso SelectedRange.CellCount = 1 Then
            If ActualViewType <> ViewType.Database Then
                If frmEstimate.WhereAmI2(False) = "C1M" AndAlso frmEstimate.clWBS IsNot Nothing AndAlso frmEstimate.clWBS.IsEditEnabled Then
                    Dim RangeTypeX = RangeType(SelectedRange)
                    ' Line numbers of 10000 and above never qualify, so those rows cannot be
                    ' dragged.
                    If RangeTypeX = TypeOfRange.CellInMinutes AndAlso SelectedRange.Worksheet.Cells(SelectedRange.Row, ColLineNr).Value < 10000 Then
                        Return True
                    End If
                End If
            Else
                If frmEstimate.Glossary IsNot Nothing Then
                    Dim RangeTypeX = RangeType(SelectedRange)
                    ' In the database view, a row already linked through ColReferenceToBase cannot
                    ' be dragged again.
                    If RangeTypeX = TypeOfRange.CellInMinutes AndAlso SelectedRange.Worksheet.Cells(SelectedRange.Row, ColLineNr).Value < 10000 _
                        AndAlso SelectedRange.Worksheet.Cells(SelectedRange.Row, ColReferenceToBase).Text = "" Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Opens the article or set manager on the database article matching the current row. The
    ''' database comes either from DbaseInfo or from GetDatabase. The article's identity is read
    ''' from the estimate through GetRowInfo and can be overridden by Reference. Any exception is
    ''' reported through MyError instead of being raised.
    ''' </summary>
    Friend Sub DbaseFindCurrentRow(Optional DbaseInfo As QDAPI.QDVDatabaseInfo = Nothing, Optional CanUseDescriptionField As Boolean =
                                   False, Optional Reference As String = "", Optional ExactMatch As Boolean = True)
        Dim TaskId As String = ""
        Dim LineNr As Integer, Position As Integer
        Dim Sequence As Integer = 0
        Try
            ' CheckSelection fills TaskId, LineNr, Position and Sequence by reference; only a
            ' Wrong result stops the search, with a warning.
            Dim TypeSelectionX As TypeOfSelection = CheckSelection(TaskId, LineNr, Position, False, Sequence)
            If TypeSelectionX = TypeOfSelection.Wrong Then
                MsgBox(My.Resources.Minutes_Msg_FindCurrentRow, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                Exit Sub
            End If
            Dim DbasePath As Integer, DbaseName As String = ""
            Dim DbaseFullName As String = ""
            If DbaseInfo Is Nothing Then
                DbaseFullName = GetDatabase(DbasePath, DbaseName)
            Else
                DbasePath = DbaseInfo.PathNo
                DbaseName = DbaseInfo.Name
                DbaseFullName = DbaseInfo.FullName
            End If
            ' An empty name means no database was found or picked, so the method exits without a
            ' message.
            If DbaseFullName = "" Then
                Exit Sub
            End If
            ' Keys are pre-created with Nothing so GetRowInfo knows which fields to fill for the
            ' line's database article.
            Dim datadict As New Dictionary(Of String, Object)
            datadict.Add("Description", Nothing)
            datadict.Add("Reference", Nothing)
            datadict.Add("Manufacturer", Nothing)
            datadict.Add("Family", Nothing)
            datadict.Add("UserDefinedField", Nothing)
            datadict.Add("SetImage", Nothing)
            estimate.GetRowInfo(TaskId, LineNr, QDAPI.Estimate.GetRowInfoMode.GetLineDbaseArticle, datadict, False, Sequence)
            ' When allowed, an empty Reference falls back to the Description, so rows typed by
            ' description alone can still be looked up.
            If CanUseDescriptionField = True AndAlso datadict("Reference") = "" AndAlso datadict("Description") <> "" Then
                datadict("Reference") = datadict("Description")
            End If
            ' An explicit Reference argument wins over both the stored reference and the
            ' description fallback.
            If Reference <> "" Then
                datadict("Reference") = Reference
            End If
            Dim articleInfo As New QDAPI.ArticleDatabase.ArticlesImage.ArticlesImg
            articleInfo.Description = datadict("Description")
            articleInfo.Reference = datadict("Reference")
            articleInfo.Family = datadict("Family")
            articleInfo.Manufacturer = datadict("Manufacturer")
            articleInfo.UserDefinedField = datadict("UserDefinedField")
            ' A ".grp" extension, checked case-insensitively, routes the lookup to the set
            ' manager; every other database goes to the article manager.
            If DbaseFullName.ToLower.EndsWith(".grp") Then
                Dim img As Byte() = Nothing
                Dim RowType As QDAPI.Common.RowType
                ' The stored set image blob is fetched only when the row's SetImage flag is "x".
                ' GetRowInfoBlob also returns the row type used to display it.
                If datadict("SetImage") = "x" Then
                    img = estimate.GetRowInfoBlob(TaskId, LineNr, "SetImage", RowType)
                End If
                ' The whole set around the active row is selected before the manager opens.
                SelectEntireSet(wbView.ActiveCell.Row)
                Dim setmngr = clSetManagement.OpenGroupManager(DbasePath, DbaseName, DbaseFullName, estimate.MyAPI)
                ' KeepArrowViewMode is switched to the standard view before ShowRow is called.
                If setmngr.CurrentViewMode = ViewMode.KeepArrowViewMode Then
                    setmngr.StandardView()
                End If
                If img IsNot Nothing Then
                    ' When a stored image exists, the user chooses between showing the stored
                    ' values and the plain database set. Yes is the default answer.
                    If MsgBox(My.Resources.DoYouWantToShowStoredValues,
                               MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                        setmngr.ShowRow(articleInfo, img, RowType, ExactMatch)
                    Else
                        setmngr.ShowRow(articleInfo, Nothing, QDAPI.Common.RowType.Set, ExactMatch)
                    End If
                Else
                    setmngr.ShowRow(articleInfo, Nothing, QDAPI.Common.RowType.Set, ExactMatch)
                End If
                setmngr.BringToFront()
            Else
                Dim articlemngr = clArticleManagement.OpenArticleManager(DbasePath, DbaseName, DbaseFullName, estimate.MyAPI, False)
                ' A manager whose border is Fixed3D is switched to edit mode before the row is
                ' shown.
                If articlemngr.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D Then
                    articlemngr.SetArticlesView(ViewMode.EditMode)
                End If
                articlemngr.ShowRow(articleInfo)
                articlemngr.BringToFront()
            End If
        Catch ex As Exception
            MyError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Records minutes lines Firstline to Firstline+NrLines-1 of a task into a database, one line
    ''' at a time. Parameter row tracks the matching worksheet row and advances on every path except
    ''' Cancel. The Update parameter switches between creating articles and updating existing ones.
    ''' </summary>
    Private Sub DbaseRecordarticles(Update As Boolean, taskindex As String, Firstline As Integer, NrLines As Integer, row As Integer, DatabasePath As Integer, DatabaseSource As String)
        ' Each Object flag holds the latest answer for one dialog kind. Its paired Decision flag
        ' becomes True after Replace All or Replace None, and from then on that dialog is no
        ' longer shown. The remembered answer also applies to every later line.
        Dim OverwriteDecision As Boolean = False
        Dim OverwriteExcelObjectDecision As Boolean = False
        Dim OverwriteExcelObject As Boolean = False
        Dim DeleteExcelObjectDecision As Boolean = False
        Dim DeleteExcelObject As Boolean = False
        Dim RecordExcelObjectDecision As Boolean = False
        Dim RecordExcelObject As Boolean = False
        Dim OverwriteWordObjectDecision As Boolean = False
        Dim OverwriteWordObject As Boolean = False
        Dim DeleteWordObjectDecision As Boolean = False
        Dim DeleteWordObject As Boolean = False
        Dim RecordWordObjectDecision As Boolean = False
        Dim RecordWordObject As Boolean = False

        ' DbaseNotExist passes the replace answer to the dialogs and to RecordArticle, and it
        ' keeps its value from line to line.
        Dim DbaseNotExist As Boolean = False
        ' These two become True after the user answers NoArticle for a missing database or for
        ' wrong references. Later lines with the same problem are then skipped without asking.
        Dim DbaseNotExisted As Boolean = False
        Dim WrongReferencesExisted As Boolean = False


        For Ln As Integer = Firstline To Firstline + NrLines - 1
            Dim RecordResult = estimate.RecordArticleCheck(taskindex, Ln, DatabasePath, DatabaseSource)
            With RecordResult
                ' A line with all five identity fields empty is skipped only when several lines
                ' are processed. A single selected line still goes through the checks.
                If .Description = "" And .Reference = "" And .Manufacturer = "" And .Family = "" And .UserField = "" And NrLines > 1 Then
                    row += 1
                    Continue For
                End If

                If RecordResult.DbaseNotExisting = True AndAlso DbaseNotExisted <> False Then
                    row += 1
                    Continue For
                ElseIf RecordResult.WrongReferences = True AndAlso WrongReferencesExisted <> False Then
                    row += 1
                    Continue For
                ElseIf Update = False AndAlso RecordResult.RecordArticleAllowed = False Then
                    row += 1
                    Continue For
                End If

                If RecordResult.DbaseNotExisting = True Or RecordResult.WrongReferences = True Then
                    ' The fourth argument, False, opens the problem-question variant. The third
                    ' argument tells the form whether this is the last line.
                    Dim FormX As New frmUpdateRowsQuestions(RecordResult, Ln, (Ln = Firstline + NrLines - 1), False)
                    FormX.ShowDialog()
                    Dim ContinueResultX = FormX.ContinueResult
                    FormX.Dispose()
                    ' Cancel stops the whole loop. Skip moves to the next line. NoArticle also
                    ' marks that problem as already answered for the remaining lines.
                    Select Case ContinueResultX
                        Case QDAPI.Estimate.ContinueResult.Cancel
                            Exit For
                        Case QDAPI.Estimate.ContinueResult.Skip
                            row += 1
                            Continue For
                        Case QDAPI.Estimate.ContinueResult.NoArticle
                            If RecordResult.DbaseNotExisting = True Then
                                DbaseNotExisted = True
                            Else
                                WrongReferencesExisted = True
                            End If
                            row += 1
                            Continue For
                    End Select
                End If

                If Update = True Then
                    DbaseNotExist = .AlreadyExists
                    If .AlreadyExists = False Then
                        Dim FormX As New frmUpdateRowsQuestions(RecordResult, Ln, (Ln = Firstline + NrLines - 1), True)
                        FormX.ShowDialog()
                        Dim ContinueResultX = FormX.ContinueResult
                        FormX.Dispose()
                        Select Case ContinueResultX
                            Case QDAPI.Estimate.ContinueResult.Cancel
                                Exit For
                            Case QDAPI.Estimate.ContinueResult.Skip
                                row += 1
                                Continue For
                            Case QDAPI.Estimate.ContinueResult.NoArticle
                                If RecordResult.DbaseNotExisting = True Then
                                    DbaseNotExisted = True
                                Else
                                    WrongReferencesExisted = True
                                End If
                                row += 1
                                Continue For
                        End Select
                    End If
                ' Outside update mode, an existing article triggers the replace dialog unless
                ' Replace All or Replace None was chosen earlier. In that case DbaseNotExist keeps
                ' the earlier answer.
                ElseIf .AlreadyExists = True AndAlso OverwriteDecision = False Then
                    Dim FormX As New frmReplaceArticles(frmReplaceArticles.FormMode.Replace, .Description, .Reference, .Family, .Manufacturer, .UserField, NrLines, DbaseNotExist)
                    FormX.ShowDialog()
                    Select Case FormX.Result
                        Case (frmReplaceArticles.Answer.Replace)
                            DbaseNotExist = True
                        Case (frmReplaceArticles.Answer.NoReplace)
                            DbaseNotExist = False
                        Case (frmReplaceArticles.Answer.ReplaceAll)
                            DbaseNotExist = True
                            OverwriteDecision = True
                        Case (frmReplaceArticles.Answer.ReplaceNone)
                            DbaseNotExist = False
                            OverwriteDecision = True
                    End Select
                    FormX.Dispose()
                End If
                ' The Excel object dialog depends on where the object exists. In both the row and
                ' the article, it asks to overwrite. Only in the row, it asks to record. Only in
                ' the article, it asks to delete. The Word block below follows the same three
                ' cases.
                If .ExcelBlob And .ExcelInArticle Then
                    If OverwriteExcelObjectDecision = False Then
                        Dim FormX As New frmReplaceArticles(frmReplaceArticles.FormMode.OverwriteExcel, .Description, .Reference, .Family, .Manufacturer, .UserField, NrLines, DbaseNotExist)
                        FormX.ShowDialog()
                        Select Case FormX.Result
                            Case (frmReplaceArticles.Answer.Replace)
                                OverwriteExcelObject = True
                            Case (frmReplaceArticles.Answer.NoReplace)
                                OverwriteExcelObject = False
                            Case (frmReplaceArticles.Answer.ReplaceAll)
                                OverwriteExcelObject = True
                                OverwriteExcelObjectDecision = True
                            Case (frmReplaceArticles.Answer.ReplaceNone)
                                OverwriteExcelObject = False
                                OverwriteExcelObjectDecision = True
                        End Select
                        FormX.Dispose()
                    End If
                ElseIf .ExcelBlob = True Then
                    If RecordExcelObjectDecision = False Then
                        Dim FormX As New frmReplaceArticles(frmReplaceArticles.FormMode.RecordExcel, .Description, .Reference, .Family, .Manufacturer, .UserField, NrLines, DbaseNotExist)
                        FormX.ShowDialog()
                        Select Case FormX.Result
                            Case (frmReplaceArticles.Answer.Replace)
                                RecordExcelObject = True
                            Case (frmReplaceArticles.Answer.NoReplace)
                                RecordExcelObject = False
                            Case (frmReplaceArticles.Answer.ReplaceAll)
                                RecordExcelObject = True
                                RecordExcelObjectDecision = True
                            Case (frmReplaceArticles.Answer.ReplaceNone)
                                RecordExcelObject = False
                                RecordExcelObjectDecision = True
                        End Select
                        FormX.Dispose()
                    End If
                ElseIf .ExcelInArticle = True Then
                    If DeleteExcelObjectDecision = False Then
                        Dim FormX As New frmReplaceArticles(frmReplaceArticles.FormMode.DeleteExcel, .Description, .Reference, .Family, .Manufacturer, .UserField, NrLines, DbaseNotExist)
                        FormX.ShowDialog()
                        Select Case FormX.Result
                            Case (frmReplaceArticles.Answer.Replace)
                                DeleteExcelObject = True
                            Case (frmReplaceArticles.Answer.NoReplace)
                                DeleteExcelObject = False
                            Case (frmReplaceArticles.Answer.ReplaceAll)
                                DeleteExcelObject = True
                                DeleteExcelObjectDecision = True
                            Case (frmReplaceArticles.Answer.ReplaceNone)
                                DeleteExcelObject = False
                                DeleteExcelObjectDecision = True
                        End Select
                        FormX.Dispose()
                    End If
                End If
                If .WordBlob And .WordInArticle Then
                    If OverwriteWordObjectDecision = False Then
                        Dim FormX As New frmReplaceArticles(frmReplaceArticles.FormMode.OverwriteWord, .Description, .Reference, .Family, .Manufacturer, .UserField, NrLines, DbaseNotExist)
                        FormX.ShowDialog()
                        Select Case FormX.Result
                            Case (frmReplaceArticles.Answer.Replace)
                                OverwriteWordObject = True
                            Case (frmReplaceArticles.Answer.NoReplace)
                                OverwriteWordObject = False
                            Case (frmReplaceArticles.Answer.ReplaceAll)
                                OverwriteWordObject = True
                                OverwriteWordObjectDecision = True
                            Case (frmReplaceArticles.Answer.ReplaceNone)
                                OverwriteWordObject = False
                                OverwriteWordObjectDecision = True
                        End Select
                        FormX.Dispose()
                    End If
                ElseIf .WordBlob = True Then
                    If RecordWordObjectDecision = False Then
                        Dim FormX As New frmReplaceArticles(frmReplaceArticles.FormMode.RecordWord, .Description, .Reference, .Family, .Manufacturer, .UserField, NrLines, DbaseNotExist)
                        FormX.ShowDialog()
                        Select Case FormX.Result
                            Case (frmReplaceArticles.Answer.Replace)
                                RecordWordObject = True
                            Case (frmReplaceArticles.Answer.NoReplace)
                                RecordWordObject = False
                            Case (frmReplaceArticles.Answer.ReplaceAll)
                                RecordWordObject = True
                                RecordWordObjectDecision = True
                            Case (frmReplaceArticles.Answer.ReplaceNone)
                                RecordWordObject = False
                                RecordWordObjectDecision = True
                        End Select
                        FormX.Dispose()
                    End If
                ElseIf .WordInArticle = True Then
                    If DeleteWordObjectDecision = False Then
                        Dim FormX As New frmReplaceArticles(frmReplaceArticles.FormMode.DeleteWord, .Description, .Reference, .Family, .Manufacturer, .UserField, NrLines, DbaseNotExist)
                        FormX.ShowDialog()
                        Select Case FormX.Result
                            Case (frmReplaceArticles.Answer.Replace)
                                DeleteWordObject = True
                            Case (frmReplaceArticles.Answer.NoReplace)
                                DeleteWordObject = False
                            Case (frmReplaceArticles.Answer.ReplaceAll)
                                DeleteWordObject = True
                                DeleteWordObjectDecision = True
                            Case (frmReplaceArticles.Answer.ReplaceNone)
                                DeleteWordObject = False
                                DeleteWordObjectDecision = True
                        End Select
                        FormX.Dispose()
                    End If
                End If
                ' Not binds tighter than And, and And tighter than Or. Example: the row has an
                ' Excel blob, the article has none, and the user answered Replace to the record
                ' question. The middle term is then True, so the Excel object is included.
                Dim IsExcelObject As Boolean = ((RecordResult.ExcelInArticle And RecordResult.ExcelBlob And OverwriteExcelObject) _
                            Or (Not RecordResult.ExcelInArticle And RecordExcelObject) Or Not RecordResult.ExcelBlob And DeleteExcelObject)

                ' Same three-term rule for the Word object, using the Word flags and answers.
                Dim IsWordObject As Boolean = ((RecordResult.WordInArticle And RecordResult.WordBlob And OverwriteWordObject) _
                            Or (Not RecordResult.WordInArticle And RecordWordObject) Or Not RecordResult.WordBlob And DeleteWordObject)

                ' A line is written when it is new outside update mode, or when it already exists
                ' and DbaseNotExist is True. A new line in update mode is not written.
                If ((Not .AlreadyExists) And (Not Update)) Or (.AlreadyExists And DbaseNotExist = True) Then
                    estimate.RecordArticle(taskindex, Ln, DatabasePath, DatabaseSource, DbaseNotExist, IsExcelObject, IsWordObject, False,
                                           estimate.GetAllArticleFields, Update)
                    ' After recording, the worksheet row is refreshed so it shows the linked
                    ' article.
                    AdaptChangedRow(taskindex, Ln, row)
                End If
                row += 1
            End With
        Next
    End Sub

    ''' <summary>
    ''' Inserts database references for the selected rows. When clipboard-with-database mode is on,
    ''' references found in the estimate itself are applied first, and the rows they fill are listed
    ''' in LinesToSkip. The rest go through DbaseInsertReference, using a database picked from the
    ''' fast-access list. FastAccessPosition is passed on to that picker.
    ''' </summary>
    Friend Sub InsertReference(Optional FastAccessPosition As Integer = 0)
        wbView.SelectAndBringToFront() 'because the click can be done from toolbar or menubar

        Dim LinesToSkip As New List(Of Integer)
        Dim CanContinue As Boolean = True
        frmEstimate.FireUserEvent("On_Before_Insert_Article_Reference")
        If estimate.EditingOptions.GetFlag(FL.UseClipboardAvecDB) Then
            ' The undo transaction starts before InsertReferenceFromEstimate, so the rows it fills
            ' belong to the same undo step as the database inserts.
            clUndo.BeginTransaction(My.Resources.ContextMenu_InsertReferences, GetPositionInfo)
            CanContinue = InsertReferenceFromEstimate(LinesToSkip)
        End If
        Try
            ' The database step runs only while at least one selected row was not filled from the
            ' estimate. For example, with 3 rows selected and 3 skipped, nothing more is done.
            If CanContinue = True AndAlso LinesToSkip.Count < wbView.RangeSelection.RowCount Then
                Dim ApplicationSettingsDb = estimate.MyAPI.CommonSettings
                Dim allDatabaseFast = frmEstimate.FastOpenDbases
                ' User favorite databases are merged into the fast-open list when any exist.
                If ApplicationSettingsDb.UserFavoriteDatabases.Count > 0 Then
                    allDatabaseFast = FavoritesUtility.GetMixedPreferentialList(allDatabaseFast, ApplicationSettingsDb.UserFavoriteDatabases)
                End If
                If allDatabaseFast.Count = 0 Then
                    MsgBox(String.Format(My.Resources.InOptionsFlagForPrefDbasesMustBeSet, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                Else
                    Dim DbSearch As frmFastAccess = Nothing
                    Try
                        DbSearch = New frmFastAccess(estimate.MyAPI, allDatabaseFast, FastAccessPosition)
                        ' The picker is shown only when there are two or more databases. With one
                        ' database, its SelectedDatabaseInfo is used without showing the form.
                        If allDatabaseFast.Count > 1 AndAlso DbSearch.ShowDialog() <> DialogResult.OK Then
                            If estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.UseClipboardAvecDB) Then
                                ' Closing the picker without OK commits whatever the estimate pass
                                ' already changed. Return then leaves the method: Finally still
                                ' disposes the picker, but the after-event and the recompute are
                                ' not reached.
                                clUndo.CommitTransaction()
                            End If
                            Return
                        End If
                        DbaseInsertReference(estimate.GetAllArticleFields(), DbSearch.SelectedDatabaseInfo, LinesToSkip, False)
                    Catch ex As Exception
                        MyError(ex)
                    Finally
                        If DbSearch IsNot Nothing Then
                            DbSearch.Dispose()
                        End If
                    End Try
                End If
            End If
            If estimate.EditingOptions.GetFlag(FL.UseClipboardAvecDB) Then
                clUndo.CommitTransaction()
            End If
            frmEstimate.FireUserEvent("On_After_Insert_Article_Reference")
        Catch ex As Exception
            ' Errors thrown outside the inner handler roll back the whole undo transaction before
            ' they are reported.
            If estimate.EditingOptions.GetFlag(FL.UseClipboardAvecDB) Then
                clUndo.RollBackTransaction()
            End If
            MyError(ex)
        End Try
        ' Recomputation runs after both success and handled errors.
        frmEstimate.ComputeAllIfNeeded()
    End Sub
    ''' <summary>
    ''' Same flow as InsertReference, except that no database is picked. DbaseInsertReference
    ''' receives Nothing and must resolve each reference through the estimate's prefix list, so an
    ''' empty prefix list only shows a warning.
    ''' </summary>
    Friend Sub InsertReferenceUsingPrefix()
        wbView.SelectAndBringToFront() 'because the click can be done from toolbar or menubar

        Dim LinesToSkip As New List(Of Integer)
        Dim CanContinue As Boolean = True
        frmEstimate.FireUserEvent("On_Before_Insert_Article_Reference")
        If estimate.EditingOptions.GetFlag(FL.UseClipboardAvecDB) Then
            clUndo.BeginTransaction(My.Resources.ContextMenu_InsertReferences, GetPositionInfo)
            CanContinue = InsertReferenceFromEstimate(LinesToSkip)
        End If
        Try
            If CanContinue = True AndAlso LinesToSkip.Count < wbView.RangeSelection.RowCount Then
                If estimate.GetPrefixList.Count = 0 Then
                    MsgBox(String.Format(My.Resources.CtrlWIsNotActived, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                Else
                    DbaseInsertReference(estimate.GetAllArticleFields(), Nothing, LinesToSkip, False)
                End If
            End If
            If estimate.EditingOptions.GetFlag(FL.UseClipboardAvecDB) Then
                clUndo.CommitTransaction()
            End If
            frmEstimate.FireUserEvent("On_After_Insert_Article_Reference")
        Catch ex As Exception
            If estimate.EditingOptions.GetFlag(FL.UseClipboardAvecDB) Then
                clUndo.RollBackTransaction()
            End If
            MyError(ex)
        End Try
    End Sub

End Class
End Namespace
