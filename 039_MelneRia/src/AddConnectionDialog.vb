''' <summary>
''' Collects the settings for a SQL server connection: server, database, authentication mode and
''' credentials. The dialog closes with OK only after a test connection succeeds. setState
''' recomputes which buttons are enabled on load, on every text edit and on every change of
''' authentication mode, so Test and OK work only once the required fields are filled. The two
''' create buttons build a database path carrying the encrypted password, read the server's
''' collations through tempdb, and let the user choose one. They then create the database while the
''' shared progress bar runs, and the callers read the results back through the public properties.
''' </summary>
Public Class AddConnectionDialog

    Private _providerName As String
    Private _waitingBar As QDAPI.INotifyProgress
    Private _qdvAPI As QDAPI.Common

    Public Sub New(providerName As String, waitingBar As QDAPI.INotifyProgress, qdvAPI As QDAPI.Common, enableIndexes As Boolean)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _providerName = providerName
        _waitingBar = waitingBar
        _qdvAPI = qdvAPI
        ' The indexes button is enabled only when the caller asks for it, and it stays that way
        ' because setState never touches it.
        btnCreateIndexes.Enabled = enableIndexes

        rbWindowsAuth.Checked = True
        ' Checking rbWindowsAuth raises rbSQLServerAuth's CheckedChanged only if that button was
        ' checked. The direct call makes sure the credential fields start disabled either way, and
        ' the handler ignores its arguments, so Nothing is fine.
        rbSQLServerAuth_CheckedChanged(Nothing, Nothing)
    End Sub

#Region "Properties"

    Public Property ServerName As String
        Get
            Return txtServerName.Text
        End Get
        Set(value As String)
            txtServerName.Text = value
        End Set
    End Property

    Public Property DatabaseName As String
        Get
            Return txtDbName.Text
        End Get
        Set(value As String)
            txtDbName.Text = value
        End Set
    End Property

    Public Property WindowsAuthentication As Boolean
        Get
            Return rbWindowsAuth.Checked
        End Get
        Set(value As Boolean)
            rbWindowsAuth.Checked = value
            ' Both buttons are set so exactly one is checked. Changing rbSQLServerAuth fires its
            ' handler, which enables or disables the credential fields and refreshes the button
            ' state.
            rbSQLServerAuth.Checked = Not value
        End Set
    End Property

    Public Property UserName As String
        Get
            Return txtUserName.Text
        End Get
        Set(value As String)
            txtUserName.Text = value
        End Set
    End Property

    Public Property Password As String
        Get
            Return txtPassword.Text
        End Get
        Set(value As String)
            txtPassword.Text = value
        End Set
    End Property
#End Region

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' OK passes True for suppressOkMes, while the Test button passes False. On failure the
        ' dialog stays open so the user can correct the fields.
        If TestConnection(txtDbName.Text, True) Then
            DialogResult = DialogResult.OK
            Close()
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub


    Private Sub rbSQLServerAuth_CheckedChanged(sender As Object, e As EventArgs) Handles rbSQLServerAuth.CheckedChanged
        txtUserName.Enabled = rbSQLServerAuth.Checked
        txtPassword.Enabled = rbSQLServerAuth.Checked
        chkSavePsw.Enabled = rbSQLServerAuth.Checked
        setState()
    End Sub

    Private Sub setState()
        ' Example: server "SRV", database "Db", SQL auth, user "sa" and an empty password give
        ' False, so both buttons are disabled. With Windows auth the user and password are not
        ' checked.
        btnTestConnection.Enabled = Not String.IsNullOrEmpty(txtServerName.Text) AndAlso Not String.IsNullOrEmpty(txtDbName.Text) AndAlso
                                    (rbWindowsAuth.Checked OrElse (Not String.IsNullOrEmpty(txtUserName.Text) AndAlso Not String.IsNullOrEmpty(txtPassword.Text)))
        btnOK.Enabled = btnTestConnection.Enabled
    End Sub

    ''' <summary>
    ''' One handler serves all four text boxes, so any edit re-evaluates whether the buttons are
    ''' enabled.
    ''' </summary>
    Private Sub txt_TextChanged(sender As Object, e As EventArgs) Handles txtServerName.TextChanged, txtPassword.TextChanged, txtUserName.TextChanged, txtDbName.TextChanged
        setState()
    End Sub

    Private Sub AddConnectionDialog_Load(sender As Object, e As EventArgs) Handles Me.Load
        setState()
    End Sub

    Private Sub btnTestConnection_Click(sender As Object, e As EventArgs) Handles btnTestConnection.Click
        TestConnection(txtDbName.Text, False)
    End Sub

    Private Sub btnCreateArticleDb_Click(sender As Object, e As EventArgs) Handles btnCreateArticleDb.Click
        Cursor = Cursors.WaitCursor
        Try
            ' The path carries the encrypted password and the fixed name "All Articles.qdb".
            ' GetDatabaseCollations decrypts it again to open its own connection.
            Dim qdvDbPath As New QDAPI.QdvDatabasePath(_providerName, txtServerName.Text, txtDbName.Text, txtUserName.Text,
                                                       LorsaTro.Common.Crypto.EncryptData(txtPassword.Text), rbWindowsAuth.Checked, "All Articles.qdb", "")
            Dim serverCollation As String = Nothing
            Dim selectedCollation As String = Nothing
            ' Arguments are evaluated left to right, so GetDatabaseCollations fills
            ' serverCollation through ByRef before it is passed as the second argument. A
            ' connection failure here goes to the general catch.
            Using selDBCollationDlg As New SelectDatabaseCollation(GetDatabaseCollations(qdvDbPath, serverCollation), serverCollation)
                If selDBCollationDlg.ShowDialog = DialogResult.OK Then
                    ' When the server collation is kept, selectedCollation stays Nothing for the
                    ' create call.
                    If Not selDBCollationDlg.UseServerCollation Then
                        selectedCollation = selDBCollationDlg.SelectedCollationName
                    End If
                Else
                    ' Cancelling leaves without creating anything, and the Finally block still
                    ' restores the cursor and stops the progress bar.
                    Exit Sub
                End If
            End Using
            ' The progress bar starts only after the modal collation dialog has closed.
            _waitingBar.StartProcess(My.Resources.CreateArticleDatabase, 100, True, False, 5000)
            Utility.CreateArticleDatabase(qdvDbPath, False, _qdvAPI, selectedCollation)
            ' The bar is stopped before the success message appears, and Finally calls
            ' StopAllProcesses again on every path.
            _waitingBar.StopAllProcesses()
            MsgBox(My.Resources.ArticleDatabaseWasCreatedSucessfully, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, My.Resources.General_Information, CType(0, MsgBoxResult))

        Catch qdvEx As QDAPI.QDAPIException
            ' Every exception of the API's exception type is reported with the already-exists
            ' message. Any other exception goes to the general error handler.
            MsgBox(My.Resources.TheDatabaseAlreadyExists, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.General_Warning, CType(0, MsgBoxResult))
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            _waitingBar.StopAllProcesses()
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub btnCreateSetDb_Click(sender As Object, e As EventArgs) Handles btnCreateSetDb.Click
        Cursor = Cursors.WaitCursor
        Try
            ' Unlike the article database, this path uses the API's remote server provider
            ' constant instead of _providerName, with the fixed name "All Sets.grp".
            Dim qdvDbPath As New QDAPI.QdvDatabasePath(QDAPI.Common.RemoteDatabaseServerProviderName, txtServerName.Text, txtDbName.Text, txtUserName.Text,
                                                       LorsaTro.Common.Crypto.EncryptData(txtPassword.Text), rbWindowsAuth.Checked, "All Sets.grp", "")
            Dim serverCollation As String = Nothing
            Dim selectedCollation As String = Nothing
            Using selDBCollationDlg As New SelectDatabaseCollation(GetDatabaseCollations(qdvDbPath, serverCollation), serverCollation)
                If selDBCollationDlg.ShowDialog = DialogResult.OK Then
                    If Not selDBCollationDlg.UseServerCollation Then
                        selectedCollation = selDBCollationDlg.SelectedCollationName
                    End If
                Else
                    Exit Sub
                End If
            End Using

            _waitingBar.StartProcess(My.Resources.CreateSetDatabase, 100, True, False, 5000)
            Utility.CreateGroupDataBase(qdvDbPath, False, _qdvAPI, selectedCollation)
            _waitingBar.StopAllProcesses()
            MsgBox(My.Resources.SetDatabaseWasCreatedSuccessfully, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, My.Resources.General_Information, CType(0, MsgBoxResult))
        Catch qdvEx As QDAPI.QDAPIException
            MsgBox(My.Resources.TheDatabaseAlreadyExists, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.General_Warning, CType(0, MsgBoxResult))
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            _waitingBar.StopAllProcesses()
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Function GetDatabaseCollations(qdvDbPath As QDAPI.QdvDatabasePath, ByRef serverCollation As String) As Dictionary(Of String, String)
        ' The connection goes to tempdb, so collations can be listed before the target database
        ' exists. The password is decrypted back from the path.
        Using cm As New LorsaTro.Data.ConnectionManager(qdvDbPath.ProviderName, qdvDbPath.Server, qdvDbPath.Proxy, "tempdb", qdvDbPath.UserName, LorsaTro.Common.Crypto.DecryptData(qdvDbPath.Psw), qdvDbPath.WindowsAuthentication)
            cm.OpenConnection()
            serverCollation = cm.ServerCollation
            ' Returning inside Using still disposes the connection manager after the collations
            ' have been read.
            Return cm.GetDatabaseCollations()
        End Using
    End Function

    Private Function TestConnection(databaseName As String, suppressOkMes As Boolean) As Boolean
        ' Unlike the create buttons, this sends the password as plain text, along with an empty
        ' proxy and Nothing for the ninth argument.
        Return Utility.TestConnection(_providerName, txtServerName.Text, "", databaseName, txtUserName.Text, txtPassword.Text, rbWindowsAuth.Checked, suppressOkMes, Nothing, _waitingBar)
    End Function

    Private Sub btnCreateIndexes_Click(sender As Object, e As EventArgs) Handles btnCreateIndexes.Click
        Try
            Using d As New CreateIndexes()
            If d.ShowDialog = DialogResult.OK Then
                ' The wait cursor is set only after the options dialog is accepted, so it is not
                ' shown while the user fills it in.
                Me.Cursor = Cursors.WaitCursor
                ' The connection is built from the public properties, which read the same text
                ' boxes and radio button as the other methods.
                QDAPI.QDVDatabaseList.PublishArticleDatabases(New LorsaTro.Data.ConnectionManager(_providerName, Me.ServerName, "", Me.DatabaseName, Me.UserName,
                                                                                                                                          Me.Password, Me.WindowsAuthentication),
                                          _waitingBar, d.BreakdownColumnName, d.ToPublishDatabases, d.ToPublishRebateManufacturers, d.ToPublishRebateCodes, d.ToDeletePublishDatabases, Nothing, True)
                MsgBox(My.Resources.AllArticles, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, My.Resources.General_Information, CType(0, MsgBoxResult))
            End If
            End Using
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            ' This runs even when the options dialog is cancelled, so the cursor always returns to
            ' default.
            _waitingBar.StopAllProcesses()
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub AddConnectionDialog_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested
        clHelp.GetHelp(Me, "SQL_databases", "")
        ' Marking the event handled stops it from bubbling up to a parent control's help handler.
        hlpevent.Handled = True
    End Sub
End Class
