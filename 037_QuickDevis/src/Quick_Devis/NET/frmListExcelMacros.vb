' Lets the user manage the Excel macro definitions available to an estimate and run them. A macro
' either lives inside the estimate, stored through `MacroOwner` under a "#EXCEL#XLMACRO…" key, or
' is an external settings file listed in "QDVMacroList.xml" in the user profile folder.
' `RefreshTheList` rebuilds the list view from both sources. `SaveToFile` writes only the external
' entries back, and only after `_WasChanged` has been set. Each list row holds three columns:
' display name, then the full path or estimate key, then the root path. The image index marks
' where the row lives: 0 for inside the estimate, 1 for an external file.
Imports LorsaTro.Common
Imports MelneRia
Imports Ixdaza.Macro

Namespace Quick_Devis.NET
Public Class frmListExcelMacros

#Region "Global variables"

    ''' <summary>
    ''' Owning estimate form; gives access to the API, the macro store (`MacroOwner`) and the macro
    ''' runner.
    ''' </summary>
    Private _FrmEstimate As frmEstimate
    ''' <summary>
    ''' Set by any edit to the external entries; `SaveToFile` writes nothing while it is False, and
    ''' it is never reset here.
    ''' </summary>
    Private _WasChanged As Boolean = False
    ''' <summary>
    ''' Joined directly to "QDVMacroList.xml" with no separator added, so this path must already end
    ''' with one.
    ''' </summary>
    Private _QDVUserPath As String = ""
    ''' <summary>
    ''' While True, `RefreshTheList` returns without touching the list.
    ''' </summary>
    Private PreventFromLoading As Boolean = False
    ''' <summary>
    ''' Working array used as the XML (de)serialization target for the external macro list; it must
    ''' hold an array instance before `GetType` is called on it.
    ''' </summary>
    Dim ListOfMacros() As frmEstimate.MacroDefinitions = Nothing
    Dim LastIndexInt, LastIndexExt As Integer
    ''' <summary>
    ''' Shared settings object where the window size is kept between sessions.
    ''' </summary>
    Dim Settings As QDAPI.QDVSettingsMain

#End Region

