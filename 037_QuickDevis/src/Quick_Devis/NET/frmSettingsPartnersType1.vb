' Edits one partner application's integration settings and stores them in a small key=value ".inf"
' text file. The load handler picks which file to use: a shared copy under the startup folder's
' "Additional Software" directory wins over a copy in the user profile. If neither file exists, it
' picks where a new file will be written, based on whether the user is an admin. The chosen path
' is kept in _ThePath, and the OK handler overwrites that file from the labels and checkboxes.
Imports System.IO

Namespace Quick_Devis.NET
Public Class frmSettingsPartnersType1
    Private _AppName As String = ""
    ''' <summary>
    ''' Target .inf file, filled in by the Load handler and later written by ButtonOK_Click; it
    ''' stays empty until Load runs.
    ''' </summary>
    Private _ThePath As String = ""
    Private MyAPI As QDAPI.Common

    Public Sub New(ApplicationName As String, MyAPI As QDAPI.Common)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        _AppName = ApplicationName
        Me.MyAPI = MyAPI

        ' The application name also forms the file name (lower-cased plus ".inf"). An unknown name
        ' leaves the form with an error title and no way to save.
        Select Case _AppName
            Case "AUTOCAD"
                Text = String.Format(My.Resources.Resources.SettingsApplication, "AutoCad")
            Case "RAPSODIE"
                Text = String.Format(My.Resources.Resources.SettingsApplication, "Rapsodie")
            Case "XLPRO"
                Text = String.Format(My.Resources.Resources.SettingsApplication, "XL Pro")
            Case Else
                Me.Text = "ERROR"
                ButtonOK.Enabled = False
        End Select
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        Dim MyStreamWriter As New StreamWriter(_ThePath)

        Try
            ' These defaults are what gets written when the labels still hold the "not defined"
            ' text or an unusable value.
            Dim PathNumber As Integer = 1
            Dim DatabaseName As String = "Must_Set_A_Database.qdb"

            Try
                ' Implicit String-to-Integer conversion; non-numeric label text such as the
                ' NotDefined resource throws, and the swallowed exception leaves PathNumber at 1.
                PathNumber = LabelPath.Text
            Catch ex As Exception

            End Try

            ' Only a name ending in ".qdb" (checked case-insensitively after trimming) replaces
            ' the placeholder. For example, "Base.QDB " is saved as "Base.QDB", while the
            ' NotDefined text is not.
            If LabelDatabase.Text.Trim.ToLower.EndsWith(".qdb") Then DatabaseName = LabelDatabase.Text.Trim

            MyStreamWriter.WriteLine("PATH_NUMBER=" & PathNumber.ToString.Trim)
            MyStreamWriter.WriteLine("DATABASE_NAME=" & DatabaseName.Trim)

            If Me.CheckBoxImportArticles.Checked Then
                MyStreamWriter.WriteLine("IMPORT_ARTICLES=yes")
            Else
                MyStreamWriter.WriteLine("IMPORT_ARTICLES=no")
            End If

            If Me.CheckBoxComputeCosts.Checked Then
                MyStreamWriter.WriteLine("COMPUTE_COSTS=yes")
            Else
                MyStreamWriter.WriteLine("COMPUTE_COSTS=no")
            End If

            ' Case-insensitive comparison with the shared path. Writing there means every user
            ' will get these settings, so the user is told, and OK is disabled in case the form
            ' stays open.
            If _ThePath.ToLower = (LorsaTro.Common.CommonUtility.ApplicationStartupPath & "\Additional Software\" + _AppName.ToLower + ".inf").ToLower Then
                MsgBox(String.Format(My.Resources.Resources.SettingsAreImposedToPartners, vbCrLf, _AppName), MsgBoxStyle.Information)
                ButtonOK.Enabled = False
            End If


        Catch ex As Exception
            MsgBox("Error:" & ex.Message, MsgBoxStyle.Exclamation)
        Finally
            MyStreamWriter.Close()
        End Try

        ' The form closes even after an error message.
        Me.Close()

    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Labels start at NotDefined so that keys missing from the file are saved back with the
    ''' defaults in ButtonOK_Click.
    ''' </summary>
    Private Sub frmSettingsPartnersType1_Load(sender As Object, e As EventArgs) Handles Me.Load
        LabelPath.Text = My.Resources.Resources.NotDefined
        LabelDatabase.Text = My.Resources.Resources.NotDefined

        If File.Exists(LorsaTro.Common.CommonUtility.ApplicationStartupPath & "\Additional Software\" + _AppName.ToLower + ".inf") Then
            _ThePath = LorsaTro.Common.CommonUtility.ApplicationStartupPath & "\Additional Software\" + _AppName.ToLower + ".inf"

            ' A shared file exists, so only an admin may overwrite it. Other users can view its
            ' values but cannot save.
            If QDAPI.CommonFunctions.CurrentUserIsAdmin() = False Then
                MsgBox(String.Format(My.Resources.Resources.ImposedSettingsPartners, _AppName), MsgBoxStyle.Information)
                ButtonOK.Enabled = False
            End If

        Else
            If File.Exists(MyAPI.GetUserProfilePath & _AppName.ToLower + ".inf") Then
                _ThePath = MyAPI.GetUserProfilePath & _AppName.ToLower + ".inf"
            End If
        End If

        ' Reads keys by case-insensitive prefix; unknown lines are ignored, and any value other
        ' than "yes" (any case) unchecks its box. A later duplicate key overrides an earlier one,
        ' and a read error just ends parsing.
        If _ThePath <> "" AndAlso File.Exists(_ThePath) Then
            Dim MyStreamReader As New StreamReader(_ThePath)

            Try
                While Not MyStreamReader.EndOfStream
                    Dim OneLine As String = MyStreamReader.ReadLine

                    If OneLine.ToLower.StartsWith("PATH_NUMBER=".ToLower) Then
                        Dim xx As String = OneLine.Substring("PATH_NUMBER=".Length)
                        LabelPath.Text = xx.Trim
                    ElseIf OneLine.ToLower.StartsWith("DATABASE_NAME=".ToLower) Then
                        Dim xx As String = OneLine.Substring("DATABASE_NAME=".Length)
                        LabelDatabase.Text = xx.Trim
                    ElseIf OneLine.ToLower.StartsWith("IMPORT_ARTICLES=".ToLower) Then
                        Dim xx As String = OneLine.Substring("IMPORT_ARTICLES=".Length)
                        If xx.Trim.ToUpper = "YES" Then
                            CheckBoxImportArticles.Checked = True
                        Else
                            CheckBoxImportArticles.Checked = False
                        End If
                    ElseIf OneLine.ToLower.StartsWith("COMPUTE_COSTS=".ToLower) Then
                        Dim xx As String = OneLine.Substring("COMPUTE_COSTS=".Length)
                        If xx.Trim.ToUpper = "YES" Then
                            CheckBoxComputeCosts.Checked = True
                        Else
                            CheckBoxComputeCosts.Checked = False
                        End If
                    End If
                End While
            Catch
            Finally
                MyStreamReader.Close()
            End Try
        Else
            ' No file was found, so this picks where OK will create one: admins write the shared
            ' file, everyone else writes a personal copy in the user profile.
            If Not QDAPI.CommonFunctions.CurrentUserIsAdmin() Then
                _ThePath = MyAPI.GetUserProfilePath & _AppName.ToLower + ".inf"
            Else
                _ThePath = LorsaTro.Common.CommonUtility.ApplicationStartupPath & "\Additional Software\" + _AppName.ToLower + ".inf"
            End If
        End If
    End Sub

    Private Sub ButtonSelectDatabase_Click(sender As Object, e As EventArgs) Handles ButtonSelectDatabase.Click
        Dim MyFrmSelect As New MelneRia.frmSelectDatabase(MyAPI, MelneRia.frmSelectDatabase.EAllowedDatabaseTypes.ONLY_QDB, True, False, Mainform.Waitingbar, Mainform)

        If MyFrmSelect.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' The selected path and database fill the same labels that ButtonOK_Click converts and
            ' writes.
            LabelPath.Text = MyFrmSelect.myPath.ToString
            LabelDatabase.Text = MyFrmSelect.SelectedDatabaseInfo.Name
        End If
    End Sub
End Class
End Namespace
