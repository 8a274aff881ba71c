' Brings partner-application reference lists into the estimate's minutes, and sends the estimate
' out to an external planning tool. Both import routines follow the same path: they require an OK
' minutes selection, read a key=value settings file for a database path number and name, ask the
' user for a list file, turn each reference into a field dictionary on an ImportMinutesImage, and
' hand it to clMinutes.InsertDataToMinutes. EditUnderTruePlanning calls CreateInputFileForTP to
' build a flattened xlsx copy of the WBS workbook. CompressTPFile then packs that copy with an
' optional map file, and the external executable is started on the archive. The archive's name,
' size and write time at launch are kept in class fields.
Imports MelneRia
Imports MelneRia.UIM_Parameters
Imports System.IO
Imports LorsaTro.Common
Imports LorsaTro.Data
Imports System.Data.SQLite
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells

Namespace Quick_Devis.NET
Partial Public Class clPartnerApplications

    ''' <summary>
    ''' Import from XLPro v2 INF is better : path number etc are in it
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ImportFromXLPro3()
        Dim stRange As String = ""
        Dim RowStart As Integer = 0
        Dim ColumnStart As Integer = 0
        Dim AreSelectionsOK As Boolean = False

        Try
            ' Only a selection reported as TypeOfSelection.OK lets the import go on; any other
            ' result, or an exception from the check, ends the routine silently.
            Select Case frmEstimate.clMinutes.CheckSelection(stRange, RowStart, ColumnStart, False, 0)
                Case clMinutes.TypeOfSelection.OK
                    AreSelectionsOK = True
                Case Else
            End Select
        Catch
            AreSelectionsOK = False
        End Try
        If Not AreSelectionsOK Then Exit Sub

        Dim stFileName As String
        Dim stDirName As String = CommonUtility.ApplicationStartupPath() & "\Additional Software"
        Dim CanContinue As Boolean = True
        If Not Directory.Exists(stDirName) Then
        End If
        stFileName = ""
        ' The settings file is looked for first in the install folder's "Additional Software"
        ' subfolder, then in the user profile path; the first one found wins.
        If File.Exists(CommonUtility.ApplicationStartupPath() & "\Additional Software\XLPro.inf") Then
            stFileName = CommonUtility.ApplicationStartupPath() & "\Additional Software\XLPro.inf"
        ElseIf File.Exists(Myestimate.MyAPI.GetUserProfilePath() & "XLPro.inf") Then
            stFileName = Myestimate.MyAPI.GetUserProfilePath() & "XLPro.inf"
        End If
        If stFileName = "" Then
            MdlCommonQDV.MsgBox(My.Resources.XLProInfIsMissing, MsgBoxStyle.Critical, My.Resources.UnableToFindInfoForFunction)
            Exit Sub
        End If
        ' Each settings line is split on "=", and a line counts only if it has exactly two parts.
        ' A value that itself contains "=" is ignored. Keys match without regard to case, and a
        ' later DATABASE_NAME overrides an earlier one.
        Dim inpStream As New StreamReader(stFileName)
        Dim DatabasePath As Integer = 0
        Dim DatabaseSource As String = ""
        Dim DatabaseImportArticles As Boolean = False
        Dim DatabaseComputeCosts = False
        While Not inpStream.EndOfStream
            Dim stRead() As String = Split(Trim(inpStream.ReadLine()), "=")
            If Not IsNothing(stRead) Then
                If stRead.Length = 2 Then
                    Select Case Trim(stRead(0).ToUpper())
                        Case "PATH_NUMBER"
                            Try
                                ' A non-numeric PATH_NUMBER is swallowed and leaves the path at 0,
                                ' which the range check below then rejects.
                                DatabasePath = CInt(Trim(stRead(1)))
                            Catch
                            End Try
                        Case "DATABASE_NAME"
                            DatabaseSource = Trim(stRead(1))
                        Case "IMPORT_ARTICLES"
                            ' Only "YES", in any case, turns the flag on; any other value leaves
                            ' it False. Once it is set, a later line cannot clear it.
                            If Trim(stRead(1)).ToUpper = "YES" Then
                                DatabaseImportArticles = True
                            End If
                        Case "COMPUTE_COSTS"
                            If (Trim(stRead(1))).ToUpper = "YES" Then
                                DatabaseComputeCosts = True
                            End If
                        Case Else
                    End Select
                End If
            End If
        End While
        inpStream.Close()
        ' The path number must fall between 1 and 100 inclusive, and a database name must be
        ' present. For example, PATH_NUMBER=0 or a missing DATABASE_NAME line stops the import
        ' with the settings file name in the message.
        If DatabasePath < 1 Or DatabasePath > 100 Or DatabaseSource = "" Then
            MdlCommonQDV.MsgBox(My.Resources.NeedValidPathAndDBName & " " & stFileName, MsgBoxStyle.Critical, My.Resources.WrongInformation)
            Exit Sub
        End If

        Dim ofdlg As New OpenFileDialog
        ofdlg.Title = My.Resources.ImportFromXLPro
        Dim stFilter As String
        stFilter = My.Resources.XLProListOfRefs
        ofdlg.Filter = stFilter
        ofdlg.CheckFileExists = True
        ofdlg.ShowDialog()
        ' Cancelling the dialog leaves FileName empty, so nothing is imported.
        If ofdlg.FileName <> "" Then
            If File.Exists(ofdlg.FileName) Then
                Dim stSep As String = ";"
                Dim anItemWasRead As Boolean = False
                Dim XLProData As New QDAPI.Estimate.ImportMinutesImage

                Dim inpStream2 As StreamReader = Nothing
                Try
                    inpStream2 = New StreamReader(ofdlg.FileName)
                    Dim LineCount As Integer = 0
                    While Not inpStream2.EndOfStream
                        Dim aLine As String = inpStream2.ReadLine()
                        LineCount = LineCount + 1
                        ' The list is read as semicolon-separated values and the first line is
                        ' skipped as a header.
                        If LineCount > 1 Then   '1st line is the header
                            Dim stLineSplitted() As String = Split(aLine, stSep)
                            ' A row needs at least 11 fields so that index 10 (unit) exists.
                            ' Fields used: 3 family, 6 reference, 8 description, 9 quantity, 10
                            ' unit. Shorter rows are dropped without a message.
                            If stLineSplitted.Length > 10 Then
                                Dim DicFields As New Dictionary(Of String, Object)
                                DicFields.Add("Reference", stLineSplitted(6).Trim)
                                Try
                                    ' CDbl follows the current culture. A quantity that fails to
                                    ' convert is reported for that reference and imported as 0
                                    ' instead of skipping the row.
                                    DicFields.Add("Quantity", CDbl(stLineSplitted(9)))
                                Catch ex As Exception
                                    MdlCommonQDV.MsgBox(My.Resources.InvalidQuantityForReference & " " & stLineSplitted(6).Trim, MsgBoxStyle.Exclamation)
                                    DicFields.Add("Quantity", 0.0)
                                End Try
                                DicFields.Add("Description", stLineSplitted(8).Trim)
                                DicFields.Add("Family", stLineSplitted(3).Trim)
                                DicFields.Add("Unit", stLineSplitted(10).Trim)
                                ' The database path and name from the settings file are carried on
                                ' every item so the insert step knows which database the reference
                                ' belongs to.
                                DicFields.Add("DatabasePath", DatabasePath)
                                DicFields.Add("DatabaseSource", DatabaseSource)
                                Dim anItem As New QDAPI.Estimate.ImportMinutesImage.ImportMinutesImg
                                anItem.Fields = DicFields
                                XLProData.Minutes.Add(anItem)
                                anItemWasRead = True
                            End If
                        End If
                    End While
                Catch ex As Exception
                    MdlCommonQDV.MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                Finally
                    If Not IsNothing(inpStream2) Then
                        inpStream2.Close()
                    End If
                End Try
                ' Items read before a mid-file read error are still inserted, because the flag is
                ' set per row and the exception is only reported.
                If anItemWasRead Then
                    Me.clMinutes.InsertDataToMinutes(XLProData, DatabaseImportArticles, DatabaseComputeCosts)
                Else
                    MdlCommonQDV.MsgBox(String.Format(My.Resources.ContainsNoReference, ofdlg.FileName), MsgBoxStyle.Exclamation)
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Setting the INF files for AutoCad (autocad part lists)
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub SettingsAutocad()
        ' Opens the shared partner settings form in its "AUTOCAD" mode and disposes it once the
        ' modal dialog closes.
        Dim settings As New frmSettingsPartnersType1("AUTOCAD", Myestimate.MyAPI)
        settings.ShowDialog()
        settings.Dispose()
    End Sub
    ''' <summary>
    ''' import from AutoCAD
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ImportFromAutoCad()
        Dim stRange As String = ""
        Dim RowStart As Integer = 0
        Dim ColumnStart As Integer = 0
        Dim AreSelectionsOK As Boolean = False

        Try
            Select Case frmEstimate.clMinutes.CheckSelection(stRange, RowStart, ColumnStart, False, 0)
                Case clMinutes.TypeOfSelection.OK
                    AreSelectionsOK = True
                Case Else
            End Select
        Catch
            AreSelectionsOK = False
        End Try
        If Not AreSelectionsOK Then Exit Sub

        Dim stFileName As String
        Dim stDirName As String = CommonUtility.ApplicationStartupPath() & "\Additional Software"

        ' Unlike the list import above, a missing "Additional Software" folder is reported and
        ' stops here.
        If Not Directory.Exists(stDirName) Then
            MdlCommonQDV.MsgBox(My.Resources.MissingAdditionalSoftware, MsgBoxStyle.Critical, My.Resources.UnableToFindInfoForFunction)
            Exit Sub
        End If
        stFileName = ""
        If File.Exists(CommonUtility.ApplicationStartupPath() & "\Additional Software\AutoCad.inf") Then
            stFileName = CommonUtility.ApplicationStartupPath() & "\Additional Software\AutoCad.inf"
        ElseIf File.Exists(Myestimate.MyAPI.GetUserProfilePath() & "AutoCad.inf") Then
            stFileName = Myestimate.MyAPI.GetUserProfilePath() & "AutoCad.inf"
        End If
        If stFileName = "" Then
            MdlCommonQDV.MsgBox(My.Resources.AutoCadINFIsMissing, MsgBoxStyle.Critical, My.Resources.UnableToFindInfoForFunction)
            Exit Sub
        End If

        Dim inpStream As StreamReader = Nothing
        Dim DatabasePath As Integer = 0
        Dim DatabaseSource As String = ""
        Dim DatabaseImportArticles As Boolean = False
        Dim DatabaseComputeCosts = False
        ' Read errors on the settings file are shown but not fatal. The values gathered so far are
        ' still checked by the range test below.
        Try
            inpStream = New StreamReader(stFileName)
            While Not inpStream.EndOfStream
                Dim stRead() As String = Split(Trim(inpStream.ReadLine()), "=")
                If Not IsNothing(stRead) Then
                    If stRead.Length = 2 Then
                        Select Case Trim(stRead(0).ToUpper())
                            Case "PATH_NUMBER"
                                Try
                                    DatabasePath = CInt(Trim(stRead(1)))
                                Catch
                                End Try
                            Case "DATABASE_NAME"
                                DatabaseSource = Trim(stRead(1))
                            Case "IMPORT_ARTICLES"
                                If Trim(stRead(1)).ToUpper = "YES" Then
                                    DatabaseImportArticles = True
                                End If
                            Case "COMPUTE_COSTS"
                                If Trim(stRead(1)).ToUpper = "YES" Then
                                    DatabaseComputeCosts = True
                                End If
                            Case Else
                        End Select
                    End If
                End If
            End While
        Catch ex As Exception
            MdlCommonQDV.MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        Finally
            If Not IsNothing(inpStream) Then
                inpStream.Close()
            End If
        End Try

        If DatabasePath < 1 Or DatabasePath > 100 Or DatabaseSource = "" Then
            MdlCommonQDV.MsgBox(My.Resources.NeedValidPathAndDBName & " " & stFileName, MsgBoxStyle.Critical, My.Resources.WrongInformation)
            Exit Sub
        End If

        Dim ofdlg As New OpenFileDialog
        ofdlg.Title = My.Resources.ImportFromAutocad
        Dim stFilter As String
        stFilter = My.Resources.AutocadListOfRef
        ofdlg.Filter = stFilter
        ofdlg.CheckFileExists = True
        ofdlg.ShowDialog()
        If Not (ofdlg.FileName = "") Then
            If File.Exists(ofdlg.FileName) Then
                ' The file is read twice: first to count the lines so the array can be sized
                ' exactly, then to fill it.
                inpStream = New StreamReader(ofdlg.FileName) 'now count number of lines for array redimension
                Dim nombre As Integer = 0
                While Not inpStream.EndOfStream
                    inpStream.ReadLine()
                    nombre = nombre + 1
                End While
                inpStream.Close()
                If nombre < 1 Then
                    MdlCommonQDV.MsgBox(String.Format(My.Resources.ContainsNoReference, ofdlg.FileName), MsgBoxStyle.Exclamation)
                Else
                    ' nombre is at least 1 here, so the array has nombre slots, one per line.
                    Dim postbl(nombre - 1) As String
                    inpStream = New StreamReader(ofdlg.FileName)
                    nombre = 0
                    While Not inpStream.EndOfStream
                        postbl(nombre) = RemoveChar13and10and9(inpStream.ReadLine())
                        ' The first 12 characters of each line are discarded and the rest is
                        ' trimmed. Padding with 13 spaces keeps Mid valid for short lines. For
                        ' example, "ABCDEFGHIJKLREF123" gives "REF123", while "ABC" becomes blank
                        ' and is skipped below.
                        postbl(nombre) = Trim(Mid(postbl(nombre) & Space(13), 13))
                        nombre = nombre + 1
                    End While
                    inpStream.Close()
                    ' Sorting puts the references in ascending order, so the usage dictionary
                    ' receives its keys in that order.
                    Array.Sort(postbl)
                    Dim AutocadData As New QDAPI.Estimate.ImportMinutesImage
                    Dim ReferencesUsage As New Dictionary(Of String, Integer)
                    ' Duplicates are collapsed into a count. For example, lines yielding R1, R1,
                    ' R1, R2 produce R1 with quantity 3 and R2 with quantity 1.
                    For i As Integer = 0 To postbl.Length - 1
                        If postbl(i) <> "" Then
                            If Not ReferencesUsage.ContainsKey(postbl(i)) Then
                                ReferencesUsage.Add(postbl(i), 1)
                            Else
                                Dim ActualValue As Integer = ReferencesUsage.Item(postbl(i))
                                ActualValue = ActualValue + 1
                                ReferencesUsage.Item(postbl(i)) = ActualValue
                            End If
                        End If
                    Next
                    For Each item As KeyValuePair(Of String, Integer) In ReferencesUsage
                        If item.Key <> "" And item.Value <> 0 Then
                            Dim DicFields As New Dictionary(Of String, Object)
                            DicFields.Add("Reference", item.Key)
                            ' The quantity is the number of times the reference appeared. Unlike
                            ' the list import, no description, family or unit is supplied.
                            DicFields.Add("Quantity", CDbl(item.Value))
                            DicFields.Add("DatabasePath", DatabasePath)
                            DicFields.Add("DatabaseSource", DatabaseSource)

                            Dim anItem As New QDAPI.Estimate.ImportMinutesImage.ImportMinutesImg
                            anItem.Fields = DicFields
                            AutocadData.Minutes.Add(anItem)
                        End If
                    Next
                    Me.clMinutes.InsertDataToMinutes(AutocadData, DatabaseImportArticles, DatabaseComputeCosts)
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Edit the estimate under TruePlanning for WBS and data matching, sheet by sheet
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub EditUnderTruePlanning()
        ' Cleared first so the field holds no stale name if the steps below fail or the tool is
        ' not found.
        TruePlanningFileBeingEdited = ""
        Dim start As New ProcessStartInfo()
        ' The archive gets a temporary name with the "tpqdv" extension and "QDVtemp_" prefix, and
        ' this name is passed to the tool.
        Dim stTempFileName As String = frmEstimate.MyAPI.GetQdvTempFileName("tpqdv", "QDVtemp_", True)
        Dim PathTP As String = CommonUtility.GetPathToTruePlanning()
        ' An empty path to the executable is treated as "not installed" and goes to the prompt
        ' below.
        If CommonUtility.GetPathToTruePlanning() <> "" Then
            ' The tool is launched only if the input archive was built. On failure,
            ' CreateInputFileForTP has already shown its own message.
            If CreateInputFileForTP(stTempFileName) Then
                start.FileName = PathTP
                ' The file name is wrapped in double quotes so that paths with spaces reach the
                ' tool as one argument.
                start.Arguments = """" & stTempFileName & """"
                start.WindowStyle = ProcessWindowStyle.Normal
                TruePlanningFileBeingEdited = stTempFileName

                ' The archive's size and last write time are recorded right after it is created,
                ' together with its name, in class fields.
                Dim file As New System.IO.FileInfo(TruePlanningFileBeingEdited)
                TruePlanningFileBeingEdited_length = file.Length
                TruePlanningFileBeingEdited_Date = file.LastWriteTime
                file = Nothing
                ' The process is started only when Mainform exists, and its handle is stored on
                ' Mainform.MySlaveAPP.
                If Not Mainform Is Nothing Then
                    Mainform.MySlaveAPP = Process.Start(start)
                End If

            Else

            End If
        Else
            TPNotInstalled()

        End If
    End Sub
    ''' <summary>
    ''' Create the compressed TP file to now contains also the map file TPMAP
    ''' </summary>
    ''' <param name="TargetFile"></param>
    ''' <param name="SourceXLSXFile"></param>
    ''' <param name="SourceTPMapFile"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CompressTPFile(TargetFile As String, SourceXLSXFile As String, Optional SourceTPMapFile As String = "")
        Try
            Dim res As Integer
            ' The file name without folder or extension names the archive entries. For example, a
            ' target "QDVtemp_ab.tpqdv" gives entries "QDVtemp_ab.xlsx" and "QDVtemp_ab.tpmap".
            Dim FileNameWithoutPath As Object = System.IO.Path.GetFileNameWithoutExtension(TargetFile)

            ' CompressFiles signals success with 0; any other value is a failure.
            res = Myestimate.MyAPI.CompressFiles(SourceXLSXFile, TargetFile, FileNameWithoutPath & ".xlsx", "", False, False) 'the compressed project
            If res = 0 Then 'add the tpmap file
                ' The map entry is added only when a map file path was given, so an empty
                ' SourceTPMapFile produces an archive holding just the workbook.
                If SourceTPMapFile <> "" Then
                    If Myestimate.MyAPI.AddFileToArchive(SourceTPMapFile, TargetFile, FileNameWithoutPath & ".tpmap") <> 0 Then
                        Return False
                    End If
                End If
            Else
                Return False
            End If
            ' False is returned when compressing or adding the map file fails, or when an exception occurs.
            Return True
        Catch ex As Exception
            MdlCommonQDV.MsgBox(ex.Message, MsgBoxStyle.Critical, My.Resources.ErrorWhileCompressing)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' if you really wanted isn't it?
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub TPNotInstalled()
        ' The prompt defaults to Cancel; only OK opens the product web page through the shell.
        If MdlCommonQDV.MsgBox(My.Resources.TruePlanningNotInstalled + vbCrLf + My.Resources.WantToViewWebSite, MsgBoxStyle.OkCancel + MsgBoxStyle.Critical + MsgBoxStyle.Question, My.Resources.TPVNotInstalled, MsgBoxResult.Cancel) = MsgBoxResult.Ok Then
            Process.Start("http://www.pricesystems.com")
        End If
    End Sub
    ''' <summary>
    ''' Create the TP compressed file with mapping data and project in xlsx
    ''' </summary>
    ''' <param name="FileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CreateInputFileForTP(FileName As String) As Boolean
        Try
            ' GUIDs must exist before the loop below, which aborts on any task whose GUID is
            ' blank.
            Myestimate.EnsureBoQGuids()
            'so first recreate the project to exclude the minutes
            Dim WBSWorkbookMemory = Myestimate.WBSWorkbook.SaveToMemory(FileFormat.OpenXMLWorkbook)
            'now delete the expanded_boq worksheet
            Dim wbSet As IWorkbookSet = Factory.GetWorkbookSet
            ' The WBS workbook is reopened from a memory copy in a separate workbook set, so all
            ' the edits below touch only the copy and never the live WBS.
            Dim Wb = wbSet.Workbooks.Add()
            Wb = wbSet.Workbooks.OpenFromMemory(WBSWorkbookMemory)
            Dim WSI = Wb.Worksheets(0)
            ' Protection is removed with an empty password so that unmerging, value pasting and
            ' column deletion are allowed.
            Wb.Unprotect("")
            WSI.Unprotect("")
            WSI.Range.UnMerge()
            ' Copying the used range onto itself as values replaces every formula with its current
            ' result.
            WSI.Range.Copy(WSI.Range, PasteType.Values, PasteOperation.None, False, False)
            Wb.Worksheets("expanded_boq").Delete()
            Wb.WindowInfo.DisplayWorkbookTabs = True
            WSI.WindowInfo.DisplayHeadings = True 'just to be sure
            ' Inserting a row at the top makes room for the header row. The original first two
            ' rows then sit at rows 2 and 3 and are deleted below.
            WSI.Range("A1").EntireRow.Insert(InsertShiftDirection.Down)
            WSI.Range("A1:IV1").EntireColumn.Hidden = False
            WSI.Range("HY1:IB1").EntireColumn.Clear()
            WSI.Range("A2:A3").EntireRow.Delete(DeleteShiftDirection.Up)
            ' Cells is zero-based, so row 1 is the first data row under the header. Column 220 is
            ' HM (hexindex) and column 231 is HX (Id). The loop stops at the first row whose HM
            ' text is not exactly 24 characters long.
            For i As Integer = 1 To 65535
                Dim col1 As String = WSI.Cells(i, 220).Text
                If Len(col1) = 24 Then
                    Dim info As New QDAPI.Estimate.TaskInfo
                    Myestimate.GetTaskInfo(col1, info)
                    ' A task without a GUID aborts the whole export with False, so no partial
                    ' archive is made.
                    If info.Guid.Trim = "" Then
                        MdlCommonQDV.MsgBox("Something went wrong with GUIDs, try to repaint the WBS or to repair the estimate please!", MsgBoxStyle.Critical, "Missing GUID")
                        Return False
                    End If
                    WSI.Range(i, 231).Value = info.Guid.Trim
                Else
                    Exit For
                End If
            Next
            WSI.Range("I1").EntireColumn.Copy(WSI.Range("HY1:IB1").EntireColumn, PasteType.Formats, PasteOperation.None, False, False)
            WSI.Range("HY1:IB1").ColumnWidth = WSI.Range("I1").ColumnWidth * 1.2
            WSI.Range("HM1").EntireColumn.Copy(WSI.Range("HX1").EntireColumn, PasteType.Formats, PasteOperation.None, False, False)
            WSI.Range("HX1").ColumnWidth = WSI.Range("HM1").ColumnWidth * 1.5
            ' Headers are written with the original column letters, so this must happen before the
            ' deletions below shift the columns.
            WSI.Range("A1").Value = "[Item]"
            WSI.Range("B1").Value = "[Description]"
            WSI.Range("HM1").Value = "[Hexindex]"
            WSI.Range("HN1").Value = "[IsATask]"
            WSI.Range("HO1").Value = "[Level]"
            WSI.Range("HQ1").Value = "[IsOption]"
            WSI.Range("HR1").Value = "[Position]"
            WSI.Range("HX1").Value = "[Id]"
            WSI.Range("HY1").Value = "[Hours]"
            WSI.Range("HZ1").Value = "[Cost of Labor]"
            WSI.Range("IA1").Value = "[Cost of Non Labor]"
            WSI.Range("IB1").Value = "[Total Cost]"
            ' Each delete shifts later columns left, so the letters refer to positions after the
            ' previous delete. After C:HL goes, HM sits at C and the unnamed HP lands at F. After
            ' F goes, HS to HW land at H to L. The final layout is A Item, B Description, C
            ' Hexindex, D IsATask, E Level, F IsOption, G Position, H Id, I Hours, J Cost of
            ' Labor, K Cost of Non Labor, L Total Cost.
            WSI.Range("C1:HL1").EntireColumn.Delete(DeleteShiftDirection.Left)
            WSI.Range("F1").EntireColumn.Delete(DeleteShiftDirection.Left)
            WSI.Range("H1:L1").EntireColumn.Delete(DeleteShiftDirection.Left)
            WBSWorkbookMemory = Nothing
            Dim stXLSXFile As String = frmEstimate.MyAPI.GetQdvTempFileName(".xlsx", "QDVtemp_", False)
            Wb.SaveAs(stXLSXFile, FileFormat.OpenXMLWorkbook)

            Dim stTPMapFile As String = ""
            ' The map file comes from a stored blob. When none is stored, stTPMapFile stays empty
            ' and the archive holds only the workbook.
            Dim blob() As Byte = Myestimate.GetBlobFromEnviron("#TOPDOWNTPMAPFILE#", -1, False)
            If blob IsNot Nothing Then
                stTPMapFile = frmEstimate.MyAPI.GetQdvTempFileName(".tmp", "QDVtemp_", False)
                Dim fs = New FileStream(stTPMapFile, FileMode.Create)
                fs.Write(blob, 0, blob.Length)
                fs.Close()
            End If
            ' Any compression failure ends with False. The exception path below reports the target
            ' file name along with the error text.
            If CompressTPFile(FileName, stXLSXFile, stTPMapFile) = False Then
                Return False
            End If
        Catch ex As Exception
            MdlCommonQDV.MsgBox(String.Format(My.Resources.CannotCreateFile, FileName) + vbCrLf + vbCrLf + ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
        Return True
    End Function
End Class
End Namespace
