' Chooses the profile under which the estimate is used, reading the profiles from its
' UserProfileNames table. The constructor may settle the choice without input and return early
' with ProfileID set: through CustomConnectionImageObject from version 3, through the user's NT
' groups, or through a default profile with no password. Otherwise it fills the profile list and,
' unless NT groups stand in for it, shows the password box. OK checks the password, and Loggin
' sets ProfileID and StorePassWord.
Imports QDAPI.Common
Imports QDAPI.Estimate
Imports System.Data.SQLite
Imports LorsaTro.Common.Crypto

Namespace Quick_Devis.NET
Public Class frmEnterPassword
    Private estimate As QDAPI.Estimate
    ''' <summary>
    ''' The result: the chosen profile ID; "{CANCELLED}" when the custom connection path refuses or
    ''' yields no usable profile; "" when the dialog is cancelled.
    ''' </summary>
    Public ProfileID As String = ""
    ''' <summary>
    ''' Set on OK to the typed password, but only when the store box is checked.
    ''' </summary>
    Public StorePassWord As String = ""

    Private Structure SProfiles
        Public ProfileID As String
        Public FullName As String
        Public Password As String
        Public NTGroup As String
        Public StorePasswordAllowed As Boolean
    End Structure
    ''' <summary>
    ''' Keyed by full name, as the combo box shows them; with duplicate full names only the first
    ''' row read is kept.
    ''' </summary>
    Private Profiles As New Dictionary(Of String, SProfiles)
    ''' <summary>
    ''' True when the list holds only the profiles matched by the user's NT groups; Loggin then
    ''' records the chosen profile's group.
    ''' </summary>
    Private UseNTGroups As Boolean = False
    ''' <summary>
    ''' Cleared when NT group membership stands in for the password; this hides the password
    ''' controls and skips the check on OK.
    ''' </summary>
    Private PasswordRequired As Boolean = True
    Private StorePasswordAllowed As Boolean = False
    Private mUserSettings As UserSettings
    Public Sub New(ByVal estimate As QDAPI.Estimate, ForcePasswordPrompting As Boolean, OnOpeningEstimate As Boolean, OnlyAdminAllowed As Boolean)

        ' This call is required by the designer.
        Me.estimate = estimate
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim NTGroup As String = ""

        ' The Try has no Catch, and its Finally also runs on each early Exit Sub below. It writes
        ' SYS_AD_Group with NTGroup, which stays "" unless exactly one NT group matched.
        Try
            Me.mUserSettings = New UserSettings(estimate, estimate.DefaultProfileID)

            Dim currentSettings As UserSettings.Settings = mUserSettings.hu

            Dim tmpSQLcmd As New SQLiteCommand("", estimate.EstimateConnection)
            ' With OnlyAdminAllowed only the profile with ID 'Admin' is read, so it is the only
            ' one that can be listed or matched.
            If OnlyAdminAllowed Then
                tmpSQLcmd.CommandText = "Select * from UserProfileNames Where ProfileID = 'Admin' order by FullName "
            Else
                tmpSQLcmd.CommandText = "Select * from UserProfileNames order by FullName"
            End If

            Dim dba As New SQLiteDataAdapter(tmpSQLcmd)
            Dim tbl As New DataTable
            dba.Fill(tbl)
            dba.Dispose()
            tmpSQLcmd.Dispose()

            Dim UserarrProfileID As New Dictionary(Of String, String)
            Dim UserStrings As New List(Of String)
            Dim NtGroupStrings As New List(Of String)
            Dim CurrentSProfiles As New SProfiles
            Dim DefaultSProfiles As New SProfiles
            Dim IsUserAdmin As Boolean = False
            Dim HasNTGroups As Boolean = False
            For Each r As DataRow In tbl.Rows
                Dim sp As SProfiles
                sp.ProfileID = r.Item("ProfileId").ToString
                sp.FullName = r.Item("FullName").ToString
                ' Stored already passed through DecryptData, so OK compares it directly with the
                ' typed text.
                sp.Password = DecryptData(r.Item("Password").ToString)
                sp.NTGroup = r.Item("NTGroup").ToString
                sp.StorePasswordAllowed = CType(r.Item("StorePassword"), Integer) = 1

                ' Keeps the rows matching currentSettings and the default profile, for
                ' preselection and for opening without a password; an unmatched struct keeps an
                ' empty ProfileID.
                If currentSettings.ProfileID = sp.ProfileID Then
                    CurrentSProfiles = sp
                End If

                If estimate.DefaultProfileID <> "" Then
                    If estimate.DefaultProfileID = sp.ProfileID Then
                        DefaultSProfiles = sp
                    End If
                End If

                If Not Profiles.ContainsKey(sp.FullName) Then
                    Profiles.Add(sp.FullName, sp)
                    UserStrings.Add(sp.FullName)
                End If

                ' Maps profile ID to full name; the IDs returned by the custom connection object
                ' are checked against it.
                If Not UserarrProfileID.ContainsKey(sp.ProfileID) Then
                    UserarrProfileID.Add(sp.ProfileID, sp.FullName)
                End If
            Next

            Dim ProfileIDs As New List(Of String)
            ' When this object returns a list, the constructor exits after this block whatever the
            ' list holds; a Nothing result falls through to the normal choice.
            If Not IsNothing(QDAPI.Common.CustomConnectionImageObject) AndAlso CustomConnectionImageObject.GetVersion >= 3 Then
                Dim mvars = estimate.GetGlobalVariables(-1)
                Dim CheckedGlobVars As New Dictionary(Of String, Object)
                For Each gvar In mvars
                    CheckedGlobVars.Add(gvar.Key, gvar.Value.Value)
                Next

                Try

                    ' Version 4 and up also receives the estimate's path on disk.
                    If CustomConnectionImageObject.GetVersion >= 4 Then
                        ProfileIDs = CustomConnectionImageObject.GetUserProfileName(Environment.UserName.ToString.Trim, CheckedGlobVars, UserarrProfileID, estimate.FullPathOnDisk)
                    Else
                        ProfileIDs = CustomConnectionImageObject.GetUserProfileName(Environment.UserName.ToString.Trim, CheckedGlobVars, UserarrProfileID)
                    End If
                Catch ex As Exception
                    MdlCommonQDV.MsgBox(My.Resources.Resources.NoProfileAllowed, MsgBoxStyle.Exclamation, My.Resources.Resources.NotAuthorized)
                    ProfileID = "{CANCELLED}"
                    Exit Sub
                End Try
                If Not IsNothing(ProfileIDs) Then

                    If ProfileIDs.Count > 0 Then
                        Dim strArray As String() = ProfileIDs.ToArray
                        ' A single ID is taken only if it names a listed profile. Several known
                        ' IDs go to frmSelectCustomProfile, each entry being the full name, 1000
                        ' spaces, then the ID; an empty ReturnedProfile counts as cancelled.
                        If ProfileIDs.Count = 1 Then
                            If UserarrProfileID.ContainsKey(strArray(0)) Then
                                ProfileID = strArray(0)
                            Else
                                ProfileID = "{CANCELLED}"
                            End If
                        Else
                            Dim strList As New List(Of String)
                            For Each p As String In ProfileIDs
                                If UserarrProfileID.ContainsKey(p) Then
                                    strList.Add(UserarrProfileID.Item(p) & Space(1000) & p)
                                End If
                            Next
                            If strList.Count > 0 Then
                                Dim frmSelectProfile As New frmSelectCustomProfile(strList)
                                frmSelectProfile.ShowDialog()
                                ProfileID = frmSelectProfile.ReturnedProfile
                                frmSelectProfile.Dispose()
                                If ProfileID = "" Then ProfileID = "{CANCELLED}"
                            Else
                                ProfileID = "{CANCELLED}"
                            End If
                        End If
                    Else
                        ProfileID = "{CANCELLED}"
                    End If
                    Exit Sub
                End If
            End If

            For Each p In Profiles.Values
                If p.NTGroup <> "" Then
                    HasNTGroups = True
                End If
            Next
            ' Forced prompting skips the group lookup, so the count below stays 0 and the password
            ' stays required.
            If HasNTGroups And ForcePasswordPrompting = False Then
                Dim GroupNames = MelneRia.clActiveDirectory.GetCurrentUserNTGroups(estimate.MyAPI.CommonSettings.DomainSettings)
                If GroupNames.Count > 0 Then
                    For Each gp In Profiles.Values
                        If GroupNames.Contains(gp.NTGroup) Then
                            NtGroupStrings.Add(gp.FullName)
                            If gp.ProfileID = "Admin" Then IsUserAdmin = True
                        End If
                    Next
                End If
            End If

            ' One matched non-Admin group logs in as that profile without showing the dialog. One
            ' matched Admin group with 2 or more profiles lists all profiles, with no password.
            ' Two or more groups list all profiles for an admin and only the matched ones
            ' otherwise, both with no password. With no match, all profiles are listed and the
            ' password is required.
            Select Case NtGroupStrings.Count
                Case 1
                    NTGroup = Profiles.Item(NtGroupStrings(0)).NTGroup
                    If IsUserAdmin And UserStrings.Count > 1 Then
                        UseNTGroups = False
                        PasswordRequired = False

                    Else
                        ProfileID = Profiles.Item(NtGroupStrings(0)).ProfileID
                        Exit Sub
                    End If
                Case 0

                Case Else
                    If IsUserAdmin Then
                        UseNTGroups = False
                        PasswordRequired = False
                    Else
                        UseNTGroups = True
                        PasswordRequired = False
                    End If

            End Select

            ' On opening, a default profile with an empty password is taken at once; a single
            ' non-Admin group match has already exited above.
            If OnOpeningEstimate Then
                If DefaultSProfiles.ProfileID <> "" Then
                    If DefaultSProfiles.Password = "" Then
                        ProfileID = estimate.DefaultProfileID
                        Exit Sub
                    End If
                End If
            End If

            txtPassword.Visible = PasswordRequired
            lblPassword.Visible = PasswordRequired
            LineShape2.Visible = PasswordRequired
            chkStorePassword.Visible = PasswordRequired
            Panel1.Height = If(PasswordRequired, 166, 70)
            Me.Height = If(PasswordRequired, 199, 130)

            If UseNTGroups Then
                cmbProfile.Items.AddRange(NtGroupStrings.ToArray)
            Else
                cmbProfile.Items.AddRange(UserStrings.ToArray)
            End If
            chkStorePassword.Enabled = False
            chkStorePassword.Checked = False
            ' Setting SelectedItem raises cmbProfile_SelectedIndexChanged, which clears the text
            ' and sets StorePasswordAllowed before the password from currentSettings is put in.
            ' Writing that text raises txtPassword_TextChanged, which unchecks the box, so
            ' checking and locking must come after it.
            If CurrentSProfiles.ProfileID <> "" AndAlso cmbProfile.Items.Contains(CurrentSProfiles.FullName) Then
                cmbProfile.SelectedItem = CurrentSProfiles.FullName

                If currentSettings.Password <> "" Then

                    txtPassword.Text = DecryptData(currentSettings.Password)
                    If StorePasswordAllowed Then
                        If txtPassword.Text <> "" Then
                            chkStorePassword.Checked = True
                            chkStorePassword.Enabled = False
                        End If
                    End If

                End If
            Else
                cmbProfile.SelectedIndex = 0
            End If

        Finally
            ' The three change flags are saved and restored around the write, so recording the
            ' group does not mark the estimate as changed or needing a repaint or recalc.
            If ForcePasswordPrompting = False Then
                Dim tmpml As Boolean = estimate.mustrecord
                Dim tmpmrr As Boolean = estimate.MustRepaintReport
                Dim tmpmrcr As Boolean = estimate.MustRecalcReport
                estimate.WriteGlobalVariable("SYS_AD_Group", 0, NTGroup, 1, False, True, False, False) 'je dois écrire ça avant le "loggin" car à ce stade Admin n'a pas encore les droits d'écrire sur SYS_AD_Group
                estimate.mustrecord = tmpml
                estimate.MustRepaintReport = tmpmrr
                estimate.MustRecalcReport = tmpmrcr
            End If
        End Try

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        StorePassWord = ""
        ' Nothing happens without a selection or with a name missing from Profiles; a wrong
        ' password keeps the dialog open.
        If cmbProfile.SelectedItem <> "" Then
            If Profiles.ContainsKey(cmbProfile.SelectedItem) Then
                If PasswordRequired Then
                    If Profiles.Item(cmbProfile.SelectedItem).Password <> txtPassword.Text Then
                        MdlCommonQDV.MsgBox(My.Resources.Resources.InvalidPassword, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Exit Sub
                    End If
                End If

                Loggin()
            End If
        End If
    End Sub
    Private Sub Loggin()

        ProfileID = Profiles.Item(cmbProfile.SelectedItem).ProfileID
        ' Only with NT groups does the chosen profile's group replace the value the constructor
        ' wrote.
        If UseNTGroups Then
            Dim tmpml = estimate.mustrecord
            Dim tmpmrr = estimate.MustRepaintReport
            Dim tmpmrcr = estimate.MustRecalcReport
            estimate.WriteGlobalVariable("SYS_AD_Group", 0, Profiles.Item(cmbProfile.SelectedItem).NTGroup.ToString, EGlobalVarAccess.Modify, False, True, False, False) 'je dois écrire ça avant le "loggin" car à ce stade Admin n'a pas encore les droits d'écrire sur SYS_AD_Group
            estimate.mustrecord = tmpml
            estimate.MustRepaintReport = tmpmrr
            estimate.MustRecalcReport = tmpmrcr
        End If
        DialogResult = Windows.Forms.DialogResult.OK
        If chkStorePassword.Checked Then StorePassWord = txtPassword.Text

        Me.Close()


    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Searches the stored settings for this estimate's path (case-insensitive) and the selected
    ''' profile, and the first such entry ends the search. An empty stored password leaves the box
    ''' empty; otherwise the box is filled, and when storing is allowed the store box is checked and
    ''' locked.
    ''' </summary>
    Private Sub cmbProfile_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbProfile.SelectedIndexChanged
        txtPassword.Text = ""
        txtPassword.Focus()
        StorePasswordAllowed = False
        If cmbProfile.SelectedItem <> "" Then
            If Profiles.ContainsKey(cmbProfile.SelectedItem) Then
                Dim p As SProfiles = Profiles.Item(cmbProfile.SelectedItem)
                If p.StorePasswordAllowed Then StorePasswordAllowed = True
                For Each us In mUserSettings.AllSettings.Values
                    If us.FileName.ToLower = estimate.FullPathOnDisk.ToLower AndAlso us.ProfileID = p.ProfileID Then
                        If us.Password = "" Then
                            Exit For
                        Else
                            txtPassword.Text = DecryptData(us.Password)
                            If StorePasswordAllowed Then
                                If txtPassword.Text <> "" Then
                                    chkStorePassword.Checked = True
                                    chkStorePassword.Enabled = False
                                    Exit Sub
                                End If
                            End If

                            Exit For
                        End If
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Any edit unchecks the store box, so a stored password that has been changed must be chosen
    ''' for storage again. The box is enabled only for non-empty text on a profile that allows
    ''' storing.
    ''' </summary>
    Private Sub txtPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged
        chkStorePassword.Checked = False
        If txtPassword.Text <> "" Then
            chkStorePassword.Enabled = StorePasswordAllowed
        Else
            chkStorePassword.Enabled = False
        End If
    End Sub
End Class
End Namespace
