' Lets the user keep Word templates as blobs in the estimate's SQLite Environ table (rows whose ID
' starts with TechDoc_ for the current progress statement), edit them in Word, and produce
' documents from them. RefreshList reads those rows into ListView1, and the button handlers add,
' delete, edit or render the selected rows. Editing is a round trip: btnEditTemplate_Click writes
' the blob to a temp file, records its ID in EditingID and opens it in Word with the tag TechDoc.
' The ReImportFromWord command then strips the file's merge data source and writes the file back
' over that row. Output options live in the shared Settings object, which the checkboxes update at
' once and FormClosing saves.
Imports System.IO
Imports Microsoft.Office.Interop
Imports System.Data.SQLite
Imports QDAPI
Imports QDAPI.Common
Imports MelneRia

Namespace Quick_Devis.NET
Partial Public Class frmTechnicalDocuments

    ''' <summary>
    ''' The estimate whose connection, progress statement and user profile every query and
    ''' permission check in this form uses.
    ''' </summary>
    Dim estimate As Estimate
    Dim clGemBox As GemBoxProcess
    ''' <summary>
    ''' ID of the row last opened by btnEditTemplate_Click. ReImportFromWord_Executed writes the
    ''' returned file back to this row, so it must be set before Word sends the command.
    ''' </summary>
    Private EditingID As String = ""

    ''' <summary>
    ''' Word objects shared by RemoveDataSourceConnection and ReleaseComObjectsWord. They are
    ''' released before and after each use, so no Word instance is kept between calls.
    ''' </summary>
    Dim WordApp As Word.Application
    Dim WordDoc As Word.Document
    Dim Settings As QDVSettingsMain

    Private Sub RefreshList()
        Try
            ListView1.Items.Clear()
            ' Only rows with the TechDoc_ prefix for the current progress statement are listed.
            ' Ordering by RowID keeps insertion order, so the last item is the most recently added
            ' template.
            Dim cmd As New SQLiteCommand("Select ID, FileName from Environ Where ProgressStatementItBelongs = @ProgressStatementItBelongs AND ID Like 'TechDoc_%' ORDER BY RowID", estimate.EstimateConnection)
            QDAPI.Common.AddParameter2Cmd(cmd, "@ProgressStatementItBelongs", DbType.Int16, 2, estimate.ProgressStatement)
            Dim da As New SQLiteDataAdapter(cmd)
            Dim dt As New DataTable
            da.Fill(dt)

            For Each dr As DataRow In dt.Rows
                Dim newitem As New ListViewItem
                ' The item text is the stored file name and subitem 1 is the row ID. Every other
                ' handler reads the ID back from SubItems(1).
                newitem.Text = dr("FileName")
                newitem.SubItems.Add(dr("ID"))
                newitem.ImageIndex = 0

                ' Checks the row that frmEstimate currently holds as its technical document.
                If dr("ID") = frmEstimate.CurrentTechnicalDocumentID Then
                    newitem.Checked = True
                    newitem.ImageIndex = 0
                End If
                ListView1.Items.Add(newitem)
            Next

            ' Selects and focuses the last row, so a template just added by btnNew_Click ends up
            ' highlighted.
            If ListView1.Items.Count > 0 Then
                ListView1.Items(ListView1.Items.Count - 1).Selected = True
                ListView1.Items(ListView1.Items.Count - 1).Focused = True
                ListView1.Focus()
            End If

        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    Private Sub EnableDisableButtons()

        ' The Case 1 and Case Else branches set the same states. Remove and Edit follow the
        ' profile's TechDocEditing right. Create needs a selection and at least one ticked output
        ' format.
        Select Case ListView1.SelectedItems.Count
            Case 0
                btnRemove.Enabled = False
                btnEditTemplate.Enabled = False
                btnCreateFromTemplate.Enabled = False
            Case 1
                btnRemove.Enabled = estimate.UserProfile.TechDocEditing
                btnEditTemplate.Enabled = estimate.UserProfile.TechDocEditing
                btnCreateFromTemplate.Enabled = chkCreatePDF.Checked Or chkCreateWord.Checked Or chkCreateXPS.Checked
            Case Else
                btnRemove.Enabled = estimate.UserProfile.TechDocEditing
                btnEditTemplate.Enabled = estimate.UserProfile.TechDocEditing
                btnCreateFromTemplate.Enabled = chkCreatePDF.Checked Or chkCreateWord.Checked Or chkCreateXPS.Checked
        End Select
        ' Gates RenderThruWord on the Enabled state of the output checkboxes, not on whether they
        ' are ticked. Version 11 looks only at the Word box, version 12 at Word or XPS, and later
        ' versions always allow it. Versions below 11 match no case, so the box keeps whatever
        ' state it had.
        Select Case MainForm.WordVersion
            Case 11
                If chkCreateWord.Enabled Then
                    RenderThruWord.Enabled = True
                Else
                    RenderThruWord.Enabled = False
                    RenderThruWord.Checked = False
                End If
            Case 12
                If chkCreateWord.Enabled Or chkCreateXPS.Enabled Then
                    RenderThruWord.Enabled = True
                Else
                    RenderThruWord.Enabled = False
                    RenderThruWord.Checked = False
                End If
            Case Is > 12
                RenderThruWord.Enabled = True
        End Select

    End Sub

    Private Sub frmTechnicalDocuments_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        MainForm.QDV_activated()
    End Sub

    Private Sub frmTechnicalDocuments_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Removes the subscription added in New, so a closed form no longer receives re-import
        ' commands.
        RemoveHandler Elegant.Ui.ApplicationCommands.ReImportFromWord.Executed, AddressOf ReImportFromWord_Executed
        ' Saves the output options, which the checkbox handlers have already written into
        ' Settings.
        frmEstimate.MyAPI.SaveQDVSettings(True)
    End Sub

    Private Sub frmTechnicalDocuments_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Setting Checked raises each CheckedChanged handler. Each one writes the same value back
        ' into Settings and re-runs EnableDisableButtons before the list is loaded.
        chkCreatePDF.Checked = Settings.CreatePDF
        chkCreateWord.Checked = Settings.CreateWord
        chkCreateXPS.Checked = Settings.CreateXPS
        RenderThruWord.Checked = Settings.RenderThruWord
        RefreshList()
        EnableDisableButtons()
    End Sub

    Public Sub New(ByVal frmEstimate As frmEstimate)

        ' This call is required by the designer.
        Me.frmEstimate = frmEstimate
        ' Fields are taken from the owning estimate form before InitializeComponent, so they are
        ' ready when designer-created controls raise events.
        estimate = frmEstimate.MatchingEstimate
        Settings = frmEstimate.MyAPI.MainSettings
        clGemBox = frmEstimate.clGemBox
        InitializeComponent()
        ' Paired with the RemoveHandler in FormClosing. Without that call, this handler would stay
        ' attached after the form closes.
        AddHandler Elegant.Ui.ApplicationCommands.ReImportFromWord.Executed, AddressOf ReImportFromWord_Executed

        ' Adding templates is allowed only when the user profile grants TechDocEditing.
        btnNew.Enabled = estimate.UserProfile.TechDocEditing
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub ReImportFromWord_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Try
            Dim actionparameter As String
            ' Argument 0 is the path of the file Word edited, and Argument 1 is the tag given to
            ' MainForm.EditFileInWord. Only the TechDoc tag from btnEditTemplate_Click is handled
            ' here.
            actionparameter = e.Argument(0)
            If e.Argument(1) <> "TechDoc" Then
                GoTo lbl_Exit
            End If

            ' The merge data source is removed before the bytes are read, so the stored template
            ' does not keep a link to the temporary merge file.
            RemoveDataSourceConnection(actionparameter)
            Dim Bites() As Byte = estimate.MyAPI.MyBlobManager.FileToByteArray(actionparameter)
            ' Overwrites only the blob of the row in EditingID. The file name and ID stay the
            ' same.
            Dim cmd As New SQLiteCommand("Update Environ Set BinaryData = @BinaryData Where ProgressStatementItBelongs = @ProgressStatementItBelongs AND ID = @ID", estimate.EstimateConnection)
            QDAPI.Common.AddParameter2Cmd(cmd, "@ID", DbType.String, 40, EditingID)
            QDAPI.Common.AddParameter2Cmd(cmd, "@ProgressStatementItBelongs", DbType.Int16, 2, estimate.ProgressStatement)
            QDAPI.Common.AddParameter2Cmd(cmd, "@BinaryData", DbType.Object, 8, Bites)
            cmd.ExecuteNonQuery()
            ' Sets estimate.mustrecord after the database change, as every other writer in this
            ' form does.
            estimate.mustrecord = True
lbl_Exit:
        Catch Ex As Exception
            MyError(Ex, True)
        End Try
    End Sub

    Private Sub RemoveDataSourceConnection(FileName As String)
        ' Frees any Word instance left from an earlier call before a new one is started.
        ReleaseComObjectsWord()
        ' Below Word 11 the file is left untouched and no Word instance is created.
        If MainForm.WordVersion < 11 Then Exit Sub
        WordApp = New Word.ApplicationClass
        WordApp.Caption = "[Called by QDV]"
        WordApp.Visible = False

        ' Word calls run under en-US culture. The Finally block restores the caller's culture even
        ' when Open or SaveAs throws.
        Dim tmpCurrentCulture = System.Threading.Thread.CurrentThread.CurrentCulture
        If FileName <> "" Then
            System.Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            Try
                WordDoc = WordApp.Documents.Open(FileName)
                ' Switching the main document type to wdNotAMergeDocument detaches the mail-merge
                ' data source, and the document is then saved over the same path.
                WordDoc.MailMerge.MainDocumentType = Word.WdMailMergeMainDocType.wdFormLetters
                ' Seems to generate a runtime exception in winword.exe when the previous call is not made
                WordDoc.MailMerge.MainDocumentType = Word.WdMailMergeMainDocType.wdNotAMergeDocument

                ' Word 11 always saves as macro-enabled XML. Later versions keep the macro-enabled
                ' format only for .docm files and save everything else as plain .docx XML.
                If MainForm.WordVersion = 11 Then
                    WordDoc.SaveAs(FileName, Word.WdSaveFormat.wdFormatXMLDocumentMacroEnabled)
                Else
                    If Path.GetExtension(FileName).ToLower = ".docm" Then
                        WordDoc.SaveAs(FileName, Word.WdSaveFormat.wdFormatXMLDocumentMacroEnabled)
                    Else
                        WordDoc.SaveAs(FileName, Word.WdSaveFormat.wdFormatXMLDocument)
                    End If
                End If

            Catch ex As Exception
                ' A failure is only reported. The caller still reads and stores the file as it
                ' stands on disk.
                MsgBox("Cannot remove database source connection!" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Warning")
            Finally
                ReleaseComObjectsWord()
                System.Threading.Thread.CurrentThread.CurrentCulture = tmpCurrentCulture
            End Try
        Else
            ReleaseComObjectsWord()
        End If
    End Sub
    ''' <summary>
    ''' Closes the document without saving and quits Word. Errors from Close and Quit are ignored,
    ''' because the objects may already be gone, and the COM references are still released.
    ''' GC.Collect runs only when the application object was released.
    ''' </summary>
    Private Sub ReleaseComObjectsWord()
        If WordDoc IsNot Nothing Then
            Try
                WordDoc.Close(False)
            Catch ex As Exception
            End Try
            System.Runtime.InteropServices.Marshal.FinalReleaseComObject(WordDoc)
            WordDoc = Nothing
        End If
        If WordApp IsNot Nothing Then
            Try
                WordApp.Quit()
            Catch ex As Exception
            End Try
            System.Runtime.InteropServices.Marshal.FinalReleaseComObject(WordApp)
            WordApp = Nothing
            GC.Collect()
        End If
    End Sub

    Private Sub btnNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNew.Click
        Try
            Dim FileSelectionDialog As New System.Windows.Forms.OpenFileDialog
            ' The filter comes from FILEDIALOG_WORD_FILTER_MACRO, and CheckFileExists makes the
            ' dialog accept only existing files.
            FileSelectionDialog.Title = My.Resources.Resources.TechnicalDocument_Dlg_Title
            FileSelectionDialog.Filter = My.Resources.Resources.FILEDIALOG_WORD_FILTER_MACRO

            If Settings.DirEstimates <> "" Then FileSelectionDialog.InitialDirectory = Settings.DirEstimates
            FileSelectionDialog.CheckFileExists = True
            FileSelectionDialog.ShowDialog()
            ' A cancelled dialog leaves FileName empty, so nothing is stored.
            If FileSelectionDialog.FileName = "" Then Exit Sub
            If File.Exists(FileSelectionDialog.FileName) Then
                Dim Bites() As Byte = estimate.MyAPI.MyBlobManager.FileToByteArray(FileSelectionDialog.FileName)
                ' Each template gets a new GUID prefixed with TechDoc_. That prefix is what
                ' RefreshList filters on.
                Dim ID As String = System.Guid.NewGuid().ToString
                Dim IDAsString = "TechDoc_" & ID.ToString
                Dim FileName As String = Path.GetFileName(FileSelectionDialog.FileName)

                ' Compares the file name, not the path, with the listed names. A second template
                ' with the same name triggers a beep and is not stored.
                For i = 0 To ListView1.Items.Count - 1
                    If FileName = ListView1.Items(i).SubItems(0).Text Then
                        Beep()
                        Exit Sub
                    End If
                Next
                Dim cmd As New SQLiteCommand("Insert into Environ (ID, FileName, ProgressStatementItBelongs, BinaryData) Values(@ID, @FileName, @ProgressStatementItBelongs, @BinaryData)", estimate.EstimateConnection)
                QDAPI.Common.AddParameter2Cmd(cmd, "@ID", DbType.String, 40, IDAsString)
                QDAPI.Common.AddParameter2Cmd(cmd, "@FileName", DbType.String, 80, FileName)
                QDAPI.Common.AddParameter2Cmd(cmd, "@ProgressStatementItBelongs", DbType.Int16, 2, estimate.ProgressStatement)
                QDAPI.Common.AddParameter2Cmd(cmd, "@BinaryData", DbType.Object, 8, Bites)
                cmd.ExecuteNonQuery()
                estimate.mustrecord = True
                RefreshList()
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    Private Sub btnRemove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRemove.Click
        Try
            ' Each selected template is confirmed on its own. The default button is Cancel, so
            ' pressing Enter keeps the template.
            For Each curitem As ListViewItem In ListView1.SelectedItems
                Dim curname As String = curitem.SubItems(0).Text
                If MsgBox(My.Resources.Resources.WantToRemoveTemplate & " " & curname & "?", MsgBoxStyle.OkCancel + MsgBoxStyle.DefaultButton2, My.Resources.Resources.RemoveTemplateQuestion, MsgBoxResult.Ok) <> MsgBoxResult.Ok Then Continue For
                Dim curid As String = curitem.SubItems(1).Text
                ' Turns the ID into a LIKE pattern. For example, TechDoc_1234 becomes %1234, which
                ' matches any ID ending in that GUID within the current progress statement.
                Dim curidAsString = curid.Replace("TechDoc_", "%")
                Dim cmd As New SQLiteCommand("Delete From Environ Where ID Like @ID AND ProgressStatementItBelongs = @ProgressStatementItBelongs", estimate.EstimateConnection)
                QDAPI.Common.AddParameter2Cmd(cmd, "@ID", DbType.String, 40, curidAsString)
                QDAPI.Common.AddParameter2Cmd(cmd, "@ProgressStatementItBelongs", DbType.Int16, 2, estimate.ProgressStatement)
                cmd.ExecuteNonQuery()
                ' The list is reloaded and the buttons re-evaluated after each delete.
                RefreshList()
                EnableDisableButtons()
                ' If the deleted row was the estimate's current technical document, that reference
                ' is cleared.
                If frmEstimate.CurrentTechnicalDocumentID = curid Then
                    frmEstimate.CurrentTechnicalDocumentID = ""
                End If
                estimate.mustrecord = True
            Next
            ' If anything is still selected after the loop, selection and focus move to the last
            ' row.
            If ListView1.SelectedItems.Count > 0 Then
                ListView1.Items(ListView1.Items.Count - 1).Selected = True
                ListView1.Items(ListView1.Items.Count - 1).Focused = True
                ListView1.Focus()
            End If

        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    Private Sub btrnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btrnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Writes a template blob to &lt;temp subdir QDVTempFilesMain&gt;\&lt;stored file name&gt; and
    ''' returns that path. It returns an empty string when the ID does not match exactly one row or
    ''' an older copy cannot be deleted. Callers treat an empty string as skip.
    ''' </summary>
    Private Function StoreSelectedTemplate(ByVal DocumentID As String) As String
        Dim cmd As New SQLiteCommand("Select BinaryData,Filename from Environ Where ProgressStatementItBelongs = @ProgressStatementItBelongs AND ID = @ID", estimate.EstimateConnection)
        QDAPI.Common.AddParameter2Cmd(cmd, "@ProgressStatementItBelongs", DbType.Int16, 2, estimate.ProgressStatement)
        QDAPI.Common.AddParameter2Cmd(cmd, "@ID", DbType.String, 40, DocumentID)
        Dim da As New SQLiteDataAdapter(cmd)
        Dim dt As New DataTable
        da.Fill(dt)

        If dt.Rows.Count = 1 Then
            Dim TemplateNameTempFolder As String
            Dim BlobContent() As Byte = dt.Rows(0)("BinaryData")
            Dim TemplateName As String = dt.Rows(0)("FileName")
            Dim UserTempFolder = LorsaTro.Common.CommonUtility.AlternateTempPathWithSubDir("QDVTempFilesMain")
            TemplateNameTempFolder = UserTempFolder & "\" & TemplateName
            ' Deletes any earlier copy first, so a stale file from a previous edit or run is never
            ' reused. Deletion fails when Word still has the file open.
            If File.Exists(TemplateNameTempFolder) Then
                Try
                    File.Delete(TemplateNameTempFolder)
                Catch ex As Exception
                    MsgBox("Make sure that the file '" & TemplateNameTempFolder & "' is not currently in use!" & vbNewLine & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning)
                    Return ""
                End Try
            End If
            estimate.MyAPI.MyBlobManager.ByteArrayToFile(BlobContent, TemplateNameTempFolder)
            Return TemplateNameTempFolder
        Else
            Return ""
        End If
    End Function

    Private Sub btnEditTemplate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEditTemplate.Click
        ' Editing works on exactly one selected template, even though the button is also enabled
        ' for several.
        If ListView1.SelectedItems.Count = 1 Then
            Dim DocumentID As String = ListView1.SelectedItems(0).SubItems(1).Text
            Dim TemplateName As String = StoreSelectedTemplate(DocumentID)

            If TemplateName <> "" Then
                ' Builds the merge source file passed to Word with the template, so the merge
                ' fields can be resolved while editing.
                Dim strAuxW As String = Utility.PrepareMergingSourceFile(estimate.MyAPI, estimate, Nothing, False, "", 0, False, False, Nothing)
                ' EditingID is set just before Word opens, so ReImportFromWord_Executed knows
                ' which row to update.
                EditingID = DocumentID
                MainForm.EditFileInWord(TemplateName, "TechDoc", strAuxW, False, "")
            End If
        End If
    End Sub

    Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ListView1.SelectedIndexChanged
        EnableDisableButtons()
    End Sub

    ''' <summary>
    ''' Production runs only when FireUserEvent returns False. A cancelled start also skips the end
    ''' event, but once the Try is entered, the end event fires even after an error, because errors
    ''' are caught.
    ''' </summary>
    Private Sub btnCreateFromTemplate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCreateFromTemplate.Click

        If frmEstimate.FireUserEvent("On_Start_Produce_Word_Document") Then Exit Sub
        Try
            ' GemBox is initialized once per click, before any template in the selection is
            ' rendered.
            clGemBox.InitializeGemBox(frmEstimate)

            For Each curitem As ListViewItem In ListView1.SelectedItems
                Dim curid As String = curitem.SubItems(1).Text
                Dim TemplateName As String = StoreSelectedTemplate(curid)
                If TemplateName = "" Then Continue For
                Me.Cursor = Cursors.WaitCursor
                ' The result path has no extension yet. For <temp>\Offer.docx it is
                ' <temp>\Resulting_Offer, and the extension is added further down to match the
                ' chosen output.
                Dim resfile As String = Path.GetDirectoryName(TemplateName) & "\Resulting_" & Path.GetFileNameWithoutExtension(TemplateName)
                Dim hastoc As Boolean = False
                Dim pwd As String = ""
                ' A non-empty return value is treated as a message to show. The loop still goes on
                ' to look for the result file.
                Dim GeneredFileToOpen As String = clGemBox.CreateGemBoxDocument(estimate.MyAPI, TemplateName, resfile, hastoc, Settings.RenderThruWord, pwd, GemBoxProcess.OutputFormat.None)

                If GeneredFileToOpen <> "" Then
                    Me.Cursor = Cursors.Default
                    MsgBox(GeneredFileToOpen, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, MsgBoxResult.Ok)
                    Me.Cursor = Cursors.WaitCursor
                End If

                ' hastoc starts False here and becomes True only through CreateGemBoxDocument.
                ' When it stays False, the result is neither opened nor converted.
                If hastoc Then

                    Dim mystr = resfile
                    Dim FromLoading As Boolean = False

                    ' XPS wins over PDF, and both apply only when rendering is not done through
                    ' Word. Otherwise the result keeps the template's kind. For example,
                    ' Offer.docm with RenderThruWord gives Resulting_Offer.docm and sets
                    ' FromLoading.
                    If Settings.CreateXPS And Not Settings.RenderThruWord Then
                        resfile += ".xps"
                    ElseIf Settings.CreatePDF And Not Settings.RenderThruWord Then
                        resfile += ".pdf"
                    Else
                        If Path.GetExtension(TemplateName).ToLower = ".docx" Then
                            resfile += ".docx"
                        Else
                            resfile += ".docm"
                            FromLoading = True
                        End If
                    End If

                    If File.Exists(resfile) Then
                        ' And binds tighter than Or, so Word is used when RenderThruWord is set,
                        ' or when a macro name came back and the result is a .docm.
                        If Settings.RenderThruWord Or pwd <> "" And FromLoading Then
                            Dim HasTechError As Boolean = False
                            Dim WordAppT As Word.Application = Nothing
                            Dim WordDocT As Word.Document = Nothing

                            Try
                                WordAppT = New Word.ApplicationClass()
                                WordAppT.Visible = False

                                WordDocT = WordAppT.Documents.Open(resfile)
                                ' resfile is replaced with the path Word reports, so later
                                ' messages and the fallback Process.Start use it.
                                resfile = WordDocT.FullName
                                ' Word stays visible only when the Word output is wanted.
                                ' Otherwise the document is processed in the background.
                                If Settings.CreateWord Then
                                    WordAppT.Visible = True
                                Else
                                    WordAppT.Visible = False
                                End If

                                Dim myTOC As Word.TableOfContents
                                ' Every table of contents is updated in Word, which is why this
                                ' path exists for documents with a TOC.
                                For Each myTOC In WordDocT.TablesOfContents
                                    myTOC.Update()
                                Next

                                If pwd <> "" Then
                                    'Call macro to filter with the passed tag!
                                    WordAppT.Run(pwd)
                                End If

                                ' The fixed-format export goes to the extension-less base path
                                ' plus .xps or .pdf, alongside the opened file. Without either
                                ' format, Word is brought to the front.
                                If Settings.CreateXPS Then
                                    WordDocT.ExportAsFixedFormat(mystr + ".xps", Word.WdExportFormat.wdExportFormatXPS, True)

                                ElseIf Settings.CreatePDF Then
                                    WordDocT.ExportAsFixedFormat(mystr + ".pdf", Word.WdExportFormat.wdExportFormatPDF, True)
                                Else
                                    WordAppT.Activate()
                                End If

                            Catch ex As Exception
                                HasTechError = True
                                Me.Cursor = Cursors.Default
                                MsgBox(ex.Message & vbNewLine & resfile, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "")
                                Me.Cursor = Cursors.WaitCursor
                            End Try
                            ' The grouping is (Word created And error) Or Word output not wanted.
                            ' Each release step has its own Try, so one failure does not skip the
                            ' others.
                            If WordAppT IsNot Nothing And HasTechError Or Not Settings.CreateWord Then
                                Try
                                    WordDocT.Close(False)
                                Catch ex As Exception
                                End Try

                                Try
                                    WordAppT.Quit(False)
                                Catch ex As Exception
                                End Try

                                Try
                                    If WordDocT IsNot Nothing Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(WordDocT)
                                Catch ex As Exception
                                End Try

                                Try
                                    System.Runtime.InteropServices.Marshal.FinalReleaseComObject(WordAppT)
                                Catch ex As Exception
                                End Try

                                WordAppT = Nothing
                                GC.Collect()
                            End If
                            ' After a Word error, the user is told about the TOC and the result is
                            ' opened with its default application.
                            If HasTechError Then
                                Me.Cursor = Cursors.Default
                                MsgBox(My.Resources.Resources.DocHasTOC, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, My.Resources.Resources.UDTTocQuestion)
                                Me.Cursor = Cursors.WaitCursor
                                ' For last resort!
                                Process.Start(resfile)
                            End If
                        Else
                            ' When Word is not used, the generated file is opened with the shell's
                            ' default application.
                            Process.Start(resfile)
                        End If
                    Else
                        ' Reports that the expected result file with the chosen extension was not
                        ' found.
                        Me.Cursor = Cursors.Default
                        MsgBox(My.Resources.Resources.TargetFlWasntCreated, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Warning, MsgBoxResult.Ok)
                    End If
                End If
                Me.Cursor = Cursors.Default
            Next
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MyError(ex, True)
        End Try

        ' The end event fires whether or not any template produced output.
        frmEstimate.FireUserEvent("On_End_Produce_Word_Document")

    End Sub

    Private Sub chkCreateXPS_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkCreateXPS.CheckedChanged
        ' The checkbox handlers write straight into the shared Settings, which FormClosing saves.
        ' The format boxes also re-check whether Create can be enabled.
        Settings.CreateXPS = chkCreateXPS.Checked
        EnableDisableButtons()
    End Sub

    Private Sub chkCreatePDF_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkCreatePDF.CheckedChanged
        Settings.CreatePDF = chkCreatePDF.Checked
        EnableDisableButtons()
    End Sub

    Private Sub chkCreateWord_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkCreateWord.CheckedChanged
        Settings.CreateWord = chkCreateWord.Checked
        EnableDisableButtons()
    End Sub

    Private Sub RenderThruWord_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RenderThruWord.CheckedChanged
        ' Only the setting changes here. This option does not affect which buttons are enabled.
        Settings.RenderThruWord = RenderThruWord.Checked
    End Sub

    Private Sub TabDisplay_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        ' F1 opens the help topic Build_Main_Document, and the event is marked handled so it does
        ' not reach parent controls.
        clHelp.GetHelp(Me, "Build_Main_Document", "")
        hlpevent.Handled = True
    End Sub
End Class
End Namespace
