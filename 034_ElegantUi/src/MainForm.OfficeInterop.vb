Imports System.Threading
Imports LorsaTro.Common
Imports QDAPI
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports SpreadsheetGear
Imports QuarterCalendarGUI

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements QDV.IProgressStatus, QDAPI.ImacrosMDIMenus, QDAPI.IGuiInterface, LorsaTro.Common.IMyWWMainform

    Public Sub QDV_activated() Implements QDAPI.ImacrosMDIMenus.QDV_activated
        ' Static flag shared by all calls: blocks re-entry while a message box or Word activation
        ' below raises activation again; the Finally block always clears it.
        Static Entred As Boolean = False : If Entred Then Exit Sub
        Try
            Entred = True
            If Not _SlaveAPP Is Nothing Then
                'if a slave app is launched by macros launch from the base excel, focus on this slave app window
                Try
                    ' Fails when the slave process has already exited; that is ignored and no file
                    ' check runs on this activation.
                    AppActivate(_SlaveAPP.Id)
                Catch
                End Try
                Entred = False : Exit Sub
            End If
            If xlsWb IsNot Nothing Then
                ' Excel changes are re-imported only in the Catch block, which is reached when a
                ' call on the workbook or document throws, for instance once the user has closed
                ' it in Office.
                If xlsWb.FullName = ExcelFileInUse And ExcelFileInUse <> "" Then
                    If xlsWb.Worksheets.Count > 0 Then
                        'if the file is still open let the user close it
                        QDAPI.Common.MsgBox(String.Format(My.Resources.CloseExcelFilePlease, ExcelFileInUse), vbExclamation, My.Resources.CloseExcelWbk)
                    End If
                Else
                    'else flush the selected file name to start again next time the user reached "EditFileInExcel" code
                    xlsWb = Nothing
                End If
            End If
            If WordDoc IsNot Nothing Then
                Dim ts As String
                If WordDoc.FullName = WordFileInUse And WordFileInUse <> "" Then
                    'if the file is still open, let the user close it
                    'set a temp file name because the linked Word document cannot be deleted as it is monitored and so still in use by Word
                    ts = MyAPI.GetQdvTempFileName("doc", "QDVtemp_", True)
                    If WordVersion > 11 Then
                        If System.IO.Path.GetExtension(WordFileInUse).ToLower = ".docm" Then
                            'save as and link at the same time to the document monitored by Word, change name so Word don't keep this file in use. it won't be deleted.
                            WordDoc.SaveAs(WordFileInUse, 13) 'wdFormatXMLDocumentMacroEnabled
                        Else
                            'save as and link at the same time to the document monitored by Word, change name so Word don't keep this file in use. it won't be deleted.
                            'Using the deprecated api to save as docx in order to avoid compatibility mode
                            WordDoc.SaveAs(WordFileInUse, 12) 'wdFormatXMLDocument
                        End If
                    Else
                        'save as and link at the same time to the document monitored by Word, change name so Word don't keep this file in use. it won't be deleted.
                        WordDoc.SaveAs(WordFileInUse, 13) 'wdFormatXMLDocumentMacroEnabled
                    End If
                    Dim NoSave As Boolean = False
                    ' While Word is still running, WordDoc is kept and Word is brought forward, so
                    ' the check runs again on the next activation.
                    If Not System.IO.File.Exists(WordFileInUse) Then
                        QDAPI.Common.MsgBox(My.Resources.FileBeingEditedNotAvailable & vbCrLf & My.Resources.PleaseSaveUnderWord, vbExclamation, "")
                        'flush the selected file name to start again next time the user reached "EditFileInWord" code
                        If Not WordApp Is Nothing Then
                            'make sure to show only one word window
                            CommonUtility.waittick(250)
                            WordApp.Activate()
                            CommonUtility.waittick(250)
                            WordApp.Activate()
                            ' Exits without re-import; the Finally block still clears the re-entry
                            ' flag.
                            Exit Sub
                        Else
                            NoSave = True
                        End If
                    End If
                    Dim wf As New System.IO.FileInfo(WordFileInUse)
                    ' An empty file is treated like a missing one: nothing is re-imported.
                    If wf.Length < 1 Then
                        'file in use is empty
                        QDAPI.Common.MsgBox(My.Resources.FileHasZeroBytes & vbCrLf & My.Resources.PleaseSaveUnderWord, vbExclamation, "")
                        'flush the selected file name to start again next time the user reached "EditFileInWord" code
                        If Not WordApp Is Nothing Then
                            'make sure to show only one word window
                            CommonUtility.waittick(250)
                            WordApp.Activate()
                            CommonUtility.waittick(250)
                            WordApp.Activate()
                            Exit Sub
                        Else
                            NoSave = True
                        End If
                    End If
                    If Not WordDoc Is Nothing Then
                        ' Closed without saving because SaveAs above has already written the file;
                        ' this releases it for re-import and deletion.
                        WordDoc.Close(False)
                        CommonUtility.waittick(200)
                    End If
                    ' Cleared before re-import so a later activation does not process the same
                    ' document again.
                    WordDoc = Nothing
                    If NoSave = False Then
                        'autosave in lorsatro.xlsm talbe ForeignDocs
                        If LastWriteTimeWord < wf.LastWriteTime Then
                            ApplicationCommands.ReImportFromWord.Execute(Nothing, {WordFileInUse, WordUsage, ColumnID})
                        End If
                        'delete the file monitored by Word to be sur that it is not again in use by Word
                        If System.IO.File.Exists(WordFileInUse) Then
                            Try
                                ' A failed delete is ignored; the file may remain on disk.
                                System.IO.File.Delete(WordFileInUse)
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                Else
                    'else flush the selected file name to start again next time the user reached "EditFileInWord" code
                    WordDoc = Nothing
                End If
            End If
        Catch ex As Exception
            ' Reached when a call on xlsWb or WordDoc threw; the edited files are re-imported only
            ' if written after they were handed to Office, then deleted.
            If xlsWb IsNot Nothing Then
                xlsWb = Nothing
                Dim f As New System.IO.FileInfo(ExcelFileInUse)
                If LastWriteTimeExcel < f.LastWriteTime Then
                    ApplicationCommands.ReImportFromExcel.Execute(ButtonEditUnderExcel, ExcelFileInUse)
                End If
                'delete the file monitored by Excel to be sur that it is not again in use by Excel
                If System.IO.File.Exists(ExcelFileInUse) Then
                    Try
                        System.IO.File.Delete(ExcelFileInUse)
                    Catch exit1 As Exception
                    End Try
                End If
            End If
            If WordDoc IsNot Nothing Then
                WordDoc = Nothing
                Dim NoSave As Boolean = False
                ' On this path Word is no longer usable, so a missing or empty file means the
                ' edits cannot be recovered.
                If Not System.IO.File.Exists(WordFileInUse) Then
                    QDAPI.Common.MsgBox(My.Resources.FileBeingEditedNotAvailable & vbCrLf & My.Resources.YourChangesAreLost, vbCritical, "")
                    NoSave = True
                End If
                If Not NoSave Then
                    Dim wf As New System.IO.FileInfo(WordFileInUse)
                    If wf.Length < 1 Then
                        'file in use is empty
                        QDAPI.Common.MsgBox(My.Resources.FileHasZeroBytes & vbCrLf & My.Resources.YourChangesAreLost, vbCritical, "")
                        NoSave = True
                    End If
                    If Not NoSave Then
                        If LastWriteTimeWord < wf.LastWriteTime Then
                            'autosave in lorsatro.xlsm table ForeignDocs
                            'Save last modifications if any in this table
                            ApplicationCommands.ReImportFromWord.Execute(Nothing, {WordFileInUse, WordUsage, ColumnID})
                        End If
                    End If
                End If
                'delete the file monitored by Word to be sur that it is not again in use by Word
                If System.IO.File.Exists(WordFileInUse) Then
                    Try
                        System.IO.File.Delete(WordFileInUse)
                    Catch exit3 As Exception
                    End Try
                End If
            End If
        Finally
            Entred = False
        End Try
    End Sub

    Public Sub ReleaseComObjectsExcel()
        If _xlsWB IsNot Nothing Then
            Try
                _xlsWB.Close(False)
            Catch ex As Exception
            End Try
            ' Drops every runtime reference to the workbook so the Excel process can exit; Close
            ' and Quit are attempted first and their failures ignored.
            If Marshal.IsComObject(_xlsWB) Then Marshal.FinalReleaseComObject(_xlsWB)
            _xlsWB = Nothing
            Try
                xlsApp.Quit()
            Catch ex As Exception
            End Try
            If Marshal.IsComObject(xlsApp) Then Marshal.FinalReleaseComObject(xlsApp)
            xlsApp = Nothing
            ' Collects any other runtime wrappers still holding Excel.
            GC.Collect()
        End If
    End Sub

    Public Sub ReleaseComObjectsWord()
        If WordDoc IsNot Nothing Then
            Try
                WordDoc.Close(False)
            Catch ex As Exception
            End Try
            If Marshal.IsComObject(WordDoc) Then Marshal.FinalReleaseComObject(WordDoc)
            _WordDoc = Nothing
            Try
                WordApp.Quit()
            Catch ex As Exception
            End Try
            If Marshal.IsComObject(WordApp) Then Marshal.FinalReleaseComObject(WordApp)
            WordApp = Nothing
            ' Collects any other runtime wrappers still holding Word.
            GC.Collect()
        End If
    End Sub

    Public Sub ReleaseOfficeProcesses()

        ' Each spelling of the process name is tried in turn.
        KillProcessCalledByQDV("winword")
        KillProcessCalledByQDV("Winword")
        KillProcessCalledByQDV("WINWORD")

        KillProcessCalledByQDV("excel")
        KillProcessCalledByQDV("Excel")
        KillProcessCalledByQDV("EXCEL")

    End Sub
    Private Sub KillProcessCalledByQDV(ProcessName As String)
        Try
            For Each p As Process In Process.GetProcessesByName(ProcessName)
                ' Case-insensitive match on the window title; a process with no main window has an
                ' empty title and is never killed.
                If InStr(UCase(p.MainWindowTitle), UCase("[Called by QDV]")) > 0 Then
                    p.Kill()
                End If
            Next p
        Catch ex As Exception
            ' One failure ends the loop, so remaining processes with that name are left running.
            QDAPI.Common.MsgBox("Info for development: Cannot Kill a " & ProcessName & " process" & ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Open an Excel window on an existing file on the OS. Open only one window. If the window is already open display a message to close it.
    ''' </summary>
    ''' <param name="FileName"></param>
    ''' <param name="workbook">A SpreadSheetGear workbook that we want to save in OS and Display in Excel. It contains a link to a work sheet with the fields to edit.</param>
    ''' <param name="visible"></param>
    ''' <returns></returns>
    Public Function EditFileInExcel(FileName As String, Optional workbook As SpreadsheetGear.IWorkbook = Nothing, Optional visible As Boolean = True) As Microsoft.Office.Interop.Excel.Workbook Implements QDAPI.IGuiInterface.EditFileInExcel
        ' An Excel version of 11 is given a binary file: dropping the last character turns
        ' "C:\t\a.xlsx" into "C:\t\a.xls", which the SaveAs below then writes as Excel8.
        If ExcelVersion = 11 AndAlso FileName.ToLower.EndsWith(".xlsx") AndAlso workbook IsNot Nothing Then
            FileName = FileName.Substring(0, FileName.Length - 1)
        End If
        ' A previous Excel session that is still open is kept and the user is asked to close it;
        ' one that can no longer be reached is released before a new one is opened.
        If xlsWb IsNot Nothing Then
            Try
                If xlsWb.Worksheets.Count > 0 Then
                    QDAPI.Common.MsgBox(String.Format(My.Resources.CloseExcelFilePlease, ExcelFileInUse), vbExclamation, My.Resources.CloseExcelWbk)
                End If
            Catch
                ReleaseComObjectsExcel()
            End Try
        End If
        If xlsWb Is Nothing Then
            If workbook IsNot Nothing Then 'version 2.5.11
                Dim savefile As String = workbook.FullName
                If FileName.ToLower.EndsWith("xlsx") Then
                    workbook.SaveAs(FileName, SpreadsheetGear.FileFormat.OpenXMLWorkbook)
                Else
                    workbook.SaveAs(FileName, SpreadsheetGear.FileFormat.Excel8)
                End If
                ' SaveAs repoints the workbook at the exported file; restoring FullName keeps the
                ' caller's workbook tied to its own path.
                workbook.FullName = savefile
            End If
            If ExcelVersion >= 11 Then
                ExcelFileInUse = FileName
                ' Taken after the SpreadsheetGear save, so only later saves made in Excel count as
                ' changes when the window is activated again.
                Dim fi As New System.IO.FileInfo(FileName)
                LastWriteTimeExcel = fi.LastWriteTime
                xlsApp = New Excel.ApplicationClass
                ' This caption marker is what KillProcessCalledByQDV looks for in window titles.
                xlsApp.Caption = "[Called by QDV]"
                xlsApp.Visible = visible 'True
                xlsApp.UserControl = visible 'True '2.5.13 value was visible. So if view was visible but not in user control, after quitting excel, it crashed.
                Dim c = Threading.Thread.CurrentThread.CurrentCulture
                Try
                    'to solve the N° incoherence between US & France in dates : ex: 01/23/2019 -> error "dd/mm/yyyy incorrect" ; because the french hardware ask for dd/mm/yyyy,
                    'even if the Control Panel is set to English (United States)
                    Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
                    xlsWb = xlsApp.Workbooks.Open(FileName)
                Finally
                    ' Restored in Finally so a failed Open never leaves the thread on en-US.
                    Threading.Thread.CurrentThread.CurrentCulture = c
                End Try
            Else
                QDAPI.Common.MsgBox(String.Format(My.Resources.ExcelIsNotInstalled, vbCrLf, FileName), vbExclamation, My.Resources.Warning)
            End If
        End If
        ' Returns Nothing when the Excel version is below 11 and no workbook was open.
        Return xlsWb
    End Function

End Class
