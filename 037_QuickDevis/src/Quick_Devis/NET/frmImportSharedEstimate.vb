' Imports a shared copy of the current estimate back into it. The constructor queries the
' estimate's SQLite connection for users one folder level below the current user path and keeps a
' map from each short name to that user's folder. Choosing a user in the combo box finds that
' user's highest-numbered copy. The browse button opens a file dialog that starts in the same
' folder or in a saved sharing folder. Import passes the file to the sharing layer, which may call
' back for a synchronisation mode, and SyncMode returns to local-only after each attempt.
Imports System.IO
Imports System.Windows.Forms
Imports HTMLControls
Imports Ixdaza
Imports LorsaTro.Common
Imports System.Data.SQLite
Imports QDAPI

Namespace Quick_Devis.NET
Public Class frmImportSharedEstimate
    Dim currentEstimate As Estimate
    ''' <summary>
    ''' Maps each user's short name (the part of UserName after the current user path) to that
    ''' user's folder. It is filled once in the constructor and read by both combo-related handlers.
    ''' </summary>
    Dim UserList As New Dictionary(Of String, String)
    ''' <summary>
    ''' Set while the browse handler changes the combo selection, so that
    ''' cmbUser_SelectedIndexChanged does not replace the file the user just picked.
    ''' </summary>
    Dim busy = False
    ''' <summary>
    ''' Starts as local-only, is overwritten by PromptForSyncMode when the sharing layer asks, and
    ''' is reset after every import.
    ''' </summary>
    Dim SyncMode As Estimate.ESynchroMode = Estimate.ESynchroMode.LocalEstimateOnly

    Sub New(frmestimate As frmEstimate)
        Me.frmestimate = frmestimate
        currentEstimate = frmestimate.MatchingEstimate

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Créer la liste des utillisateurs
        Dim cmd As New SQLiteCommand("Select UserName, UserPath from UserNames Where UserName like @userPath || '%' AND Username <> @userPath AND LastShared > 2415020.5", currentEstimate.EstimateConnection)
        ' One parameter serves both tests: LIKE with the appended '%' keeps names starting with
        ' the user path, and the inequality drops the user's own row.
        cmd.Parameters.AddWithValue("@userPath", currentEstimate.UserPath)
        Dim da As New SQLiteDataAdapter(cmd)
        Dim dt As New DataTable
        da.Fill(dt)
        For Each dr As DataRow In dt.Rows
            ' Strips the user-path prefix and trailing backslashes, so path "Team\Lead\" and row
            ' "Team\Lead\Sub1\" give "Sub1".
            Dim username As String = dr(0).ToString.Substring(currentEstimate.UserPath.Length).TrimEnd("\")
            Dim userpath As String = dr(1).ToString
            ' A remaining backslash means the user is deeper than one level, so that user is
            ' skipped. For duplicate names, the first folder is kept.
            If Not username.Contains("\") AndAlso Not UserList.ContainsKey(username) Then
                UserList.Add(username, userpath)
            End If
        Next

        ' Ajouter toute initialisation après l'appel InitializeComponent().

    End Sub

    Private Sub frmShareEstimate_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        cmbUser.Items.AddRange(UserList.Keys.ToArray)
        cmbUser.Sorted = True
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnImport_Click(sender As Object, e As EventArgs) Handles btnImport.Click

        ' When the typed path does not exist, the click does nothing and shows no message.
        If IO.File.Exists(txtFileName.Text) Then

            ' Activer une barre de progression
            clGuiWrapper.MainWaitingBar.StartProcess(String.Format(My.Resources.ImportFile, txtFileName.Text), 100, True, False)

            ' Importer le fichier
            Try
                ImportFile(txtFileName.Text)
                frmestimate.ComputeAllIfNeeded()
            Catch ex As QDAPIException
                clGuiWrapper.MainWaitingBar.StopAllProcesses()
                ' QDAPI errors that carry number 30212 end the import without a message. All other
                ' errors go to MyError.
                If Not ex.ContainsErrorNumber(30212) Then MyError(ex, True)
                Return
            Catch ex As Exception
                clGuiWrapper.MainWaitingBar.StopAllProcesses()
                MyError(ex, True)
                Return
            Finally

                ' Also runs after a successful import, so the bar is stopped on every path.
                clGuiWrapper.MainWaitingBar.StopAllProcesses()
            End Try
        End If
    End Sub

    Private Sub ImportFile(ChildFileName As String)

        ' Lancer la procédure d'importation
        Dim ret As Boolean
        Dim MessagePostImport As String = ""
        Dim options As New Ixdaza.CommonApi.Sharing.ChildEstimateImportOptions
        Dim OK As Boolean = False

        ' If the import throws, the clean-up and the success message are skipped and the
        ' exception is passed on to the caller.
        Try
            ' PromptForSyncMode is passed as a callback. The call fills ret and MessagePostImport,
            ' and the latter is inserted into the success message.
            frmestimate.Sharing.ImportSharedEstimate(ChildFileName, SyncMode, options, AddressOf PromptForSyncMode, False, ret, MessagePostImport)
            OK = True
        Catch ex As Exception
            ' Resets the mode before rethrowing, so a failed import does not pass its chosen mode
            ' on to the next one.
            SyncMode = Estimate.ESynchroMode.LocalEstimateOnly
            Throw
        End Try

        If OK Then

            ' After a successful import, Gantt consistency, optional-task cleanup and reindexing
            ' run in this order before the user is told.
            currentEstimate.AdaptGanttConsistencyWithDelete(False, "", 0, 0)
            currentEstimate.CleanUpOptionalTasks()

            frmestimate.Reindex(True)

            ' The waiting bar is removed before the modal message box opens.
            clGuiWrapper.MainWaitingBar.StopAllProcesses()

            MsgBox(String.Format(My.Resources.ImportOfEstimateSuccessFull, MessagePostImport), MsgBoxStyle.Information, My.Resources.General_Information, Nothing)
        End If

        SyncMode = Estimate.ESynchroMode.LocalEstimateOnly

    End Sub

    Private Function PromptForSyncMode() As Estimate.ESynchroMode

        'displaying the prompt sync mode window
        Dim dlg As New frmPromptSyncMode()
        dlg.ShowDialog()
        ' Keeps the choice in the field as well as returning it. ImportFile resets the field once
        ' the import ends.
        SyncMode = dlg.SyncMode
        dlg.Dispose()

        'return the menu option that was selected
        Return SyncMode
    End Function

    Private Sub btnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click

        Dim hasInitialDirectory As Boolean = False
        Dim fileOpen As New OpenFileDialog()
        Dim result As String = ""
        fileOpen.Title = My.Resources.SelectEstimateToImport
        fileOpen.Filter = My.Resources.EstimateSettings_Dlg_Filter1

        ' The initial folder is chosen in this order: the selected user's folder, then
        ' DirSharingImportFrom, then DirSharingEstimates, then the estimate's own folder.
        If cmbUser.SelectedItem IsNot Nothing AndAlso UserList.ContainsKey(cmbUser.SelectedItem) AndAlso UserList(cmbUser.SelectedItem) <> "" Then
            hasInitialDirectory = True
            Dim fullpathondisk As String = currentEstimate.FullPathOnDisk
            ' The expected name is the estimate's base name plus " {user}.qdv", so "Plan.qdv" with
            ' user "Sub1" gives "Plan {Sub1}.qdv". The file is preselected only if it exists.
            Dim expectedpathfile As String = IO.Path.Combine(UserList(cmbUser.SelectedItem), IO.Path.GetFileNameWithoutExtension(fullpathondisk) & " {" & cmbUser.SelectedItem & "}.qdv")
            If File.Exists(expectedpathfile) Then
                fileOpen.InitialDirectory = UserList(cmbUser.SelectedItem)
                fileOpen.FileName = IO.Path.GetFileNameWithoutExtension(fullpathondisk) & " {" & cmbUser.SelectedItem & "}.qdv"
            Else
                fileOpen.InitialDirectory = UserList(cmbUser.SelectedItem)
            End If



        ElseIf currentEstimate.MyAPI.MainSettings.DirSharingImportFrom <> "" Then
            fileOpen.InitialDirectory = currentEstimate.MyAPI.MainSettings.DirSharingImportFrom
        ElseIf currentEstimate.MyAPI.MainSettings.DirSharingEstimates <> "" Then
            fileOpen.InitialDirectory = currentEstimate.MyAPI.MainSettings.DirSharingEstimates
        Else
            fileOpen.InitialDirectory = Path.GetDirectoryName(currentEstimate.FullPathOnDisk)
        End If
        fileOpen.CheckPathExists = True

        Dim answer As DialogResult = fileOpen.ShowDialog
        result = fileOpen.FileName
        fileOpen.Dispose()

        If answer = DialogResult.OK Then
            txtFileName.Text = result
            If result <> "" Then btnImport.Enabled = True
            busy = True
            Try
                cmbUser.SelectedItem = Nothing

                ' Selects the last user whose "{name}" appears in the chosen path. If no name
                ' appears, the combo stays empty.
                For Each username In UserList.Keys
                    If txtFileName.Text.Contains("{" & username & "}") Then
                        cmbUser.SelectedItem = username
                    End If
                Next
            Finally
                busy = False
            End Try
            ' Only a folder reached without a selected user's folder is remembered as the import
            ' folder.
            If Not hasInitialDirectory Then
                currentEstimate.MyAPI.MainSettings.DirSharingImportFrom = Path.GetDirectoryName(result)
            End If
        End If

    End Sub

    Private Sub cmbUser_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbUser.SelectedIndexChanged
        If busy Then Exit Sub

        If UserList.ContainsKey(cmbUser.SelectedItem) AndAlso UserList(cmbUser.SelectedItem) <> "" Then
            Dim fullpathondisk As String = currentEstimate.FullPathOnDisk
            ' The trailing space is kept so that the pattern "Plan {Sub1} #*" matches versioned
            ' copies. TrimEnd removes it later for the unversioned name.
            Dim expectedpathfile As String = IO.Path.Combine(UserList(cmbUser.SelectedItem), IO.Path.GetFileNameWithoutExtension(fullpathondisk) & " {" & cmbUser.SelectedItem & "} ")
            Dim folder As String = Path.GetDirectoryName(expectedpathfile)
            Dim filename As String = IO.Path.GetFileName(expectedpathfile)
            Dim di As New DirectoryInfo(folder)
            Dim MaxVersion As Integer = 0
            If di.Exists Then
                Dim files = di.GetFiles(filename & "#*")
                For Each finfo In files
                    ' For example, "Plan {Sub1} #3.qdv" gives "3". Non-numeric suffixes are
                    ' ignored, and the highest number wins.
                    Dim strversion = finfo.Name.Replace(filename & "#", "")
                    If strversion.Contains(".") Then
                        strversion = strversion.Substring(0, strversion.IndexOf("."))
                    End If
                    If IsNumeric(strversion) Then
                        MaxVersion = Math.Max(MaxVersion, CInt(strversion))
                    End If
                Next
                ' When no numbered copy exists, the fallback is "Plan {Sub1}.qdv".
                If MaxVersion > 0 Then
                    expectedpathfile = expectedpathfile & "#" & MaxVersion.ToString & ".qdv"
                Else
                    expectedpathfile = expectedpathfile.TrimEnd & ".qdv"
                End If

                If IO.File.Exists(expectedpathfile) Then
                    txtFileName.Text = expectedpathfile
                    btnImport.Enabled = True
                    Exit Sub
                End If
            Else
                ' Warns that the configured folder is missing, then falls through and clears the
                ' file name.
                MsgBox(String.Format(My.Resources.ConfiguredPathDoesNotExist, folder, cmbUser.SelectedItem, vbNewLine), MsgBoxStyle.Exclamation, My.Resources.General_Warning, Nothing)
            End If


        End If
        ' Reached when the user has no folder, no matching file exists or the folder is missing.
        ' Import stays disabled until a file is found.
        txtFileName.Text = ""
        btnImport.Enabled = False

    End Sub
End Class
End Namespace
