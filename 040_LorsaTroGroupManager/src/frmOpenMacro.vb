' Lists the normal macros held by the macro owner and lets the user run, edit, create, import,
' export, delete or rename them, or, in run-only mode, just run them. RefreshMacroList fills
' lstFiles with one row per macro: the display name in column 0 and the full prefixed ID in column
' 1. Every action handler reads the first selected row through GetSelectedName and GetSelectedID.
' Editing goes through an editor connector stored on the main form, which InitializeEditor creates
' and connects before any open call. Running copies the macro into a temp folder, extracts its dll
' and runs it, recompiling once if the assembly is reported invalid. Column clicks sort rows with
' ListViewComparer and mark the sorted header with a ">>" or "<<" prefix.
Imports System.Runtime.InteropServices
Imports Ixdaza.Macro
Imports Ixdaza.UserApi
Imports Ixdaza.DynamicCompilation
Imports Ixdaza.EditorConnector
Imports QDV_VsConnector
Imports MelneRia

Public Class frmOpenMacro

    ''' <summary>
    ''' Index of the column last sorted on; RefreshMacroList reapplies it so the chosen order
    ''' survives a reload.
    ''' </summary>
    Private SortColumn As Integer = 0
    ''' <summary>
    ''' When True, the constructor hides the management buttons and drops the context menu, and a
    ''' double-click runs the macro instead of editing it.
    ''' </summary>
    Private MyJustToRun As Boolean
    ''' <summary>
    ''' Source of the macro list and of the run and compile calls, mostly used through a cast to
    ''' IMacroContainer; handlers check it for Nothing and show a message instead of acting.
    ''' </summary>
    Private MacroOwner As QDVUserAPI.IMacroOwner
    Dim MyAPI As QDAPI.Common
    Private Mainform As Elegant.Ui.MainForm
    Private Settings As QDAPI.QDVSettingsMain
    Public ReadOnly OpenEditorRemotely As Boolean = True

    ''' <summary>
    ''' Read from the main form on every access, so a connector assigned there by InitializeEditor
    ''' is seen at once; yields Nothing when none is set or it does not implement IEditorConnector.
    ''' </summary>
    Private ReadOnly Property EditorConnector As IEditorConnector
        Get
            Return TryCast(Mainform.MacroEditorConnector, IEditorConnector)
        End Get
    End Property

    ''' <summary>
    ''' Filled on the first call to IsAnyVisualStudioAvailable and reused afterwards, so the
    ''' installed-instance lookup runs once per window.
    ''' </summary>
    Dim vsInstances As IList(Of VsSetupInstance) = Nothing

   ''' <summary>
   ''' Starts with every selection-dependent action disabled and only Create enabled;
   ''' lwMacro_SelectedIndexChanged switches them once a row is selected.
   ''' </summary>
   Public Sub New(ByVal pMacroOwner As QDVUserAPI.IMacroOwner, ByVal pMainForm As Elegant.Ui.MainForm, ByVal pMyApi As QDAPI.Common, JustToRun As Boolean)

      ' Cet appel est requis par le concepteur.
      InitializeComponent()

      ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
      Mainform = pMainForm
      ' Settings stays Nothing when the module settings are not a QDVSettingsMain; the size
      ' restore here and the save on close are then skipped.
      Settings = TryCast(pMyApi.QDVModuleSettings, QDAPI.QDVSettingsMain)
      MyAPI = pMyApi
      MyJustToRun = JustToRun
      MacroOwner = pMacroOwner
      btnEdit.Enabled = False
      EditMacroToolStripMenuItem.Enabled = False
      btnOpenInVs.Enabled = False
      EditUnderVisualStudioToolStripMenuItem.Enabled = False
      BtnExport.Enabled = False
      ExportMacroToolStripMenuItem.Enabled = False
      btnCreate.Enabled = True
      CreateMacroToolStripMenuItem.Enabled = True
      btnRun.Enabled = False
      RunMacroToolStripMenuItem.Enabled = False

      If MyJustToRun Then
         lstFiles.ContextMenuStrip = Nothing
         Me.Text = My.Resources.MacroRun
         btnEdit.Visible = False
         btnOpenInVs.Visible = False
         btnImport.Visible = False
         BtnExport.Visible = False
         btnCreate.Visible = False
         btnDelete.Visible = False
         btnRun.Location = New Point(3, 2)
      End If

      If Settings IsNot Nothing Then
         ' A stored -1 means no saved size, so the designer width or height is kept.
         Width = If(Settings.OpenMacroWidth <> -1, Settings.OpenMacroWidth, Width)
         Height = If(Settings.OpenMacroHeight <> -1, Settings.OpenMacroHeight, Height)
      End If

      ' Runs after the size restore so the constraint works on the final width and height.
      Bounds = LorsaTro.Common.CommonUtility.ConstrainToScreen(Bounds)
   End Sub

   ''' <summary>
   ''' Saves the current size for the next opening; it pairs with the restore in the constructor.
   ''' </summary>
   Private Sub frmInsertColumns_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
      If Settings IsNot Nothing Then
         Settings.OpenMacroWidth = Width
         Settings.OpenMacroHeight = Height
      End If
   End Sub

   ''' <summary>
   ''' Rebuilds the rows from GetAllMacros, whose keys are IDs and values are display names. With
   ''' KeepItemAsSelected the previous selection is found again by ID after sorting; without it the
   ''' first row after sorting is selected.
   ''' </summary>
   Public Sub RefreshMacroList(ByVal KeepItemAsSelected As Boolean)
      Dim MyString As String = ""
      If KeepItemAsSelected = True Then
         ' Captured before the list is cleared, because clearing drops the selection and
         ' GetSelectedID would then return "".
         MyString = GetSelectedID
      End If
      Dim Files As Dictionary(Of String, String) = DirectCast(MacroOwner, IMacroContainer).GetAllMacros()

        'Clear the listview1
        lstFiles.Items.Clear()
        'Filling the items to the listview1
        If Files.Count > 0 Then
            For i As Integer = 0 To Files.Count - 1
                ' Keys and Values are read at the same index, relying on a Dictionary enumerating
                ' both collections in matching order.
                Dim id As String = Files.Keys(i)
                ' Only IDs starting with the eight-character prefix "#NORMAL#" are listed; e.g.
                ' "#NORMAL#AB12" is shown, and the reserved events name is excluded
                ' case-insensitively below.
                If Strings.Left(id, 8) = "#NORMAL#" Then
                    Dim NameLoop As String = Files.Values(i)
                    If NameLoop.ToLower <> "Reserved Name for Events".ToLower Then
                        lstFiles.Items.Add(NameLoop).SubItems.Add(id)
                    End If
                End If
            Next
            ' With this reset the ColumnClick below always sorts ascending on SortColumn, instead
            ' of toggling the direction as a header click would.
            m_SortingColumn = Nothing
            If KeepItemAsSelected = False Then
                If lstFiles.Items.Count > 0 Then
                    ColumnClick(lstFiles, SortColumn)
                    ' Selecting a row raises SelectedIndexChanged, which enables the action
                    ' buttons.
                    lstFiles.Items(0).Selected = True
                    lstFiles.SelectedItems(0).Focused = True
                    lstFiles.Focus()
                End If
            Else
                ' If nothing was selected before the refresh, the list is left unsorted and
                ' unselected.
                If MyString <> "" Then
                    If lstFiles.Items.Count > 0 Then
                        ColumnClick(lstFiles, SortColumn)
                        For Each Yourlistviewitem As ListViewItem In lstFiles.Items
                            ' Matching uses the prefixed ID in column 1, not the display name.
                            If Yourlistviewitem.SubItems(1).Text = MyString Then
                                Yourlistviewitem.Selected = True
                                lstFiles.SelectedItems(0).Focused = True
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
        End If
    End Sub


    Private Sub btnOpen_Click(sender As Object, e As EventArgs) Handles btnEdit.Click, EditMacroToolStripMenuItem.Click

      Dim MyID As String = GetSelectedID
      ' Mid starts at Len("#NORMAL#") + 1 = 9, so "#NORMAL#AB12" becomes "AB12"; the editability
      ' check rebuilds the prefixed form while OpenMacro takes the bare ID.
      MyID = Mid(MyID, Len("#NORMAL#") + 1)

      If MyID = "" Then
         QDAPI.Common.MsgBox(My.Resources.MustSelectMacroFirst, MsgBoxStyle.Information)
      End If

      Dim Name As String = GetSelectedName
      If lstFiles.SelectedItems.Count > 0 Then

         If MacroOwner IsNot Nothing Then
            If DirectCast(MacroOwner, IMacroContainer).IsMacroEditableInQdv(Name, "#NORMAL#" & MyID) = True Then
               ' OpenMacro goes through EditorConnector, so the connector must exist and an editor
               ' must be connected first.
               InitializeEditor()
               EditorConnector.OpenMacro(MacroOwner, Name, MyID)
               Me.Close()
            Else
               ' Re-selects and refocuses the row so the user can pick another action after the
               ' message.
               lstFiles.SelectedItems.Item(0).Selected = True
               lstFiles.SelectedItems(0).Focused = True
               lstFiles.Focus()
               QDAPI.Common.MsgBox(My.Resources.CannotEditMacroInQdv, MsgBoxStyle.Exclamation)
            End If
         Else
            lstFiles.SelectedItems.Item(0).Selected = True
            lstFiles.SelectedItems(0).Focused = True
            lstFiles.Focus()
            QDAPI.Common.MsgBox(My.Resources.NoEstimateOpen, MsgBoxStyle.Exclamation)
        End If

    End If
    End Sub
    ''' <summary>
    ''' A double-click triggers the main action of the current mode: run in run-only mode, edit
    ''' otherwise.
    ''' </summary>
    Private Sub lwMacro_DoubleClick(sender As Object, e As EventArgs) Handles lstFiles.DoubleClick
        If MyJustToRun = True Then
            btnRun_Click(sender, e)
        Else
            btnOpen_Click(sender, e)
        End If
    End Sub

   ''' <summary>
   ''' Ensures a connector exists on the main form, then, if no editor is open, starts one through a
   ''' RemotingEditorProvider and passes 120 to WaitUntilEditorIsConnected before returning.
   ''' </summary>
   Private Sub InitializeEditor()
      If EditorConnector Is Nothing Then
         ' Stored on the main form, so later openings of this window reuse the same connector
         ' through the EditorConnector property.
         MainForm.MacroEditorConnector = RemotingEditorConnector.GetConnector(MyAPI)
      End If

      Dim editorProvider As IEditorProvider

      If Not EditorConnector.IsEditorOpened Then
         ' Disconnect runs before the new editor is created, so the connector holds no leftover
         ' editor link when the new one connects.
         DirectCast(EditorConnector, IEditorServer).DisconnectEditor()
         editorProvider = New RemotingEditorProvider(EditorConnector)
         editorProvider.CreateEditor()
         editorProvider.WaitUntilEditorIsConnected(120)
      End If
   End Sub

   ''' <summary>
   ''' Uses the same editor setup as editing; with no macro owner only an information message is
   ''' shown.
   ''' </summary>
   Private Sub btnCreate_Click(sender As Object, e As EventArgs) Handles btnCreate.Click, CreateMacroToolStripMenuItem.Click
      If Not MacroOwner Is Nothing Then
         InitializeEditor()

         ' Because new macro creation automatically opens them, we do not need to open them from this window.
         EditorConnector.OpenNewMacro(MacroOwner)
         Me.Close()
      Else
         QDAPI.Common.MsgBox(My.Resources.NoEstimateIsOpen, MsgBoxStyle.Information, My.Resources.General_Information)
      End If

   End Sub

    ''' <summary>
    ''' Takes the selected row's name and ID, copies the macro package into a per-owner temp folder,
    ''' extracts its dll and runs it. If the run reports an invalid assembly, the macro is
    ''' recompiled, run again, and on success the rebuilt package is stored back into the owner.
    ''' </summary>
    Private Sub btnRun_Click(sender As Object, e As EventArgs) Handles btnRun.Click, RunMacroToolStripMenuItem.Click
    Dim CompilingChain As String
    Dim MyString As String
    Dim ShortFileName As String
    Dim Name As String

    If lstFiles.SelectedItems.Count > 0 Then

            ' Recompile macro
            Name = lstFiles.SelectedItems(0).Text
            MyString = lstFiles.SelectedItems(0).SubItems(1).Text.Trim  ' here we need to trim Myid since it can contain a return char
            ShortFileName = lstFiles.SelectedItems(0).Text.Trim
            CompilingChain = "#NORMAL#"

            If MacroOwner IsNot Nothing Then
                'Temp Directory free of account user rights problems
                Dim scriptTempDir As String = IO.Path.GetTempPath & IO.Path.GetFileName(DirectCast(MacroOwner, IMacroContainer).FullName).Trim + ".blob\" ' here we need to trim Fullname since it can contain a return char

                ' Splits the ID at its second "#". For "#NORMAL#AB12", "#" is found at positions 1
                ' and 8, so CompilingChain becomes "#NORMAL#" and MyString becomes "AB12". With
                ' fewer than two "#", CompilingChain keeps "#NORMAL#" and MyString keeps the whole
                ' ID.
                Dim count As Integer = 0
                Dim MyLen As Integer = Len(MyString)
                For i As Integer = 1 To MyLen
                    If Mid(MyString, i, 1) = "#" Then
                        count += 1
                        If count = 2 Then
                            CompilingChain = Strings.Left(MyString, i).Trim
                            MyString = Mid(MyString, i + 1).Trim
                            Exit For
                        End If
                    End If
                Next

                ' File names come from the bare ID, e.g. "AB12.QDVMACRO", "AB12.dll" and
                ' "AB12.zip".
                Dim ZipPath As String = MyString & ".QDVMACRO"
                Dim DllPath As String = MyString & ".dll"
                Dim NewZirPath As String = MyString & ".zip"
                ' Stale copies are deleted first so the existence checks after GetMacro and
                ' ExpandFile reflect this run only; a file that cannot be deleted aborts the run
                ' with a message.
                If IO.File.Exists(scriptTempDir & ZipPath) Then
                    Try
                        IO.File.Delete(scriptTempDir & ZipPath)
                    Catch ex As Exception
                        QDAPI.Common.MsgBox(
                            String.Format(My.Resources.CannotDeleteFile0, scriptTempDir & ZipPath) & vbNewLine & vbNewLine &
                            ex.Message, MsgBoxStyle.Exclamation)
                        Exit Sub
                    End Try
                End If
                If IO.File.Exists(scriptTempDir & DllPath) Then
                    Try
                        IO.File.Delete(scriptTempDir & DllPath)
                    Catch ex As Exception
                        QDAPI.Common.MsgBox(
                            String.Format(My.Resources.CannotDeleteFile0, scriptTempDir & DllPath) & vbNewLine & vbNewLine &
                            ex.Message, MsgBoxStyle.Exclamation)
                        Exit Sub
                    End Try
                End If

                Try
                    ' An extraction failure only shows a message; the existence check just below
                    ' then ends the run if no package was written.
                    DirectCast(MacroOwner, IMacroContainer).GetMacro(CompilingChain & MyString, scriptTempDir & ZipPath, True)
                Catch
                    QDAPI.Common.MsgBox(My.Resources.UnableToExtractMacro & " " & scriptTempDir & ZipPath, MsgBoxStyle.Exclamation)
                End Try

                If Not IO.File.Exists(scriptTempDir & ZipPath) Then
                    Exit Sub
                End If

                Dim api = MyAPI
                ' Pulls the *.dll entries out of the package; if no dll results, the macro is
                ' treated as never compiled.
                api.ExpandFile(scriptTempDir & ZipPath, scriptTempDir & DllPath, "*.dll")

                If Not IO.File.Exists(scriptTempDir & DllPath) Then
                    QDAPI.Common.MsgBox(My.Resources.MustCompileFirst & vbNewLine & vbNewLine & My.Resources.PleaseOpenMacro, MsgBoxStyle.Exclamation,
                                        My.Resources.MacroWasntCompiled)
                    Exit Sub
                End If

                Dim Errors As String() = Nothing
                ' A new context is made for each run, with MustCancel cleared and no user object
                ' attached.
                Dim CommonContext As ICommonCallingContext =
                        MacroOwner.GetContextForUserMacros("Called_From_Run_Macro_Window",
                                                           False, False)
                CommonContext.MustCancel = False
                CommonContext.UserDefinedObject = Nothing

                Dim ErrReturnRun As Integer = MacroOwner.RunCompiledMacro(scriptTempDir & DllPath,
                                                                          Errors,
                                                                          CommonContext,
                                                                          True)
                ' Only the invalid-assembly result leads to a recompile; any other result goes
                ' straight to the error report below.
                If ErrReturnRun = CompileResults.CR_CANNOT_COMPILE_ASSEMBLY_INVALID Then

                    ' The recompile rewrites the dll in place and writes a new package named
                    ' NewZirPath, with references fixed and compiler errors kept silent.
                    Dim ErrReturnCompile As Integer = DirectCast(MacroOwner, IMacroContainer) _
                                     .RecompileMacro(scriptTempDir & ZipPath, ShortFileName, MyString, scriptTempDir & DllPath, False, False,
                                    NewZirPath, CompileOptions.FixReferences Or CompileOptions.SilentOnCompilerErrors)

                    If ErrReturnCompile = CompileResults.CR_SUCCESSFUL Then
                        ' Try re-running macro
                        ErrReturnRun = MacroOwner.RunCompiledMacro(scriptTempDir & DllPath,
                                                                   Errors,
                                                                   CommonContext,
                                                                   True,
                                                                   True)
                        If ErrReturnRun = CompileResults.CR_SUCCESSFUL Then

                            ' The rebuilt package is stored back only after the rerun succeeds, so
                            ' a failing rebuild never replaces the macro held by the owner.
                            If IO.File.Exists(scriptTempDir & "\" & NewZirPath) Then
                                ErrReturnCompile =
                                    DirectCast(MacroOwner, IMacroContainer) _
                                        .StoreRecompiledMacro(scriptTempDir & "\" & NewZirPath, CompilingChain & MyString, ShortFileName)

                                If ErrReturnCompile <> CompileResults.CR_SUCCESSFUL Then
                                    DirectCast(MacroOwner, IMacroContainer).ShowCannotRecompileMessage(ShortFileName, False, CommonContext)
                                End If
                            Else
                                ' this macro cannot be recompiled -- show warning message

                                DirectCast(MacroOwner, IMacroContainer).ShowCannotRecompileMessage(ShortFileName, False, CommonContext)
                            End If

                        End If
                    Else
                        ' this macro cannot be recompiled -- show warning message

                        DirectCast(MacroOwner, IMacroContainer).ShowCannotRecompileMessage(ShortFileName, False, CommonContext)
                    End If
                End If

                ' Only the first entry of Errors is shown, placed into the ErrorsReportedMacro
                ' text with the macro name.
                If IsNothing(Errors) = False Then
                    Dim Errm As String = ""
                    Errm = Errors(0)
                    QDAPI.Common.MsgBox(String.Format(My.Resources.ErrorsReportedMacro, ShortFileName, vbCrLf, Errm),
                                        MsgBoxStyle.Critical)
                End If

            Else
                QDAPI.Common.MsgBox(My.Resources.NoEstimateOpenNow, MsgBoxStyle.Exclamation)
            End If
        End If
    End Sub

   Public ReadOnly Property GetSelectedName As String
      Get
         If lstFiles.SelectedItems.Count > 0 Then
            Return lstFiles.SelectedItems(0).Text
         Else
            Return ""
         End If
      End Get
   End Property
   ''' <summary>
   ''' Returns the full prefixed ID, e.g. "#NORMAL#AB12", or "" with no selection, which the
   ''' handlers use as their nothing-selected test.
   ''' </summary>
   Public ReadOnly Property GetSelectedID As String
      Get
         If lstFiles.SelectedItems.Count > 0 Then
            Return lstFiles.SelectedItems(0).SubItems(1).Text
         Else
            Return ""
         End If
      End Get
   End Property

   'here we add a button delete for delete the choosen macro in the list.
   Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click, DeleteMacroToolStripMenuItem.Click

      ' Asks for confirmation with No as the default button, then deletes through a temporary
      ' MacroProject bound to this owner and macro type.
      Dim MyString As String = GetSelectedID
      If MyString = "" Then
         QDAPI.Common.MsgBox(My.Resources.MustSelectMacroToDelete, MsgBoxStyle.Exclamation)
         Exit Sub
      End If
      Dim Name As String = GetSelectedName
      Dim ChoosenOption As MsgBoxResult = QDAPI.Common.MsgBox(String.Format(My.Resources.RemoveMacro, Name, vbCrLf), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2,
                                                              My.Resources.DeleteMacro2, MsgBoxResult.Yes)
      If ChoosenOption = MsgBoxResult.Yes Then
         Dim id As Integer = 3
         Dim MacroTemp As New QDV_Editor.MacroProject(id, MyAPI.GeneralTempDirectory)
         MacroTemp.MacroOwner = MacroOwner
         MacroTemp.MacroType = QDV_Editor.MacroProject.MacroTypeEnum.NORMAL
         Try
            ' DeleteMacro takes the prefixed ID, and CloseMacro takes the bare ID. Any exception
            ' here is shown to the user. The row is only removed if DeleteMacro returns without throwing.
            MacroTemp.DeleteMacro(True, MyString)
            ' Removing the selected row leaves nothing selected, so SelectedIndexChanged disables
            ' the selection-dependent buttons.
            lstFiles.SelectedItems(0).Remove()

                If MacroOwner IsNot Nothing AndAlso EditorConnector IsNot Nothing Then
                    ' The editor is told the bare ID, e.g. "#NORMAL#AB12" becomes "AB12", so any
                    ' open copy of the deleted macro is closed.
                    EditorConnector.CloseMacro(MacroOwner, MyString.Replace("#NORMAL#", ""))
                End If
            Catch ex As Exception
                QDAPI.Common.MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            End Try
      End If

   End Sub

   ''' <summary>
   ''' Returns True when the setup configuration reports at least one installed instance, or when a
   ''' devenv path has been set in the common settings.
   ''' </summary>
   Private Function IsAnyVisualStudioAvailable() As Boolean
      If vsInstances Is Nothing Then
         vsInstances = VsSetupConfiguration.GetInstalledVsInstances()
      End If

      If vsInstances.Count > 0 Then
         Return True
      ElseIf Not String.IsNullOrEmpty(MyAPI.CommonSettings.DevenvPathForMacros) Then
         Return True
      Else
         Return False
      End If
   End Function

   ''' <summary>
   ''' Each button is switched together with its menu item twin; Create stays enabled in both
   ''' branches.
   ''' </summary>
   Private Sub lwMacro_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstFiles.SelectedIndexChanged
      If lstFiles.SelectedItems.Count > 0 Then
         btnEdit.Enabled = True
         EditMacroToolStripMenuItem.Enabled = True

         ' Without an available Visual Studio, the button keeps its disabled state from the
         ' constructor or from the else branch.
         If IsAnyVisualStudioAvailable() Then
            btnOpenInVs.Enabled = True
            EditUnderVisualStudioToolStripMenuItem.Enabled = True
         End If

         BtnExport.Enabled = True
         ExportMacroToolStripMenuItem.Enabled = True
         btnCreate.Enabled = True
         CreateMacroToolStripMenuItem.Enabled = True
         btnRun.Enabled = True
         RunMacroToolStripMenuItem.Enabled = True
         BtnDelete.Enabled = True
         DeleteMacroToolStripMenuItem.Enabled = True
      Else
         btnEdit.Enabled = False
         EditMacroToolStripMenuItem.Enabled = False
         btnOpenInVs.Enabled = False
         EditUnderVisualStudioToolStripMenuItem.Enabled = False
         BtnExport.Enabled = False
         ExportMacroToolStripMenuItem.Enabled = False
         btnCreate.Enabled = True
         CreateMacroToolStripMenuItem.Enabled = True
         btnRun.Enabled = False
         RunMacroToolStripMenuItem.Enabled = False
         BtnDelete.Enabled = False
         DeleteMacroToolStripMenuItem.Enabled = False

      End If
   End Sub


   Private Sub btnCLose_Click(sender As Object, e As EventArgs) Handles btnCLose.Click, CloseToolStripMenuItem.Click
      Me.Close()
   End Sub

   ''' <summary>
   ''' Fills the list, sorts it ascending on the first column and selects the first row.
   ''' </summary>
   Private Sub frmOpenMacro_Load(sender As Object, e As EventArgs) Handles MyBase.Load
      RefreshMacroList(False)
   End Sub
   Private Sub ListView1_ColumnClick(sender As Object, e As ColumnClickEventArgs) _
    Handles lstFiles.ColumnClick
      ' Remembered so that RefreshMacroList sorts on the same column after a reload.
      SortColumn = e.Column
      ColumnClick(lstFiles, SortColumn)
   End Sub
   'Sort the listview1 by column
   Private m_SortingColumn As ColumnHeader
   ''' <summary>
   ''' m_SortingColumn holds the header that carries the marker. Clicking that same header flips the
   ''' direction: "&gt;&gt;" (ascending) turns into descending, anything else into ascending. A new
   ''' header always sorts ascending. The old two-character marker is cut before the new one is
   ''' added. E.g. clicking Name gives "&gt;&gt;Name", again gives "&lt;&lt;Name", again gives
   ''' "&gt;&gt;Name".
   ''' </summary>
   Private Sub ColumnClick(ByRef Lv As ListView, ByVal column As Integer)
      ' Get the new sorting column.
      Dim new_sorting_column As ColumnHeader = Lv.Columns(column)

      ' Figure out the new sorting order.
      Dim sort_order As System.Windows.Forms.SortOrder
      If m_SortingColumn Is Nothing Then
         ' New column. Sort ascending.
         sort_order = SortOrder.Ascending
         If new_sorting_column.Text.StartsWith(">>") OrElse new_sorting_column.Text.StartsWith("<<") Then
            ' With no tracked column, a marker already on this header is stripped so it is not
            ' doubled.
            new_sorting_column.Text = new_sorting_column.Text.Substring(2)
         End If
      Else
         ' See if this is the same column.
         If new_sorting_column.Equals(m_SortingColumn) Then
            ' Same column. Switch the sort order.
            If (m_SortingColumn.Text.StartsWith(">>")) Then
               sort_order = SortOrder.Descending
            Else
               sort_order = SortOrder.Ascending
            End If
         Else
            ' New column. Sort ascending.
            sort_order = SortOrder.Ascending
         End If

         ' Remove the old sort indicator.
         m_SortingColumn.Text = (m_SortingColumn.Text.Substring(2))

      End If

      ' Display the new sort order.
      m_SortingColumn = new_sorting_column
      ' The StartsWith check keeps a second marker from being prepended.
      If sort_order = System.Windows.Forms.SortOrder.Ascending And
         Not m_SortingColumn.Text.StartsWith(">") Then
         m_SortingColumn.Text = ">>" & m_SortingColumn.Text
      ElseIf sort_order = SortOrder.Descending And
             Not m_SortingColumn.Text.StartsWith("<") Then
         m_SortingColumn.Text = "<<" & m_SortingColumn.Text
      End If

      ' Create a comparer.
      Lv.ListViewItemSorter =
         New ListViewComparer(column, sort_order)

      ' Sort.
      Lv.Sort()

      ' Color the rows.
        Dim with_blue As Boolean
        ' Row 0 gets the window color and rows then alternate with AliceBlue, because with_blue
        ' starts False; colors are redone after every sort since rows move.
        For i As Integer = 0 To Lv.Items.Count - 1
            If with_blue Then
                Lv.Items(i).BackColor = Color.AliceBlue
            Else
                Lv.Items(i).BackColor = SystemColors.Window
            End If
         ' Alternate (toggle the value with_blue calls not equal True. 
         with_blue = Not with_blue
      Next i
   End Sub

   ' Implements the sort rule: compare by selected column, then by text.
   Public Class ListViewComparer
      Implements IComparer
      ''' <summary>
      ''' Column index and direction are fixed when the comparer is created; ColumnClick makes a new
      ''' comparer for every sort.
      ''' </summary>
      Private m_ColumnNumber As Integer
      Private m_SortOrder As SortOrder
      Public Sub New(ByVal column_number As Integer, 
                     ByVal sort_order As SortOrder)
         m_ColumnNumber = column_number
         m_SortOrder = sort_order
      End Sub

      ' Compare the items in the appropriate column
      ' for objects x and y.
      Public Function Compare(ByVal x As Object,
                              ByVal y As Object) As Integer _
       Implements System.Collections.IComparer.Compare
            Dim ItemX As ListViewItem = DirectCast(x, ListViewItem)
            Dim ItemY As ListViewItem = DirectCast(y, ListViewItem)

            ' Get the sub-item values.
            Dim itemXText As String
            ' A row with fewer sub-items than the column index compares as empty text.
            If ItemX.SubItems.Count <= m_ColumnNumber Then
                itemXText = ""
            Else
                itemXText = ItemX.SubItems(m_ColumnNumber).Text
            End If
            Dim itemYText As String
            If ItemY.SubItems.Count <= m_ColumnNumber Then
                itemYText = ""
            Else
                itemYText = ItemY.SubItems(m_ColumnNumber).Text
            End If

            ' Compare them.
            If m_SortOrder = SortOrder.Ascending Then
            ' Numeric comparison applies only when both texts are numeric: "9" against "10" gives
            ' 9 < 10, whereas String.Compare would put "10" first. If only one text is numeric,
            ' the date test and then the text comparison are used.
            If ((IsNumeric(itemXText)) And (IsNumeric(itemYText))) Then
                Return Val(itemXText).CompareTo(Val(itemYText))
            Else
                If ((IsDate(itemXText)) And (IsDate(itemYText))) Then
                    Return Date.Parse(itemXText).CompareTo(Date.Parse(itemYText))
                Else
                    Return [String].Compare(itemXText, itemYText)
                End If
            End If
        Else
            ' Descending order swaps the operands in each of the three comparisons rather than
            ' negating the result.
            If ((IsNumeric(itemXText)) And (IsNumeric(itemYText))) Then
                Return Val(itemYText).CompareTo(Val(itemXText))
            Else
                If ((IsDate(itemXText)) And (IsDate(itemYText))) Then
                    Return Date.Parse(itemYText).CompareTo(Date.Parse(itemXText))
                Else
                    Return [String].Compare(itemYText, itemXText)
                End If
            End If
        End If
    End Function
    End Class

    'Here we add an Import Button
    Private Sub btnImport_Click(sender As Object, e As EventArgs) Handles btnImport.Click, ImportMacroToolStripMenuItem.Click
        ' The chosen file is saved under a new random ID with the "#NORMAL#" prefix, and its file
        ' name without extension becomes the display name, e.g. "Costs.ext" becomes "Costs".
        Dim MyOpenDialog As New OpenFileDialog
        MyOpenDialog.Filter = My.Resources.QDVMacroFiles
        MyOpenDialog.FilterIndex = 1
        MyOpenDialog.CheckPathExists = True
        MyOpenDialog.AddExtension = True
        MyOpenDialog.Title = My.Resources.OpenQDVMacro
        MyOpenDialog.RestoreDirectory = False
        Dim MyString As String = ""
        If MyOpenDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            MyString = MyOpenDialog.FileName
            If MyString <> "" Then
                Dim MyID As String = QDV_Editor.MacroProject.CreateRandomMacroID
                DirectCast(MacroOwner, IMacroContainer).SaveMacro("#NORMAL#" & MyID, MyString, System.IO.Path.GetFileNameWithoutExtension(MyString))
                RefreshMacroList(False)
                For i As Integer = 0 To lstFiles.Items.Count - 1
                    Dim yourItem As ListViewItem = lstFiles.Items.Item(i)
                    ' The imported row is found by the ID generated above rather than by its name.
                    If yourItem.SubItems(1).Text = "#NORMAL#" & MyID Then
                        yourItem.Selected = True
                        lstFiles.SelectedItems(0).Focused = True
                        Exit For
                    End If
                Next
                lstFiles.Focus()
            End If
        End If
    End Sub
    'Here we add Export Macro Button.
    Private Sub BtnExport_Click(sender As Object, e As EventArgs) Handles BtnExport.Click, ExportMacroToolStripMenuItem.Click
        Dim MyOpenDialog As New SaveFileDialog
        MyOpenDialog.Filter = My.Resources.QDVMacroFiles
        MyOpenDialog.FilterIndex = 1
        MyOpenDialog.CheckPathExists = True
        MyOpenDialog.CheckFileExists = False
        MyOpenDialog.AddExtension = True
        MyOpenDialog.Title = My.Resources.SaveQDVMacro
        MyOpenDialog.RestoreDirectory = False
        If lstFiles.SelectedItems.Count > 0 Then
            ' Offers the selected display name as the default file name.
            MyOpenDialog.FileName = lstFiles.SelectedItems(0).Text
        End If
        Dim MyString As String = ""
        If MyOpenDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            MyString = MyOpenDialog.FileName
            If MyString <> "" Then
                Dim MyID As String = GetSelectedID
                If MyID = "" Then
                    QDAPI.Common.MsgBox(My.Resources.MustSelectMacroToDelete, MsgBoxStyle.Exclamation)
                    Exit Sub
                End If
                Try
                    ' Uses the full prefixed ID from column 1, the same value that the run handler
                    ' rebuilds as CompilingChain & MyString.
                    DirectCast(MacroOwner, IMacroContainer).GetMacro(MyID, MyString, True)
                Catch ex As Exception
                    QDAPI.Common.MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                End Try
                lstFiles.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the devenv selector preloaded with the current setting. A new non-empty path is saved
    ''' only when it differs from the old one, and the restart notice is shown first.
    ''' </summary>
    Private Sub BtnVsOptions_Click(sender As Object, e As EventArgs) Handles BtnVsOptions.Click
        Try

            Dim dlg As New DevenvSelector() With {.SelectedDevenvPath = MyAPI.CommonSettings.DevenvPathForMacros}
            dlg.ShowDialog()

            Dim devenvPath = dlg.SelectedDevenvPath
            dlg.Dispose()

            If Not String.IsNullOrEmpty(devenvPath) Then
                Dim oldPath As String = MyAPI.CommonSettings.DevenvPathForMacros

                Try
                    ' Both paths are normalized to full, lower-case form, so paths that differ
                    ' only by case or relative segments count as equal; if normalization throws,
                    ' the raw string is compared.
                    oldPath = IO.Path.GetFullPath(oldPath).ToLower()
                Catch ex As Exception
                End Try
                Dim newPath As String = devenvPath

                Try
                    newPath = IO.Path.GetFullPath(newPath).ToLower()
                Catch ex As Exception
                End Try

                If oldPath <> newPath Then
                    QDAPI.Common.MsgBox(New System.ComponentModel.ComponentResourceManager(GetType(frmOpenMacro)).GetString("ChangesTakeEffectAfterRestartingQdv"), MsgBoxStyle.Exclamation)

                    MyAPI.CommonSettings.DevenvPathForMacros = devenvPath
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the in-app editor path, the connector here receives the full prefixed ID.
    ''' </summary>
    Private Sub btnOpenInVs_Click(sender As Object, e As EventArgs) Handles btnOpenInVs.Click, EditUnderVisualStudioToolStripMenuItem.Click
        Dim MyID As String = GetSelectedID
        If MyID = "" Then
            QDAPI.Common.MsgBox(My.Resources.MustSelectMacroFirst, MsgBoxStyle.Information)
        End If

        Dim Name As String = GetSelectedName
        If lstFiles.SelectedItems.Count > 0 Then

            If Not MacroOwner Is Nothing Then
                'ZSQD 1207 - 20170705 Start
                If Not LorsaTro.Common.LicenseVersion.ProgrammingAllowed Then
                    ' Show(Me) is modeless, so the warning stays up while opening continues below.
                    Dim w As QDV_Editor.WarnNoLicense = New QDV_Editor.WarnNoLicense
                    w.Show(Me)
                End If

                VsConnectorProvider.GetConnector(MacroOwner, Name, MyID).OpenMacroInVisualStudio()
                Me.Close()
                'ZSQD 1207 - 20170705 End
            Else
                lstFiles.SelectedItems.Item(0).Selected = True
                lstFiles.SelectedItems(0).Focused = True
                lstFiles.Focus()
                QDAPI.Common.MsgBox(My.Resources.NoEstimateOpen, MsgBoxStyle.Exclamation)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starts in-place editing of the selected row's label; with no selection only a message is
    ''' shown.
    ''' </summary>
    Private Sub RenameMacroToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RenameMacroToolStripMenuItem.Click
        Dim Name As String = GetSelectedName
        If Name <> "" Then
            lstFiles.SelectedItems(0).BeginEdit()
        Else
            QDAPI.Common.MsgBox(My.Resources.SelectRequestFirst, MsgBoxStyle.Exclamation)
        End If
    End Sub

    Private Sub lstFiles_AfterLabelEdit(sender As Object, e As LabelEditEventArgs) Handles lstFiles.AfterLabelEdit

    End Sub

    ''' <summary>
    ''' Marks the request handled so it goes no further once the macros help topic is shown.
    ''' </summary>
    Private Sub frmOpenMacro_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested
        clHelp.GetHelp(Me, "Macros")
        hlpevent.Handled = True
    End Sub
End Class
