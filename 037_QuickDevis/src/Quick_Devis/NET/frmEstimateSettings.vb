' A settings dialog that loads user, shared and per-estimate options into its controls on Load,
' lets the user edit a numbered list of master estimate files, and writes everything back only
' when OK is pressed, while Cancel just closes the form. The constructor stores the API and the
' optional active estimate before InitializeComponent, because Load and OK read both. Favorites
' are persisted as "name<TAB>path" strings, and the list view's first column holds a 1-based
' position that is rewritten after every remove or move. An options button shows or hides a lower
' panel by switching the form between two heights.
Namespace Quick_Devis.NET
Public Class frmEstimateSettings

    Dim ActiveEstimate As QDAPI.Estimate
    Dim MyAPI As QDAPI.Common
    ''' <summary>
    ''' True while the lower options panel is shown; it starts False to match Load hiding Panel2,
    ''' and ResizeForm reads it to pick the layout.
    ''' </summary>
    Dim ToggleOption As Boolean = False
    Private Sub frmEstimateSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            chkPromptName.Checked = MyAPI.MainSettings.PromptForName
            txtDomain.Text = MyAPI.MainSettings.ProMoDomain

            ' Only the first stored entry is checked for the two-field shape, for example
            ' "Base<TAB>C:\Est\base.qdv" splits into a name and a path; the loop then treats every
            ' entry the same way.
            If MyAPI.CommonSettings.ListOfMasterEstimates.Count > 0 Then
                Dim A() As String = MyAPI.CommonSettings.ListOfMasterEstimates.ToArray
                Dim I As String() = A(0).Split(vbTab)
                If I.Length = 2 Then
                    For N As Integer = 0 To A.Length - 1
                        I = A(N).Split(vbTab)

                        With lwFavorites.Items.Add(CStr(lwFavorites.Items.Count + 1))
                            .SubItems.Add(I(0).Trim)
                            .SubItems.Add(I(1).Trim)
                            .ImageIndex = 0
                        End With
                    Next
                Else
                    ' When the first entry does not split into exactly two fields, the whole list
                    ' is emptied rather than partly loaded.
                    MsgBox("Master estimates has wrong format and is therefore removed!", MsgBoxStyle.Critical, My.Resources.Resources.General_Error, 0)
                    MyAPI.CommonSettings.ListOfMasterEstimates.Clear()
                End If
            End If

            ' Record options stay disabled when no estimate is open or when the estimate is
            ' workflow controlled.
            Dim EnableProjectSettings As Boolean = False
            If Not (ActiveEstimate Is Nothing) Then
                EnableProjectSettings = Not (ActiveEstimate.WorkFlowControlled)
            End If
            chkAutoRecord.Enabled = EnableProjectSettings
            rbUsingButton.Enabled = EnableProjectSettings
            rbWhenCalculating.Enabled = EnableProjectSettings
            rbWhenRecording.Enabled = EnableProjectSettings

            chkOpenManagementCommon.Checked = MyAPI.CommonSettings.OpenManagementCommon
            txtDirManagement.Text = MyAPI.CommonSettings.NameManagementCommon
            If Not (ActiveEstimate Is Nothing) Then
                ' Passes the four control states in the same order that btnOK_Click later passes
                ' to StoreProjectSettings.
                ActiveEstimate.GetProjectSettings(chkAutoRecord.Checked, rbUsingButton.Checked, rbWhenCalculating.Checked, rbWhenRecording.Checked)
            End If

            ' The form opens collapsed; 304 is the same height ResizeForm uses for the collapsed
            ' layout.
            Panel2.Visible = False
            Height = 304


            ' Pre-selecting the first row lets Up, Down and Remove act at once.
            If lwFavorites.Items.Count > 0 Then
                lwFavorites.Items(0).Selected = True
                lwFavorites.Items(0).Focused = True
                lwFavorites.Focus()
            End If

        Catch ex As Exception
            MyError(ex, True)
        End Try

    End Sub

    Private Sub btnAppend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAppend.Click

        Try

            Dim dlgOpen As New OpenFileDialog
            With dlgOpen
                .Title = My.Resources.Resources.EstimateSettings_Dlg_Title
                .Filter = My.Resources.Resources.EstimateSettings_Dlg_Filter1
                If MyAPI.MainSettings.DirEstimates <> "" Then
                    .InitialDirectory = MyAPI.MainSettings.DirEstimates
                End If
                .CheckFileExists = True
                .ShowDialog()
                ' An empty FileName means the dialog was cancelled, so nothing is added.
                If .FileName = "" Then
                    Return
                End If
                Dim I As Integer
                ' Duplicates are detected by an exact string match on the full path column; a
                ' match beeps and adds nothing.
                For I = 0 To lwFavorites.Items.Count - 1
                    If .FileName = lwFavorites.Items(I).SubItems(2).Text Then
                        Call Beep()
                        Return
                    End If
                Next
                ' The new row gets position Count+1, the bare file name for display and the full
                ' path for saving.
                With lwFavorites.Items.Add(CStr(lwFavorites.Items.Count + 1))
                    .SubItems.Add(dlgOpen.SafeFileName)
                    .SubItems.Add(dlgOpen.FileName)
                    .ImageIndex = 0
                End With
            End With

            If lwFavorites.SelectedItems.Count >= 0 Then
                ' Selects the row just appended, which is always the last one.
                lwFavorites.Items(lwFavorites.Items.Count - 1).Selected = True
                lwFavorites.Items(lwFavorites.Items.Count - 1).Focused = True
                ' Mets le focus dans la liste! Contourne un bug.
                Me.lwFavorites.Focus()
            End If


        Catch ex As Exception
            MyError(ex, True)
        End Try

    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click

        Try

            ' Only the first selected row is removed.
            If lwFavorites.SelectedItems.Count > 0 Then
                Dim I As Integer = lwFavorites.SelectedItems(0).Index
                lwFavorites.SelectedItems(0).Remove()
            End If

            ' Renumbering is needed because removal leaves gaps in the position column.
            FixFavoritesPositions()


            If lwFavorites.Items.Count > 0 Then
                lwFavorites.Items(lwFavorites.Items.Count - 1).Selected = True
                lwFavorites.Items(lwFavorites.Items.Count - 1).Focused = True
                Me.lwFavorites.Focus()
            End If


        Catch ex As Exception
            MyError(ex, True)
        End Try

    End Sub
    ''' <summary>
    ''' Rewrites the first column as Index+1 for every row, e.g. after removing row 2 of four the
    ''' labels "1,3,4" become "1,2,3"; BeginUpdate and EndUpdate keep the list from repainting for
    ''' each row.
    ''' </summary>
    Private Sub FixFavoritesPositions()
        lwFavorites.BeginUpdate()
        For Each lvItm As ListViewItem In lwFavorites.Items
            lvItm.Text = CStr(lvItm.Index + 1)
        Next
        lwFavorites.EndUpdate()

    End Sub
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Try

            MyAPI.MainSettings.PromptForName = chkPromptName.Checked
            MyAPI.MainSettings.ProMoDomain = txtDomain.Text

            ' Rows are saved in display order in the same tab-separated format that Load parses,
            ' so moving rows changes the stored order.
            Dim A As New List(Of String)
            For Each lvItm As ListViewItem In lwFavorites.Items
                A.Add(lvItm.SubItems(1).Text & vbTab & lvItm.SubItems(2).Text)
            Next
            MyAPI.CommonSettings.ListOfMasterEstimates = New List(Of String)(A)

            MyAPI.CommonSettings.OpenManagementCommon = chkOpenManagementCommon.Checked
            MyAPI.CommonSettings.NameManagementCommon = txtDirManagement.Text

            ' Project settings are written only when an estimate was supplied to the constructor.
            If Not (ActiveEstimate Is Nothing) Then
                ActiveEstimate.StoreProjectSettings(chkAutoRecord.Checked, rbUsingButton.Checked, rbWhenCalculating.Checked, rbWhenRecording.Checked)
            End If
            Me.Close()


        Catch ex As Exception
            MyError(ex, True)
        End Try

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Public Sub New(ByVal MyAPI As QDAPI.Common, ByVal ActiveEstimate As QDAPI.Estimate)

        ' The fields must be set before InitializeComponent because the form's Load handler
        ' dereferences MyAPI.
        Me.MyAPI = MyAPI
        Me.ActiveEstimate = ActiveEstimate
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub btnUp_Click(sender As Object, e As EventArgs) Handles btnUp.Click
        If lwFavorites.SelectedItems.Count >= 1 Then
            ' Only the first selected row moves, one step at a time; row 0 cannot move up.
            Dim Idx As Integer = lwFavorites.SelectedIndices(0)
            If Idx > 0 Then 'can move up if index greater than 0.
                MoveItemToPosition(Idx, Idx - 1)
            End If
        End If
    End Sub

    Private Sub btnDown_Click(sender As Object, e As EventArgs) Handles btnDown.Click
        If lwFavorites.SelectedItems.Count >= 1 Then
            Dim Idx As Integer = lwFavorites.SelectedIndices(0)
            If Idx < lwFavorites.Items.Count - 1 Then ' Is it already the bottom item? then cant move down
                MoveItemToPosition(Idx, Idx + 1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes the row and reinserts it at toIdx, then relabels only the moved row and the row now
    ''' at fromIdx; that is enough because both callers move by exactly one place, e.g. moving index
    ''' 2 to 1 relabels them "2" and "3".
    ''' </summary>
    Private Sub MoveItemToPosition(fromIdx As Integer, toIdx As Integer)
        lwFavorites.BeginUpdate()
        Dim selItm As ListViewItem = lwFavorites.Items(fromIdx)
        lwFavorites.Items.RemoveAt(fromIdx)
        lwFavorites.Items.Insert(toIdx, selItm)
        selItm.Selected = True
        selItm.Text = CStr(selItm.Index + 1)
        lwFavorites.Items(fromIdx).Text = CStr(lwFavorites.Items(fromIdx).Index + 1) 'update the display index of the item now at the old position
        lwFavorites.EndUpdate()
    End Sub

    Private Sub btnOptions_Click(sender As Object, e As EventArgs) Handles BtnOptions.Click
        ' Flips the panel state, and ResizeForm then applies the matching layout.
        If ToggleOption Then
            ToggleOption = False
        Else
            ToggleOption = True
        End If
        ResizeForm()
    End Sub
    ''' <summary>
    ''' The width stays 488 in both states; only the height changes, 304 collapsed and 578 expanded,
    ''' with the arrow image showing which way the next click goes.
    ''' </summary>
    Private Sub ResizeForm()
        BtnOptions.Size = New System.Drawing.Size(25, 25)
        BtnOptions.Text = Nothing
        BtnOptions.Location = New Point(439, 3)

        If Not ToggleOption Then
            BtnOptions.Image = My.Resources.fleche_droite_16
            Panel2.Visible = False
            Me.Size = New Size(488, 304)
        Else
            BtnOptions.Image = My.Resources.fleche_gauche_16
            Panel2.Visible = True
            Me.Size = New Size(488, 578)
        End If
    End Sub

    Private Sub btnGetCurrentDomain_Click(sender As Object, e As EventArgs) Handles btnGetCurrentDomain.Click
        ' The text box is filled with the user's domain only when the domain check succeeds;
        ' otherwise a warning is shown and the text stays as it was.
        If LorsaTro.Common.ActiveDirectory.CheckIsDomainAccessible(Nothing) Then
            txtDomain.Text = Environment.UserDomainName
        Else
            MsgBox(My.Resources.Resources.NotInDomain, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
        End If
    End Sub

    Private Sub btnDirManagement_Click(sender As Object, e As EventArgs) Handles btnDirManagement.Click
        Try
            Dim dlgOpen As New OpenFileDialog

            dlgOpen.Filter = My.Resources.Resources.Manage_ManagFilter
            If MyAPI.MainSettings.DirEstimates <> "" Then
                dlgOpen.InitialDirectory = MyAPI.MainSettings.DirEstimates
            End If
            dlgOpen.ShowDialog()

            ' Cancelling the dialog leaves the existing text unchanged.
            If dlgOpen.FileName = "" Then Exit Sub
            txtDirManagement.Text = dlgOpen.FileName

        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub
End Class
End Namespace
