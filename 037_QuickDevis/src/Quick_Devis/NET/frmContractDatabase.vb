' Copies an estimate's condensed and expanded bill of quantities into databases: a contract
' article database carrying selling prices, and a set database whose sets are built from the
' article rows' task lines, with those lines also stored as articles in a costs article database.
' The constructor fills the tree-field combo and the extra-field list from the estimate's column
' definitions, check-box handlers keep incompatible options disabled, and three buttons pick the
' databases. btnBuild_Click runs the contract build first and passes the article image it returns
' to CreateContractSetDatabase. Both builds walk the same sheet rows, share the level counters
' through getBOQHexIndex, and ask ProcessRow, through the frmContractBuild held in a field,
' whether to keep each row.
Imports System.Collections.Generic
Imports System.Data.SQLite
Imports System.Data.Common
Imports System.Windows.Forms
Imports System.Linq
Imports System.IO.Compression
Imports System.IO
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports LorsaTro.Data
Imports System.Drawing
Imports SpreadsheetGear
Imports QDAPI
Imports MelneRia
Namespace Quick_Devis.NET
''' <summary>
''' Holds the three chosen database infos between the selection buttons and btnBuild_Click, plus
''' column maps read once in the constructor; nothing is written to any database until
''' btnBuild_Click runs.
''' </summary>
Public Class frmContractDatabase
    ''' <summary>
    ''' Source of the workbooks, column definitions, task rows and the API used to open databases.
    ''' </summary>
    Private estimate As Estimate
    ''' <summary>
    ''' Progress notifier; each build phase starts and stops its own process, and an exception stops
    ''' all of them.
    ''' </summary>
    Private _waitBar As INotifyProgress
    ''' <summary>
    ''' Row-confirmation dialog used by ProcessRow; it is created just before each build phase and
    ''' set back to Nothing afterwards, so it is Nothing outside a build.
    ''' </summary>
    Private frmContractBuild As frmContractBuild
    ''' <summary>
    ''' Set database chosen with btnSetsDatabase; it must be set and exist before the set build
    ''' runs.
    ''' </summary>
    Private setsDbInfo As QDVDatabaseInfo
    ''' <summary>
    ''' Contract article database chosen with btnContractArticles; it receives the selling-price
    ''' articles and is referenced by the article appended to each set.
    ''' </summary>
    Private sellingPricesArtDbInfo As QDVDatabaseInfo
    ''' <summary>
    ''' Costs article database chosen with btnLinkedArticles; it receives set lines stored as
    ''' articles.
    ''' </summary>
    Private costsArtDbInfo As QDVDatabaseInfo
    ''' <summary>
    ''' Column definitions of every view, keyed by column id, filled once in the constructor and
    ''' read by LoadDerogationFields, GetExtraFieldsColumnIdList and CreateArticlesImg.
    ''' </summary>
    Private varCols As Dictionary(Of String, ColumnDefiner)
    ''' <summary>
    ''' Maps a column's shown name to its field key; being sorted by shown name, it also gives the
    ''' order of the names listed in lstExtraFields.
    ''' </summary>
    Private ColNames As New SortedList(Of String, String)

    ''' <summary>
    ''' InitializeComponent runs before any control is touched, and varCols is filled before
    ''' LoadDerogationFields because that method looks each field up in it.
    ''' </summary>
    Public Sub New(ByVal estimate As Estimate, ByVal waitingBar As INotifyProgress)
        Me.estimate = estimate
        Me.InitializeComponent()
        Me._waitBar = waitingBar
        'Initialize
        Me.ckbWriteSelling.Checked = False
        Me.ckbCreateTreeview.Checked = True
        Me.ckbLockSets.Checked = True
        Me.ckbPlaceOnly.Checked = True
        Me.ckbUpdate.Checked = False
        Me.ckbRecordOnly.Checked = True
        ' Contract-database options start unchecked and disabled; ckbCreateContract_CheckedChanged
        ' enables them.
        Me.ckbCreateContract.Checked = False
        Me.ckbCreateArticles.Checked = False
        Me.ckbCreateArticles.Enabled = False
        Me.ckbAppendArticles.Checked = False
        Me.ckbAppendArticles.Enabled = False
        Me.txbContractArticles.Enabled = False
        Me.btnContractArticles.Enabled = False
        varCols = Me.estimate.GetColumnDefinitionMap(QDAPI.Estimate.View.All, False, "")
        Me.LoadTreeStructureBoundOnFields()
        Me.LoadDerogationFields()
    End Sub

    ''' <summary>
    ''' Writing selling prices into set headers excludes appending contract articles to sets;
    ''' unchecking restores the Append option only while a contract database is to be built.
    ''' </summary>
    Private Sub ckbWriteSelling_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ckbWriteSelling.CheckedChanged
        If Me.ckbWriteSelling.Checked Then
            Me.ckbAppendArticles.Checked = False
            Me.ckbAppendArticles.Enabled = False
        Else
            If Me.ckbCreateContract.Checked Then
                Me.ckbAppendArticles.Enabled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Ties every contract-database control to ckbCreateContract; unchecking also clears both
    ''' dependent check boxes, so btnBuild_Click never sees them checked without a contract build.
    ''' </summary>
    Private Sub ckbCreateContract_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbCreateContract.CheckedChanged
        If Me.ckbCreateContract.Checked Then
            Me.ckbCreateArticles.Enabled = True
            Me.ckbAppendArticles.Enabled = True
            Me.txbContractArticles.Enabled = True
            Me.btnContractArticles.Enabled = True
            CheckBoxEmptyContractDb.Enabled = True
            Label8.Enabled = True
        Else
            Me.ckbCreateArticles.Checked = False
            Me.ckbCreateArticles.Enabled = False
            Me.ckbAppendArticles.Checked = False
            Me.ckbAppendArticles.Enabled = False
            Me.txbContractArticles.Enabled = False
            Me.btnContractArticles.Enabled = False
            CheckBoxEmptyContractDb.Enabled = False
            Label8.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Creating articles only builds just the contract database, so all set-database controls are
    ''' disabled and Append is cleared; unchecking re-enables them. The contract article selector
    ''' stays enabled in both branches.
    ''' </summary>
    Private Sub ckbCreateArticles_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbCreateArticles.CheckedChanged
        Dim createArticle As Boolean = Me.ckbCreateArticles.Checked
        If createArticle Then
            Me.ckbWriteSelling.Enabled = False
            Me.ckbCreateTreeview.Enabled = False
            Me.ckbLockSets.Enabled = False
            Me.ckbPlaceOnly.Enabled = False
            Me.ckbRecordOnly.Enabled = False
            Me.ckbAppendArticles.Checked = False
            Me.ckbAppendArticles.Enabled = False
            Me.txbSetDatabase.Enabled = False
            Me.btnSetsDatabase.Enabled = False
            Me.txbLinkedArticles.Enabled = False
            Me.btnLinkedArticles.Enabled = False
            Me.txbContractArticles.Enabled = True
            Me.btnContractArticles.Enabled = True
            Me.ckbPushBlankRows.Enabled = False
            Me.ckbPushTitleRows.Enabled = False
            Me.ckbUpdate.Enabled = False
            CheckBoxEmptySetDb.Enabled = False
            CheckBoxEmptyCostDb.Enabled = False
            Label4.Enabled = False
            Label7.Enabled = False
            Me.pnlExtraFields.Enabled = False
        Else
            Me.ckbWriteSelling.Enabled = True
            Me.ckbCreateTreeview.Enabled = True
            Me.ckbLockSets.Enabled = True
            Me.ckbPlaceOnly.Enabled = True
            Me.ckbRecordOnly.Enabled = True
            Me.ckbAppendArticles.Enabled = True
            Me.txbSetDatabase.Enabled = True
            Me.btnSetsDatabase.Enabled = True
            Me.txbLinkedArticles.Enabled = True
            Me.btnLinkedArticles.Enabled = True
            Me.txbContractArticles.Enabled = True
            Me.btnContractArticles.Enabled = True
            Me.ckbPushBlankRows.Enabled = True
            Me.ckbPushTitleRows.Enabled = True
            Me.ckbUpdate.Enabled = True
            CheckBoxEmptySetDb.Enabled = True
            CheckBoxEmptyCostDb.Enabled = True
            Label4.Enabled = True
            Label7.Enabled = True
            Me.pnlExtraFields.Enabled = False
        End If
        ' The extra-field list only feeds the set build, so it is enabled exactly when
        ' createArticle is false.
        Me.lstExtraFields.Enabled = Not createArticle
    End Sub
    ''' <summary>
    ''' Shows lblText1 as a hover tip to the left of the button, 16 pixels below the button's top
    ''' and with a 3-pixel gap. Example: a button at X = 400 and a label 200 wide puts the label at
    ''' X = 197.
    ''' </summary>
    Private Sub btnInfo1_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInfo1.MouseHover
        Dim loc As New Point
        loc.X = Me.btnInfo1.Location.X - Me.lblText1.Width - 3
        loc.Y = Me.btnInfo1.Location.Y + 16
        Me.lblText1.Location = loc
        Me.lblText1.Visible = True
    End Sub
    ''' <summary>
    ''' The tip is hidden as soon as the pointer leaves the button.
    ''' </summary>
    Private Sub btnInfo1_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInfo1.MouseLeave
        Me.lblText1.Visible = False
    End Sub
    ''' <summary>
    ''' Places lblText2 below btnInfo2 and to its left, offset by lblText1's width plus 3 pixels.
    ''' </summary>
    Private Sub btnInfo2_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInfo2.MouseHover
        Dim loc As New Point
        loc.X = Me.btnInfo2.Location.X - Me.lblText1.Width - 3
        loc.Y = Me.btnInfo2.Location.Y + 16
        Me.lblText2.Location = loc
        Me.lblText2.Visible = True
    End Sub
    Private Sub btnInfo2_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInfo2.MouseLeave
        Me.lblText2.Visible = False
    End Sub
    ''' <summary>
    ''' Places lblText3 below btnInfo3 and to its left, offset by lblText1's width plus 3 pixels.
    ''' </summary>
    Private Sub btnInfo3_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInfo3.MouseHover
        Dim loc As New Point
        loc.X = Me.btnInfo3.Location.X - Me.lblText1.Width - 3
        loc.Y = Me.btnInfo3.Location.Y + 16
        Me.lblText3.Location = loc
        Me.lblText3.Visible = True
    End Sub
    Private Sub btnInfo3_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInfo3.MouseLeave
        Me.lblText3.Visible = False
    End Sub
    ''' <summary>
    ''' Only group (set) databases are offered; the text box shows the chosen database's friendly
    ''' name.
    ''' </summary>
    Private Sub btnSetsDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetsDatabase.Click
        Dim newDb As Boolean
        Me.setsDbInfo = Me.selectDatabase(newDb, MelneRia.frmSelectDatabase.EAllowedDatabaseTypes.Groups)
        If Me.setsDbInfo IsNot Nothing Then
            Me.txbSetDatabase.Text = Me.setsDbInfo.QdvDbPath.FriendlyName
        End If
    End Sub
    ''' <summary>
    ''' Only article databases are offered; the result becomes the contract database checked by
    ''' btnBuild_Click.
    ''' </summary>
    Private Sub btnContractArticles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContractArticles.Click
        Dim newDb As Boolean
        Me.sellingPricesArtDbInfo = Me.selectDatabase(newDb, MelneRia.frmSelectDatabase.EAllowedDatabaseTypes.Articles)
        If Me.sellingPricesArtDbInfo IsNot Nothing Then
            Me.txbContractArticles.Text = Me.sellingPricesArtDbInfo.QdvDbPath.FriendlyName
        End If
    End Sub
    ''' <summary>
    ''' Only article databases are offered; the result becomes the costs database checked before the
    ''' set build.
    ''' </summary>
    Private Sub btnLinkedArticles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLinkedArticles.Click
        Dim newDb As Boolean
        Me.costsArtDbInfo = Me.selectDatabase(newDb, MelneRia.frmSelectDatabase.EAllowedDatabaseTypes.Articles)
        If Me.costsArtDbInfo IsNot Nothing Then
            Me.txbLinkedArticles.Text = Me.costsArtDbInfo.QdvDbPath.FriendlyName
        End If
    End Sub
    ''' <summary>
    ''' Opens the database chooser limited to dbType. On OK it returns the selected database info
    ''' and sets newDb to whether that database was added in this dialog session; any other result
    ''' returns Nothing and leaves newDb untouched.
    ''' </summary>
    Private Function selectDatabase(ByRef newDb As Boolean, ByVal dbType As MelneRia.frmSelectDatabase.EAllowedDatabaseTypes) As QDVDatabaseInfo
        Dim frmSelectDb As New MelneRia.frmSelectDatabase(Me.estimate.MyAPI, dbType, True, Me._waitBar, MdlCommonQDV.Mainform)
        If frmSelectDb.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            newDb = frmSelectDb.JustAddedDatabases.Contains(frmSelectDb.SelectedDatabase)
            Return frmSelectDb.SelectedDatabaseInfo
        Else
            Return Nothing
        End If
    End Function
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' The contract database is built first so its image can be handed to the set build. With
    ''' ckbCreateArticles checked, only the contract database is built. With ckbAppendArticles
    ''' checked, the sets are built only when that image is there (not declined or cancelled).
    ''' </summary>
    Private Sub btnBuild_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuild.Click
        ' Any exception stops every progress process and is reported through MyError; the cursor
        ' is restored in Finally on all paths, including the early Exit Sub returns.
        Try
            Dim treeStructureBoundOn As QDVDatabase.IndexFields
            Me.Cursor = Cursors.WaitCursor
            ' The combo holds pairs whose Value is the IndexFields number added by
            ' LoadTreeStructureBoundOnFields, so the cast back to IndexFields yields Text2, Text3
            ' or Text4.
            treeStructureBoundOn = CType(CType(Me.cmbTreeStructureField.SelectedItem, LorsaTro.Common.NameValuePair(Of String, Integer)).Value, QDVDatabase.IndexFields)
            ' A WBS column named like the index field, with or without the "WBS_" prefix, would
            ' have its value replaced by the tree path below, so the user confirms first. When no
            ' column matches, col is Nothing.
            Dim col As QDAPI.Common.ColumnsWBS = (From itm In Me.estimate.GetColumnDefinitionWBS.Values Where itm.ColumnID = treeStructureBoundOn.ToString Or itm.ColumnID = "WBS_" & treeStructureBoundOn.ToString).FirstOrDefault
            ' Answering No aborts the whole build before any database is opened.
            If col?.ColumnID IsNot Nothing Then
                If MessageBox.Show(String.Format(My.Resources.Resources.COF_WBSFieldForAutoStructuredField, col.ShownName, treeStructureBoundOn.ToString), My.Application.Info.ProductName, _
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.No Then Exit Sub
            End If
            Dim contractArtDbImage As QDAPI.ArticleDatabase.ArticlesImage = Nothing
            If Me.ckbCreateContract.Checked Then
                ' A missing or non-existent contract database stops the build before anything is
                ' written.
                If Me.sellingPricesArtDbInfo Is Nothing OrElse (Me.sellingPricesArtDbInfo IsNot Nothing AndAlso Not Me.sellingPricesArtDbInfo.Exists) Then
                    MessageBox.Show(My.Resources.Resources.COF_SelectCOFArticleDatabase, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                ' Only Yes runs the contract build; answering No leaves contractArtDbImage
                ' Nothing, which the set-build condition below then tests.
                If MessageBox.Show(String.Format(My.Resources.Resources.COF_BuildWarningClearDatabaseSets, Me.sellingPricesArtDbInfo.QdvDbPath.FriendlyName, ControlChars.NewLine), My.Application.Info.ProductName, _
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                    ' This progress process wraps only the contract build and is stopped whether
                    ' the build returns an image or Nothing.
                    Me._waitBar.StartProcess(My.Resources.Resources.COF_CreateArticleDatabase, 100, True, False, 5000)
                    ' ProcessRow reads frmContractBuild for every row, so the dialog must exist
                    ' before the build starts.
                    Me.frmContractBuild = New frmContractBuild
                    contractArtDbImage = Me.CreateContractArtDbWithSellPrices(Me.sellingPricesArtDbInfo.QdvDbPath.FullPath, treeStructureBoundOn)
                    ' Nothing means the user cancelled or aborted during the build, so no
                    ' completion message appears.
                    If contractArtDbImage IsNot Nothing Then
                        MessageBox.Show(String.Format(My.Resources.Resources.COF_ContractDatabaseComplete, Me.sellingPricesArtDbInfo.QdvDbPath.FriendlyName), My.Application.Info.ProductName, _
                                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    Me.frmContractBuild = Nothing
                    Me._waitBar.StopProcess()
                End If
            End If
            If Not Me.ckbCreateArticles.Checked AndAlso Not (Me.ckbAppendArticles.Checked AndAlso contractArtDbImage Is Nothing) Then
                ' Both the set database and the costs database must be chosen and exist; these
                ' checks can stop the set build after the contract build has already run.
                If Me.setsDbInfo Is Nothing OrElse (Me.setsDbInfo IsNot Nothing AndAlso Not Me.setsDbInfo.Exists) Then
                    MessageBox.Show(My.Resources.Resources.COF_SelectCOFSetDatabase, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                If Me.costsArtDbInfo Is Nothing OrElse (Me.costsArtDbInfo IsNot Nothing AndAlso Not Me.costsArtDbInfo.Exists) Then
                    MessageBox.Show(My.Resources.Resources.COF_SelectCOFLinkedDatabaseForCosts, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                Dim result As MsgBoxResult
                ' The confirmation names only the databases that will be cleared; with neither
                ' clearing option checked, no question is asked and the build proceeds as if Yes
                ' had been answered.
                If CheckBoxEmptySetDb.Checked And CheckBoxEmptyCostDb.Checked Then
                    result = MessageBox.Show(String.Format(My.Resources.Resources.COF_BuildWarningClearDatabaseSets, Me.setsDbInfo.QdvDbPath.FriendlyName & ", " & Me.costsArtDbInfo.QdvDbPath.FriendlyName, ControlChars.NewLine), My.Application.Info.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                ElseIf CheckBoxEmptySetDb.Checked Then
                    result = MessageBox.Show(String.Format(My.Resources.Resources.COF_BuildWarningClearDatabaseSets, Me.setsDbInfo.QdvDbPath.FriendlyName, ControlChars.NewLine), My.Application.Info.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                ElseIf CheckBoxEmptyCostDb.Checked Then
                    result = MessageBox.Show(String.Format(My.Resources.Resources.COF_BuildWarningClearDatabaseCosts, Me.costsArtDbInfo.QdvDbPath.FriendlyName, ControlChars.NewLine), My.Application.Info.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                Else
                    result = MsgBoxResult.Yes
                End If

                ' MessageBox returns a DialogResult while result is a MsgBoxResult; the comparison
                ' works because Yes has the same value in both enumerations.
                If result = MsgBoxResult.Yes Then
                    Me._waitBar.StartProcess(My.Resources.Resources.COF_CreateSetDatabase, 100, True, False, 5000)
                    Me.frmContractBuild = New frmContractBuild
                    ' UpdateDbSource is the inverse of ckbUpdate: estimate rows are repointed at
                    ' the costs database only when ckbUpdate is unchecked.
                    ' RecordOnlyArticlesNotComingFromDatabases comes from ckbPlaceOnly.
                    Dim userOptions As New BuildCOFDatabaseUserOptions With {.CreateTreeStructure = Me.ckbCreateTreeview.Checked, _
                                                                .LockSetInEstimate = Me.ckbLockSets.Checked, _
                                                                .RecordOnlyArticlesNotComingFromDatabases = Me.ckbPlaceOnly.Checked, _
                                                                .RecordBlankRows = ckbPushBlankRows.Checked, _
                                                                .RecordTitleRows = ckbPushTitleRows.Checked, _
                                                                .RecordOnlyArticlesHavingAcost = Me.ckbRecordOnly.Checked, _
                                                                .UpdateDbSource = Not Me.ckbUpdate.Checked, _
                                                                .WriteSellingPricesToSetHeaders = Me.ckbWriteSelling.Checked, _
                                                                .AppendArticlesToSets = Me.ckbAppendArticles.Checked, _
                                                                .OverwriteSetsDatabase = CheckBoxEmptySetDb.Checked, _
                                                                .OverwriteCostsDatabase = CheckBoxEmptyCostDb.Checked}
                    ' contractArtDbImage can be Nothing here only when AppendArticlesToSets is
                    ' off, because the condition above skips the set build when appending is on
                    ' and no image exists.
                    If Me.CreateContractSetDatabase(Me.setsDbInfo.QdvDbPath.FullPath, treeStructureBoundOn, userOptions, contractArtDbImage, Me.costsArtDbInfo, Me.sellingPricesArtDbInfo) Then
                        MessageBox.Show(String.Format(My.Resources.Resources.COF_ContractDatabaseComplete, Me.setsDbInfo.QdvDbPath.FriendlyName & ", " & Me.costsArtDbInfo.QdvDbPath.FriendlyName), My.Application.Info.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    Me.frmContractBuild = Nothing
                    Me._waitBar.StopProcess()
                End If
            End If
        Catch ex As Exception
            Me._waitBar.StopAllProcesses()
            MyError(ex, True)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Builds the contract article database from the estimate and returns one image entry per
    ''' article row that was kept, which the set build later matches by reference. It returns
    ''' Nothing when the user cancels in ProcessRow or aborts on an existing article; the database
    ''' is closed in Finally in every case, including exceptions.
    ''' </summary>
    Private Function CreateContractArtDbWithSellPrices(ByVal fullPath As String, ByVal treeStructureBoundOn As QDVDatabase.IndexFields) As ArticleDatabase.ArticlesImage
        'Initialize
        Dim artDb As ArticleDatabase = Nothing
        Dim artImage As New ArticleDatabase.ArticlesImage
        Try
            'Get COF structure for selling prices
            Dim w As IWorkbook = Me.estimate.WBSWorkbook
            Dim condComputWks As IWorksheet = w.Worksheets("condensed_boq")
            Dim expCFloatedBoqWks As IWorksheet = w.Worksheets("expanded_boq")
            Dim wbsFields As Dictionary(Of Integer, QDAPI.Common.ColumnsWBS) = Me.estimate.GetColumnDefinitionWBS
            Dim HSColNr As Integer
            Dim nrOfFields As Integer = 0 'Number of fields to write.
            artDb = Me.estimate.MyAPI.OpenArticleDatabase(fullPath, False, False) 'Open the selling price article database that will be used as template for the new contract article database
            ' Clearing happens before the technical information is rewritten, so the tree settings
            ' below also apply to the emptied database.
            If Me.CheckBoxEmptyContractDb.Checked = True Then
                artDb.ClearArticleDatabase()
            End If
            Dim tI As ArticleDatabase.TechnicalInfoArticlesDB = artDb.GetTechnicalInformation
            ' Reference recognition is turned on and the tree is bound to the chosen index field,
            ' which every row receives as its BOQ path further down.
            tI.ReferenceRecognitionFlag = True
            tI.TreeStructureBoundOn = treeStructureBoundOn
            artDb.WriteTechnicalInformation(tI, Nothing)
            artDb.HideCodeInTree = True
            'Initialize
            Array.Clear(Me.levels, 0, Me.levels.Length)
            'Get the list of fields which will be copied in the comment field of the article
            Me.GetExtraFieldsColumnIdList()
            ' Each row is read through A1 addresses on sheet row rowCol + 1 of condensed_boq: HS
            ' gives the matching expanded_boq row number, HO the level and HN the article flag. A
            ' blank HS cell becomes -1 through If, and such rows are skipped along with level-0
            ' rows.
            For rowCol = 2 To MelneRia.Utility.RangeLastRow(condComputWks.UsedRange)
                HSColNr = If(condComputWks.Range("HS" & CStr(rowCol + 1)).Value, -1)
                Dim level As Integer = condComputWks.Range("HO" & CStr(rowCol + 1)).Value
                If HSColNr = -1 OrElse level = 0 Then
                    'Do not try to import rows having a level of 0 (This should not occur but in some cases.)
                    Continue For
                End If
                'Do not create empty columns for articles
                Dim articleFlag As Boolean = (condComputWks.Range("HN" & CStr(rowCol + 1)).Text = "1")
                If Not articleFlag AndAlso String.IsNullOrWhiteSpace(condComputWks.Range("A" & CStr(rowCol + 1)).Text) Then
                    'Do not create empty rows at the end of the estimate if we are manipulating a set
                    Continue For
                End If
                ' For non-article rows the first column of the matching expanded_boq row
                ' (nrOfFields stays 0) must hold text; HSColNr - 1 is the row index passed to
                ' Range.
                If Not articleFlag AndAlso String.IsNullOrWhiteSpace(expCFloatedBoqWks.Range(HSColNr - 1, nrOfFields).Text) Then
                    'Do not create empty rows at the end of the estimate if we are manipulating a set
                    Continue For
                End If
                ' minutesVarCols is rebuilt for every row, keyed by column ids without their WBS_
                ' prefix; cells that are empty or hold a spreadsheet error value are left out, so
                ' later code tests keys with ContainsKey.
                Dim minutesVarCols As New Dictionary(Of String, Object)
                For Each qdvCol As QDAPI.Common.ColumnsWBS In wbsFields.Values
                    'Build the vars cols for the current line
                    '----------------------------------------
                    Dim qdvColName As String = qdvCol.ColumnID
                    If qdvColName.StartsWith("WBS_") Then
                        qdvColName = qdvColName.Substring(4)
                    End If
                    Dim val As Object = expCFloatedBoqWks.Range(HSColNr - 1, qdvCol.Column).Value
                    If val IsNot Nothing AndAlso Not TypeOf (val) Is ValueError Then
                        minutesVarCols(qdvColName) = val
                    End If
                Next
                ' getBOQHexIndex takes the zero-based level and returns all nine counters; the
                ' Substring keeps the first level groups. Example: a row at level 2 after rows at
                ' levels 1, 2, 2 gets 0001-0002-0000-… and is cut to 9 characters, 0001-0002.
                Dim boqHexIndex As String = Me.getBOQHexIndex(level - 1)
                'Get the correct boqhexindex depending on the real level of the article or set
                'Ex. if the article is a sub article with a depth of 2, we will write the id of the actual set which is 1 upper than the real level of the article
                boqHexIndex = boqHexIndex.Substring(0, level * 5 - 1)
                ' Reference is copied from Item, so a kept row with no Item value makes this
                ' lookup throw KeyNotFoundException; Description and Unit get empty defaults
                ' instead.
                minutesVarCols("Reference") = minutesVarCols("Item")
                If Not minutesVarCols.ContainsKey("Description") Then minutesVarCols("Description") = ""
                If Not minutesVarCols.ContainsKey("Unit") Then minutesVarCols("Unit") = ""
                ' The tree field chosen in the combo receives the row's path, for example Text2 =
                ' 0001-0002, which places the row under that tree node.
                minutesVarCols(treeStructureBoundOn.ToString) = boqHexIndex
                ' When the row has a selling price before coefficient, that price is written as
                ' the forced selling price and TakeForcedSellingPrice is set to 1.
                If minutesVarCols.ContainsKey("SellingPriceBeforeCoeffPerUnit") Then
                    minutesVarCols("ForcedSellingPricePerUnit") = minutesVarCols("SellingPriceBeforeCoeffPerUnit")
                    minutesVarCols("TakeForcedSellingPrice") = 1
                End If
                ' ProcessRow may show frmContractBuild for this row; a Skip result matches neither
                ' branch, so the row is ignored, while Cancel ends the build with Nothing.
                Dim processRowInfo As ProcessRowInfo = Me.ProcessRow(minutesVarCols)
                If processRowInfo.Process Then
                    If articleFlag Then
                        ' The image entry is added before the existing-article question, so a row
                        ' kept with No still appears in the returned image.
                        Dim newArtImg As ArticleDatabase.ArticlesImage.ArticlesImg = Me.CreateArticlesImg(minutesVarCols, Nothing, minutesVarCols("Quantity"))
                        artImage.Articles.Add(newArtImg)
                        Dim articleRowID As Long? = -1
                        Dim artWriteFlag As Boolean = False
                        'Process_the_current_line
                        articleRowID = artDb.FindArticle(minutesVarCols("Reference"))
                        ' FindArticle reports a missing article either as Nothing or as -1; both
                        ' lead to a new article.
                        If Not IsNothing(articleRowID) AndAlso Not articleRowID = -1 Then
                            ' Yes replaces the existing article, No keeps it and writes nothing,
                            ' and any other answer abandons the whole build with Nothing; articles
                            ' already written stay in the database.
                            Select Case MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.COF_ArticleAlreadyExists, minutesVarCols("Reference") & " " & minutesVarCols("Description")), MsgBoxStyle.OkCancel + MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.Critical + MsgBoxStyle.Question, "Set does exists. Overwrite?", CType(0, MsgBoxResult))
                                Case MsgBoxResult.Yes
                                    artDb.DeleteArticle("", "", "", "", "", articleRowID)
                                    articleRowID = artDb.CreateArticle(minutesVarCols("Reference"), minutesVarCols("Description"), "", "", "")
                                    artWriteFlag = True
                                Case MsgBoxResult.No
                                    'Do not process
                                    artWriteFlag = False
                                Case Else
                                    Return Nothing
                            End Select
                        Else
                            articleRowID = artDb.CreateArticle(minutesVarCols("Reference"), minutesVarCols("Description"), "", "", "")
                            artWriteFlag = True
                        End If
                        If artWriteFlag Then
                            ' RowID is added so that the written fields are tied to the article
                            ' row created or found above.
                            minutesVarCols.Add("RowID", articleRowID)
                            artDb.WriteArticleInfo(minutesVarCols, False)
                        End If
                    Else
                        Try
                            ' Non-article rows become tree nodes under their path, labelled with
                            ' the item and the description in brackets, such as 3.1-[Walls].
                            artDb.AddTreeItem(boqHexIndex, String.Format("{0}-[{1}]", minutesVarCols("Item"), minutesVarCols("Description")), 1)
                        Catch ex As Exception
                            'ok The item already exists

                        End Try
                    End If
                ElseIf processRowInfo.Cancel Then
                    Return Nothing
                End If
            Next
            ' Reached only when every row was processed, skipped or declined without a
            ' cancellation.
            Return artImage
        Finally
            Utility.CloseDatabase(artDb)
        End Try
    End Function
    ''' <summary>
    ''' Builds the set database: each article row of condensed_boq becomes a set whose lines are the
    ''' estimate task's lines, lines that pass the user filters are also stored as articles in the
    ''' costs database, and the set's compressed workbook image is written last. Returns True when
    ''' all rows were handled, and Nothing, which is False as a Boolean, when the user cancels or
    ''' aborts.
    ''' </summary>
    Private Function CreateContractSetDatabase(ByVal grpDbFullPath As String, ByVal treeStructureBoundOn As QDVDatabase.IndexFields, ByVal userOptions As BuildCOFDatabaseUserOptions, ByVal articlesImage As QDAPI.ArticleDatabase.ArticlesImage, ByVal costsArtDbInfo As QDVDatabaseInfo, ByVal contractArtDbInfoWithSellPrices As QDVDatabaseInfo) As Boolean
        'Initialize
        Dim grpDb As GroupDatabase = Nothing
        Dim artDb As ArticleDatabase = Nothing
        Dim newRowsCount As Integer = 0
        Try
            'Get COF structure for selling prices
            Dim w As IWorkbook = Me.estimate.WBSWorkbook
            Dim condComputWks As IWorksheet = w.Worksheets("condensed_boq")
            Dim expCFloatedBoqWks As IWorksheet = w.Worksheets("expanded_boq")
            Dim wbsFields As Dictionary(Of Integer, QDAPI.Common.ColumnsWBS) = Me.estimate.GetColumnDefinitionWBS
            Dim HSColNr As Integer
            ' derogatedFields lists every article field plus five extra keys, with AddListItem
            ' keeping it free of duplicates. The same list resets minutesVarCols2 before each line
            ' is read, and later decides which Nothing values are dropped before writing.
            Dim derogatedFields As List(Of String) = (From itm In Me.estimate.GetAllArticleFields.Keys).ToList()
            Me.AddListItem(derogatedFields, "Quantity")
            Me.AddListItem(derogatedFields, "QuantityPerUnit")
            Me.AddListItem(derogatedFields, "SetDepth")
            Me.AddListItem(derogatedFields, "CostPerUnit")
            Me.AddListItem(derogatedFields, "SetImage")

            Dim nrOfFields As Integer = 0 'Number of fields to write.
            grpDb = Me.estimate.MyAPI.OpenGroupDatabase(grpDbFullPath, False)
            ' Clearing is optional; when it runs, CreateTreeStructure is passed on to ClearGroup.
            If userOptions.OverwriteSetsDatabase = True Then
                grpDb.ClearGroup(userOptions.CreateTreeStructure)
            End If
            grpDb.ReferenceRecognitionFlag = True
            grpDb.HideCodeInTree = True
            ' The chosen tree field is stored in the set database as TreeStructureBound, alongside
            ' the paths written into the sets below.
            grpDb.SetInformation("TreeStructureBound", treeStructureBoundOn, "", Nothing)
            artDb = Me.estimate.MyAPI.OpenArticleDatabase(costsArtDbInfo.QdvDbPath.FullPath, False, False) 'Open the costs article database that will be used to store all the articles that will not come from any database
            If userOptions.OverwriteCostsDatabase = True Then
                artDb.ClearArticleDatabase()
            End If
            ' These special columns carry set-image headers: the image blob, the row type and the
            ' original path, source and reference are written into them further down. The database
            ' is then closed and reopened, and the reopened handle is the one used for the rest of
            ' the method and closed in Finally.
            artDb.AddSpecialColumn("SET_IMAGE")
            artDb.AddSpecialColumn("FORCED_ROWTYPE")
            artDb.AddSpecialColumn("FORCED_DATABASE_PATH")
            artDb.AddSpecialColumn("FORCED_DATABASE_SOURCE")
            artDb.AddSpecialColumn("FORCED_REFERENCE")
            artDb.Close()
            artDb = Me.estimate.MyAPI.OpenArticleDatabase(costsArtDbInfo.QdvDbPath.FullPath, False, False) 'Open the costs article database that will be used to store all the articles that will not come from any database
            'Initialize
            Array.Clear(Me.levels, 0, Me.levels.Length)
            'Get the list of fields which will be copied in the comment field of the article
            Dim extraFieldsList As List(Of String) = Me.GetExtraFieldsColumnIdList()
            If userOptions.AppendArticlesToSets Then
                Me.AddListItem(extraFieldsList, "ForcedSellingPricePerUnit")
                Me.AddListItem(extraFieldsList, "TakeForcedSellingPrice")
            End If
            ' boqArtImage is reused for every set: it is cleared before a set's lines are added
            ' and passed to writeGroupInfo after them.
            Dim boqArtImage As New ArticleDatabase.ArticlesImage
            ' Counts set-image headers per original reference across the whole build, so the
            ' suffixes keep increasing from one set to the next.
            Dim setImageNames As New Dictionary(Of String, Integer)
            ' The task mask requests only ByTotal; GetTaskInfo is called for each kept line and
            ' its ByTotal answer chooses how the line quantity is computed.
            Dim tI As New Estimate.TaskInfo
            Dim tM As New Estimate.TaskMask
            tM.ByTotal = True
            tI.TaskMaskObject = tM
            tI.UseTaskMask = True
            For rowCol = 2 To MelneRia.Utility.RangeLastRow(condComputWks.UsedRange)
                HSColNr = If(condComputWks.Range("HS" & CStr(rowCol + 1)).Value, -1)
                Dim level As Integer = condComputWks.Range("HO" & CStr(rowCol + 1)).Value
                If HSColNr = -1 OrElse level = 0 Then
                    'Do not try to import rows having a level of 0 (This should not occur but in some cases.)
                    Continue For
                End If
                'Do not create empty columns for articles
                Dim articleFlag As Boolean = (condComputWks.Range("HN" & CStr(rowCol + 1)).Text = "1")
                If Not articleFlag AndAlso String.IsNullOrWhiteSpace(condComputWks.Range("A" & CStr(rowCol + 1)).Text) Then
                    'Do not create empty rows at the end of the estimate if we are manipulating a set
                    Continue For
                End If
                ' Unlike the contract build, non-article rows are kept only when the tree
                ' structure is to be created and the row's first expanded_boq column has text;
                ' otherwise they are skipped and no tree items are added.
                If Not articleFlag AndAlso Not (userOptions.CreateTreeStructure AndAlso Not String.IsNullOrWhiteSpace(expCFloatedBoqWks.Range(HSColNr - 1, nrOfFields).Text)) Then
                    'Do not create empty rows at the end of the estimate if we are manipulating a set
                    Continue For
                End If
                Dim minutesVarCols As New Dictionary(Of String, Object)
                For Each qdvCol As QDAPI.Common.ColumnsWBS In wbsFields.Values
                    'Build the vars cols for the current line
                    '----------------------------------------
                    Dim qdvColName As String = qdvCol.ColumnID
                    If qdvColName.StartsWith("WBS_") Then
                        qdvColName = qdvColName.Substring(4)
                    End If
                    Dim val As Object = expCFloatedBoqWks.Range(HSColNr - 1, qdvCol.Column).Value
                    If val IsNot Nothing AndAlso Not TypeOf (val) Is ValueError Then
                        minutesVarCols(qdvColName) = val
                    End If
                Next
                ' Column 0 of the expanded_boq row gives the index passed to every estimate task
                ' call below: the line count, the row reads, the task info and the row writes.
                Dim itmIndex As String = expCFloatedBoqWks.Range(HSColNr - 1, 0).Text
                Dim boqHexIndex As String = Me.getBOQHexIndex(level - 1)
                'Get the correct boqhexindex depending on the real level of the article or set
                'Ex. if the article is a sub article with a depth of 2, we will write the id of the actual set which is 1 upper than the real level of the article
                boqHexIndex = boqHexIndex.Substring(0, level * 5 - 1)
                minutesVarCols("Reference") = minutesVarCols("Item")
                If Not minutesVarCols.ContainsKey("Description") Then minutesVarCols("Description") = ""
                If Not minutesVarCols.ContainsKey("Unit") Then minutesVarCols("Unit") = ""
                minutesVarCols(treeStructureBoundOn.ToString) = boqHexIndex
                ' Forced selling prices go to set headers only when ckbWriteSelling was checked.
                If minutesVarCols.ContainsKey("SellingPriceBeforeCoeffPerUnit") AndAlso userOptions.WriteSellingPricesToSetHeaders Then
                    minutesVarCols("ForcedSellingPricePerUnit") = minutesVarCols("SellingPriceBeforeCoeffPerUnit")
                    minutesVarCols("TakeForcedSellingPrice") = 1
                End If
                'Save the quantity. It will be used later to computed the qty of the article for the selling pricies db
                Dim qty As Nullable(Of Double)
                ' Quantity is removed before the set row is written, so the set row itself carries
                ' no quantity; a non-numeric value leaves qty Nothing.
                If minutesVarCols.ContainsKey("Quantity") Then
                    Dim tmp As Object = minutesVarCols("Quantity")
                    If IsNumeric(tmp) Then
                        qty = CDbl(tmp)
                    End If
                    minutesVarCols.Remove("Quantity")
                End If
                ' ProcessRow works as in the contract build, except that Cancel here returns
                ' Nothing, which becomes False.
                Dim processRowInfo As ProcessRowInfo = Me.ProcessRow(minutesVarCols)
                If processRowInfo.Process Then
                    If articleFlag Then
                        Dim groupReference As String = CStr(minutesVarCols("Reference"))
                        Dim newGrpID As Long = -1
                        ' An existing set with the same reference and description returns its row
                        ' id; -1 means there is none, and a new set is created without asking.
                        newGrpID = grpDb.GetGroupRowID(groupReference, minutesVarCols("Description"), "", "", "")
                        Dim grpWriteFlag As Boolean = False
                        If newGrpID = -1 Then
                            newGrpID = grpDb.CreateGroup(groupReference, minutesVarCols("Description"), "", "", "", True)
                            grpWriteFlag = True
                        Else
                            ' Yes deletes and recreates the set, No leaves it untouched and skips
                            ' all its lines, and any other answer abandons the build with False;
                            ' sets already written remain.
                            Select Case MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.COF_SetAlreadyExists, groupReference & " " & minutesVarCols("Description")), MsgBoxStyle.OkCancel + MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.Critical + MsgBoxStyle.Question, "Set does exists. Overwrite?", CType(0, MsgBoxResult))
                                Case MsgBoxResult.Yes
                                    grpDb.DeleteGroup(newGrpID)
                                    newGrpID = grpDb.CreateGroup(groupReference, minutesVarCols("Description"), "", "", "", True)
                                    grpWriteFlag = True
                                Case MsgBoxResult.No
                                    'Do not process
                                    grpWriteFlag = False
                                Case Else
                                    Return False
                            End Select
                        End If
                        If grpWriteFlag Then
                            ' The set row is written first, with LOCK_SET_IN_ESTIMATE set to 1 or
                            ' 0 from ckbLockSets; its SetImage is written separately by
                            ' writeGroupInfo once all lines are known.
                            minutesVarCols("RowID") = newGrpID
                            minutesVarCols("LOCK_SET_IN_ESTIMATE") = If(userOptions.LockSetInEstimate, 1, 0)
                            grpDb.WriteGroupInfo(minutesVarCols)
                            boqArtImage.Articles.Clear()
                            'Add the db selling prices as only article to the article set
                            If userOptions.AppendArticlesToSets Then
                                ' The contract article with the set's reference becomes the set's
                                ' first image entry, with quantity 1 and depth 2, pointing at the
                                ' contract database; without a match the set gets no such entry.
                                ' articlesImage is not Nothing here because btnBuild_Click skips
                                ' the set build when appending is on and no contract image exists.
                                Dim foundArtImg As ArticleDatabase.ArticlesImage.ArticlesImg = articlesImage.Articles.FirstOrDefault(Function(a) a.Reference = groupReference)
                                If foundArtImg IsNot Nothing Then
                                    foundArtImg.Quantity = 1
                                    foundArtImg.DatabaseName = contractArtDbInfoWithSellPrices.Name
                                    foundArtImg.Path = contractArtDbInfoWithSellPrices.PathNo
                                    foundArtImg.SetDepth = 2
                                    boqArtImage.Articles.Add(foundArtImg)
                                End If
                            End If
                            ' minutesVarCols2 is shared by GetSetNodes and the line loop and keeps
                            ' its keys between lines; only derogatedFields are reset per line, so
                            ' any other key set for one line must be removed or overwritten for
                            ' the next.
                            Dim minutesVarCols2 As New Dictionary(Of String, Object)
                            Dim maxLineNr As Integer = Me.estimate.GetTaskMaxLineNumber(itmIndex)
                            Dim selFieldNames As New Dictionary(Of String, Object)
                            selFieldNames.Add("SetDepth", Nothing)
                            ' GetSetNodes reads every line once beforehand so that each line's
                            ' parent is known before any line is written; it returns a node for
                            ' every line from 1 to maxLineNr.
                            Dim setNodes As Dictionary(Of Integer, SetNode) = Me.GetSetNodes(itmIndex, derogatedFields, minutesVarCols2, maxLineNr)
                            For i As Integer = 1 To maxLineNr
                                For Each codeStr As String In derogatedFields
                                    minutesVarCols2(codeStr) = Nothing
                                Next
                                Me.estimate.GetRowInfo(itmIndex, i, Estimate.GetRowInfoMode.DerogatedOnly, minutesVarCols2, False, 0, True, True, Estimate.KindAndNames.Columns, False)
                                Dim currSetNode As SetNode = setNodes.Item(i)
                                Dim isHeader As Boolean = currSetNode.IsHeader
                                ' isHeader2 is true when this line is a child of another line's
                                ' node; outside the ByTotal case only such lines use
                                ' QuantityPerUnit as their quantity.
                                Dim isHeader2 As Boolean = setNodes.Values.Any(Function(p) p.Nodes.Contains(currSetNode))
                                ' A non-blank description marks a title row. A missing or zero
                                ' CostPerUnit counts as no cost, because Nothing compares equal to
                                ' 0 in Visual Basic.
                                Dim isGroup As Boolean = Not String.IsNullOrWhiteSpace(CStr(minutesVarCols2("Description")))
                                Dim hasCost As Boolean = minutesVarCols2.ContainsKey("CostPerUnit") AndAlso Not minutesVarCols2("CostPerUnit") = 0
                                Dim dbSource As String = minutesVarCols2("DatabaseSource")
                                Dim dbPath As String = minutesVarCols2("DatabasePath")
                                ' itemOK accepts headers outright; other lines must pass every
                                ' filter that is switched on: placed-only requires a database path
                                ' of 0 and a blank source, and cost-only requires a non-zero cost.
                                ' Example: with both on, a line from a database with a cost of 12
                                ' fails, and so does a hand-typed line with a cost of 0.
                                Dim itemOK As Boolean = isHeader OrElse ((Not userOptions.RecordOnlyArticlesNotComingFromDatabases OrElse (dbPath = 0 AndAlso String.IsNullOrWhiteSpace(dbSource))) AndAlso _
                                                                        (Not userOptions.RecordOnlyArticlesHavingAcost OrElse hasCost))
                                Dim itemComplete As Boolean = False
                                ' itemComplete decides whether the line enters the set image:
                                ' lines that pass itemOK or have a cost always do; the rest enter
                                ' only as blank rows (no description) when RecordBlankRows is set,
                                ' or as title rows when RecordTitleRows is set.
                                If Not itemOK AndAlso Not hasCost Then
                                    If userOptions.RecordBlankRows AndAlso Not isGroup AndAlso Not hasCost Then
                                        itemComplete = True
                                    End If
                                    If userOptions.RecordTitleRows AndAlso isGroup AndAlso Not hasCost Then
                                        itemComplete = True
                                    End If
                                Else
                                    itemComplete = True
                                End If
                                ' The reference is kept before any suffix is added, so the
                                ' FORCED_REFERENCE written for a set-image header is the original
                                ' one.
                                Dim setReference As String = minutesVarCols2("Reference")

                                If itemComplete Then
                                    ' Headers marked with SetImage x get a per-reference suffix.
                                    ' Example: two such headers with reference AB anywhere in the
                                    ' build become AB-0001 and AB-0002.
                                    If isHeader AndAlso minutesVarCols2("SetImage") = "x" Then
                                        If Not setImageNames.ContainsKey(setReference) Then
                                            setImageNames(setReference) = 0
                                        End If
                                        setImageNames(setReference) += 1
                                        minutesVarCols2("Reference") += "-" & setImageNames(setReference).ToString("0000")
                                    End If
                                    ' With appended contract articles, every image line is forced
                                    ' to a selling price of 0, with TakeForcedSellingPrice set to
                                    ' 1.
                                    If userOptions.AppendArticlesToSets Then
                                        minutesVarCols2("ForcedSellingPricePerUnit") = 0
                                        minutesVarCols2("TakeForcedSellingPrice") = 1
                                    End If
                                    If itemOK Then
                                        ' Lines stored as articles need a reference; blank ones
                                        ' are numbered across the whole build, for example
                                        ' COF-0001 and then COF-0002.
                                        If String.IsNullOrWhiteSpace(minutesVarCols2("Reference")) Then
                                            newRowsCount += 1
                                            minutesVarCols2("Reference") = "COF-" & newRowsCount.ToString("0000")
                                        End If
                                        ' In the image, kept lines point at the costs database,
                                        ' where the write below stores them.
                                        minutesVarCols2("DatabaseSource") = costsArtDbInfo.Name
                                        minutesVarCols2("DatabasePath") = costsArtDbInfo.PathNo
                                    End If

                                    Me.estimate.GetTaskInfo(itmIndex, tI)
                                    Dim qty2 As Double
                                    ' ByTotal divides the line's total quantity by the set's saved
                                    ' quantity, giving the quantity per set: a line of 20 in a set
                                    ' of 4 becomes 5, and a missing, non-numeric or zero set
                                    ' quantity gives 0. Otherwise child lines take QuantityPerUnit
                                    ' and the rest take Quantity.
                                    If tI.ByTotal Then
                                        'Calculate the forced quantity for this article
                                        qty2 = If(qty IsNot Nothing AndAlso qty <> 0, CType(minutesVarCols2("Quantity") / qty, Object), 0)
                                    Else
                                        qty2 = If(isHeader2, minutesVarCols2("QuantityPerUnit"), minutesVarCols2("Quantity"))
                                    End If

                                    ' CreateArticlesImg also copies the extra fields chosen in
                                    ' lstExtraFields into the image entry.
                                    Dim newArtImg2 As ArticleDatabase.ArticlesImage.ArticlesImg = Me.CreateArticlesImg(minutesVarCols2, extraFieldsList, qty2)
                                    boqArtImage.Articles.Add(newArtImg2)
                                End If

                                If itemOK Then
                                    ' Only itemOK lines are written to the costs database; an
                                    ' existing article with the same reference is updated instead
                                    ' of being duplicated.
                                    Dim artRowID As Long? = artDb.FindArticle(minutesVarCols2("Reference"))
                                    If IsNothing(artRowID) Then
                                        'If the article do not exist in the database create it
                                        artRowID = artDb.CreateArticle(minutesVarCols2("Reference"), minutesVarCols2("Description"), minutesVarCols2("Family"), minutesVarCols2("Manufacturer"), minutesVarCols2("UserDefinedField"))
                                    End If
                                    ' A set-image header keeps its embedded set: the blob and row
                                    ' type read from the estimate, plus the original path, source
                                    ' and reference, go into the special columns added earlier.
                                    If isHeader AndAlso minutesVarCols2("SetImage") = "x" Then
                                        Dim setImage As Byte() = Nothing
                                        Dim rType As QDAPI.Common.RowType
                                        setImage = estimate.GetRowInfoBlob(itmIndex, i, "SetImage", rType)
                                        minutesVarCols2("SET_IMAGE") = setImage
                                        minutesVarCols2("FORCED_ROWTYPE") = rType
                                        minutesVarCols2("FORCED_DATABASE_PATH") = dbPath
                                        minutesVarCols2("FORCED_DATABASE_SOURCE") = dbSource
                                        minutesVarCols2("FORCED_REFERENCE") = setReference
                                    Else
                                        ' minutesVarCols2 is reused across lines, so
                                        ' special-column values left by an earlier header are
                                        ' removed here and not written with this line.
                                        If minutesVarCols2.ContainsKey("SET_IMAGE") Then
                                            minutesVarCols2.Remove("SET_IMAGE")
                                        End If
                                        If minutesVarCols2.ContainsKey("FORCED_ROWTYPE") Then
                                            minutesVarCols2.Remove("FORCED_ROWTYPE")
                                        End If
                                        If minutesVarCols2.ContainsKey("FORCED_DATABASE_PATH") Then
                                            minutesVarCols2.Remove("FORCED_DATABASE_PATH")
                                        End If
                                        If minutesVarCols2.ContainsKey("FORCED_DATABASE_SOURCE") Then
                                            minutesVarCols2.Remove("FORCED_DATABASE_SOURCE")
                                        End If
                                        If minutesVarCols2.ContainsKey("FORCED_REFERENCE") Then
                                            minutesVarCols2.Remove("FORCED_REFERENCE")
                                        End If
                                    End If
                                    ' These three keys are set to Nothing, and the loop below then
                                    ' drops every derogated field whose value is still Nothing
                                    ' before the article is written.
                                    minutesVarCols2("DatabaseSource") = Nothing
                                    minutesVarCols2("DatabasePath") = Nothing
                                    minutesVarCols2("SetImage") = Nothing
                                    For Each codeStr In derogatedFields
                                        If minutesVarCols2(codeStr) Is Nothing Then minutesVarCols2.Remove(codeStr)
                                    Next
                                    minutesVarCols2("RowID") = artRowID
                                    artDb.WriteArticleInfo(minutesVarCols2, False)

                                    ' Non-header lines in the estimate are repointed at the costs
                                    ' database article under the same reference, and the estimate
                                    ' is marked as needing a save.
                                    If userOptions.UpdateDbSource AndAlso Not isHeader Then
                                        Dim itms As New Dictionary(Of String, Object)
                                        itms("Reference") = minutesVarCols2("Reference")
                                        itms("DatabaseSource") = costsArtDbInfo.Name
                                        itms("DatabasePath") = costsArtDbInfo.PathNo
                                        Me.estimate.WriteRowInfo(itms, itmIndex, i, True, True, True, False, False, False, False, False)
                                        'Document is modified
                                        Me.estimate.MustBeSaved = True
                                    End If
                                End If
                            Next
                            ' The set's image, made of the appended contract article if any
                            ' followed by the kept lines, is written last; extraFieldsList.Count
                            ' gives the number of extra fields in the workbook.
                            writeGroupInfo(grpDb, newGrpID, boqArtImage, extraFieldsList.Count)
                        End If
                    Else
                        Try
                            grpDb.AddTreeItem(boqHexIndex, String.Format("{0}-[{1}]", minutesVarCols("Item"), minutesVarCols("Description")), 1)
                        Catch ex As Exception
                            'ok The item already exists

                        End Try
                    End If
                ElseIf processRowInfo.Cancel Then
                    ' Reached on Cancel in ProcessRow; Nothing becomes False here, so
                    ' btnBuild_Click shows no completion message.
                    Return Nothing
                End If
            Next
            Return True
        Finally
            ' Both databases are closed on every exit path, including the early False returns and
            ' exceptions.
            Utility.CloseDatabase(grpDb)
            Utility.CloseDatabase(artDb)
        End Try
    End Function

    Private Function GetSetNodes(ByVal hexIndex As String, ByVal minutesVarColsKeys As List(Of String), ByVal minutesVarCols As Dictionary(Of String, Object), ByVal maxLineNumber As Integer) As Dictionary(Of Integer, SetNode)
        Dim setNodePerLevel(10) As SetNode
        Dim setNodes As New Dictionary(Of Integer, SetNode)
        For saveLine As Integer = 1 To maxLineNumber
            For Each key As String In minutesVarColsKeys
                minutesVarCols(key) = Nothing
            Next
            Me.estimate.GetRowInfo(hexIndex, saveLine, Estimate.GetRowInfoMode.DerogatedOnly, minutesVarCols, False, 0, True, True, Estimate.KindAndNames.Columns, False)
            ' The given keys are reset before each read, so a line without a SetDepth value
            ' converts Nothing to depth 0; a depth above 10 would fall outside setNodePerLevel.
            Dim setDepth As Integer = CType(minutesVarCols("SetDepth"), Integer)
            Dim currentNode As New SetNode With {.LineNumber = saveLine, .SetDepth = setDepth}
            If setDepth > 1 Then
                If setNodePerLevel(setDepth - 1) IsNot Nothing Then
                    setNodePerLevel(setDepth - 1).Nodes.Add(currentNode)
                Else
                    Array.Clear(setNodePerLevel, 0, setNodePerLevel.Length)
                End If
            End If
            setNodePerLevel(setDepth) = currentNode
            setNodes.Add(saveLine, currentNode)
        Next
        Return setNodes
    End Function

    ''' <summary>
    ''' Converts the checked shown names in lstExtraFields into column ids: ColNames maps each name
    ''' to its field key, and varCols gives that key's ColumnId. The list follows the order of the
    ''' checked items.
    ''' </summary>
    Private Function GetExtraFieldsColumnIdList() As List(Of String)
        Dim extraFieldsList As New List(Of String)
        Dim varCol As ColumnDefiner
        Dim en As IEnumerator = Me.lstExtraFields.CheckedItems.GetEnumerator
        While en.MoveNext
            varCol = Me.varCols.Item(Me.ColNames(CStr(en.Current)))
            extraFieldsList.Add(varCol.ColumnId)
        End While
        Return extraFieldsList
    End Function
    ''' <summary>
    ''' Appends arg only when the list does not already contain it, which keeps the field lists free
    ''' of duplicates.
    ''' </summary>
    Public Sub AddListItem(Of t)(ByVal list As List(Of t), ByVal arg As t)
        If Not list.Contains(arg) Then
            list.Add(arg)
        End If
    End Sub
    ''' <summary>
    ''' With RecordAll set on frmContractBuild, every row is processed without showing the dialog;
    ''' otherwise the row's fields are passed to it and it is shown modally: OK processes the row,
    ''' Cancel stops the build, and any other result skips the row. btnBuild_Click must have created
    ''' frmContractBuild before either build calls this.
    ''' </summary>
    Private Function ProcessRow(ByVal fields As Dictionary(Of String, Object)) As ProcessRowInfo
        If Me.frmContractBuild.RecordAll Then
            Return New ProcessRowInfo With {.Process = True}
        Else
            Dim processRowInfo As New ProcessRowInfo
            Me.frmContractBuild.ProcessRow(fields)
            Dim r As DialogResult = Me.frmContractBuild.ShowDialog
            Select Case r
                Case System.Windows.Forms.DialogResult.OK
                    processRowInfo.Process = True
                Case System.Windows.Forms.DialogResult.Cancel
                    processRowInfo.Cancel = True
                Case Else
                    processRowInfo.Skip = True
            End Select
            Return processRowInfo
        End If
    End Function

    ''' <summary>
    ''' Only Text2, Text3 and Text4 are offered as the tree field, each stored with its enum value
    ''' so btnBuild_Click can cast it back; Text2 is preselected.
    ''' </summary>
    Private Sub LoadTreeStructureBoundOnFields()
        Dim itemColls() As QDVDatabase.IndexFields = New QDVDatabase.IndexFields() {QDVDatabase.IndexFields.Text2, QDVDatabase.IndexFields.Text3, QDVDatabase.IndexFields.Text4}
        For Each item As QDVDatabase.IndexFields In itemColls
            Me.cmbTreeStructureField.Items.Add(New LorsaTro.Common.StringIntegerPair(item.ToString, item))
        Next
        Me.cmbTreeStructureField.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' Fills lstExtraFields with the estimate's article fields that can be copied as extra fields.
    ''' The ten fields added when missing, plus RowID and AlterDate, are excluded by the first Case;
    ''' the rest are listed by shown name only when varCols defines them and they are not formulas.
    ''' When two fields share a shown name, only the first one is kept.
    ''' </summary>
    Private Sub LoadDerogationFields()
        Dim articleFields As Dictionary(Of String, Object) = Me.estimate.GetAllArticleFields
        If Not articleFields.ContainsKey("Description") Then articleFields.Add("Description", Nothing)
        If Not articleFields.ContainsKey("Reference") Then articleFields.Add("Reference", Nothing)
        If Not articleFields.ContainsKey("Manufacturer") Then articleFields.Add("Manufacturer", Nothing)
        If Not articleFields.ContainsKey("Family") Then articleFields.Add("Family", Nothing)
        If Not articleFields.ContainsKey("UserDefinedField") Then articleFields.Add("UserDefinedField", Nothing)
        If Not articleFields.ContainsKey("DatabasePath") Then articleFields.Add("DatabasePath", Nothing)
        If Not articleFields.ContainsKey("DatabaseSource") Then articleFields.Add("DatabaseSource", Nothing)
        If Not articleFields.ContainsKey("Quantity") Then articleFields.Add("Quantity", Nothing)
        If Not articleFields.ContainsKey("QuantityPerUnit") Then articleFields.Add("QuantityPerUnit", Nothing)
        If Not articleFields.ContainsKey("SetDepth") Then articleFields.Add("SetDepth", Nothing)

        For Each key As String In articleFields.Keys
            Select Case key
                Case "Description", "Reference", "Manufacturer", "Family", "UserDefinedField", "DatabasePath", "DatabaseSource", "Quantity", "QuantityPerUnit", "SetDepth", "RowID", "AlterDate" 'these fields or accepted and do not need derogations
                    '"AlterDate" is added here because of a wrong field in some databases from Version 12r6b1
                Case Else
                    If Me.varCols.ContainsKey(key) Then
                        Dim var As ColumnDefiner = Me.varCols(key)
                        Select Case var.FieldFormat
                            Case Ixdaza.CommonApi.FieldFormat.Formula
                            Case Else
                                If Not Me.ColNames.ContainsKey(var.ShownName("")) Then Me.ColNames.Add(var.ShownName(""), key)
                        End Select
                    End If
            End Select
        Next
        ' BeginUpdate and EndUpdate repaint the list once; all items start unchecked, in the
        ' sorted order of ColNames.
        Me.lstExtraFields.BeginUpdate()
        For Each item As String In Me.ColNames.Keys
            Me.lstExtraFields.Items.Add(item, False)
        Next
        Me.lstExtraFields.EndUpdate()
    End Sub
    ''' <summary>
    ''' Builds the set's default workbook from the image entries, compresses it and stores it as the
    ''' SetImage of the set row identified by groupRowID.
    ''' </summary>
    Private Sub writeGroupInfo(ByVal groupDB As GroupDatabase, ByVal groupRowID As Long, ByVal artImage As ArticleDatabase.ArticlesImage, ByVal nrOfFields As Integer)
        Dim xmlImage As Byte() = clGroupSupport.CreateDefaultWbook(artImage, nrOfFields, True, False, True)
        'Create a compressed byte array
        '------------------------------
        Dim groupImage As Byte() = Me.estimate.MyAPI.CompressByteArray(xmlImage, "MyName")
        'Update the group database with the latest Wbook image
        '-----------------------------------------------------
        Dim fields As New Dictionary(Of String, Object)
        fields.Add("RowID", groupRowID)
        fields.Add("SetImage", groupImage)
        groupDB.WriteGroupInfo(fields)
    End Sub


    ''' <summary>
    ''' Nine counters, one for each BOQ level from 0 to 8, giving the current position at every
    ''' level; both builds clear them before walking the rows.
    ''' </summary>
    Private levels(8) As Integer
    ''' <summary>
    ''' Advances the counter at the zero-based level and returns all nine counters as four-digit
    ''' groups joined by dashes; when the level moves up the hierarchy, the deeper counters are
    ''' reset first. Example: levels 0, 1, 1, 0 give 0001-0000-…, 0001-0001-…, 0001-0002-…, then
    ''' 0002-0000-….
    ''' </summary>
    Private Function getBOQHexIndex(ByVal level As Integer) As String
        ' prevLevel is Static, so it survives between calls and across builds for as long as the
        ' form lives; the Array.Clear on levels does not reset it.
        Static prevLevel As Integer = 0
        If level < prevLevel Then
            For i As Integer = level + 1 To levels.Length - 1
                levels(i) = 0
            Next
        End If
        levels(level) += 1
        ' Each counter is limited to 4095, and the next row at that level throws QDAPIException;
        ' because the counters are written in decimal, four digits always suffice.
        If levels(level) > 4095 Then Throw New QDAPIException(30018)
        Dim index As String = ""
        For i As Integer = 0 To levels.Length - 1
            ' Each group takes five characters including its dash, which is why callers keep level
            ' * 5 - 1 characters.
            index &= levels(i).ToString("0000") & "-"
        Next
        prevLevel = level
        Return index.TrimEnd("-"c)
    End Function

    ''' <summary>
    ''' Builds an image entry from a row's fields: optional fields are set only when present, and
    ''' the quantity comes from the caller.
    ''' </summary>
    Private Function CreateArticlesImg(ByVal minutesVarCols As Dictionary(Of String, Object), ByVal extraFieldsList As List(Of String), ByVal quantity As Double) As ArticleDatabase.ArticlesImage.ArticlesImg
        Dim newArtImg As New ArticleDatabase.ArticlesImage.ArticlesImg
        With newArtImg
            .Description = CStr(minutesVarCols("Description"))
            .Reference = CStr(minutesVarCols("Reference"))
            If minutesVarCols.ContainsKey("Manufacturer") Then .Manufacturer = CStr(minutesVarCols("Manufacturer"))
            If minutesVarCols.ContainsKey("Family") Then .Family = CStr(minutesVarCols("Family"))
            If minutesVarCols.ContainsKey("UserDefinedField") Then .UserDefinedField = CStr(minutesVarCols("UserDefinedField"))
            If minutesVarCols.ContainsKey("DatabasePath") Then .Path = CInt(minutesVarCols("DatabasePath"))
            If minutesVarCols.ContainsKey("DatabaseSource") Then .DatabaseName = CStr(minutesVarCols("DatabaseSource"))
            .Quantity = quantity
            If minutesVarCols.ContainsKey("QuantityPerUnit") Then .QuantityPerUnit = CDbl(minutesVarCols("QuantityPerUnit"))
            ' SetDepth is shifted one level deeper, with 0 treated like 1: both 0 and 1 give 2,
            ' and 2 gives 3.
            If minutesVarCols.ContainsKey("SetDepth") Then .SetDepth = If(minutesVarCols("SetDepth") = 0, 2, minutesVarCols("SetDepth") + 1)
        End With
        ' With extraFieldsList Nothing, as in the contract build, the entry gets no extra fields.
        If extraFieldsList IsNot Nothing Then
            Dim EstimateInformation As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
            For Each codeStr As String In extraFieldsList
                ' Standard fields are never copied as extras, and SetImage is copied as is. Other
                ' fields are copied only when varCols defines them, by format: colour pickers and
                ' formulas are dropped, text and choice are copied, and formats matched by no case
                ' add nothing.
                Select Case codeStr
                    Case "Description", "Reference", "Manufacturer", "Family", "UserDefinedField", "DatabasePath", "DatabaseSource", "Quantity", "QuantityPerUnit", "SetDepth", "RowID", "AlterDate" 'these fields or accepted and do not need derogations
                        '"AlterDate" is added here because of a wrong field in some databases from Version 12r6b1
                    Case "SetImage"
                        EstimateInformation.Add(codeStr, minutesVarCols(codeStr))
                    Case Else
                        If Me.varCols.ContainsKey(codeStr) Then
                            Select Case Me.varCols.Item(codeStr).FieldFormat
                                Case Ixdaza.CommonApi.FieldFormat.ColorPicker, Ixdaza.CommonApi.FieldFormat.Formula
                                    'DoNothing
                                Case Ixdaza.CommonApi.FieldFormat.Text, Ixdaza.CommonApi.FieldFormat.Choice
                                    EstimateInformation.Add(codeStr, minutesVarCols(codeStr))
                                Case Ixdaza.CommonApi.FieldFormat.List
                                    ' An empty list value is stored as [BLANK]; a Nothing value
                                    ' also compares equal to an empty string here.
                                    If minutesVarCols(codeStr) = "" Then
                                        EstimateInformation.Add(codeStr, "[BLANK]")
                                    Else
                                        EstimateInformation.Add(codeStr, minutesVarCols(codeStr))
                                    End If
                                Case Ixdaza.CommonApi.FieldFormat.Date
                                    ' Dates are copied only as real Date values outside year 1900;
                                    ' any other value is stored as [BLANK].
                                    If TypeOf (minutesVarCols(codeStr)) Is Date Then
                                        If CDate(minutesVarCols(codeStr)).Year <> 1900 Then
                                            EstimateInformation.Add(codeStr, minutesVarCols(codeStr))
                                        Else
                                            EstimateInformation.Add(codeStr, "[BLANK]")
                                        End If
                                    Else
                                        EstimateInformation.Add(codeStr, "[BLANK]")
                                    End If
                            End Select
                        End If
                End Select
            Next
            newArtImg.Fields = EstimateInformation
        End If
        Return newArtImg
    End Function

End Class
End Namespace
