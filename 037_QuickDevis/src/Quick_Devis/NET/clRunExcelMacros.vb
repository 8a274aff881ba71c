' Runs a user-configured Excel macro against fresh exports of the current estimate. RunMacro reads
' a MacroSettings structure from the Settings.xml entry of a packed settings file, then calls each
' enabled XLMacro_Export method to write a workbook or planner file. Target paths are RootPath
' joined to a user-name-adapted relative path. Every export method follows the same order: adapt
' the path, delete the old file, pick the format from the extension, build a SpreadsheetGear
' workbook, save it, and confirm the file exists. Errors travel back as strings, with empty
' meaning success, and the first error stops the run before Excel is started through COM interop
' to open the workbook and run the macro. All state comes from the frmEstimate given to the
' constructor.
Namespace Quick_Devis.NET
Public Class clRunExcelMacros

    ''' <summary>
    ''' Set only by the constructor. Every method reaches the estimate, the API, the WBS, minute and
    ''' planner objects and the Gantt grid through this form.
    ''' </summary>
    Private _FrmEstimate As frmEstimate

    ''' <summary>
    ''' Selects which sheets XLMacro_ExportWBS writes. Any value other than CondensedOnly or
    ''' ExpandedOnly falls to the branch that copies the whole workbook.
    ''' </summary>
    Public Enum ExportWBSType
        WholeWBS = 0
        CondensedOnly = 1
        ExpandedOnly = 2
    End Enum

    ''' <summary>
    ''' Serialized inside MacroSettings. ExportWhere is relative: RunMacro prefixes it with RootPath
    ''' after passing it through AdaptPathWithUserNameInternal.
    ''' </summary>
    <Serializable()> Public Structure WBSInMacroSettings
        Dim ExportWBS As Boolean
        Dim ExportWhat As ExportWBSType
        Dim ExportWhere As String
    End Structure

    ''' <summary>
    ''' RawBOQ has the same value as RawData, so both names select the raw-data branch of
    ''' XLMacro_ExportBOQ. Only FinalDocument takes the SaveBoqAs branch.
    ''' </summary>
    Public Enum WhatInBOQ
        RawData = 0
        FinalDocument = 1
        RawBOQ = RawData
    End Enum

    <Serializable()> Public Structure BOQInMacroSettings
        Dim ExportBOQ As Boolean
        Dim SortOfBOQ As WhatInBOQ
        Dim ExportWhere As String
    End Structure

    ''' <summary>
    ''' VisibleColumns makes XLMacro_ExportCurrentMinute request the minute's export workbook with
    ''' its flag set to True. AllColumns, or any other value, passes False.
    ''' </summary>
    Public Enum WhichColumns
        AllColumns = 0
        VisibleColumns = 1
    End Enum

    <Serializable()> Public Structure MinuteInMacroSettings
        Dim ExportMinute As Boolean
        Dim ExportWhat As WhichColumns
        Dim ExportWhere As String
    End Structure

    ''' <summary>
    ''' Each field is copied unchanged into the matching clNomenAPI.NomenSettings member. Scope
    ''' becomes NomenclaturesTask and IncludeOverheadMinute becomes NomenclaturesIncludeHat.
    ''' </summary>
    <Serializable()> Public Structure NomenclaturesInMacroSettings
        Dim ExportNomenclatures As Boolean
        Dim GroupBy As String
        Dim SortBy As String
        Dim Filter As QDAPI.Estimate.NomenFilterIDs
        Dim Scope As String
        Dim Color As QDAPI.Estimate.ColorMarking
        Dim Mode As QDAPI.Estimate.NomenModeIds
        Dim IncludeOverheadMinute As Boolean
        Dim ExportWhere As String
    End Structure

    ''' <summary>
    ''' These are the values GetFormatFromPlannerFilename maps extensions to: .xml, .ppp, .jpg,
    ''' .png, .bmp and .tiff, compared case-insensitively.
    ''' </summary>
    Public Enum ExportFormatPlanner
        MsProjectXML = 0
        KSProjectPlanner = 1
        ImageJPG = 2
        ImagePNG = 3
        ImageBMP = 4
        ImageTIFF = 5
    End Enum

    ''' <summary>
    ''' ExportCalendar, ExportConstraints and SetAllTasksToAutoSchedule reach only the MsProjectXML
    ''' branch of XLMacro_ExportPlanner. The image branches and the .ppp branch do not take them.
    ''' </summary>
    <Serializable()> Public Structure PlannerInMacroSettings
        Dim ExportPlanner As Boolean
        Dim ExportCalendar As Boolean
        Dim ExportConstraints As Boolean
        Dim SetAllTasksToAutoSchedule As Boolean
        Dim Format As ExportFormatPlanner
        Dim ExportWhere As String
    End Structure

    ''' <summary>
    ''' SheetsToExport is a '|'-separated list of sheet names. An entry written as [name] is matched
    ''' against the user-defined name held in cell IV2 of the overhead sheets. ExportAllSheets =
    ''' True overrides the list entirely.
    ''' </summary>
    <Serializable()> Public Structure OverheadInMacroSettings
        Dim ExportOverhead As Boolean
        Dim ExportAllSheets As Boolean
        Dim SheetsToExport As String
        Dim ExportWhere As String
    End Structure

    ''' <summary>
    ''' These are parallel arrays indexed by report: item i of each array describes the same report.
    ''' FromProfile, ExportWhere and ExportWithFormulas therefore need at least as many items as
    ''' ExportThisReport, which drives the loop.
    ''' </summary>
    <Serializable()> Public Structure ReportsInMacroSettings
        Dim ExportReports As Boolean
        Dim ExportThisReport() As Boolean
        Dim FromProfile() As String
        Dim ExportWhere() As String
        Dim ExportWithFormulas() As Boolean
    End Structure

    <Serializable()> Public Structure GlobalVariablesInMacroSettings
        Dim ExportGlobalVariables As Boolean
        Dim ExportWhere As String
    End Structure

    ''' <summary>
    ''' AtStartup shows Excel maximized before the macro runs. AtEnd shows it only once the macro
    ''' has returned. Hide closes the workbook without saving, quits Excel and ends the marked Excel
    ''' processes after the run.
    ''' </summary>
    Public Enum WhenToDisplayProcess
        AtStartup = 0
        AtEnd = 1
        Hide = 2
    End Enum

    ''' <summary>
    ''' This is the root object deserialized from Settings.xml, so its field names are the XML
    ''' element names. MacroName is the text passed to Excel's Run. MustUseTemporaryFile is tested
    ''' before MustCopyMacroFirst, so when both are set only the temporary copy is made.
    ''' </summary>
    <Serializable()> Public Structure MacroSettings
        Dim MacroName As String
        Dim MacroHasAButton As Boolean
        Dim FileContainingMacro As String
        Dim DisplayProcess As WhenToDisplayProcess
        Dim MacroToRun As String
        Dim OpenResultFrom As String
        Dim CopyMacroFirstTo As String
        Dim MustOpenResultFrom As Boolean
        Dim MustCopyMacroFirst As Boolean
        Dim MustUseTemporaryFile As Boolean

        Dim WBSSettings As WBSInMacroSettings
        Dim BOQSettings As BOQInMacroSettings
        Dim MinuteSettings As MinuteInMacroSettings
        Dim NomenclaturesSettings As NomenclaturesInMacroSettings
        Dim PlannerSettings As PlannerInMacroSettings
        Dim OverheadSettings As OverheadInMacroSettings
        Dim ReportsSettings As ReportsInMacroSettings
        Dim GlobalVariablesSettings As GlobalVariablesInMacroSettings

    End Structure

    ''' <summary>
    ''' GetFormatFromFilename returns -1 for extensions other than these two, and every export
    ''' caller compares against -1 before doing any work.
    ''' </summary>
    Public Enum ExportFormat
        xls = 0
        xlsx = 1
    End Enum

    ''' <summary>
    ''' Returns the trimmed text from the first '[' to the end, but only when a ']' appears at or
    ''' after that '['. Otherwise it returns the whole input, trimmed. Examples: 'Total [sum]' gives
    ''' '[sum]'; 'x [y] z' gives '[y] z', because text after the bracket is kept; 'a [b' gives 'a
    ''' [b'.
    ''' </summary>
    Public Function ExtractNativeName(ByVal FromName As String) As String
        Dim MyNativeName As String = ""
        If InStr(FromName, "[") > 0 Then
            If InStr(InStr(FromName, "["), FromName, "]") > 0 Then
                MyNativeName = Mid(FromName, InStr(FromName, "[")).Trim
            End If
        End If
        If MyNativeName <> "" Then
            Return MyNativeName.Trim
        Else
            Return FromName.Trim
        End If
    End Function

    ''' <summary>
    ''' Returns "" on success, or a localized message describing the first failure. The order is
    ''' fixed: load settings, run the enabled exports, resolve the workbook to open, clear the
    ''' expected result file, then drive Excel. The macro therefore always finds freshly written
    ''' export files. The outer Try turns any unexpected exception into CannotRunMacro followed by
    ''' its message.
    ''' </summary>
    Public Function RunMacro(MacroName As String, MacroSettingsFile As String, RootPath As String) As String
        Try
            Dim FileDoesExist As Boolean = False
            ' If probing the path throws, FileDoesExist stays False and the failure is reported as
            ' a settings file that cannot be opened.
            Try
                FileDoesExist = IO.File.Exists(MacroSettingsFile)
            Catch
            End Try
            Dim TheSettings As New MacroSettings
            If FileDoesExist = False Then
                Return String.Format(My.Resources.CannotOpenMacroSettings, MacroSettingsFile)
            End If
            Try
                'Read TheSettings
                Dim TempDeflated As String = _FrmEstimate.MyAPI.GetQdvTempFileName(".xml", "QDVtemp_", False)
                If _FrmEstimate.MyAPI.ExpandFile(MacroSettingsFile, TempDeflated, "Settings.xml", "") = QDAPI.Common.eResult.OK Then
                    Dim MacroReader As New IO.StreamReader(TempDeflated)
                    ' The serializer is built from the MacroSettings type. Renaming a field in the
                    ' structure or its nested structures changes the expected element name, and
                    ' values stored under the old name are no longer read.
                    Dim MacroSerializer As Xml.Serialization.XmlSerializer = New Xml.Serialization.XmlSerializer(TheSettings.GetType)
                    Try
                        ' If parsing fails, the reader is closed and an error is returned.
                        TheSettings = DirectCast(MacroSerializer.Deserialize(MacroReader), MacroSettings)
                    Catch ex As Exception
                        MacroReader.Close()
                        Return String.Format(My.Resources.CannotReadFrom, MacroSettingsFile) + vbCrLf + vbCrLf + ex.Message
                    End Try
                    ' The reader is also closed on the success path, since no Using block owns it.
                    MacroReader.Close()
                Else
                    Return String.Format(My.Resources.CannotReadFrom, MacroSettingsFile)
                End If
            Catch ex As Exception
                Return String.Format(My.Resources.CannotReadFrom, MacroSettingsFile) + vbCrLf + vbCrLf + ex.Message
            End Try

            'return now if any errors.
            Dim ErrorMsg As String
            ' Exports run in a fixed sequence, and a non-empty message from any one returns at
            ' once. Later exports, and Excel itself, are then never started.
            If TheSettings.WBSSettings.ExportWBS Then
                ' RootPath and the adapted relative path are joined by plain string concatenation,
                ' with no separator added between them. The export method then adapts the combined
                ' path once more.
                ErrorMsg = XLMacro_ExportWBS(RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TheSettings.WBSSettings.ExportWhere), TheSettings.WBSSettings.ExportWhat)
                If ErrorMsg <> "" Then
                    Return ErrorMsg
                End If
            End If

            If TheSettings.BOQSettings.ExportBOQ Then
                ErrorMsg = XLMacro_ExportBOQ(RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TheSettings.BOQSettings.ExportWhere), TheSettings.BOQSettings.SortOfBOQ)
                If ErrorMsg <> "" Then
                    Return ErrorMsg
                End If
            End If

            If TheSettings.MinuteSettings.ExportMinute Then
                ErrorMsg = XLMacro_ExportCurrentMinute(RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TheSettings.MinuteSettings.ExportWhere), TheSettings.MinuteSettings.ExportWhat)
                If ErrorMsg <> "" Then
                    Return ErrorMsg
                End If
            End If

            ' All nomenclature options are forwarded one by one. Note that Scope is passed after
            ' Mode, matching the export method's parameter order rather than the structure's field
            ' order.
            If TheSettings.NomenclaturesSettings.ExportNomenclatures Then
                ErrorMsg = XLMacro_ExportNomenclatures(RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TheSettings.NomenclaturesSettings.ExportWhere), TheSettings.NomenclaturesSettings.GroupBy, TheSettings.NomenclaturesSettings.SortBy, TheSettings.NomenclaturesSettings.Filter, TheSettings.NomenclaturesSettings.Color, TheSettings.NomenclaturesSettings.Mode, TheSettings.NomenclaturesSettings.Scope, TheSettings.NomenclaturesSettings.IncludeOverheadMinute)
                If ErrorMsg <> "" Then
                    Return ErrorMsg
                End If
            End If

            If TheSettings.PlannerSettings.ExportPlanner Then
                ErrorMsg = XLMacro_ExportPlanner(RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TheSettings.PlannerSettings.ExportWhere), TheSettings.PlannerSettings.ExportCalendar, TheSettings.PlannerSettings.ExportConstraints, TheSettings.PlannerSettings.SetAllTasksToAutoSchedule)
                If ErrorMsg <> "" Then
                    Return ErrorMsg
                End If
            End If

            If TheSettings.OverheadSettings.ExportOverhead Then
                ErrorMsg = XLMacro_ExportOverhead(RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TheSettings.OverheadSettings.ExportWhere), TheSettings.OverheadSettings.SheetsToExport, TheSettings.OverheadSettings.ExportAllSheets)
                If ErrorMsg <> "" Then
                    Return ErrorMsg
                End If
            End If

            If TheSettings.ReportsSettings.ExportReports Then
                ' Reports receive the whole structure and RootPath instead of one path, because
                ' each selected report has its own target file.
                ErrorMsg = XLMacro_ExportReportProfiles(TheSettings.ReportsSettings, RootPath)
                If ErrorMsg <> "" Then
                    Return ErrorMsg
                End If
            End If

            If TheSettings.GlobalVariablesSettings.ExportGlobalVariables Then
                ErrorMsg = XLMacro_ExportGlobalVariables(RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TheSettings.GlobalVariablesSettings.ExportWhere))
                If ErrorMsg <> "" Then
                    Return ErrorMsg
                End If
            End If

            'Find out file to work on. Copy macro if needed.
            Dim FileToWorkOn As String = ""
            ' The macro workbook must already exist under RootPath. The check runs after the
            ' exports, so a missing workbook is only reported once the export files have been
            ' written.
            If IO.File.Exists(RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TheSettings.FileContainingMacro.Trim)) = False Then
                Return String.Format(My.Resources.MissingFileContainingMacros.Trim, RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TheSettings.FileContainingMacro))
            Else
                FileToWorkOn = RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TheSettings.FileContainingMacro)
            End If
            ' A blank macro name is rejected here, after the exports and before any file copy or
            ' Excel launch.
            If TheSettings.MacroName.Trim = "" Then
                Return My.Resources.MustProvideMacroName
            End If

            ' The workbook is copied to a temporary file with the same extension, and Excel works
            ' on that copy, so the source file is not opened by Excel. File.Copy overwrites any
            ' file already at the temporary name.
            If TheSettings.MustUseTemporaryFile Then
                Dim TempFileName As String = IO.Path.GetExtension(_FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TheSettings.FileContainingMacro.Trim))
                Dim TempDeflated As String = _FrmEstimate.MyAPI.GetQdvTempFileName(TempFileName, "QDVXLMacro_", True)
                Try
                    IO.File.Copy(RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TheSettings.FileContainingMacro.Trim), TempDeflated.Trim, True)
                    FileToWorkOn = TempDeflated
                Catch ex As Exception
                    Return String.Format(My.Resources.CannotCopyFileTo, RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TheSettings.FileContainingMacro.Trim), TempDeflated.Trim) + vbCrLf + vbCrLf + ex.Message
                End Try
            Else
                ' Without the temporary option, MustCopyMacroFirst copies the workbook to
                ' CopyMacroFirstTo under RootPath and works on the copy. When neither flag is set,
                ' Excel opens the original file.
                If TheSettings.MustCopyMacroFirst Then
                    If TheSettings.CopyMacroFirstTo.Trim = "" Then
                        Return My.Resources.MustProvideFileForMacro
                    Else
                        'Check file extensions
                        Dim Ext1 As String = IO.Path.GetExtension(_FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TheSettings.FileContainingMacro.Trim))
                        Dim Ext2 As String = IO.Path.GetExtension(_FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TheSettings.CopyMacroFirstTo.Trim))
                        ' Extensions are compared case-insensitively. 'Tool.XLSM' copied to
                        ' 'out.xlsm' passes, but '.xlsm' to '.xlsx' returns
                        ' CannotCopyDifferentExtension before anything is copied.
                        If Ext1.ToLower <> Ext2.ToLower Then
                            Return My.Resources.CannotCopyDifferentExtension
                        End If
                        Try
                            IO.File.Copy(RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TheSettings.FileContainingMacro.Trim), RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TheSettings.CopyMacroFirstTo.Trim), True)
                            FileToWorkOn = RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TheSettings.CopyMacroFirstTo.Trim)
                        Catch ex As Exception
                            Return String.Format(My.Resources.CannotCopyFileTo, RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TheSettings.FileContainingMacro.Trim), RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TheSettings.CopyMacroFirstTo.Trim)) + vbCrLf + vbCrLf + ex.Message
                        End Try
                    End If
                End If
            End If

            ' The expected result file is deleted before the macro runs. The existence check after
            ' the run then proves the macro wrote it, rather than finding an older copy.
            If TheSettings.MustOpenResultFrom Then
                If TheSettings.OpenResultFrom.Trim = "" Then
                    Return My.Resources.MustProvideValidFileName
                Else
                    Dim EriseFileBefore As Boolean = False
                    ' If the existence probe throws, the file is treated as absent and no delete
                    ' is attempted.
                    Try
                        If IO.File.Exists(RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TheSettings.OpenResultFrom.Trim)) Then
                            EriseFileBefore = True
                        End If
                    Catch
                    End Try
                    If EriseFileBefore Then
                        Try
                            IO.File.Delete(RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TheSettings.OpenResultFrom.Trim))
                        Catch ex As Exception
                            Return String.Format(My.Resources.CannotDeleteSpecifiedFile + vbCrLf + vbCrLf + ex.Message, RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TheSettings.OpenResultFrom.Trim))
                        End Try
                    End If
                End If
            End If 'Must open result from.


            'Launch Excel and run macro
            Dim NewExcel As Microsoft.Office.Interop.Excel.Application
            ' NewWorkbook starts as Nothing so the clean-up code can tell whether Workbooks.Open
            ' ever returned a workbook.
            Dim NewWorkbook As Microsoft.Office.Interop.Excel.Workbook = Nothing

            NewExcel = New Microsoft.Office.Interop.Excel.ApplicationClass
            ' Msg1 keeps the text of an open or run failure. It stays empty when Run returned
            ' normally, or when the exception carried the COM code tested in the Catch below.
            Dim Msg1 As String = ""
            Try
                ' GiveFocusToApplication is given the process name and the caption. The caption
                ' therefore has to be set before that call, as it is inside this With block.
                If TheSettings.DisplayProcess = WhenToDisplayProcess.AtStartup Then
                    With NewExcel
                        .WindowState = Microsoft.Office.Interop.Excel.XlWindowState.xlMaximized
                        ' This caption text is the marker used both to bring the window forward
                        ' and to find the Excel process by its main window title during clean-up.
                        .Caption = "[Called by QDV]"
                        .Visible = True
                        QDAPI.CommonFunctions.GiveFocusToApplication("Excel", "[Called by QDV]")
                    End With
                Else
                    NewExcel.Visible = False
                End If
                ' The caption is set again outside the visible branch, so a hidden instance
                ' carries the same marker the process clean-up searches for.
                NewExcel.Caption = "[Called by QDV]"

                ' Opening and running share one Try. A failure in Open skips Run, and its message
                ' lands in Msg1 like a macro failure.
                NewWorkbook = NewExcel.Workbooks.Open(FileToWorkOn)
                NewExcel.Run(TheSettings.MacroName.Trim)
            Catch ex As Exception
                ' When the exception message contains this COM error code, only the workbook
                ' reference is released and Msg1 stays empty. The run then continues as if the
                ' macro had succeeded.
                If InStr(ex.Message, "0x800A9C68") > 0 Then
                    Try
                        System.Runtime.InteropServices.Marshal.FinalReleaseComObject(NewWorkbook)
                        NewWorkbook = Nothing
                    Catch
                    End Try
                Else
                    Msg1 = ex.Message
                End If
            End Try

            ' When the Excel instance has no windows left, the workbook is closed without saving,
            ' the COM objects are released, Excel is told to quit, and marked processes are
            ' killed. The result is then CannotRunMacro plus Msg1, or "" when Msg1 is empty.
            If NewExcel.Windows.Count < 1 Then
                'Something went wrong, release it!.
                If Not NewWorkbook Is Nothing Then
                    Try : NewWorkbook.Close(False) : Catch ex As Exception : End Try
                    System.Runtime.InteropServices.Marshal.FinalReleaseComObject(NewWorkbook)
                    NewWorkbook = Nothing
                End If
                If Not NewExcel Is Nothing Then
                    ' Minimizing, showing and quitting share one Try, so a failure at any step
                    ' skips the rest. The reference is cleared either way.
                    Try : With NewExcel : .WindowState = Microsoft.Office.Interop.Excel.XlWindowState.xlMinimized : .Visible = True : .Quit() : End With : Catch ex As Exception : End Try
                    NewExcel = Nothing
                End If
                ' Matching is a case-insensitive substring test on MainWindowTitle. Any Excel
                ' process whose title shows the marker is ended, not only the instance created
                ' here.
                Dim LaunchedExcels As Process() = Process.GetProcessesByName("Excel")
                For Each MyExcel As Process In LaunchedExcels
                    Dim MyTitle As String = MyExcel.MainWindowTitle
                    If InStr(UCase(MyTitle), UCase("[Called by QDV]")) > 0 Then
                        MyExcel.Kill()
                    End If
                Next
                If Msg1 <> "" Then
                    Return My.Resources.CannotRunMacro + vbCrLf + vbCrLf + Msg1
                Else
                    Return ""
                End If
            End If

            ' When the macro failed but Excel still has windows, Excel is left running and brought
            ' forward so its state stays visible, and the error text is returned.
            If Msg1 <> "" Then
                If Not NewExcel Is Nothing Then
                    Try : With NewExcel : .Visible = True : QDAPI.CommonFunctions.GiveFocusToApplication("Excel", "[Called by QDV]") : End With : Catch : End Try
                End If
                Return My.Resources.CannotRunMacro + vbCrLf + vbCrLf + Msg1
            End If

            ' Hide closes the workbook without saving, releases it, quits Excel and then kills any
            ' marked Excel process still running.
            If TheSettings.DisplayProcess = WhenToDisplayProcess.Hide Then
                If Not NewWorkbook Is Nothing Then
                    Try : NewWorkbook.Close(False) : Catch ex As Exception : End Try
                    System.Runtime.InteropServices.Marshal.FinalReleaseComObject(NewWorkbook)
                    NewWorkbook = Nothing
                End If

                If Not NewExcel Is Nothing Then
                    Try : With NewExcel : .WindowState = Microsoft.Office.Interop.Excel.XlWindowState.xlMinimized : .Visible = True : .Quit() : End With : Catch ex As Exception : End Try
                    NewExcel = Nothing
                End If
                Dim LaunchedExcels As Process() = Process.GetProcessesByName("Excel")
                For Each MyExcel As Process In LaunchedExcels
                    Dim MyTitle As String = MyExcel.MainWindowTitle
                    If InStr(UCase(MyTitle), UCase("[Called by QDV]")) > 0 Then
                        MyExcel.Kill()
                    End If
                Next
            ElseIf TheSettings.DisplayProcess = WhenToDisplayProcess.AtEnd Then
                NewExcel.WindowState = Microsoft.Office.Interop.Excel.XlWindowState.xlMaximized
                NewExcel.Visible = True
                QDAPI.CommonFunctions.GiveFocusToApplication("Excel", "[Called by QDV]")
            End If

            ' The result file was deleted before the run, so its presence here comes from the
            ' macro. It is opened with the shell's default handler for its extension.
            If TheSettings.MustOpenResultFrom Then
                If IO.File.Exists(RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TheSettings.OpenResultFrom.Trim)) Then
                    System.Diagnostics.Process.Start(RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TheSettings.OpenResultFrom.Trim))
                Else
                    Return String.Format(My.Resources.ExpectedFileNotFound, RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(TheSettings.OpenResultFrom.Trim))
                End If
            End If
        Catch ex As Exception
            Return My.Resources.CannotRunMacro + vbCrLf + vbCrLf + ex.Message
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Writes the estimate's WBS workbook, or just one of its BOQ sheets, to Filename. It returns
    ''' "" on success or a resource message. The target is deleted before the extension is checked,
    ''' so a wrong extension also removes an existing file.
    ''' </summary>
    Public Function XLMacro_ExportWBS(Filename As String, ExportType As ExportWBSType) As String
        Filename = _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(Filename)
        If Filename.Trim = "" Then
            Return My.Resources.CannotCreateWBS
        End If
        'First, delete excel file!
        Dim DeletedMsg As String = SafelyDeleteFileName(Filename)
        If DeletedMsg <> "" Then
            Return DeletedMsg
        End If
        'Next, get extension from Filename.
        Dim CurrentFormat As ExportFormat = GetFormatFromFilename(Filename)
        If CurrentFormat = -1 Then
            Return My.Resources.WrongExcelExtension
        End If
        Try
            Dim WBSFinal As SpreadsheetGear.IWorkbook = _FrmEstimate.MatchingEstimate.GetWBSWorkbook()
            'Copy it because of Formulas.
            Dim WBSNew As SpreadsheetGear.IWorkbook = Nothing

            ' Sheet names are passed lower-case and compared without regard to case, so a source
            ' sheet named 'Condensed_BOQ' matches.
            Select Case ExportType
                Case ExportWBSType.CondensedOnly
                    ' Only the named sheet survives, with formulas replaced by their values. The
                    ' memory copy is always made in xlsx form, and the saved format is decided
                    ' later, by the extension alone.
                    WBSNew = CopyPasteValuesOfASheet(WBSFinal, New String() {"Condensed_boq".ToLower.Trim}, True, False)
                    'Show headings. If not done, do it NOW.
                    ShowHeadingsAndGridlines(WBSNew)
                Case ExportWBSType.ExpandedOnly
                    WBSNew = CopyPasteValuesOfASheet(WBSFinal, New String() {"Expanded_boq".ToLower.Trim}, True, False)
                    'Show headings. If not done, do it NOW.
                    ShowHeadingsAndGridlines(WBSNew)
                Case Else
                    WBSNew = CopyWorkbook(WBSFinal, True, False)
                    'Show headings and Gridlines. If not done, do it NOW.
                    ShowHeadingsAndGridlines(WBSNew)

            End Select

            If CurrentFormat = ExportFormat.xls Then
                WBSNew.SaveAs(Filename, SpreadsheetGear.FileFormat.Excel8)
            Else
                WBSNew.SaveAs(Filename, SpreadsheetGear.FileFormat.OpenXMLWorkbook)
            End If

            ' A SaveAs that did not throw but left no file is still reported as CannotCreateWBS.
            If IO.File.Exists(Filename) = False Then
                Return My.Resources.CannotCreateWBS
            End If
        Catch ex As Exception
            Return My.Resources.CannotExportWBS + vbCrLf + vbCrLf + ex.Message
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Add Formulas functions to calculate some cells, then delete them.
    ''' </summary>
    ''' <param name="SourceWorkbook"></param>
    ''' <param name="SheetNamesToKeep"></param>
    ''' <param name="UseXLSX"></param>
    ''' <param name="HandleCustomFormulas"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CopyPasteValuesOfASheet(SourceWorkbook As SpreadsheetGear.IWorkbook, SheetNamesToKeep() As String, UseXLSX As Boolean, HandleCustomFormulas As Boolean) As SpreadsheetGear.IWorkbook

        ' The workbook is saved to a byte buffer and reopened in a new workbook set, which gives
        ' an independent copy. The value pasting and sheet deletions below never touch
        ' SourceWorkbook.
        Dim MyBuffer() As Byte

        If Not UseXLSX Then
            MyBuffer = SourceWorkbook.SaveToMemory(SpreadsheetGear.FileFormat.Excel8)
        Else
            MyBuffer = SourceWorkbook.SaveToMemory(SpreadsheetGear.FileFormat.OpenXMLWorkbook)
        End If

        ' The new workbook set is created for the application's current culture. With
        ' HandleCustomFormulas, the custom worksheet functions are registered on the set before
        ' the workbook is opened and calculated, so formulas that call them can be evaluated.
        Dim MyFactory As SpreadsheetGear.IWorkbookSet = SpreadsheetGear.Factory.GetWorkbookSet(System.Globalization.CultureInfo.GetCultureInfo(My.Application.Culture.Name))
        If HandleCustomFormulas Then
            MyFactory.Add(New QDAPI.MultiLang(_FrmEstimate.MyAPI))
            MyFactory.Add(New QDAPI.Num2Words(_FrmEstimate.MyAPI))
            With _FrmEstimate.MatchingEstimate
                MyFactory.Add(New QDAPI.SpreadCashOnRow(_FrmEstimate.MatchingEstimate))
                MyFactory.Add(QDAPI.ConsolidateCashFlow.ConsolidateCashFlowSingleton)
                MyFactory.Add(New QDAPI.GetDataFromMinute(_FrmEstimate.MatchingEstimate, True))
                MyFactory.Add(New QDAPI.GetVariableFromProgress(_FrmEstimate.MatchingEstimate))
                MyFactory.Add(New QDAPI.GetVariableFromVersion(_FrmEstimate.MatchingEstimate))
                MyFactory.Add(New QDAPI.GetVersionID(_FrmEstimate.MatchingEstimate))
            End With
        End If
        Dim OpenedWorkbook As SpreadsheetGear.IWorkbook = MyFactory.Workbooks.OpenFromMemory(MyBuffer)

        ' A full calculation runs before values are pasted, so each kept cell receives a freshly
        ' computed result.
        MyFactory.CalculateFull()
        'Now loop through sheets, delete those which do not need to be kept!
        Dim DeleteThoseSheets As String = "|"
        For TheSheet As Integer = 0 To OpenedWorkbook.Worksheets.Count - 1
            Dim MyName As String = OpenedWorkbook.Worksheets(TheSheet).Name.Trim
            Dim Found As Boolean = False
            ' Kept names are compared trimmed and in lower case, so an entry ' Condensed_BOQ '
            ' keeps a sheet named 'condensed_boq'.
            For SheetsToKeep As Integer = 0 To UBound(SheetNamesToKeep)
                If SheetNamesToKeep(SheetsToKeep).Trim.ToLower = MyName.ToLower Then
                    ' The sheet is unprotected with an empty password, then its used range is
                    ' pasted onto itself as values, which turns every formula in the range into
                    ' its current result.
                    OpenedWorkbook.Worksheets(TheSheet).Unprotect("")
                    OpenedWorkbook.Worksheets(TheSheet).UsedRange.Copy(OpenedWorkbook.Worksheets(TheSheet).UsedRange, SpreadsheetGear.PasteType.Values, SpreadsheetGear.PasteOperation.None, False, False)

                    'Also, must define headings.
                    OpenedWorkbook.Worksheets(TheSheet).WindowInfo.DisplayHeadings = True
                    'Now, CUT, and then DELETE the cell(s) which is empty at the end of used range... (because GS includes empty columns at the end of the used range ...)
                    Dim LastCol As Integer = OpenedWorkbook.Worksheets(TheSheet).UsedRange.Column + OpenedWorkbook.Worksheets(TheSheet).UsedRange.ColumnCount - 1
                    Dim LastRow As Integer = OpenedWorkbook.Worksheets(TheSheet).UsedRange.Row + OpenedWorkbook.Worksheets(TheSheet).UsedRange.RowCount - 1
                    If LastCol > 1 And LastCol < OpenedWorkbook.Worksheets(TheSheet).UsedRange.ColumnCount - 1 Then
                        OpenedWorkbook.Worksheets(TheSheet).Cells(0, LastCol + 1, 0, OpenedWorkbook.Worksheets(TheSheet).UsedRange.Column + OpenedWorkbook.Worksheets(TheSheet).UsedRange.ColumnCount - 1).EntireColumn.Delete()
                    End If
                    If LastRow > 1 And LastRow < OpenedWorkbook.Worksheets(TheSheet).UsedRange.RowCount - 1 Then
                        OpenedWorkbook.Worksheets(TheSheet).Cells(LastRow + 1, 0, OpenedWorkbook.Worksheets(TheSheet).UsedRange.Row + OpenedWorkbook.Worksheets(TheSheet).UsedRange.RowCount - 1, 0).EntireRow.Delete()
                    End If

                    ' Each kept sheet is made visible, whatever its visibility was in the source
                    ' workbook.
                    OpenedWorkbook.Worksheets(TheSheet).Visible = SpreadsheetGear.SheetVisibility.Visible
                    Found = True
                End If
            Next SheetsToKeep
            If Found = False Then
                DeleteThoseSheets += MyName + "|"
            End If
        Next TheSheet
        ' Sheets are deleted from the last index down. A name is removed only if it appears as a
        ' whole '|name|' entry, so dropping 'Sheet1' never removes 'Sheet10'.
        For TheSheet As Integer = OpenedWorkbook.Worksheets.Count - 1 To 0 Step -1
            Dim MyName As String = OpenedWorkbook.Worksheets(TheSheet).Name.Trim
            If InStr(DeleteThoseSheets.ToLower, "|" + MyName.ToLower + "|") <> 0 Then
                OpenedWorkbook.Worksheets(TheSheet).Delete()
            End If
        Next

        MyFactory.CalculateFull()
        Return OpenedWorkbook
    End Function
    ''' <summary>
    '''  Add Formulas functions to calculate some cells, then delete them.
    ''' </summary>
    ''' <param name="SourceWorkbook"></param>
    ''' <param name="UseXLSX"></param>
    ''' <param name="HandleCustomFormulas"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CopyWorkbook(SourceWorkbook As SpreadsheetGear.IWorkbook, UseXLSX As Boolean, HandleCustomFormulas As Boolean) As SpreadsheetGear.IWorkbook
        ' Uses the same memory round-trip as CopyPasteValuesOfASheet, but keeps every sheet and
        ' leaves formulas in place. The result is a calculated copy in its own workbook set,
        ' independent of SourceWorkbook.
        Dim MyBuffer() As Byte

        If Not UseXLSX Then
            MyBuffer = SourceWorkbook.SaveToMemory(SpreadsheetGear.FileFormat.Excel8)
        Else
            MyBuffer = SourceWorkbook.SaveToMemory(SpreadsheetGear.FileFormat.OpenXMLWorkbook)
        End If

        ' With HandleCustomFormulas, the custom functions are added before the workbook is opened,
        ' so the CalculateFull below can evaluate formulas that use them.
        Dim MyFactory As SpreadsheetGear.IWorkbookSet = SpreadsheetGear.Factory.GetWorkbookSet(System.Globalization.CultureInfo.GetCultureInfo(My.Application.Culture.Name))
        If HandleCustomFormulas Then
            MyFactory.Add(New QDAPI.MultiLang(_FrmEstimate.MyAPI))
            MyFactory.Add(New QDAPI.Num2Words(_FrmEstimate.MyAPI))
            With _FrmEstimate.MatchingEstimate
                MyFactory.Add(New QDAPI.SpreadCashOnRow(_FrmEstimate.MatchingEstimate))
                MyFactory.Add(QDAPI.ConsolidateCashFlow.ConsolidateCashFlowSingleton)
                MyFactory.Add(New QDAPI.GetDataFromMinute(_FrmEstimate.MatchingEstimate, True))
                MyFactory.Add(New QDAPI.GetVariableFromProgress(_FrmEstimate.MatchingEstimate))
                MyFactory.Add(New QDAPI.GetVariableFromVersion(_FrmEstimate.MatchingEstimate))
                MyFactory.Add(New QDAPI.GetVersionID(_FrmEstimate.MatchingEstimate))
            End With
        End If
        Dim OpenedWorkbook As SpreadsheetGear.IWorkbook = MyFactory.Workbooks.OpenFromMemory(MyBuffer)
        MyFactory.CalculateFull()

        Return OpenedWorkbook
    End Function

    ''' <summary>
    ''' Turns on workbook tabs, both scroll bars, and headings and gridlines on every worksheet.
    ''' Files written after this call open with these elements shown, even when the source had them
    ''' hidden.
    ''' </summary>
    Private Sub ShowHeadingsAndGridlines(ByRef TempWBS As SpreadsheetGear.IWorkbook)
        TempWBS.WindowInfo.DisplayWorkbookTabs = True
        TempWBS.WindowInfo.DisplayHorizontalScrollBar = True
        TempWBS.WindowInfo.DisplayVerticalScrollBar = True
        For WBSSheets As Integer = 0 To TempWBS.Worksheets.Count - 1
            TempWBS.Worksheets(WBSSheets).WindowInfo.DisplayHeadings = True
            TempWBS.Worksheets(WBSSheets).WindowInfo.DisplayGridlines = True
        Next
    End Sub

    ''' <summary>
    ''' Returns "" when the file was absent or was deleted. If the delete throws, it returns
    ''' CannotDeleteThisfile formatted with the path, followed by the exception text.
    ''' </summary>
    Private Function SafelyDeleteFileName(Filename As String) As String
        Filename = _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(Filename)
        'First, delete excel file!
        Try
            If IO.File.Exists(Filename) Then
                IO.File.Delete(Filename)
            End If
        Catch ex As Exception
            Return String.Format(My.Resources.CannotDeleteThisfile + vbCrLf + vbCrLf + ex.Message, Filename)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' The extension test ignores case: 'Book.XLSX' gives xlsx, while '.xlsm' or a missing
    ''' extension gives -1. The cast of -1 to ExportFormat is what callers test for.
    ''' </summary>
    Private Function GetFormatFromFilename(FileName As String) As ExportFormat
        FileName = _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(FileName)
        If IO.Path.GetExtension(FileName).ToLower = ".xls" Then
            Return ExportFormat.xls
        ElseIf IO.Path.GetExtension(FileName).ToLower = ".xlsx" Then
            Return ExportFormat.xlsx
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Only these six extensions are recognized. '.tif', '.jpeg' or any other extension give -1,
    ''' which XLMacro_ExportPlanner reports as WrongPlannerExtension.
    ''' </summary>
    Private Function GetFormatFromPlannerFilename(FileName As String) As ExportFormatPlanner
        FileName = _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(FileName)
        If IO.Path.GetExtension(FileName).ToLower = ".ppp" Then
            Return ExportFormatPlanner.KSProjectPlanner
        ElseIf IO.Path.GetExtension(FileName).ToLower = ".bmp" Then
            Return ExportFormatPlanner.ImageBMP
        ElseIf IO.Path.GetExtension(FileName).ToLower = ".png" Then
            Return ExportFormatPlanner.ImagePNG
        ElseIf IO.Path.GetExtension(FileName).ToLower = ".jpg" Then
            Return ExportFormatPlanner.ImageJPG
        ElseIf IO.Path.GetExtension(FileName).ToLower = ".tiff" Then
            Return ExportFormatPlanner.ImageTIFF
        ElseIf IO.Path.GetExtension(FileName).ToLower = ".xml" Then
            Return ExportFormatPlanner.MsProjectXML
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Writes the customer BOQ either as the final document or as the raw first workbook. A missing
    ''' or empty customer BOQ set returns EstimateHasnoBOQ, after the old target file has already
    ''' been deleted.
    ''' </summary>
    Public Function XLMacro_ExportBOQ(Filename As String, ExportWhat As WhatInBOQ) As String
        Filename = _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(Filename)
        If Filename.Trim = "" Then
            Return My.Resources.CannotCreateBOQ
        End If
        'First, delete excel file!
        Dim DeletedMsg As String = SafelyDeleteFileName(Filename)
        If DeletedMsg <> "" Then
            Return DeletedMsg
        End If
        'Next, get extension from Filename.
        Dim CurrentFormat As ExportFormat = GetFormatFromFilename(Filename)
        If CurrentFormat = -1 Then
            Return My.Resources.WrongExcelExtension
        End If
        Dim TempBOQ As SpreadsheetGear.IWorkbookSet = _FrmEstimate.MatchingEstimate.GetCustomerBoQs(False)
        Dim RawWBS As SpreadsheetGear.IWorkbook = Nothing
        If IsNothing(TempBOQ) = False Then
            If TempBOQ.Workbooks.Count <= 0 Then
                Return My.Resources.EstimateHasnoBOQ
            End If
        Else
            Return My.Resources.EstimateHasnoBOQ
        End If

        ' FinalDocument hands the whole write to the WBS object's SaveBoqAs, initializing that
        ' object first if needed. Its return string becomes this method's result unchanged.
        If ExportWhat = WhatInBOQ.FinalDocument Then
            'Export as final document.
            Try
                If Not _FrmEstimate.clWBS.Initialized Then
                    _FrmEstimate.clWBS.Initialize(False)
                End If
                Return _FrmEstimate.clWBS.SaveBoqAs(False, Filename)
            Catch ex As Exception
                Return My.Resources.CannotCreateBOQ + vbCrLf + vbCrLf + ex.Message
            End Try
        Else
            'Export as raw data, capability to provide both reside in tabs.
            Try
                ' The raw export takes only the first workbook of the customer BOQ set.
                RawWBS = TempBOQ.Workbooks(0)
                'Copy it because of Formulas.
                Dim WBSNew As SpreadsheetGear.IWorkbook = CopyWorkbook(RawWBS, True, False)
                ShowHeadingsAndGridlines(WBSNew)
                If CurrentFormat = ExportFormat.xls Then
                    WBSNew.SaveAs(Filename, SpreadsheetGear.FileFormat.Excel8)
                Else
                    WBSNew.SaveAs(Filename, SpreadsheetGear.FileFormat.OpenXMLWorkbook)
                End If
            Catch ex As Exception
                Return My.Resources.CannotCreateBOQ + vbCrLf + vbCrLf + ex.Message
            End Try
            If IO.File.Exists(Filename) = False Then
                Return My.Resources.CannotCreateBOQ
            Else
                Return ""
            End If
        End If
        Return ""
    End Function

    Public Function XLMacro_ExportCurrentMinute(Filename As String, WhichCols As WhichColumns) As String
        Filename = _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(Filename)
        If Filename.Trim = "" Then
            Return My.Resources.CannotCreateCurrentMinute
        End If
        'First, delete excel file!
        Dim DeletedMsg As String = SafelyDeleteFileName(Filename)
        If DeletedMsg <> "" Then
            Return DeletedMsg
        End If
        'Next, get extension from Filename.
        Dim CurrentFormat As ExportFormat = GetFormatFromFilename(Filename)
        If CurrentFormat = -1 Then
            Return My.Resources.WrongExcelExtension
        End If
        ' The minute can be exported only while the form reports location "M". Any other value
        ' returns CannotExportFromOutsideMV.
        Dim WhereAmI As String = _FrmEstimate.WhereAmI()
        If WhereAmI <> "M" Then
            Return My.Resources.CannotExportFromOutsideMV
        End If
        Try
            Dim ForXlsExport As Boolean = False
            Dim ThisMinute As SpreadsheetGear.IWorkbook
            Select Case WhichCols
                Case WhichColumns.VisibleColumns : ForXlsExport = True
                Case Else : ForXlsExport = False
            End Select

            ' The flag chosen from WhichCols is the only thing that changes which minute workbook
            ' GetExportWorkbook returns.
            ThisMinute = _FrmEstimate.clMinutes.GetExportWorkbook(ForXlsExport)

            ' The copy registers the custom functions, so minute formulas that use them are
            ' calculated before saving. The memory format matches the target extension.
            ThisMinute = CopyWorkbook(ThisMinute, CurrentFormat = ExportFormat.xlsx, True)
            ShowHeadingsAndGridlines(ThisMinute)
            If CurrentFormat = ExportFormat.xls Then
                ThisMinute.SaveAs(Filename, SpreadsheetGear.FileFormat.Excel8)
            Else
                ThisMinute.SaveAs(Filename, SpreadsheetGear.FileFormat.OpenXMLWorkbook)
            End If
            If IO.File.Exists(Filename) = False Then
                Return My.Resources.CannotCreateCurrentMinute
            End If
        Catch ex As Exception
            Return My.Resources.CannotCreateCurrentMinute + vbCrLf + vbCrLf + ex.Message
        End Try
        Return ""
    End Function

    Public Function XLMacro_ExportNomenclatures(Filename As String, GroupBy As String, SortBy As String, Filter As QDAPI.Estimate.NomenFilterIDs, Color As QDAPI.Estimate.ColorMarking, Mode As QDAPI.Estimate.NomenModeIds, Scope As String, IncludeOverheadMinute As Boolean) As String
        Filename = _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(Filename)
        If Filename.Trim = "" Then
            Return My.Resources.CannotCreateNomenclatures
        End If
        'First, delete excel file!
        Dim DeletedMsg As String = SafelyDeleteFileName(Filename)
        If DeletedMsg <> "" Then
            Return DeletedMsg
        End If
        'Next, get extension from Filename.
        Dim CurrentFormat As ExportFormat = GetFormatFromFilename(Filename)
        If CurrentFormat = -1 Then
            Return My.Resources.WrongExcelExtension
        End If

        ' The settings are filled from the parameters. ViewType is always set to EstimateView for
        ' this export.
        Dim Nomen As New QDAPI.clNomenAPI
        Dim MyNomen As New QDAPI.clNomenAPI.NomenSettings

        MyNomen.NomenclaturesColor = Color
        MyNomen.NomenclaturesFilter1 = Filter
        MyNomen.NomenclaturesGroupBy = GroupBy
        MyNomen.NomenclaturesIncludeHat = IncludeOverheadMinute
        MyNomen.NomenclaturesMode = Mode
        MyNomen.NomenclaturesSortBy = SortBy
        MyNomen.NomenclaturesTask = Scope
        MyNomen.ViewType = QDAPI.Estimate.ViewType.EstimateView

        Try
            Dim ThisNomen As SpreadsheetGear.IWorkbook
            ' The workbook returned by the API is saved as is, with no copy, so
            ' ShowHeadingsAndGridlines changes that workbook directly.
            ThisNomen = Nomen.GetNomenclaturesWbook(_FrmEstimate.MatchingEstimate, MyNomen)

            ShowHeadingsAndGridlines(ThisNomen)
            If CurrentFormat = ExportFormat.xls Then
                ThisNomen.SaveAs(Filename, SpreadsheetGear.FileFormat.Excel8)
            Else
                ThisNomen.SaveAs(Filename, SpreadsheetGear.FileFormat.OpenXMLWorkbook)
            End If
            If IO.File.Exists(Filename) = False Then
                Return My.Resources.CannotCreateNomenclatures
            End If
        Catch ex As Exception
            Return My.Resources.CannotCreateNomenclatures + vbCrLf + vbCrLf + ex.Message
        End Try
        Return ""
    End Function

    Public Function XLMacro_ExportPlanner(Filename As String, ExportCalendars As Boolean, ExportConstraints As Boolean, SetAllToAutoSchedule As Boolean) As String
        Filename = _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(Filename)
        If Filename.Trim = "" Then
            Return My.Resources.CannotExportPlanner
        End If
        'First, delete excel file!
        Dim DeletedMsg As String = SafelyDeleteFileName(Filename)
        If DeletedMsg <> "" Then
            Return DeletedMsg
        End If
        'Next, get extension from Filename.
        Dim CurrentFormat As ExportFormatPlanner = GetFormatFromPlannerFilename(Filename)
        If CurrentFormat = -1 Then
            Return My.Resources.WrongPlannerExtension
        End If
        ' An estimate with no Gantt feature cannot be exported, and it returns EstimateHasnoGantt
        ' after the old target has been deleted.
        If _FrmEstimate.MatchingEstimate.GanttFeature = QDAPI.Estimate.EGantt.None Then
            Return My.Resources.EstimateHasnoGantt
        End If
        'Check that all pages are loaded.
        If _FrmEstimate.clPlanner.Initialized = False Then
            _FrmEstimate.clPlanner.Initialize(False, False)
        End If

        Dim MyImG As System.Drawing.Bitmap = Nothing

        ' Each image branch saves the grid bitmap with the encoder matching the extension. Finally
        ' disposes the last bitmap even when Save throws.
        Select Case CurrentFormat
            Case ExportFormatPlanner.ImageBMP
                Try
                    MyImG = _FrmEstimate.GanttDataGrid1.GetBitmap()
                    If Not MyImG Is Nothing Then MyImG.Save(Filename, System.Drawing.Imaging.ImageFormat.Bmp)
                    If Not MyImG Is Nothing Then MyImG.Dispose()
                    MyImG = _FrmEstimate.GanttDataGrid1.GetBitmap()
                    If Not MyImG Is Nothing Then MyImG.Save(Filename, System.Drawing.Imaging.ImageFormat.Bmp)
                Catch ex As Exception
                    Return My.Resources.CannotExportPlanner + vbCrLf + vbCrLf + ex.Message
                Finally
                    If Not MyImG Is Nothing Then MyImG.Dispose()
                End Try

            Case ExportFormatPlanner.ImageJPG
                Try
                    MyImG = _FrmEstimate.GanttDataGrid1.GetBitmap()
                    If Not MyImG Is Nothing Then MyImG.Save(Filename, System.Drawing.Imaging.ImageFormat.Jpeg)
                    If Not MyImG Is Nothing Then MyImG.Dispose()
                    MyImG = _FrmEstimate.GanttDataGrid1.GetBitmap()
                    If Not MyImG Is Nothing Then MyImG.Save(Filename, System.Drawing.Imaging.ImageFormat.Jpeg)
                Catch ex As Exception
                    Return My.Resources.CannotExportPlanner + vbCrLf + vbCrLf + ex.Message
                Finally
                    If Not MyImG Is Nothing Then MyImG.Dispose()
                End Try

            Case ExportFormatPlanner.ImagePNG
                Try
                    MyImG = _FrmEstimate.GanttDataGrid1.GetBitmap()
                    If Not MyImG Is Nothing Then MyImG.Save(Filename, System.Drawing.Imaging.ImageFormat.Png)
                    If Not MyImG Is Nothing Then MyImG.Dispose()
                    MyImG = _FrmEstimate.GanttDataGrid1.GetBitmap()
                    If Not MyImG Is Nothing Then MyImG.Save(Filename, System.Drawing.Imaging.ImageFormat.Png)
                Catch ex As Exception
                    Return My.Resources.CannotExportPlanner + vbCrLf + vbCrLf + ex.Message
                Finally
                    If Not MyImG Is Nothing Then MyImG.Dispose()
                End Try

            Case ExportFormatPlanner.ImageTIFF
                Try
                    MyImG = _FrmEstimate.GanttDataGrid1.GetBitmap()
                    If Not MyImG Is Nothing Then MyImG.Save(Filename, System.Drawing.Imaging.ImageFormat.Tiff)
                    If Not MyImG Is Nothing Then MyImG.Dispose()
                    MyImG = _FrmEstimate.GanttDataGrid1.GetBitmap()
                    If Not MyImG Is Nothing Then MyImG.Save(Filename, System.Drawing.Imaging.ImageFormat.Tiff)
                Catch ex As Exception
                    Return My.Resources.CannotExportPlanner + vbCrLf + vbCrLf + ex.Message
                Finally
                    If Not MyImG Is Nothing Then MyImG.Dispose()
                End Try

            ' The .ppp format writes the Gantt control's own serialized data to the file.
            Case ExportFormatPlanner.KSProjectPlanner
                Try
                    _FrmEstimate.GanttDataGrid1.GanttControl.SerializeData(Filename)
                Catch ex As Exception
                    Return My.Resources.CannotExportPlanner + vbCrLf + vbCrLf + ex.Message
                End Try

            Case ExportFormatPlanner.MsProjectXML
                ' This branch alone uses the calendar, constraint and auto-schedule flags and the
                ' estimate's collapsed Gantt groups. A non-empty string returned by
                ' BuildMSProjectFile is treated as the error text.
                Dim InterfaceMSP As New GarvaNor.InterfaceMsProject
                Dim ErrorMSG As String = InterfaceMSP.BuildMSProjectFile(_FrmEstimate.GanttDataGrid1.GanttControl, ExportCalendars, ExportConstraints, SetAllToAutoSchedule, Filename, _FrmEstimate.MatchingEstimate.CollapsedGanttGroups)
                If ErrorMSG <> "" Then
                    Return My.Resources.CannotExportPlanner + vbCrLf + vbCrLf + ErrorMSG
                End If
        End Select

        ' This check applies to every format. An image branch whose bitmap was Nothing saved
        ' nothing, so it ends here as CannotExportPlanner.
        If Not IO.File.Exists(Filename) Then
            Return My.Resources.CannotExportPlanner
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Exports each selected report that has both a target path and a profile name. Selected
    ''' entries missing either one are skipped without a message. The first failure returns at once,
    ''' so later reports are not written. When ExportReports is False, it returns
    ''' CannotCreateReport.
    ''' </summary>
    Public Function XLMacro_ExportReportProfiles(ReportsSettings As ReportsInMacroSettings, RootPath As String) As String
        If Not ReportsSettings.ExportReports Then
            Return My.Resources.CannotCreateReport
        End If
        Dim ProfileName As String = ""
        Dim FilenameCreated As String = ""
        Try
            For TheReport As Integer = 0 To ReportsSettings.ExportThisReport.Length - 1
                If ReportsSettings.ExportThisReport(TheReport) Then
                    ' ExportWhere is trimmed and tested for emptiness before it is adapted. The
                    ' profile name is adapted first, then tested.
                    FilenameCreated = ReportsSettings.ExportWhere(TheReport).Trim
                    If FilenameCreated <> "" Then
                        ProfileName = _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(ReportsSettings.FromProfile(TheReport).Trim)
                        If ProfileName <> "" Then
                            'First, delete excel file!
                            Dim DeletedMsg As String = SafelyDeleteFileName(RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(FilenameCreated))
                            If DeletedMsg <> "" Then
                                Return DeletedMsg
                            End If
                            'Next, get extension from Filename.
                            Dim CurrentFormat As ExportFormat = GetFormatFromFilename(RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(FilenameCreated))
                            If CurrentFormat = -1 Then
                                Return My.Resources.WrongExcelExtension
                            End If
                            Dim ThisReport As SpreadsheetGear.IWorkbook = Nothing
                            ' ExportWithFormulas selects XlsxWithLocalFormulas; otherwise
                            ' XlsxWithoutFormulas is used. The saved file format still follows the
                            ' target extension.
                            If ReportsSettings.ExportWithFormulas(TheReport) Then
                                ThisReport = clReportsBase.GetReport(_FrmEstimate.MyAPI, _FrmEstimate.MatchingEstimate, "", ProfileName, Nothing, QDAPI.IExportType.XlsxWithLocalFormulas)
                            Else
                                ThisReport = clReportsBase.GetReport(_FrmEstimate.MyAPI, _FrmEstimate.MatchingEstimate, "", ProfileName, Nothing, QDAPI.IExportType.XlsxWithoutFormulas)
                            End If
                            If Not ThisReport Is Nothing Then
                                If CurrentFormat = ExportFormat.xls Then
                                    ThisReport.SaveAs(RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(FilenameCreated), SpreadsheetGear.FileFormat.Excel8)
                                Else
                                    ThisReport.SaveAs(RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(FilenameCreated), SpreadsheetGear.FileFormat.OpenXMLWorkbook)
                                End If
                            Else
                                Return My.Resources.CannotCreateReport
                            End If
                            If IO.File.Exists(RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(FilenameCreated)) = False Then
                                Return My.Resources.CannotCreateReport
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' ProfileName and FilenameCreated still hold the values of the report being processed
            ' when the exception occurred, so the message names that report.
            Return String.Format(My.Resources.CannotCreateProfileReport, ProfileName, RootPath + _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(FilenameCreated)) + vbCrLf + vbCrLf + ex.Message
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Exports the overhead workbook in one of two ways. A sheet list keeps only the listed sheets,
    ''' with values in place of formulas. ExportAllSheets keeps every sheet with its formulas, hides
    ''' the template sheets, and stores the file through
    ''' MelneRia.Utility.StoreWorkbookWithoutLocalFormulas.
    ''' </summary>
    Public Function XLMacro_ExportOverhead(Filename As String, SheetNamesToExport As String, ExportAllSheets As Boolean) As String
        Filename = _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(Filename)
        If Filename.Trim = "" Then
            Return My.Resources.CannotCreateOverheadWorkbook
        End If
        'First, delete excel file!
        Dim DeletedMsg As String = SafelyDeleteFileName(Filename)
        If DeletedMsg <> "" Then
            Return DeletedMsg
        End If
        'Next, get extension from Filename.
        Dim CurrentFormat As ExportFormat = GetFormatFromFilename(Filename)
        If CurrentFormat = -1 Then
            Return My.Resources.WrongExcelExtension
        End If

        ' Split on an empty string returns one empty entry, so UBound is 0 and the sheet-list
        ' branch is taken whenever ExportAllSheets is False.
        Dim SheetNames() As String = Split(SheetNamesToExport, "|")
        Try

            Dim SaveOverhead As SpreadsheetGear.IWorkbook = _FrmEstimate.MatchingEstimate.GetOverheadWorkbook
            If Not IsNothing(SheetNames) AndAlso UBound(SheetNames) >= 0 AndAlso Not ExportAllSheets Then
                'Look if some UserDefined name has been provided. If so, find associated sheets from Q
                For SheetFound As Integer = 0 To UBound(SheetNames)
                    ' An entry like '[Labour]' is replaced by the real name of the first non-user
                    ' sheet whose IV2 text, ignoring case, equals 'Labour', skipping the six
                    ' template sheets. A bracketed entry with no match is left as written and
                    ' keeps no sheet.
                    If Left(SheetNames(SheetFound), 1) = "[" Then
                        For OverheadWorkbookWorksheets As Integer = 0 To SaveOverhead.Worksheets.Count - 1
                            If clOverhead.IsUserSheet(SaveOverhead.Worksheets(OverheadWorkbookWorksheets)) = False Then
                                Dim UserDefinedName As String = SaveOverhead.Worksheets(OverheadWorkbookWorksheets).Cells("IV2").Text
                                If SheetNames(SheetFound).ToUpper = "[" + UserDefinedName.ToUpper + "]" Then
                                    Dim ActualSheetName As String = SaveOverhead.Worksheets(OverheadWorkbookWorksheets).Name.ToLower
                                    If ActualSheetName <> "workforce_template" AndAlso ActualSheetName <> "material_template" AndAlso ActualSheetName <> "timeframew_template" AndAlso ActualSheetName <> "timeframem_template" AndAlso ActualSheetName <> "listbox_template" AndAlso ActualSheetName <> "qdv_names" Then
                                        SheetNames(SheetFound) = SaveOverhead.Worksheets(OverheadWorkbookWorksheets).Name
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next
                ' Custom functions are registered for this copy, so overhead formulas are
                ' calculated before their values replace them.
                SaveOverhead = CopyPasteValuesOfASheet(SaveOverhead, SheetNames, CurrentFormat = ExportFormat.xlsx, True)
                ShowHeadingsAndGridlines(SaveOverhead)
                If CurrentFormat = ExportFormat.xls Then
                    SaveOverhead.SaveAs(Filename, SpreadsheetGear.FileFormat.Excel8)
                Else
                    SaveOverhead.SaveAs(Filename, SpreadsheetGear.FileFormat.OpenXMLWorkbook)
                End If
            Else
                SaveOverhead = CopyWorkbook(SaveOverhead, CurrentFormat = ExportFormat.xlsx, True)
                'Unprotect everything, hide template sheets.
                For allSheets As Integer = SaveOverhead.Worksheets.Count - 1 To 0 Step -1 'This way, that last sheet remains "active" (for risk matrix).
                    ' Every sheet is unprotected with an empty password. The six helper sheets are
                    ' hidden, matched by trimmed lower-case name.
                    SaveOverhead.Worksheets(allSheets).Unprotect("")
                    Select Case SaveOverhead.Worksheets(allSheets).Name.ToLower.Trim
                        Case "workforce_template" : SaveOverhead.Worksheets(allSheets).Visible = SpreadsheetGear.SheetVisibility.Hidden
                        Case "material_template" : SaveOverhead.Worksheets(allSheets).Visible = SpreadsheetGear.SheetVisibility.Hidden
                        Case "timeframew_template" : SaveOverhead.Worksheets(allSheets).Visible = SpreadsheetGear.SheetVisibility.Hidden
                        Case "timeframem_template" : SaveOverhead.Worksheets(allSheets).Visible = SpreadsheetGear.SheetVisibility.Hidden
                        Case "listbox_template" : SaveOverhead.Worksheets(allSheets).Visible = SpreadsheetGear.SheetVisibility.Hidden
                        Case "qdv_names" : SaveOverhead.Worksheets(allSheets).Visible = SpreadsheetGear.SheetVisibility.Hidden
                    End Select
                Next
                ShowHeadingsAndGridlines(SaveOverhead)
                ' This branch saves through StoreWorkbookWithoutLocalFormulas instead of SaveAs,
                ' passing the Filename and the copied workbook.
                MelneRia.Utility.StoreWorkbookWithoutLocalFormulas(Filename, SaveOverhead, True)
            End If
            If IO.File.Exists(Filename) = False Then
                Return My.Resources.CannotCreateOverheadWorkbook
            End If
        Catch ex As Exception
            Return My.Resources.CannotCreateOverheadWorkbook + vbCrLf + vbCrLf + ex.Message
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Exports one report profile to a path given by the caller, which is not prefixed with
    ''' RootPath here. It returns CannotCreateReport when GetReport yields Nothing.
    ''' </summary>
    Public Function XLMacro_ExportReport(Filename As String, ProfileName As String, WithFormulas As Boolean) As String
        Filename = _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(Filename)
        If Filename.Trim = "" Then
            Return My.Resources.CannotCreateReport
        End If
        'First, delete excel file!
        Dim DeletedMsg As String = SafelyDeleteFileName(Filename)
        If DeletedMsg <> "" Then
            Return DeletedMsg
        End If
        'Next, get extension from Filename.
        Dim CurrentFormat As ExportFormat = GetFormatFromFilename(Filename)
        If CurrentFormat = -1 Then
            Return My.Resources.WrongExcelExtension
        End If
        Try
            Dim Report As SpreadsheetGear.IWorkbook = Nothing
            If Not WithFormulas Then
                Report = clReportsBase.GetReport(_FrmEstimate.MyAPI, _FrmEstimate.MatchingEstimate, "", ProfileName, Nothing, QDAPI.IExportType.XlsxWithoutFormulas)
            Else
                Report = clReportsBase.GetReport(_FrmEstimate.MyAPI, _FrmEstimate.MatchingEstimate, "", ProfileName, Nothing, QDAPI.IExportType.XlsxWithLocalFormulas)
            End If
            If Not IsNothing(Report) Then
                If CurrentFormat = ExportFormat.xls Then
                    Report.SaveAs(Filename, SpreadsheetGear.FileFormat.Excel8)
                Else
                    Report.SaveAs(Filename, SpreadsheetGear.FileFormat.OpenXMLWorkbook)
                End If
            Else
                Return My.Resources.CannotCreateReport
            End If
        Catch ex As Exception
            Return My.Resources.CannotCreateReport + vbCrLf + vbCrLf + ex.Message
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Builds a one-sheet workbook listing the estimate's global variables and saves it as xls or
    ''' xlsx according to the extension.
    ''' </summary>
    Public Function XLMacro_ExportGlobalVariables(Filename As String) As String
        Filename = _FrmEstimate.MatchingEstimate.AdaptPathWithUserNameInternal(Filename)
        If Filename.Trim = "" Then
            Return My.Resources.CannotCreateGLVWorkbook
        End If
        'First, delete excel file!
        Dim DeletedMsg As String = SafelyDeleteFileName(Filename)
        If DeletedMsg <> "" Then
            Return DeletedMsg
        End If
        'Next, get extension from Filename.
        Dim CurrentFormat As ExportFormat = GetFormatFromFilename(Filename)
        If CurrentFormat = -1 Then
            Return My.Resources.WrongExcelExtension
        End If

        Try
            ' A fresh workbook set in the application culture. Workbooks.Add supplies the default
            ' sheet that is addressed as Worksheets(0).
            Dim RawGVL As SpreadsheetGear.IWorkbook = SpreadsheetGear.Factory.GetWorkbookSet(System.Globalization.CultureInfo.GetCultureInfo(My.Application.Culture.Name)).Workbooks.Add()
            Dim GlobalVariables As Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo) = _FrmEstimate.MatchingEstimate.GetGlobalVariables(-1)
            ' Row 0 holds the header NAME, VALUE, TYPE, ACCESS, and variables start at row 1 in
            ' dictionary order. For example, three variables fill rows 1 to 3.
            Dim CurrentRow As Integer = 1
            RawGVL.Worksheets(0).Cells(0, 0).Value = "NAME"
            RawGVL.Worksheets(0).Cells(0, 1).Value = "VALUE"
            RawGVL.Worksheets(0).Cells(0, 2).Value = "TYPE"
            RawGVL.Worksheets(0).Cells(0, 3).Value = "ACCESS"
            For Each GVLItem As KeyValuePair(Of String, QDAPI.Estimate.GlobalVarInfo) In GlobalVariables
                RawGVL.Worksheets(0).Cells(CurrentRow, 0).Value = GVLItem.Value.VarName
                RawGVL.Worksheets(0).Cells(CurrentRow, 1).Value = GVLItem.Value.Value
                ' Type and access are written as enum names through ToString, not as numbers.
                RawGVL.Worksheets(0).Cells(CurrentRow, 2).Value = GVLItem.Value.VarType.ToString
                RawGVL.Worksheets(0).Cells(CurrentRow, 3).Value = GVLItem.Value.Access.ToString
                CurrentRow += 1
            Next
            ShowHeadingsAndGridlines(RawGVL)
            If CurrentFormat = ExportFormat.xls Then
                RawGVL.SaveAs(Filename, SpreadsheetGear.FileFormat.Excel8)
            Else
                RawGVL.SaveAs(Filename, SpreadsheetGear.FileFormat.OpenXMLWorkbook)
            End If

            If IO.File.Exists(Filename) = False Then
                Return My.Resources.CannotCreateGLVWorkbook
            End If
        Catch ex As Exception
            Return My.Resources.CannotCreateGLVWorkbook + vbCrLf + vbCrLf + ex.Message
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Rewrites FileName, which is passed ByRef, to a path in a GUIDSmall subfolder of the temp
    ''' directory, and asks the macro owner to write the macro stored under Header + GUIDSmall
    ''' there. For example, 'ab12' and 'Book.xlsm' give %TEMP%\ab12\Book.xlsm. It returns True on
    ''' failure and False on success.
    ''' </summary>
    Public Function ExpandExcelFile(Header As String, ByRef FileName As String, GUIDSmall As String) As Boolean
        Dim Result As Boolean = False
        Dim DeflatedName As String = IO.Path.Combine(IO.Path.GetTempPath + GUIDSmall, FileName)
        FileName = DeflatedName.Trim
        Try
            ' A failure from GetMacro is shown in a message box here and signalled only through
            ' the True result. FileName has already been rewritten by then.
            CType(_FrmEstimate.MacroOwner, Ixdaza.Macro.IMacroContainer).GetMacro(Header + GUIDSmall, DeflatedName, True)
        Catch ex As Exception
            MdlCommonQDV.MsgBox(String.Format(My.Resources.UnableToGetFile, FileName, vbCrLf) + vbCrLf + vbCrLf + ex.Message + "!", MsgBoxStyle.Exclamation)
            Result = True
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Every method depends on the form stored here, so a Nothing argument would make every later
    ''' call fail.
    ''' </summary>
    Public Sub New(FrmEstimateImage As frmEstimate)
        _FrmEstimate = FrmEstimateImage
    End Sub
End Class

End Namespace