#Region "Form initialisation & closing"

    Public Sub New(ByVal FrmEstimateImage As frmEstimate)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _FrmEstimate = FrmEstimateImage
        ' Must be read before any load or save of the macro list file, since every file path is
        ' built from it.
        _QDVUserPath = _FrmEstimate.MyAPI.GetUserProfilePath
        Settings = _FrmEstimate.MyAPI.QDVModuleSettings


        ' A stored size of -1 means no size has been saved yet, so the designer size is kept.
        Me.Width = If(Settings.ListExcelMacrosWidth <> -1, Settings.ListExcelMacrosWidth, Me.Width)
        Me.Height = If(Settings.ListExcelMacrosHeight <> -1, Settings.ListExcelMacrosHeight, Me.Height)
        ' Pulls the restored bounds back onto a visible screen in case the saved size or position
        ' no longer fits the current display.
        Me.Bounds = CommonUtility.ConstrainToScreen(Me.Bounds)

    End Sub

    ''' <summary>
    ''' Stores the final size so the constructor can restore it next time the form opens.
    ''' </summary>
    Private Sub ListExcelMacros_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Settings.ListExcelMacrosWidth = Me.Width
        Settings.ListExcelMacrosHeight = Me.Height
    End Sub

    Private Sub frmListExcelMacros_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Saves only when the user closes the window, not when the application or system shuts it
        ' down.
        If e.CloseReason = CloseReason.UserClosing Then
            SaveToFile()
        End If
    End Sub

    Private Sub frmListExcelMacros_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Label editing is turned off; renaming goes through `RenameMacroToolStripMenuItem_Click`
        ' so that name deduplication and the estimate update both run.
        LstFiles.LabelEdit = False
        RefreshTheList()
    End Sub

#End Region

#Region "Various buttons and menus"

    ''' <summary>
    ''' Opens the settings editor for the selected macro. An estimate-stored macro is first
    ''' extracted to a temporary file, and its key is passed along so the editor can tell it came
    ''' from the estimate.
    ''' </summary>
    Private Sub ButtonEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditMacroToolStripMenuItem.Click
        If LstFiles.SelectedItems.Count > 0 Then
            Dim MacroName As String
            Dim FullPath As String
            Dim RootPath As String
            Dim XmlSettingFile As String


            MacroName = LstFiles.SelectedItems(0).SubItems(0).Text
            FullPath = LstFiles.SelectedItems(0).SubItems(1).Text
            RootPath = LstFiles.SelectedItems(0).SubItems(2).Text
            XmlSettingFile = ""


            ' The path column of an estimate-stored row holds its "XLMACRO…" key rather than a
            ' disk path.
            If Strings.Left(FullPath.Trim, 7) = "XLMACRO" Then
                Dim TempFile As String
                TempFile = _FrmEstimate.MyAPI.GetQdvTempFileName("qdvxlmacro", "QDVtemp_", False)

                Dim Preffix As String = "#EXCEL#"
                ' Keeps the estimate key (without the "#EXCEL#" prefix) so the settings form
                ' receives it; it stays empty for external files.
                XmlSettingFile = FullPath.Trim

                Try
                    _FrmEstimate.MacroOwner.GetMacro(Preffix & XmlSettingFile, TempFile, True)
                Catch ex As Exception
                    MsgBox(My.Resources.Resources.UnableToGetXLMacro & vbCrLf & vbCrLf & ex.Message & "!", MsgBoxStyle.Exclamation, "", 0)
                    Exit Sub
                End Try

                ' From here on, the extracted temporary copy stands in for the file path.
                FullPath = TempFile

            End If

            Dim IsFileThere As Boolean = False

            ' Any error while checking the path is swallowed and treated as a missing file.
            Try
                If IO.File.Exists(FullPath) Then
                    IsFileThere = True
                End If
            Catch ex As Exception

            End Try

            If IsFileThere = True Then
                Dim FrmSettings As New frmExcelMacrosSettings(_FrmEstimate, MacroName, FullPath, RootPath, XmlSettingFile)
                FrmSettings.ShowDialog(Me)
            Else
                MsgBox(String.Format(My.Resources.Resources.UnableToFindMacroFile, FullPath), MsgBoxStyle.Exclamation, "", 0)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Creates a new external macro settings file filled with default values, then adds it to the
    ''' list as an external row with an empty root path.
    ''' </summary>
    Private Sub NewMacroToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewMacroToolStripMenuItem.Click
        'Si New macro on crée le fichier XML associé à la macro à l'endroit dicté
        'Pour l'instant seulement enregistrement

        Dim SaveFileD As New SaveFileDialog

        SaveFileD.Title = My.Resources.Resources.EnterFileNameForMacros
        SaveFileD.Filter = My.Resources.Resources.PatternForXLMacros
        SaveFileD.CheckFileExists = False
        SaveFileD.CheckPathExists = True
        SaveFileD.FilterIndex = 0

        If SaveFileD.ShowDialog() = DialogResult.OK Then
            Dim NewName As String
            Try
                ' Every export section starts switched off and every target path starts empty, so
                ' the new macro exports nothing until it is edited.
                Dim SaveFile As New clRunExcelMacros.MacroSettings
                SaveFile.FileContainingMacro = ""
                SaveFile.MacroName = IO.Path.GetFileNameWithoutExtension(SaveFileD.FileName)
                SaveFile.OpenResultFrom = ""
                SaveFile.CopyMacroFirstTo = ""
                SaveFile.MustOpenResultFrom = False
                SaveFile.MustCopyMacroFirst = False
                SaveFile.MustUseTemporaryFile = False
                SaveFile.DisplayProcess = clRunExcelMacros.WhenToDisplayProcess.AtStartup

                SaveFile.WBSSettings.ExportWhat = clRunExcelMacros.ExportWBSType.WholeWBS
                SaveFile.WBSSettings.ExportWBS = False

                SaveFile.BOQSettings.ExportWhere = ""
                SaveFile.BOQSettings.SortOfBOQ = clRunExcelMacros.WhatInBOQ.FinalDocument
                SaveFile.BOQSettings.ExportBOQ = False

                SaveFile.MinuteSettings.ExportWhere = ""
                SaveFile.MinuteSettings.ExportWhat = clRunExcelMacros.WhichColumns.VisibleColumns
                SaveFile.MinuteSettings.ExportMinute = False

                SaveFile.NomenclaturesSettings.ExportWhere = ""
                SaveFile.NomenclaturesSettings.ExportNomenclatures = False
                SaveFile.NomenclaturesSettings.GroupBy = "Manufacturer"
                SaveFile.NomenclaturesSettings.SortBy = ""
                SaveFile.NomenclaturesSettings.Filter = QDAPI.Estimate.NomenFilterIDs.All
                SaveFile.NomenclaturesSettings.Color = QDAPI.Estimate.ColorMarking.None
                SaveFile.NomenclaturesSettings.Mode = QDAPI.Estimate.NomenModeIds.Nomenclature
                SaveFile.NomenclaturesSettings.Scope = ""
                SaveFile.NomenclaturesSettings.IncludeOverheadMinute = False

                SaveFile.PlannerSettings.ExportWhere = ""
                SaveFile.PlannerSettings.ExportCalendar = False
                SaveFile.PlannerSettings.ExportConstraints = False
                SaveFile.PlannerSettings.SetAllTasksToAutoSchedule = False
                SaveFile.PlannerSettings.ExportPlanner = False

                SaveFile.OverheadSettings.ExportWhere = ""
                SaveFile.OverheadSettings.ExportAllSheets = False
                SaveFile.OverheadSettings.SheetsToExport = ""
                SaveFile.OverheadSettings.ExportOverhead = False

                ' An empty reports structure is assigned so the serializer has an instance to
                ' write.
                Dim FakeStruct As New clRunExcelMacros.ReportsInMacroSettings
                SaveFile.ReportsSettings = FakeStruct

                SaveFile.GlobalVariablesSettings.ExportWhere = ""
                SaveFile.GlobalVariablesSettings.ExportGlobalVariables = False

                Dim TempFile As String
                TempFile = _FrmEstimate.MyAPI.GetQdvTempFileName("xml", "QDVtemp_", False)
                ' The settings are written first as XML to a temporary file, which is then packed
                ' into the chosen file.
                Dim writer As New System.IO.StreamWriter(TempFile)
                Dim x = New System.Xml.Serialization.XmlSerializer(SaveFile.GetType)
                x.Serialize(writer, SaveFile)

                writer.Close()

                ' Packs the temporary XML into the user-chosen file under the entry name
                ' "Settings.xml"; a non-zero return is treated as failure.
                Dim z = _FrmEstimate.MyAPI.CompressFiles(TempFile, SaveFileD.FileName, "Settings.xml", "", False, False)
                If z <> 0 Then
                    MsgBox(String.Format(My.Resources.Resources.CannotSaveTo, SaveFileD.FileName), MsgBoxStyle.Critical, "", 0)
                    Exit Sub
                End If
            Catch ex As Exception
                MsgBox(String.Format(My.Resources.Resources.CannotSaveTo, SaveFileD.FileName) & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "", 0)
                Exit Sub
            End Try

            ' The display name comes from the file name, with a "~n" suffix added if that name is
            ' already taken.
            NewName = AdaptNameIfAlreadyExistsInList(IO.Path.GetFileNameWithoutExtension(SaveFileD.FileName))

            Dim TmpListItem As ListViewItem = LstFiles.Items.Add(NewName, 1)
            TmpListItem.SubItems.Add(SaveFileD.FileName)
            TmpListItem.SubItems.Add("")
            TmpListItem.Selected = True
            _WasChanged = True
        End If
    End Sub

    ''' <summary>
    ''' Adds an existing external macro settings file to the list, rejecting one whose path is
    ''' already listed.
    ''' </summary>
    Private Sub LoadMacroToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LoadMacroToolStripMenuItem.Click
        ' Blocks list rebuilding while the dialog is open; the `Finally` block clears the flag on
        ' every exit, including the early `Exit Sub` for duplicates.
        Me.PreventFromLoading = True
        Try
            Dim OpenFileD As New OpenFileDialog

            OpenFileD.Title = My.Resources.Resources.SelectFileExcelMacroSettings
            OpenFileD.Filter = My.Resources.Resources.PatternForXLMacros
            OpenFileD.CheckFileExists = True
            OpenFileD.CheckPathExists = True
            OpenFileD.FilterIndex = 0

            If OpenFileD.ShowDialog() = DialogResult.OK Then
                Dim MacroName As String = IO.Path.GetFileNameWithoutExtension(OpenFileD.FileName)
                ' Only the lowered full path (`FullPathFromFile`) is used for the duplicate check;
                ' this lowered name is not used afterwards.
                Dim MacroNameFromFile As String = IO.Path.GetFileNameWithoutExtension(OpenFileD.FileName).ToLower
                Dim FullPathFromFile As String = OpenFileD.FileName.ToLower
                Dim AlreadyIn As Boolean = False
                For Each DefinedMacro As ListViewItem In LstFiles.Items
                    ' The duplicate test compares full paths without regard to case, so the same
                    ' file under a different case is still caught, and the existing row gets
                    ' selected for the user.
                    If DefinedMacro.SubItems(1).Text.Trim.ToLower = FullPathFromFile Then
                        DefinedMacro.Selected = True
                        AlreadyIn = True
                        Exit For
                    End If
                Next

                If AlreadyIn = True Then
                    MsgBox(String.Format(My.Resources.Resources.ExcelMacroAlreadyExists, OpenFileD.FileName), MsgBoxStyle.Information, My.Resources.Resources.MacroAlreadyExists, 0)
                    Exit Sub
                End If

                MacroName = AdaptNameIfAlreadyExistsInList(MacroName)
                Dim TmpListItem As ListViewItem = LstFiles.Items.Add(MacroName, 1)
                TmpListItem.SubItems.Add(OpenFileD.FileName)
                TmpListItem.SubItems.Add("")
                TmpListItem.Selected = True
                _WasChanged = True
            End If
        Finally
            Me.PreventFromLoading = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns `NameToAdapt` unchanged if no row has that text (trimmed, case-insensitive).
    ''' Otherwise it returns `NameToAdapt` with the first free "~n" suffix, n from 1 to 1000.
    ''' Example: rows "Report" and "report~1" make "Report" come back as "Report~2", keeping the
    ''' caller's casing.
    ''' </summary>
    Private Function AdaptNameIfAlreadyExistsInList(ByVal NameToAdapt As String) As String
        'Doit rendre un nom qui n'existe pas dans la liste actuelle, à partir du nom base
        Dim FirstName As String = NameToAdapt.ToLower
        Dim AlreadyIn As Boolean = False
        For Each DefinedMacro As ListViewItem In LstFiles.Items
            If DefinedMacro.Text.Trim.ToLower = FirstName Then
                AlreadyIn = True
            End If
        Next

        If AlreadyIn = True Then
            Dim CounterFindName As Integer = 0
            ' If every suffix up to ~1000 is taken, the loop ends with `CounterFindName` at 1000
            ' and that suffix is returned.
            For Index As Integer = 1 To 1000
                CounterFindName = Index
                Dim FoundIt As Boolean = False
                For Each DefinedMacro As ListViewItem In LstFiles.Items
                    If DefinedMacro.Text.Trim.ToLower = FirstName & "~" & Index.ToString Then
                        FoundIt = True
                        Exit For
                    End If
                Next
                If FoundIt = False Then Exit For
            Next
            Return NameToAdapt & "~" & CounterFindName.ToString
        Else
            Return NameToAdapt
        End If

    End Function

    Private Sub DeleteToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DeleteToolStripMenuItem.Click
        DeleteSelectedMacro(False)
    End Sub

    ''' <summary>
    ''' Removes the selected row. An estimate-stored row (image 0) is also removed from the estimate
    ''' through `MacroOwner`. An external row (image 1) is only dropped from the list, and the list
    ''' file is saved at once; the file on disk stays. `NoQuestion` skips the confirmation.
    ''' </summary>
    Private Sub DeleteSelectedMacro(ByVal NoQuestion As Boolean)

        Dim CurrentList As ListView = LstFiles

        If CurrentList.SelectedItems.Count > 0 Then
            Dim MacroName As String
            Dim FullPath As String
            Dim RootPath As String

            MacroName = CurrentList.SelectedItems(0).SubItems(0).Text
            FullPath = CurrentList.SelectedItems(0).SubItems(1).Text
            RootPath = ""

            Dim MsgToDisplay As String = ""
            Dim SpecialPath As String = ""
            ' `SpecialPath` is filled only for estimate rows, and it picks which removal branch
            ' runs below.
            If CurrentList.SelectedItems(0).ImageIndex = 0 Then
                MsgToDisplay = String.Format(My.Resources.Resources.WantToRemoveMacro, MacroName)
                SpecialPath = FullPath.Trim
            ElseIf CurrentList.SelectedItems(0).ImageIndex = 1 Then
                ' For external rows the prompt adds that the file on disk will not be deleted.
                MsgToDisplay = String.Format(My.Resources.Resources.WantToRemoveMacro, MacroName) & vbCrLf & vbCrLf & String.Format(My.Resources.Resources.ThisWontRemoveTheFile, FullPath)
            End If

            Dim ReturnVal As MsgBoxResult = MsgBoxResult.No
            If NoQuestion = False Then
                ' `DefaultButton2` makes No the default answer, so pressing Enter does not delete.
                ReturnVal = MsgBox(MsgToDisplay, MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, My.Resources.Resources.RemoveMacroSettings, MsgBoxResult.Yes)
            Else
                ReturnVal = MsgBoxResult.Yes
            End If

            If ReturnVal = MsgBoxResult.Yes Then

                ' External branch: the list file is rewritten right away instead of waiting for
                ' the form to close.
                If SpecialPath = "" Then
                    CurrentList.SelectedItems(0).Remove()
                    _WasChanged = True
                    SaveToFile()
                Else
                    Dim Preffix As String = "#EXCEL#"

                    Try
                        ' The row is removed only after the estimate removal succeeds, so a
                        ' failure leaves the list and the estimate consistent.
                        _FrmEstimate.MacroOwner.RemoveMacro(Preffix & SpecialPath)
                        CurrentList.SelectedItems(0).Remove()
                    Catch ex As Exception
                        MsgBox(My.Resources.Resources.UnableToRemoveMacroFromEstimate & vbCrLf & vbCrLf & ex.Message & "!", MsgBoxStyle.Exclamation, "", 0)
                        Exit Sub
                    End Try

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves the selected external macro into the estimate. It stores the macro under a new key,
    ''' marks the estimate as needing a save, drops the external row and reloads the list so the
    ''' macro reappears as an estimate row.
    ''' </summary>
    Private Sub InEstimateToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InEstimateToolStripMenuItem.Click
        If LstFiles.SelectedItems.Count > 0 Then

            Dim ListItemSelected As ListViewItem = LstFiles.SelectedItems(0)

            Dim MacroName As String = LstFiles.SelectedItems(0).Text.Trim
            Dim FullPath As String = ListItemSelected.SubItems(1).Text.Trim
            Dim RootPath As String = ListItemSelected.SubItems(2).Text.Trim
            Dim IsError As Boolean = False

            ' An empty path or any error while checking the file counts as a missing file.
            If FullPath.Trim = "" Then
                IsError = True
            Else
                Try
                    If IO.File.Exists(FullPath.Trim) = False Then
                        IsError = True
                    End If
                Catch ex As Exception
                    IsError = True
                End Try
            End If

            If IsError = True Then
                MsgBox(String.Format(My.Resources.Resources.UnableToFindMacroFile, FullPath), MsgBoxStyle.Exclamation, "", 0)
                Exit Sub
            End If

            ' Builds the key as "XLMACRO" followed by the 32 uppercase hex digits of a fresh GUID
            ' with the dashes removed; the "XLMACRO" start is what other handlers test to
            ' recognise estimate rows.
            Dim NewGUID As String = Guid.NewGuid.ToString
            NewGUID = NewGUID.Replace("-", "")
            NewGUID = NewGUID.Trim.ToUpper
            NewGUID = "XLMACRO" & NewGUID

            Dim Preffix As String = "#EXCEL#"

            Try
                ' The stored value is "name|rootpath", the format `RefreshTheList` splits on "|"
                ' when it reads estimate macros back.
                _FrmEstimate.MacroOwner.SaveMacro(Preffix & NewGUID, FullPath.Trim, ListItemSelected.Text.Trim & "|" & RootPath)
                _FrmEstimate.MatchingEstimate.MustBeSaved = True
            Catch ex As Exception
                MsgBox(My.Resources.Resources.UnableToSaveMacroToEstimate & vbCrLf & vbCrLf & ex.Message & "!", MsgBoxStyle.Exclamation, "", 0)
                Exit Sub
            End Try

            ' Runs only after a successful save. The row is still external (image 1), so this
            ' removes it from the list and rewrites the list file. The rebuild that follows then
            ' shows the macro from the estimate.
            Call DeleteSelectedMacro(True)
            Call RefreshTheList()

            MsgBox(String.Format(My.Resources.Resources.MacroStoredToEstimate, MacroName) & vbCrLf & vbCrLf & _
                                              String.Format(My.Resources.Resources.ExternalFileStillOnDisk, FullPath), MsgBoxStyle.Information, "", 0)

        End If
    End Sub

    ''' <summary>
    ''' Extracts the selected estimate macro to a temporary file and copies it to the chosen
    ''' location, overwriting any file already there; the menu item is enabled only for estimate
    ''' rows.
    ''' </summary>
    Private Sub ExportToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportToolStripMenuItem.Click
        'Si macro de l'estimation : copie le fichier correspondant, hors de l'estimation
        If LstFiles.SelectedItems.Count > 0 Then
            Dim ListItemSelected As ListViewItem = LstFiles.SelectedItems(0)
            Dim SaveFileD As New SaveFileDialog
            SaveFileD.Title = My.Resources.Resources.EnterFileNameForMacros
            SaveFileD.Filter = My.Resources.Resources.PatternForXLMacros
            SaveFileD.CheckFileExists = False
            SaveFileD.CheckPathExists = True
            SaveFileD.FilterIndex = 0

            If SaveFileD.ShowDialog() = DialogResult.OK Then
                Dim MacroName As String = ListItemSelected.Text.Trim
                Dim RootPath As String = ListItemSelected.SubItems(2).Text.Trim
                Dim FullPath As String = ListItemSelected.SubItems(1).Text.Trim
                Dim TempFile As String = _FrmEstimate.MyAPI.GetQdvTempFileName("qdvxlmacro", "QDVtemp_", False)
                Dim Preffix As String = "#EXCEL#"
                Try
                    ' The path column of an estimate row holds its key, so prefixing "#EXCEL#"
                    ' gives the store key.
                    _FrmEstimate.MacroOwner.GetMacro(Preffix & FullPath, TempFile, True)
                Catch ex As Exception
                    MsgBox(My.Resources.Resources.UnableToGetXLMacro & vbCrLf & vbCrLf & ex.Message & "!", MsgBoxStyle.Exclamation, "", 0)
                    Exit Sub
                End Try

                'Copy the file
                Dim IsFileThere As Boolean = False

                Try
                    If IO.File.Exists(TempFile) = True Then
                        IsFileThere = True
                    End If
                Catch ex As Exception

                End Try

                If IsFileThere = True Then
                    Try
                        IO.File.Copy(TempFile, SaveFileD.FileName, True)
                    Catch ex As Exception
                        MsgBox(String.Format(My.Resources.Resources.CannotCreateMacroFile, SaveFileD.FileName) & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "", 0)
                        Exit Sub
                    End Try

                    MsgBox(String.Format(My.Resources.Resources.MacroHasBeenExported, MacroName, SaveFileD.FileName), MsgBoxStyle.Information, "", 0)

                Else
                    MsgBox(String.Format(My.Resources.Resources.UnableToFindMacroFile, TempFile), MsgBoxStyle.Exclamation, "", 0)
                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Renames the selected row after deduplicating the new name. For estimate rows, the name
    ''' stored in the estimate is updated too, and the old name is put back if that update fails.
    ''' </summary>
    Private Sub RenameMacroToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RenameMacroToolStripMenuItem.Click

        If LstFiles.SelectedItems.Count > 0 Then
            Dim OldName As String = LstFiles.SelectedItems(0).Text
            Dim NewName As String = InputBox(Prompt:="New name:", Title:="Enter New Name", DefaultResponse:=OldName)

            ' Cancelling the input box gives an empty string, which leaves the name unchanged.
            If NewName <> "" Then
                'Analyze that there is not the same name in the list, else add the same as the file, or a counter until the name is available
                LstFiles.SelectedItems(0).Text = "................"
                NewName = AdaptNameIfAlreadyExistsInList(NewName)
                LstFiles.SelectedItems(0).Text = NewName

                ' Padding with spaces guarantees at least seven characters before comparing with
                ' "XLMACRO"; rows that do not start with it are external and only need the list
                ' file saved later.
                If Strings.Left(LstFiles.SelectedItems(0).SubItems(1).Text & Space(10), 7) <> "XLMACRO" Then
                    _WasChanged = True
                Else
                    Dim Preffix As String = "#EXCEL#"
                    Dim SearchKey As String = LstFiles.SelectedItems(0).SubItems(1).Text.Trim

                    Try
                        ' The estimate entry is renamed by storing "newname|rootpath", matching
                        ' the value format written by `InEstimateToolStripMenuItem_Click`.
                        _FrmEstimate.MacroOwner.RenameMacro(Preffix & LstFiles.SelectedItems(0).SubItems(1).Text, NewName & "|" & LstFiles.SelectedItems(0).SubItems(2).Text.Trim)
                        _FrmEstimate.MatchingEstimate.MustBeSaved = True
                    Catch ex As Exception
                        LstFiles.SelectedItems(0).Text = OldName
                        MsgBox(My.Resources.Resources.UnableToRenameMacroInEstimate & vbCrLf & vbCrLf & ex.Message & "!", MsgBoxStyle.Exclamation, "", 0)
                        Exit Sub
                    End Try

                End If

            End If

        End If

    End Sub

#End Region

#Region "Lists"

    ''' <summary>
    ''' Enables the commands that fit the selected row: "in estimate" only for external rows and
    ''' "export" only for estimate rows. With nothing selected, every row command and Run is
    ''' disabled.
    ''' </summary>
    Private Sub LstFiles_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LstFiles.SelectedIndexChanged


        If LstFiles.SelectedItems.Count > 0 Then

            Dim ListItemSelected As ListViewItem = LstFiles.SelectedItems(0)

            If ListItemSelected.ImageIndex = 0 Then
                'Saved in Estimate
                InEstimateToolStripMenuItem.Enabled = False
                ExportToolStripMenuItem.Enabled = True
            ElseIf ListItemSelected.ImageIndex = 1 Then
                'Saved externally
                InEstimateToolStripMenuItem.Enabled = True
                ExportToolStripMenuItem.Enabled = False
            End If
            EditMacroToolStripMenuItem.Enabled = True
            DeleteToolStripMenuItem.Enabled = True
            RenameMacroToolStripMenuItem.Enabled = True
            ButtonRun.Enabled = True

        Else
            EditMacroToolStripMenuItem.Enabled = False
            DeleteToolStripMenuItem.Enabled = False
            InEstimateToolStripMenuItem.Enabled = False
            ExportToolStripMenuItem.Enabled = False
            RenameMacroToolStripMenuItem.Enabled = False
            ButtonRun.Enabled = False

        End If

    End Sub

