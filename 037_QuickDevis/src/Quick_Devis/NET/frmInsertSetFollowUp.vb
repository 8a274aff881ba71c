' Imports sets of articles into an estimate through QDAPI.clInsertSet, showing progress for each
' depth and pausing on errors so the user can decide what to do. When the form loads it starts a
' timer. The first tick runs DoInsertionOfSets once and then closes the form, so the blocking work
' starts only after the form is on screen. clInsertSet calls back into ShowInfo to report progress
' and into errorhandling on failures, and errorhandling waits until a button click sets the shared
' Continue or Stop flags. Results are handed back through NextLineNr, Canceled, FieldsOfFirstSet
' and FirstSetInsertedAsSet.
Imports QDAPI

Namespace Quick_Devis.NET
Public Class frmInsertSetFollowUp
    ''' <summary>
    ''' Depth at which insertion starts. ShowInfo lists every depth from here down to the one
    ''' currently reported.
    ''' </summary>
    Dim PrimaryDepth As Integer
    Dim Groupimage As QDAPI.ArticleDatabase.ArticlesImage
    Dim taskindex As String
    Dim linenr As Integer
    Dim estimate As QDAPI.Estimate
    Dim clInsertSet As QDAPI.clInsertSet
    ''' <summary>
    ''' Line number returned by the last CreateGroup call. -1 means group creation failed or an
    ''' exception was caught.
    ''' </summary>
    Public NextLineNr As Integer
    Public Canceled As Boolean = False
    Public FieldsOfFirstSet As Dictionary(Of String, Object)
    Public FirstSetInsertedAsSet As Boolean

    ''' <summary>
    ''' Set by the button handlers and polled by the wait loop in errorhandling.
    ''' ContinueAlwaysPressed is never reset, so once it is set, later errors that are not stop-only
    ''' are skipped without being shown.
    ''' </summary>
    Dim ContinuePressed As Boolean = False
    Dim ContinueAlwaysPressed As Boolean = False
    Dim StopPressed As Boolean = False
    ''' <summary>
    ''' Depth from the latest ShowInfo call. errorhandling uses it to word its message for a set or
    ''' for an article.
    ''' </summary>
    Dim CurrentDepth As Integer = 0

    ''' <summary>
    ''' Rebuilds the whole text on every call, one block per depth. For example, PrimaryDepth 1 and
    ''' depth 3 give three blocks (1, 2, 3). Insertion runs on the UI thread, so Update and DoEvents
    ''' are needed to repaint the form.
    ''' </summary>
    Private Sub ShowInfo(depth As Integer)
        CurrentDepth = depth

        Dim sb As New System.Text.StringBuilder
        For i = PrimaryDepth To depth
            With clInsertSet.SetInfo(i)
                sb.AppendLine(My.Resources.Resources.Depth & " = " & i)
                sb.AppendLine("   " & My.Resources.Resources.Path & " = " & .Path)
                sb.AppendLine("   " & My.Resources.Resources.Database & " = " & .Database)
                sb.AppendLine("   " & My.Resources.Resources.FullPath & " = " & .FullPath)
                sb.AppendLine("   " & My.Resources.Resources.Field_Reference & " = " & .Reference)
                sb.AppendLine("   " & My.Resources.Resources.Field_Description & " = " & .Description)
                sb.AppendLine("   " & My.Resources.Resources.Field_Manufacturer & " = " & .Manufacturer)
                sb.AppendLine("   " & My.Resources.Resources.Field_Family & " = " & .Family)
                sb.AppendLine("   " & My.Resources.Resources.Field_UserDefinedField & " = " & .UserDefinedField & vbCrLf)
            End With
        Next
        txtInfo.Text = sb.ToString
        ' Moves the caret to the end so that ScrollToCaret brings the newest block into view.
        txtInfo.Select(sb.Length, 0)
        txtInfo.ScrollToCaret()
        Me.Update()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Public Sub New(Groupimage As QDAPI.ArticleDatabase.ArticlesImage, taskindex As String, linenr As Integer, frmEstimate As frmEstimate, depth As Integer)
        Me.Groupimage = Groupimage
        Me.taskindex = taskindex
        Me.linenr = linenr
        Me.frmEstimate = frmEstimate
        ' The estimate comes from the calling form, not from a parameter of its own.
        estimate = frmEstimate.MatchingEstimate
        Me.PrimaryDepth = depth
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    Private Sub frmInsertSetFollowUp_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Running the insertion from a timer lets Load finish and the form appear before the
        ' long-running work blocks the UI thread.
        Timer1.Start()
    End Sub

    ''' <summary>
    ''' Returning True tells the caller to stop and False to continue. When OnlyStop is True, only
    ''' the Stop button is enabled, so the error must end the run.
    ''' </summary>
    Private Function errorhandling(Exception As Exception, ByVal OnlyStop As Boolean) As Boolean
        ContinuePressed = False
        StopPressed = False
        If OnlyStop = False AndAlso ContinueAlwaysPressed = True Then
            errorhandling = False
        Else
            ' The set info at the last reported depth decides whether the "set" or the "article"
            ' wording is used for the error codes below.
            Dim currentSetInfo = clInsertSet.SetInfo(CurrentDepth)
            If TypeOf (Exception) Is QDAPIException Then
                With CType(Exception, QDAPIException)
                    If .ContainsErrorNumber(30176) Then
                        If currentSetInfo.IsSet Then
                            txtError.Text = My.Resources.Resources.TheShownSetCannotBeImported
                        Else
                            txtError.Text = My.Resources.Resources.TheShownArticleCannotbeImported
                        End If
                    ElseIf .ContainsErrorNumber(30181) OrElse .ContainsErrorNumber(30117) OrElse .ContainsErrorNumber(30118) Then
                        If currentSetInfo.IsSet Then
                            txtError.Text = My.Resources.Resources.TheShownSetDoesNotExist
                        Else
                            txtError.Text = My.Resources.Resources.TheShownArticleDoesNotExist
                        End If
                    ElseIf .ContainsErrorNumber(30114) Then
                        If currentSetInfo.IsSet Then
                            txtError.Text = My.Resources.Resources.TheShownSetMustContainReferenceField
                        Else
                            txtError.Text = My.Resources.Resources.TheShownArticleMustContainReferenceField
                        End If
                    ElseIf .ContainsErrorNumber(30112) Then
                        If currentSetInfo.IsSet Then
                            txtError.Text = My.Resources.Resources.TheShownSetMustContainAtLeast1Reference
                        Else
                            txtError.Text = My.Resources.Resources.TheShownArticleMustContainAtLeast1Reference
                        End If
                    ElseIf .ContainsErrorNumber(30072) Then
                        txtError.Text = My.Resources.Resources.InvalidPathNumber
                    ElseIf .ContainsErrorNumber(30194) Then
                        txtError.Text = My.Resources.Resources.CannotOpenDatabaseConnection
                    ElseIf .ContainsErrorNumber(30204) OrElse .ContainsErrorNumber(30205) Then
                        ' For these codes the exception's own message is shown as it is.
                        txtError.Text = .Message
                    ElseIf .ContainsErrorNumber(30218) OrElse .ContainsErrorNumber(30219) OrElse .ContainsErrorNumber(30220) Then
                        txtError.Text = .Message
                    Else
                        ' A QDAPIException with an unrecognised code is passed to MyError, and the
                        ' user sees the generic text.
                        MyError(CType(Exception, QDAPIException), True)
                        txtError.Text = My.Resources.Resources.UndefinedError
                    End If
                End With
            ElseIf TypeOf (Exception) Is LorsaTro.Data.DatabaseNotAccessibleException Then
                With CType(Exception, LorsaTro.Data.DatabaseNotAccessibleException)
                    txtError.Text = .Message
                End With
            Else
                MyError(Exception, True)
                txtError.Text = My.Resources.Resources.UndefinedError
            End If

            txtError.Visible = True
            btnContinue.Enabled = If(OnlyStop, False, True)
            btnContinueAlways.Enabled = If(OnlyStop, False, True)
            btnStop.Enabled = True
            txtError.Refresh()
            ' When the form is visible, the loop yields every 100 ms so that button clicks are
            ' processed and set a flag. When it is hidden nobody can answer, so the run is stopped
            ' and both texts are copied to the estimate form.
            If Me.Visible Then
                Do Until ContinuePressed Or StopPressed
                    System.Windows.Forms.Application.DoEvents()
                    Me.Update()
                    Threading.Thread.Sleep(100)
                Loop
            Else
                Me.StopPressed = True
                Me.frmEstimate.UpdateSetsError = txtError.Text
                Me.frmEstimate.UpdateSetsInfo = txtInfo.Text
            End If
            txtError.Visible = False
            btnContinue.Enabled = False
            btnContinueAlways.Enabled = False
            btnStop.Enabled = False
            ' Canceled is only ever set to True here, so one Stop marks the whole run as canceled.
            If StopPressed Then Canceled = True
            errorhandling = StopPressed
        End If
    End Function

    Private Sub btnContinue_Click(sender As Object, e As EventArgs) Handles btnContinue.Click
        ContinuePressed = True
    End Sub

    Private Sub btnContinueAlways_Click(sender As Object, e As EventArgs) Handles btnContinueAlways.Click
        ContinuePressed = True
        ContinueAlwaysPressed = True
    End Sub

    Private Sub btnStop_Click(sender As Object, e As EventArgs) Handles btnStop.Click
        StopPressed = True
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' The timer is stopped first because the DoEvents loops below could otherwise process
        ' another tick and start a second insertion.
        Timer1.Stop()
        Me.DoInsertionOfSets()
        Me.Close()
    End Sub

    Friend Sub DoInsertionOfSets()
        ' True when the form is hidden, meaning the run has no interactive user. The value is
        ' passed to clInsertSet and also decides whether the database event handler is attached.
        Dim visibilityChanged = Me.Visible = False
        clInsertSet = New QDAPI.clInsertSet(estimate, AddressOf ShowInfo, AddressOf errorhandling, frmEstimate.InsertGroupTitle,
                                            frmEstimate.InsertSubGroupTitle, frmEstimate.BlankRowsBetweenSets, frmEstimate.MarkImportedGroup, visibilityChanged)
        txtError.Visible = False
        btnContinue.Enabled = False
        btnContinueAlways.Enabled = False
        btnStop.Enabled = False
        Try
            If visibilityChanged Then
                ' Removing the handler before adding it ensures it is subscribed only once, even
                ' if this method runs again.
                RemoveHandler clInsertSet.TemporarySetDatabaseOpened, AddressOf EnableUserEventsInTemporarrySetDatabase
                AddHandler clInsertSet.TemporarySetDatabaseOpened, AddressOf EnableUserEventsInTemporarrySetDatabase
            End If

            If estimate.DatabaseOfEstimate Then
                ' Unless the task index is this literal and PrimaryDepth is below 2, a group under
                ' the literal task index is created first. It is placed at the highest line number
                ' that literal has in the current progress statement, and the target group follows
                ' it.
                If (taskindex = "YYYYYYYYYYYYYYYYYYYYYYYY" AndAlso PrimaryDepth < 2) = False Then
                    'Create/Get last group following on last "YYYYYYYYYYYYYYYYYYYYY"
                    Dim b As Object
                    Using cmd As New SQLite.SQLiteCommand("Select MAX(LineNumber) From Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " And taskindex = 'YYYYYYYYYYYYYYYYYYYYYYYY'",
                                                        estimate.EstimateConnection)
                        b = cmd.ExecuteScalar
                    End Using
                    Dim mainlinenr As Integer = 1
                    If b IsNot Nothing AndAlso IsDBNull(b) = False Then
                        mainlinenr = CInt(b)
                    End If
                    NextLineNr = clInsertSet.CreateGroup(Groupimage, "YYYYYYYYYYYYYYYYYYYYYYYY", mainlinenr, 1, True, True, False, Nothing, True, False)
                    ' The target group is created only if the first CreateGroup did not return -1.
                    If NextLineNr <> -1 Then
                        NextLineNr = clInsertSet.CreateGroup(Groupimage, taskindex, linenr, PrimaryDepth, False, True, False, Nothing, True, False)
                    End If
                Else
                    If taskindex = "YYYYYYYYYYYYYYYYYYYYYYYY" Then
                        NextLineNr = clInsertSet.CreateGroup(Groupimage, taskindex, linenr, PrimaryDepth, False, True, False, Nothing, True, False)
                    Else
                        NextLineNr = clInsertSet.CreateGroup(Groupimage, taskindex, linenr, PrimaryDepth, False, True, False, Nothing, True, False)
                    End If
                End If
            Else
                If taskindex = "YYYYYYYYYYYYYYYYYYYYYYYY" Then
                    NextLineNr = clInsertSet.CreateGroup(Groupimage, taskindex, linenr, PrimaryDepth, False, True, False, Nothing, True, False)
                Else
                    NextLineNr = clInsertSet.CreateGroup(Groupimage, taskindex, linenr, PrimaryDepth, False, True, False, Nothing, True, False)
                End If
            End If
            ' These values are copied only when insertion finishes without an exception. Otherwise
            ' they keep their earlier values.
            FieldsOfFirstSet = clInsertSet.FieldsOfFirstSet
            FirstSetInsertedAsSet = clInsertSet.FirstSetInsertedAsSet
        Catch ex As Exception
            ' Errors that escape clInsertSet are treated as stop-only, and NextLineNr is set to -1
            ' so that callers see the failure.
            errorhandling(ex, True)
            NextLineNr = -1
        Finally
            ' The handler is detached in Finally so the clInsertSet instance keeps no reference to
            ' this form after the run.
            If visibilityChanged Then
                RemoveHandler clInsertSet.TemporarySetDatabaseOpened, AddressOf EnableUserEventsInTemporarrySetDatabase
            End If
        End Try
    End Sub

    ''' <summary>
    ''' For each temporary set database that clInsertSet opens, user events are forwarded through a
    ''' context provider bound to the estimate form and that database.
    ''' </summary>
    Private Sub EnableUserEventsInTemporarrySetDatabase(ByVal sender As clInsertSet, ByVal args As clInsertSet.TemporarySetDatabaseOpenedArgs)
        Dim contextProvider = New TemporarySetDbExecutionContextProvider(Me.frmEstimate, args.SetDatabase)
        AddHandler args.SetDatabase.UserEventTriggering, AddressOf contextProvider.FireUserEventForSetDatabase
    End Sub

End Class
End Namespace