#End Region

#Region "File management"

    ''' <summary>
    ''' Replaces `ListOfMacros` with the contents of the list file if it exists. A parse error is
    ''' swallowed and leaves the array as it was. The serializer type is taken from the current
    ''' array, so the caller must have assigned one first.
    ''' </summary>
    Private Sub Deserialize()
        If IO.File.Exists(_QDVUserPath & "QDVMacroList.xml") Then
            Dim Reader As New System.IO.StreamReader(_QDVUserPath & "QDVMacroList.xml")
            Dim x As New System.Xml.Serialization.XmlSerializer(ListOfMacros.GetType)
            Try
                ListOfMacros = x.Deserialize(Reader)
            Catch
            End Try
            Reader.Close()
        End If

    End Sub

    ''' <summary>
    ''' Overwrites the list file with the current `ListOfMacros`; write errors are not caught here.
    ''' </summary>
    Private Sub Serialize()
        Dim Write As New System.IO.StreamWriter(_QDVUserPath & "QDVMacroList.xml")
        Dim x As New System.Xml.Serialization.XmlSerializer(ListOfMacros.GetType)
        x.Serialize(Write, ListOfMacros)
        Write.Close()
    End Sub

    ''' <summary>
    ''' Rebuilds the list view, first with the estimate macros (image 0) and then with the external
    ''' entries read from the list file.
    ''' </summary>
    Private Sub RefreshTheList()
        'Main function

        If Me.PreventFromLoading = False Then

            LstFiles.Items.Clear()

            Dim AllMacros As Dictionary(Of String, String) = _FrmEstimate.MacroOwner.GetAllMacros
            For Each oneMacro As KeyValuePair(Of String, String) In AllMacros
                ' Only entries whose key contains "#EXCEL#" are Excel macros; other macro kinds in
                ' the same store are skipped.
                If InStr(oneMacro.Key, "#EXCEL#", CompareMethod.Binary) <> 0 Then
                    'Mis en EXCEL => on le met
                    Dim pos() As String = Split(oneMacro.Value.Trim, "|")
                    Dim TmpLstDoc As ListViewItem = LstFiles.Items.Add(pos(0).Trim, 0)
                    ' Characters from position 8 onward drop the 7-character "#EXCEL#" prefix,
                    ' leaving the "XLMACRO…" key as the path column.
                    TmpLstDoc.SubItems.Add(Mid(oneMacro.Key, 8))
                    TmpLstDoc.SubItems.Add(pos(1).Trim)

                End If
            Next

            'Read the serialization file containing macro names, path and root paths
            ReDim ListOfMacros(0)
            Deserialize()
            If IsNothing(ListOfMacros) = False Then
                ' Skips the single placeholder element left when no file was read.
                If (ListOfMacros(0).FullPath <> "" Or ListOfMacros(0).Name <> "") Then
                    'Into files
                    For Index As Integer = 0 To UBound(ListOfMacros)
                        ' The image index is recomputed from the path: an empty path gives 0,
                        ' otherwise 1.
                        ListOfMacros(Index).ImgIndex = If(ListOfMacros(Index).FullPath = "", 0, 1)
                        Dim TmpLstDoc As ListViewItem = LstFiles.Items.Add(ListOfMacros(Index).Name, ListOfMacros(Index).ImgIndex)
                        TmpLstDoc.SubItems.Add(ListOfMacros(Index).FullPath)
                        TmpLstDoc.SubItems.Add(ListOfMacros(Index).RootPath)
                        LastIndexExt = Index
                    Next
                    ' The first row gets selected, which can be an estimate row when estimate
                    ' macros are listed first.
                    LstFiles.Items(0).Selected = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Persists only the external rows, those whose path column does not start with "XLMACRO", to
    ''' the list file, and only if something changed. When no external rows remain, the file is
    ''' deleted instead; delete errors are ignored.
    ''' </summary>
    Private Sub SaveToFile()
        If _WasChanged = True Then
            'Save modifications (but just the external files)
            If LstFiles.Items.Count > 0 Then

                Dim ExistsExt As Integer = 0
                For Each FoundFiles As ListViewItem In LstFiles.Items
                    ' First pass counts the external rows so the array can be sized exactly.
                    ' Example: 3 rows with one "XLMACRO…" key give `ExistsExt` = 2 and an array
                    ' sized 0 to 1.
                    If Strings.Left(FoundFiles.SubItems(1).Text & Space(10), 7) <> "XLMACRO" Then
                        ExistsExt = ExistsExt + 1
                    End If
                Next
                If ExistsExt > 0 Then
                    ReDim ListOfMacros(ExistsExt - 1)
                    Dim IndexOfExt As Integer = 0
                    For Each ItmName As ListViewItem In LstFiles.Items
                        If Strings.Left(ItmName.SubItems(1).Text & Space(10), 7) <> "XLMACRO" Then
                            ListOfMacros(IndexOfExt).Name = ItmName.Text
                            ListOfMacros(IndexOfExt).ImgIndex = ItmName.ImageIndex
                            ListOfMacros(IndexOfExt).FullPath = ItmName.SubItems(1).Text
                            ListOfMacros(IndexOfExt).RootPath = ItmName.SubItems(2).Text
                            IndexOfExt = IndexOfExt + 1
                        End If

                    Next

                    Serialize()

                Else
                    'Delete the list if existing
                    'If existing: delete, else nothing
                    If IO.File.Exists(_QDVUserPath & "QDVMacroList.xml") Then
                        Try
                            IO.File.Delete(_QDVUserPath & "QDVMacroList.xml")
                        Catch
                        End Try
                    End If
                End If
            Else
                'Delete the list if existing
                'If existing: delete, else nothing
                If IO.File.Exists(_QDVUserPath & "QDVMacroList.xml") Then
                    Try
                        IO.File.Delete(_QDVUserPath & "QDVMacroList.xml")
                    Catch
                    End Try
                End If
            End If


        End If
    End Sub

    ''' <summary>
    ''' Saves pending changes before closing the form.
    ''' </summary>
    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        SaveToFile()
        Me.Close()
    End Sub

#End Region

#Region "Run macro"

    ''' <summary>
    ''' Runs the selected macro. An estimate-stored macro is first extracted to a temporary file.
    ''' Any non-empty text returned by the runner is shown as a warning.
    ''' </summary>
    Private Sub ButtonRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRun.Click

        If LstFiles.SelectedItems.Count > 0 Then

            Dim MacroName As String
            Dim FullPath As String
            Dim RootPath As String
            Dim XmlSettingFile As String

            MacroName = LstFiles.SelectedItems(0).Text
            FullPath = LstFiles.SelectedItems(0).SubItems(1).Text
            RootPath = LstFiles.SelectedItems(0).SubItems(2).Text
            XmlSettingFile = ""

            ' Same extraction step as the edit handler: the "XLMACRO" key is looked up with the
            ' "#EXCEL#" prefix and replaced by the path of the temporary copy.
            If Strings.Left(FullPath.Trim, 7) = "XLMACRO" Then
                Dim TempFile As String
                TempFile = _FrmEstimate.MyAPI.GetQdvTempFileName("qdvxlmacro", "QDVtemp_", False)

                Dim Preffix As String = "#EXCEL#"
                XmlSettingFile = FullPath.Trim

                Try
                    _FrmEstimate.MacroOwner.GetMacro(Preffix & FullPath, TempFile, True)
                Catch ex As Exception
                    MsgBox(My.Resources.Resources.UnableToGetXLMacro & vbCrLf & vbCrLf & ex.Message & "!", MsgBoxStyle.Exclamation, "", 0)
                    Exit Sub
                End Try

                FullPath = TempFile

            End If

            Dim IsFileThere As Boolean = False

            Try
                If IO.File.Exists(FullPath) Then
                    IsFileThere = True
                End If
            Catch ex As Exception

            End Try


            Dim RetourExcel As String = ""
            If IsFileThere = True Then

                ' `RunExcelMacro` receives the display name, the file path (the temporary copy for
                ' estimate macros) and the root path column.
                RetourExcel = _FrmEstimate.RunExcelMacro(MacroName, FullPath, RootPath)

            Else
                MsgBox(String.Format(My.Resources.Resources.UnableToFindMacroFile, FullPath), MsgBoxStyle.Exclamation, "", 0)
                Exit Sub
            End If

            If RetourExcel <> "" Then
                MsgBox(RetourExcel, MsgBoxStyle.Exclamation, "", 0)
            End If

        End If
    End Sub

#End Region

End Class
End Namespace
